Imports GPRConfigurationNET
Imports DataManagerNET
Imports SystemConfiguratorNET

''' <summary>
''' Plays the host program: builds a radar configuration, shows the diagnostic window, records one
''' swath of synthetic radar sweeps and GPS fixes over two buried pipes and reads the swath back.
''' The sweeps and fixes stand for what a radar and a GPS receiver would send.
''' </summary>
Module Example

    Const NChannels As Integer = 8, NSamples As Integer = 256, Spacing As Single = 0.1
    Const XCell As Single = 0.02, Range_ns As Single = 40, Freq_MHz As Integer = 600
    Const PropVel As Double = 100000000.0, Speed As Double = 1.0, SwathLength As Double = 6.0
    ' One pipe across the swath at X = 3 m, 0.8 m deep; one along it at Y = 0.15 m, 0.5 m deep.
    Const XPipeT As Double = 3.0, DepthPipeT As Double = 0.8, YPipeL As Double = 0.15, DepthPipeL As Double = 0.5
    ' UTM position (zone 32 north) where the swath starts; the swath runs east.
    Const XUTM0 As Double = 500000.0, YUTM0 As Double = 5000000.0
    Const GPSTime0 As Double = 36000.0, Clock0 As Integer = 100000

    Sub Main()
        Dim Dir As String = AppDomain.CurrentDomain.BaseDirectory
        Dim Config As GPR_System_Configuration = MakeConfiguration()
        Console.WriteLine("Configuration: {0} channels in {1} array(s)", Config.Channels.Count, Config.ChannelsArray.Count)

        ' Diagnostic window: a few sweeps of the selected channel with the antenna standing still.
        Dim Diagnostic As New SystemDiagnostic
        Diagnostic.InitSystem(Dir, "", Config)
        Diagnostic.View()
        Diagnostic.SelectChannel(4)
        For K As Integer = 1 To 5
            Diagnostic.AddSweep(4, 0, Clock0 + K * 2000, 0, Sweep(Config.GetChannel(4), 0))
            Application.DoEvents()
        Next

        ' Acquisition of one swath.
        Dim Root As String = Path.Combine(Dir, "Survey")
        If Directory.Exists(Root) Then Directory.Delete(Root, True)
        Dim Dm As New DataManager
        Dm.Init(Dir)
        Dm.SetWorkingArea(Root, "Example", Path.Combine(Root, "Zone1"), "Zone1")
        Dm.SetRadarConfiguration(Config)
        Dm.StartACQ()
        Dm.SynchronizeClock(GPSTime0, Clock0)
        ' One radar cycle per cell of travel: every channel sends a sweep, and a GPS fix comes
        ' every 0.5 m. The wheel counter counts encoder steps of Config.Encoder.WheelStep.
        Dim NCycles As Integer = CInt(SwathLength / XCell)
        For Cycle As Integer = 0 To NCycles
            Dim X As Double = Cycle * XCell
            Dim T As Double = X / Speed
            If Cycle Mod 25 = 0 Then
                Dm.AddUTMPositionPoint(GPSTime0 + T, XUTM0 + X, YUTM0, 100.0, 32, True, "")
            End If
            For Each Ch As GPR_SYSTEM_Channel In Config.Channels
                Dm.AddSweep(Ch.Id, 0, Clock0 + CInt(T * 100000.0), CInt(X / Config.Encoder.WheelStep), Sweep(Ch, X))
            Next
            If Cycle Mod 50 = 0 Then Application.DoEvents()
        Next
        Dm.EndACQ()

        ' Review of the stored swath.
        Dim IdSwaths As New ArrayList
        Dm.GetIdSwath(IdSwaths)
        Dim IdSwath As Integer = Dm.GetLastIdSwath()
        Dm.SelectSwath(IdSwath)
        Console.WriteLine("Stored swaths: {0}; selected swath {1}", String.Join(", ", IdSwaths.ToArray()), Dm.GetIdCurrentSwath())

        Dim CampX, CampDepth As Integer
        Dim XMin, XMax, XCellRead, DepthMin, DepthCell As Single
        Dm.GetBscanInfo(4, 1, CampX, XMin, XCellRead, CampDepth, DepthMin, DepthCell)
        Console.WriteLine("B-scan info, channel 4 raw: {0} sweeps from X {1:0.00} m every {2:0.000} m, {3} samples every {4:0.0000} m", CampX, XMin, XCellRead, CampDepth, DepthCell)
        Dim Depth() As Single = Nothing, Value() As Short = Nothing
        XMin = 0 : XMax = CSng(SwathLength)
        Dm.GetBscan(4, 2, XMin, XMax, 0, 2, CampX, CampDepth, Depth, Value)
        Console.WriteLine("B-scan, channel 4 processed: {0} x {1} samples, X {2:0.00} to {3:0.00} m", CampX, CampDepth, XMin, XMax)

        Dim NMarkers, Zone As Integer
        Dim North As Boolean
        Dim Time() As Double = Nothing, XUTM() As Double = Nothing, YUTM() As Double = Nothing, ZUTM() As Double = Nothing
        Dm.GetTrajectory(NMarkers, Time, XUTM, YUTM, ZUTM, Zone, North)
        Console.WriteLine("Trajectory: {0} markers, zone {1}{2}", NMarkers, Zone, If(North, "N", "S"))
        If NMarkers > 0 Then
            Console.WriteLine("  first t {0:0.00} s at ({1:0.00}, {2:0.00}), last t {3:0.00} s at ({4:0.00}, {5:0.00})", Time(1), XUTM(1), YUTM(1), Time(NMarkers), XUTM(NMarkers), YUTM(NMarkers))
        End If

        Dim CScan() As Short = Nothing
        Dim CampXC As Integer
        Dim IdArray As Integer = Config.ChannelsArray(0).Id
        Dm.GetCscan(IdArray, 1, 3, 1, NMarkers, 0.3, 1.0, CampXC, CScan)
        Console.WriteLine("C-scan, array {0} migrated 0.3 to 1.0 m: {1} sweeps x {2} channels", IdArray, CampXC, Config.ChannelsArray(0).Channels.Count)

        ' Targets of the whole swath: one line per target, from its points.
        Dim NTargets As Integer = Dm.GetTargets(0, CSng(SwathLength))
        Console.WriteLine("GetTargets: {0} targets", NTargets)
        For I As Integer = 1 To NTargets
            Dim Id, NPoints As Integer, Direction As String = Nothing
            Dim IdChannel() As Integer = Nothing, TX() As Single = Nothing, TY() As Single = Nothing, TDepth() As Single = Nothing, TPropVel() As Single = Nothing
            Dm.GetTargetOfIndex(I, Id, Direction, NPoints, IdChannel, TX, TY, TDepth, TPropVel)
            Dim P = Enumerable.Range(1, NPoints)
            Console.WriteLine("  target {0} ({1}): {2} points, X {3:0.00} to {4:0.00} m, Y {5:0.00} to {6:0.00} m, depth {7:0.00} to {8:0.00} m", Id, Direction, NPoints,
                              P.Min(Function(k) TX(k)), P.Max(Function(k) TX(k)), P.Min(Function(k) TY(k)), P.Max(Function(k) TY(k)), P.Min(Function(k) TDepth(k)), P.Max(Function(k) TDepth(k)))
        Next

        Diagnostic.Hide()
        Diagnostic.FormDiagnostic.Close()
    End Sub

    ''' <summary>
    ''' One DAD and one antenna with NChannels TX/RX pairs across the swath, one channel per pair.
    ''' </summary>
    Function MakeConfiguration() As GPR_System_Configuration
        Dim Config As New GPR_System_Configuration
        Config.Name = "Example"
        Config.AddDAD(0, "127.0.0.1", 0, 0, 1, 400, 400, 0)
        Config.AddAntenna("Array", 1, 0, 0, 0, 0, 0)
        Dim Antenna As GPR_SYSTEM_Antenna = Config.Antennas(0)
        For K As Integer = 1 To NChannels
            Antenna.MyTx.Add(NewElement("TX", K, -0.05, (K - 1) * Spacing))
            Antenna.MyRx.Add(NewElement("RX", K, 0.05, (K - 1) * Spacing))
        Next
        For K As Integer = 1 To NChannels
            Config.AddChannel(1, Antenna.Id, K, Antenna.Id, K, 1, XCell, Range_ns, NSamples)
        Next
        Config.SetGeometry()
        Return Config
    End Function

    Function NewElement(ByVal Type As String, ByVal Id As Integer, ByVal Xa As Single, ByVal Ya As Single) As GPR_SYSTEM_RTX
        Dim E As New GPR_SYSTEM_RTX
        E.Type = Type
        E.Id = Id
        E.Freq_MHz = Freq_MHz
        E.Xa = Xa
        E.Ya = Ya
        Return E
    End Function

    ''' <summary>
    ''' The sweep a channel records with the antenna at X: the direct wave, the echoes of both pipes
    ''' (Ricker wavelets) and a little receiver noise, as 1-based Int16 samples.
    ''' </summary>
    Function Sweep(ByVal Ch As GPR_SYSTEM_Channel, ByVal X As Double) As Short()
        Dim J2Buffer(NSamples) As Short
        Static Noise As New Random(1)
        Dim TPipeT As Double = 2 * Math.Sqrt((X + Ch.Xs - XPipeT) ^ 2 + DepthPipeT ^ 2) / PropVel * 1000000000.0
        Dim TPipeL As Double = 2 * Math.Sqrt((Ch.Ys - YPipeL) ^ 2 + DepthPipeL ^ 2) / PropVel * 1000000000.0
        For I As Integer = 1 To NSamples
            Dim T As Double = (I - 1) * Range_ns / NSamples
            J2Buffer(I) = CShort(16000 * Ricker(T - 2) + 8000 * Ricker(T - 2 - TPipeT) + 8000 * Ricker(T - 2 - TPipeL) + 30 * (Noise.NextDouble() - 0.5))
        Next
        Return J2Buffer
    End Function

    Function Ricker(ByVal T_ns As Double) As Double
        Dim A As Double = (Math.PI * Freq_MHz * 0.001 * T_ns) ^ 2
        Return (1 - 2 * A) * Math.Exp(-A)
    End Function

End Module
