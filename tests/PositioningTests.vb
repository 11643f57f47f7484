Imports System.IO
Imports GPRConfigurationNET
Imports DataManagerNET

Public Class PositioningTests

    ' A street starting at (100, 200) and heading (0.6, 0.8); L runs to its left, along (-0.8, 0.6).
    Private ReadOnly StreetX As Double() = {0, 100, 130}
    Private ReadOnly StreetY As Double() = {0, 200, 240}
    Private ReadOnly StreetZ As Double() = {0, 0, 0}

    <Fact>
    Public Sub PositionOnTheStreetGridByTheWheel()
        Dim Zone As String = ""
        Dim Config As GPR_System_Configuration = TwoArrayConfiguration(2, 1, 64)
        Dim DM As DataManager = NewDataManager(Config, Zone)
        Dim X0, Y0, Z0, VX, VY, VZ As Double, GX(), GY(), GZ() As Double
        Dim Direction As String = "", N As Integer, Inverted, Modified As Boolean, TCoord, LCoord As Single
        Dim T(), X(), Y(), Z() As Double, UtmZone As Integer, North As Boolean
        DM.EnableInternalPositioning(True)
        DM.SetLineZero(2, StreetX, StreetY, StreetZ)
        DM.DefineGrid(10, 3, 1, 0.5)
        DM.GetGridTrajectory(13, Direction, N, GX, GY, GZ)
        DM.SetNewGridTrajectory("T", False, 2, 0.5, X0, Y0, Z0, VX, VY, VZ)
        DM.SetDirection("l")
        RunAcquisition(DM, Config, 51, Gps:=False)

        ' The wheel ran 1 m along grid line 13 (L 0.5) from T 2: its points 21 to 31, 0.1 m apart.
        DM.GetTrajectory(N, T, X, Y, Z, UtmZone, North)
        Assert.Equal(100.8, X0, 3)
        Assert.Equal({GX(21), GY(21), GX(31), GY(31)}.Select(Function(V) Math.Round(V, 3)), {X(1), Y(1), X(N), Y(N)}.Select(Function(V) Math.Round(V, 3)))

        ' Moved onto cross line T 4, inverted and 2 m long: from L 0 to L -2.
        Assert.Equal(0, DM.ApplyNewGridTrajectoryToCurrentSwath("T", True, 4, 0, 2))
        DM.GetTrajectory(N, T, X, Y, Z, UtmZone, North)
        Assert.Equal({102.4, 203.2, 104.0, 202.0}, {X(1), Y(1), X(N), Y(N)}.Select(Function(V) Math.Round(V, 3)))
        DM.GetCurrentSwathInfo(True, Direction, Inverted, TCoord, LCoord, Modified)
        Assert.Equal(("L", False, 2.0F, 0.5F, True), (Direction, Inverted, TCoord, LCoord, Modified))
        DM.GetCurrentSwathInfo(False, Direction, Inverted, TCoord, LCoord, Modified)
        Assert.Equal(("T", True, 4.0F, 0.0F, True), (Direction, Inverted, TCoord, LCoord, Modified))

        Assert.Equal(0, DM.RestoreCurrentSwathInfo())
        DM.GetTrajectory(N, T, X, Y, Z, UtmZone, North)
        Assert.Equal({GX(21), GY(21), GX(31), GY(31)}.Select(Function(V) Math.Round(V, 3)), {X(1), Y(1), X(N), Y(N)}.Select(Function(V) Math.Round(V, 3)))
        DM.GetCurrentSwathInfo(False, Direction, Inverted, TCoord, LCoord, Modified)
        Assert.Equal(("L", False, 2.0F, 0.5F, False), (Direction, Inverted, TCoord, LCoord, Modified))
        Directory.Delete(Path.GetDirectoryName(Zone), True)
    End Sub

    <Fact>
    Public Sub MarkersThroughTheBendOfAStreet()
        ' Without GPS, along a street from (451200, 5012600) that turns from heading (0.8, 0.6) to
        ' (0.28, 0.96) after 6 m, the markers (every 2 cycles) lie 0.04 m apart through the
        ' rounded corner; GetMarker answers at the start of the swath (before it, no error), and
        ' GetTimeStamps between the last two markers, whose C-scan is not ready, at their sweeps.
        Dim Zone As String = ""
        Dim Config As GPR_System_Configuration = TwoArrayConfiguration(2, 1, 64)
        Dim DM As DataManager = NewDataManager(Config, Zone)
        Dim N, MarkerId, SweepsBetweenMarkers As Integer, CoeffDistance As Single
        Dim T(), X(), Y(), Z() As Double, UtmZone As Integer, North As Boolean
        DM.EnableInternalPositioning(True)
        DM.SetLineZero(3, {0, 451200, 451204.8, 451207.04}, {0, 5012600, 5012603.6, 5012611.28}, {0, 0, 0, 0})
        RunAcquisition(DM, Config, 400, KeepOpen:=True, Gps:=False)
        DM.GetTrajectory(N, T, X, Y, Z, UtmZone, North)
        Assert.All(Enumerable.Range(2, N - 2), Sub(I) Assert.InRange(Math.Sqrt((X(I) - X(I - 1)) ^ 2 + (Y(I) - Y(I - 1)) ^ 2), 0.039, 0.041))
        DM.GetMarker(1, 0, MarkerId, CoeffDistance, SweepsBetweenMarkers)
        Assert.Equal((1, 0.0F), (MarkerId, CoeffDistance))
        DM.GetMarker(1, -0.1F, MarkerId, CoeffDistance, SweepsBetweenMarkers)
        Dim TS() As Double = Nothing, CampX As Integer
        Assert.Equal(-1, DM.GetCscan(1, 1, 1, N - 1, N, 0, 2, CampX, Nothing))
        DM.GetTimeStamps(1, 1, N - 1, N, CampX, TS)
        Assert.Equal({0, 3.96, 3.97}, TS.Select(Function(V) Math.Round(V, 3)))
        DM.EndACQ()
        Directory.Delete(Path.GetDirectoryName(Zone), True)
    End Sub

    <Fact>
    Public Sub GridLinesFollowTheStreetAtTheirSteps()
        Dim DM As New DataManager
        Dim Direction As String = "", N As Integer, X(), Y(), Z() As Double
        DM.SetLineZero(2, StreetX, StreetY, StreetZ)
        ' Cross lines at T 0 to 10 every 1 m (1 to 11), then lines along at L 0 to 3 every 0.5 m (12 to 18).
        Assert.Equal(18, DM.DefineGrid(10, 3, 1, 0.5))

        DM.GetGridTrajectory(4, Direction, N, X, Y, Z)
        Assert.Equal(("T", 31), (Direction, N))
        Assert.Equal({101.8, 202.4, 101.72, 202.46, 99.4, 204.2}, {X(1), Y(1), X(2), Y(2), X(31), Y(31)}.Select(Function(V) Math.Round(V, 3)))

        DM.GetGridTrajectory(14, Direction, N, X, Y, Z)
        Assert.Equal(("L", 101), (Direction, N))
        Assert.Equal({99.2, 200.6, 99.26, 200.68, 105.2, 208.6}, {X(1), Y(1), X(2), Y(2), X(101), Y(101)}.Select(Function(V) Math.Round(V, 3)))
    End Sub

    <Fact>
    Public Sub InvertedTrajectoriesRunBackFromTheirStart()
        Dim DM As New DataManager
        Dim X, Y, Z, VX, VY, VZ As Double
        DM.SetLineZero(2, StreetX, StreetY, StreetZ)

        DM.SetNewGridTrajectory("L", True, 10, 0.5, X, Y, Z, VX, VY, VZ)
        Assert.Equal({105.6, 208.3, -0.6, -0.8}, {X, Y, VX, VY}.Select(Function(V) Math.Round(V, 4)))
        DM.SetNewGridTrajectory("T", True, 2, 3, X, Y, Z, VX, VY, VZ)
        Assert.Equal({98.8, 203.4, 0.8, -0.6}, {X, Y, VX, VY}.Select(Function(V) Math.Round(V, 4)))
    End Sub

    <Fact>
    Public Sub PosFileKeepsItsFirstVersionUntilRestored()
        Dim Zone As String = ""
        Dim Config As GPR_System_Configuration = TwoArrayConfiguration(2, 1, 64)
        Dim DM As DataManager = NewDataManager(Config, Zone)
        Dim N As Integer, T(), X(), Y(), Z() As Double, UtmZone As Integer, North As Boolean
        ' The default zero line runs along X from the origin.
        DM.EnableInternalPositioning(True)
        Dim Pos As String = Path.Combine(Zone, "Swath_" & RunAcquisition(DM, Config, 51, Gps:=False).ToString("0000") & ".pos")
        Dim Original As String = File.ReadAllText(Pos)

        DM.ApplyNewGridTrajectoryToCurrentSwath("L", False, 0, 1, 3)
        DM.ApplyNewGridTrajectoryToCurrentSwath("T", True, 5, 0, 2)
        Assert.Equal(Original, File.ReadAllText(Pos & "_0"))
        Assert.Equal({"<INVERTED DIRECTION>", "<T DIRECTION>", "5,0"}, File.ReadAllLines(Pos).Skip(2).Take(4).Where(Function(L) L <> "<T/L COORDINATES>"))
        DM.GetTrajectory(N, T, X, Y, Z, UtmZone, North)
        Assert.Equal({5.0, 0.0, 5.0, -2.0}, {X(1), Y(1), X(N), Y(N)}.Select(Function(V) Math.Round(V, 4)))

        Assert.Equal(0, DM.RestoreCurrentSwathInfo())
        Assert.Equal(Original, File.ReadAllText(Pos))
        Assert.False(File.Exists(Pos & "_0"))
        Assert.Equal(2, DM.RestoreCurrentSwathInfo())
        Directory.Delete(Path.GetDirectoryName(Zone), True)
    End Sub

    <Fact>
    Public Sub VelocityToolsOnTheLiveSwath()
        Dim Zone As String = ""
        Dim Config As GPR_System_Configuration = TwoArrayConfiguration(2, 1)
        Config.GetChannel(3).XCell = 0.04F
        Dim DM As DataManager = NewDataManager(Config, Zone)
        Dim Ch As GPR_SYSTEM_Channel = Config.GetChannel(1)
        ' A pipe across the swath at X 1 m, 0.3 m deep, in soil of the radar's 1e8 m/s.
        RunAcquisition(DM, Config, 101, PipeX:=1.0, PipeDepth:=0.3, KeepOpen:=True)

        ' The point at sample 39: 10 cells aside, its echo at 1e8 m/s is sqrt(0.2^2 + Z0^2) - Z0 deeper.
        Dim Camp As Integer, DeltaX(), DeltaDepth() As Single, Z0 As Single = 38 * Ch.YCell
        DM.SetPoint(1, 1.0, 0.3)
        DM.GetHyperbole(100000000.0F, Camp, DeltaX, DeltaDepth)
        Assert.Equal(10.0F, DeltaX(10))
        Assert.Equal((Math.Sqrt(0.2 ^ 2 + Z0 ^ 2) - Z0) / Ch.YCell, DeltaDepth(10), 2)

        Dim X As Single = 0.96F, Depth As Single = 0.3F, PropVel As Single = 0
        DM.GetTopHyperbole(1, X, Depth, PropVel)
        Assert.InRange(X, 0.98F, 1.02F)
        Assert.InRange(Depth, 0.29F, 0.33F)
        Assert.InRange(PropVel, 95000000.0F, 105000000.0F)

        Dim CampX, CampDepth As Integer, XMin, XCell, DepthMin, DepthCell As Single
        DM.SetPropvel(120000000.0F)
        Assert.Equal(120000000.0F, DM.GetPropvel())
        DM.GetBscanInfo(1, 2, CampX, XMin, XCell, CampDepth, DepthMin, DepthCell)
        Assert.Equal(Ch.YTimeCell * 60000000.0F, DepthCell, 6)

        ' All the weight on the first channel down to 0.5 m, on the second from 0.51 m, live and
        ' stored.
        DM.SetFusionProfile(3, {0, 0, 0.5, 0.51}, {0, 1, 1, 0})
        AssertFusedAtHalfAMetre(DM)
        DM.EndACQ()
        DM.SetPropvel(90000000.0F)
        DM.GetBscanInfo(1, 2, CampX, XMin, XCell, CampDepth, DepthMin, DepthCell)
        Assert.Equal(Ch.YTimeCell * 45000000.0F, DepthCell, 6)
        AssertFusedAtHalfAMetre(DM)
        Directory.Delete(Path.GetDirectoryName(Zone), True)
    End Sub

    ''' <summary>
    ''' The fusion of channels 1 and 2 (processed, X 0.22 to 1.975 m, from 0.25 m down) is channel 1
    ''' down to 0.5 m and channel 2 from 0.51 m on. Fused with channel 1 (B(4)), channel 3, whose X
    ''' and depth cells are twice channel 1's, gives there its cell that holds the middle of each
    ''' sample, though its window starts off channel 1's grid (H channel 1 cells before the fusion's).
    ''' </summary>
    Private Sub AssertFusedAtHalfAMetre(ByVal DM As DataManager)
        Dim B(4)() As Int16, CampX, CampDepth(4) As Integer, Depth() As Single = Nothing, XA(4), XMin, XCell, DepthMin, DepthCell As Single
        DM.GetBscanInfo(1, 2, CampX, XMin, XCell, CampDepth(0), DepthMin, DepthCell)
        For Ch As Integer = 0 To 4
            Dim XB As Single = 1.975F
            XA(Ch) = 0.22F
            If Ch Mod 4 = 0 Then DM.GetBscan(1, 2 + Ch \ 4, 2, XA(Ch), XB, 0.25, 1, CampX, CampDepth(Ch), Depth, B(Ch)) Else DM.GetBscan(Ch, 2, XA(Ch), XB, 0.25, 1, CampX, CampDepth(Ch), Depth, B(Ch))
        Next
        Dim H As Integer = CInt((XA(4) - XA(3)) / 0.02F), H1 As Integer = CInt((XA(4) - XA(1)) / 0.02F)
        For K As Integer = 1 To CampX * CampDepth(0)
            Dim N As Integer = CInt(0.25F / DepthCell) + (K - 1) Mod CampDepth(0), D As Single = N * DepthCell, Col As Integer = (K - 1) \ CampDepth(0)
            If D <= 0.5 Or D >= 0.51 Then
                Assert.Equal(B(If(D <= 0.5, 1, 2))(K), B(0)(K))
                Assert.Equal(If(D <= 0.5, B(1)(K + H1 * CampDepth(0)), B(3)(((2 * H + 2 * Col + 1) \ 4) * CampDepth(3) + (2 * N + 1) \ 4 - CInt(0.125F / DepthCell) + 1)), B(4)(K))
            End If
        Next
    End Sub

    <Fact>
    Public Sub TopHyperboleEstimatesTheVelocityOfTheSoil()
        Dim Zone As String = ""
        Dim Config As GPR_System_Configuration = TwoArrayConfiguration(2, 1)
        Dim DM As DataManager = NewDataManager(Config, Zone)
        ' Sweeps made with 1.25 times the radar's depth cell: the pipe echoes as in soil of 1.25e8 m/s.
        For Each Ch As GPR_SYSTEM_Channel In Config.Channels
            Ch.YCell *= 1.25F
        Next
        RunAcquisition(DM, Config, 101, PipeX:=1.0, PipeDepth:=0.3)

        Dim X As Single = 0.96F, Depth As Single = 0.24F, PropVel As Single = 0
        DM.GetTopHyperbole(1, X, Depth, PropVel)
        Assert.InRange(PropVel, 119000000.0F, 131000000.0F)
        Directory.Delete(Path.GetDirectoryName(Zone), True)
    End Sub

    <Fact>
    Public Sub LinesAlongStreetsWithAStraightOrShortSegment()
        ' Streets from (100, 200) that go straight on through a point at T 5.05, heading (0.6, 0.8)
        ' or along X, and one that turns from (0.6, 0.8) to (0.8, 0.6) after 0.55 m.
        Dim DM As New DataManager
        Dim Direction As String = "", N As Integer, X(), Y(), Z() As Double
        For Each S As Double() In {New Double() {103.03, 204.04, 109, 212}, New Double() {105.05, 200, 112, 200}, New Double() {100.33, 200.44, 108.33, 206.44}}
            DM.SetLineZero(3, {0, 100, S(0), S(2)}, {0, 200, S(1), S(3)}, {0, 0, 0, 0})
            DM.DefineGrid(10, 1, 1, 0.5)
            DM.GetGridTrajectory(13, Direction, N, X, Y, Z)
            ' Line 13, at L 0.5: each step of at most 0.1 m leads on along the street, and the
            ' line ends 10 m from its start.
            Dim U As Double = Math.Sqrt((S(2) - 100) ^ 2 + (S(3) - 200) ^ 2)
            Assert.All(Enumerable.Range(2, N - 1), Sub(I) Assert.InRange(((X(I) - X(I - 1)) * (S(2) - 100) + (Y(I) - Y(I - 1)) * (S(3) - 200)) / U, 0.001, 0.11))
            Assert.InRange(Math.Sqrt((X(N) - X(1)) ^ 2 + (Y(N) - Y(1)) ^ 2), 9.98, 10.001)
        Next
    End Sub

    <Fact>
    Public Sub TopHyperboleAtTheEndAndBottomOfTheScan()
        Dim Zone As String = ""
        Dim Config As GPR_System_Configuration = TwoArrayConfiguration(2, 1)
        Dim DM As DataManager = NewDataManager(Config, Zone)
        ' A pipe across at X 1.9 m, 0.1 m before the last sweep, and 2.8 m deep, near the bottom
        ' of the 0-3 m window, which holds fewer samples than the VV channel's 4 m.
        RunAcquisition(DM, Config, 101, PipeX:=1.9, PipeDepth:=2.8)
        Dim X As Single = 1.9F, Depth As Single = 2.8F, PropVel As Single = 0
        DM.GetTopHyperbole(3, X, Depth, PropVel)
        Assert.InRange(X, 1.84F, 1.94F)
        Assert.InRange(Depth, 2.75F, 2.9F)
        Directory.Delete(Path.GetDirectoryName(Zone), True)
    End Sub

    <Fact>
    Public Sub TopHyperboleOnAFadingLayerKeepsThePoint()
        Dim Zone As String = ""
        Dim Config As GPR_System_Configuration = TwoArrayConfiguration(2, 1)
        Dim DM As DataManager = NewDataManager(Config, Zone)
        ' A layer rising 0.4 m per metre from 1.2 m deep at X 0, fading out from X 0.7 m on: no
        ' point of it is taken as the top of a hyperbola.
        DM.StartACQ()
        DM.SynchronizeClock(GpsTime0, Clock0)
        For C As Integer = 0 To 100
            For Each Ch As GPR_SYSTEM_Channel In Config.Channels
                Dim XC As Single = C * Ch.XCell
                DM.AddSweep(Ch.Id, 0, Clock0 + C * 1000, 30000 + C * CInt(Ch.XCell / Config.Encoder.WheelStep), MakeSweep(Ch.NSamples, CSng(1 / (Ch.Freq_MHz * 1000000.0 * Ch.YTimeCell)), DirectSample, C, New PointF(DirectSample + (1.2F - 0.4F * XC) / Ch.YCell, CSng(1.5 * Math.Exp(-4 * Math.Max(XC - 0.7, 0))))))
            Next
        Next
        DM.EndACQ()
        Dim X As Single = 0.9F, Depth As Single = 0.6F, PropVel As Single = 0
        DM.GetTopHyperbole(3, X, Depth, PropVel)
        Assert.InRange(X, 0.88F, 0.92F)
        Assert.InRange(Depth, 0.58F, 0.62F)
        Directory.Delete(Path.GetDirectoryName(Zone), True)
    End Sub

    <Fact>
    Public Sub TrajectoryKeepsItsLastSlotForTheEnd()
        ' A long acquisition: 60001 wheel markers 1 m apart, then its end.
        Dim TM As New TrajectoryManager, LZ As New LineZero, Pos As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".pos")
        LZ.InitDefault()
        TM.SetLineZero(LZ)
        TM.ResetData()
        For I As Integer = 1 To 60001
            TM.AddRadarCoord(I, I)
        Next
        TM.EndPhase(60002, Pos)
        Assert.Equal(60000, TM.NMarkers)
        File.Delete(Pos)
    End Sub

    <Fact>
    Public Sub SwathStartsItsNextPassAfterResetData()
        Dim Zone As String = ""
        Dim Config As GPR_System_Configuration = TwoArrayConfiguration(2, 1, 64)
        NewDataManager(Config, Zone)
        Dim S As New Swath
        S.NewAcquisition(Config, False, Zone, 1)
        S.ResetData()
        S.NewAcquisition(Config, False, Zone, 2)
        Assert.Equal(3, S.AcqScan.NBscans)
        S.ResetData()
        Directory.Delete(Path.GetDirectoryName(Zone), True)
    End Sub

End Class
