' Holds the process-wide settings of the GPR data manager: code constants for data types,
' application types, error kinds and status, plus acquisition flags, thresholds and the
' depth-dependent channel fusion weights. Init must run first, because it copies the propagation
' velocity, the sample count and the time cell from channel 0 of the system configuration. Init
' then sizes the fusion arrays and builds the native migration mask. SetFusionProfile and
' UpdateFusionProfile depend on that state to turn a depth table into per-sample weights.
' ReadFromFile and SaveOnFile exchange the tunable values as a text file, each value on the line
' after its tag.
Imports GPRConfigurationNET

Module MyVar
    Public ApplicationPath As String
    Public ZonePath As String

    Public Const RawData As Integer = 1
    Public Const StdProcessData As Integer = 2
    Public Const MigratedData As Integer = 3
    Public Const DetectionData As Integer = 4

    Public Const DataType_RawData As Integer = RawData
    Public Const DataType_ProcessedData As Integer = StdProcessData
    Public Const DataType_MigrateData As Integer = MigratedData

    Public Enum DataTypes3
        Typ_Raw = RawData
        Typ_Processed = StdProcessData
        Typ_Migrated = MigratedData
        Typ_Detect = DetectionData
    End Enum

    Public Enum eApplicationType
        ''' <summary>
        ''' GPRScoutApp is declared further down; module constants can be referenced in any order,
        ''' so this member equals 1.
        ''' </summary>
        eFenrafenAntennaType = GPRScoutApp
    End Enum

    Public Const OneVisioneApp As Integer = 0
    Public Const GPRScoutApp As Integer = 1
    Public Const OrfeusApp As Integer = 2

    Public Const AllValues As Integer = 0
    Public Const MaxValue As Integer = 1
    Public Const MeanValue As Integer = 2

    Public Const NO_Error As Integer = 0
    Public Const Error_Data As Integer = 10
    Public Const Error_Attenuation As Integer = 20
    Public Const Error_TimeStamp As Integer = 30
    Public Const Error_WheelCounter As Integer = 40
    Public Const Error_NumSatellites As Integer = 100
    Public Const Error_Hdop As Integer = 110
    Public Const Error_FixType As Integer = 120
    Public Const Error_JumpPosition As Integer = 130

    Public Const StatusReady As Integer = 0
    Public Const StatusACQ As Integer = 1
    Public Const StatusDiagnosis As Integer = 2

    Public ApplicationType As Integer = OneVisioneApp

    Public NullValue As Single = -1.0E+9 'null value

    Public PostProcessingActive As Boolean = False
    Public SwathToBeProcessed As Integer = 0  '0 processa tutti gli swath

    Public WriteRawFilesDuringAcq As Boolean = True
    Public WriteMigratedFilesDuringAcq As Boolean = True
    Public WriteProcessedFilesDuringAcq As Boolean = True
    Public WriteDetectedFilesDuringAcq As Boolean = True
    Public WriteCScanFilesDuringAcq As Boolean = False

    Public EnabledBuffering As Boolean = True
    Public CScanMaxDepth As Single = 2.0
    Public CScanDepthCell As Single = 0.05

    ''' <summary>
    ''' Declares 129 elements, indices 0 to 128, indexed by channel Id in Init, so a channel Id
    ''' above 128 raises an index error.
    ''' </summary>
    Public NumLayersForDetection(128) As Integer

    Public Min_Markers_Range_GPS As Single = 0.3 'minimim distance between two consecutive markers
    Public Min_Markers_Range_NoGPS As Single = 0.3 'minimim distance between two consecutive markers
    Public Max_Trj_Acceleration As Single = 8.0
    Public DiagnosticLoop As Integer = 10
    Public VoltsThresholds As New Collection
    Public AttenuationThreshold_dB As Single = 30.0
    Public SweepsLackThreshold As Integer = 5

    Public FileDebug As String = "DebugA.Txt"
    Public FileNumberDebug As Integer = 0

    Public Max__Sweeps As Integer = 16000
    ''' <summary>
    ''' This is only a default (1e8 m/s); Init replaces it with channel 0's PropVel.
    ''' </summary>
    Public StandardPropVel As Single = 1.0E+8


    '********** functions
    Public Sub Init(ByVal SystemConfig As GPR_System_Configuration)
        ' Both branches assign 4, so each configured channel's entry ends up as 4 whatever its
        ' polarization.
        For ch = 0 To SystemConfig.Channels.Count - 1
            If SystemConfig.Channels(ch).Polarization = "HH" Then
                NumLayersForDetection(SystemConfig.Channels(ch).Id) = 4
            Else
                NumLayersForDetection(SystemConfig.Channels(ch).Id) = 4
            End If
        Next
        ' Channel 0 supplies the global velocity, sample count and time cell, so the configuration
        ' needs at least one channel.
        StandardPropVel = SystemConfig.Channels(0).PropVel
        NSamples = SystemConfig.Channels(0).NSamples
        ' ReDim gives indices 0..NSamples; only 1..NSamples are used, so index 0 stays 0 and both
        ' arrays start as an even 0.5/0.5 split.
        ReDim CFusion1(NSamples)
        ReDim CFusion2(NSamples)
        For i = 1 To NSamples
            CFusion1(i) = 0.5
            CFusion2(i) = 0.5
        Next
        YTimeCell = SystemConfig.Channels(0).YTimeCell
        ' Must come after YTimeCell, StandardPropVel and NSamples are set, since the mask is
        ' computed from them.
        UpdateMigrationMask()
    End Sub

    Private YTimeCell As Single
    ''' <summary>
    ''' UpdateMigrationMask passes migration parameters to the kernel only when this exceeds 0.01.
    ''' </summary>
    Private HAntenna As Single
    Private NSamples As Integer
    ''' <summary>
    ''' Every argument is ByRef, so literal arguments go to the native code as temporary copies.
    ''' </summary>
    Private Declare Sub ComputeMask Lib "GredProcesKernelF6.DLL" (ByRef WndWidth As Integer, ByRef IndexYOffset As Integer, ByRef CampY As Integer, ByRef DBistatic As Single, ByRef PropVel As Single, ByRef XCell As Single, ByRef YCell As Single, ByRef YTimeCell As Single, ByRef XTx As Single, ByRef YTx As Single, ByRef XRx As Single, ByRef YRx As Single)
    Private Declare Sub SetMigrParameters Lib "GredProcesKernelF6_new.DLL" (ByRef HAntenna As Single, ByRef Epsi As Single)

    Public Sub UpdateMigrationMask()

        ' Converts the two-way time step to a depth step: YTimeCell 1e-10 s at 1e8 m/s gives 0.005
        ' m per sample.
        Dim YOffset As Single = YTimeCell * StandardPropVel / 2
        ' Relative permittivity from the velocity: (3e8 / 1e8)^2 = 9.
        Dim Epsi As Single = CSng((300000000.0F / StandardPropVel) ^ 2)
        If HAntenna > 0.01 Then SetMigrParameters(HAntenna, Epsi)
        ' Uses a 256-wide window, NSamples depth cells, 0.01 x-cell, zero bistatic spacing and
        ' transmitter and receiver at the origin.
        ComputeMask(256, 1, NSamples, 0.0, StandardPropVel, 0.01, YOffset, YTimeCell, 0.0, 0.0, 0.0, 0.0)
    End Sub
    Public FusionCamp As Integer
    Public FusionDepthProfile() As Single
    Public CoeffFirstChannel() As Single
    Public CFusion1() As Single
    Public CFusion2() As Single

    ''' <summary>
    ''' Depth and CoeffChannel1 are read from 1 to Camp, so each needs at least Camp+1 elements. A
    ''' Camp below 1 leaves the previous profile untouched.
    ''' </summary>
    Public Sub SetFusionProfile(ByVal Camp As Integer, ByVal Depth() As Single, ByVal CoeffChannel1() As Single)
        If Camp < 1 Then Return
        FusionCamp = Camp + 1
        ReDim FusionDepthProfile(FusionCamp)
        ReDim CoeffFirstChannel(FusionCamp)
        For k As Integer = 1 To Camp
            FusionDepthProfile(k) = Depth(k)
            CoeffFirstChannel(k) = CoeffChannel1(k)
        Next
        ' Appends a final row at depth 100 that repeats the last coefficient. Camp=2 with depths
        ' 0.5 and 1.0 and coefficients 0.8 and 0.4 gives rows (0.5,0.8), (1.0,0.4) and (100,0.4).
        FusionDepthProfile(FusionCamp) = 100
        CoeffFirstChannel(FusionCamp) = CoeffChannel1(Camp)
        UpdateFusionProfile()
    End Sub

    Public Sub UpdateFusionProfile()
        ' FusionCamp is 0 until SetFusionProfile runs, because any accepted profile makes it at
        ' least 2. Until then the 0.5 split from Init remains.
        If FusionCamp <= 1 Then Return
        For i As Integer = 1 To NSamples
            ' Sample 1 sits at depth 0. Sample 3 with YTimeCell 1e-10 and velocity 1e8 is at
            ' 2*1e-10*1e8/2 = 0.01 m.
            Dim Depth As Single = (i - 1) * YTimeCell * StandardPropVel / 2
            CFusion1(i) = Utility.LinearInterpolation(FusionCamp, FusionDepthProfile, CoeffFirstChannel, Depth)
            ' The second channel gets the complement, so the two weights always sum to 1.
            CFusion2(i) = 1 - CFusion1(i)
        Next
    End Sub

    Public Sub ReadFromFile(ByVal FileName As String, ByVal SystemConfig As GPR_System_Configuration)
        Dim iFile As Integer
        Dim strLine As String
        Dim StrUCase As String
        Dim i As Int32
        Dim n As Int32
        Dim AT As AmplitudeThreshold

        ' This value comes only from the channels: it is 1.8 times the largest Xcell, with a floor
        ' of 0.001. An Xcell of 0.02 gives 0.036. It is set even when the file is absent.
        Min_Markers_Range_NoGPS = 0.001

        For ChIndex = 0 To SystemConfig.Channels.Count - 1
            Min_Markers_Range_NoGPS = Math.Max(Min_Markers_Range_NoGPS, 1.8 * SystemConfig.Channels(ChIndex).Xcell)
        Next

        ' A missing file leaves every other value at its current setting.
        If My.Computer.FileSystem.FileExists(FileName) Then
            iFile = FreeFile()
            FileOpen(iFile, FileName, OpenMode.Input)
            ' A line must equal a tag exactly, ignoring case, and the value is read from the next
            ' field. Lines that match no tag are skipped.
            While Not EOF(iFile)
                strLine = LineInput(iFile)
                StrUCase = UCase(strLine)
                If StrUCase = "<MIN_RANGE_BETWEEN_MARKERS>" Then
                    Input(iFile, Min_Markers_Range_GPS)
                ElseIf StrUCase = "<MAX_ACELERATION>" Then
                    Input(iFile, Max_Trj_Acceleration)
                ElseIf StrUCase = "<DIAGNOSTIC_INTERVAL>" Then
                    Input(iFile, DiagnosticLoop)
                ElseIf StrUCase = "<VOLTS_THRESHOLD>" Then
                    ' Existing thresholds are replaced. A count comes first, then that many groups
                    ' of frequency, A, K and d.
                    VoltsThresholds.Clear()
                    Input(iFile, n)
                    For i = 1 To n
                        AT = New AmplitudeThreshold
                        Input(iFile, AT.Freq_MHz) : Input(iFile, AT.A) : Input(iFile, AT.K) : Input(iFile, AT.d)
                        VoltsThresholds.Add(AT)
                    Next
                ElseIf StrUCase = "<ATTENUATION_THRESHOLD_DB>" Then
                    Input(iFile, AttenuationThreshold_dB)
                ElseIf StrUCase = "<MAX_INVALID_SWEEPS>" Then
                    Input(iFile, SweepsLackThreshold)
                ElseIf StrUCase = "<WRITE_RAW_FILES_DURING_ACQ>" Then
                    Input(iFile, WriteRawFilesDuringAcq)
                ElseIf StrUCase = "<WRITE_PROCESSED_FILES_DURING_ACQ>" Then
                    Input(iFile, WriteProcessedFilesDuringAcq)
                ElseIf StrUCase = "<WRITE_MIGRATED_FILES_DURING_ACQ>" Then
                    Input(iFile, WriteMigratedFilesDuringAcq)
                ElseIf StrUCase = "<WRITE_DETECTED_FILES_DURING_ACQ>" Then
                    Input(iFile, WriteDetectedFilesDuringAcq)
                ElseIf StrUCase = "<WRITE_CSCAN_FILES_DURING_ACQ>" Then
                    Input(iFile, WriteCScanFilesDuringAcq)
                ElseIf StrUCase = "<ENABLED_BUFFERING>" Then
                    Input(iFile, EnabledBuffering)
                ElseIf StrUCase = "<MAX_SWEEPS>" Then
                    Input(iFile, Max__Sweeps)
                ElseIf StrUCase = "<CSCAN_MAX_DEPTH>" Then
                    Input(iFile, CScanMaxDepth)
                ElseIf StrUCase = "<CSCAN_DEPTH_CELL>" Then
                    Input(iFile, CScanDepthCell)
                End If
            End While
            FileClose(iFile)
        End If
    End Sub

    ''' <summary>
    ''' Returns 0.65 whatever the arguments are; with no As clause, the return type is Object.
    ''' </summary>
    Public Function ComputeAmplitudeThreshold(ByVal Freq_MHz As Integer, ByVal DBistatic As Single)

        ComputeAmplitudeThreshold = 0.65
    End Function

    ''' <summary>
    ''' Writes only the marker ranges, acceleration, diagnostic interval, volts thresholds,
    ''' attenuation and invalid-sweep limit. The write flags, buffering, maximum sweeps and C-scan
    ''' values are not saved.
    ''' </summary>
    Public Sub SaveOnFile(ByVal FileName As String)
        Dim iFile As Integer
        iFile = FreeFile()
        FileOpen(iFile, FileName, OpenMode.Output)
        PrintLine(iFile, "<MIN_RANGE_BETWEEN_MARKERS>") : WriteLine(iFile, Min_Markers_Range_GPS)
        PrintLine(iFile, "<MIN_RANGE_BETWEEN_MARKERS_NOGPS>") : WriteLine(iFile, Min_Markers_Range_NoGPS)
        PrintLine(iFile, "<MAX_ACELERATION>") : WriteLine(iFile, Max_Trj_Acceleration)
        PrintLine(iFile, "<DIAGNOSTIC_INTERVAL>") : WriteLine(iFile, DiagnosticLoop)
        PrintLine(iFile, "<VOLTS_THRESHOLD>") : WriteLine(iFile, VoltsThresholds.Count)
        ' Collection indexing is 1-based, and the items are Object, so the field access is
        ' late-bound.
        For i = 1 To VoltsThresholds.Count
            WriteLine(iFile, VoltsThresholds(i).Freq_MHz, VoltsThresholds(i).A, VoltsThresholds(i).K, VoltsThresholds(i).d)
        Next
        PrintLine(iFile, "<ATTENUATION_THRESHOLD_DB>") : WriteLine(iFile, AttenuationThreshold_dB)
        PrintLine(iFile, "<MAX_INVALID_SWEEPS>") : WriteLine(iFile, SweepsLackThreshold)
        FileClose(iFile)
    End Sub

End Module
