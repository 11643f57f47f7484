' Turns the stream of radar sweeps from the acquisition hardware into stored raw, processed and
' detection traces for one swath. Init loads the system configuration and orders the channels by Y
' position. The first ACQ_AddSweep call runs ACQ_Initialize, which sets up the native processing
' library and the buffers. Each sweep then gets a wheel direction correction and a cursor update
' driven by the first channel, and its raw trace is stored. When the last channel of a scan has
' arrived, the scan goes through GPR_SetTScan and GPR_GetTScan, and the output is written back to
' the swath as three more trace types. Without GPS, the first channel also feeds radar-time
' positions into the swath's trajectory manager.
Imports System.Runtime.InteropServices
Imports GPRConfigurationNET

Friend Class ACQ_BlackBox_Scan

    'aray
    Public AntennasArrays As New Collection
    'swath corrente
    Public MySwath As Swath
    Public IdSwath As Integer
    Public IdScan As Integer
    'stato canali ultimo cpl_aqc (0=dato mancante, 1=dato ripristinato inserito, 2=dato presente)
    Public ChannelStatus() As Short
    'indica se rawBuffer, ProcessedBuffer, MyBuffer, MyX, MyWheelCounter, MyClockCounter, MyTimeStmap sono pronti da essere letti
    Public DataAcquiring As Boolean = True

    ''' <summary>
    ''' Set only when a sweep of the first channel arrives, then reused by every other channel of
    ''' the same scan, so all channels are either stored or skipped together.
    ''' </summary>
    Public GoingForward As Boolean = True


    ''' <summary>
    ''' Seconds measured from the trajectory manager's reference radar timestamp.
    ''' </summary>
    Public LastTimeStamp As Double

    'canali di prima acquisizione
    Private FirstChannel As Integer = 0
    ''' <summary>
    ''' Learned at run time as the channel seen just before the first channel comes round again; it
    ''' stays 0 during the first scan.
    ''' </summary>
    Private LastChannel As Integer = 0
    ''' <summary>
    ''' Channel Id to 1-based position in Y order, and the reverse in the next array; both are sized
    ''' by the channel count, so channel Ids must lie within 0 to that count.
    ''' </summary>
    Private FromIdChannelToId() As Short
    Private FromIdToIdChannel() As Short
    ''' <summary>
    ''' Size of the ring of per-sweep metadata (clock, wheel, X, timestamp), indexed by sweep count
    ''' Mod MaxBuffer.
    ''' </summary>
    Private MaxBuffer As Integer = 64000
    Private IdSweepRaw As Integer = 0
    Private IdSweepProcessed As Integer = 0
    Private MyCursorX As Single = 0
    Private XCell, CrossCell, YTimeCell As Single

    'configurazione di sistema proveniente da "Z.gpr"
    Private MySystemConfig As New GPR_System_Configuration
    Private MyIdChannel() As Integer, MyCode() As Integer, MyClockCounter() As Integer, MyWheelCounter() As Integer
    Private MyX() As Single, MyTimeStamp() As Double
    Private RawBuffer() As Single, ProcessedBuffer() As Single, MyJ2Buffer() As Int16
    Private NChannels As Integer
    Private CampYRaw As Integer, CampYProcessed As Integer, CampYDetected As Integer
    Private eps As Single = 9
    ''' <summary>
    ''' Field initializers run before Init, so this starts at the default value of YTimeCell, zero;
    ''' its later value comes through GPR_GetInit.
    ''' </summary>
    Private sampl_Z_DET As Single = YTimeCell
    Private SamplesForLayer As Integer = 0
    Private XDelayProcess As Single = 0
    Private InvertDirection As Boolean = False
    Private nRec As Integer = 0
    ''' <summary>
    ''' 65536, used to mirror wheel counts when the encoder turns counter-clockwise.
    ''' </summary>
    Private MaxCountForWheelStep As Integer = &H10000
    Private LastAcqChannelId As Integer = 0

    ''' <summary>
    ''' Conversion between Int16 samples and Single values for Camp samples; the first element is
    ''' passed by reference and the following elements are read or written from there.
    ''' </summary>
    Private Declare Sub ConvInt2ToReal Lib "GredDXIF6.DLL" (ByRef Camp As Integer, ByRef J2Buffer As Short, ByRef Value As Single)
    Private Declare Sub ConvRealToInt2 Lib "GredDXIF6.DLL" (ByRef Camp As Integer, ByRef J2Buffer As Short, ByRef Value As Single)

    Public Sub Init(ByVal Zone_path As String, ByVal radarConfiguration As GPR_System_Configuration, ByRef Swath As Swath)
        MySystemConfig.InitFromObj(radarConfiguration)
        MyVar.ZonePath = Zone_path

        MySwath = Swath
        IdSwath = MySwath.IdSwath
        IdScan = 1
        InvertDirection = Not radarConfiguration.Encoder.Clockwise

        CampYRaw = MySystemConfig.Channels(0).Nsamples
        XCell = MySystemConfig.Channels(0).XCell

        ' The arrays get Count + 1 slots so that 1-based positions and Ids up to Count fit.
        ReDim ChannelStatus(MySystemConfig.Channels.Count)
        ReDim FromIdChannelToId(MySystemConfig.Channels.Count)
        ReDim FromIdToIdChannel(MySystemConfig.Channels.Count)
        'ordina array
        Dim colTempChan As New Collection
        Dim i As Integer, j As Integer
        For i = 0 To MySystemConfig.Channels.Count - 1
            If colTempChan.Count = 0 Then
                colTempChan.Add(MySystemConfig.Channels(i))
            Else
                ' Insertion sort by Ys into a 1-based Collection: a larger Ys is appended,
                ' otherwise it is inserted before the first entry whose Ys is not smaller. Equal
                ' Ys therefore go before the existing entry.
                If MySystemConfig.Channels(i).Ys > colTempChan(colTempChan.Count).Ys Then
                    colTempChan.Add(MySystemConfig.Channels(i))
                Else
                    j = 1
                    Do While MySystemConfig.Channels(i).Ys > colTempChan(j).Ys
                        j = j + 1
                    Loop
                    colTempChan.Add(MySystemConfig.Channels(i), , j)
                End If
            End If
        Next
        ' Example: channels with Id 0, 1, 2 and Ys 0.3, 0.1, 0.2 give positions 3, 1, 2, and
        ' FromIdToIdChannel(1..3) holds 1, 2, 0.
        For i = 1 To colTempChan.Count
            FromIdChannelToId(colTempChan(i).Id) = i
            FromIdToIdChannel(i) = colTempChan(i).Id
        Next
        colTempChan.Clear()

    End Sub

    Public Sub ResetCalibration()

    End Sub

    Public Sub InitSettings(ByRef ProcessSettingCollection As Collection)

    End Sub
    ''' <summary>
    ''' Fills caller arrays from index 1, so each must have at least NumArrays + 1 slots.
    ''' </summary>
    Public Sub GetAntennaArrays(ByRef NumArrays As Integer, ByRef NumChannelsPerArray() As Integer, ByRef Polarization() As String, ByRef Freq_MHz() As Integer)
        NumArrays = MySystemConfig.ChannelsArray.Count
        Dim i As Integer
        For i = 1 To NumArrays
            NumChannelsPerArray(i) = MySystemConfig.ChannelsArray(i - 1).Channels.count
            Polarization(i) = MySystemConfig.ChannelsArray(i - 1).Polarization
            Freq_MHz(i) = MySystemConfig.ChannelsArray(i - 1).Freq_MHz
        Next
    End Sub
    ''' <summary>
    ''' When several arrays share IdArray the last one wins; the Id must match a configured array,
    ''' because MyChannelsArray is dereferenced without a check.
    ''' </summary>
    Public Sub GetChannels(ByVal IdArray As Integer, ByRef NumChannels As Integer, ByRef IdChannel() As Integer, ByRef X() As Single, ByRef Y() As Single)
        Dim MyChan As GPR_SYSTEM_Channel
        'trova array
        Dim MyChannelsArray As GPR_SYSTEM_ChannelArray = Nothing
        Dim i As Integer
        For i = 0 To MySystemConfig.ChannelsArray.Count - 1
            If IdArray = MySystemConfig.ChannelsArray(i).Id Then
                MyChannelsArray = MySystemConfig.ChannelsArray(i)
            End If
        Next
        For i = 0 To MyChannelsArray.Channels.Count - 1
            MyChan = MyChannelsArray.Channels(i)
            IdChannel(i + 1) = MyChan.Id
            X(i + 1) = MyChan.Xs
            Y(i + 1) = MyChan.Ys
        Next
    End Sub
    ''' <summary>
    ''' IdChannel is ignored; XMin and XMax are the same value, processed sweep count times XCell,
    ''' e.g. 10 sweeps at 0.02 give 0.2.
    ''' </summary>
    Public Sub GetCurrentX(ByVal IdChannel As Integer, ByRef XMin As Single, ByRef XMax As Single, ByRef CursorX As Single)
        XMin = IdSweepProcessed * XCell
        XMax = XMin
        CursorX = MyCursorX
    End Sub

    Public Function GetCursorX(ByVal IdChannel As Integer) As Single
        Return MyCursorX
    End Function

    ''' <summary>
    ''' Incremental read: NMarkers comes in as the count the caller already holds and goes out as
    ''' the manager's count. Only newer points are returned, from index 1. Example: caller has 3 and
    ''' the manager has 5, so the arrays get indices 0..2 and points 4 and 5 land in 1 and 2.
    ''' Otherwise the arrays are left untouched.
    ''' </summary>
    Public Sub GetTrajectory(ByRef NMarkers As Integer, ByRef TimeStamp() As Double, ByRef XUTM() As Double, ByRef YUTM() As Double, ByRef ZUTM() As Double)
        If NMarkers < MySwath.TrajectoryManager.NMarkers Then
            ReDim TimeStamp(MySwath.TrajectoryManager.NMarkers - NMarkers)
            ReDim XUTM(MySwath.TrajectoryManager.NMarkers - NMarkers)
            ReDim YUTM(MySwath.TrajectoryManager.NMarkers - NMarkers)
            ReDim ZUTM(MySwath.TrajectoryManager.NMarkers - NMarkers)
            Static i As Integer, j As Integer
            j = 0
            For i = NMarkers + 1 To MySwath.TrajectoryManager.NMarkers
                j += 1
                TimeStamp(j) = MySwath.TrajectoryManager.Points(i).Time
                XUTM(j) = MySwath.TrajectoryManager.Points(i).XH
                YUTM(j) = MySwath.TrajectoryManager.Points(i).YH
                ZUTM(j) = MySwath.TrajectoryManager.Points(i).ZH
            Next
            NMarkers = MySwath.TrajectoryManager.NMarkers
        End If
    End Sub

    Public Sub SetAlfa(ByVal T1 As Double, ByVal T2 As Double, ByVal Alfa As Double)

    End Sub


    Public Function ACQ_Start() As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Runs once, from the first ACQ_AddSweep, before any buffer is used.
    ''' </summary>
    Public Sub ACQ_Initialize()
        Dim FreqMin As Single, FreqMax As Single, HRef As Single, LoboDT As Single, LoboCT As Single
        Dim i As Integer, j As Integer
        Dim ret As Integer

        FreqMin = MySystemConfig.Antennas(0).MyTx(0).Freq_MHz * 1000000
        FreqMax = MySystemConfig.Antennas(0).MyTx(0).Freq_MHz * 1000000

        HRef = MySystemConfig.Antennas(0).Zs '1  'in metri
        LoboDT = 50 'uso il valore di default 50.0
        LoboCT = 50 'uso il valore di default 50.0
        If Not SkyCalibrationDone Then
            GPR_SkyCalibration()
            SkyCalibrationDone = True
        End If

        ' The frequencies read from the antenna above are replaced here by the FIR limits of the
        ' first process setting, so only these reach GPR_Init.
        FreqMin = CSng(ACQ_StoreModule.ProcessSettingCollection(1).FirYFreqMin)
        FreqMax = CSng(ACQ_StoreModule.ProcessSettingCollection(1).FirYFreqMax)

        NChannels = MySystemConfig.Channels.Count
        CrossCell = 10000
        ' CrossCell becomes the smallest Y distance from channel 0 to any other channel; with a
        ' single channel it stays 10000.
        For i = 1 To MySystemConfig.Channels.Count - 1
            If Math.Abs(MySystemConfig.Channels(0).Ys - MySystemConfig.Channels(i).Ys) < CrossCell Then CrossCell = Math.Abs(MySystemConfig.Channels(0).Ys - MySystemConfig.Channels(i).Ys)
        Next
        YTimeCell = MySystemConfig.Channels(0).YTimeCell
        ' Relative permittivity from propagation velocity in m/s: 1e8 m/s gives (3e8 / 1e8)^2 = 9.
        eps = (300000000 / MyVar.StandardPropVel) ^ 2
        ret = GPR_Init(NChannels, CampYRaw, XCell, CrossCell, YTimeCell, eps, FreqMin, FreqMax, HRef, LoboDT, LoboCT) 'inizializza libreria in processo

        CampYProcessed = CampYRaw
        ' Reads back the library's processing parameters; CampYProcessed is preset to CampYRaw
        ' before the call.
        ret = GPR_GetInit(NChannels, CampYProcessed, CrossCell, sampl_Z_DET, XDelayProcess)     'legge i parametri processati

        IdSweepRaw = 0
        IdSweepProcessed = 0
        CampYDetected = MyVar.NumLayersForDetection(1)

        ReDim MyClockCounter(MaxBuffer), MyWheelCounter(MaxBuffer), MyX(MaxBuffer), MyTimeStamp(MaxBuffer)
        ' RawBuffer holds one block of CampYRaw + 1 per channel. ProcessedBuffer holds space for
        ' two sample blocks and the detection data per channel, read in that order after
        ' GPR_GetTScan.
        ReDim RawBuffer((CampYRaw + 1) * MySystemConfig.Channels.Count), ProcessedBuffer(3 * CampYProcessed * MySystemConfig.Channels.Count)
        ReDim MyJ2Buffer(CampYRaw)
        For j = 1 To CampYRaw
            MyJ2Buffer(j) = 0
        Next
    End Sub


    Public Sub EndAcquisition()
        GPR_EndACQ()

    End Sub

    ''' <summary>
    ''' Entry point for every sweep. Channels are expected to arrive in a repeating cycle that
    ''' starts with the same channel. Returns the status stored in ChannelStatus for that channel.
    ''' </summary>
    Public Function ACQ_AddSweep(ByVal IdChannel As Integer, ByVal Code As Integer, ByVal ClockCounter As Integer, ByVal WheelStepCounter As Integer, ByVal J2Buffer() As Int16) As Integer
        Static First As Boolean = True
        Static IdChannelOld As Integer = 0
        Dim ret As Integer = 0
        Dim TimeStamp As Double

        ' The second time the first channel appears, the previous channel closes the cycle and
        ' becomes LastChannel.
        If IdChannel = FirstChannel And LastChannel = 0 Then
            LastChannel = IdChannelOld
        End If

        ' The first sweep ever fixes FirstChannel. Without GPS, its clock becomes the time origin
        ' for the trajectory.
        If First Then
            ACQ_Initialize()
            First = False
            FirstChannel = IdChannel
            If Not (MySwath.GPSEnabled) Then
                MySwath.TrajectoryManager.ReferenceTimeStamp = ClockCounter * 0.00001
                MySwath.TrajectoryManager.ReferenceRadarTimeStamp = ClockCounter * 0.00001
            End If
        End If

        ' ClockCounter ticks are converted to seconds at 1e-5 s each: 250000 ticks give 2.5 s
        ' before subtracting the reference.
        TimeStamp = ClockCounter * 0.00001 - MySwath.TrajectoryManager.ReferenceRadarTimeStamp
        LastTimeStamp = TimeStamp
        LastAcqChannelId = IdChannel

        ret = ACQ_AddSweepWheelDirection(IdChannel, Code, ClockCounter, TimeStamp, WheelStepCounter, J2Buffer)

        ' A trajectory point in absolute radar time is added for the first channel when there are
        ' no markers yet, or when more than 0.01 s has passed since the last one.
        If Not (MySwath.GPSEnabled) And IdChannel = FirstChannel Then
            If MySwath.TrajectoryManager.NMarkers = 0 Then
                MySwath.TrajectoryManager.AddRadarCoord(TimeStamp + MySwath.TrajectoryManager.ReferenceRadarTimeStamp, MyCursorX)
            Else
                If TimeStamp > MySwath.TrajectoryManager.Points(MySwath.TrajectoryManager.NMarkers).Time + 0.01 Then
                    MySwath.TrajectoryManager.AddRadarCoord(TimeStamp + MySwath.TrajectoryManager.ReferenceRadarTimeStamp, MyCursorX)
                End If
            End If

        End If

        ChannelStatus(IdChannel) = ret
        IdChannelOld = IdChannel

        Return ret
    End Function

    ''' <summary>
    ''' Passes both the raw count, kept in the metadata ring, and the direction-corrected count,
    ''' used for direction and storage.
    ''' </summary>
    Private Function ACQ_AddSweepWheelDirection(ByVal IdChannel As Integer, ByVal Code As Integer, ByVal ClockCounter As Integer, ByVal TimeStamp As Double, ByVal WheelStepCounter As Integer, ByVal J2Buffer() As Int16) As Integer
        Static MySwapCounter As Integer
        Dim ret As Integer = 0
        If InvertDirection Then
            ' Mirrors the count so that a decreasing count reads as increasing: raw 100 becomes
            ' 65436.
            MySwapCounter = MaxCountForWheelStep - WheelStepCounter
        Else
            MySwapCounter = WheelStepCounter
        End If
        ret = AddSweepToProcess(IdChannel, ClockCounter, TimeStamp, Code, WheelStepCounter, MySwapCounter, J2Buffer)

        MySwath.TrajectoryManager.DataAcquiring = DataAcquiring
        Return ret
    End Function

    ''' <summary>
    ''' Has no return type, so it returns Object; ret is always 2, which marks the channel as having
    ''' data present.
    ''' </summary>
    Private Function AddSweepToProcess(ByVal IdChannel As Integer, ByVal ClockCounter As Integer, ByVal TimeStamp As Double, ByVal Code As Integer, ByVal WheelStepCounterRaw As Integer, ByVal WheelStepCounter As Integer, ByVal J2Buffer() As Int16)
        Dim i As Integer
        Dim j As Integer
        Static Prev_WheelStepCounter As Long = 0
        Static CursorX As Single = 0
        Dim IndexRaw As Integer
        Dim CursorXForStore As Single

        'se è il primo canale inizializza libreria in processo
        ' The sweep has arrived, so its channel reads 2 (data present) in ChannelStatus.
        Dim ret As Object = 2

        ' Only the first channel moves the cursor, one XCell per scan.
        If IdChannel = FirstChannel Then
            ' An unchanged counter is not greater, so it counts as backward and moves the cursor
            ' back one cell.
            GoingForward = WheelStepCounter > Prev_WheelStepCounter
            Prev_WheelStepCounter = WheelStepCounter
            If GoingForward Then
                CursorX += XCell
            Else
                CursorX -= XCell
            End If
            MyCursorX = CursorX
            ' Metadata is kept only for forward scans, at IdSweepRaw Mod MaxBuffer; backward scans
            ' overwrite nothing.
            If GoingForward Then
                IdSweepRaw += 1
                IndexRaw = IdSweepRaw Mod MaxBuffer
                MyClockCounter(IndexRaw) = ClockCounter
                MyWheelCounter(IndexRaw) = WheelStepCounterRaw
                MyX(IndexRaw) = CursorX
                MyTimeStamp(IndexRaw) = TimeStamp
            End If
        End If

        ' Backward scans are neither stored nor processed.
        If GoingForward Then
            'salva traccia raw
            MySwath.StoreSweep(1, IdChannel, Code, ClockCounter, WheelStepCounter, CursorX, J2Buffer)

            'inizializza libreria in processo
            i = (FromIdChannelToId(IdChannel) - 1) * (CampYRaw + 1) + 2
            ' Each channel's block starts at (position - 1) * (CampYRaw + 1) + 1. Its first slot
            ' is zeroed and the samples follow: with CampYRaw 512 and position 3, slot 1027 is
            ' zeroed and samples start at 1028.
            RawBuffer(i - 1) = 0
            ConvInt2ToReal(CampYRaw, J2Buffer(1), RawBuffer(i))

            'se e' l'ultimo canale si puo' processare il sample
            If IdChannel = LastChannel Then
                ' Only after the last channel has filled its block is the whole scan handed to the
                ' library.
                GPR_SetTScan(RawBuffer(1))
                ' Output is requested only after the cursor has passed the library's processing
                ' delay XDelayProcess.
                If CursorX > XDelayProcess Then 'disattiva i primi 48 plot del processing
                    'se la libreria riesce a processare un determinato scan, riceve in output il drawbuffer di dimesione y*NChan
                    If GPR_GetTScan(ProcessedBuffer(1)) = 0 Then
                        'gestione processato
                        IdSweepProcessed += 1
                        ' Processed traces are placed from X = 0 in XCell steps, whatever the raw
                        ' cursor is.
                        CursorXForStore = (IdSweepProcessed - 1) * XCell

                        i = 1
                        'scorro array
                        For j = 1 To CampYRaw
                            MyJ2Buffer(j) = 0
                        Next
                        ' First output block: CampYProcessed values per channel in Y order, stored
                        ' as type 2 under the real channel Id. The clock and wheel values are
                        ' taken from the raw ring slot with the same sweep count.
                        For j = 0 To MySystemConfig.Channels.Count - 1
                            ConvRealToInt2(CampYProcessed, MyJ2Buffer(1), ProcessedBuffer(i))
                            ' MyJ2Buffer is cleared only before each block, so slots after
                            ' CampYProcessed stay zero while earlier samples are overwritten
                            ' channel by channel.
                            MySwath.StoreSweep(2, FromIdToIdChannel(j + 1), Code, MyClockCounter(IdSweepProcessed Mod MaxBuffer), MyWheelCounter(IdSweepProcessed Mod MaxBuffer), CursorXForStore, MyJ2Buffer)
                            i = i + CampYProcessed
                        Next

                        'salva traccia processata
                        For j = 1 To CampYRaw
                            MyJ2Buffer(j) = 0
                        Next
                        For j = 0 To MySystemConfig.Channels.Count - 1
                            ConvRealToInt2(CampYProcessed, MyJ2Buffer(1), ProcessedBuffer(i))
                            MySwath.StoreSweep(3, FromIdToIdChannel(j + 1), Code, MyClockCounter(IdSweepProcessed Mod MaxBuffer), MyWheelCounter(IdSweepProcessed Mod MaxBuffer), CursorXForStore, MyJ2Buffer)
                            i = i + CampYProcessed
                        Next

                        'salva traccia processata e detect
                        For j = 1 To CampYRaw
                            MyJ2Buffer(j) = 0
                        Next
                        For j = 0 To MySystemConfig.Channels.Count - 1
                            ' Detection type 4 keeps one value per channel, scaled by 3276 into
                            ' slot 1 (1.0 becomes 3276); all other samples stay zero.
                            MyJ2Buffer(1) = CShort(ProcessedBuffer(i) * 3276)
                            MySwath.StoreSweep(4, FromIdToIdChannel(j + 1), Code, MyClockCounter(IdSweepProcessed Mod MaxBuffer), MyWheelCounter(IdSweepProcessed Mod MaxBuffer), CursorXForStore, MyJ2Buffer)
                            ' The detection stride is CampYDetected, taken from the first entry of
                            ' MyVar.NumLayersForDetection.
                            i = i + CampYDetected
                        Next
                    End If
                End If
            End If


        End If

        Return ret
    End Function

    ''' <summary>
    ''' Only resolves IdChannel: 0 is replaced by the last acquired channel. The other outputs are
    ''' not written, and the result is always 0.
    ''' </summary>
    Public Function ACQ_GetLastSweep(ByVal DataType As Integer, ByRef IdChannel As Integer, ByRef Code As Integer, ByRef ClockCounter As Integer, ByRef WheelStepCounter As Integer, ByRef J2Buffer() As Int16) As Integer
        Dim ret As Integer = 0
        If IdChannel = 0 Then
            IdChannel = LastAcqChannelId
        End If
        Return ret
    End Function

    Public Sub ResetData()

    End Sub

    Private Sub SetTScan(ByVal IdSweep As Integer, ByVal Value() As Single)


    End Sub


    ''' <summary>
    ''' Produces synthetic output in the layout AddSweepToProcess reads: two blocks of NChannels ×
    ''' CampYProcessed values, then one value per channel. It returns 0 once more than 30 raw sweeps
    ''' exist, else -1.
    ''' </summary>
    Private Function GetTScan(ByVal IdSweep As Integer, ByRef Value() As Single) As Integer
        Static TCount As Single = 0.001
        Dim IdxSample As Integer = -1, i As Integer, j As Integer

        'gestione processato
        TCount *= 1.01
        If TCount > 2 * 0.0015 Then
            TCount = 0.001
        End If
        ' Example: with TCount 0.001, channel 2, sample 5 gets 0.001 × (2 + 0.5) = 0.0025.
        If IdSweepRaw > 3 * 10 Then
            IdxSample = 0

            For i = 1 To NChannels
                For j = 1 To CampYProcessed
                    IdxSample += 1
                    Value(IdxSample) = TCount * (i + j * 0.1)
                Next
            Next
            For i = 1 To NChannels
                For j = 1 To CampYProcessed
                    IdxSample += 1
                    Value(IdxSample) = TCount * (i + j * 0.1)
                Next
            Next
            For i = 1 To NChannels
                IdxSample += 1
                ' Detection values alternate 1, 0, 1, … across channels.
                Value(IdxSample) = i Mod 2
            Next

            Return 0
        Else
            Return -1
        End If
    End Function


End Class
