' Acts as the single entry point between the user interface and the radar data, sending each
' request either to the live Swath being acquired or to ReviewModule for a stored swath.
' SelectedSwathIndex picks the source: 0 means the live swath, whose getters answer only while
' StatusAcq is set between StartACQ and EndACQ, and a positive id means the stored swath chosen by
' SelectSwath or left selected by EndACQ. The expected order is Init, SetWorkingArea (which sets
' the ZonePath used later), SetRadarConfiguration, then StartACQ, AddSweep and the position calls,
' then EndACQ. Replays of recorded files reuse that same StartACQ, AddSweep, EndACQ path.
' Per-array target trackers are rebuilt by GetTargets whenever NewDetection is set, and otherwise
' are fed only the C-scan columns they have not yet seen.
Imports System.IO
Imports System.Collections.ObjectModel

Public Class DataManager

    '********** DECLARATIONS **********

    'PROJECT
    Public ProjectPath As String
    Public ProjectName As String
    Public ZonePath As String
    Public ZoneName As String
    Public MyConfig As String

    ''' <summary>
    ''' One configuration object for the whole session. SetRadarConfiguration fills it in place, and
    ''' it is handed to MyVar, ReviewModule and every new Swath.
    ''' </summary>
    Private MySystemConfig As New GPRConfigurationNET.GPR_System_Configuration
    ''' <summary>
    ''' Live acquisition data. StartACQ replaces it with a fresh instance on each run, so references
    ''' to the old swath taken before that call no longer see new sweeps.
    ''' </summary>
    Private Swath As New Swath
    ''' <summary>
    ''' Reference line and grid for positioning. The same instance is given to ReviewModule and to
    ''' each new swath's TrajectoryManager, so changes made here reach both.
    ''' </summary>
    Private MyLineZero As New LineZero
    ''' <summary>
    ''' 0 routes getters to the live swath; a positive value is the id of the stored swath served by
    ''' ReviewModule.
    ''' </summary>
    Private SelectedSwathIndex As Integer = 0
    ''' <summary>
    ''' Id given to the swath created by StartACQ: the replayed id during post-processing, otherwise
    ''' one above the highest id found on disk.
    ''' </summary>
    Private SwathCounter As Integer = 0
    ''' <summary>
    ''' Cleared by EnableInternalPositioning(True). When false, the swath is told not to use GPS and
    ''' EndACQ saves the line zero to file.
    ''' </summary>
    Private UseGps As Boolean = True
    ''' <summary>
    ''' Set by SetLineZero and cleared by Reset. StartACQ keeps the last marker set from the line
    ''' zero only when this is set and GPS is off.
    ''' </summary>
    Private AssistedTrajectory As Boolean = False
    ''' <summary>
    ''' True from StartACQ until EndACQ; most live getters leave their outputs untouched or return 0
    ''' outside that window.
    ''' </summary>
    Private StatusAcq As Boolean = False
    ''' <summary>
    ''' Pull (inverted) direction of the radar. It reaches the swath only at the next StartACQ, and
    ''' it mirrors the X offset in GetMarkerPosition.
    ''' </summary>
    Private AcqRadarPull As Boolean = False
    ''' <summary>
    ''' Cached so that AmIGoingForward still answers with the last known direction after acquisition
    ''' stops.
    ''' </summary>
    Private LastGoingForward As Boolean = True
    ''' <summary>
    ''' Indexed by channel Id, not by position in the configuration. After the ReDim in
    ''' SetRadarConfiguration its bounds are 0 to the channel count, so Ids 1 to that count fit.
    ''' </summary>
    Private ChannelsStatus As Int16() '0->Disabled, 1->Enabled
    ''' <summary>
    ''' When set, the next GetTargets discards all trackers and rescans the selected swath from its
    ''' first column.
    ''' </summary>
    Private NewDetection As Boolean = True
    ''' <summary>
    ''' One TrackLPipes and one TrackTPipes per array (1-based, as in ChannelsArray + 1), both on
    ''' one copy of the array's detection C-scan, and one TargetUtility for all.
    ''' </summary>
    Private MyTargetUtility As TargetUtility
    Private TrackL() As AutomaticDetection.TrackLPipes
    Private TrackT() As AutomaticDetection.TrackTPipes
    ''' <summary>
    ''' The CampX of each entry records how many columns have already been fed to that array's
    ''' trackers, so the next GetTargets resumes at the following column.
    ''' </summary>
    Private DetectionCScan() As AutomaticDetection.CScanData
    'Points of the last GetTargets(TCoord1, TCoord2) and the ids of their targets in order
    Private TargetIds As New Collection
    ''' <summary>
    ''' Number of points filled, 1-based, in the Tg arrays below by the last GetTargets(TCoord1,
    ''' TCoord2).
    ''' </summary>
    Private TgNpoints As Integer
    Private TgId(), TgIdChannel() As Integer
    Private TgDirection() As String
    Private TgTCoord(), TgLCoord(), TgDepth(), TgPropVel() As Single
    ''' <summary>
    ''' Sentinel: any value below -100 tells GetMarkerPosition that the offset still has to be taken
    ''' from the configuration. StartACQ resets it to this value.
    ''' </summary>
    Private XOffset As Single = -1000000

    '********************* METODI USATI DALL'INTERFACCIA UTENTE **********************

    '***** A) GESTIONE PROGETTI *********************
    '***********************************************

    Public Function Init(ByVal Application_Path As String) As Integer

        MyVar.ApplicationPath = Application_Path

        ' Strips one trailing separator, so "C:\App\" and "C:\App" give the same application path.
        ' Only one separator is removed.
        If Mid$(MyVar.ApplicationPath, Len(MyVar.ApplicationPath), 1) = "\" Or Mid$(MyVar.ApplicationPath, Len(MyVar.ApplicationPath), 1) = "/" Then
            MyVar.ApplicationPath = Mid$(MyVar.ApplicationPath, 1, Len(MyVar.ApplicationPath) - 1)
        End If


        ' The result is 0 in every case.
        Init = 0
        SelectedSwathIndex = 0

    End Function

    Public Sub Reset()
        ' Only clears the assisted-trajectory flag, so the next StartACQ reinitializes
        ' ModuleGeographical even when GPS is off.
        AssistedTrajectory = False
    End Sub

    Public Sub SetWorkingArea(ByVal Project_Path As String, ByVal Project_Name As String, ByVal Zone_Path As String, ByVal Zone_Name As String)

        ProjectPath = Project_Path
        ProjectName = Project_Name
        ZonePath = Zone_Path
        ZoneName = Zone_Name

        ' CreateDirectory also creates any missing parent folders of the zone path.
        If Not (Directory.Exists(ZonePath)) Then
            Directory.CreateDirectory(ZonePath)
        End If

        ' ReviewModule must be initialized with the configuration and pull flag before it gets the
        ' line zero and rescans the zone folder.
        ReviewModule.Init(MySystemConfig, AcqRadarPull, ZonePath)
        ReviewModule.SetLineZero(MyLineZero)
        ReviewModule.UpDate()

    End Sub


    '********** B) S.O. FUSIONE ************
    '***************************************

    'Metodo usato per la definizione della configurazione del sistema
    Public Sub SetRadarConfiguration(ByVal radarConfiguration As GPRConfigurationNET.GPR_System_Configuration)

        ' Temporary acquisition object, used only to load the processing settings for the swath;
        ' it is dropped right after.
        Dim MyAcq As New ACQ_Scan


        ' The existing configuration object is filled rather than replaced, so every holder of
        ' MySystemConfig sees the new channels.
        MySystemConfig.InitFromObj(radarConfiguration)
        SelectedSwathIndex = 0

        ' MyVar is initialized from the new configuration before the login file is read against
        ' it.
        MyVar.Init(MySystemConfig)
        MyVar.ReadFromFile(".\OneVision.Login", MySystemConfig)

        ' Calibration, processing settings and swath data are cleared first, so that
        ' MyAcq.InitSettings rebuilds the settings from an empty collection.
        ACQ_StoreModule.ResetCalibration()
        ACQ_StoreModule.ProcessSettingCollection.Clear()
        Swath.ResetData()

        MyAcq.Init(ZonePath, MySystemConfig, Swath)
        MyAcq.InitSettings(ACQ_StoreModule.ProcessSettingCollection)
        MyAcq = Nothing

        ResetCalibration()

        ReviewModule.Init(MySystemConfig, AcqRadarPull, ZonePath)

        ' Sized by channel count but indexed by channel Id (see the declaration), which requires
        ' Ids no larger than the channel count.
        ReDim ChannelsStatus(MySystemConfig.Channels.Count)

        ' Every channel starts disabled. Live statuses overwrite these only through
        ' GetChannelStatus during an acquisition, and StartACQ copies them into the new swath's
        ' B-scans.
        For I As Integer = 0 To MySystemConfig.Channels.Count - 1
            ChannelsStatus((MySystemConfig.Channels(I).Id)) = 0
        Next

    End Sub


    Public Sub SetRadarInvertedDirection(ByVal Inversion As Boolean)
        ' Only ReviewModule is updated here. The live swath gets the flag at the next StartACQ,
        ' and a marker offset already cached in XOffset keeps its old sign until then.
        AcqRadarPull = Inversion
        ReviewModule.DefineConfigurationSystem(MySystemConfig, AcqRadarPull)
    End Sub


    Public Function GetChannelStatus(ByVal IdChannel As Integer) As Integer

        ' During acquisition the cache is refreshed from the swath. Otherwise the last cached
        ' value is returned, which is 0 right after SetRadarConfiguration.
        If StatusAcq = True Then
            If Not Swath Is Nothing Then
                ChannelsStatus(IdChannel) = Swath.GetChannelStatus(IdChannel)
            End If

        End If
        Return ChannelsStatus(IdChannel)
    End Function

    Public Function AmIGoingForward() As Boolean

        AmIGoingForward = LastGoingForward

        ' Outside acquisition the cached direction from the last live read is returned, which is
        ' True before any acquisition.
        If StatusAcq = True Then

            If Not (Swath Is Nothing) Then
                AmIGoingForward = Swath.GoingForward
                LastGoingForward = Swath.GoingForward
            End If

        End If


    End Function


    Public Sub GetBscan(ByVal ChannelIndex As Integer, ByVal DataType As Integer, ByRef XMin As Single, ByRef XMax As Single, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef CampX As Integer, ByRef CampDepth As Integer, ByRef Depth() As Single, ByRef Value() As Int16)

        ' In live mode the swath answers only during acquisition; otherwise the ByRef outputs keep
        ' whatever the caller passed in.
        If SelectedSwathIndex = 0 Then

            If Not (Swath Is Nothing) And StatusAcq Then

                Swath.GetBscan(ChannelIndex, DataType, XMin, XMax, DepthMin, DepthMax, CampX, CampDepth, Depth, Value)

            End If

        Else

            ReviewModule.GetBscan(ChannelIndex, DataType, XMin, XMax, DepthMin, DepthMax, CampX, CampDepth, Depth, Value)

        End If

    End Sub

    Public Sub GetBscan(ByVal ChannelIndex As Integer, ByVal DataType As Integer, ByVal IdSweepMin As Integer, ByVal IdSweepMax As Integer, ByVal IdSampleMin As Integer, ByVal IdSampleMax As Integer, ByRef Value() As Single)

        ' Reads a raw sweep and sample window straight from the live B-scan of the channel. There
        ' is no review branch, so stored swaths are never read here.
        If Not (Swath Is Nothing) And StatusAcq Then
            Swath.AcqScan.BScans(ChannelIndex).GetData(DataType, IdSweepMin, IdSweepMax, IdSampleMin, IdSampleMax, Value)
        End If

    End Sub


    Public Sub GetBscan(ByVal ChannelIndex1 As Integer, ByVal ChannelIndex2 As Integer, ByVal DataType As Integer, ByRef XMin As Single, ByRef XMax As Single, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef CampX As Integer, ByRef CampDepth As Integer, ByRef Depth() As Single, ByRef Value() As Int16)

        ' Two-channel variant, routed the same way as the single-channel GetBscan.
        If SelectedSwathIndex = 0 Then
            If Not (Swath Is Nothing) And StatusAcq Then
                Swath.GetBscan(ChannelIndex1, ChannelIndex2, DataType, XMin, XMax, DepthMin, DepthMax, CampX, CampDepth, Depth, Value)
            End If
        Else
            ReviewModule.GetBscan(ChannelIndex1, ChannelIndex2, DataType, XMin, XMax, DepthMin, DepthMax, CampX, CampDepth, Depth, Value)
        End If


    End Sub


    Public Sub GetBscanInfo(ByVal ChannelIndex As Integer, ByVal DataType As Integer, ByRef CampX As Integer, ByRef XMin As Single, ByRef XCell As Single, ByRef CampDepth As Integer, ByRef DepthMin As Single, ByRef DepthCell As Single)

        ' Channel indexes outside 1 to the channel count leave every output as the caller passed
        ' it.
        If ChannelIndex > 0 And ChannelIndex <= MySystemConfig.Channels.Count Then

            If SelectedSwathIndex = 0 Then
                If Not (Swath Is Nothing) And StatusAcq Then
                    Swath.GetBscanInfo(ChannelIndex, DataType, CampX, XMin, XCell, CampDepth, DepthMin, DepthCell)
                End If
            Else
                ReviewModule.GetBscanInfo(ChannelIndex, DataType, CampX, XMin, XCell, CampDepth, DepthMin, DepthCell)
            End If

        End If


    End Sub


    Public Sub GetTScanInfo(ByVal IdArray As Integer, ByVal DataType As Integer, ByRef CampX As Integer, ByRef XMin As Single, ByRef XCell As Single, ByRef CampDepth As Integer, ByRef DepthMin As Single, ByRef DepthCell As Single)

        Dim mSystemChannel As GPRConfigurationNET.GPR_SYSTEM_Channel
        Dim mSystemChannelArray As GPRConfigurationNET.GPR_SYSTEM_ChannelArray

        ' The array's Id is turned into its zero-based position in the configuration before the
        ' channels are walked.
        Dim mArrayIndex As Int32 = Me.GetArrayIndex(IdArray)
        Dim mCampXTmp As Integer
        Dim mXMinTmp As Single
        Dim mXMax As Single

        mSystemChannelArray = CType(MySystemConfig.ChannelsArray(mArrayIndex), GPRConfigurationNET.GPR_SYSTEM_ChannelArray)

        ' The span starts wide open and is narrowed to the X range shared by all channels of the
        ' array.
        XMin = -1000000.0F
        mXMax = 1000000.0F

        For mIdChannel As Integer = 0 To (mSystemChannelArray.Channels.Count - 1)

            mSystemChannel = CType(mSystemChannelArray.Channels(mIdChannel), GPRConfigurationNET.GPR_SYSTEM_Channel)

            ' XCell, CampDepth, DepthMin and DepthCell end up as those of the last channel in the
            ' array; only the X span combines all channels.
            Me.GetBscanInfo(mSystemChannel.Id, DataType, mCampXTmp, mXMinTmp, XCell, CampDepth, DepthMin, DepthCell)

            XMin = Math.Max(XMin, mXMinTmp)
            ' Each channel's span ends at its start plus (CampX - 1) cells. Example: channels
            ' starting at 0.0 and 0.1, each with 100 samples of 0.02, end at 1.98 and 2.08, so the
            ' shared span is 0.1 to 1.98.
            mXMax = Math.Min(mXMax, mXMinTmp + ((mCampXTmp - 1) * XCell))

        Next

        ' Continuing the example: (1.98 - 0.1) / 0.02 + 1 = 95 samples. When XCell is zero or
        ' tiny, CampX is left as the caller passed it.
        If XCell > 0.0001 Then
            CampX = CInt((mXMax - XMin) / XCell + 1)
        End If

    End Sub


    Public Function GetCscan(ByVal IdArray As Integer, ByVal SynthType As Integer, ByVal DataType As Integer, ByRef IdMarker As Integer, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef Camp_X As Integer, ByRef Value() As Int16) As Integer

        Dim mRetVal As Integer = 0

        ' Live data is read only during acquisition. A negative SelectedSwathIndex matches neither
        ' branch and returns 0.
        If SelectedSwathIndex = 0 And StatusAcq = True Then

            Dim idx As Int32 = Me.GetArrayIndex(IdArray)

            If Not (Swath Is Nothing) Then
                mRetVal = 0
                ' An unknown array Id returns 0 with the outputs untouched. Otherwise the result
                ' is whatever the live swath's GetCscan returns.
                If idx <> -1 Then
                    mRetVal = Swath.GetCscan(MySystemConfig.ChannelsArray(idx).Polarization, MySystemConfig.ChannelsArray(idx).Freq_MHz, SynthType, DataType, IdMarker, DepthMin, DepthMax, Camp_X, Value)
                End If

            End If

        ElseIf SelectedSwathIndex > 0 Then

            ' In review the slice runs to the next marker, which is returned as the live swath does.
            mRetVal = IdMarker
            ' ReviewModule returning 0 means success, and the caller gets the next marker id; on
            ' failure it gets IdMarker back.
            If ReviewModule.GetCscan(IdArray, DataType, IdMarker, IdMarker + 1, DepthMin, DepthMax, Camp_X, Value) = 0 Then mRetVal = IdMarker + 1

        End If

        Return mRetVal

    End Function

    Public Sub GetTimeStamps(ByVal IdArray As Integer, ByVal DataType As Integer, ByVal IdMarker1 As Integer, ByVal IdMarker2 As Integer, ByRef CampX As Integer, ByRef TimeStamp() As Double)

        If SelectedSwathIndex = 0 And StatusAcq = True Then
            Swath.GetTimeStamps(IdArray, DataType, IdMarker1, IdMarker2, CampX, TimeStamp)
        End If

    End Sub

    Public Function GetSynthScan(ByRef IdMarker1 As Integer, ByRef IdMarker2 As Integer, ByRef CampX As Integer, ByRef J2Buffer() As Int16) As Integer
        Dim IdMarker As Integer
        Dim idx As Integer

        Dim mRetVal As Integer = 0

        Dim nChannels As Int32 = 0
        Dim mYsArray() As Single = New Single(1) {}
        Dim IdArray As Int32 = 0
        ' Picks as reference the array with the most channels (the first one on a tie) and records
        ' its channel Ys offsets 1-based. Example: arrays of 4 and 2 channels make the 4-channel
        ' one the reference.
        For I As Integer = 0 To MySystemConfig.ChannelsArray.Count - 1

            If MySystemConfig.ChannelsArray(I).Channels.count > nChannels Then
                idx = I
                IdArray = MySystemConfig.ChannelsArray(I).Id
                nChannels = MySystemConfig.ChannelsArray(I).Channels.count
                ReDim mYsArray(nChannels)
                For k As Integer = 1 To nChannels
                    mYsArray(k) = MySystemConfig.ChannelsArray(I).Channels(k - 1).Ys
                Next
            End If

        Next

        ' In review the result stays 0. Live, it becomes IdMarker2 only when the reference C-scan
        ' call returns 0.
        mRetVal = 0

        If SelectedSwathIndex = 0 Then
            If StatusAcq = True Then
                ' Reference array's detection C-scan with maximum-value synthesis over the depth
                ' window 0 to 2.0, between the two markers.
                IdMarker = Swath.GetCscan(MySystemConfig.ChannelsArray(idx).Polarization, MySystemConfig.ChannelsArray(idx).Freq_MHz, MyVar.MaxValue, MyVar.DetectionData, IdMarker1, IdMarker2, 0, 2.0, CampX, J2Buffer)
                If IdMarker = 0 Then
                    mRetVal = IdMarker2
                End If
            End If
        Else
            ReviewModule.GetCscan(IdArray, MyVar.DetectionData, IdMarker1, IdMarker2, 0, 2.0, CampX, J2Buffer)
        End If

        ' Only when the reference C-scan has columns are the other arrays merged into it.
        If CampX > 0 Then

            For I As Integer = 0 To MySystemConfig.ChannelsArray.Count - 1
                Dim TempJ2 As Int16()
                Dim IdArray2 As Int32
                If I <> idx Then
                    Dim tempCampX As Int32
                    IdArray2 = MySystemConfig.ChannelsArray(I).Id
                    ' Ys offsets of this array, 1-based, so the fusion can place its rows against
                    ' the reference rows.
                    Dim mytempYsarray(MySystemConfig.ChannelsArray(I).Channels.Count) As Single

                    ' A small placeholder buffer; the C-scan call that follows fills it and sets
                    ' tempCampX.
                    ReDim TempJ2(1)

                    For k As Integer = 1 To MySystemConfig.ChannelsArray(I).Channels.Count
                        mytempYsarray(k) = MySystemConfig.ChannelsArray(I).Channels(k - 1).Ys
                    Next

                    If SelectedSwathIndex = 0 Then
                        If StatusAcq = True Then

                            IdMarker = Swath.GetCscan(MySystemConfig.ChannelsArray(I).Polarization, MySystemConfig.ChannelsArray(I).Freq_MHz, MyVar.MaxValue, MyVar.DetectionData, IdMarker1, IdMarker2, 0, 2.0, tempCampX, TempJ2)

                        End If
                    Else
                        ReviewModule.GetCscan(IdArray2, MyVar.DetectionData, IdMarker1, IdMarker2, 0, 2.0, tempCampX, TempJ2)
                    End If


                    If tempCampX > 0 Then

                        ' Merges this array's C-scan into J2Buffer using both arrays' Ys lists,
                        ' keeping the reference width CampX and its channel count.
                        Utility.CScanFusion(tempCampX, MySystemConfig.ChannelsArray(I).Channels.Count, mytempYsarray, TempJ2, CampX, nChannels, mYsArray, J2Buffer)

                    End If
                End If
            Next

        End If

        Return mRetVal

    End Function

    Public Function GetCscan(ByVal IdArray As Integer, ByVal SynthType As Integer, ByVal DataType As Integer, ByVal IdMarker1 As Integer, ByVal IdMarker2 As Integer, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef Camp_X As Integer, ByRef Value() As Int16) As Integer

        Dim mRetVal As Integer = 0

        ' Live data is read only during acquisition; an unknown array Id returns 0.
        If SelectedSwathIndex = 0 Then


            If StatusAcq Then

                mRetVal = 0
                Dim idx As Integer = Me.GetArrayIndex(IdArray)
                If idx <> -1 Then
                    mRetVal = Swath.GetCscan(MySystemConfig.ChannelsArray(idx).Polarization, MySystemConfig.ChannelsArray(idx).Freq_MHz, SynthType, DataType, IdMarker1, IdMarker2, DepthMin, DepthMax, Camp_X, Value)
                End If

            End If

        Else

            ' The review result is not passed on, so a stored swath always returns 0 here.
            ReviewModule.GetCscan(IdArray, DataType, IdMarker1, IdMarker2, DepthMin, DepthMax, Camp_X, Value)

        End If

        Return mRetVal

    End Function

    Public Function GetSweepsBetweenMarkers(ByVal IdArray As Integer, ByVal IdMarker1 As Integer, ByVal IdMarker2 As Integer, ByRef IdSweep1() As Integer, ByRef IdSweep2() As Integer) As Integer
        Dim mRetVal As Int32

        ' In live mode the sweep arrays are not filled and 1 is returned; in review they come from
        ' ReviewModule and 0 is returned.
        If SelectedSwathIndex = 0 Then

            mRetVal = 1

        Else

            mRetVal = 0

            ReviewModule.GetSweepsBetweenMarkers(IdArray, IdMarker1, IdMarker2, IdSweep1, IdSweep2)

        End If

        Return mRetVal

    End Function


    Public Sub GetTscan(ByVal IdArray As Integer, ByVal DataType As Integer, ByVal X As Single, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef CampX As Integer, ByRef CampDepth As Integer, ByRef Depth() As Single, ByRef Value() As Int16)

        If SelectedSwathIndex = 0 Then

            ' The array's polarization and frequency select the live data; an unknown array Id
            ' leaves the outputs untouched.
            If StatusAcq Then
                Dim idx As Integer = Me.GetArrayIndex(IdArray)

                If idx <> -1 Then
                    Swath.GetTscan(MySystemConfig.ChannelsArray(idx).Polarization, MySystemConfig.ChannelsArray(idx).Freq_MHz, DataType, X, DepthMin, DepthMax, CampX, CampDepth, Depth, Value)
                End If

            End If


        Else

            ReviewModule.GetTscan(IdArray, DataType, X, DepthMin, DepthMax, CampX, CampDepth, Depth, Value)

        End If


    End Sub

    Public Sub GetTrajectory(ByRef NMarkers As Integer, ByRef TimeStamp() As Double, ByRef XUTM() As Double, ByRef YUTM() As Double, ByRef ZUTM() As Double, ByRef Zone As Integer, ByRef HemisphereNord As Boolean)
        ' Live data only during acquisition, otherwise the stored trajectory of the selected
        ' swath.
        If SelectedSwathIndex = 0 Then
            If Not (Swath Is Nothing) And StatusAcq Then
                Swath.GetTrajectory(NMarkers, TimeStamp, XUTM, YUTM, ZUTM, Zone, HemisphereNord)
            End If
        Else
            ReviewModule.GetTrajectory(NMarkers, TimeStamp, XUTM, YUTM, ZUTM, Zone, HemisphereNord)
        End If

    End Sub


    Public Sub GetMarker(ByVal IdChannel As Integer, ByVal TCoord As Single, ByRef MarkerId As Integer, ByRef CoeffDistance As Single, ByRef SweepsBetweenMarkers As Integer)
        ' Reset first so callers see 0 in review or when idle. In those cases the other outputs
        ' are left untouched.
        MarkerId = 0
        If SelectedSwathIndex = 0 Then
            If StatusAcq Then
                Swath.GetMarker(IdChannel, TCoord, MarkerId, CoeffDistance, SweepsBetweenMarkers)
            End If
        End If


    End Sub

    Public Sub GetLastPosition(ByRef TimeStamp As Double, ByRef XUTM As Double, ByRef YUTM As Double, ByRef ZUTM As Double, ByRef Zone As Integer, ByRef HemisphereNord As Boolean)
        ' The position is the last marker kept by ModuleGeographical, which the line-zero and grid
        ' calls also update.
        Call ModuleGeographical.GetLastMarker(TimeStamp, XUTM, YUTM, ZUTM)

        ' Zone and hemisphere come from the swath's trajectory manager, where hemisphere 1 means
        ' north, the same mapping that AddUTMPositionPoint uses.
        If Not (Swath Is Nothing) And Not (Swath.TrajectoryManager Is Nothing) Then
            Zone = Swath.TrajectoryManager.ZoneUTM
            HemisphereNord = (Swath.TrajectoryManager.HemisphereUTM = 1)
        Else
            Zone = 0
            HemisphereNord = True
        End If

    End Sub

    Public Function GetIdCurrentSwath() As Integer
        ' Returns -1 in live mode when no acquisition is running.
        GetIdCurrentSwath = -1
        If SelectedSwathIndex = 0 Then

            If Not (Swath Is Nothing) And StatusAcq Then

                GetIdCurrentSwath = Swath.IdSwath

            End If

        Else

            GetIdCurrentSwath = SelectedSwathIndex

        End If

    End Function


    Public Sub DeleteSwath(ByVal IdSwath As Integer)
        Dim DxiAcq As New DXI_In

        ' Every top-level scan file whose header carries this swath id is deleted, however many
        ' there are.
        For Each sFoundFile As String In My.Computer.FileSystem.GetFiles(ZonePath, FileIO.SearchOption.SearchTopLevelOnly, "*.Scan")
            DxiAcq.ReadHeader(sFoundFile)
            If DxiAcq.IdSwath = IdSwath Then
                Kill(sFoundFile)
            End If
        Next


        'Delete Position File
        Dim FullFileName As String

        ' Mid(CStr(10000 + Id), 2, 4) gives a four-digit zero-padded id. Example: 7 becomes
        ' "10007", then "0007", so the file is Swath_0007.pos.
        FullFileName = ZonePath & "\" & "Swath_" & Mid(CStr(10000 + IdSwath), 2, 4) & ".pos"
        If My.Computer.FileSystem.FileExists(FullFileName) Then
            Kill(FullFileName)
        End If

        'Delete Position File_0
        FullFileName = ZonePath & "\" & "Swath_" & Mid(CStr(10000 + IdSwath), 2, 4) & ".pos_0"
        If My.Computer.FileSystem.FileExists(FullFileName) Then
            Kill(FullFileName)
        End If

        For Each sFoundFile As String In My.Computer.FileSystem.GetFiles(ZonePath, FileIO.SearchOption.SearchTopLevelOnly, "TS_*.txt")
            ' Takes the four characters that end six before the end of the path. Example:
            ' "TS_0007_1.txt" gives "0007", the naming that MakeCScanFiles reads.
            If CInt(Mid$(sFoundFile, Len(sFoundFile) - 9, 4)) = IdSwath Then
                Kill(sFoundFile)
            End If
        Next

        'Delete CScan Folder

        Dim FullDyrName As String

        ' The folder name is built the same way, giving Swath_0007 for id 7.
        FullDyrName = ZonePath & "\" & "Swath_" & Mid(CStr(10000 + IdSwath), 2)

        If My.Computer.FileSystem.DirectoryExists(FullDyrName) Then
            My.Computer.FileSystem.DeleteDirectory(FullDyrName, FileIO.DeleteDirectoryOption.DeleteAllContents)
        End If

    End Sub

    Public Sub GetIdSwath(ByRef IdSwath As ArrayList)

        Dim DxiAcq As New DXI_In
        Dim Duplicate As Boolean
        Dim J As Integer
        Dim FoundFiles As ReadOnlyCollection(Of String)

        FoundFiles = My.Computer.FileSystem.GetFiles(ZonePath, FileIO.SearchOption.SearchTopLevelOnly, "*.Scan")

        ' The list is cleared and refilled with each distinct header id, in the order the files
        ' are enumerated.
        IdSwath.Clear()

        For Each sFoundFile As String In FoundFiles

            DxiAcq.ReadHeader(sFoundFile)
            Duplicate = False
            For J = 0 To IdSwath.Count - 1
                If DxiAcq.IdSwath = IdSwath.Item(J) Then
                    Duplicate = True
                End If
            Next
            If Duplicate = False Then
                IdSwath.Add(DxiAcq.IdSwath)
            End If
        Next

        ' ReviewModule rescans the zone after the listing.
        Call ReviewModule.UpDate()
        DxiAcq = Nothing
    End Sub

    Public Function GetLastIdSwath() As Integer
        Dim DxiAcq As New DXI_In

        ' The result stays 0 when the zone has no scan files; StartACQ adds 1 to it for a new
        ' swath.
        GetLastIdSwath = 0

        For Each sFoundFile As String In My.Computer.FileSystem.GetFiles(ZonePath, FileIO.SearchOption.SearchTopLevelOnly, "*.Scan")

            DxiAcq.ReadHeader(sFoundFile)
            If DxiAcq.IdSwath > GetLastIdSwath Then
                GetLastIdSwath = DxiAcq.IdSwath
            End If
        Next
        DxiAcq = Nothing
    End Function

    'Metodo per la selezione del tracciato da visualizzare
    Public Sub SelectSwath(ByVal SwathIndex As Integer)

        SelectedSwathIndex = SwathIndex
        ' Any change of swath makes the next GetTargets restart detection from scratch.
        NewDetection = True

        If SwathIndex > 0 Then

            ' For a stored swath, its C-scan files are built first if missing, then ReviewModule
            ' switches to it. Id 0 only returns the view to live data.
            Call MakeCScanFiles(SwathIndex)
            ReviewModule.SelectSwath(SwathIndex)

        End If

    End Sub

    Public Sub EnableInternalPositioning(ByVal EnabledInternal As Boolean)
        ' Resets the line zero to its default and shares it with ReviewModule, before the default
        ' trajectory is computed from it.
        MyLineZero.InitDefault()
        ReviewModule.SetLineZero(MyLineZero)

        Dim X, Y, Z As Double
        Dim VX, VY, VZ As Double
        ' The origin of the default "L" trajectory at TCoord 0 and LCoord 0 becomes the last known
        ' marker position.
        SetNewGridTrajectory("L", False, 0.0, 0.0, X, Y, Z, VX, VY, VZ)
        ModuleGeographical.UpdateLastMarker(X, Y, Z)
        UseGps = Not EnabledInternal

    End Sub

    Public Sub SetLineZero(ByVal Camp As Integer, ByVal X() As Double, ByVal Y() As Double, ByVal Z() As Double)
        MyLineZero.Init(Camp, X, Y, Z)
        ReviewModule.SetLineZero(MyLineZero)

        ModuleGeographical.InitDefault()
        ' The arrays are read 1-based: the first point of the line zero becomes the last marker.
        ModuleGeographical.UpdateLastMarker(X(1), Y(1), Z(1))

        ' Lets StartACQ keep this starting position when GPS is off.
        AssistedTrajectory = True

    End Sub

    Public Function DefineGrid(ByVal StreetLenght As Single, ByVal StreetWidth As Single, ByVal TCoordStep As Single, ByVal LCoordStep As Single) As Integer
        DefineGrid = MyLineZero.DefineGrid(StreetLenght, StreetWidth, TCoordStep, LCoordStep)
    End Function

    Public Sub SetNewGridTrajectory(ByVal Direction As String, ByVal InvertedDirection As Boolean, ByVal TCoord As Single, ByVal LCoord As Single, ByRef X As Double, ByRef Y As Double, ByRef Z As Double, ByRef Vx As Double, ByRef Vy As Double, ByRef Vz As Double)
        MyLineZero.SetNewGridTrajectory(Direction, InvertedDirection, TCoord, LCoord)

        ' The positions at parameter 0 and 1.0 give the start and a direction vector. Example:
        ' (100, 200, 0) and (100.6, 200.8, 0) give V = (0.6, 0.8, 0).
        MyLineZero.GetUtmPosition(0.0, X, Y, Z)
        MyLineZero.GetUtmPosition(1.0, Vx, Vy, Vz)

        Vx = Vx - X
        Vy = Vy - Y
        Vz = Vz - Z

        ModuleGeographical.UpdateLastMarker(X, Y, Z)

    End Sub

    Public Sub SetDirection(ByVal Direction As String)
        ' Upper-cased, so "l" and "L" select the same direction.
        MyLineZero.CurrentDirection = UCase(Direction)
    End Sub


    Public Function ApplyNewGridTrajectoryToCurrentSwath(ByVal Direction As String, ByVal InvertedDirection As Boolean, ByVal TCoord As Single, ByVal LCoord As Single, ByVal NewLenght As Single) As Integer

        ' Returns 1 when no stored swath is selected, 2 without a line zero, and 0 after the
        ' trajectory is applied to the stored swath with the new length.
        If SelectedSwathIndex <= 0 Then
            ApplyNewGridTrajectoryToCurrentSwath = 1
        ElseIf MyLineZero Is Nothing Then
            ApplyNewGridTrajectoryToCurrentSwath = 2
        Else
            ApplyNewGridTrajectoryToCurrentSwath = 0
            MyLineZero.SetNewGridTrajectory(Direction, InvertedDirection, TCoord, LCoord)
            ReviewModule.ApplyNewGridTrajectoryToCurrentSwath(NewLenght, MyLineZero)

        End If

    End Function

    Public Function GetCurrentSwathInfo(ByVal OriginalData As Boolean, ByRef Direction As String, ByRef InvertedDirection As Boolean, ByRef TCoord As Single, ByRef LCoord As Single, ByRef Modified As Boolean) As Integer

        ' Uses the same 1, 2 and 0 codes as ApplyNewGridTrajectoryToCurrentSwath.
        If SelectedSwathIndex <= 0 Then
            GetCurrentSwathInfo = 1
        ElseIf MyLineZero Is Nothing Then
            GetCurrentSwathInfo = 2
        Else
            GetCurrentSwathInfo = 0
            ReviewModule.GetCurrentSwathInfo(OriginalData, Direction, InvertedDirection, TCoord, LCoord, Modified)

        End If

    End Function

    Public Function RestoreCurrentSwathInfo() As Integer

        RestoreCurrentSwathInfo = ReviewModule.RestoreCurrentSwathInfo()

    End Function

    Public Sub GetGridTrajectory(ByVal IdTrajectory As Single, ByRef Direction As String, ByRef NPoints As Integer, ByRef XUTM() As Double, ByRef YUTM() As Double, ByRef ZUTM() As Double)
        MyLineZero.GetGridTrajectory(CInt(IdTrajectory), Direction, NPoints, XUTM, YUTM, ZUTM)
    End Sub


    Public Sub EditProcessingParameters()
        Dim Dialog As New ACQ_Form_Process_Setting

        ' The dialog gets this manager and the shared processing settings; it is disposed once
        ' View returns.
        Call Dialog.View(Me, ACQ_StoreModule.ProcessSettingCollection)
        Call Dialog.Dispose()

    End Sub

    ' C) GESTIONE DELL'ACQUISIZIONE DATI 
    '************************************

    'Metodo di avvio acquisizione dati
    Public Function StartACQ() As Integer
        ' Static, so kept for the life of this instance: the previous swath's data is released
        ' only on the second and later calls.
        Static IsObjectNew As Boolean = True

        Dim I As Integer

        StartACQ = 0
        XOffset = -1000000
        If IsObjectNew = False Then
            Swath.ResetData()
        End If

        ' The old swath is dropped and collected before the new one is allocated.
        Swath = Nothing
        GC.Collect()
        Swath = New Swath

        ' The file buffer is sized from the largest channel's sample count, so every sweep fits.
        Dim MaxSamples As Integer = 0
        For I = 0 To MySystemConfig.Channels.Count - 1
            MaxSamples = Math.Max(MaxSamples, MySystemConfig.Channels.Item(I).NSamples())
        Next
        ' The file buffer is given the channel count and the largest sample count.
        DXI_General_Module.StartAcq(MySystemConfig.Channels.Count, MaxSamples)

        ' The geographical state is reset unless GPS is off and a line zero was set, in which case
        ' the starting marker from SetLineZero or SetNewGridTrajectory is kept.
        If UseGps = True Or AssistedTrajectory = False Then
            ModuleGeographical.InitDefault()
        End If

        If UseGps = False Then
            Swath.DontUseGPS()
        End If

        ' During post-processing the swath keeps the id of the recording being replayed; otherwise
        ' it takes the next free id on disk.
        If MyVar.PostProcessingActive = True Then
            SwathCounter = MyVar.SwathToBeProcessed
        Else
            SwathCounter = GetLastIdSwath() + 1
        End If

        Swath.NewAcquisition(MySystemConfig, AcqRadarPull, ZonePath, SwathCounter)


        ' B-scans are 1-based. Each gets the status cached for its channel Id, which is 0 after a
        ' new configuration.
        For I = 1 To Swath.AcqScan.NBscans

            Swath.AcqScan.BScans(I).Status = ChannelsStatus(Swath.AcqScan.BScans(I).IdChannel)

        Next

        Swath.TrajectoryManager.SetLineZero(MyLineZero)


        ' Acquisition always shows the live swath.
        SelectedSwathIndex = 0

        IsObjectNew = False

        StatusAcq = True

        ' The trackers restart on the new swath at the next GetTargets.
        NewDetection = True


    End Function

    Public Function SynchronizeClock(ByVal TimeStamp As Double, ByVal SweepClock As Int32) As Boolean
        Dim mRetVal As Boolean = False

        ' Returns False when there is no swath; otherwise the swath's own result.
        If Not (Swath Is Nothing) Then
            mRetVal = Swath.SynchronizeClock(TimeStamp, SweepClock)
        End If

        Return mRetVal
    End Function

    'Metodo di terminazione acquisizione dati
    Public Sub EndACQ()

        Dim I As Integer, J As Integer
        Dim pAcq As ACQ_ChArray = Nothing

        If Not (Swath Is Nothing) Then

            ' Without GPS, the line zero used by the run is saved with it.
            If UseGps = False Then MyLineZero.SaveOnFile()

            Swath.EndAcquisition()

            GC.Collect()
            ReviewModule.UpDate()

            ' For MyVar.GPRScoutApp the method returns here, before the swath is selected for
            ' review and before StatusAcq is cleared.
            If MyVar.ApplicationType = MyVar.GPRScoutApp Then

                Exit Sub

            End If

            ' C-scan files are written here when exactly one of post-processing and writing during
            ' acquisition is on.
            If (MyVar.PostProcessingActive = True And MyVar.WriteCScanFilesDuringAcq = False) Or (MyVar.PostProcessingActive = False And MyVar.WriteCScanFilesDuringAcq = True) Then

                For I = 0 To MySystemConfig.ChannelsArray.Count - 1

                    ' Finds the acquisition array with this configured array's Id; if several
                    ' match, the last one is kept.
                    For J = 1 To Swath.AcqScan.NArrays
                        If Swath.AcqScan.AntennasArrays(J).IdArray = MySystemConfig.ChannelsArray(I).id Then
                            pAcq = Swath.AcqScan.AntennasArrays(J)
                        End If
                    Next

                    ReviewModule.SelectSwath(Swath.IdSwath)

                    Dim TS() As Single
                    ' Timestamps of the array are copied 1-based as Single for the C-scan file.
                    ReDim TS(CInt(pAcq.NTimeStamp))

                    For k As Integer = 1 To CInt(pAcq.NTimeStamp)
                        TS(k) = CSng(pAcq.TimeStamp(k))
                    Next
                    ReviewModule.WriteFileCscan(MySystemConfig.ChannelsArray(I), TS)

                    ReDim TS(0)

                Next
            End If
        End If

        ' After acquisition the finished swath becomes the selected stored swath, so getters go to
        ' ReviewModule from here on.
        ReviewModule.SelectSwath(Swath.IdSwath)
        SelectedSwathIndex = Swath.IdSwath
        NewDetection = True

        StatusAcq = False


    End Sub

    Public Function StartDiagnosis() As Integer

        ' Returns 0 and does nothing else.
        StartDiagnosis = 0

    End Function

    Public Sub ResetCalibration()
        If Not (Swath Is Nothing) Then
            Swath.ResetCalibration()
        End If

    End Sub

    Public Function AddSweep(ByVal IdChannel As Integer, ByVal Code As Integer, ByVal ClockCounter As Integer, ByVal WheelStepCounter As Integer, ByRef J2Buffer() As Int16) As Integer
        Dim mRetVal As Int32 = 0

        ' Sweeps with a channel Id outside 1 to the channel count are dropped and return 0, as are
        ' all sweeps outside acquisition.
        If IdChannel > MySystemConfig.Channels.Count Or IdChannel <= 0 Then
            Return mRetVal
        End If

        If StatusAcq = True Then
            mRetVal = Swath.AddSweep(IdChannel, Code, ClockCounter, WheelStepCounter, J2Buffer)
        End If

        Return mRetVal

    End Function


    Public Function GetLastSweep(ByVal DataType As Integer, ByRef IdChannel As Integer, ByRef Code As Integer, ByRef ClockCounter As Integer, ByRef WheelStepCounter As Integer, ByRef J2Buffer() As Int16) As Integer

        GetLastSweep = 0
        If StatusAcq = True Then
            If Not (Swath Is Nothing) Then
                GetLastSweep = Swath.ACQ_GetLastSweep(DataType, IdChannel, Code, ClockCounter, WheelStepCounter, J2Buffer)
            End If
        End If


    End Function


    Public Function AddUTMPositionPoint(ByVal TimeStamp As Double, ByVal XH As Double, ByVal YH As Double, ByVal ZH As Double, ByVal Zone As Integer, ByVal HemisphereNord As Boolean, ByVal GPSString As String) As Integer

        Dim IdHemisphere As Integer = 0

        ' The hemisphere is passed as 1 for north and 0 for south.
        If HemisphereNord Then IdHemisphere = 1

        AddUTMPositionPoint = 0

        ' Returns 0 when there is no swath; otherwise the swath's own result.
        If Not (Swath Is Nothing) Then

            AddUTMPositionPoint = Swath.AddUTMPositionPoint(TimeStamp, XH, YH, ZH, Zone, IdHemisphere)

        End If


    End Function

    Public Sub GetCurrentX(ByVal IdChannel As Integer, ByVal DataType As Integer, ByRef XMin As Single, ByRef XMax As Single, ByRef CursorX As Single)

        ' Outside acquisition the outputs keep the caller's values.
        If StatusAcq = True Then
            If Not (Swath Is Nothing) Then

                Swath.GetCurrentX(IdChannel, DataType, XMin, XMax, CursorX)

            End If
        End If

    End Sub

    Public Function GetTimeStamp(ByVal IdChannel As Integer) As Double

        ' Returns 0 outside acquisition.
        GetTimeStamp = 0
        If StatusAcq = True Then
            If Not (Swath Is Nothing) Then

                GetTimeStamp = Swath.GetTimeStamp(IdChannel)

            End If
        End If

    End Function


    Public Function GetCursorX(ByVal IdArray As Integer) As Single
        Dim mRetVal As Single

        Dim IndexOfTheArray As Integer = Me.GetArrayIndex(IdArray)

        mRetVal = 0.0

        If StatusAcq = True And Not (Swath Is Nothing) And IndexOfTheArray <> -1 Then

            ' The swath takes the zero-based position of the array in the configuration, not its
            ' Id.
            mRetVal = Swath.GetCursorX(IndexOfTheArray)

        End If


        Return mRetVal
    End Function

    Public Function GetXFromSweep(ByVal IdChannel As Integer, ByVal IdSweep As Integer, ByRef X As Single) As Boolean

        ' Outside acquisition the answer comes from ReviewModule, whatever swath index is
        ' selected.
        If StatusAcq = True Then

            If Not (Swath Is Nothing) Then
                GetXFromSweep = Swath.GetXFromSweep(IdChannel, IdSweep, X)
            End If

        Else
            GetXFromSweep = ReviewModule.GetXFromSweep(IdChannel, IdSweep, X)

        End If


    End Function

    Public Function GetSweepFromX(ByVal IdChannel As Integer, ByVal X As Single, ByRef IdSweep As Integer) As Boolean
        Dim mRetVal As Boolean = False


        ' Channel Ids outside 1 to the channel count return False without touching IdSweep.
        If IdChannel > 0 And IdChannel <= MySystemConfig.Channels.Count Then

            If StatusAcq = True Then

                If Not (Swath Is Nothing) Then
                    mRetVal = Swath.GetSweepFromX(IdChannel, X, IdSweep)
                End If

            Else

                mRetVal = ReviewModule.GetSweepFromX(IdChannel, X, IdSweep)

            End If


        End If

        Return mRetVal


    End Function

    Public Function GetCScanSweepFromX(ByVal IdChannel As Integer, ByVal X As Single, ByRef IdSweep As Integer) As Boolean
        Dim mRetVal As Boolean

        mRetVal = Me.GetSweepFromX(IdChannel, X, IdSweep)
        If mRetVal Then

            ' Shifts a B-scan sweep index to a C-scan column by the channel's X offset from its
            ' array's X minimum, in cells. Example: offset 0.3, array minimum 0.1, cell 0.02 gives
            ' 10 more columns.
            IdSweep += CInt((ReviewModule.XOffset(IdChannel) - ReviewModule.XMinArray(Me.GetArrayFromIdChannel(IdChannel).Id)) / ReviewModule.XCell(IdChannel))

        End If

        Return mRetVal

    End Function

    ''' <summary>
    ''' Returns the last array in the configuration containing the channel, or Nothing when no array
    ''' has it.
    ''' </summary>
    Private Function GetArrayFromIdChannel(ByVal IdChannel As Object) As GPRConfigurationNET.GPR_SYSTEM_ChannelArray

        Dim mRetVal As GPRConfigurationNET.GPR_SYSTEM_ChannelArray = Nothing

        For idx As Int32 = 0 To MySystemConfig.ChannelsArray.Count - 1

            For jdx As Int32 = 0 To MySystemConfig.ChannelsArray(idx).Channels.Count - 1

                If MySystemConfig.ChannelsArray(idx).Channels(jdx).Id = IdChannel Then

                    mRetVal = CType(MySystemConfig.ChannelsArray(idx), GPRConfigurationNET.GPR_SYSTEM_ChannelArray)

                End If

            Next

        Next

        Return mRetVal

    End Function


    Public Function GetMarkerPosition() As Single
        Dim X As Single

        X = 0.0

        If Not (MySystemConfig Is Nothing) Then


            ' The offset is taken once, from Xs of the channel with Id 1 as the swath has it
            ' (mirrored when pulled). The marker position is then channel 1's cursor X minus that
            ' offset. Example: cursor 2.5 and Xs 0.4 give 2.1.
            If XOffset < -100 Then

                For iCh As Integer = 0 To MySystemConfig.Channels.Count - 1
                    If MySystemConfig.Channels(iCh).Id = 1 Then
                        XOffset = MySystemConfig.Channels(iCh).Xs
                        If AcqRadarPull Then XOffset = -XOffset
                    End If
                Next
            End If

            ' Reads the raw-data cursor of channel 1 whenever a swath exists, whether or not
            ' acquisition is running; otherwise the result is 0.
            If Not (Swath Is Nothing) Then
                Dim Xtmp, XMin, XMax As Single

                Swath.GetCurrentX(1, MyVar.RawData, XMin, XMax, Xtmp)
                X = Xtmp - XOffset

            End If


        End If


        GetMarkerPosition = X

    End Function

    ' E) GESTIONE DELL'IMAGEBOX 
    '***************************************
    Private Function GetArrayIndex(ByVal IdArray As Integer) As Integer

        Dim I As Integer

        ' Gives the zero-based position of the last array with this Id, or -1 when it is absent or
        ' there is no configuration.
        GetArrayIndex = -1

        If Not (MySystemConfig Is Nothing) Then

            If Not (MySystemConfig.ChannelsArray Is Nothing) Then

                For I = 0 To MySystemConfig.ChannelsArray.Count - 1
                    If MySystemConfig.ChannelsArray(I).Id = IdArray Then
                        GetArrayIndex = I
                    End If
                Next
            End If

        End If

    End Function

    Public Sub SetPoint(ByVal IdChannel As Integer, ByVal X As Single, ByVal Depth As Single)

        ' Always goes to the live swath.
        Swath.SetPoint(IdChannel, X, Depth)

    End Sub


    Public Sub GetTopHyperbole(ByVal IdChannel As Integer, ByRef X As Single, ByRef Depth As Single, ByRef PropVel As Single)
        Dim I As Integer
        Dim IdxSystemChannel As Integer
        Dim MyHyperbole As Hyperbole

        IdxSystemChannel = -1

        ' Finds the configuration position of the channel with this Id; the last match wins.
        For I = 0 To MySystemConfig.Channels.Count - 1
            If MySystemConfig.Channels(I).Id = IdChannel Then
                IdxSystemChannel = I
            End If
        Next


        If IdxSystemChannel <> -1 Then

            MyHyperbole = New Hyperbole
            ' The hyperbole reader gets this manager so that it can read data back through it.
            MyHyperbole.GetTopHyperbole(Me, CType(MySystemConfig.Channels(IdxSystemChannel), GPRConfigurationNET.GPR_SYSTEM_Channel), X, Depth, PropVel)
            MyHyperbole = Nothing

        End If

        ' The migration mask is refreshed even when the channel Id was not found.
        MyVar.UpdateMigrationMask()

    End Sub

    Public Sub GetHyperbole(ByVal PropVel As Single, ByRef Camp As Integer, ByRef DeltaX() As Single, ByRef DeltaDepth() As Single)

        ' Always goes to the live swath.
        Swath.GetHyperbole(PropVel, Camp, DeltaX, DeltaDepth)

    End Sub

    Public Sub SetPropvel(ByVal NewValue As Single)

        MyVar.StandardPropVel = NewValue

        ' The mask and fusion profile are rebuilt from the new velocity before the data source
        ' recomputes: the live swath during acquisition, ReviewModule otherwise. Trackers take the
        ' velocity only when GetTargets rebuilds them.
        MyVar.UpdateMigrationMask()
        MyVar.UpdateFusionProfile()

        If StatusAcq Then
            Call Swath.UpdatePropvel()
        Else
            Call ReviewModule.UpdatePropvel()
        End If

    End Sub

    Public Function GetPropvel() As Single

        GetPropvel = MyVar.StandardPropVel

    End Function

    Public Sub SetFusionProfile(ByVal Camp As Integer, ByVal Depth() As Single, ByVal CoeffFirstChannel() As Single)
        MyVar.SetFusionProfile(Camp, Depth, CoeffFirstChannel)
    End Sub


    Public Sub OrfeusApplication()

        ' Only sets the application type in MyVar.
        MyVar.ApplicationType = MyVar.OrfeusApp

    End Sub


    ''' <summary>
    ''' Builds the stored C-scan files for a swath once. It skips id 0, and it skips when the
    ''' "Swath_NNNN" folder already exists.
    ''' </summary>
    Public Sub MakeCScanFiles(ByVal IdSwath As Integer)
        Dim I As Integer, J As Integer
        Dim S As String
        Dim CampY As Integer
        Dim Dummy As Single
        Dim Buff() As Single

        ' Four-digit zero-padded folder name; for id 12 it is Swath_0012.
        S = ZonePath & "\" & "Swath_" & Mid(CStr(10000 + IdSwath), 2, 4)
        If (IdSwath = 0) Or My.Computer.FileSystem.DirectoryExists(S) Then Exit Sub

        For I = 0 To MySystemConfig.ChannelsArray.Count - 1

            ' Reselected for each array before its timestamp file is read and its C-scan written.
            ReviewModule.SelectSwath(IdSwath)
            J = FreeFile()

            ' The timestamp file is numbered by the array's position plus 1, not by its Id.
            S = ZonePath & "\" & "TS_" & Mid(CStr(10000 + IdSwath), 2) & "_" & CStr(I + 1) & ".txt"

            FileOpen(J, S, OpenMode.Input)

            ' The first pass only counts the values. Example: 3 values leave CampY at 4.
            CampY = 1

            While EOF(J) = False
                Input(J, Dummy)
                CampY = CampY + 1
            End While

            FileClose(J)

            FileOpen(J, S, OpenMode.Input)

            ' Continuing the example: Buff gets indexes 0 to 5 and the values land in 1 to 3,
            ' 1-based, as WriteFileCscan takes them.
            ReDim Buff(CampY + 1)
            CampY = 1
            While EOF(J) = False
                Input(J, Buff(CampY))
                CampY = CampY + 1
            End While

            FileClose(J)

            ReviewModule.WriteFileCscan(MySystemConfig.ChannelsArray(I), Buff)
            ' Shrinks the buffer before the next array.
            ReDim Buff(0)
        Next


    End Sub

    Public Sub ProcessThisSwath(ByVal IdSwath As Integer)

        Dim I As Integer
        Dim FileList As ReadOnlyCollection(Of String)
        Dim ResultFile As String
        Dim FileIndex As Integer

        FileList = My.Computer.FileSystem.GetFiles(ZonePath, FileIO.SearchOption.SearchTopLevelOnly, "RAW*.Scan")

        ResultFile = ZonePath & "\" & "Log" & Mid(CStr(10000 + IdSwath), 2) & ".txt"

        ' Nothing is done when there are no raw files, or when the log file of this swath already
        ' exists because the swath was processed before.
        If FileList.Count = 0 Or (My.Computer.FileSystem.FileExists(ResultFile)) Then Exit Sub

        ' These make StartACQ reuse the swath's id, and make EndACQ write C-scan files unless they
        ' are written during acquisition.
        MyVar.PostProcessingActive = True
        MyVar.SwathToBeProcessed = IdSwath

        Call StartACQ()
        ' The swath's position file gives the replay the clock synchronization of the recording.
        Swath.TrajectoryManager.RestoreFromFile(MySystemConfig, ZonePath & "\Swath_" & Mid(CStr(10000 + IdSwath), 2) & ".pos")

        ' Each raw file is replayed; ReloadThisFile keeps only files whose header carries this
        ' swath id.
        For I = 0 To FileList.Count - 1
            ReloadThisFile(IdSwath, FileList.Item(I))
        Next

        Call EndACQ()

        ' An empty log file marks the swath as processed, so later calls skip it.
        FileIndex = FreeFile()
        FileOpen(FileIndex, ResultFile, OpenMode.Output)
        FileClose(FileIndex)

        MyVar.PostProcessingActive = False

    End Sub

    Public Sub SkyCalibration()
        Dim ofd As System.Windows.Forms.OpenFileDialog
        Dim res As Integer
        Dim Msg As String

        ' Runs only for MyVar.GPRScoutApp, where EndACQ returns early.
        If MyVar.ApplicationType = MyVar.GPRScoutApp Then
            ofd = New System.Windows.Forms.OpenFileDialog
            res = 1
            Msg = "Select the file for the sky calibration "
            res = MsgBox(Msg, vbInformation)
            ofd.FileName = ""
            ofd.Filter = " (*.Scan)|*.Scan"
            ofd.ShowDialog()
            If ofd.FileName <> "" Then
                StartACQ()
                ' The chosen file is replayed only when its header swath id is 1.
                ReloadThisFile(1, ofd.FileName)
                EndACQ()
                ModuleInteropCpp.SkyCalibrationDone = True
                res = MsgBox("Sky calibration done!", vbExclamation)
            End If
        End If

    End Sub


    Private Sub ReloadThisFile(ByVal IdSwath As Integer, ByVal FileName As String)
        Dim i As Integer
        Dim res As Integer
        Dim SweepCode As String
        Dim DxiAcq As DXI_In
        Dim CurrentRec As Long
        Dim NData As Integer
        Dim NewVersion As Boolean
        Dim IdChannel As Integer
        Dim ClockCounter As Int32
        Dim WheelStepCounter As Int32
        Dim Code As Int32 = 0
        ' The buffer is sized from the largest channel's sample count.
        Dim MaxSamples As Integer = 0
        For i = 0 To MySystemConfig.Channels.Count - 1
            MaxSamples = Math.Max(MaxSamples, MySystemConfig.Channels(i).NSamples)
        Next
        ' Indexes 0 to the largest sample count, so a sweep of any channel fits.
        Dim PData(MaxSamples) As Int16
        CurrentRec = 0
        NData = 0
        SweepCode = ""

        DxiAcq = New DXI_In

        'Show the filename's Fileheader
        DxiAcq.ReadHeader(FileName)

        If DxiAcq.IdSwath = IdSwath Then

            DxiAcq.Load(FileName)
            ' Position of the first record after Load; each GetSweep returns the next one, and the
            ' loop ends when that is 0 or less.
            CurrentRec = DxiAcq.CurrentRec
            i = 0
            NData = 0

            While CurrentRec > 0

                CurrentRec = DxiAcq.GetSweep(CurrentRec, SweepCode, NewVersion, IdChannel, ClockCounter, WheelStepCounter, PData)
                ' The sweep just read is added even when it is the last one. Code is always passed
                ' as 0.
                If IdChannel > 0 And IdChannel <= MySystemConfig.Channels.Count Then
                    res = AddSweep(IdChannel, Code, ClockCounter, WheelStepCounter, PData)
                End If


            End While
        End If

        DxiAcq = Nothing


    End Sub

    ''' <summary>
    ''' Returns how many targets have points in [TCoord1, TCoord2); GetTargetOfIndex reads them.
    ''' </summary>
    Public Function GetTargets(ByRef TCoord1 As Single, ByRef TCoord2 As Single) As Integer
        ' The ten-argument overload fills the Tg fields; TCoord1 and TCoord2 are not changed by
        ' it.
        GetTargets(TCoord1, TCoord2, TgNpoints, TgId, TgDirection, TgIdChannel, TgTCoord, TgLCoord, TgDepth, TgPropVel)
        TargetIds.Clear()
        For I As Integer = 1 To TgNpoints
            ' Ids are kept once each, in order of first appearance, keyed by their text so
            ' Contains can test them. Example: ids 5, 5, 2, 5 give 5 then 2, and 2 is returned.
            If Not TargetIds.Contains(CStr(TgId(I))) Then TargetIds.Add(TgId(I), CStr(TgId(I)))
        Next
        Return TargetIds.Count
    End Function

    Public Sub GetTargetOfIndex(ByVal IndexOfTheList As Integer, ByRef Id As Integer, ByRef Direction As String, ByRef nPoints As Integer, ByRef IdChannel() As Integer, ByRef X() As Single, ByRef Y() As Single, ByRef Depth() As Single, ByRef PropVel() As Single)
        ' The index is 1-based, as a VB Collection is. In the example, index 1 gives target 5.
        Id = TargetIds(IndexOfTheList)
        nPoints = 0
        ' Sized for every point first, then cut to the points of this target; Direction is that of
        ' its last point. In the example nPoints ends at 3.
        ReDim IdChannel(TgNpoints), X(TgNpoints), Y(TgNpoints), Depth(TgNpoints), PropVel(TgNpoints)
        For I As Integer = 1 To TgNpoints
            If TgId(I) = Id Then
                nPoints = nPoints + 1
                Direction = TgDirection(I)
                IdChannel(nPoints) = TgIdChannel(I)
                X(nPoints) = TgTCoord(I)
                Y(nPoints) = TgLCoord(I)
                Depth(nPoints) = TgDepth(I)
                PropVel(nPoints) = TgPropVel(I)
            End If
        Next
        ReDim Preserve IdChannel(nPoints), X(nPoints), Y(nPoints), Depth(nPoints), PropVel(nPoints)
    End Sub

    ''' <summary>
    ''' The trackers of each array step over the columns of its detection C-scan (slice 1 of the
    ''' stored Swath_NNNN\CScan_0A.CScan, made here when missing, or the live one from marker 1 to
    ''' the last marker) not yet seen, all of them afresh after NewDetection. Returns the Npoints
    ''' points in [TCoord1, TCoord2).
    ''' </summary>
    Public Function GetTargets(ByVal TCoord1 As Single, ByVal TCoord2 As Single, ByRef Npoints As Integer, ByRef IdTarget() As Integer, ByRef Direction() As String, ByRef IdChannel() As Integer, ByRef TCoord() As Single, ByRef LCoord() As Single, ByRef Depth() As Single, ByRef PropVel() As Single) As Integer
        Dim Arr As GPRConfigurationNET.GPR_SYSTEM_ChannelArray
        Dim CS As CScanData
        Dim Value() As Int16 = Nothing
        Dim I, K, C, CampX, StepX, StepY, NMax As Integer
        Dim XStart As Single

        If NewDetection Then
            NewDetection = False
            ' One TargetUtility is shared by all trackers, and the propagation velocity is read
            ' now, only at rebuild.
            MyTargetUtility = New TargetUtility
            AutomaticDetection.DetectionUtility.PropVel = MyVar.StandardPropVel
            ReDim TrackL(MySystemConfig.ChannelsArray.Count), TrackT(MySystemConfig.ChannelsArray.Count), DetectionCScan(MySystemConfig.ChannelsArray.Count)
            For I = 1 To MySystemConfig.ChannelsArray.Count
                TrackL(I) = New AutomaticDetection.TrackLPipes
                TrackT(I) = New AutomaticDetection.TrackTPipes
                DetectionCScan(I) = New AutomaticDetection.CScanData
                TrackL(I).Init(MyTargetUtility, DetectionCScan(I))
                TrackT(I).Init(MyTargetUtility, DetectionCScan(I))
            Next
            ' Makes sure the stored file read below exists; for the live swath (id 0) it returns
            ' at once.
            Call MakeCScanFiles(SelectedSwathIndex)
        End If

        NMax = 0
        For I = 1 To MySystemConfig.ChannelsArray.Count
            Arr = MySystemConfig.ChannelsArray(I - 1)
            CampX = 0
            ' Live C-scans are laid out channel by channel, stored ones sweep by sweep.
            If SelectedSwathIndex = 0 Then
                ' Live detection C-scan with maximum-value synthesis from marker 1 to the last
                ' marker, depth 0 to CScanMaxDepth. Outside acquisition CampX stays 0, so no
                ' column is added.
                If StatusAcq Then Swath.MyData(MyVar.DetectionData).GetCscan(Arr.Polarization, Arr.Freq_MHz, MyVar.MaxValue, 1, Swath.TrajectoryManager.NMarkers, 0, MyVar.CScanMaxDepth, CampX, XStart, Value)
                ' Live index = (C - 1) + (K - 1) * CampX + 1. Example: column 2, channel 3, CampX
                ' 100 gives 202.
                StepX = 1
                StepY = CampX
            Else
                CS = New CScanData
                CS.FileName = ZonePath & "\Swath_" & Mid(CStr(10000 + SelectedSwathIndex), 2) & "\CScan_0" & CStr(Arr.Id) & ".CScan"
                ' If the file cannot be read, CampX stays 0 and no column is added.
                If New DXI_In().GetTheWholeCscan(CS) Then
                    CampX = CS.CampX
                    Value = CS.J2Buffer
                End If
                ' Stored columns start at the smallest Xs among the array's channels.
                XStart = Arr.Channels(0).Xs
                For K = 1 To Arr.Channels.Count - 1
                    XStart = Math.Min(XStart, Arr.Channels(K).Xs)
                Next
                ' Stored index = (C - 1) * channels + K. Example: 3 channels, column 2, channel 3
                ' gives 6.
                StepX = Arr.Channels.Count
                StepY = 1
            End If

            Dim D As AutomaticDetection.CScanData = DetectionCScan(I)
            ' The geometry is rewritten on every call from the array's channels, with one row per
            ' channel at its Ys.
            D.CampY = Arr.Channels.Count
            ReDim D.YOffset(D.CampY)
            For K = 1 To D.CampY
                D.YOffset(K) = Arr.Channels(K - 1).Ys
            Next
            D.YMin = D.YOffset(1)
            D.YCell = 0.05
            ' The row spacing is the gap between the first two channels, or 0.05 for a single
            ' channel.
            If D.CampY > 1 Then D.YCell = Math.Abs(D.YOffset(2) - D.YOffset(1))
            D.XCell = Arr.Channels(0).XCell
            D.XStart = XStart

            ' TrackLPipes reads column CampX only, so both trackers run once per new column,
            ' TrackTPipes first: the cells it claims, which it zeroes, are not taken again as L.
            For C = D.CampX + 1 To CampX
                For K = 1 To Arr.Channels.Count
                    D.SetValue(C, K, Value((C - 1) * StepX + (K - 1) * StepY + 1))
                Next
                D.CampX = C
                TrackT(I).Exe()
                TrackL(I).Exe()
            Next
            ' Neither tracker lists a C-scan cell twice.
            NMax = NMax + 2 * D.CampX * D.CampY
        Next

        Npoints = 0
        ' Arrays sized to the bound; the trackers append from Npoints + 1, so entries run 1-based.
        ReDim IdTarget(NMax), Direction(NMax), IdChannel(NMax), TCoord(NMax), LCoord(NMax), Depth(NMax), PropVel(NMax)
        For I = 1 To MySystemConfig.ChannelsArray.Count
            Arr = MySystemConfig.ChannelsArray(I - 1)
            ' First point added by this array, so that only its points get channel Ids below.
            K = Npoints + 1
            TrackL(I).GetTargets(TCoord1, TCoord2, Npoints, IdTarget, Direction, IdChannel, TCoord, LCoord, Depth, PropVel)
            TrackT(I).GetTargets(TCoord1, TCoord2, Npoints, IdTarget, Direction, IdChannel, TCoord, LCoord, Depth, PropVel)
            ' Each point takes the Id of the array's channel whose Ys is nearest its LCoord.
            For C = K To Npoints
                For Each Ch As GPRConfigurationNET.GPR_SYSTEM_Channel In Arr.Channels
                    ' An Id of 0 means none is set yet; a tie keeps the earlier channel. Example:
                    ' Ys 0.0, 0.1 and 0.2 with LCoord 0.12 pick the channel at 0.1.
                    If IdChannel(C) = 0 OrElse Math.Abs(Ch.Ys - LCoord(C)) < Math.Abs(MySystemConfig.GetChannel(IdChannel(C)).Ys - LCoord(C)) Then IdChannel(C) = Ch.Id
                Next
            Next
        Next
        ' Cut to the points found, so the caller gets exactly Npoints entries after index 0.
        ReDim Preserve IdTarget(Npoints), Direction(Npoints), IdChannel(Npoints), TCoord(Npoints), LCoord(Npoints), Depth(Npoints), PropVel(Npoints)
        Return Npoints
    End Function

End Class
