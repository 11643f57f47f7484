Imports GPRConfigurationNET
Imports DataManagerNET

Public Class TargetTests

    <Fact>
    Public Sub TargetsOfTheDetectionCScan()
        ' TrackTPipes keeps a transverse target only with more than 5 points: 8 HH channels.
        Dim Config As GPR_System_Configuration = TwoArrayConfiguration(8, 3)
        Dim Zone As String = Nothing
        Dim DM As DataManager = NewDataManager(Config, Zone)
        Dim IdSwath As Integer = RunAcquisition(DM, Config, 170, PipeX:=1.5F, PipeY:=0.3F, KeepOpen:=True)
        Dim N, Id, NP As Integer, Ids() As Integer = Nothing, Dirs() As String = Nothing, Dir As String = Nothing
        Dim Ch() As Integer = Nothing, X() As Single = Nothing, Y() As Single = Nothing, D() As Single = Nothing, V() As Single = Nothing

        ' Live, as far as acquired: the points of the pipe across, sized for what is returned.
        Assert.True(DM.GetTargets(1.4F, 1.6F, N, Ids, Dirs, Ch, X, Y, D, V) >= 6)
        Assert.Equal(N, UBound(X))
        Assert.All(Dirs.Skip(1), Sub(S) Assert.Equal("T", S))

        ' The stored swath: a "T" target at the crossing's X, an "L" one at the other pipe's Y, each
        ' at the pipe's depth within one detection layer (CScanMaxDepth / 4 layers = 0.5 m).
        DM.EndACQ()
        DM.SelectSwath(IdSwath)
        Dim Found As New List(Of String)
        For T = 1 To DM.GetTargets(0, 10)
            DM.GetTargetOfIndex(T, Id, Dir, NP, Ch, X, Y, D, V)
            Found.Add(Dir)
            For I = 1 To NP
                If Dir = "T" Then Assert.InRange(X(I), 1.4F, 1.6F) Else Assert.Equal(0.3F, Y(I), 3)
                Assert.InRange(D(I) - If(Dir = "T", 0.6F, PipeYDepth), -0.5F, 0.5F)
            Next
        Next
        Assert.Equal({"L", "T"}, Found.Distinct().OrderBy(Function(S) S))
    End Sub

End Class
