' Runs the acquisition side of one radar scan. Init turns a system configuration into one
' ACQ_Channel per configured channel, stored at BScans(IdChannel), and groups channels that share
' frequency and polarization into ACQ_ChArray objects. InitSettings then links each channel to
' shared processing settings, and ACQ_Start prepares channel memory. Each incoming sweep goes
' through ACQ_AddSweep: it derives a relative time stamp, mirrors the wheel counter when the
' encoder is not clockwise, and hands the sweep to its channel. It then triggers real-time 3D
' processing on the owning array and, without GPS, feeds positions to the swath's trajectory
' manager. ResetData empties the channel and array tables, so Init is needed again afterwards.
Option Strict Off
Option Explicit On

Imports System
Friend Class ACQ_Scan
    Inherits Object
    ' dimensione dell'array di buffers
    Public MaxRec As Integer = 0
    ''' <summary>
    ''' Starts True and is overwritten after every accepted sweep with the flag of the channel that
    ''' sent it, then pushed to the trajectory manager.
    ''' </summary>
    Public DataAcquiring As Boolean = True
    ''' <summary>
    ''' When False, ACQ_AddSweep ignores sweeps from every channel except channel 1.
    ''' </summary>
    Public GoingForward As Boolean = True
    Public NewSweepEnabled As Single
    ''' <summary>
    ''' Time of the most recent accepted sweep, relative to the trajectory manager's
    ''' ReferenceRadarTimeStamp.
    ''' </summary>
    Public LastTimeStamp As Double

    ' percorso del progetto
    '---------------------------
    'In/Out
    Private ConfigName As String
    Private ZonePath As String
    '------------------------
    'Scan
    Public MySwath As Swath
    Public NBscans As Integer
    ''' <summary>
    ''' Indexed by channel Id from 1; element 0 is never filled.
    ''' </summary>
    Public BScans() As ACQ_Channel
    Public NArrays As Integer
    ''' <summary>
    ''' Filled from index 1 up to NArrays in the order in which arrays are created.
    ''' </summary>
    Public AntennasArrays() As ACQ_ChArray
    ''' <summary>
    ''' -10000 means no sweep from channel 1 yet; ACQ_Start puts this value back.
    ''' </summary>
    Public CurrentX As Single = -10000
    ''' <summary>
    ''' For each array index from 1 to 8, the Id of the channel that created that array, so at most
    ''' eight arrays can be recorded.
    ''' </summary>
    Private IdFirstChannel(8) As Integer
    'messaggi
    Public IdSwath As Integer
    Public IdScan As Integer
    ' dati sirio
    Private MyNsamples As Integer
    ' inverte la direzione
    Dim InvertDirection As Boolean = False
    'File Lavoro
    Public FileRawDataOut As String
    Public FileUnitRawDataOut As Integer = 10
    Public IdRecRawDataOut As Integer
    Public FileProcessedDataOut As String
    Public FileUnitProcessedDataOut As Integer = 11
    Public IdRecProcessedDataOut As Integer
    'Records
    Private nRec As Integer = 0
    'Stato dei canali al tempo corrente
    Public ChannelStatus() As Short
    ''' <summary>
    ''' Counter span used to mirror the wheel count when the direction is inverted; it is also
    ''' copied into every channel.
    ''' </summary>
    Private MaxCountForWheelStep As Integer = 65536 ' conteggio massimo
    Private WheelStep As Single = 0.002

    Private FirstWheelCounter As Integer = -444
    Private SecondWheelCounter As Integer = -444
    ''' <summary>
    ''' Channel of the latest accepted sweep; ACQ_GetLastSweep falls back to it when asked for
    ''' channel 0.
    ''' </summary>
    Private LastAcqChannelId As Integer = 0
    Private ReViewPhase As Boolean = False
    Private MaxProcessedBytes As Integer
    Private MaxProcessedSweep As Integer = 64000
    Private ProcessedSweeps As Integer = 0

    'Migrazione
    Private Declare Sub SetMigrParameters Lib "GredProcesKernelF6_new.DLL" (ByRef HAntenna As Single, ByRef Epsi As Single)
    Private Declare Sub ComputeMask Lib "GredProcesKernelF6.DLL" (ByRef WndWidth As Integer, ByRef IndexYOffset As Integer, ByRef CampY As Integer, ByRef DBistatic As Single, ByRef PropVel As Single, ByRef XCell As Single, ByRef YCell As Single, ByRef YTimeCell As Single, ByRef XTx As Single, ByRef YTx As Single, ByRef XRx As Single, ByRef YRx As Single)
    Private Declare Function OpenInFileScan Lib "GredDXIF6.DLL" (ByRef CampY As Integer, ByRef FileName As String, ByVal LenFileName As Integer) As Integer
    Private Declare Sub ReadHeaderScan Lib "GredDXIF6.DLL" (ByRef NChannel As Integer, ByRef IdChannel As Integer, ByRef IdSweepMin As Integer, ByRef IdSweepMax As Integer)
    Private Declare Sub ReadLineScan Lib "GredDXIF6.DLL" (ByRef NRec As Integer, ByRef IdChannel As Integer, ByRef IdCode As Integer, ByRef TimeStamp As Single, ByRef WheelCounter As Integer, ByRef J2Buffer As Short)
    Private Declare Sub CloseInFileScan Lib "GredDXIF6.DLL" ()
    Private Declare Sub ConvRealToByte Lib "GredDXIF6.DLL" (ByRef DataType As Integer, ByRef Camp As Integer, ByRef VMin As Single, ByRef VMax As Single, ByRef Realvalues As Single, ByRef Bytes As Byte)
    '----------------------------------
    ' funzioni per proprita' scansione
    '----------------------------------


    '----------------------------------
    ' funzioni per PRE-Processing tempo reale dati
    '----------------------------------

    Public Sub Init(ByVal Zone_path As String, _
                    ByVal radarConfiguration As GPRConfigurationNET.GPR_System_Configuration, _
                    ByRef Swath As Swath)
        Dim CurrentChannel As GPRConfigurationNET.GPR_SYSTEM_Channel
        Dim ic As Integer
        With radarConfiguration
            CurrentChannel = New GPRConfigurationNET.GPR_SYSTEM_Channel

            ZonePath = Zone_path
            ConfigName = radarConfiguration.Name

            MySwath = Swath
            IdSwath = MySwath.IdSwath
            IdScan = 1

            ' inverte la direzione
            InvertDirection = Not radarConfiguration.Encoder.Clockwise

            'aggiunge i canali definiti SIRIO
            '---------------------------------
            'crea canali
            NBscans = .Channels.Count
            ' Sized Count+1 so channels sit at indices 1..Count. AddChannel places each channel at
            ' its configured Id rather than at its loop position, so Ids must fall in that range.
            ReDim BScans(.Channels.Count)
            For ic = 1 To NBscans
                CurrentChannel = .Channels.Item(ic - 1)
                ' The PropVel passed here is not stored; AddChannel gives every channel
                ' MyVar.StandardPropVel.
                AddChannel(.Encoder, _
                           CurrentChannel.IdDAD, _
                           CurrentChannel.Id, _
                           CurrentChannel.Freq_MHz, _
                           CurrentChannel.Polarization, _
                           CurrentChannel.NSamples, _
                           CurrentChannel.Range_ns, _
                           CurrentChannel.PropVel, _
                           CurrentChannel.EncoderStack, _
                           CurrentChannel.XCell, _
                           CurrentChannel.Xs, _
                           CurrentChannel.Ys, _
                           CurrentChannel.IdAntennaTX, _
                           CurrentChannel.IdTX, _
                           CurrentChannel.MyTX.Xs, _
                           CurrentChannel.MyTX.Ys, _
                           CurrentChannel.IdAntennaRX, _
                           CurrentChannel.IdRX, _
                           CurrentChannel.MyRx.Xs, _
                           CurrentChannel.MyRx.Ys)
            Next ic
            ' raggruppa canali in array di antenne
            NArrays = 0
            ' Grouping has to follow channel creation, because TestAntennaArray reads each
            ' channel's frequency, polarization, XOffset and Valid flag.
            ReDim AntennasArrays(.ChannelsArray.Count)
            For ic = 1 To NBscans
                TestAntennaArray(BScans(ic), radarConfiguration)
            Next ic
            For ic = 1 To NArrays
                ' After grouping, every array also receives channel 1 through AddBScan with code
                ' 2, whichever array channel 1 belongs to.
                AntennasArrays(ic).AddBScan(2, BScans(1))
            Next ic


            'change record size
            ReDim ChannelStatus(.Channels.Count + 10)

            CurrentChannel = Nothing
            '---------------------------
        End With


    End Sub
 
    'Azzera tutti i dati di calibrazione
    '--------------------------------------
    Public Sub ResetCalibration()
        Dim ibs As Integer

        ' Each channel clears its own calibration; the antenna arrays are not called here.
        For ibs = 1 To NBscans
            BScans(ibs).ResetCalibration()
        Next ibs


    End Sub
    ''' <summary>
    ''' Links every channel to a ProcessSettings whose frequency and polarization both match. When
    ''' several entries match, the last one wins. The collection is ByRef and is grown in place when
    ''' it starts empty, so the caller keeps the new entries.
    ''' </summary>
    Public Sub InitSettings(ByRef ProcessSettingCollection As Collection)
        Dim Found As Boolean
        Dim p As ProcessSettings
        Dim ibs, ip As Integer

        'inizializzazioine processing settings
        If ProcessSettingCollection.Count = 0 Then
            For ibs = 1 To NBscans
                Found = False
                For ip = 1 To ProcessSettingCollection.Count
                    If ProcessSettingCollection.Item(ip).Freq_MHz = BScans(ibs).Freq_MHz And _
                        ProcessSettingCollection.Item(ip).Polarization = BScans(ibs).Polarization Then
                        Found = True
                        BScans(ibs).ProcessSettings = ProcessSettingCollection.Item(ip)
                    End If
                Next ip
                If Not Found Then
                    p = New ProcessSettings
                    p.Init(BScans(ibs).Freq_MHz, BScans(ibs).Polarization, BScans(ibs).XCell)
                    ProcessSettingCollection.Add(p)
                    BScans(ibs).ProcessSettings = p
                    ' ComputeMask runs only for the channel that creates the first settings
                    ' object, with window 256, offset 1, the standard propagation velocity, a 0.01
                    ' X cell and zeroed antenna positions.
                    If ProcessSettingCollection.Count = 1 Then
                        ComputeMask(256, _
                                    1, _
                                    BScans(ibs).CampY, _
                                    0, _
                                    MyVar.StandardPropVel, _
                                    0.01, _
                                    BScans(ibs).YCell, _
                                    BScans(ibs).YTimeCell, _
                                    0, _
                                    0, _
                                    0, _
                                    0)
                    End If
                End If
            Next ibs
        Else
            ' With a preloaded collection nothing is added, and a channel with no match keeps
            ' whatever ProcessSettings it already had.
            For ibs = 1 To NBscans
                For ip = 1 To ProcessSettingCollection.Count
                    If ProcessSettingCollection.Item(ip).Freq_MHz = BScans(ibs).Freq_MHz And _
                        ProcessSettingCollection.Item(ip).Polarization = BScans(ibs).Polarization Then
                        BScans(ibs).ProcessSettings = ProcessSettingCollection.Item(ip)
                    End If
                Next ip
            Next ibs
        End If

    End Sub
    ''' <summary>
    ''' The output arrays are reallocated with NArrays+1 elements and filled from index 1, so
    ''' element 0 stays empty.
    ''' </summary>
    Public Sub GetAntennaArrays(ByRef NumArrays As Integer, ByRef NumChannelsPerArray() As Integer, ByRef Polarization() As String, ByRef Freq_MHz() As Integer)
        Dim ia As Integer

        NumArrays = NArrays
        ReDim Polarization(NumArrays)
        ReDim Freq_MHz(NumArrays)
        ReDim NumChannelsPerArray(NumArrays)
        For ia = 1 To NumArrays
            NumChannelsPerArray(ia) = AntennasArrays(ia).NBscans
            Polarization(ia) = AntennasArrays(ia).Polarization
            Freq_MHz(ia) = AntennasArrays(ia).Freq_MHz
        Next ia

    End Sub
    Public Sub GetChannels(ByVal IdArray As Integer, _
                            ByRef NumChannels As Integer, _
                            ByRef IdChannel() As Integer, _
                            ByRef X() As Single, _
                            ByRef Y() As Single)
        ' IdArray is a position in AntennasArrays (1..NArrays), not the IdArray read from the
        ' configuration.
        AntennasArrays(IdArray).GetChannels(NumChannels, IdChannel, X, Y)
    End Sub
    Public Function GetTimeStamp(ByVal IdChannel As Integer) As Double
        ' IdChannel indexes BScans directly; unlike GetCursorX, 0 is not mapped to channel 1 here.
        GetTimeStamp = BScans(IdChannel).CurrentTimeStamp
    End Function
    Public Sub GetCurrentX(ByVal IdChannel As Integer, _
                            ByRef XMin As Single, _
                            ByRef XMax As Single, _
                            ByRef CursorX As Single)

        ' Channel 0 stands for channel 1. XMin and XMax both receive the channel's current X, so
        ' the reported range is a single point.
        If IdChannel = 0 Then
            XMax = BScans(1).CurrentX
            XMin = BScans(1).CurrentX
            CursorX = BScans(1).RealTimeX
        Else
            XMax = BScans(IdChannel).CurrentX
            XMin = BScans(IdChannel).CurrentX
            CursorX = BScans(IdChannel).RealTimeX
        End If


    End Sub
    Public Function GetCursorX(ByVal IdChannel As Integer) As Single
        If IdChannel = 0 Then
            GetCursorX = BScans(1).RealTimeX
        Else
            GetCursorX = BScans(IdChannel).RealTimeX
        End If
    End Function
    ''' <summary>
    ''' Works incrementally: NMarkers holds how many trajectory points the caller already has, and
    ''' only newer points are returned, in arrays filled from index 1, after which NMarkers is
    ''' updated. Example: caller holds 3 and the manager holds 5; the arrays get three elements,
    ''' entries 1 and 2 hold points 4 and 5, and NMarkers becomes 5. If the caller is already up to
    ''' date, the arrays are left untouched.
    ''' </summary>
    Public Sub GetTrajectory(ByRef NMarkers As Integer, _
                             ByRef TimeStamp() As Double, _
                             ByRef XUTM() As Double, _
                             ByRef YUTM() As Double, _
                             ByRef ZUTM() As Double)

        Static im, mym As Integer

        If NMarkers < MySwath.TrajectoryManager.NMarkers Then

            ReDim TimeStamp(MySwath.TrajectoryManager.NMarkers - NMarkers)
            ReDim XUTM(MySwath.TrajectoryManager.NMarkers - NMarkers)
            ReDim YUTM(MySwath.TrajectoryManager.NMarkers - NMarkers)
            ReDim ZUTM(MySwath.TrajectoryManager.NMarkers - NMarkers)

            mym = 0
            For im = NMarkers + 1 To MySwath.TrajectoryManager.NMarkers
                mym = mym + 1
                TimeStamp(mym) = MySwath.TrajectoryManager.Points(im).Time
                XUTM(mym) = MySwath.TrajectoryManager.Points(im).XH
                YUTM(mym) = MySwath.TrajectoryManager.Points(im).YH
                ZUTM(mym) = MySwath.TrajectoryManager.Points(im).ZH
            Next im
            NMarkers = MySwath.TrajectoryManager.NMarkers
        End If

    End Sub
    Public Sub SetAlfa(ByVal T1 As Double, _
                        ByVal T2 As Double, _
                        ByVal Alfa As Double)
        Dim ia As Integer

        ' Every antenna array receives the same T1, T2 and Alfa.
        For ia = 1 To NArrays
            AntennasArrays(ia).SetAlfa(T1, T2, Alfa)
        Next ia

    End Sub
    '----------------------------------
    Private Function AddChannel(ByVal Encoder As GPRConfigurationNET.GPR_SYSTEM_Encoder, _
                                ByVal IdDAD As Integer, _
                                ByVal IdChannel As Integer, _
                                ByVal Freq_MHz As Integer, _
                                ByVal Polarization As String, _
                                ByVal NSamples As Integer, _
                                ByVal Range_ns As Single, _
                                ByVal PropVel As Single, _
                                ByVal EncoderStack As Integer, _
                                ByVal XCell As Single, _
                                ByVal XOffset As Single, _
                                ByVal YOffset As Single, _
                                ByVal IdAntennaTX As Integer, _
                                ByVal IdTX As Integer, _
                                ByVal XTx As Single, _
                                ByVal YTx As Single, _
                                ByVal IdAntennaRX As Integer, _
                                ByVal IdRX As Integer, _
                                ByVal XRx As Single, _
                                ByVal YRx As Single)

        ' The channel is stored at its configured Id, replacing any channel already held under
        ' that Id.
        BScans(IdChannel) = New ACQ_Channel
        BScans(IdChannel).MaxCountForWheelStep = MaxCountForWheelStep ' conteggio massimo
        BScans(IdChannel).WheelStep = Encoder.WheelStep
        BScans(IdChannel).IdDAD = IdDAD
        BScans(IdChannel).IdChannel = IdChannel
        BScans(IdChannel).Freq_MHz = Freq_MHz
        BScans(IdChannel).Polarization = Polarization
        BScans(IdChannel).CampY = NSamples
        BScans(IdChannel).Range_ns = Range_ns
        BScans(IdChannel).PropVel = MyVar.StandardPropVel
        BScans(IdChannel).XCell = XCell
        BScans(IdChannel).IdAntennaTx = IdAntennaTX
        BScans(IdChannel).IdTX = IdTX
        BScans(IdChannel).XTx = XTx
        BScans(IdChannel).YTx = YTx
        BScans(IdChannel).IdAntennaRX = IdAntennaRX
        BScans(IdChannel).IdRX = IdRX
        BScans(IdChannel).XRx = XRx
        BScans(IdChannel).YRx = YRx
        BScans(IdChannel).XOffset = XOffset
        BScans(IdChannel).YOffset = YOffset

        ' Reset and Init are called only after all the fields above are set; Init receives the
        ' zone path and this scan object.
        BScans(IdChannel).Reset()
        BScans(IdChannel).Init(ZonePath, Me)

        BScans(IdChannel).SetTrajectoryManager(MySwath.TrajectoryManager)

        AddChannel = 0
    End Function
    ''' <summary>
    ''' Finds or creates the array for this channel's frequency and polarization. AddCode is 0 for
    ''' the channel that creates an array and 1 for later ones. A channel with Valid False can still
    ''' create an array and become its first channel, but it is not added to it.
    ''' </summary>
    Private Sub TestAntennaArray(ByVal Bscan As ACQ_Channel, ByVal SystemConfiguration As GPRConfigurationNET.GPR_System_Configuration)
        Dim AddCode As Integer ' 0 new array  1 added to it
        Dim FoundArray As Integer

        Dim ic As Integer
    
            FoundArray = 0
            ' Linear search over existing arrays; the last array matching both polarization and
            ' frequency is the one used.
            For ic = 1 To NArrays
                If Bscan.Polarization = AntennasArrays(ic).Polarization And _
                    Bscan.Freq_MHz = AntennasArrays(ic).Freq_MHz Then
                    FoundArray = ic
                End If
            Next ic

            AddCode = 1
            If FoundArray = 0 Then
                AddCode = 0
                NArrays = NArrays + 1
                ' A new array takes its frequency, polarization and XOffset from the channel that
                ' creates it.
                AntennasArrays(NArrays) = New ACQ_ChArray
                AntennasArrays(NArrays).Init(Me)
                AntennasArrays(NArrays).Freq_MHz = Bscan.Freq_MHz
                AntennasArrays(NArrays).Polarization = Bscan.Polarization
                AntennasArrays(NArrays).XOffset = Bscan.XOffset

                'cerca id dell'array
                For ic = 0 To SystemConfiguration.ChannelsArray.Count - 1
                    ' IdArray comes from the configuration's ChannelsArray entry with the same
                    ' frequency and polarization, the last match winning; with no match, it keeps
                    ' whatever value ACQ_ChArray gives it.
                    If SystemConfiguration.ChannelsArray.Item(ic).Freq_MHz = AntennasArrays(NArrays).Freq_MHz And _
                        SystemConfiguration.ChannelsArray.Item(ic).Polarization = AntennasArrays(NArrays).Polarization Then
                        AntennasArrays(NArrays).IdArray = SystemConfiguration.ChannelsArray.Item(ic).Id
                    End If
                Next ic


                FoundArray = NArrays
                ' ACQ_AddSweepWheelDirection uses this to run the array's 3D processing once per
                ' sweep of this channel. Example: channels 1 and 3 at 400 MHz H form array 1 with
                ' IdFirstChannel(1) = 1.
                IdFirstChannel(FoundArray) = Bscan.IdChannel
            End If
            If Bscan.Valid Then
                AntennasArrays(FoundArray).AddBScan(AddCode, Bscan)
            End If

    End Sub
    Public Function ACQ_Start() As Integer
        Dim ib, ir, MyNumLayersForDetection, MyIdChannel, MyCampY As Integer
        Dim MyCampYArray() As Integer
        Dim MyIdChannelArray() As Integer
        Dim MyNumLayersForDetectionArray() As Integer
        Dim VectorEnable As Boolean
        Dim VectorMaxInputValue() As Single
        Dim InputFilesCollection As Collection

        ' Restores the "no sweep yet" marker, then calls InitMemory(512) on every channel; the
        ' function returns 0.
        CurrentX = -10000
        ACQ_Start = 0
        For ib = 1 To NBscans
            BScans(ib).InitMemory(512)
        Next ib

        'predispone  mask
        '------------------------
        InputFilesCollection = New Collection

        ' Per-channel sample counts, channel Ids and detection layer counts, each indexed from 1.
        ReDim MyCampYArray(NBscans)
        ReDim MyIdChannelArray(NBscans)
        ReDim MyNumLayersForDetectionArray(NBscans)
        For ib = 1 To NBscans
            MyCampYArray(ib) = BScans(ib).CampY
            MyIdChannelArray(ib) = BScans(ib).IdChannel
            MyNumLayersForDetectionArray(ib) = MyVar.NumLayersForDetection(BScans(ib).IdChannel)
        Next ib

    End Function
    Public Sub EndAcquisition()
        Dim ia As Integer
        For ia = 1 To NArrays
            ' Acquisition is ended array by array; the channels are not called directly.
            AntennasArrays(ia).EndAcquisition()
        Next ia
    End Sub
    Public Function ACQ_AddSweep(ByVal IdChannel As Integer, _
                                ByVal Code As Integer, _
                                ByVal ClockCounter As Integer, _
                                ByVal WheelStepCounter As Integer, _
                                ByVal J2Buffer() As Short) As Integer

        ' verifica direzione
        If GoingForward Or IdChannel = 1 Then
            ' Static locals persist across calls on this object, so the reference time is set only
            ' by the first accepted sweep.
            Static FirstSweepIsOk As Boolean = True
            Static IdChannelA As Integer = 1
            Dim TimeStamp As Double

            ACQ_AddSweep = 0
            If FirstSweepIsOk Then
                FirstSweepIsOk = False
                If Not MySwath.GPSEnabled Then
                    ' Without GPS, the first sweep's clock counter times 0.00001 becomes both
                    ' reference times, so that sweep gets time stamp 0.
                    MySwath.TrajectoryManager.ReferenceTimeStamp = ClockCounter * 0.00001
                    MySwath.TrajectoryManager.ReferenceRadarTimeStamp = ClockCounter * 0.00001
                End If
            End If
            ' Example: the reference is 5.0 from counter 500000, so a later counter of 501500
            ' gives 5.015 − 5.0 = 0.015.
            TimeStamp = ClockCounter * 0.00001 - MySwath.TrajectoryManager.ReferenceRadarTimeStamp
            LastTimeStamp = TimeStamp
            LastAcqChannelId = IdChannel
            ACQ_AddSweep = ACQ_AddSweepWheelDirection(IdChannel, Code, ClockCounter, CSng(TimeStamp), WheelStepCounter, J2Buffer)
            ' Without GPS, only channel 1 feeds the trajectory. A point is added for the first
            ' sweep, and after that whenever the relative time passes the last point's Time by
            ' more than 0.01. The stored time is made absolute by adding the reference back, and
            ' the position is the channel's real-time X minus its XOffset.
            If Not MySwath.GPSEnabled And IdChannel = IdChannelA Then
                If MySwath.TrajectoryManager.NMarkers = 0 Then
                    MySwath.TrajectoryManager.AddRadarCoord(TimeStamp + MySwath.TrajectoryManager.ReferenceRadarTimeStamp, BScans(IdChannel).RealTimeX - BScans(IdChannel).XOffset)
                ElseIf TimeStamp > MySwath.TrajectoryManager.Points(MySwath.TrajectoryManager.NMarkers).Time + 0.01 Then
                    MySwath.TrajectoryManager.AddRadarCoord(TimeStamp + MySwath.TrajectoryManager.ReferenceRadarTimeStamp, BScans(IdChannel).RealTimeX - BScans(IdChannel).XOffset)
                End If
            End If
            ' The result is stored per channel Id and converted to Short, so it must fit that
            ' range.
            ChannelStatus(IdChannel) = CShort(ACQ_AddSweep)
        End If

    End Function
    Private Function ACQ_AddSweepWheelDirection(ByVal IdChannel As Integer, _
                                          ByVal Code As Integer, _
                                          ByVal ClockCounter As Integer, _
                                          ByVal TimeStamp As Single, _
                                          ByVal WheelStepCounter As Integer, _
                                          ByVal J2Buffer() As Short) As Integer

        Static MyWheelStepCounter As Integer
        Dim ia As Integer

        ACQ_AddSweepWheelDirection = 0

        ' Example: with a span of 65536, a counter of 100 becomes 65436, so rising counts read as
        ' falling ones. The channel receives both the raw and the mirrored count.
        If InvertDirection Then
            MyWheelStepCounter = MaxCountForWheelStep - WheelStepCounter
        Else
            MyWheelStepCounter = WheelStepCounter
        End If
        ACQ_AddSweepWheelDirection = BScans(IdChannel).ACQ_AddSweep(ClockCounter, _
                                                                    TimeStamp, _
                                                                    Code, _
                                                                    WheelStepCounter, _
                                                                    MyWheelStepCounter, _
                                                                    J2Buffer)

        ' The acquiring flag of the channel that just sent a sweep becomes the flag of the scan
        ' and of the trajectory manager.
        DataAcquiring = BScans(IdChannel).DataAcquiring
        MySwath.TrajectoryManager.DataAcquiring = DataAcquiring

        ' Only arrays whose creating channel sent this sweep run 3D processing, so each array
        ' processes once per sweep of that channel and not once per member.
        For ia = 1 To NArrays
            If IdChannel = IdFirstChannel(ia) Then
                AntennasArrays(ia).Process3D_RealTime()
            End If
        Next ia

        ' Only channel 1 moves the scan's CurrentX.
        If IdChannel = 1 Then
            CurrentX = BScans(IdChannel).CurrentX
        End If

    End Function
    Public Function ACQ_GetLastSweep(ByVal DataType As Integer, _
                                ByRef IdChannel As Integer, _
                                ByRef Code As Integer, _
                                ByRef ClockCounter As Integer, _
                                ByRef WheelStepCounter As Integer, _
                                ByRef J2Buffer() As Short) As Integer


        ' Channel 0 means the channel of the latest accepted sweep; since IdChannel is ByRef, the
        ' caller gets that Id back. DataType is passed on to the channel unchanged.
        If IdChannel = 0 Then
            IdChannel = LastAcqChannelId
        End If
        ACQ_GetLastSweep = BScans(IdChannel).ACQ_GetLastSweep(DataType, _
                                                              Code, _
                                                           ClockCounter, _
                                                           WheelStepCounter, _
                                                           J2Buffer)

    End Function
    Private Sub ExeDiagnosis(ByVal IdChannel As Integer, _
                             ByVal Code As Integer, _
                             ByVal TimeStamp As Single, _
                             ByVal WheelStepCounter As Integer, _
                             ByVal J2Buffer() As Short)

     
    End Sub
    ''' <summary>
    ''' Resets every existing channel and array, then shrinks BScans, AntennasArrays and
    ''' ChannelStatus to one empty slot. NBscans and NArrays keep their values, so Init must run
    ''' again before any method loops over channels or arrays.
    ''' </summary>
    Public Sub ResetData()
        Dim ib, ia As Integer

        For ib = 1 To NBscans
            ' The Nothing checks let the loop pass over slots that were never filled, such as a
            ' channel Id absent from the configuration.
            If BScans(ib) IsNot Nothing Then
                BScans(ib).ResetData()
            End If
        Next ib
        For ia = 1 To NArrays
            If AntennasArrays(ia) IsNot Nothing Then
                AntennasArrays(ia).ResetData()
            End If
        Next ia
        ReDim BScans(0)
        ReDim AntennasArrays(0)
        ReDim ChannelStatus(0)

    End Sub

End Class
