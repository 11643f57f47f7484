''' <summary>
''' Keeps one channel's calibration: a soil sample time, an offset index and five per-sample arrays
''' (mean value, mean power, STC, and a second power and STC pair), each indexed 1 to MyCamp.
''' SetValues copies the caller's arrays into its own, and GetValues copies them back out, so
''' neither side shares arrays with the other. InitFromChannel takes the channel's id, sample count
''' and range but allocates only MyMeanValue, so GetValues expects SetValues to have allocated the
''' rest.
''' </summary>
Class CalibrationBuffer
    Public IdChannel As Integer    
    Private MyCamp As Integer    
    Private YTimeCell As Single
    Private NumSweeps As Integer = 0
    Private MyTSoilSample As Single
    Private MyIndexYOffset As Integer
    Dim ProcessSettings As New ProcessSettings
    Public MyMeanValue() As Single
    Private MyMeanPower() As Single
    Private MySTC() As Single
    Private MyMeanPower2() As Single
    Private MySTC2() As Single
    Private Declare Sub ConvInt2ToReal Lib "GredDXIF6.DLL" (ByRef Camp As Integer, ByRef J2Buffer As Short, ByRef Value As Single)
    Private Declare Sub FilterFir Lib "GredProcesKernelF6.DLL" (ByRef Cell As Single, ByRef FreqMin As Single, ByRef FreqMax As Single, ByRef LenArray As Integer, ByRef Value As Single)
    Private Declare Sub ZeroCross Lib "GredProcesKernelF6.DLL" (ByRef IndexYOffset As Integer, ByRef LenArray As Integer, ByRef Value As Single)
    Private Declare Sub OverSampling Lib "GredProcesKernelF6_new.DLL" (ByRef CampIn As Integer, ByRef CampOut As Integer, ByRef VIn As Single, ByRef VOut As Single)
    Private Declare Sub ShiftSoilcalibration Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef IndexYOffset As Integer, ByRef Value As Single)
    Public Sub SetValues(ByVal TSoilSample As Single, ByVal IndexYOffset As Integer, ByVal Camp As Integer, ByVal MeanValue() As Single, ByVal MeanPower() As Single, ByVal STC() As Single, ByVal MeanPower2() As Single, ByVal STC2() As Single)
        Dim I As Integer
        MyTSoilSample = TSoilSample
        MyIndexYOffset = IndexYOffset
        MyCamp = Camp
        ' Each call allocates fresh arrays of Camp + 1 elements and replaces the MyCamp set by
        ' InitFromChannel. The source arrays need at least that many elements.
        ReDim MyMeanValue(MyCamp)
        ReDim MyMeanPower(MyCamp)
        ReDim MySTC(MyCamp)
        ReDim MyMeanPower2(MyCamp)
        ReDim MySTC2(MyCamp)
        For I = 1 To MyCamp
            MyMeanValue(I) = MeanValue(I)
            MyMeanPower(I) = MeanPower(I)
            MySTC(I) = STC(I)
            MyMeanPower2(I) = MeanPower2(I)
            MySTC2(I) = STC2(I)
        Next
    End Sub
    Public Sub GetValues(ByRef TSoilSample As Single, ByRef IndexYOffset As Integer, ByRef MeanValue() As Single, ByRef MeanPower() As Single, ByRef STC() As Single, ByRef MeanPower2() As Single, ByRef STC2() As Single)
        Dim I As Integer
        TSoilSample = MyTSoilSample
        IndexYOffset = MyIndexYOffset
        ' The caller's arrays must already hold at least MyCamp + 1 elements.
        For I = 1 To MyCamp
            MeanValue(I) = MyMeanValue(I)
            MeanPower(I) = MyMeanPower(I)
            STC(I) = MySTC(I)
            MeanPower2(I) = MyMeanPower2(I)
            STC2(I) = MySTC2(I)
        Next
    End Sub
    Public Sub InitFromChannel(ByVal Channel As GPRConfigurationNET.GPR_SYSTEM_Channel)
        ' Each buffer owns its ProcessSettings, set here from the channel's frequency,
        ' polarization and XCell.
        ProcessSettings.Init(Channel.Freq_MHz, Channel.Polarization, Channel.XCell)
        IdChannel = Channel.Id
        MyCamp = Channel.NSamples
        ' Example: Range_ns 51.2 over 512 samples gives 51.2 / 512 * 1E-9 = 1E-10.
        YTimeCell = (Channel.Range_ns / MyCamp) * 0.000000001
        ReDim MyMeanValue(MyCamp)
    End Sub
End Class
