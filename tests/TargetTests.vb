Imports GPRConfigurationNET
Imports DataManagerNET

Public Class TargetTests

    <Fact>
    Public Sub TargetsOfTheDetectionCScan()
        ' TrackTPipes keeps a transverse target only with more than 5 points: 8 HH channels.
        Dim Config As GPR_System_Configuration = TwoArrayConfiguration(8, 3)
        Dim Zone As String = Nothing
        Dim DM As DataManager = NewDataManager(Config, Zone)
        Dim IdSwath As Integer = RunAcquisition(DM, Config, 150, PipeX:=1.5F, PipeY:=0.3F, KeepOpen:=True)
        Dim N, Id, NP As Integer, Ids() As Integer = Nothing, Dirs() As String = Nothing, Dir As String = Nothing
        Dim Ch() As Integer = Nothing, X() As Single = Nothing, Y() As Single = Nothing, D() As Single = Nothing, V() As Single = Nothing

        ' Live, as far as acquired: the points of the pipe across, sized for what is returned.
        Assert.True(DM.GetTargets(1.4F, 1.6F, N, Ids, Dirs, Ch, X, Y, D, V) >= 6)
        Assert.Equal(N, UBound(X))
        Assert.All(Dirs.Skip(1), Sub(S) Assert.Equal("T", S))

        DM.EndACQ()
        DM.SelectSwath(IdSwath)
        Assert.Equal(1, DM.GetTargets(0, 10))
        DM.GetTargetOfIndex(1, Id, Dir, NP, Ch, X, Y, D, V)
        Assert.Equal("T", Dir)
        Assert.True(NP >= 6)
        For I = 1 To NP
            Assert.InRange(X(I), 1.4F, 1.6F)
            ' One detection layer is CScanMaxDepth / 4 layers = 0.5 m.
            Assert.InRange(D(I), 0.6F - 0.5F, 0.6F + 0.5F)
        Next
    End Sub

End Class
