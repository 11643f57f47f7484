Imports GPRConfigurationNET
Imports DataManagerNET

Public Class TargetTests

    <Fact>
    Public Sub TargetsOfTheDetectionCScan()
        ' TrackTPipes keeps a transverse target only with more than 5 points: 8 HH channels.
        Dim Config As GPR_System_Configuration = TwoArrayConfiguration(8, 3)
        Dim Zone As String = Nothing
        Dim DM As DataManager = NewDataManager(Config, Zone)
        RunAcquisition(DM, Config, 170, PipeX:=1.5F, PipeY:=0.4F, KeepOpen:=True)
        Dim N, Id, NP As Integer, Ids() As Integer = Nothing, Dirs() As String = Nothing, Dir As String = Nothing
        Dim Ch() As Integer = Nothing, X() As Single = Nothing, Y() As Single = Nothing, D() As Single = Nothing, V() As Single = Nothing

        ' Live, as far as acquired: the points of the pipe across, sized for what is returned.
        Assert.True(DM.GetTargets(1.4F, 1.6F, N, Ids, Dirs, Ch, X, Y, D, V) >= 6)
        Assert.Equal(N, UBound(X))
        Assert.All(Dirs.Skip(1), Sub(S) Assert.Equal("T", S))

        ' The swath just written, right after EndACQ: a "T" target at the crossing's X, an "L" one at
        ' the middle of the three rows that show the other pipe, each at the pipe's depth within one
        ' detection layer (CScanMaxDepth / 4 layers = 0.5 m) and each point on its nearest channel.
        DM.EndACQ()
        Dim Found As New List(Of String)
        For T = 1 To DM.GetTargets(0, 10)
            DM.GetTargetOfIndex(T, Id, Dir, NP, Ch, X, Y, D, V)
            Found.Add(Dir)
            For I = 1 To NP
                If Dir = "T" Then Assert.InRange(X(I), 1.4F, 1.6F) Else Assert.Equal(0.4F, Y(I), 3)
                Assert.InRange(D(I) - If(Dir = "T", 0.6F, PipeYDepth), -0.5F, 0.5F)
                Assert.InRange(Config.GetChannel(Ch(I)).Ys - Y(I), -0.06F, 0.06F)
            Next
        Next
        Assert.Equal({"L", "T"}, Found.Distinct().OrderBy(Function(S) S))

        ' A swath with a pipe across only: "T" targets alone, the first at the mean depth of its band.
        RunAcquisition(DM, Config, 250, PipeX:=3.0F, PipeDepth:=0.4F)
        For T = DM.GetTargets(0, 10) To 1 Step -1
            DM.GetTargetOfIndex(T, Id, Dir, NP, Ch, X, Y, D, V)
            Assert.Equal("T", Dir)
        Next
        Assert.All(D.Skip(1), Sub(Z) Assert.InRange(Z, 0.35F, 0.45F))
    End Sub

End Class
