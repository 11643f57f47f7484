Imports GPRConfigurationNET
Imports DataManagerNET

Public Class AcquisitionTests

    <Fact>
    Public Sub LiveAcquisition()
        ' The VV channels come in descending Ys; a pipe 0.6 m deep lies across the swath at X = 2.
        Dim Config As GPR_System_Configuration = TwoArrayConfiguration()
        Dim Zone As String = Nothing
        Dim DM As DataManager = NewDataManager(Config, Zone)
        Assert.Equal(1, RunAcquisition(DM, Config, 200, PipeX:=2.0F, KeepOpen:=True))

        ' The raw B-scan of channel 1 from X = 1 and 0.5 m deep is the sweeps fed from cycle 50 on,
        ' from sample 65 (0.5 m) to the last.
        Dim XMin As Single = 1, XMax As Single = 1.1, CampX, CampDepth As Integer
        Dim Depth() As Single = Nothing, Value() As Short = Nothing
        DM.GetBscan(1, 1, XMin, XMax, 0.5, 2, CampX, CampDepth, Depth, Value)
        Assert.Equal(Enumerable.Range(50, CampX).SelectMany(Function(C) FedSweep(Config, Config.GetChannel(1), C, PipeX:=2.0F).Skip(65)).Prepend(0S), Value)

        ' The detection level of an HH channel marks the layer from 0.5 to 1 m near X = 2 only.
        XMin = 0 : XMax = 4
        DM.GetBscan(2, 4, XMin, XMax, 0, 2, CampX, CampDepth, Depth, Value)
        Dim Marked = Enumerable.Range(0, CampX).Where(Function(j) Value(j * CampDepth + 2) <> 0).Select(Function(j) XMin + j * 0.02F).ToArray()
        Assert.NotEmpty(Marked)
        Assert.All(Marked, Sub(X) Assert.InRange(X, 1.8F, 2.2F))
        Assert.Equal(0.5F, Depth(2))

        ' Every level of both arrays is filled, and the other live readers answer.
        For DataType As Integer = 1 To 4
            Dim XCell, DepthMin, DepthCell As Single
            DM.GetBscanInfo(5, DataType, CampX, XMin, XCell, CampDepth, DepthMin, DepthCell)
            Assert.InRange(CampX, 190, 200)
        Next
        Assert.Equal(0, DM.GetCscan(2, 1, 1, 1, 2, 0, 2, CampX, Value))
        Assert.InRange(CampX, 19, 20)
        DM.GetTscan(1, 4, 2.0F, 0, 2, CampX, CampDepth, Depth, Value)
        Assert.Equal(4, CampX)
        Dim IdChannel, Code, Clock, Wheel As Integer
        DM.GetLastSweep(1, IdChannel, Code, Clock, Wheel, Value)
        Assert.Equal({7, Clock0 + 199000}, {IdChannel, Clock})
        Dim CursorX As Single
        DM.GetCurrentX(1, 1, XMin, XMax, CursorX)
        Assert.Equal(3.98F, CursorX, 3)
        Dim NMarkers, UtmZone As Integer, North As Boolean, T(), XUtm(), YUtm(), ZUtm() As Double
        DM.GetTrajectory(NMarkers, T, XUtm, YUtm, ZUtm, UtmZone, North)
        Assert.Equal(10, NMarkers)
        Assert.Equal(500003.6, XUtm(10), 3)
        Assert.All(Config.Channels.Cast(Of GPR_SYSTEM_Channel), Sub(Ch) Assert.Equal(0, DM.GetChannelStatus(Ch.Id)))

        ' After EndACQ the files are there and the readers answer from swath 1; the next is swath 2.
        DM.EndACQ()
        For Each Name As String In {"RAW_000001.Scan", "PRC_000001.Scan", "PRC_000003.Scan", "TS_0001_1.txt", "TS_0001_2.txt", "Swath_0001.pos"}
            Assert.True(File.Exists(Path.Combine(Zone, Name)), Name)
        Next
        Assert.Equal(1, DM.GetIdCurrentSwath())
        Assert.Equal(1, DM.GetLastIdSwath())
        Dim XCell1, DepthMin1, DepthCell1 As Single
        DM.GetBscanInfo(1, 1, CampX, XMin, XCell1, CampDepth, DepthMin1, DepthCell1)
        Assert.Equal(200, CampX)
        Assert.Equal(2, RunAcquisition(DM, Config, 30))
        Directory.Delete(Path.GetDirectoryName(Zone), True)
    End Sub

    <Fact>
    Public Sub RawSweepAsVolts()
        ' A sweep's raw samples read back at 32768 counts per 10 V, alone and in a running mean.
        Dim Sweep As New ACQ_Sweep, Value(4) As Single
        Sweep.Data_Init(1, 0.0000000001F, 4)
        Sweep.Data_NewValue(0, 0, 0, 0, 0, 0, {0S, 16384S, -8192S, 4096S, 0S})
        Sweep.Data_GetArray(1, 0, Value)
        Assert.Equal({0, 5, -2.5, 1.25, 0}, Value)
        Sweep.Data_NewValue(0, 0, 0, 0, 0, 0, {0S, 0S, 8192S, 16384S, -16384S})
        Sweep.Data_GetAverageArray(1, 2, Value)
        Assert.Equal({0, 2.5, 0, 3.125, -2.5}, Value)
    End Sub

    <Fact>
    Public Sub PulledAcquisition()
        ' Pulled, the Xs and Ys change sign, so the channels of each array come in descending Ys
        ' and lie 0.25 m behind the wheel, and the wheel counts down while the radar goes forward.
        Dim Config As GPR_System_Configuration = TwoArrayConfiguration()
        For Each A As GPR_SYSTEM_Antenna In Config.Antennas
            A.Xs = 0.25
        Next
        Config.SetGeometry()
        Dim Zone As String = Nothing
        Dim DM As DataManager = NewDataManager(Config, Zone)
        DM.SetRadarInvertedDirection(True)
        RunAcquisition(DM, Config, 60, KeepOpen:=True, Pulled:=True)
        Dim XMin, XMax, CursorX As Single
        DM.GetCurrentX(1, 1, XMin, XMax, CursorX)
        Assert.Equal(0.93F, CursorX, 3)
        Assert.Equal(1.18F, DM.GetMarkerPosition(), 3)
        Assert.True(DM.AmIGoingForward())

        ' Every channel's first sweep is the one fed in cycle 0, and a sweep keeps its code.
        Dim CampX, CampDepth, IdChannel, Code, Clock, Wheel As Integer, Depth() As Single = Nothing, Value() As Short = Nothing
        For Each Ch As GPR_SYSTEM_Channel In Config.Channels
            XMin = -9 : XMax = -9
            DM.GetBscan(Ch.Id, 1, XMin, XMax, 0, 9, CampX, CampDepth, Depth, Value)
            Assert.Equal(FedSweep(Config, Ch, 0), Value)
        Next
        DM.AddSweep(1, 5, Clock0 + 60000, 30000 - 600, FedSweep(Config, Config.GetChannel(1), 60))
        DM.GetLastSweep(1, IdChannel, Code, Clock, Wheel, Value)
        Assert.Equal(5, Code)
        DM.EndACQ()
        Directory.Delete(Path.GetDirectoryName(Zone), True)
    End Sub

    <Fact>
    Public Sub GpsFixFilter()
        ' A fix counts when it lies more than 0.3 m from the last one and was reached at less
        ' than 8 m/s; a fix less than 0.01 s after the last one is dropped.
        Dim Config As GPR_System_Configuration = TwoArrayConfiguration()
        Dim Zone As String = Nothing
        Dim DM As DataManager = NewDataManager(Config, Zone)
        RunAcquisition(DM, Config, 2, KeepOpen:=True)
        Assert.Equal(&H82, DM.AddUTMPositionPoint(GpsTime0 + 1, 500000.2, 4500000, 100, 32, True, ""))
        Assert.Equal(&H82, DM.AddUTMPositionPoint(GpsTime0 + 1, 500009, 4500000, 100, 32, True, ""))
        Assert.Equal(0, DM.AddUTMPositionPoint(GpsTime0 + 1, 500001, 4500000, 100, 32, True, ""))
        Assert.Equal(0, DM.AddUTMPositionPoint(GpsTime0 + 1.005, 500002, 4500000, 100, 32, True, ""))
        Dim NMarkers, UtmZone As Integer, North As Boolean, T(), XUtm(), YUtm(), ZUtm() As Double
        DM.GetTrajectory(NMarkers, T, XUtm, YUtm, ZUtm, UtmZone, North)
        Assert.Equal({0, 1.0}, T.Skip(1).Select(Function(V) Math.Round(V, 6)).ToArray())
        DM.EndACQ()
        Directory.Delete(Path.GetDirectoryName(Zone), True)
    End Sub

    <Fact>
    Public Sub ChannelWithoutDirectWave()
        ' A channel whose sweeps hold no direct wave above 0.65 V reports status 10; the others 0.
        Dim Config As GPR_System_Configuration = TwoArrayConfiguration()
        Dim Zone As String = Nothing
        Dim DM As DataManager = NewDataManager(Config, Zone)
        DM.StartACQ()
        DM.SynchronizeClock(GpsTime0, Clock0)
        For C As Integer = 0 To 30
            For Each Ch As GPR_SYSTEM_Channel In Config.Channels
                DM.AddSweep(Ch.Id, 0, Clock0 + C * 1000, 30000 + C * 10, MakeSweep(Ch.NSamples, 10, If(Ch.Id = 3, 10000, DirectSample), C))
            Next
        Next
        Assert.Equal({0, 0, 10, 0}, {1, 2, 3, 4}.Select(Function(Id) DM.GetChannelStatus(Id)).ToArray())
        DM.EndACQ()
        Directory.Delete(Path.GetDirectoryName(Zone), True)
    End Sub

    <Fact>
    Public Sub ArrayGoesOnAfterResetData()
        ' An array cleared by ResetData sizes its buffers again for the sweeps that follow.
        Dim Config As GPR_System_Configuration = TwoArrayConfiguration()
        Dim Zone As String = Nothing
        Dim DM As DataManager = NewDataManager(Config, Zone)
        RunAcquisition(DM, Config, 40, KeepOpen:=True)
        Dim Sw As Swath = GetType(DataManager).GetField("Swath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(DM)
        Sw.AcqScan.AntennasArrays(1).ResetData()
        For C As Integer = 40 To 60
            For Each Ch As GPR_SYSTEM_Channel In Config.Channels
                DM.AddSweep(Ch.Id, 0, Clock0 + C * 1000, 30000 + C, FedSweep(Config, Ch, C))
            Next
        Next
        DM.EndACQ()
        Directory.Delete(Path.GetDirectoryName(Zone), True)
    End Sub

    <Fact>
    Public Sub LargerChannelFillsScanBlock()
        ' The VV channel has 1024 samples, the HH channel before it 64. The sweeps of 1100 cycles are
        ' stored in blocks, the VV sweeps read back as fed on both sides of a block's end, and EndACQ
        ' writes the last, partly filled block, which ProcessThisSwath reads again.
        Dim Config As New GPR_System_Configuration
        Config.Name = "Test"
        Config.AddDAD(0, "127.0.0.1", 0, 0, 1, 400, 400, 0)
        AddArrayAntenna(Config, 600, 0, 1, 0.1, 40, 64, False)
        AddArrayAntenna(Config, 200, 90, 1, 0.1, 80, 1024, True)
        Config.SetGeometry()
        Dim Zone As String = Nothing
        Dim DM As DataManager = NewDataManager(Config, Zone)
        RunAcquisition(DM, Config, 1100, KeepOpen:=True)
        Dim XMin As Single = 9.9, XMax As Single = 10.1, CampX, CampDepth As Integer
        Dim Depth() As Single = Nothing, Value() As Short = Nothing
        DM.GetBscan(2, 1, XMin, XMax, 0, 9, CampX, CampDepth, Depth, Value)
        Assert.Equal(Enumerable.Range(495, CampX).SelectMany(Function(C) FedSweep(Config, Config.GetChannel(2), C).Skip(1)).Prepend(0S), Value)
        DM.EndACQ()
        ' The raw recordings replay into the swath.
        DM.ProcessThisSwath(1)
        Assert.True(File.Exists(Path.Combine(Zone, "Log0001.txt")))
        Directory.Delete(Path.GetDirectoryName(Zone), True)
    End Sub

End Class
