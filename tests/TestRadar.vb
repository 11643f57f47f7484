Imports GPRConfigurationNET
Imports DataManagerNET

' DataManager keeps its state in modules, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Builds radar configurations for the tests the way a host does, through GPR_System_Configuration.
''' </summary>
Public Module TestRadar

    ''' <summary>
    ''' One DAD; an HH array of NHH channels at 600 MHz and a VV array of NVV channels at 200 MHz,
    ''' channels Spacing apart across the swath (the VV channels added in descending Ys).
    ''' </summary>
    Public Function TwoArrayConfiguration(Optional ByVal NHH As Integer = 4, Optional ByVal NVV As Integer = 3, Optional ByVal NSamples As Integer = 256, Optional ByVal Spacing As Single = 0.1) As GPR_System_Configuration
        Dim Config As New GPR_System_Configuration
        Config.Name = "Test"
        Config.AddDAD(0, "127.0.0.1", 0, 0, 1, 400, 400, 0)
        AddArrayAntenna(Config, 600, 0, NHH, Spacing, 40, NSamples, False)
        AddArrayAntenna(Config, 200, 90, NVV, Spacing, 80, NSamples, True)
        Config.SetGeometry()
        Return Config
    End Function

    ''' <summary>
    ''' An antenna at the origin whose element pair k (TX at Xa -0.05, RX at Xa 0.05) lies at
    ''' Ya = (k - 1) * Spacing, with one channel per pair.
    ''' </summary>
    Public Sub AddArrayAntenna(ByVal Config As GPR_System_Configuration, ByVal Freq_MHz As Integer, ByVal Alpha As Single, ByVal N As Integer, ByVal Spacing As Single, ByVal Range_ns As Single, ByVal NSamples As Integer, ByVal Descending As Boolean)
        Dim k As Integer
        Config.AddAntenna("Array", 1, 0, 0, 0, 0, 0)
        Dim Antenna As GPR_SYSTEM_Antenna = Config.Antennas(Config.Antennas.Count - 1)
        For k = 1 To N
            Antenna.MyTx.Add(NewElement("TX", k, Freq_MHz, Alpha, -0.05, (k - 1) * Spacing))
            Antenna.MyRx.Add(NewElement("RX", k, Freq_MHz, Alpha, 0.05, (k - 1) * Spacing))
        Next
        Antenna.SetGeometry()
        For k = 1 To N
            Dim IdElement As Integer = If(Descending, N + 1 - k, k)
            Config.AddChannel(1, Antenna.Id, IdElement, Antenna.Id, IdElement, 1, 0.02, Range_ns, NSamples)
        Next
    End Sub

    Private Function NewElement(ByVal Type As String, ByVal Id As Integer, ByVal Freq_MHz As Integer, ByVal Alpha As Single, ByVal Xa As Single, ByVal Ya As Single) As GPR_SYSTEM_RTX
        Dim E As New GPR_SYSTEM_RTX
        E.Type = Type
        E.Id = Id
        E.Freq_MHz = Freq_MHz
        E.Alpha = Alpha
        E.Xa = Xa
        E.Ya = Ya
        Return E
    End Function

    ''' <summary>
    ''' A synthetic sweep as a DAD sends it: Int16 samples 1 to NSamples at 3276.8 counts per volt,
    ''' with a 3 V Ricker pulse of Period samples at DirectSample (the direct wave), noise of 0.01 V
    ''' drawn from Seed and one more pulse per reflection (X: sample, Y: volts).
    ''' </summary>
    Public Function MakeSweep(ByVal NSamples As Integer, ByVal Period As Single, ByVal DirectSample As Single, ByVal Seed As Integer, ByVal ParamArray Reflections() As PointF) As Int16()
        Dim Rnd As New Random(Seed)
        Dim Sweep(NSamples) As Int16
        For i As Integer = 1 To NSamples
            Dim V As Double = 3 * Ricker((i - DirectSample) / Period) + 0.01 * (Rnd.NextDouble() - 0.5)
            For Each R As PointF In Reflections
                V += R.Y * Ricker((i - R.X) / Period)
            Next
            Sweep(i) = CShort(V * 3276.8)
        Next
        Return Sweep
    End Function

    Private Function Ricker(ByVal T As Double) As Double
        Return (1 - 2 * (Math.PI * T) ^ 2) * Math.Exp(-(Math.PI * T) ^ 2)
    End Function

    Public Const DirectSample As Single = 15
    Public Const Clock0 As Integer = 1000000
    Public Const GpsTime0 As Double = 36000
    Public Const FixEvery As Integer = 20
    ' The pipe along the swath enters it past the first 128 sweeps (CalibrationCamp), in which the
    ' running background and gain of the processing take in every sweep (after them every 10th),
    ' and lies deeper than the pipe across, whose echo stays in the gain at its own depth.
    Public Const PipeYFromX As Single = 2.7
    Public Const PipeYDepth As Single = 1.2

    ''' <summary>
    ''' The sweep that RunAcquisition feeds channel Ch in cycle C (at X = Xs + C * XCell). A pipe
    ''' across the swath at PipeX, PipeDepth deep, gives a hyperbola in every channel; a pipe along
    ''' the swath at PipeY, PipeYDepth deep, shows in the channels within 1.5 channel spacings of it
    ''' from X = PipeYFromX on. NaN: no such pipe.
    ''' </summary>
    Public Function FedSweep(ByVal Config As GPR_System_Configuration, ByVal Ch As GPR_SYSTEM_Channel, ByVal C As Integer, Optional ByVal PipeX As Single = Single.NaN, Optional ByVal PipeY As Single = Single.NaN, Optional ByVal PipeDepth As Single = 0.6) As Int16()
        Dim Pipes As New List(Of PointF)
        If Not Single.IsNaN(PipeX) Then
            Dim R As Double = Math.Sqrt(PipeDepth ^ 2 + (Ch.Xs + C * Ch.XCell - PipeX) ^ 2)
            Pipes.Add(New PointF(CSng(DirectSample + R / Ch.YCell), CSng(1.5 * (PipeDepth / R) ^ 2)))
        End If
        Dim A As GPR_SYSTEM_ChannelArray = Config.ChannelsArray.Cast(Of GPR_SYSTEM_ChannelArray).First(Function(CA) CA.Channels.Contains(Ch))
        If Not Single.IsNaN(PipeY) AndAlso Ch.Xs + C * Ch.XCell >= PipeYFromX AndAlso Math.Abs(Ch.Ys - PipeY) < 1.5 * Math.Abs(A.Channels(A.Channels.Count - 1).Ys - A.Channels(0).Ys) / Math.Max(A.Channels.Count - 1, 1) Then
            Pipes.Add(New PointF(DirectSample + PipeYDepth / Ch.YCell, 1.5))
        End If
        Return MakeSweep(Ch.NSamples, CSng(1 / (Ch.Freq_MHz * 1000000.0 * Ch.YTimeCell)), DirectSample, Ch.Id * 100000 + C, Pipes.ToArray())
    End Function

    ''' <summary>
    ''' Runs an acquisition through DataManager as the host does: StartACQ, SynchronizeClock, then
    ''' Cycles cycles of FedSweep on every channel (clock counter +0.01 s, wheel +1 XCell) with a
    ''' GPS fix every FixEvery cycles (UTM east = X; none without Gps), then EndACQ unless KeepOpen.
    ''' Pulled (after SetRadarInvertedDirection(True)), the wheel counts down. Sweep n of every
    ''' channel is cycle n - 1.
    ''' Returns the id of the swath.
    ''' </summary>
    Public Function RunAcquisition(ByVal DM As DataManager, ByVal Config As GPR_System_Configuration, ByVal Cycles As Integer, Optional ByVal PipeX As Single = Single.NaN, Optional ByVal PipeY As Single = Single.NaN, Optional ByVal PipeDepth As Single = 0.6, Optional ByVal KeepOpen As Boolean = False, Optional ByVal Pulled As Boolean = False, Optional ByVal Gps As Boolean = True) As Integer
        Dim XCell As Single = Config.Channels(0).XCell
        Dim WheelPerCycle As Integer = CInt(XCell / Config.Encoder.WheelStep)
        DM.StartACQ()
        DM.SynchronizeClock(GpsTime0, Clock0)
        For C As Integer = 0 To Cycles - 1
            For Each Ch As GPR_SYSTEM_Channel In Config.Channels
                DM.AddSweep(Ch.Id, 0, Clock0 + C * 1000, 30000 + If(Pulled, -C, C) * WheelPerCycle, FedSweep(Config, Ch, C, PipeX, PipeY, PipeDepth))
            Next
            If Gps AndAlso C Mod FixEvery = 0 Then DM.AddUTMPositionPoint(GpsTime0 + C * 0.01, 500000 + C * CDbl(XCell), 4500000, 100, 32, True, "")
        Next
        RunAcquisition = DM.GetIdCurrentSwath()
        If Not KeepOpen Then DM.EndACQ()
    End Function

    ''' <summary>
    ''' A DataManager set up as the host does: Init, SetWorkingArea on a new zone folder in the
    ''' temporary folder (returned in ZonePath), SetRadarConfiguration.
    ''' </summary>
    Public Function NewDataManager(ByVal Config As GPR_System_Configuration, ByRef ZonePath As String) As DataManager
        Dim DM As New DataManager
        ZonePath = Path.Combine(Path.GetTempPath(), "gpr_" & Guid.NewGuid().ToString("N"), "Zone1")
        DM.Init(AppDomain.CurrentDomain.BaseDirectory)
        DM.SetWorkingArea(Path.GetDirectoryName(ZonePath), "Project", ZonePath, "Zone1")
        DM.SetRadarConfiguration(Config)
        Return DM
    End Function

End Module
