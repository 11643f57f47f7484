''' <summary>
''' Holds one scan: a block of up to MaxSweep sweeps from the configured channels, kept as sample
''' values in one flat Short buffer plus a DXI_Sweep record per sweep, and written to disk when
''' full. One of the two Init overloads must run first; the second continues a swath from a previous
''' scan, numbering the scan one higher and starting each channel's sweep range just after the
''' previous scan's. AddSweep appends acquired sweeps and flushes through WriteFileScan on reaching
''' MaxSweep, while WriteEndAcq flushes a partial block at the end of acquisition. GetData,
''' GetLayerMax, GetAllDataReal and Inside read back by global sweep number, turning it into a
''' buffer position through the channel's NRec table. After ResetData the NoData flag makes those
''' readers fill zeros or only advance offsets, and DataReLoad refills the sample buffer from the
''' scan file.
''' </summary>
Friend Class DXI_Scan
    ''' <summary>
    ''' Indexed by channel Id rather than by position in the configuration, so every configured Id
    ''' must lie between 0 and nChannels.
    ''' </summary>
    Public Channels() As DXI_Channel
    Public IdSwath As Integer
    Public IDScan As Integer
    Public nChannels As Integer
    Public IdChannel() As Integer
    ''' <summary>
    ''' Samples stored per sweep for each channel Id: the configured count capped at
    ''' MaxSamplersForSweep, e.g. 512 configured with a cap of 256 stores 256.
    ''' </summary>
    Public nSamplers() As Integer
    Public WheelCounter() As Integer
    Public TimeStamp() As Double
    Public X() As Single
    Public Code() As Integer
    Public ConfigName As String
    ''' <summary>
    ''' Init replaces this with its own copy, so clearing it in WriteFileScanOld leaves the caller's
    ''' collection unchanged.
    ''' </summary>
    Public ProcessingSteps As New Collection
    Public IsFull As Boolean = False
    Public MyDataType As Integer
    Private SystemConfig As GPRConfigurationNET.GPR_System_Configuration
    ''' <summary>
    ''' Capacity of MyLongJ2Buffer, MaxSweep times the largest configured sample count.
    ''' </summary>
    Private MaxCamp As Long
    Private Version As String
    ''' <summary>
    ''' Bytes per stored sample; WriteFileScanOld writes only the low byte of each sample when this
    ''' is not 2.
    ''' </summary>
    Private SingleDataBytes As Short = 2
    Private StartDataRec As Long
    ''' <summary>
    ''' Running byte size of the file WriteFileScanOld builds: header, channel and step blocks
    ''' counted in Init, plus each added sweep's header and samples.
    ''' </summary>
    Private CurrentRec As Long
    ''' <summary>
    ''' Number of sweep records in MySweeps, which are filled from index 1; reaching MaxSweep
    ''' triggers a write that sets it back to zero.
    ''' </summary>
    Private SWeepCounter As Integer
    Private ZonePath As String
    Private FileScan As String
    ''' <summary>
    ''' All sweeps' samples back to back, each sweep's block starting at the offset stored in its
    ''' DXI_Sweep.IndexBuffer.
    ''' </summary>
    Private MyLongJ2Buffer() As Short
    Private MySweeps() As DXI_Sweep
    ''' <summary>
    ''' False after Init or DataReLoad, True after ResetData; while True the read methods fill zeros
    ''' or only move offsets.
    ''' </summary>
    Private NoData As Boolean = True

    ''' <summary>
    ''' Native routines; each call hands over an array element ByRef together with a count, so the
    ''' routine works from that element's position over the following values.
    ''' </summary>
    Private Declare Sub ConvInt2ToReal Lib "GredDXIF6.DLL" (ByRef Camp As Integer, ByRef J2Buffer As Short, ByRef Value As Single)
    Private Declare Sub VMaxInt2 Lib "GredDXIF6.DLL" (ByRef j2Max As Short, ByRef camp As Integer, ByRef J2Buffer As Short)
    ''' <summary>
    ''' Sets up the first scan of a swath, where each channel's sweep range is 1 to MaxSweep.
    ''' CurrentRec starts at the header size WriteFileScanOld lays out: 282 fixed bytes, 14 per
    ''' channel and 130 per processing step, e.g. 2 channels and 1 step give 282 + 28 + 130 = 440.
    ''' </summary>
    Public Sub Init(ByRef System_Config As GPRConfigurationNET.GPR_System_Configuration, ByVal MaxSamplersForSweep As Integer, ByVal Processing_Steps As Collection, ByVal Zone_Path As String, ByRef Swath As Swath, ByVal Id_Scan As Integer)
        Dim I As Integer
        SystemConfig = System_Config
        nChannels = SystemConfig.Channels.Count
        ReDim Channels(nChannels), nSamplers(nChannels)
        ConfigName = SystemConfig.Name
        ZonePath = Zone_Path
        IdSwath = Swath.IdSwath
        IDScan = Id_Scan
        ProcessingSteps = Processing_Steps
        SWeepCounter = 0
        CurrentRec = 282 + SystemConfig.Channels.Count * 14 + ProcessingSteps.Count * 130
        ' The sample buffer is sized from the largest channel's sample count.
        Dim MaxSamples As Integer = 0
        For I = 0 To SystemConfig.Channels.Count - 1
            MaxSamples = Math.Max(MaxSamples, SystemConfig.Channels(I).NSamples)
        Next I
        ' Example: a MaxSweep of 1000 and a largest channel of 512 samples give 512000 Short
        ' slots; the MaxSamplersForSweep cap is not applied to this size.
        MaxCamp = MaxSweep * MaxSamples
        ReDim MyLongJ2Buffer(MaxCamp), MySweeps(MaxSweep)
        For I = 0 To SystemConfig.Channels.Count - 1
            Dim IdCh As Integer = SystemConfig.Channels(I).Id
            Channels(IdCh) = New DXI_Channel
            nSamplers(IdCh) = Math.Min(SystemConfig.Channels(I).NSamples, MaxSamplersForSweep)
            ' MyDataType is passed as it currently stands, so it has to be set before Init for the
            ' channel to receive it.
            Channels(IdCh).Init(SystemConfig.Channels(I), 1, MaxSweep, MyDataType)
        Next I
        ' The copy is taken after CurrentRec, which was computed from the caller's step count.
        ProcessingSteps = New Collection
        For I = 1 To Processing_Steps.Count
            ProcessingSteps.Add(Processing_Steps.Item(I))
        Next I
        NoData = False
    End Sub
    ''' <summary>
    ''' Continues a swath after PreviousScan: same swath, scan number plus one, and each channel's
    ''' sweep range follows on, e.g. a previous IdSweepMax of 1000 with MaxSweep 1000 gives 1001 to
    ''' 2000. PreviousScan.Channels needs an entry for every configured channel Id.
    ''' </summary>
    Public Sub Init(ByRef System_Config As GPRConfigurationNET.GPR_System_Configuration, ByVal MaxSamplersForSweep As Integer, ByVal Processing_Steps As Collection, ByVal Zone_Path As String, ByRef PreviousScan As DXI_Scan)
        SystemConfig = System_Config
        nChannels = SystemConfig.Channels.Count
        ReDim Channels(nChannels), nSamplers(nChannels)
        ConfigName = SystemConfig.Name
        ZonePath = Zone_Path
        IdSwath = PreviousScan.IdSwath
        IDScan = PreviousScan.IDScan + 1
        ProcessingSteps = Processing_Steps
        SWeepCounter = 0
        CurrentRec = 282 + SystemConfig.Channels.Count * 14 + ProcessingSteps.Count * 130
        Dim MaxSamples As Integer = 0
        For I As Integer = 0 To SystemConfig.Channels.Count - 1
            MaxSamples = Math.Max(MaxSamples, SystemConfig.Channels(I).NSamples)
        Next I
        MaxCamp = MaxSweep * MaxSamples
        ReDim MyLongJ2Buffer(MaxCamp), MySweeps(MaxSweep)
        For I As Integer = 0 To SystemConfig.Channels.Count - 1
            Dim IdCh As Integer = SystemConfig.Channels(I).Id
            Channels(IdCh) = New DXI_Channel
            Channels(IdCh).IdSweepMin = PreviousScan.Channels(IdCh).IdSweepMax + 1
            nSamplers(IdCh) = Math.Min(SystemConfig.Channels(I).NSamples, MaxSamplersForSweep)
            Channels(IdCh).Init(SystemConfig.Channels(I), PreviousScan.Channels(IdCh).IdSweepMax + 1, PreviousScan.Channels(IdCh).IdSweepMax + MaxSweep, MyDataType)
        Next I
        ProcessingSteps = New Collection
        For I As Integer = 1 To Processing_Steps.Count
            ProcessingSteps.Add(Processing_Steps.Item(I))
        Next I
        NoData = False
    End Sub
    ''' <summary>
    ''' Converts the channel's stored sweeps to Single, appending NSamples values per sweep into
    ''' Value from index 1 + IdOffset and advancing IdOffset by the same amount, so repeated calls
    ''' over channels can fill one array; Value must hold CampX times NSamples values past IdOffset.
    ''' </summary>
    Public Sub GetAllDataReal(ByVal IdChannel As Integer, ByRef IdOffset As Long, ByRef Value() As Single)
        Dim I As Integer
        Dim J2Buffer(Channels(IdChannel).NSamples) As Short
        If NoData Then
            Exit Sub
        End If
        For I = 1 To Channels(IdChannel).CampX
            ' BufferOffset is reset to 0 for each sweep, so GetData always fills J2Buffer from
            ' index 1 before the single native conversion.
            Dim BufferOffset As Integer = 0
            GetData(IdChannel, I, 1, nSamplers(IdChannel), BufferOffset, J2Buffer)
            ConvInt2ToReal(Channels(IdChannel).NSamples, J2Buffer(1), Value(1 + IdOffset))
            IdOffset = IdOffset + Channels(IdChannel).NSamples
        Next I
        ReDim J2Buffer(0)
    End Sub
    ''' <summary>
    ''' Tests whether IdSweep1..IdSweep2 overlaps the channel's sweep range and, if so, clips both
    ''' ByRef bounds to it; e.g. with range 1001..2000, a request of 900..1100 returns True and
    ''' becomes 1001..1100, while 2100..2200 returns False unchanged.
    ''' </summary>
    Public Function Inside(ByVal IdChannel As Integer, ByRef IdSweep1 As Integer, ByRef IdSweep2 As Integer) As Boolean
        Inside = True
        If (IdSweep1 > Channels(IdChannel).IdSweepMax) Or (IdSweep2 < Channels(IdChannel).IdSweepMin) Then
            Inside = False
        End If
        If Inside Then
            IdSweep1 = Math.Max(IdSweep1, Channels(IdChannel).IdSweepMin)
            IdSweep2 = Math.Min(IdSweep2, Channels(IdChannel).IdSweepMax)
        End If
    End Function
    ''' <summary>
    ''' Reduces each requested sweep to one value, the maximum over samples IdSample1..IdSample2,
    ''' written at the next J2Buffer slot as IdOffset advances once per sweep. Returns 1 when at
    ''' least one sweep was written or when NoData is set, and -1 when the request misses the
    ''' channel's range.
    ''' </summary>
    Public Function GetLayerMax(ByVal IdChannel As Integer, ByVal IdSweepMin As Integer, ByVal IdSweepMax As Integer, ByVal IdSample1 As Integer, ByVal IdSample2 As Integer, ByRef IdOffset As Long, ByRef J2Buffer() As Short) As Integer
        Dim I As Integer
        Dim IdRec As Long
        Dim Index As Integer
        Dim IndSweep As Long = 0
        Dim Std_Val As Integer
        Dim IdSweepMax1 As Integer
        Dim IdSweepMin1 As Integer
        Dim nc As Integer
        ' Value left in a slot when no samples are held (MaxCamp below 1); detection data uses 0
        ' instead.
        Std_Val = 32000
        If MyDataType = DataTypes3.Typ_Detect Then Std_Val = 0

        If NoData Then
            GetLayerMax = 1
            ' Without data only the offset moves, one slot per requested sweep, so callers'
            ' positions stay aligned.
            For I = IdSweepMin To IdSweepMax
                IdOffset = IdOffset + 1
            Next I
        Else
            GetLayerMax = -1
            IdSweepMin1 = Math.Max(IdSweepMin, Channels(IdChannel).IdSweepMin)
            IdSweepMax1 = Math.Min(IdSweepMax, Channels(IdChannel).IdSweepMax)
            ' Requested sweeps before the channel's first sweep keep their slots unwritten but
            ' counted, e.g. starting at 990 when the channel starts at 1001 skips 11 slots.
            For I = IdSweepMin To Channels(IdChannel).IdSweepMin - 1
                IdOffset = IdOffset + 1
            Next I
            nc = IdSample2 - IdSample1 + 1
            IndSweep = 0
            For I = IdSweepMin1 To IdSweepMax1
                IdOffset = IdOffset + 1
                ' Index is the sweep's 1-based position within this scan, and NRec(Index) is used
                ' as the buffer position of its first sample; e.g. sweep 1003 of a channel
                ' starting at 1001 has Index 3.
                Index = I - Channels(IdChannel).IdSweepMin + 1
                IdRec = Channels(IdChannel).NRec(Index) + (IdSample1 - 1)
                GetLayerMax = 1
                J2Buffer(IdOffset) = Std_Val
                If (NoData Or MaxCamp < 1) Then
                    J2Buffer(IdOffset) = Std_Val
                ElseIf nc > 1 Then
                    ' With more than one sample in the window, the native routine scans nc values
                    ' starting at the window's first sample.
                    VMaxInt2(J2Buffer(IdOffset), nc, MyLongJ2Buffer(IdRec))
                    IndSweep = IndSweep + J2Buffer(IdOffset)
                Else
                    J2Buffer(IdOffset) = MyLongJ2Buffer(IdRec)
                    IndSweep = IndSweep + J2Buffer(IdOffset)
                End If
            Next I
        End If
    End Function
    ''' <summary>
    ''' Copies samples IdSample1..IdSample2 of one sweep into J2Buffer from IdOffset + 1, advancing
    ''' IdOffset per sample. Returns 1 when copied (zeros when NoData is set) and -1, with IdOffset
    ''' untouched, when the sweep lies outside the channel's range.
    ''' </summary>
    Public Function GetData(ByVal IdChannel As Integer, ByVal IdSweep As Integer, ByVal IdSample1 As Integer, ByVal IdSample2 As Integer, ByRef IdOffset As Long, ByRef J2Buffer() As Short) As Integer
        Dim IdRec As Long
        Dim I As Integer
        Dim Index As Integer
        Dim IndSweep As Long = 0
        If NoData Then
            GetData = 1
            For I = IdSample1 To IdSample2
                J2Buffer(IdOffset + 1) = 0
                IdOffset = IdOffset + 1
            Next I
        Else
            GetData = -1
            If (IdSweep >= Channels(IdChannel).IdSweepMin) And (IdSweep <= Channels(IdChannel).IdSweepMax) Then
                Index = Math.Max(IdSweep - Channels(IdChannel).IdSweepMin + 1, 1)
                ' IdRec points at sample IdSample1; e.g. an NRec value of 2048 and IdSample1 of 5
                ' start copying at 2052.
                IdRec = Channels(IdChannel).NRec(Index) + (IdSample1 - 1)
                GetData = 1
                For I = IdSample1 To IdSample2
                    If (NoData Or MaxCamp < 1) Then
                        J2Buffer(IdOffset + 1) = 0
                    Else
                        J2Buffer(IdOffset + 1) = MyLongJ2Buffer(IdRec)
                    End If
                    IdRec = IdRec + 1
                    IdOffset = IdOffset + 1
                Next I
            End If
        End If
    End Function
    ''' <summary>
    ''' Appends one acquired sweep of IdChannel, whose samples sit in J2Buffer from index 1. Returns
    ''' -1 if ClockCounter is not above the last one accepted for that channel, otherwise the number
    ''' of sweeps now held, which is 0 right after the block reached MaxSweep and was written.
    ''' </summary>
    Public Function AddSweep(ByVal IdChannel As Integer, ByVal Code As Integer, ByVal ClockCounter As Integer, ByVal TimeStamp As Double, ByVal WheelCounter As Integer, ByVal X As Single, ByVal J2Buffer() As Short) As Integer
        ' A Static local in an instance method, so each scan keeps its own running sample
        ' position; WriteFileScan does not reset it.
        Static SampleCounter As Long = 0
        Dim I As Integer
        ' Last accepted clock per channel Id, so a repeated or older clock is dropped; channel Ids
        ' must be 256 or below.
        Static LastClockCounter(256) As Integer
        Dim IdOffset As Long
        AddSweep = -1
        If LastClockCounter(IdChannel) < ClockCounter Then
            LastClockCounter(IdChannel) = ClockCounter
            AddSweep = 0
            IdOffset = SampleCounter
            ' The channel decides from the sample position whether this begins a new sweep; only
            ' then is a DXI_Sweep record created and the counters advanced.
            If Channels(IdChannel).NewSweep(IdOffset) Then
                SWeepCounter = SWeepCounter + 1
                ' 12 bytes for the per-sweep header that WriteFileScanOld writes (marker, channel,
                ' wheel, clock) plus 2 bytes per sample, e.g. 256 samples add 524.
                CurrentRec = CurrentRec + 12 + nSamplers(IdChannel) * SingleDataBytes
                SampleCounter = SampleCounter + nSamplers(IdChannel)
                MySweeps(SWeepCounter) = New DXI_Sweep
                MySweeps(SWeepCounter).IdChannel = IdChannel
                MySweeps(SWeepCounter).Code = Code
                MySweeps(SWeepCounter).ClockCounter = ClockCounter
                MySweeps(SWeepCounter).TimeStamp = TimeStamp
                MySweeps(SWeepCounter).WheelCounter = WheelCounter
                MySweeps(SWeepCounter).X = X
                MySweeps(SWeepCounter).NSamplers = nSamplers(IdChannel)
                MySweeps(SWeepCounter).IndexBuffer = IdOffset
            End If
            ' Samples are copied whether or not NewSweep returned True; when it did not,
            ' SampleCounter has not moved, so the next sweep writes over the same slots.
            For I = 1 To nSamplers(IdChannel)
                MyLongJ2Buffer(IdOffset) = J2Buffer(I)
                IdOffset = IdOffset + 1
            Next I
            ' Reaching MaxSweep marks the scan full and writes it, which sets SWeepCounter to 0
            ' before it is returned.
            If SWeepCounter = MaxSweep Then
                IsFull = True
                WriteFileScan()
            End If
            AddSweep = SWeepCounter
        End If
    End Function

    Public Sub WriteFileScan()
        ' The shared module receives the whole block; the counters reset below leave WriteEndAcq
        ' nothing pending, and the scan is then registered with MemoryManager.
        DXI_General_Module.WriteFileScan(MyDataType, IdSwath, IDScan, ConfigName, Channels, SWeepCounter, MySweeps, MyLongJ2Buffer)

        'Azzera paramentri
        CurrentRec = 0
        SWeepCounter = 0
        MemoryManager.AddNewScan(Me)
    End Sub
    ''' <summary>
    ''' Builds the whole file in one byte array of CurrentRec bytes and writes it once: 'VH01'; 'SW'
    ''' and 'SC' with 2-byte swath and scan numbers; 'CF' with the configuration name in 256 bytes;
    ''' 'TY', 'NC' and 'NP' with 2-byte values; then 14 bytes per channel, 130 per processing step
    ''' and 12 plus the samples per sweep.
    ''' </summary>
    Public Sub WriteFileScanOld()
        Dim I As Integer
        Dim J As Integer
        Dim Id As Integer
        Dim Buffer() As Byte
        Dim ClockBuffer() As Byte
        Dim WheelBuffer() As Byte
        Dim IdChBuff() As Byte
        Dim MarkerBuffer() As Byte
        Dim ProcCode As String
        Static BufVersion() As Byte
        Static HeaderBuffer() As Byte

        ' Nothing is written for this application type.
        If MyVar.ApplicationType = OrfeusApp Then
            Exit Sub
        End If

        ReDim Buffer(CurrentRec - 1)
        ProcessingSteps.Clear()
        If MyDataType = DataTypes3.Typ_Raw Then
            If (MyVar.PostProcessingActive) Then
                Exit Sub
            Else
                ProcCode = "RAW_"
            End If
        Else
            ' Processed data is written only when exactly one of PostProcessingActive and
            ' WriteProcessedFilesDuringAcq is True; raw data only when post-processing is off.
            If (Not MyVar.PostProcessingActive And Not MyVar.WriteProcessedFilesDuringAcq) Or (MyVar.PostProcessingActive And MyVar.WriteProcessedFilesDuringAcq) Then
                Exit Sub
            Else
                ProcCode = "PRC_"
                ' Step names follow the data type's rank in DataTypes3, each later type adding one
                ' name, e.g. a migrated type lists Standard Process and Migration.
                If MyDataType > DataTypes3.Typ_Raw Then
                    ProcessingSteps.Add("Standard Process")
                End If
                If MyDataType > DataTypes3.Typ_Processed Then
                    ProcessingSteps.Add("Migration")
                End If
                If MyDataType > DataTypes3.Typ_Migrated Then
                    ProcessingSteps.Add("Detection")
                End If
            End If
        End If

        Id = 1
        ' Names run RAW_000001.Scan, RAW_000002.Scan and so on, as Mid drops the leading 1 of
        ' 1000000 + Id; the loop keeps the first number with no existing file.
        FileScan = ZonePath & "\" & ProcCode & Mid(1000000 + Id, 2) & ".Scan"
        Do Until My.Computer.FileSystem.FileExists(FileScan) = False
            Id = Id + 1
            FileScan = ZonePath & "\" & ProcCode & Mid(1000000 + Id, 2) & ".Scan"
        Loop
        'Scrittura Versione
        HeaderBuffer = System.Text.Encoding.Default.GetBytes("VH01")
        Buffer(0) = HeaderBuffer(0)
        Buffer(1) = HeaderBuffer(1)
        Buffer(2) = HeaderBuffer(2)
        Buffer(3) = HeaderBuffer(3)

        'Codice Swath
        BufVersion = System.Text.Encoding.Default.GetBytes("SW")
        Buffer(4) = BufVersion(0)
        Buffer(5) = BufVersion(1)
        ' Only the low 2 bytes of the Integer are stored, as for the other 2-byte fields below.
        BufVersion = System.BitConverter.GetBytes(IdSwath)
        Buffer(6) = BufVersion(0)
        Buffer(7) = BufVersion(1)

        'Codice Scan
        BufVersion = System.Text.Encoding.Default.GetBytes("SC")
        Buffer(8) = BufVersion(0)
        Buffer(9) = BufVersion(1)
        BufVersion = System.BitConverter.GetBytes(IDScan)
        Buffer(10) = BufVersion(0)
        Buffer(11) = BufVersion(1)

        'Nome Configurazione
        BufVersion = System.Text.Encoding.Default.GetBytes("CF")
        Buffer(12) = BufVersion(0)
        Buffer(13) = BufVersion(1)

        ' Each character contributes the first byte of its Default-encoding form; the name is cut
        ' or zero-padded to fill bytes 14 to 269.
        For I = 1 To 256
            If I <= Len(ConfigName) Then
                BufVersion = System.Text.Encoding.Default.GetBytes(Mid(ConfigName, I, 1))
                Buffer(13 + I) = BufVersion(0)
            Else
                Buffer(13 + I) = &H0
            End If
        Next I

        'DataTYpe
        BufVersion = System.Text.Encoding.Default.GetBytes("TY")
        Buffer(270) = BufVersion(0)
        Buffer(271) = BufVersion(1)
        BufVersion = System.BitConverter.GetBytes(SingleDataBytes)
        Buffer(272) = BufVersion(0)
        Buffer(273) = BufVersion(1)

        'Numero Canali
        BufVersion = System.Text.Encoding.Default.GetBytes("NC")
        Buffer(274) = BufVersion(0)
        Buffer(275) = BufVersion(1)
        BufVersion = System.BitConverter.GetBytes(nChannels)
        Buffer(276) = BufVersion(0)
        Buffer(277) = BufVersion(1)

        'Numero Processing 
        BufVersion = System.Text.Encoding.Default.GetBytes("NP")
        Buffer(278) = BufVersion(0)
        Buffer(279) = BufVersion(1)
        BufVersion = System.BitConverter.GetBytes(ProcessingSteps.Count)
        Buffer(280) = BufVersion(0)
        Buffer(281) = BufVersion(1)
        ' Id marks the last byte written; the channel and step blocks write from Id + 1 onward.
        Id = 281

        'Scrive i canali
        For J = 1 To nChannels
            ' Channels without stored samples get no block, and channel Ids here are taken as 1 to
            ' nChannels.
            If nSamplers(J) > 0 Then
                'Codice Canale
                BufVersion = System.Text.Encoding.Default.GetBytes("CH")
                Buffer(Id + 1) = BufVersion(0)
                Buffer(Id + 2) = BufVersion(1)
                BufVersion = System.BitConverter.GetBytes(CShort(J))
                Buffer(Id + 3) = BufVersion(0)
                Buffer(Id + 4) = BufVersion(1)
                BufVersion = System.BitConverter.GetBytes(nSamplers(J))
                Buffer(Id + 5) = BufVersion(0)
                Buffer(Id + 6) = BufVersion(1)

                'IdSweepMin & IdSweepMax
                HeaderBuffer = System.BitConverter.GetBytes(Channels(J).IdSweepMin)
                Buffer(Id + 7) = HeaderBuffer(0)
                Buffer(Id + 8) = HeaderBuffer(1)
                Buffer(Id + 9) = HeaderBuffer(2)
                Buffer(Id + 10) = HeaderBuffer(3)
                HeaderBuffer = System.BitConverter.GetBytes(Channels(J).IdSweepMax)
                Buffer(Id + 11) = HeaderBuffer(0)
                Buffer(Id + 12) = HeaderBuffer(1)
                Buffer(Id + 13) = HeaderBuffer(2)
                Buffer(Id + 14) = HeaderBuffer(3)

                Id = Id + 14
            End If
        Next J

        'Nome Processing
        For J = 1 To ProcessingSteps.Count
            BufVersion = System.Text.Encoding.Default.GetBytes("PR")
            Buffer(Id + 1) = BufVersion(0)
            Buffer(Id + 2) = BufVersion(1)
            Id = Id + 2
            I = 1
            ' Each step name is cut or zero-padded to 128 bytes after its 'PR' tag.
            Do
                If I <= Len(ProcessingSteps.Item(J)) Then
                    BufVersion = System.Text.Encoding.Default.GetBytes(Mid(ProcessingSteps.Item(J), I, 1))
                    Buffer(Id + I) = BufVersion(0)
                Else
                    Buffer(Id + I) = &H0
                End If
                I = I + 1
            Loop Until I > 128
            Id = Id + 128
        Next J

        ' From here on Id points at the next free byte rather than the last one written.
        Id = Id + 1
        Dim BufferSweepsIndex As Long = 0
        BufferSweepsIndex = Id
        For I = 1 To SWeepCounter
            'SweepMarker & CodiceCanale
            MarkerBuffer = System.Text.Encoding.Default.GetBytes("D" & MySweeps(I).Code)
            IdChBuff = System.BitConverter.GetBytes(MySweeps(I).IdChannel)
            WheelBuffer = System.BitConverter.GetBytes(MySweeps(I).WheelCounter)
            ClockBuffer = System.BitConverter.GetBytes(MySweeps(I).ClockCounter)
            Buffer(Id) = MarkerBuffer(0)
            Buffer(Id + 1) = MarkerBuffer(1)
            Buffer(Id + 2) = IdChBuff(0)
            Buffer(Id + 3) = IdChBuff(1)
            Id = Id + 4
            'WheelCounter & TimeStamp
            For J = 0 To 3
                Buffer(Id + J) = WheelBuffer(J)
                Buffer(Id + J + 4) = ClockBuffer(J)
            Next J
            Id = Id + 8

            For J = 1 To MySweeps(I).NSamplers
                ' Samples are read from the sweep's own block, starting at its IndexBuffer.
                BufVersion = System.BitConverter.GetBytes(MyLongJ2Buffer(J + MySweeps(I).IndexBuffer - 1))
                Buffer(Id) = BufVersion(0)
                If SingleDataBytes = 2 Then
                    Buffer(Id + 1) = BufVersion(1)
                End If
                Id = Id + SingleDataBytes
            Next J
        Next I

        ' False replaces any file content rather than appending, though the naming loop has
        ' already chosen a name with no file.
        My.Computer.FileSystem.WriteAllBytes(FileScan, Buffer, False)

        'Azzera paramentri
        CurrentRec = 0
        SWeepCounter = 0
        ReDim Buffer(0)
        MemoryManager.AddNewScan(Me)
    End Sub
    ''' <summary>
    ''' Writes a final partial block at the end of acquisition; nothing is written when no sweeps
    ''' are pending.
    ''' </summary>
    Public Sub WriteEndAcq()
        If SWeepCounter > 0 Then
            WriteFileScan()
        End If
    End Sub
    ''' <summary>
    ''' Reloads this scan's samples from FileScan into a fresh MyLongJ2Buffer, packing sweeps back
    ''' to back in record order. The first pass over DXI_In only counts calls to size ID_ScanStart;
    ''' the second, after ResetGetSweep, stores each positive index from position 1. The result is
    ''' only ever set to True.
    ''' </summary>
    Public Function DataReLoad() As Boolean
        Dim DXI_In_SCan As New DXI_In
        Dim Clock As Integer
        Dim cont As Integer = 0
        Dim ID_ScanStart() As Long
        Dim Interpolated As Boolean
        Dim IdCh As Integer
        Dim Wheel As Integer
        Dim Index As Long = 0
        Dim IndexBuffer As Long
        Dim I As Integer

        DataReLoad = True
        NoData = False
        MemoryManager.AddNewScan(Me)
        DXI_In_SCan.Load(FileScan)

        While Index >= 0
            Index = DXI_In_SCan.GetSweepIndex(Interpolated, IdCh, Clock, Wheel)
            cont = cont + 1
        End While

        ReDim ID_ScanStart(cont)
        cont = 0
        Index = 0
        DXI_In_SCan.ResetGetSweep()
        While Index >= 0
            Index = DXI_In_SCan.GetSweepIndex(Interpolated, IdCh, Clock, Wheel)
            If Index > 0 Then
                cont = cont + 1
                ID_ScanStart(cont) = Index
            End If
        End While

        ' At most MaxSweep sweeps are read back, because MySweeps supplies each one's sample
        ' count.
        cont = Math.Min(cont, MaxSweep)
        ReDim MyLongJ2Buffer(MaxCamp)
        IndexBuffer = 0
        For I = 1 To cont
            ' MySweeps(I).NSamplers must still hold the count from acquisition, since it sets both
            ' how much is read and where the next sweep starts.
            Call DXI_In_SCan.GetData(ID_ScanStart(I), 1, MySweeps(I).NSamplers, IndexBuffer, MyLongJ2Buffer)
            IndexBuffer = IndexBuffer + MySweeps(I).NSamplers
        Next I
        DXI_In_SCan.ResetData()
        DXI_In_SCan = Nothing

    End Function
    ''' <summary>
    ''' Releases the sweep records, channel data and arrays, drops the configuration and sets
    ''' NoData, after which GetData fills zeros and GetLayerMax only moves offsets. Channels(1) to
    ''' Channels(nChannels) must exist. The result is only ever set to True.
    ''' </summary>
    Public Function ResetData() As Boolean
        For I As Integer = 1 To SWeepCounter
            MySweeps(I) = Nothing
        Next I
        For I As Integer = 1 To nChannels
            Channels(I).ResetData()
        Next I
        ReDim nSamplers(0)
        ReDim MyLongJ2Buffer(0)
        ReDim MySweeps(0)
        ReDim WheelCounter(0)
        ReDim TimeStamp(0)
        ReDim X(0)
        ReDim Code(0)
        SystemConfig = Nothing
        NoData = True
        ResetData = True
        SWeepCounter = 0
    End Function
End Class
