Imports AutomaticDetection

'Stand-in for 001's TargetUtility: the trackers call only GetTargetIndex on it, late-bound.
Public Class TargetIds
    ''' <summary>
    ''' Each call returns the next number, starting at 1, so each new target gets a distinct index.
    ''' </summary>
    Dim N As Integer
    Public Function GetTargetIndex() As Integer
        N += 1
        Return N
    End Function
End Class

Public Class DetectionTests
    ''' <summary>
    ''' YOffset is indexed from 1, and index 0 is left unused; row J sits at (J - 1) * YCell, so
    ''' with YCell 0.1, row 3 is at 0.2.
    ''' </summary>
    Private Shared Function NewCScan(ByVal CampY As Integer, ByVal XCell As Single, ByVal YCell As Single) As CScanData
        Dim CS As New CScanData
        CS.CampY = CampY : CS.XCell = XCell : CS.YCell = YCell
        ReDim CS.YOffset(CampY)
        For J = 1 To CampY
            CS.YOffset(J) = (J - 1) * YCell
        Next
        Return CS
    End Function

    'Runs the trackers' GetTargets on [T1, T2) and returns the number of points and their LCoord
    Private Shared Function Targets(ByVal Tracker As Object, ByVal T1 As Single, ByVal T2 As Single, ByRef LCoord() As Single, Optional ByRef Id() As Integer = Nothing, Optional ByRef D() As Single = Nothing) As Integer
        Dim N As Integer = 0
        ' The buffers hold 50 points, and results start at index 1; Tracker is an Object, so
        ' GetTargets is bound at run time.
        Dim Dir(50) As String, Ch(50) As Integer, TC(50) As Single, V(50) As Single
        ReDim Id(50), LCoord(50), D(50)
        Tracker.GetTargets(T1, T2, N, Id, Dir, Ch, TC, LCoord, D, V)
        Return N
    End Function

    <Fact>
    Public Sub PipesWithin2RowsMergeIntoOneTarget()
        Dim CS = NewCScan(8, 0.1F, 0.1F)
        Dim L As New TrackLPipes
        L.Init(New TargetIds, CS)
        For Ix = 1 To 6
            ' Rows 3 and 5, at 0.2 and 0.4, are two rows apart; they merge into target 1 at their
            ' midpoint, 0.3.
            CS.SetValue(Ix, 3, 200) : CS.SetValue(Ix, 5, 200)
            CS.CampX = Ix
            L.Exe()
        Next
        Dim LC() As Single = Nothing, Id() As Integer = Nothing
        Dim N = Targets(L, 0, 10, LC, Id)
        Assert.True(N >= 3)
        For I = 1 To N
            Assert.Equal(1, Id(I))
            Assert.Equal(0.3, LC(I), 3)
        Next
    End Sub

    <Theory>
    <InlineData(5, 1)>
    <InlineData(6, 0)>
    Public Sub TrackIsLostWhenThePipeMovesMoreThan5Rows(ByVal Jump As Integer, ByVal Expected As Integer)
        Dim CS = NewCScan(10, 0.1F, 0.1F)
        Dim L As New TrackLPipes
        L.Init(New TargetIds, CS)
        For Ix = 1 To 6
            ' Columns 1 to 5 mark row 2, and column 6 marks row 2 + Jump; with Jump 5 the point
            ' lands on row 7, at 0.6 = (1 + 5) * 0.1, and the track keeps it; with Jump 6 the
            ' track is lost.
            CS.SetValue(Ix, If(Ix < 6, 2, 2 + Jump), 200)
            CS.CampX = Ix
            L.Exe()
        Next
        Dim LC() As Single = Nothing
        Assert.Equal(Expected, Targets(L, 0.45, 0.55, LC))
        If Expected = 1 Then Assert.Equal((1 + Jump) * 0.1, LC(1), 3)
    End Sub

    <Fact>
    Public Sub ARunOfRowsStartsATrackAtItsMiddleRow()
        Dim CS = NewCScan(8, 0.1F, 0.1F)
        Dim L As New TrackLPipes
        L.Init(New TargetIds, CS)
        For Ix = 1 To 6
            ' The run covers rows 2 to 4; its middle row, row 3, sits at 0.2.
            CS.SetValue(Ix, 2, 200) : CS.SetValue(Ix, 3, 200) : CS.SetValue(Ix, 4, 200)
            CS.CampX = Ix
            L.Exe()
        Next
        Dim LC() As Single = Nothing
        Dim N = Targets(L, 0, 10, LC)
        Assert.True(N >= 1)
        Assert.All(LC.Skip(1).Take(N), Sub(Y) Assert.Equal(0.2, Y, 3))
    End Sub

    <Fact>
    Public Sub TransverseTargetTakesTheMeanDepthOfTheTargetsItHolds()
        Dim CS = NewCScan(6, 0.1F, 0.5F)
        Dim T As New TrackTPipes
        T.Init(New TargetIds, CS)
        For J = 1 To 6
            ' The same three marks repeat on all six rows, so six targets are expected.
            CS.SetValue(3, J, 250) : CS.SetValue(4, J, 240) : CS.SetValue(9, J, 200)
        Next
        CS.CampX = 9
        T.Exe()
        Dim LC() As Single = Nothing, D() As Single = Nothing
        Assert.Equal(6, Targets(T, 0, 0.5, LC, D:=D))
        Assert.All(D.Skip(1).Take(6), Sub(Z) Assert.Equal(0.2, Z, 3))
    End Sub

    <Fact>
    Public Sub TransverseTargetIsListedInTheHalfOpenRange()
        ' The target is expected at 2, so the half-open range [1, 2) leaves it out and [2, 3)
        ' lists all six points.
        Dim CS = NewCScan(6, 1, 0.5F)
        Dim T As New TrackTPipes
        T.Init(New TargetIds, CS)
        For J = 1 To 6
            CS.SetValue(3, J, 200)
        Next
        CS.CampX = 5
        T.Exe()
        Dim LC() As Single = Nothing
        Assert.Equal(0, Targets(T, 1, 2, LC))
        Assert.Equal(6, Targets(T, 2, 3, LC))
    End Sub
End Class
