' Runs one swath's acquisition and serves its data. NewAcquisition works on a private copy of the
' system configuration, optionally mirrors it for pull mode, and builds four DXI_Swath stores
' (slots 1 to 4). It then creates a fresh TrajectoryManager and starts an ACQ_Scan. Sweeps enter
' through AddSweep into AcqScan, while B-, C- and T-scan, time-stamp and X/sweep reads are
' forwarded to MyData(DataType). EndAcquisition closes the scan and stores and writes the
' trajectory. After ResetData, the stores, scan, configuration and trajectory manager must be
' rebuilt by NewAcquisition before the accessors are used again.
Imports GPRConfigurationNET
Friend Class Swath
    Public IdSwath As Integer

    Public TrajectoryManager As New TrajectoryManager

    Public AcqScan As ACQ_Scan

    Private MySystemConfig As New GPR_System_Configuration
    Private ZonePath As String

    ''' <summary>
    ''' Five slots with index 0 unused; NewAcquisition fills 1 to 4 with raw, standard-processed,
    ''' migrated and detection data, and every DataType argument indexes this array directly.
    ''' </summary>
    Public MyData(4) As DXI_Swath

    Public GPSEnabled As Boolean = True
    Public MyDirection As String = "L"
    ''' <summary>
    ''' Filled by SetPoint and read by GetHyperbole together with SelectedChannel, so SetPoint has
    ''' to run first.
    ''' </summary>
    Private SelectedPoint As New Marker
    Private SelectedChannel As GPR_SYSTEM_Channel

    Public DataAcquiring As Boolean = True
    Public GoingForward As Boolean = True

    Private Declare Ansi Sub ConvRealToInt2 Lib "GredDXIF6.DLL" (ByRef Camp As Integer, ByRef J2Buffer As Short, ByRef Value As Single)

    Public Sub NewAcquisition(ByVal SystemConfig As GPR_System_Configuration, ByVal AcqRadarPull As Boolean, ByVal Zone_Path As String _
                              , ByVal Id_Swath As Integer)

        ' Names are added after each Init, so at the moment of the four Init calls the collection
        ' holds 0, 1, 2 and 3 processing-step names respectively.
        Dim CollProcStep As Collection = New Collection


        ' A new copy, since ResetData releases the one of the previous pass.
        Me.MySystemConfig = New GPR_System_Configuration
        Me.MySystemConfig.InitFromObj(SystemConfig)

        ' The mirroring is applied after the copy is made, so only this swath's configuration is
        ' altered.
        If AcqRadarPull Then
            ApplyRadarInvertedDirection()
        End If

        Me.IdSwath = Id_Swath
        ZonePath = Zone_Path
        MyVar.ZonePath = ZonePath

        ' Re-dimensioning drops the stores of any previous pass before the new ones are created.
        ReDim MyData(4)

        MyData(1) = Nothing

        MyData(1) = New DXI_Swath
        MyData(1).MyDataType = MyVar.RawData
        MyData(1).Init(Me.MySystemConfig, 8096, ZonePath, CollProcStep, Me)
        CollProcStep.Add("STANDARD PROCESS")

        MyData(2) = Nothing

        MyData(2) = New DXI_Swath
        MyData(2).MyDataType = MyVar.StdProcessData
        MyData(2).Init(Me.MySystemConfig, 8096, ZonePath, CollProcStep, Me)
        CollProcStep.Add("MIGRATION")

        MyData(3) = Nothing

        MyData(3) = New DXI_Swath
        MyData(3).MyDataType = MyVar.MigratedData
        MyData(3).Init(Me.MySystemConfig, 8096, ZonePath, CollProcStep, Me)
        CollProcStep.Add("DETECTION")

        MyData(4) = Nothing

        MyData(4) = New DXI_Swath
        MyData(4).MyDataType = MyVar.DetectionData
        ' The detection store is sized from MyVar.NumLayersForDetection(1) instead of the 8096
        ' used by the other three.
        MyData(4).Init(Me.MySystemConfig, MyVar.NumLayersForDetection(1), ZonePath, CollProcStep, Me)


        ' Every acquisition gets its own trajectory manager, reset and told whether the radar is
        ' pulled.
        Me.TrajectoryManager = Nothing
        Me.TrajectoryManager = New TrajectoryManager
        Me.TrajectoryManager.ResetData()
        Me.TrajectoryManager.AcqRadarPull = AcqRadarPull

        AcqScan = Nothing
        AcqScan = New ACQ_Scan
        ' The scan is initialized with the same configuration copy and this swath, then given the
        ' stored settings, and only then started.
        AcqScan.Init(ZonePath, Me.MySystemConfig, Me)
        AcqScan.InitSettings(ACQ_StoreModule.ProcessSettingCollection)
        AcqScan.ACQ_Start()

        ' Any point picked in a previous pass is invalidated.
        SelectedPoint.Valid = False
    End Sub

    ''' <summary>
    ''' Mirrors the geometry by negating each channel's Xs and Ys offset (0.3 becomes -0.3); the
    ''' encoder direction is flipped only for a bidirectional encoder, and a second call would
    ''' restore the original values.
    ''' </summary>
    Private Sub ApplyRadarInvertedDirection()
        Dim c As Integer
        For c = 0 To Me.MySystemConfig.Channels.Count - 1
            MySystemConfig.Channels.Item(c).Xs = -MySystemConfig.Channels.Item(c).Xs
            MySystemConfig.Channels.Item(c).Ys = -MySystemConfig.Channels.Item(c).Ys
        Next
        If MySystemConfig.Encoder.Bidirectional Then
            MySystemConfig.Encoder.Clockwise = Not MySystemConfig.Encoder.Clockwise
        End If
    End Sub
    ''' <summary>
    ''' Expects NewAcquisition to have run, since AcqScan and all four stores are dereferenced
    ''' unconditionally.
    ''' </summary>
    Public Sub EndAcquisition()

        AcqScan.EndAcquisition()
        Dim c As Integer
        For c = 1 To 4
            MyData(c).WriteEndAcq()
        Next


        ' The trajectory file is written only outside post-processing.
        If Me.TrajectoryManager IsNot Nothing And Not MyVar.PostProcessingActive Then
            ' Adding 10000 and dropping the first character zero-pads the id to four digits: swath
            ' 7 gives "10007", then "0007", so Swath_0007.pos.
            Me.TrajectoryManager.EndPhase(AcqScan.LastTimeStamp, ZonePath & "\Swath_" & Mid(CStr(10000 + Me.IdSwath), 2) & ".pos")
        End If
    End Sub
    Public Sub ResetCalibration()
        If Me.IdSwath > 0 And AcqScan IsNot Nothing Then
            AcqScan.ResetCalibration()
        End If
    End Sub
    ''' <summary>
    ''' Writes straight into a store, bypassing AcqScan.
    ''' </summary>
    Public Sub StoreSweep(ByVal DataType As Integer, ByVal IdChannel As Integer, ByVal Code As Integer, ByVal ClockCounter As Integer, ByVal WheelStepCounter As Integer, ByVal X As Single, ByVal J2Buffer() As Int16)
        MyData(DataType).AddSweep(IdChannel, Code, ClockCounter, WheelStepCounter, X, J2Buffer)
    End Sub
    Public Function GetChannelStatus(ByVal IdChannel As Integer) As Integer
        GetChannelStatus = 0
        If Me.IdSwath > 0 And AcqScan IsNot Nothing Then
            GetChannelStatus = AcqScan.ChannelStatus(IdChannel)
        End If
    End Function
    Public Sub GetBscan(ByVal ChannelIndex As Integer, ByVal DataType As Integer, ByRef XMin As Single, ByRef XMax As Single, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef CampX As Integer, ByRef CampDepth As Integer, ByRef Depth() As Single, ByRef Value() As Int16)
        MyData(DataType).GetBscan(ChannelIndex, XMin, XMax, DepthMin, DepthMax, CampX, CampDepth, Depth, Value)
    End Sub
    Public Sub GetBscan(ByVal ChannelIndex1 As Integer, ByVal ChannelIndex2 As Integer, ByVal DataType As Integer, ByRef XMin As Single, ByRef XMax As Single, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef CampX As Integer, ByRef CampDepth As Integer, ByRef Depth() As Single, ByRef Value() As Int16)
        MyData(DataType).GetBscan(ChannelIndex1, ChannelIndex2, XMin, XMax, DepthMin, DepthMax, CampX, CampDepth, Depth, Value)
    End Sub
    Public Sub GetBscanInfo(ByVal ChannelIndex As Integer, ByVal DataType As Integer, ByRef CampX As Integer, ByRef XMin As Single, ByRef XCell As Single, ByRef CampDepth As Integer, ByRef DepthMin As Single, ByRef DepthCell As Single)
        MyData(DataType).GetBscanInfo(ChannelIndex, CampX, XMin, XCell, CampDepth, DepthMin, DepthCell)
    End Sub

    Public Function GetCscan(ByVal Polarization As String, ByVal Freq_MHz As Integer, ByVal SynthType As Integer, ByVal DataType As Integer, ByRef IdMarker As Integer, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef Camp_X As Integer, ByRef Value() As Int16) As Integer
        GetCscan = MyData(DataType).GetCscan(Polarization, Freq_MHz, SynthType, IdMarker, DepthMin, DepthMax, Camp_X, Value)
    End Function
    Public Function GetCscan(ByVal Polarization As String, ByVal Freq_MHz As Integer, ByVal SynthType As Integer, ByVal DataType As Integer, ByVal IdMarker1 As Integer, ByVal IdMarker2 As Integer, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef Camp_X As Integer, ByRef Value() As Int16) As Integer
        ' This overload passes Nothing for the argument between Camp_X and Value.
        GetCscan = MyData(DataType).GetCscan(Polarization, Freq_MHz, SynthType, IdMarker1, IdMarker2, DepthMin, DepthMax, Camp_X, Nothing, Value)
    End Function
    Public Sub GetTimeStamps(ByVal IdArray As Integer, ByVal DataType As Integer, ByVal IdMarker1 As Integer, ByVal IdMarker2 As Integer, ByRef CampX As Integer, ByRef TimeStamp() As Double)
        MyData(DataType).GetTimeStamps(IdArray, IdMarker1, IdMarker2, CampX, TimeStamp)
    End Sub
    ''' <summary>
    ''' Reads the segment from IdMarker1 to the next marker, so marker 5 gives the range 5 to 6.
    ''' </summary>
    Public Function GetSynthScan(ByRef IdMarker1 As Integer, ByRef CampX As Integer, ByRef CampY As Integer, ByRef J2Buffer() As Int16) As Integer
        Return GetSynthScan(IdMarker1, IdMarker1 + 1, CampX, CampY, J2Buffer)
    End Function
    Public Function GetSynthScan(ByRef IdMarker1 As Integer, ByRef IdMarker2 As Integer, ByRef CampX As Integer, ByRef CampY As Integer, ByRef J2Buffer() As Int16) As Integer
        ' Synthetic scans are always taken from the detection store.
        Return MyData(4).GetSynthScan(IdMarker1, IdMarker2, CampX, CampY, J2Buffer)
    End Function
    Public Sub GetTscan(ByVal Polarization As String, ByVal Freq_MHz As Integer, ByVal DataType As Integer, ByVal X As Single, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef CampX As Integer, ByRef CampDepth As Integer, ByRef Depth() As Single, ByRef Value() As Int16)
        MyData(DataType).GetTscan(Polarization, Freq_MHz, X, DepthMin, DepthMax, CampX, CampDepth, Depth, Value)
    End Sub
    Public Sub GetTrajectory(ByRef NMarkers As Integer, ByRef TimeStamp() As Double _
                             , ByRef XUTM() As Double, ByRef YUTM() As Double _
                             , ByRef ZUTM() As Double _
                             , ByRef Zone As Integer, ByRef HemisphereNord As Boolean)
        ' Without a scan, every output argument is left as the caller supplied it.
        If AcqScan IsNot Nothing Then
            AcqScan.GetTrajectory(NMarkers, TimeStamp, XUTM, YUTM, ZUTM)
            Zone = Me.TrajectoryManager.ZoneUTM
            ' A HemisphereUTM value of 1 is reported as northern.
            HemisphereNord = (Me.TrajectoryManager.HemisphereUTM = 1)
        End If
    End Sub
    Public Function SynchronizeClock(ByVal TimeStamp As Double, ByVal SweepClock As Integer) As Boolean
        Me.TrajectoryManager.ReferenceTimeStamp = TimeStamp
        ' The sweep clock count is scaled by 10^-5, so 250000 becomes 2.5; the function returns
        ' True in every case.
        Me.TrajectoryManager.ReferenceRadarTimeStamp = SweepClock * 10 ^ -5

        Return True
    End Function
    ''' <summary>
    ''' Returns 0 when no scan exists. After each sweep, the scan's DataAcquiring and GoingForward
    ''' flags are copied here so that position input sees the latest state.
    ''' </summary>
    Public Function AddSweep(ByVal IdChannel As Integer, ByVal Code As Integer, ByVal ClockCounter As Integer, ByVal WheelStepCounter As Integer, ByVal J2Buffer() As Int16) As Integer
        AddSweep = 0
        If AcqScan IsNot Nothing Then
            AddSweep = AcqScan.ACQ_AddSweep(IdChannel, Code, ClockCounter, WheelStepCounter, J2Buffer)
            DataAcquiring = AcqScan.DataAcquiring
            GoingForward = AcqScan.GoingForward
        End If
    End Function
    Public Function ACQ_GetLastSweep(ByVal DataType As Integer, ByRef IdChannel As Integer, ByRef Code As Integer, ByRef ClockCounter As Integer, ByRef WheelStepCounter As Integer, ByRef J2Buffer() As Int16) As Integer
        ACQ_GetLastSweep = 0
        If Me.IdSwath > 0 And AcqScan IsNot Nothing Then
            ACQ_GetLastSweep = AcqScan.ACQ_GetLastSweep(DataType, IdChannel, Code, ClockCounter, WheelStepCounter, J2Buffer)
        End If
    End Function
    Public Function AddUTMPositionPoint(ByVal TimeStamp As Double _
                                        , ByVal XH As Double, ByVal YH As Double, ByVal ZH As Double _
                                        , ByVal Zone As Integer, ByVal Hemisphere As Integer) As Integer
        AddUTMPositionPoint = 0
        ' Positions are recorded only while the last sweep reported acquisition in progress.
        If DataAcquiring Then
            AddUTMPositionPoint = Me.TrajectoryManager.AddUTMPositionPoint(TimeStamp, XH, YH, ZH, Zone, Hemisphere)
        End If
    End Function
    Public Function GetTimeStamp(ByVal IdChannel As Integer) As Double
        If AcqScan IsNot Nothing Then
            GetTimeStamp = AcqScan.GetTimeStamp(IdChannel)
        Else
            GetTimeStamp = 0
        End If
    End Function

    Public Sub GetCurrentX(ByVal IdChannel As Integer, ByVal DataType As Integer, ByRef XMin As Single, ByRef XMax As Single, ByRef CursorX As Single)
        If AcqScan IsNot Nothing Then
            CursorX = AcqScan.GetCursorX(IdChannel)
            MyData(DataType).GetCurrentX(IdChannel, XMin, XMax)
        Else
            XMin = 0
            XMax = 0
            CursorX = 0
        End If
    End Sub
    ''' <summary>
    ''' Returns the smallest cursor X among all channels of the array, for example 11.5 when its
    ''' channels report 12.0 and 11.5; IdArray must be a valid index into ChannelsArray.
    ''' </summary>
    Public Function GetCursorX(ByVal IdArray As Integer) As Single
        Dim C As Integer
        GetCursorX = 0
        If Me.MySystemConfig IsNot Nothing AndAlso Me.MySystemConfig.ChannelsArray.Count > 0 AndAlso AcqScan IsNot Nothing Then
            Dim IdChannel = CInt(Me.MySystemConfig.ChannelsArray(IdArray).Channels(0).Id)
            GetCursorX = AcqScan.GetCursorX(IdChannel)
            For C = 1 To Me.MySystemConfig.ChannelsArray(IdArray).Channels.Count - 1

                With MySystemConfig.ChannelsArray(IdArray).Channels(C)
                    IdChannel = CInt(.Id)
                    GetCursorX = Math.Min(AcqScan.GetCursorX(IdChannel), GetCursorX)
                End With
            Next
        End If
    End Function
    ''' <summary>
    ''' X/sweep conversion always uses the raw-data store in slot 1.
    ''' </summary>
    Public Function GetXFromSweep(ByVal IdChannel As Integer, ByVal IdSweep As Integer, ByRef X As Single) As Boolean
        GetXFromSweep = False
        If (MyData.Count > 0) Then
            GetXFromSweep = Me.MyData(1).GetXFromSweep(IdChannel, IdSweep, X)
        End If
    End Function
    Public Function GetSweepFromX(ByVal IdChannel As Integer, ByVal X As Single, ByRef IdSweep As Integer) As Boolean
        GetSweepFromX = False
        If MyData.Count > 0 Then
            GetSweepFromX = MyData(1).GetSweepFromX(IdChannel, X, IdSweep)
        End If
    End Function
    ''' <summary>
    ''' Turns TCoord into a time stamp through the raw store and locates the trajectory segment
    ''' containing it; MarkerId is 0 when the time lies before the first point or after the last.
    ''' </summary>
    Public Sub GetMarker(ByVal IdChannel As Integer, ByVal TCoord As Single, ByRef MarkerId As Integer, ByRef CoeffDistance As Single, ByRef SweepsBetweenMarkers As Integer)
        Dim TimeStamp = MyData(1).GetTimeStamp(IdChannel, TCoord)

        If TimeStamp < Me.TrajectoryManager.Points(1).Time _
           Or TimeStamp > Me.TrajectoryManager.Points(Me.TrajectoryManager.NMarkers).Time Then
            MarkerId = 0
            Exit Sub
        End If

        ' Stops at the first point not earlier than TimeStamp, then steps back to the segment
        ' start, which at the first point is the first segment.
        MarkerId = 1
        While TimeStamp > Me.TrajectoryManager.Points(MarkerId).Time _
              And MarkerId < Me.TrajectoryManager.NMarkers
            MarkerId += 1
        End While
        If MarkerId > 1 Then MarkerId -= 1
        ' Fraction of the segment already covered: points at 10.0 and 12.0 with time stamp 10.5
        ' give (10.5-10.0)/(12.0-10.0) = 0.25.
        CoeffDistance = CSng((TimeStamp - Me.TrajectoryManager.Points(MarkerId).Time) / (Me.TrajectoryManager.Points(MarkerId + 1).Time - Me.TrajectoryManager.Points(MarkerId).Time))
        SweepsBetweenMarkers = MyData(1).GetSweepsBetweenTimes(IdChannel, Me.TrajectoryManager.Points(MarkerId).Time, Me.TrajectoryManager.Points(MarkerId + 1).Time)
    End Sub
    Public Sub DontUseGPS()
        GPSEnabled = False
    End Sub
    Public Sub ResetMarkers()
        Me.TrajectoryManager.Clear()
    End Sub

    Public Sub SetPoint(ByVal IdChannel As Integer, ByVal X As Single, ByVal Depth As Single)
        Dim C As Integer
        Dim Row As Integer
        Dim Sweep As Integer

        ' The channel with a matching Id is taken (the last one if several match); with no match,
        ' SelectedChannel keeps its earlier value.
        For C = 0 To MySystemConfig.Channels.Count - 1
            If MySystemConfig.Channels.Item(C).Id = IdChannel Then
                SelectedChannel = MySystemConfig.Channels.Item(C)
            End If
        Next
        ' Position is converted to 1-based grid indices with CInt rounding: Xs 0, XCell 0.02 and X
        ' 1.0 give sweep 51, and YCell 0.01 with Depth 0.25 gives row 26.
        Sweep = CInt((X - SelectedChannel.Xs) / SelectedChannel.XCell + 1)
        Row = CInt(Depth / SelectedChannel.YCell + 1)
        ' An out-of-range point leaves the previous selection unchanged.
        If Sweep > 0 And Row > 0 And Row < SelectedChannel.NSamples Then
            SelectedPoint.Valid = True
            SelectedPoint.IdSample = Row
            SelectedPoint.IdSweep = Sweep
            SelectedPoint.Xs = X
            SelectedPoint.Depth = Depth
            SelectedPoint.IdChannel = IdChannel
        End If
    End Sub
    ''' <summary>
    ''' Computes the diffraction hyperbola below the selected point, with Alfa as depth per sample
    ''' (two-way travel, hence the halving) and z02 as apex depth. Each step widens Dx by one XCell,
    ''' takes the slant depth sqrt(Dx²+z02²) and stops once its sample index reaches NSamples. For
    ''' example, Alfa 0.01, sample 11 and XCell 0.1 give z02 0.1; the first step yields Z 0.1414,
    ''' sample 14 and DeltaDepth 4.14 samples.
    ''' </summary>
    Public Sub GetHyperbole(ByVal PropVel As Single, ByRef Camp As Integer, ByRef DeltaX() As Single, ByRef DeltaDepth() As Single)
        Dim r As Integer
        Dim Alfa As Single
        Dim z02 As Single
        Dim XH As Single
        Dim Z As Single
        Dim Dx As Single
        Dim j As Integer

        Alfa = PropVel * Me.SelectedChannel.YTimeCell / 2

        XH = Me.SelectedChannel.XCell
        z02 = (SelectedPoint.IdSample - 1) * Alfa
        ' Pass 1 only counts steps so the output arrays can be sized; pass 2 repeats the identical
        ' walk and fills entries 1 to Camp.
        For j = 1 To 2
            r = SelectedPoint.IdSample
            Camp = 0

            Dx = 0
            While r < Me.SelectedChannel.NSamples
                Camp += 1
                Dx = Dx + XH
                Z = CSng(Math.Sqrt(Dx * Dx + z02 * z02))
                r = CInt(Z / Alfa)
                If j = 2 Then
                    DeltaX(Camp) = Camp
                    DeltaDepth(Camp) = (Z - z02) / Alfa
                End If


            End While
            If j = 1 Then
                ReDim DeltaX(Camp)
                ReDim DeltaDepth(Camp)
            End If
        Next
    End Sub

    Public Sub GetTopHyperbole(ByVal DataType As Integer, ByRef X As Single, ByRef Delay As Single, ByRef PropVel As Single)
    End Sub
    ''' <summary>
    ''' Releases the stores, scan, configuration copy and trajectory manager; calls other than
    ''' NewAcquisition that use them will fail until a new acquisition is set up.
    ''' </summary>
    Public Sub ResetData()
        Dim i As Integer
        For i = 1 To 4
            If MyData(i) IsNot Nothing Then
                MyData(i).ResetData()
            End If
        Next

        If AcqScan IsNot Nothing Then
            AcqScan.ResetData()
        End If
        AcqScan = Nothing

        If MySystemConfig IsNot Nothing Then
            MySystemConfig = Nothing
        End If

        If Me.TrajectoryManager IsNot Nothing Then
            Me.TrajectoryManager.ResetData()
        End If
        Me.TrajectoryManager = Nothing

        GC.Collect()
    End Sub
    Public Sub UpdatePropvel()
        Dim c As Integer
        ' For the five-slot array, Count - 1 is 4, so each of the stores 1 to 4 is updated.
        For c = 1 To MyData.Count - 1
            MyData(c).UpdatePropvel()
        Next
    End Sub
End Class
