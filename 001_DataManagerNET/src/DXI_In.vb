Imports System.Collections.ObjectModel
Imports System.IO

''' <summary>
''' Reads one sweep file into memory and walks its records by byte offset. ReadHeader sets the
''' layout (sample counts per channel, data type, start of data) and must run before the other
''' readers, which share CurrentRec, DataBytes and NRecMax. Each data record is a 2-character code,
''' an Int16 channel id, an Int32 wheel counter and an Int32 clock counter (12 bytes in all), then
''' that channel's samples. The class also writes and reads C-scan files made of a 257-byte header,
''' 4*CampX bytes of timestamps and depth slices of 2*CampX*CampY+1 bytes each.
''' </summary>
Public Class DXI_In
    Dim Version As String
    ''' <summary>
    ''' Set from the "TY" tag. Sample-copying branches run only when it is 2, and it is the byte
    ''' size per sample in the offset arithmetic.
    ''' </summary>
    Dim SingleDataBytes As Int16
    Public IdSwath As Integer 'Swath
    Public IDScan As Integer 'Scan
    Public nChannels As Integer
    ''' <summary>
    ''' Has no relation to the IdChannel parameters below, which shadow it inside their methods.
    ''' </summary>
    Public IdChannel() As Integer 'Array in cui viene salvata la posizione in memoria dove salvare la scansione di ogni canale
    ''' <summary>
    ''' Indexed by channel number (0..256, 257 entries). ReadHeader rejects channel numbers above
    ''' UBound, so any index taken from a header stays in range.
    ''' </summary>
    Public IdSweepMin(256) As Integer
    Public IdSweepMax(256) As Integer
    Public nSamplers(256) As Integer
    Public ConfigName As String
    Public ProcessingSteps As New Collection
    Dim SweepCounter As Integer = 0
    Public FileName As String
    Dim Pointer As Long = 0
    ''' <summary>
    ''' Filled by Load or ReLoad. Every record reader indexes it directly, so it must be loaded
    ''' before GetSweep, GetBScan, GetCScan, GetSweepIndex or GetData is called.
    ''' </summary>
    Dim DataBytes() As Byte ' contiene tutto il file
    Dim NRecMax As Long ' nr.max di record che  occupano case di Databytes
    ''' <summary>
    ''' Byte offset of the next record to read. The header parser sets it, and GetSweep,
    ''' GetSweepIndex and GetData move it.
    ''' </summary>
    Public CurrentRec As Long  ' puntatore ad un elemento di Databytes (corrisponde a un BYTE )
    ''' <summary>
    ''' Byte offset such that the first data record begins at StartDataRec + 2. It stays 0 until
    ''' ReadHeader has run at least once.
    ''' </summary>
    Dim StartDataRec As Long
    Dim MyFileName As String = ""
    ''' <summary>
    ''' Highest channel number seen in "CH" records. GetSweep copies samples only for ids
    ''' 1..MaxChannels.
    ''' </summary>
    Dim MaxChannels As Integer = 0
    ''' <summary>
    ''' Parses the fixed 282-byte block (bytes 0..281) and then the variable processing block,
    ''' leaving StartDataRec and CurrentRec at the first data record. It resets MaxChannels and
    ''' ProcessingSteps, so calling it again for another file replaces rather than accumulates
    ''' those. It also overwrites FileName, which ReLoad uses.
    ''' </summary>
    Sub ReadHeader(ByVal File_Name As String)
        FileName = File_Name   ' faccio opera di memoria
        'leggo il file e lo salvo nell'array HeaderBytes
        Using fs As FileStream = File.OpenRead(FileName)
            Dim HeaderBytes() As Byte
            ReDim HeaderBytes(281)
            Dim i As Integer
            MaxChannels = 0

            For i = 0 To 281
                HeaderBytes(i) = fs.ReadByte()
            Next i
            'salva version
            Version = System.Text.Encoding.Default.GetString(HeaderBytes, 2, 2)
            Dim ss As String
            Dim ChNr As Int32
            Dim nSteps As Integer
            Dim ProcessingRecordLenght As Integer
            Dim str As String

            ' Tags start at byte 4 after the version. Each tag is two characters followed by its
            ' payload. Any pair that matches no case advances only the 2 tag bytes, so padding is
            ' stepped over two bytes at a time.
            i = 4
            Do While i < 281
                ss = System.Text.Encoding.Default.GetString(HeaderBytes, i, 2)
                i += 2
                Select Case ss
                    Case "SW"        '"SW" Id of Swath  (Integer 2 bytes)
                        IdSwath = BitConverter.ToInt16(HeaderBytes, i)
                        i = 2 + i
                    Case "SC"    '"SC" Id of Scan  (Integer 2 bytes)
                        IDScan = BitConverter.ToInt16(HeaderBytes, i)
                        i = 2 + i
                    Case "CF"   '"CF" Configuration File Name (ASCII 256 bytes)
                        ConfigName = System.Text.Encoding.Default.GetString(HeaderBytes, i, 256)
                        i = 256 + i
                    Case "TY"    '"TY" Data Type   (0:RADS, 1:ASCII, 2:Integer, 4:single) (Integer 2 bytes)
                        SingleDataBytes = BitConverter.ToInt16(HeaderBytes, i)
                        i = 2 + i
                    Case "NC"     '"NC" Number of COnIParameters   <--- FACOLTATIVO
                        nChannels = BitConverter.ToInt16(HeaderBytes, i)
                        ' The upper bound is 256 because the per-channel arrays end at index 256.
                        ' Closing the stream before throwing is redundant inside Using but
                        ' harmless.
                        If nChannels < 0 Or nChannels > UBound(nSamplers) Then
                            fs.Close()
                            Throw New InvalidDataException("Invalid number of channels in " & FileName)
                        End If
                        i = 2 + i
                    Case "NP"     '"NP" Number of Processing Records   <--- FACOLTATIVO
                        nSteps = BitConverter.ToInt16(HeaderBytes, i)
                        If nSteps < 0 Then
                            fs.Close()
                            Throw New InvalidDataException("Invalid number of processing records in " & FileName)
                        End If
                        i = 2 + i
                End Select
            Loop
            ' Each "CH" record is 14 bytes (tag 2, channel 2, samples 2, two Int32) and each "PR"
            ' record is 130 bytes (tag 2, text 128). The value is the last index, not the length.
            ' Example: 2 channels and 1 step give 28+130 = 158 bytes, so the value is 157.
            ProcessingRecordLenght = nChannels * 14 + nSteps * 130 - 1
            ProcessingSteps.Clear()

            ' Reading continues from the stream position right after the 282-byte block, so this
            ' block immediately follows it in the file.
            ReDim HeaderBytes(ProcessingRecordLenght)
            For i = 0 To ProcessingRecordLenght
                HeaderBytes(i) = fs.ReadByte()
            Next
            i = 0
            'per il processing salvo in strings i dati dei parametri
            While i < ProcessingRecordLenght
                ss = System.Text.Encoding.Default.GetString(HeaderBytes, i, 2)
                i += 2
                Select Case ss
                    Case "CH"
                        ChNr = BitConverter.ToInt16(HeaderBytes, i)
                        If ChNr < 0 Or ChNr > UBound(nSamplers) Then
                            fs.Close()
                            Throw New InvalidDataException("Invalid channel number in " & FileName)
                        End If
                        ' Tracks the largest channel number, not the number of channels. With
                        ' records for channels 1 and 3, MaxChannels is 3.
                        MaxChannels = Math.Max(ChNr, MaxChannels)
                        i += 2
                        nSamplers(ChNr) = BitConverter.ToInt16(HeaderBytes, i)
                        If nSamplers(ChNr) < 0 Then
                            fs.Close()
                            Throw New InvalidDataException("Invalid number of samples in " & FileName)
                        End If
                        i += 2
                        IdSweepMin(ChNr) = BitConverter.ToInt32(HeaderBytes, i)
                        i += 4
                        IdSweepMax(ChNr) = BitConverter.ToInt32(HeaderBytes, i)
                        i += 4
                    Case "PR"
                        str = System.Text.Encoding.Default.GetString(HeaderBytes, i, 128)
                        ProcessingSteps.Add(str)
                        i = i + 128
                End Select
            End While
            ' Example: processing index 157 gives 157 + 281 = 438, so data starts at byte 440 =
            ' 282 + 158, the total size of both header blocks.
            StartDataRec = ProcessingRecordLenght + 281
            CurrentRec = StartDataRec + 2
        End Using
    End Sub
    ' sub per caricare tutto il file dxi nel buffer 1 byte-
    Public Sub Load(ByVal File_Name As String)
        If StartDataRec = 0 Then ReadHeader(File_Name)
        MyFileName = File_Name
        ReDim DataBytes(0)
        DataBytes = My.Computer.FileSystem.ReadAllBytes(File_Name)
        ' NRecMax is the file length in bytes. The readers compare offsets against it, not a
        ' record count.
        NRecMax = DataBytes.Length
        CurrentRec = StartDataRec + 2
    End Sub
    ' sub per caricare tutto il file .dxi nel buffer in 1 byte
    Public Sub ReLoad()
        If FileName <> "" Then
            ReDim DataBytes(0)
            DataBytes = My.Computer.FileSystem.ReadAllBytes(FileName)
            CurrentRec = StartDataRec + 2
            NRecMax = DataBytes.Length
        End If
    End Sub
    ' Sub per azzerare il pointer
    Sub ResetGetSweep()
        CurrentRec = StartDataRec + 2
    End Sub
    '--------------------------------------------------------------------
    ' Function per prendere header di scansione es "D1"
    ' return currentRec
    '--------------------------------------------------------------------
    Public Function GetSweep(ByVal NRec As Long, ByRef Code As String, ByRef Interpolated As Boolean, ByRef IdChannel As Integer, ByRef ClockCounter As Int32, ByRef WheelCounter As Int32, ByRef J2Buffer() As Int16) As Int32
        ' Static keeps the variable across calls, but here it is only a loop counter reset by the
        ' For.
        Static NS As Integer

        GetSweep = -1

        CurrentRec = NRec

        If CurrentRec < NRecMax - 16 Then
            Code = System.Text.Encoding.Default.GetString(DataBytes, CurrentRec, 2)
            ' Only the code "D1" marks the sweep as interpolated. Any other code, including
            ' unknown ones, gives False.
            Interpolated = (Code = "D1")
            CurrentRec = CurrentRec + 2
            IdChannel = BitConverter.ToInt16(DataBytes, CInt(CurrentRec))
            CurrentRec = CurrentRec + 2
            WheelCounter = BitConverter.ToInt32(DataBytes, CInt(CurrentRec))
            CurrentRec = CurrentRec + 4
            ClockCounter = BitConverter.ToInt32(DataBytes, CurrentRec)
            CurrentRec = CurrentRec + 4

            If IdChannel <= MaxChannels And IdChannel > 0 Then
                If SingleDataBytes = 2 Then
                    'qui va caricato tutto in j2
                    For NS = 1 To nSamplers(IdChannel)
                        J2Buffer(NS) = BitConverter.ToInt16(DataBytes, CurrentRec)
                        CurrentRec = CurrentRec + 2
                    Next
                End If
            Else
                CurrentRec = CurrentRec + 2 * nSamplers(1)
            End If

            GetSweep = CurrentRec

        End If
    End Function
    '--------------------------------------------------------------------
    ' Function per prendere variazione di una canale in B-scan
    '--------------------------------------------------------------------
    Public Function GetBScan(ByVal IdChannel As Integer, ByVal IDSweep1 As Integer, ByVal IdSweep2 As Integer, ByVal IdSample1 As Integer, ByVal IdSample2 As Integer, ByRef IdOffset As Long, ByRef J2Buffer() As Int16) As Int32
        Dim i As Long
        Dim k, ScanIdChannel, IDSweep As Integer

        Dim NRecMaxAvailable As Long
        'NRecmaxavailable   = nRecMax del file meno numero di record presenti da
        'ultima scansione meno numero di record occupati da una scansione di 1 punto
        NRecMaxAvailable = NRecMax - 12 - nSamplers(IdChannel) * SingleDataBytes

        IDSweep = IdSweepMin(IdChannel)
        GetBScan = -1

        i = StartDataRec + 2
        ' Ending once IDSweep passes IdSweep2 avoids scanning the rest of the file after the last
        ' wanted sweep.
        Do While i < NRecMaxAvailable And IDSweep <= IdSweep2

            ' Steps over the 2-byte code to reach the channel id. After the loop body, i again
            ' points at the start of the next record.
            i = i + 2
            ScanIdChannel = BitConverter.ToInt16(DataBytes, CInt(i))

            If IdChannel = ScanIdChannel Then
                If IDSweep >= IDSweep1 And IDSweep <= IdSweep2 Then
                    ' Skips channel id (2), wheel counter (4) and clock counter (4) to land on
                    ' sample 1.
                    i = i + 10

                    For k = 1 To nSamplers(IdChannel)
                        If k >= IdSample1 And k <= IdSample2 Then
                            IdOffset = IdOffset + 1
                            J2Buffer(IdOffset) = BitConverter.ToInt16(DataBytes, CInt(i))
                        End If
                        i = i + 2
                    Next
                Else
                    i = i + 10 + nSamplers(IdChannel) * SingleDataBytes
                End If
                IDSweep = IDSweep + 1
            Else
                ' Records of other channels are skipped using their own sample count, so channels
                ' with different lengths can be interleaved.
                i = i + 10 + nSamplers(ScanIdChannel) * SingleDataBytes
            End If
        Loop

    End Function
    '--------------------------------------------------------------------
    ' Function per prendere sezione profondità per canali selezionati 
    '--------------------------------------------------------------------
    Public Sub GetCScan(ByVal Array As GPRConfigurationNET.GPR_SYSTEM_ChannelArray, ByVal XMin As Single, ByVal XMax As Single, ByVal DepthMin As Single, ByVal DepthMax As Single, ByVal DepthCell As Single, ByVal CampX As Integer, ByVal J2Buffer() As Int16)
        Dim k, IC, DepthMin1, DepthMax1 As Integer
        Dim ICburst, Icamp As Integer
        Dim CellValue, CellValueMax As Short
        Dim NRecMaxAvailable, NRecMaxAvailable2, NRecMAxInteressante As Long
        Dim X0, XDeltaX As Single
        ' Indexed by channel id, so every id in Array and every channel id met in the data must be
        ' at most nChannels.
        Dim XMinSweep(nChannels) As Single
        Dim IDBurst(nChannels), NRecburst(nChannels) As Integer
        Dim InitializedBurst(nChannels) As Boolean
        'NRecMaxAvailable     = nRecMax del file meno numero di record presenti da ultima scansione  meno numero di record occupati da una scansione di 1 punto
        NRecMaxAvailable = NRecMax - 12 - nSamplers(1) * SingleDataBytes - 1
        ' Channel 0's XCell is the x step for every channel.
        XDeltaX = Array.Channels.Item(0).XCell
        If DepthCell < 0.5 Then
            ' A DepthCell below 0.5 is replaced by a value derived from channel 0's YTimeCell and
            ' MyVar.StandardPropVel (halved), and the window becomes sample indices. Example:
            ' YTimeCell 0.1 and StandardPropVel 0.1 give 0.005, so DepthMin 0.5 maps to sample
            ' 101. Otherwise the window is fixed at samples 1..4.
            DepthCell = Array.Channels.Item(0).YTimeCell * MyVar.StandardPropVel / 2
            DepthMin1 = DepthMin / DepthCell + 1
            DepthMax1 = Math.Min(DepthMax / DepthCell + 1, Array.Channels.Item(0).Nsamples)
        Else
            DepthMin1 = 1
            DepthMax1 = 4
        End If

        If DepthMin1 < Array.Channels.Item(0).Nsamples Then

            For k = 0 To Array.Channels.Count - 1
                IC = Array.Channels.Item(k).Id
                XMinSweep(IC) = Array.Channels.Item(k).Xs
                NRecburst(IC) = k
                InitializedBurst(IC) = True
                ' Sweep numbering per channel starts at that channel's IdSweepMin from the header.
                IDBurst(IC) = IdSweepMin(IC)
            Next

            NRecMaxAvailable2 = StartDataRec + 2

            While NRecMaxAvailable2 < NRecMaxAvailable

                ' Keeps the record start so the jump at the end of the loop lands on the next
                ' record however far the sample loop moved.
                NRecMAxInteressante = NRecMaxAvailable2
                NRecMaxAvailable2 = NRecMaxAvailable2 + 2
                Icamp = BitConverter.ToInt16(DataBytes, CInt(NRecMaxAvailable2))   'prende Id della scansione precendente
                'se è stata settata
                If InitializedBurst(Icamp) Then
                    X0 = XMinSweep(Icamp) + (IDBurst(Icamp) - 1) * XDeltaX

                    ' CInt rounds to the nearest integer (ties to even). Example: Xs 0, sweep 11,
                    ' XDeltaX 0.05 gives X0 = 0.5; with XMin 0.2 that is 0.3/0.05+1 = 7.
                    ICburst = CInt((X0 - XMin) / XDeltaX + 1)

                    If ICburst <= CampX And ICburst > 0 Then
                        NRecMaxAvailable2 = NRecMaxAvailable2 + 10

                        IC = (ICburst - 1) * Array.Channels.Count + NRecburst(Icamp) + 1

                        CellValueMax = 0
                        'NrecmaxinterssanteCrescente verso la scansione che realmente interessa (cioè dopo la PROFONDITà minima )
                        NRecMaxAvailable2 = NRecMaxAvailable2 + (DepthMin1 - 1) * SingleDataBytes
                        If NRecMaxAvailable2 < NRecMaxAvailable Then
                            For k = DepthMin1 To DepthMax1
                                CellValue = 0
                                If NRecMaxAvailable2 < NRecMaxAvailable Then
                                    'prendo il valore della cella
                                    CellValue = BitConverter.ToInt16(DataBytes, CInt(NRecMaxAvailable2))
                                End If
                                'TOGLIE gli spike(con uno scarto ottiene un risultato peggiore)
                                If CellValue = -32768 Then CellValue = 32767
                                'assoluto
                                If CellValue < 0 Then CellValue = CellValue * -1

                                If CellValue > CellValueMax Then CellValueMax = CellValue
                                NRecMaxAvailable2 = NRecMaxAvailable2 + 2
                            Next
                        End If

                        J2Buffer(IC) = CellValueMax
                    End If
                    ' Counts every record of the channel, including those outside columns
                    ' 1..CampX, so later records keep their true x position.
                    IDBurst(Icamp) = IDBurst(Icamp) + 1

                End If
                NRecMaxAvailable2 = NRecMAxInteressante + 12 + nSamplers(Icamp) * SingleDataBytes
            End While

        End If
        ' Shrinks the work arrays once the map is complete.
        ReDim XMinSweep(0)
        ReDim IDBurst(0)
        ReDim NRecburst(0)
        ReDim InitializedBurst(0)
    End Sub
    '-------------------------------------------------------------------------
    'Function per salvare il file della definizione della cscan
    '-------------------------------------------------------------------------

    Public Sub WriteHeaderCScan(ByVal FileName As String, ByVal CampX As Integer, ByVal CampY As Integer, ByVal CampDepth As Integer, ByVal XCell As Single, ByVal YCell As Single, ByVal DepthCell As Single, ByVal TimeStamp() As Single)
        Dim ICamp, i As Integer
        Dim NSamples As Integer = 1
        Dim ScanInfo(256) As Byte
        ' These sizes are not used: each array is replaced by the 4-byte array GetBytes returns.
        Dim ICampByte(4) As Byte
        Dim CampXByte(4) As Byte
        Dim CampYByte(4) As Byte
        Dim CampDepthByte(4) As Byte
        Dim XCellByte(4) As Byte
        Dim YCellBytes(4) As Byte
        Dim DepthCellByte(4) As Byte
        Dim TimeStampByte() As Byte

        ICampByte = BitConverter.GetBytes(NSamples)
        CampXByte = BitConverter.GetBytes(CampX)
        CampYByte = BitConverter.GetBytes(CampY)
        CampDepthByte = BitConverter.GetBytes(CampDepth)
        XCellByte = BitConverter.GetBytes(XCell)
        YCellBytes = BitConverter.GetBytes(YCell)
        DepthCellByte = BitConverter.GetBytes(DepthCell)

        For i = 0 To 3
            ScanInfo(i) = ICampByte(i)
            ScanInfo(4 + i) = CampXByte(i)
            ScanInfo(8 + i) = CampYByte(i)
            ScanInfo(12 + i) = CampDepthByte(i)
            ScanInfo(16 + i) = XCellByte(i)
            ScanInfo(20 + i) = YCellBytes(i)
            ScanInfo(24 + i) = DepthCellByte(i)
        Next i
        My.Computer.FileSystem.WriteAllBytes(FileName, ScanInfo, False)

        ReDim TimeStampByte(4 * CampX - 1)
        Dim CampIC As Integer
        Dim k As Integer = 0
        ' TimeStamp is read from index 1, so at most Count-1 values fit. Missing columns stay
        ' zero, which keeps the block exactly 4*CampX bytes.
        CampIC = Math.Min(TimeStamp.Count - 1, CampX)
        For ICamp = 1 To CampIC
            ICampByte = BitConverter.GetBytes(TimeStamp(ICamp))
            For i = 0 To 3
                TimeStampByte(k) = ICampByte(i)
                k = k + 1
            Next
        Next
        My.Computer.FileSystem.WriteAllBytes(FileName, TimeStampByte, True)
    End Sub
    '-------------------------------------------------------------------------
    'Function per salvare il file della cscan
    '-------------------------------------------------------------------------
    Public Sub WriteFileCScan(ByVal FileName As String, ByVal CampX As Integer, ByVal CampY As Integer, ByVal CampDepth As Integer, ByVal J2Buffer() As Int16)

        Dim Value() As Byte
        Dim NextPointer As Long = 0
        Dim Buffer(CampX * CampY * 2) As Byte
        Dim nCamp As Integer

        nCamp = CampX * CampY
        NextPointer = 0
        For i = 1 To nCamp
            Value = BitConverter.GetBytes(J2Buffer(i))
            Buffer(NextPointer) = Value(0)
            NextPointer = NextPointer + 1
            Buffer(NextPointer) = Value(1)
            NextPointer = NextPointer + 1
        Next
        My.Computer.FileSystem.WriteAllBytes(FileName, Buffer, True)
        ReDim Buffer(0)
    End Sub
    '-------------------------------------------------------------------------
    'Function per prendere il timestamp di tutti gli sweeps
    '-------------------------------------------------------------------------
    Public Function GetCscanTimeStamp(ByVal FileName As String, ByRef CampX As Integer, ByRef TimeStamp() As Single) As Boolean
        Dim ScanInfo(256), TimeStampByte() As Byte
        Dim nLetti As Integer
        GetCscanTimeStamp = False

        If My.Computer.FileSystem.FileExists(FileName) Then
            Using AStream As IO.FileStream = New IO.FileStream(FileName, IO.FileMode.Open, IO.FileAccess.Read)
                AStream.Seek(0, IO.SeekOrigin.Begin)
                nLetti = AStream.Read(ScanInfo, 0, 256)
            End Using
            CampX = BitConverter.ToInt32(ScanInfo, 4)

            ReDim TimeStampByte(4 * CampX)
            ReDim TimeStamp(CampX)

            Using AStream As IO.FileStream = New IO.FileStream(FileName, IO.FileMode.Open, IO.FileAccess.Read)
                ' The stream is newly opened, so seeking from Current is the same as seeking to
                ' offset 257.
                AStream.Seek(257, IO.SeekOrigin.Current) ' Puntatore all'inizio del primo CSCAN
                nLetti = AStream.Read(TimeStampByte, 0, 4 * CampX)
            End Using
            nLetti = 0
            For ICamp = 1 To CampX
                TimeStamp(ICamp) = BitConverter.ToSingle(TimeStampByte, nLetti)
                nLetti = nLetti + 4
            Next
            ReDim TimeStampByte(0)
            GetCscanTimeStamp = True
        End If
    End Function
    '-------------------------------------------------------------------------
    'Function per leggere unCoNInsieme di cscan, massima su curve
    '-------------------------------------------------------------------------
    Public Sub GetCScan(ByVal FileName As String, ByVal DataType As Integer, ByVal IdSWeepMin As Integer, ByRef NSweeps As Integer, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef J2Buffer() As Int16)
        Dim nLetti As Integer
        Dim ScanInfo(256) As Byte
        Dim ScanElements As Integer
        Dim CampX, CampY, CampDepth As Integer
        Dim XCell, YCell, DepthCell As Single
        Dim ElementLetti() As Byte
        Dim Estratto As Int16
        Dim i, j, k As Integer
        Dim deltak, Iniziok As Integer
        Dim PsiPointer As Long

        Dim NCamp As Integer = 1
        Using AStream As IO.FileStream = New IO.FileStream(FileName, IO.FileMode.Open, IO.FileAccess.Read)
            AStream.Seek(0, IO.SeekOrigin.Begin)
            nLetti = AStream.Read(ScanInfo, 0, 256)
        End Using
        NCamp = BitConverter.ToInt32(ScanInfo, 0)
        CampX = BitConverter.ToInt32(ScanInfo, 4)
        CampY = BitConverter.ToInt32(ScanInfo, 8)
        CampDepth = BitConverter.ToInt32(ScanInfo, 12)
        XCell = BitConverter.ToSingle(ScanInfo, 16)
        YCell = BitConverter.ToSingle(ScanInfo, 20)
        DepthCell = BitConverter.ToSingle(ScanInfo, 24)

        ' Clips the count to the sweeps left in the file. Example: CampX 1000, IdSWeepMin 950,
        ' NSweeps 100 gives 51, returned through the ByRef parameter.
        NSweeps = Math.Min(CampX - IdSWeepMin + 1, NSweeps)
        ScanElements = NSweeps * CampY * 2
        Iniziok = (DepthMin / DepthCell + 1)
        deltak = (DepthMax - DepthMin) / DepthCell + 1
        ' Only DataType 3 reads a depth range, starting one slice deeper than the plain division.
        ' Every other type reads slice 1 alone.
        If DataType = 3 Then
            Iniziok = (DepthMin / DepthCell + 2)
            deltak = (DepthMax - DepthMin) / DepthCell + 1
        Else
            Iniziok = 1
            deltak = 1
        End If

        ' Skips the header and timestamps, then whole slices of CampX*CampY*2+1 bytes, then
        ' CampY*2 bytes per earlier sweep. Example: CampX 100, CampY 8, Iniziok 3, IdSWeepMin 11
        ' gives 257+400+2*1601+160 = 4019.
        PsiPointer = 257 + CampX * 4 + (Iniziok - 1) * (CampX * CampY * 2 + 1) + (IdSWeepMin - 1) * CampY * 2
        ReDim J2Buffer(ScanElements)
        For i = 1 To ScanElements
            J2Buffer(i) = 0
        Next

        ReDim ElementLetti(2 * ScanElements)
        Using AStream As IO.FileStream = New IO.FileStream(FileName, IO.FileMode.Open, IO.FileAccess.Read)
            For j = 1 To deltak
                AStream.Seek(PsiPointer, IO.SeekOrigin.Begin)
                nLetti = AStream.Read(ElementLetti, 0, 2 * ScanElements)
                k = 0
                For i = 1 To ScanElements
                    Estratto = BitConverter.ToInt16(ElementLetti, k)
                    k = k + 2
                    If Estratto > J2Buffer(i) Then J2Buffer(i) = Estratto
                Next
                ' Moves to the same sweep offset in the next slice.
                PsiPointer = PsiPointer + CampX * CampY * 2 + 1
            Next
        End Using
        ReDim ElementLetti(0)

    End Sub
    '-------------------------------------------------------------------------
    'Function per leggere tutto il cscan
    '-------------------------------------------------------------------------
    Public Function GetTheWholeCscan(ByRef CScanData As CScanData) As Boolean
        Dim CSCanNElements, ICamp, nLetti As Integer
        Dim ScanInfo(256) As Byte
        Dim PsiPointer As Long
        Dim ScanElements As Integer
        Dim IElement As Integer
        Dim CScanBytes() As Byte

        GetTheWholeCscan = False
        ICamp = 1
        ReDim ScanInfo(256)
        If My.Computer.FileSystem.FileExists(CScanData.FileName) Then

            Using AStream As IO.FileStream = New IO.FileStream(CScanData.FileName, IO.FileMode.Open, IO.FileAccess.Read)
                AStream.Seek(0, IO.SeekOrigin.Begin)
                nLetti = AStream.Read(ScanInfo, 0, 256)
            End Using

            ICamp = BitConverter.ToInt32(ScanInfo, 0)
            CScanData.CampX = BitConverter.ToInt32(ScanInfo, 4)
            CScanData.CampY = BitConverter.ToInt32(ScanInfo, 8)
            CScanData.CampDepth = BitConverter.ToInt32(ScanInfo, 12)
            CScanData.XCell = BitConverter.ToSingle(ScanInfo, 16)
            CScanData.YCell = BitConverter.ToSingle(ScanInfo, 20)
            CScanData.DepthCell = BitConverter.ToSingle(ScanInfo, 24)

            CSCanNElements = CScanData.CampX * CScanData.CampY
            ReDim CScanData.J2Buffer(CSCanNElements * CScanData.CampDepth)
            ReDim CScanBytes(2 * CSCanNElements)
            ' Same as 257 + 4*CampX: the byte after the header and timestamps.
            PsiPointer = 256 + CScanData.CampX * 4 + 1

            IElement = 0
            For i = 1 To CScanData.CampDepth
                Using AStream As IO.FileStream = New IO.FileStream(CScanData.FileName, IO.FileMode.Open, IO.FileAccess.Read)
                    AStream.Seek(PsiPointer, IO.SeekOrigin.Begin)
                    nLetti = AStream.Read(CScanBytes, 0, 2 * CSCanNElements)
                    ScanElements = 0
                    For j = 1 To CSCanNElements
                        IElement = IElement + 1
                        CScanData.J2Buffer(IElement) = BitConverter.ToInt16(CScanBytes, ScanElements)
                        ScanElements = ScanElements + 2
                    Next

                End Using
                ' The extra 1 steps over the trailing zero byte that WriteFileCScan leaves after
                ' each slice.
                PsiPointer = PsiPointer + CSCanNElements * 2 + 1
            Next
            ReDim ScanInfo(0)
            ReDim CScanBytes(0)
            GetTheWholeCscan = True
        End If

    End Function
    '--------------------------------------------------------------------
    ' Function per prendere il pointer al sweep successivo
    ' Return NRec =  -1 se non c'è ulteriore sweep
    '--------------------------------------------------------------------
    Public Function GetSweepIndex(ByRef Interpolated As Boolean, ByRef IdChannel As Integer, ByRef ClockCounter As Int32, ByRef WheelCounter As Int32) As Int32
        Static Code As String
        ' This Static local hides the SweepCounter field. It only counts calls that pass the
        ' channel check and is never read.
        Static SweepCounter As Integer
        ' =-1 fine
        GetSweepIndex = -1

        If IdChannel <= 255 Then 'Non so cosa sia 
            SweepCounter = SweepCounter + 1
            If CurrentRec < NRecMax - 16 Then
                Code = System.Text.Encoding.Default.GetString(DataBytes, CurrentRec, 2)
                Interpolated = (Code = "D1")
                CurrentRec = CurrentRec + 2
                IdChannel = BitConverter.ToInt16(DataBytes, CInt(CurrentRec))
                CurrentRec = CurrentRec + 2
                WheelCounter = BitConverter.ToInt32(DataBytes, CInt(CurrentRec))
                CurrentRec = CurrentRec + 4
                ClockCounter = BitConverter.ToInt32(DataBytes, CInt(CurrentRec))
                CurrentRec = CurrentRec + 4

                If SingleDataBytes = 2 Then
                    'qui va caricato tutto in j2
                    CurrentRec = CurrentRec + nSamplers(IdChannel) * 2
                End If

                GetSweepIndex = CurrentRec

            End If
        End If

    End Function
    '--------------------------------------------------------------------
    ' Function per prendere (1 array) i valori delle J2(ma funziona solo con j2 )
    ' Se trova fine del file = -1  
    '--------------------------------------------------------------------
    Public Function GetData(ByVal NRec As Int64, ByVal IdSample1 As Integer, ByVal IdSample2 As Integer, ByRef IdOffset As Integer, ByRef J2Buffer() As Int16) As Integer
        GetData = -1

        If CurrentRec < NRecMax - 16 Then
            GetData = 1
            ' Lands on sample IdSample1 once the next four steps skip the 12-byte prefix. Example:
            ' NRec 440, IdSample1 5, 2-byte data gives 440+8+12 = 460.
            CurrentRec = NRec + (IdSample1 - 1) * SingleDataBytes
            CurrentRec = CurrentRec + 2
            CurrentRec = CurrentRec + 2
            CurrentRec = CurrentRec + 4
            CurrentRec = CurrentRec + 4

            If CurrentRec < NRecMax - 16 Then
                If SingleDataBytes = 2 Then
                    For k = IdSample1 To IdSample2
                        J2Buffer(IdOffset + 1) = BitConverter.ToInt16(DataBytes, CInt(CurrentRec))
                        CurrentRec = CurrentRec + SingleDataBytes
                        IdOffset = IdOffset + 1
                    Next
                End If
            End If
        End If

    End Function
    ''' <summary>
    ''' Frees the file buffer. Load or ReLoad must run again before any record reader is used.
    ''' </summary>
    Public Sub ResetData()
        ReDim DataBytes(0)
    End Sub
    'Function per prendere un'immagine trasversali da file
    Public Sub GetBscanFromBuffer(ByVal Path As String, ByVal SystemConfig As GPRConfigurationNET.GPR_System_Configuration, ByVal IdSwath As Integer, ByVal IdChannel As Integer, ByVal DataType As Integer, ByVal IdSweep_Min As Integer, ByVal IdSweep_Max As Integer, ByVal IdSampleMin As Integer, ByVal IdSampleMax As Integer, ByRef IdOffset As Integer, ByRef J2Buffer() As Int16)
        Static ReadingList As Boolean = True 'A true legge tutti i files .Scan e poi sarà messo a false
        Static Swaths As New Collection 'Collection con informazioni sui vari file scan
        Dim X_Min, X_Max As Single ' limiti in ascissa della B-Scan richiesto
        Static SwathIn As Integer = 0 'Swath attuale di cui sono caricati i dati
        Static DataIn As Integer = 0 'Tipo di dato attuale
        Static SXmin, SXmax As Single 'Posizione x minima/massima della B-Scan attualmente caricata in memoria.
        Static BScanDatas() As DataManagerNET.BScanData 'Array che dovrà contenere i dati
        Dim i, j, Ic, h As Integer
        Dim ibScan, bScanPointer, ASample As Integer
        Dim GPR_SYSTEM_Channel As GPRConfigurationNET.GPR_SYSTEM_Channel
        Dim Files As ReadOnlyCollection(Of String) 'File presenti nella cartella
        Dim ScanDxi As ScanFileInfo
        Dim NewScanDxi As ScanFileInfo
        If ReadingList Then
            'Aggiorna la lista
            If Path Is Nothing Then Return
            Files = My.Computer.FileSystem.GetFiles(Path, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, "*.Scan")
            Swaths.Clear()
            For i = 0 To Files.Count - 1
                ' Sets the FileName field before ReadHeader, and each file's header is read before
                ' ScanFileInfo.Init receives this reader.
                FileName = Files.Item(i).ToString
                ReadHeader(FileName)
                NewScanDxi = New ScanFileInfo
                NewScanDxi.Init(Me)
                Swaths.Add(NewScanDxi)
            Next
            ReadingList = False
        End If

        ' Configuration channels are zero-based while channel ids are one-based.
        GPR_SYSTEM_Channel = SystemConfig.Channels(IdChannel - 1)
        X_Min = (IdSweep_Min - 1) * GPR_SYSTEM_Channel.XCell + GPR_SYSTEM_Channel.Xs
        X_Max = (IdSweep_Max - 1) * GPR_SYSTEM_Channel.XCell + GPR_SYSTEM_Channel.Xs
        ' Reload happens when either end of the requested x range falls outside the cached window,
        ' or when the swath or data type differs from the one cached.
        If SwathIn <> IdSwath Or DataIn <> DataType Or X_Min < SXmin Or X_Min > SXmax Or X_Max < SXmin Or X_Max > SXmax Then
            SXmin = X_Min - 5
            ' Pads the window 5 below and at least 100 above the start. Example: X_Min 20, X_Max
            ' 50 gives a window of 15..120.
            SXmax = Math.Max(X_Max, X_Min + 100) ' prima era Xmin + 1000 !
            ' The buffers take their sample counts from a file of this swath and data type.
            For ibScan = 1 To Swaths.Count
                ' When several files match, the header read last sets nChannels and nSamplers.
                If Swaths.Item(ibScan).DataType = DataType And Swaths.Item(ibScan).IdSwath = IdSwath Then ReadHeader(Swaths.Item(ibScan).FileName)
            Next
            ReDim BScanDatas(nChannels)
            For ibScan = 1 To nChannels
                BScanDatas(ibScan) = New BScanData
                ' Sweep index of the window start for this channel, at least 1. The end index is
                ' pushed at least 1024 sweeps further. Example: Xs 0, XCell 0.05, window 15..120
                ' gives 301 and 2401.
                bScanPointer = Math.Max(1, (SXmin - SystemConfig.Channels.Item(ibScan - 1).Xs) / SystemConfig.Channels.Item(ibScan - 1).XCell + 1)
                h = Math.Max(bScanPointer + 1024, (SXmax - SystemConfig.Channels.Item(ibScan - 1).Xs) / SystemConfig.Channels.Item(ibScan - 1).XCell + 1)
                BScanDatas(ibScan).Init(nSamplers(ibScan), bScanPointer, h)
            Next
            For ibScan = 1 To Swaths.Count
                ScanDxi = Swaths.Item(ibScan)
                If ScanDxi.DataType = DataType And ScanDxi.IdSwath = IdSwath Then
                    ' Load reads the header only while StartDataRec is 0, so each file's header is
                    ' read here to refresh its offsets and sample counts.
                    ReadHeader(ScanDxi.FileName)
                    Load(ScanDxi.FileName)
                    For Ic = 1 To nChannels
                        bScanPointer = (SXmin - SystemConfig.Channels(Ic - 1).Xs) / SystemConfig.Channels(Ic - 1).XCell + 1
                        h = (SXmax - SystemConfig.Channels(Ic - 1).Xs) / SystemConfig.Channels(Ic - 1).XCell + 1
                        ' Each matching file appends its sweeps to the channel's cache buffer
                        ' through the ByRef IdOffset.
                        GetBScan(Ic, bScanPointer, h, 1, ScanDxi.nSamplers(Ic), BScanDatas(Ic).IdOffset, BScanDatas(Ic).J2Buffer)
                    Next
                End If
            Next
            SwathIn = IdSwath
            DataIn = DataType
        End If
        For i = IdSweep_Min To IdSweep_Max
            ' Sample before the first wanted one, counted from the cache's first sweep. Example:
            ' first sweep 301, 512 samples, sweep 303, IdSampleMin 1 gives 1024, so the first
            ' value read is at 1025.
            ASample = (i - BScanDatas(IdChannel).IDSweepMin) * BScanDatas(IdChannel).NSamplers + IdSampleMin - 1
            For j = IdSampleMin To IdSampleMax
                IdOffset = IdOffset + 1
                ASample = ASample + 1
                J2Buffer(IdOffset) = BScanDatas(IdChannel).J2Buffer(ASample)
            Next
        Next
    End Sub

End Class
