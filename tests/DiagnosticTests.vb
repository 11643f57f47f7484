Imports System.Reflection
Imports GPRConfigurationNET
Imports SystemConfiguratorNET

Public Class DiagnosticTests
    Private ReadOnly Green As Color = Color.FromArgb(20, 242, 58)

    ''' <summary>
    ''' The two arrays of TwoArrayConfiguration, the VV antenna moved to Ys -0.5: HH channels 1-4 at
    ''' Ys 0 to 0.3, VV channels 5-7 at Ys -0.3 to -0.5. Antenna pictures come from Images\Array.png.
    ''' </summary>
    Private Shared Function NewDiagnostic() As SystemDiagnostic
        Dim Config As GPR_System_Configuration = TwoArrayConfiguration(4, 3)
        Config.Antennas(1).Ys = -0.5
        For Each Antenna As GPR_SYSTEM_Antenna In Config.Antennas
            Antenna.Width = 0.3
            Antenna.Length = 0.3
        Next
        Config.SetGeometry()
        Dim Dir As String = Path.Combine(Path.GetTempPath(), "DiagnosticTests")
        Directory.CreateDirectory(Path.Combine(Dir, "Images"))
        Using Picture As New Bitmap(8, 8)
            Picture.Save(Path.Combine(Dir, "Images", "Array.png"))
        End Using
        Dim D As New SystemDiagnostic
        D.InitSystem(Dir, "", Config)
        D.View()
        Return D
    End Function

    Private Shared Function Find(ByVal Parent As Control, ByVal Name As String) As Control
        Return Parent.Controls.Find(Name, True)(0)
    End Function

    Private Shared Sub Raise(ByVal C As Control, ByVal EventName As String, ByVal X As Integer, ByVal Y As Integer)
        GetType(Control).GetMethod("On" & EventName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(C, {New MouseEventArgs(MouseButtons.Left, 1, X, Y, 0)})
    End Sub

    ''' <summary>
    ''' The drawing of the plan view (SystemView) or of the sweep plot (SweepView), or of another Part.
    ''' </summary>
    Private Shared Function Drawing(ByVal D As SystemDiagnostic, ByVal View As String, Optional ByVal Part As String = "PictureView") As Bitmap
        Dim C As Control = Find(Find(D.FormDiagnostic, View), Part)
        Dim B As New Bitmap(C.Width, C.Height)
        C.DrawToBitmap(B, New Rectangle(0, 0, C.Width, C.Height))
        Return B
    End Function

    ''' <summary>
    ''' Pixel of a channel track at Ys in the plan view's default window (3 m across, -Y to the right).
    ''' </summary>
    Private Shared Function Track(ByVal B As Bitmap, ByVal Ys As Single) As Color
        Return B.GetPixel(CInt((1.5 - Ys) * B.Width / 3), B.Height \ 10)
    End Function

    ''' <summary>
    ''' The first row of column X drawn in the colour.
    ''' </summary>
    Private Shared Function Row(ByVal B As Bitmap, ByVal X As Integer, ByVal C As Color) As Integer
        Return Enumerable.Range(0, B.Height).First(Function(Y) B.GetPixel(X, Y).ToArgb() = C.ToArgb())
    End Function

    ''' <summary>
    ''' Runs Action on the modal dialog that the next step opens; stopping the timer returned drops it.
    ''' </summary>
    Private Shared Function OnDialog(ByVal Action As Action(Of Form)) As Timer
        Dim T As New Timer With {.Interval = 50}
        AddHandler T.Tick, Sub()
                               Dim F As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(O) O.Modal)
                               If F IsNot Nothing Then T.Stop() : Action(F)
                           End Sub
        T.Start()
        Return T
    End Function

    <Fact>
    Public Sub DiagnosticWindowShowsPlanViewAndChannelDetails()
        ' No units set yet, as in a new process.
        GetType(SystemDiagnostic).Assembly.GetType("SystemConfiguratorNET.Utility").GetField("ConvXToNewStd").SetValue(Nothing, 0F)
        Dim D As SystemDiagnostic = NewDiagnostic()
        Assert.Equal("0.02", Find(D.FormDiagnostic, "LabelXcell").Text)
        D.SelectChannel(4)
        Assert.Equal("HH", Find(D.FormDiagnostic, "LabelPolarization").Text)
        Assert.Equal("4", Find(D.FormDiagnostic, "LabelTx").Text)
        Dim B As Bitmap = Drawing(D, "SystemView")
        Assert.Equal(Green.ToArgb(), Track(B, 0.3).ToArgb())
        Assert.Equal(Green.ToArgb(), Track(B, -0.4).ToArgb())
        ' The encoder, 0.2 m by 0.3 m at the origin, is outlined in light grey.
        Assert.Contains(Color.LightGray.ToArgb(), Enumerable.Range(0, B.Width).Select(Function(X) B.GetPixel(X, B.Height * 9 \ 20).ToArgb()))

        ' A double-click opens the graph settings; channels "Not visible" hides the tracks.
        OnDialog(Sub(F)
                     CType(Find(F, "ComboChannels"), ComboBox).SelectedIndex = 0
                     CType(Find(F, "CommandApply"), Button).PerformClick()
                 End Sub)
        Raise(Find(Find(D.FormDiagnostic, "SystemView"), "PictureView"), "MouseDoubleClick", 10, 10)
        Assert.Equal(Color.White.ToArgb(), Track(Drawing(D, "SystemView"), 0.3).ToArgb())
        Assert.True(D.FormDiagnostic.Enabled)
    End Sub

    <Fact>
    Public Sub SetErrorMarksFaultyAntennaAndChannel()
        Dim D As SystemDiagnostic = NewDiagnostic()
        D.SetError({False, True}, {0S, 1S, 0S}, {0S, 0S, 0S, 0S, 1S, 0S, 0S, 0S})
        Assert.Equal("Radar communication OK", Find(D.FormDiagnostic, "LabelRadarCommunication").Text)
        Assert.Equal("Failure on antenna:   1", Find(D.FormDiagnostic, "LabelAntennaConnection").Text)
        Assert.Equal("Failure on channels:   4", Find(D.FormDiagnostic, "LabelRadarSignal").Text)
        Assert.Equal("4", Find(D.FormDiagnostic, "ComboChannel").Text)
        Dim Light As Bitmap = CType(Find(D.FormDiagnostic, "PictureAntennaConnection"), PictureBox).Image
        Assert.True(Light.GetPixel(8, 8).R > 200 And Light.GetPixel(8, 8).G < 50)

        Dim B As Bitmap = Drawing(D, "SystemView")
        Assert.Equal(Color.Red.ToArgb(), Track(B, 0.3).ToArgb())
        Assert.Equal(Green.ToArgb(), Track(B, 0.2).ToArgb())
        ' Antenna 1's frame: its left edge at Ys 0.15, halfway up the window.
        Assert.Equal(Color.Red.ToArgb(), B.GetPixel(CInt(1.35 * B.Width / 3), B.Height \ 2).ToArgb())

        ' Every part OK again: the light turns green and the frame loses its red.
        D.SetError({False, True}, {0S, 0S, 0S}, New Short(7) {})
        Light = CType(Find(D.FormDiagnostic, "PictureAntennaConnection"), PictureBox).Image
        Assert.True(Light.GetPixel(8, 8).G > 150 And Light.GetPixel(8, 8).R < 50)
        B = Drawing(D, "SystemView")
        Assert.NotEqual(Color.Red.ToArgb(), B.GetPixel(CInt(1.35 * B.Width / 3), B.Height \ 2).ToArgb())
    End Sub

    <Fact>
    Public Sub AddSweepShowsSelectedChannelSweep()
        Dim D As SystemDiagnostic = NewDiagnostic()
        Dim J(256) As Short
        For i = 1 To 256
            J(i) = 16384
        Next
        ' 16384 counts are 5 V: a quarter down the -10..10 V axis.
        D.AddSweep(1, 0, 0, 0, J)
        Dim B As Bitmap = Drawing(D, "SweepView")
        Assert.InRange(Row(B, B.Width \ 2, Color.Red), B.Height \ 4 - 1, B.Height \ 4 + 1)

        ' "Show advanced" widens the window to hold the whole sweep view.
        CType(Find(D.FormDiagnostic, "CommandResize"), Button).PerformClick()
        Dim Sweep As Control = Find(D.FormDiagnostic, "SweepView")
        Assert.True(D.FormDiagnostic.ClientRectangle.Contains(Sweep.Bounds))
        Assert.All(Sweep.Controls.Cast(Of Control), Sub(C) Assert.True(Sweep.ClientRectangle.Contains(C.Bounds), C.Name))

        ' The Depth/Delay button names the axis shown, so its first click changes the axis.
        Dim Axis As Bitmap = Drawing(D, "SweepView", "PictureGrid")
        CType(Find(D.FormDiagnostic, "CommandXScale"), Button).PerformClick()
        Dim Changed As Bitmap = Drawing(D, "SweepView", "PictureGrid")
        Assert.Contains(Enumerable.Range(0, Axis.Height), Function(Y) Enumerable.Range(0, Axis.Width).Any(Function(X) Axis.GetPixel(X, Y) <> Changed.GetPixel(X, Y)))

        ' A double-click opens the axis settings; Y from -20 to 20 puts 5 V at 3/8.
        OnDialog(Sub(F)
                     Find(F, "TextYMin").Text = "-20"
                     Find(F, "TextYMax").Text = "20"
                     CType(Find(F, "CommandApply"), Button).PerformClick()
                 End Sub)
        Raise(Find(Find(D.FormDiagnostic, "SweepView"), "PictureView"), "MouseDoubleClick", 100, 100)
        B = Drawing(D, "SweepView")
        Assert.InRange(Row(B, B.Width \ 2, Color.Red), B.Height * 3 \ 8 - 1, B.Height * 3 \ 8 + 1)
        ' The dialog's numbers take a decimal point: "30,5" is refused, not stored as 30.
        OnDialog(Sub(F)
                     Find(F, "TextYMax").Text = "30,5"
                     Dim Message As Timer = OnDialog(Sub(M)
                                                         M.Close()
                                                         CType(Find(F, "CommandCancel"), Button).PerformClick()
                                                     End Sub)
                     CType(Find(F, "CommandApply"), Button).PerformClick()
                     Message.Stop()
                 End Sub)
        Raise(Find(Find(D.FormDiagnostic, "SweepView"), "PictureView"), "MouseDoubleClick", 100, 100)
        B = Drawing(D, "SweepView")
        Assert.InRange(Row(B, B.Width \ 2, Color.Red), B.Height * 3 \ 8 - 1, B.Height * 3 \ 8 + 1)

        ' Power of a faulty (unfiltered) channel: the mean of 25 and 0 V^2 is 11 dB on -80..20 dB.
        D.SetError({False, True}, {0S, 0S, 0S}, {0S, 1S, 0S, 0S, 0S, 0S, 0S, 0S})
        CType(Find(D.FormDiagnostic, "CommandPower"), Button).PerformClick()
        D.AddSweep(1, 0, 0, 0, J)
        D.AddSweep(1, 0, 0, 0, New Short(256) {})
        B = Drawing(D, "SweepView")
        Dim Expected As Integer = CInt((20 - 10 * Math.Log10(12.5)) / 100 * B.Height)
        Assert.InRange(Row(B, B.Width \ 2, Color.Red), Expected - 1, Expected + 1)
    End Sub

    <Fact>
    Public Sub StoreKeepsReferenceCurves()
        Dim D As SystemDiagnostic = NewDiagnostic()
        ' Store before any sweep keeps nothing; past nine curves the colours come round again.
        Dim Store As Button = CType(Find(D.FormDiagnostic, "CommandStore"), Button)
        Store.PerformClick()
        For i = 1 To 10
            D.AddSweep(1, 0, 0, 0, New Short(256) {})
            Store.PerformClick()
        Next
        D.AddSweep(1, 0, 0, 0, New Short(256) {})
        Dim B As Bitmap = Drawing(D, "SweepView")
        Assert.InRange(Row(B, B.Width \ 2, Color.Blue), B.Height \ 2 - 1, B.Height \ 2 + 1)
    End Sub

    <Fact>
    Public Sub SetValueReturnsTheEditedText()
        Dim T As Type = GetType(SystemDiagnostic).Assembly.GetType("SystemConfiguratorNET.FormSetValue")
        Dim Args() As Object = {"1"}
        OnDialog(Sub(F)
                     Find(F, "TextValue").Text = "2"
                     CType(Find(F, "CommandApply"), Button).PerformClick()
                 End Sub)
        Assert.True(T.GetMethod("View").Invoke(Activator.CreateInstance(T), Args))
        Assert.Equal("2", Args(0))
    End Sub

    <Fact>
    Public Sub GainCurveIsDrawnWhereClicked()
        Dim D As SystemDiagnostic = NewDiagnostic()
        CType(Find(D.FormDiagnostic, "CommandProcessed"), Button).PerformClick()
        D.AddSweep(1, 0, 0, 0, New Short(256) {})
        CType(Find(D.FormDiagnostic, "CommandAttenuation"), Button).PerformClick()
        Dim View As Control = Find(Find(D.FormDiagnostic, "SweepView"), "PictureView")
        Raise(View, "MouseUp", 60, 40)
        Raise(View, "MouseUp", 200, 120)
        Dim B As Bitmap = Drawing(D, "SweepView")
        Assert.InRange(Row(B, 130, Color.White), 79, 81)
    End Sub
End Class
