' Buffers sweeps of channel samples in memory and writes them out as numbered .Scan files, each a
' header followed by the raw sweep records. Init must run first: it sets the output folder, the
' channel list, the sample count per channel, the sample width and the processing steps, and it
' sizes the buffer. AddSweep appends one record per call and tracks the first and last sweep id of
' each channel. On the 32000th sweep it calls WriteFileScan itself. WriteEndAcq flushes a partly
' filled buffer, and each file write advances the scan id and clears the buffer and sweep ranges
' for the next file.
Option Explicit On

Public Class DXI_Out
    ''' <summary>
    ''' Number of sweeps per file; AddSweep writes a file when the counter reaches it, and Init
    ''' sizes the buffer for this many sweeps of the largest channel.
    ''' </summary>
    Private Const MaxSweep As Integer = 32000
    Private SingleDataBytes As Short
    ''' <summary>
    ''' Sweeps buffered since the last file write; Init and each file write reset it to 0.
    ''' </summary>
    Private SweepCounter As Integer = 0

    ''' <summary>
    ''' Byte offset of the next free position in DataBytes, which is also the number of bytes a file
    ''' write copies out.
    ''' </summary>
    Private Pointer As Long = 0


    Private ZonePath As String

    ''' <summary>
    ''' Only the low two bytes of IdSwath and IDScan reach the binary header.
    ''' </summary>
    Private IdSwath As Integer
    Private IDScan As Integer

    Private nChannels As Integer
    ''' <summary>
    ''' One-based list of channel ids, with element 0 unused; the three arrays below are indexed by
    ''' channel id, not by position, so ids must lie in 0 to 256.
    ''' </summary>
    Private IdChannel() As Integer
    ''' <summary>
    ''' First and last sweep id seen per channel in the current file; 0 means no sweep yet.
    ''' </summary>
    Private IdSweepMin(256) As Integer
    Private IdSweepMax(256) As Integer
    Private nSamplers(256) As Integer

    Private DataBytes() As Byte

    Private ConfigName As String
    ''' <summary>
    ''' An empty collection gives RAW_ files, otherwise PRC_ files with one PR block per step.
    ''' </summary>
    Private ProcessingSteps As New Collection


    ''' <summary>
    ''' Must run before AddSweep, since it sizes DataBytes. Id_Channel and n_Samplers are read from
    ''' index 1, so n_Samplers(i) belongs to Id_Channel(i). A later call drops any unwritten sweeps,
    ''' because Pointer and SweepCounter go back to 0.
    ''' </summary>
    Public Sub Init(ByVal Zone_Path As String, ByVal n_Channels As Integer, ByVal Id_Channel() As Integer, ByVal n_Samplers() As Integer, ByVal Single_DataBytes As Short, _
                    ByVal Config_Name As String, ByVal Id_Swath As Integer, ByVal Id_Scan As Integer, ByVal Processing_Steps As Collection)

        Dim i As Integer
        Dim MaxSamplers As Integer = 0

        ZonePath = Zone_Path

        ' The trailing backslash is dropped because file names are built as ZonePath & "\" & name,
        ' so C:\data\ becomes C:\data.
        If Mid(ZonePath, Len(ZonePath), 1) = "\" Then
            ZonePath = Mid(ZonePath, 1, Len(ZonePath) - 1)
        End If

        ConfigName = Config_Name

        IdSwath = Id_Swath
        IDScan = Id_Scan

        SweepCounter = 0 'output.init used before usage output in startacq and nchannels changing --> heap
        nChannels = n_Channels
        ReDim IdChannel(nChannels)
        For i = 1 To nChannels
            IdChannel(i) = Id_Channel(i)
            nSamplers(IdChannel(i)) = n_Samplers(i)
            MaxSamplers = Math.Max(MaxSamplers, n_Samplers(i))
            IdSweepMin(IdChannel(i)) = 0
            IdSweepMax(IdChannel(i)) = 0
        Next i

        SingleDataBytes = Single_DataBytes
        ' Each sweep record is 12 bytes (2 tag, 2 channel id, 4 wheel, 4 clock) plus its samples.
        ' The size uses the largest channel's count at SingleDataBytes per sample: 512 samples of
        ' 2 bytes give 1036 bytes per sweep and 33,152,000 for 32000 sweeps.
        ReDim DataBytes(CLng((MaxSamplers * SingleDataBytes + 12) * MaxSweep))

        ' The steps are copied into this class's own collection, so adding to or removing from the
        ' caller's collection later does not change the headers.
        ProcessingSteps.Clear()
        For i = 1 To Processing_Steps.Count
            ProcessingSteps.Add(Processing_Steps(i))
        Next i

        Pointer = 0
    End Sub


    ''' <summary>
    ''' Appends one record and returns the number of sweeps now buffered; on the sweep that fills
    ''' the file it writes the file and returns 0, since WriteFileScan resets the counter. J2Buffer
    ''' is read from index 1 up to the channel's sample count.
    ''' </summary>
    Public Function AddSweep(ByVal Interpolated As Boolean, ByVal IdChannel As Integer, ByVal IdSweep As Long, ByVal ClockCounter As Integer, ByVal WheelCounter As Integer, ByVal J2Buffer() As Short) As Integer

        Dim i, k As Integer
        Dim BytesSweepWheel() As Byte
        Dim BytesSweepClock() As Byte


        Dim ChannelHeader() As Byte
        Dim DataToWrite() As Byte

        AddSweep = 0

        If Interpolated = True Then
            ChannelHeader = System.Text.Encoding.Default.GetBytes("D1")
        Else
            ChannelHeader = System.Text.Encoding.Default.GetBytes("D0")
        End If

        ' A channel's minimum comes from its first sweep in the file; a first sweep id of 0 leaves
        ' it at 0, so the next sweep's id fills it. CInt throws if IdSweep is outside the Integer
        ' range.
        If IdSweepMin(IdChannel) = 0 Then IdSweepMin(IdChannel) = CInt(IdSweep)
        IdSweepMax(IdChannel) = CInt(IdSweep)

        'writing data without metadata in packet
        ' channelHead + IdChannel + IdSweep + WheelCounter + ClockCounter + data(s) 2 or 4 or 8 bytes each
        BytesSweepWheel = BitConverter.GetBytes(WheelCounter)
        BytesSweepClock = BitConverter.GetBytes(ClockCounter)

        ' Record layout from Pointer: a 2-byte tag, the two low bytes of the channel id, 4 bytes
        ' wheel, 4 bytes clock, then the samples, with numbers in the byte order BitConverter
        ' gives.
        DataBytes(Pointer) = ChannelHeader(0)             'D'
        DataBytes(Pointer + 1) = ChannelHeader(1)         '0-1
        DataBytes(Pointer + 2) = BitConverter.GetBytes(IdChannel)(0)
        DataBytes(Pointer + 3) = BitConverter.GetBytes(IdChannel)(1)

        Pointer = Pointer + 4 'adding Identifier and IDsweep

        'direct copy wheel counter to the packetschannel, the original wheelcounter is passed by the calling function directly copied from the dat file with the correct endianess.
        'wheelcounter = 4 bytes from fromdat file, 4 bytes from the packets
        For i = 0 To 3
            DataBytes(Pointer + i) = BytesSweepWheel(i)
            DataBytes(Pointer + i + 4) = BytesSweepClock(i)
        Next i

        Pointer = Pointer + 8 'adding wheel counter and clock counter

        ' Each sample takes SingleDataBytes bytes: 512 samples at 2 bytes move the pointer 1024
        ' past the 12-byte prefix, 1036 in all.
        For i = 1 To nSamplers(IdChannel)
            DataToWrite = BitConverter.GetBytes(J2Buffer(i))
            ' A size of 4 stores the sample as a Single, as the header's TY tag names it, and 8 as
            ' a Double.
            If SingleDataBytes = 4 Then DataToWrite = BitConverter.GetBytes(CSng(J2Buffer(i)))
            If SingleDataBytes = 8 Then DataToWrite = BitConverter.GetBytes(CDbl(J2Buffer(i)))
            For k = 0 To SingleDataBytes - 1
                DataBytes(Pointer + k) = DataToWrite(k)
            Next k
            Pointer = Pointer + SingleDataBytes
        Next i

        SweepCounter = SweepCounter + 1

        ' At exactly MaxSweep the buffer holds at most what Init reserved, so the file is written
        ' before another sweep could overrun it.
        If SweepCounter = MaxSweep Then
            Call WriteFileScan()
        End If

        AddSweep = SweepCounter
    End Function

    ''' <summary>
    ''' Writes the header with append off, so the file starts fresh, then appends the buffered
    ''' records and resets state for the next file. With nothing buffered the file would hold only
    ''' the header, which is why WriteEndAcq checks the counter.
    ''' </summary>
    Public Sub WriteFileScan()                 '1,000,000 max files

        Dim FileSourceName As String
        Dim IdFile As Integer
        Dim iChannel As Integer
        Dim iProcSteps As Integer
        Dim FilePrefix As String

        Dim iSample As Integer


        Dim iSteps As Integer

        Dim BytesSingle() As Byte


        Dim PacketHeader() As Byte
        Dim FileHeader() As Byte


        Dim BytesPadding() As Byte


        If ProcessingSteps.Count = 0 Then
            FilePrefix = "RAW_"
        Else
            FilePrefix = "PRC_"
        End If

        IdFile = 1

        ' Mid(1000000 + IdFile, 2) drops the leading 1 to give six digits: IdFile 1 gives 1000001
        ' and then 000001. Names run RAW_000001.Scan, RAW_000002.Scan, and the loop takes the
        ' first free one.
        FileSourceName = ZonePath & "\" & FilePrefix & Mid(1000000 + IdFile, 2) & ".Scan"

        While My.Computer.FileSystem.FileExists(FileSourceName) = True
            IdFile = IdFile + 1
            FileSourceName = ZonePath & "\" & FilePrefix & Mid(1000000 + IdFile, 2) & ".Scan"
        End While

        ' The upper bound equals the last index used: 282 fixed bytes (0 to 281), 14 per channel
        ' and 130 per step, so one channel and no steps give indexes 0 to 295.
        ReDim FileHeader(281 + (nChannels * 14) + (ProcessingSteps.Count * 130))

        BytesSingle = System.Text.Encoding.Default.GetBytes("VH01")
        FileHeader(0) = BytesSingle(0)
        FileHeader(1) = BytesSingle(1)
        FileHeader(2) = BytesSingle(2)
        FileHeader(3) = BytesSingle(3)

        'Header + 2 bytes versione (es 01) + 2 bytes nome segmento
        ' + 2bytes di init padding

        'initial padding 2 bytes
        'versione header 2 bytes
        'C'e' sempre il nome del file. N bytes (padding)

        PacketHeader = System.Text.Encoding.Default.GetBytes("SW")
        FileHeader(4) = PacketHeader(0)
        FileHeader(5) = PacketHeader(1)
        PacketHeader = BitConverter.GetBytes(IdSwath)
        FileHeader(6) = PacketHeader(0)
        FileHeader(7) = PacketHeader(1)
        PacketHeader = System.Text.Encoding.Default.GetBytes("SC")
        FileHeader(8) = PacketHeader(0)
        FileHeader(9) = PacketHeader(1)
        PacketHeader = BitConverter.GetBytes(IDScan)
        FileHeader(10) = PacketHeader(0)
        FileHeader(11) = PacketHeader(1)

        PacketHeader = System.Text.Encoding.Default.GetBytes("CF")
        FileHeader(12) = PacketHeader(0)
        FileHeader(13) = PacketHeader(1)
        ' The configuration name fills bytes 14 to 269, 256 in all, padded with zeros; longer
        ' names are cut, and only the first encoded byte of each character is kept.
        For iSteps = 1 To 256
            If iSteps <= Len(ConfigName) Then
                PacketHeader = System.Text.Encoding.Default.GetBytes(Mid(ConfigName, iSteps, 1))
                FileHeader(13 + iSteps) = PacketHeader(0)
            Else
                FileHeader(13 + iSteps) = &H0
            End If
        Next iSteps


        ' After the loop iSteps is 257, so TY sits at 270, the sample width at 272, NC at 274, the
        ' channel count at 276, NP at 278 and the step count at 280.
        PacketHeader = System.Text.Encoding.Default.GetBytes("TY")
        FileHeader(13 + iSteps) = PacketHeader(0)
        FileHeader(14 + iSteps) = PacketHeader(1)

        BytesSingle = BitConverter.GetBytes(SingleDataBytes)

        FileHeader(15 + iSteps) = BytesSingle(0)
        FileHeader(16 + iSteps) = BytesSingle(1)


        PacketHeader = System.Text.Encoding.Default.GetBytes("NC")
        FileHeader(17 + iSteps) = PacketHeader(0)
        FileHeader(18 + iSteps) = PacketHeader(1)
        PacketHeader = BitConverter.GetBytes(nChannels)
        FileHeader(19 + iSteps) = PacketHeader(0)
        FileHeader(20 + iSteps) = PacketHeader(1)

        PacketHeader = System.Text.Encoding.Default.GetBytes("NP")
        FileHeader(21 + iSteps) = PacketHeader(0)
        FileHeader(22 + iSteps) = PacketHeader(1)
        PacketHeader = BitConverter.GetBytes(ProcessingSteps.Count)
        FileHeader(23 + iSteps) = PacketHeader(0)
        FileHeader(24 + iSteps) = PacketHeader(1)

        ' Channel blocks start at 282, each holding the CH tag, 2 bytes of id, 2 bytes of sample
        ' count, 4 bytes of first sweep id and 4 bytes of last sweep id.
        iSteps = 281

        For iChannel = 1 To nChannels
            PacketHeader = System.Text.Encoding.Default.GetBytes("CH")
            FileHeader(iSteps + 1) = PacketHeader(0)
            FileHeader(iSteps + 2) = PacketHeader(1)
            PacketHeader = BitConverter.GetBytes(IdChannel(iChannel))
            FileHeader(iSteps + 3) = PacketHeader(0)
            FileHeader(iSteps + 4) = PacketHeader(1)

            PacketHeader = BitConverter.GetBytes(nSamplers(IdChannel(iChannel)))
            FileHeader(iSteps + 5) = PacketHeader(0)
            FileHeader(iSteps + 6) = PacketHeader(1)

            BytesSingle = BitConverter.GetBytes(IdSweepMin(IdChannel(iChannel)))
            FileHeader(iSteps + 7) = BytesSingle(0)
            FileHeader(iSteps + 8) = BytesSingle(1)
            FileHeader(iSteps + 9) = BytesSingle(2)
            FileHeader(iSteps + 10) = BytesSingle(3)
            BytesSingle = BitConverter.GetBytes(IdSweepMax(IdChannel(iChannel)))
            FileHeader(iSteps + 11) = BytesSingle(0)
            FileHeader(iSteps + 12) = BytesSingle(1)
            FileHeader(iSteps + 13) = BytesSingle(2)
            FileHeader(iSteps + 14) = BytesSingle(3)
            iSteps = iSteps + 14

        Next iChannel

        'regionstring
        For iProcSteps = 1 To ProcessingSteps.Count
            ' Each step takes 130 bytes, the PR tag and its name in 128 zero-padded bytes, cut the
            ' same way as the configuration name.
            PacketHeader = System.Text.Encoding.Default.GetBytes("PR")
            FileHeader(iSteps + 1) = PacketHeader(0)
            FileHeader(iSteps + 2) = PacketHeader(1)
            For iSample = 1 To 128
                If iSample <= Len(ProcessingSteps(iProcSteps)) Then
                    PacketHeader = System.Text.Encoding.Default.GetBytes(Mid(ProcessingSteps(iProcSteps), iSample, 1))
                    FileHeader(iSteps + 2 + iSample) = PacketHeader(0)
                Else
                    FileHeader(iSteps + 2 + iSample) = &H0
                End If


            Next iSample
            iSteps = iSteps + 130

        Next iProcSteps

        My.Computer.FileSystem.WriteAllBytes(FileSourceName, FileHeader, False)

        'scrive i dati nel file
        ReDim BytesPadding(Pointer - 1)

        ' Only the first Pointer bytes of the buffer belong to this file, so they are copied into
        ' an array of exactly that length before appending.
        For iChannel = 0 To Pointer - 1
            BytesPadding(iChannel) = DataBytes(iChannel)
        Next iChannel
        My.Computer.FileSystem.WriteAllBytes(FileSourceName, BytesPadding, True)

        ' The next file gets the following scan id, and its header the sweep ids of its own sweeps.
        IDScan = IDScan + 1
        For iChannel = 1 To nChannels
            IdSweepMin(IdChannel(iChannel)) = 0
            IdSweepMax(IdChannel(iChannel)) = 0
        Next iChannel

        ' Clearing Pointer and SweepCounter makes the next AddSweep start a new file at the start
        ' of the buffer.
        Pointer = 0
        SweepCounter = 0
    End Sub

    ''' <summary>
    ''' Writes any partly filled buffer; with no sweeps pending it writes nothing, so no header-only
    ''' file appears.
    ''' </summary>
    Public Sub WriteEndAcq()
        If SweepCounter > 0 Then WriteFileScan()           'and discard data read not available at stopacq
    End Sub
    ''' <summary>
    ''' Uses the same file naming, data and state reset as WriteFileScan, but the header is text:
    ''' tags in angle brackets with decimal values, ended by &lt;DD&gt;. A channel with id 5 might
    ''' give &lt;CH&gt;5&lt;NS&gt;512&lt;SI&gt;100&lt;SE&gt;32099. Values are written in full rather
    ''' than cut to two bytes, and fields have no fixed width.
    ''' </summary>
    Public Sub WriteFileScan2()                 '1,000,000 max files

        Dim FileSourceName As String
        Dim IdFile As Integer
        Dim iChannel As Integer
        Dim iProcSteps As Integer
        Dim FilePrefix As String

        Dim iSample As Integer

        Dim StringHeader As String
        Dim BytesCharacter() As Byte
        Dim BytesPadding() As Byte


        If ProcessingSteps.Count = 0 Then
            FilePrefix = "RAW_"
        Else
            FilePrefix = "PRC_"
        End If

        IdFile = 1

        FileSourceName = ZonePath & "\" & FilePrefix & Mid(1000000 + IdFile, 2) & ".Scan"

        While My.Computer.FileSystem.FileExists(FileSourceName) = True
            IdFile = IdFile + 1
            FileSourceName = ZonePath & "\" & FilePrefix & Mid(1000000 + IdFile, 2) & ".Scan"
        End While


        StringHeader = "<VH>01"

        StringHeader = StringHeader & "<SW>" & IdSwath

        StringHeader = StringHeader & "<SC>" & IDScan
        StringHeader = StringHeader & "<CF>" & ConfigName
        StringHeader = StringHeader & "<TY>" & SingleDataBytes
        StringHeader = StringHeader & "<NC>" & nChannels
        StringHeader = StringHeader & "<NP>" & ProcessingSteps.Count

        For iChannel = 1 To nChannels
            StringHeader = StringHeader & "<CH>" & IdChannel(iChannel) & "<NS>" & nSamplers(IdChannel(iChannel)) & "<SI>" & IdSweepMin(IdChannel(iChannel)) & "<SE>" & IdSweepMax(IdChannel(iChannel))
        Next iChannel

        For iProcSteps = 1 To ProcessingSteps.Count
            StringHeader = StringHeader & "<PR>" & ProcessingSteps(iProcSteps)
        Next
        StringHeader = StringHeader & "<DD>"

        ' The text is written first with append off, and the binary records are appended right
        ' after <DD>.
        My.Computer.FileSystem.WriteAllText(FileSourceName, StringHeader, False)

        ReDim BytesCharacter(Pointer - 1)

        For iChannel = 0 To Pointer - 1
            BytesCharacter(iChannel) = DataBytes(iChannel)
        Next iChannel
        My.Computer.FileSystem.WriteAllBytes(FileSourceName, BytesCharacter, True)


        ' As in WriteFileScan, the next file takes the next scan id and fresh sweep ranges.
        IDScan = IDScan + 1
        For iChannel = 1 To nChannels
            IdSweepMin(IdChannel(iChannel)) = 0
            IdSweepMax(IdChannel(iChannel)) = 0
        Next iChannel

        Pointer = 0
        SweepCounter = 0

    End Sub
End Class
