''' <summary>
''' Holds the processing options for one channel: its frequency, polarization, FIR band, calibration
''' sweep count, window sizes, maximum depth, and an on/off switch for each processing stage. Init
''' sets defaults from the polarization, HH or VV, and from the frequency band. It then lets a login
''' file in the working directory override some of them, with the file chosen by ApplicationType.
''' InitFromThisSettings copies every field from another instance without reading any file.
''' </summary>
Friend Class ProcessSettings
    Public Freq_MHz As Integer
    Public Polarization As String
    Public FirYFreqMin As Single
    Public FirYFreqMax As Single
    Public CalibrationCamp As Integer
    Public Wnd_Migr As Single
    Public Wnd_ClearX As Single
    Public MaxDepth As Single
    Public ExtimateThresholdCamp As Integer = 32

    Public EnabledCalibration As Boolean = False
    Public EnabledWriteRawData As Boolean = True
    Public EnabledWriteProcessedData As Boolean = True
    Public EnabledFIRY As Boolean = True
    Public EnabledSoilSample As Boolean = True
    Public EnabledBackGroundRemoval As Boolean = True
    Public EnabledClearX As Boolean = True
    Public EnabledSTC1 As Boolean = True
    Public EnabledSTC2 As Boolean = False
    Public EnabledMigration As Boolean = True
    Public Enabled3D As Boolean = False
    Public EnabledClearT As Boolean = True
    Public EnabledMigrationT As Boolean = True
    Public EnabledSTCT As Boolean = True
    Public EnabledDetection As Boolean = True
    Public DetectionThreshold_dB As Single

    Public Sub Init(ByVal NewFreq_MHz As Integer, ByVal New_Polarization As String, ByVal XCell As Single)
        Dim FileName As String = ""
        ' The Orfeus application reads Orfeus.Login; every other application type reads
        ' OneVision.Login.
        If ApplicationType = OrfeusApp Then FileName = "Orfeus.Login" Else FileName = "OneVision.Login"
        Freq_MHz = NewFreq_MHz
        Polarization = New_Polarization
        ' Any polarization other than HH or VV keeps the field defaults, and DetectionThreshold_dB
        ' stays 0.
        If Polarization = "HH" Then
            EnabledCalibration = True
            EnabledFIRY = True
            EnabledSoilSample = True
            EnabledBackGroundRemoval = True
            EnabledClearX = False
            EnabledSTC1 = True
            EnabledSTC2 = False
            EnabledMigration = True
            Enabled3D = True
            EnabledClearT = False
            EnabledMigrationT = False
            EnabledSTCT = False
            EnabledDetection = True
            DetectionThreshold_dB = 12.0F
        ElseIf Polarization = "VV" Then
            EnabledCalibration = True
            EnabledFIRY = True
            EnabledSoilSample = True
            EnabledBackGroundRemoval = True
            EnabledClearX = False
            EnabledSTC1 = False
            EnabledSTC2 = False
            EnabledMigration = False
            Enabled3D = True
            EnabledClearT = False
            EnabledMigrationT = True
            EnabledSTCT = True
            EnabledDetection = True
            DetectionThreshold_dB = 6.0F
        End If
        FirYFreqMin = 100000000 : FirYFreqMax = 2000000000
        ' Bands: under 300 MHz uses 0.1 to 1 GHz with a migration window of 2.0; 300 to 699 MHz
        ' uses 0.1 to 1.5 GHz with 1.5; 700 MHz and above uses 0.3 to 2 GHz with 1.0. For example,
        ' 500 MHz falls in the middle band.
        If Freq_MHz < 300 Then
            FirYFreqMin = 100000000 : FirYFreqMax = 1000000000
            MaxDepth = 2.0 : Wnd_Migr = 2.0
        ElseIf Freq_MHz < 700 Then
            FirYFreqMin = 100000000 : FirYFreqMax = 1500000000
            MaxDepth = 2.0 : Wnd_Migr = 1.5
        Else
            FirYFreqMin = 300000000 : FirYFreqMax = 2000000000
            MaxDepth = 2.0 : Wnd_Migr = 1.0
        End If

        CalibrationCamp = 128 : Wnd_ClearX = 2.0
        ' Both the existence check and FileOpen resolve against the current directory.
        If My.Computer.FileSystem.FileExists(".\" & FileName) Then
            Dim PolarizationString As String = "HH"
            Dim StrLine As String = ""
            Dim iFile As Integer = FreeFile()
            FileOpen(iFile, FileName, OpenMode.Input)
            Dim strUCase As String
            Dim f1 As Integer, f2 As Integer
            Dim x1 As Integer
            Dim x2 As Single
            Try
                Do While Not EOF(iFile)
                    StrLine = LineInput(iFile)
                    strUCase = UCase(StrLine)
                    If strUCase = "<CALIBRATION_SWEEPS>" Then
                        Input(iFile, CalibrationCamp)
                    ElseIf strUCase = "<DETECTION_THRESHOLD_DB>" Then
                        ' The entry names a polarization before its value, and only a matching
                        ' entry is applied.
                        Input(iFile, PolarizationString)
                        Input(iFile, x2)
                        If PolarizationString = Polarization Then DetectionThreshold_dB = x2
                    ElseIf strUCase = "<EXTIMATE_THRESHOLD_CAMP>" Then
                        ' PolarizationString carries over from the last detection-threshold entry,
                        ' and is HH if none came first. This value is applied only when that
                        ' polarization matches, so the order of tags in the file matters.
                        Input(iFile, x2)
                        If PolarizationString = Polarization Then ExtimateThresholdCamp = CInt(x2)
                    ElseIf strUCase = "<FIR_FTX_FLOW_FHIGH_MHZ>" Then
                        Input(iFile, x1)
                        Input(iFile, f1)
                        Input(iFile, f2)
                        ' An entry applies when its frequency is within 50 MHz; for 500 MHz, an
                        ' entry for 480 applies. Its MHz values are stored in Hz, and a later
                        ' matching entry overrides an earlier one.
                        If Math.Abs(x1 - Freq_MHz) < 50 Then
                            FirYFreqMin = CSng(f1 * 1000000.0) : FirYFreqMax = CSng(f2 * 1000000.0)
                        End If
                    ElseIf strUCase = "<MAX_DEPTH>" Then
                        Input(iFile, MaxDepth)
                    End If
                Loop
            Finally
                ' Finally closes the file even if parsing throws; the exception still reaches the
                ' caller.
                FileClose(iFile)
            End Try
        End If

    End Sub

    Public Sub InitFromThisSettings(ByVal ProcessSettings As ProcessSettings)
        Freq_MHz = ProcessSettings.Freq_MHz
        Polarization = ProcessSettings.Polarization
        FirYFreqMin = ProcessSettings.FirYFreqMin
        FirYFreqMax = ProcessSettings.FirYFreqMax
        CalibrationCamp = ProcessSettings.CalibrationCamp
        Wnd_Migr = ProcessSettings.Wnd_Migr
        Wnd_ClearX = ProcessSettings.Wnd_ClearX
        MaxDepth = ProcessSettings.MaxDepth
        ExtimateThresholdCamp = ProcessSettings.ExtimateThresholdCamp
        EnabledCalibration = ProcessSettings.EnabledCalibration
        EnabledWriteProcessedData = ProcessSettings.EnabledWriteProcessedData
        EnabledWriteRawData = ProcessSettings.EnabledWriteRawData
        EnabledFIRY = ProcessSettings.EnabledFIRY
        EnabledSoilSample = ProcessSettings.EnabledSoilSample
        EnabledBackGroundRemoval = ProcessSettings.EnabledBackGroundRemoval
        EnabledClearX = ProcessSettings.EnabledClearX
        EnabledSTC1 = ProcessSettings.EnabledSTC1
        EnabledSTC2 = ProcessSettings.EnabledSTC2
        EnabledMigration = ProcessSettings.EnabledMigration
        Enabled3D = ProcessSettings.Enabled3D
        EnabledClearT = ProcessSettings.EnabledClearT
        EnabledMigrationT = ProcessSettings.EnabledMigrationT
        EnabledSTCT = ProcessSettings.EnabledSTCT
        EnabledDetection = ProcessSettings.EnabledDetection
        DetectionThreshold_dB = ProcessSettings.DetectionThreshold_dB
    End Sub
End Class
