''' <summary>
''' Plots sample sweeps against a time axis scaled by 1e9, together with stored curves and a legend,
''' in one of three modes kept in the shared diagnostic object's InputDataType: "RAW", "PRO" or
''' "POW". Init must run once before View, because Reset and View read that object. View builds the
''' X and V arrays, keeps a running mean in dB in power mode, multiplies by the gain curve C in
''' processed mode, then wraps the result in a new data object and repaints. The three picture boxes
''' paint the grid, the curves and the legend from this shared state. The attenuation button steps
''' through states named by its own text, and mouse drags and clicks pan and zoom the grid's clip
''' window.
''' </summary>
Class SweepView

    ''' <summary>
    ''' Stored curves, drawn under the newest one. Every mode button clears them.
    ''' </summary>
    Private DataCollection As New Collection
    Private MyColors As New Collection
    ''' <summary>
    ''' Newest sweep. It stays Nothing until View has run once.
    ''' </summary>
    Private NewData As Analysis_Graphic_Data
    Private Grid As New Analysis_Graphic_Grid
    ''' <summary>
    ''' True once View has set the axes for the current mode. While it is False the paint handlers
    ''' draw only borders, and the mode buttons set it back to False so the next View rebuilds the
    ''' axes.
    ''' </summary>
    Private FirstTime As Boolean = False
    ''' <summary>
    ''' Data coordinates of the pointer at mouse-down. X is negated in the same way as in MouseMove,
    ''' so the two values can be subtracted.
    ''' </summary>
    Private X0 As Single, Y0 As Single
    Private MyYTimeCell As Single
    Private MySystemDiagnostic As SystemDiagnostic
    ''' <summary>
    ''' Number of sweeps averaged so far in power mode. It restarts on a channel change, on Store,
    ''' on Clear and on any mode change.
    ''' </summary>
    Private CountPw As Integer = 0
    ''' <summary>
    ''' Breakpoints clicked while the button reads "End setting". Each holds the plot X and Y plus a
    ''' Value taken from the pixel height alone.
    ''' </summary>
    Private Attenuation_dB As New Collection
    Private AttenuationVisible As Boolean = False
    Private Gain_STC As Integer = 0
    Private SecondYAxis As Boolean = False
    Private CurrentCamp As Integer = 0
    ''' <summary>
    ''' X, V and C are indexed from 1 to Camp, and index 0 is left unused. C is filled only by the
    ''' attenuation button.
    ''' </summary>
    Private X() As Single
    Private V() As Single
    Private C() As Single

    Public AttenuationPen As New Pen(Color.White, 2)

    Public Sub New()

        ' This call is required by the  Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub Init(ByRef SystemDiagnostic As SystemDiagnostic)
        ' Turns off the framework's cross-thread check for all controls, so these controls can be
        ' touched from a thread other than the one that created them.
        Control.CheckForIllegalCrossThreadCalls = False
        ' A Static local is kept per instance, so only the first call sets things up. Later calls
        ' ignore their argument and keep the first diagnostic object.
        Static Loaded As Boolean = False
        If Loaded = False Then
            MySystemDiagnostic = SystemDiagnostic
            MyColors.Add(Color.Red)
            MyColors.Add(Color.Blue)
            MyColors.Add(Color.Green)
            MyColors.Add(Color.Orange)
            MyColors.Add(Color.Azure)
            MyColors.Add(Color.Violet)
            MyColors.Add(Color.Brown)
            MyColors.Add(Color.Pink)
            MyColors.Add(Color.Gold)
            Utility.InitUnits("M")
            Grid.Init()
            Loaded = True
            ' Reset reads MySystemDiagnostic, so it must come after the assignment above.
            Reset()
        End If
    End Sub

    ''' <summary>
    ''' Puts the view into raw mode, as CommandRaw_Click does, but without a repaint.
    ''' </summary>
    Private Sub Reset()
        CommandRaw.Enabled = False
        CommandProcessed.Enabled = True
        CommandPower.Enabled = True
        SecondYAxis = False
        CountPw = 0
        DataCollection.Clear()
        MySystemDiagnostic.InputDataType = "RAW"
        CommandAttenuation.Visible = False
        FirstTime = False
    End Sub

    ''' <summary>
    ''' Restores the attenuation button's starting label for the current mode and discards the
    ''' clicked points.
    ''' </summary>
    Private Sub StcDefaultButton()
        If MySystemDiagnostic.InputDataType = "POW" Then
            CommandAttenuation.Text = "STC"
            Attenuation_dB.Clear()
        Else
            CommandAttenuation.Text = "GAIN"
            Attenuation_dB.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Sweep is read from index 1 to Camp, so it needs Camp + 1 elements, and Camp must not exceed
    ''' 10000, the bound of the static Media buffer.
    ''' </summary>
    Public Sub View(ByVal ChannelId As Integer, ByVal Camp As Integer, ByVal YTimeCell As Single, ByVal Sweep() As Single)
        Dim i As Integer
        Static Media(10000) As Single
        Static Channel As Integer = 0

        ' Switching channel restarts the power average, so sweeps from two channels are never
        ' mixed.
        If ChannelId <> Channel Then
            CountPw = 0
        End If
        Channel = ChannelId

        MyYTimeCell = YTimeCell
        CurrentCamp = Camp
        ' Axes are set only on the first sweep after a reset or mode change. For example, Camp =
        ' 500 and YTimeCell = 2e-9 give an X range of 0 to 1000.
        If Not FirstTime Then
            PictureView.Parent = PictureGrid
            PictureView.Top = 10
            Grid.Init()
            If MySystemDiagnostic.InputDataType = "POW" Then
                Grid.SetAxis(0, Camp * YTimeCell * 1000000000.0, -80, 20)
                Grid.Ordinate = "Power [dB]"
            Else
                Grid.SetAxis(0, Camp * YTimeCell * 1000000000.0, -10, 10)
                Grid.Ordinate = "Ampl. [volt]"
            End If
            FirstTime = True
        End If
        ' ReDim discards the previous sweep. The first sample sits at X = 0.
        ReDim X(Camp), V(Camp)
        For i = 1 To Camp
            X(i) = (i - 1) * YTimeCell * 1000000000.0
            V(i) = Sweep(i)
        Next

        ' Keeps the running mean Media = (n-1)/n * Media + V/n. For example, samples of 4 and then
        ' 8 give 4, then 2 + 4 = 6. The mean is then converted to dB, and the tiny offset turns a
        ' zero mean into -160 dB instead of an infinite log.
        If MySystemDiagnostic.InputDataType = "POW" Then
            CountPw += 1
            If CountPw = 1 Then
                For i = 1 To Camp
                    Media(i) = V(i)
                Next
            Else
                For i = 1 To Camp
                    Media(i) = (CountPw - 1) * Media(i) / CountPw + V(i) / CountPw
                Next
            End If
            For i = 1 To Camp
                V(i) = 10 * Math.Log10(Media(i) + 0.0000000000000001)
            Next
        ElseIf MySystemDiagnostic.InputDataType = "PRO" And Attenuation_dB.Count > 0 And CommandAttenuation.Text <> "End setting" Then
            For i = 1 To Camp
                V(i) = V(i) * C(i)
            Next
        End If

        NewData = New Analysis_Graphic_Data

        ' Colours are picked by Count+1 from nine entries, taken in turn again past the ninth.
        NewData.Init("Ch." & CStr(ChannelId), MyColors(DataCollection.Count Mod MyColors.Count + 1), Camp, X, V)
        ' Draw repaints all three boxes, so the new curve and its legend row show at once.
        Draw()

    End Sub

    ''' <summary>
    ''' Converts each breakpoint's Y from dB attenuation to a linear factor 10^(-Y/20), so Y = 20
    ''' gives 0.1 and Y = 6 gives about 0.5. It then fills C(1..Camp) by LinearInterpolation at each
    ''' X(i). The static arrays allow at most 256 points, and breakpoints keep their click order.
    ''' </summary>
    Public Sub ComputeSTC(ByVal Attenuation_db As Collection, ByVal Camp As Integer, ByVal X() As Single, ByRef C As Single())

        Dim i As Integer, K As Integer
        Static ITDepth(256), Attenuazione(256) As Single
        Static Lin_Int_Error As Single = 0.0001
        Static Max_Attenuation_dB As Single

        K = Attenuation_db.Count
        Max_Attenuation_dB = 0
        For i = 1 To K
            ITDepth(i) = Attenuation_db.Item(i).X
            Attenuazione(i) = 10 ^ (-Attenuation_db.Item(i).Y / 20)
            Max_Attenuation_dB = Math.Max(Attenuazione(i), Max_Attenuation_dB)
        Next
        Lin_Int_Error = 0.00001
        For i = 1 To Camp
            C(i) = LinearInterpolation(K, ITDepth, Attenuazione, X(i))
        Next
    End Sub

    ''' <summary>
    ''' Like ComputeSTC, but it reads each point's Value with a positive exponent 10^(Value/20).
    ''' Value = 20 gives 10, 0 gives 1 and -6 gives about 0.5. In processed mode Value runs from 80
    ''' at the top of the view to -80 at the bottom.
    ''' </summary>
    Public Sub ComputeGAIN(ByVal Attenuation_db As Collection, ByVal Camp As Integer, ByVal X() As Single, ByRef C As Single())

        Dim i As Integer, K As Integer
        Static ITDepth(256), Attenuazione(256) As Single

        K = Attenuation_db.Count
        For i = 1 To K
            ITDepth(i) = Attenuation_db.Item(i).X
            Attenuazione(i) = 10 ^ (Attenuation_db.Item(i).Value / 20)
        Next
        For i = 1 To Camp
            C(i) = LinearInterpolation(K, ITDepth, Attenuazione, X(i))
        Next

    End Sub

    ''' <summary>
    ''' Also handles Load. The legend gets a fixed 60 px on the right and the grid box fills the
    ''' space between CommandVp and the legend. The view sits inside the grid box with 50 px on each
    ''' side, 10 px from the top and 60 px shorter. The top-row buttons are stacked leftward from
    ''' the legend's right edge.
    ''' </summary>
    Private Sub SweepView_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize, MyBase.Load
        Static Border As Integer = 50
        PictureLegend.Width = 60
        PictureGrid.Width = Width - CommandVp.Right - PictureLegend.Width
        PictureGrid.Left = CommandVp.Right
        PictureView.Left = Border
        PictureView.Width = PictureGrid.Width - PictureView.Left - Border
        PictureLegend.Left = PictureGrid.Right
        PictureGrid.Top = CommandStore.Bottom + 5
        PictureLegend.Top = PictureGrid.Top
        PictureGrid.Height = Height - PictureGrid.Top - CommandXp.Height - 5
        PictureView.Height = PictureGrid.Height - 60
        PictureView.Top = 10
        PictureLegend.Height = PictureGrid.Height
        CommandAttenuation.Left = PictureLegend.Right - CommandAttenuation.Width
        CommandXScale.Left = CommandAttenuation.Left - CommandXScale.Width - 2
        CommandClear.Left = CommandXScale.Left - CommandClear.Width - 2
        CommandStore.Left = CommandClear.Left - CommandStore.Width - 2
        CommandStore.Top = 2
        CommandClear.Top = CommandStore.Top
        CommandXScale.Top = CommandStore.Top
        CommandAttenuation.Top = CommandStore.Top
        CommandDefault.Top = PictureGrid.Bottom + 5
        CommandVm.Top = PictureGrid.Bottom - CommandVm.Height
        CommandVp.Top = CommandVm.Top - CommandVp.Height - 1
        CommandXm.Left = CommandDefault.Right + 1
        CommandXp.Left = CommandXm.Right + 1
        CommandXm.Top = CommandDefault.Top
        CommandXp.Top = CommandDefault.Top
        CommandRaw.Top = CommandDefault.Top
        CommandProcessed.Top = CommandDefault.Top
        CommandPower.Top = CommandDefault.Top
        CommandPower.Left = PictureLegend.Right - CommandPower.Width
        CommandProcessed.Left = CommandPower.Left - CommandProcessed.Width - 2
        CommandRaw.Left = CommandProcessed.Left - CommandRaw.Width - 2
        Grid.Init()
        ' The grid is given the view's rectangle with its top one pixel higher, after the Init
        ' call above.
        Grid.Resize(PictureView.Left, PictureView.Top - 1, PictureView.Width, PictureView.Height)
        Draw()
    End Sub

    ''' <summary>
    ''' Refresh repaints each box at once, in the order grid, view, legend.
    ''' </summary>
    Private Sub Draw()
        PictureGrid.Refresh()
        PictureView.Refresh()
        PictureLegend.Refresh()
    End Sub

    Private Sub PictureView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureView.MouseDown
        If CommandAttenuation.Text <> "End setting" Then
            If e.Button.Equals(MouseButtons.Left) Then
                ' Maps pixels to data. For example, a width of 400, a clip of 0 to 1000 and e.X =
                ' 100 give X0 = -250. Y counts down from YClipMax at the top.
                X0 = -(e.X / PictureView.Width * (Grid.XClipMax - Grid.XClipMin) + Grid.XClipMin)
                Y0 = Grid.YClipMax - e.Y / PictureView.Height * (Grid.YClipMax - Grid.YClipMin)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A left-drag shifts the whole clip window by the distance between the current pointer
    ''' position and the mouse-down point, both mapped in the current window. Because X is negated,
    ''' dragging right makes DX negative, so the window moves left and the curve follows the
    ''' pointer. The same holds on Y through the subtraction.
    ''' </summary>
    Private Sub PictureView_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureView.MouseMove
        Static X As Single = -100000000, V As Single = -100000000
        Dim DX As Single, DY As Single
        Dim XX As Single, VV As Single
        If CommandAttenuation.Text <> "End setting" Then
            If e.Button.Equals(MouseButtons.Left) Then
                XX = -(e.X / PictureView.Width * (Grid.XClipMax - Grid.XClipMin) + Grid.XClipMin)
                VV = Grid.YClipMax - e.Y / PictureView.Height * (Grid.YClipMax - Grid.YClipMin)
                DX = XX - X0
                DY = VV - Y0
                Grid.XClipMin = Grid.XClipMin + DX
                Grid.XClipMax = Grid.XClipMax + DX
                Grid.YClipMin = Grid.YClipMin - DY
                Grid.YClipMax = Grid.YClipMax - DY
                Draw()
            Else
                DX = (Grid.XClipMax - Grid.XClipMin) / 100
                DY = (Grid.YClipMax - Grid.YClipMin) / 100
                VV = -(e.X / PictureView.Width * (XClipMax - XClipMin) + XClipMin)
                XX = YClipMax - e.Y / PictureView.Height * (YClipMax - YClipMin)
            End If
        End If
    End Sub

    ''' <summary>
    ''' While the button reads "End setting", each release adds one breakpoint and shows the
    ''' attenuation line. Value depends only on the pixel row: with a height of 400 and e.Y = 100,
    ''' processed mode gives 80 - 40 = 40, and other modes give 20 - 25 = -5.
    ''' </summary>
    Private Sub PictureView_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureView.MouseUp
        Dim DX As Single, DY As Single
        Dim XX As Single, VV As Single

        If CommandAttenuation.Text = "End setting" Then
            AttenuationVisible = True
            Dim Punto As New Point
            Punto.X = Grid.XClipMin + (CSng(e.X) / PictureView.Width) * (Grid.XClipMax - Grid.XClipMin)
            Punto.Y = Grid.YClipMax - (CSng(e.Y) / PictureView.Height) * (Grid.YClipMax - Grid.YClipMin)
            If MySystemDiagnostic.InputDataType = "PRO" Then
                Punto.Value = 80 - (CSng(e.Y) / PictureView.Height) * 160
            Else
                Punto.Value = 20 - (CSng(e.Y) / PictureView.Height) * 100
            End If
            Attenuation_dB.Add(Punto)
            Draw()
            Return
        End If

        ' Shift-click zooms X about the window centre by one XClipStep on each side. With a clip
        ' of 0 to 1000 and a step of 100, a right click gives -100 to 1100 and a left click gives
        ' 100 to 900. Shift is checked before Alt.
        If My.Computer.Keyboard.ShiftKeyDown Then
            XX = (Grid.XClipMax + Grid.XClipMin) / 2
            DX = (Grid.XClipMax - Grid.XClipMin) / 2
            If e.Button.Equals(MouseButtons.Right) Then
                DX += Grid.XClipStep
            ElseIf e.Button.Equals(MouseButtons.Left) Then
                DX -= Grid.XClipStep
            End If
            Grid.XClipMin = XX - DX
            Grid.XClipMax = XX + DX
            Draw()
            Return
        End If

        ' Alt-click does the same on Y with YClipStep.
        If My.Computer.Keyboard.AltKeyDown Then
            VV = (Grid.YClipMax + Grid.YClipMin) / 2
            DY = (Grid.YClipMax - Grid.YClipMin) / 2
            If e.Button.Equals(MouseButtons.Right) Then
                DY += Grid.YClipStep
            ElseIf e.Button.Equals(MouseButtons.Left) Then
                DY -= Grid.YClipStep
            End If
            Grid.YClipMin = VV - DY
            Grid.YClipMax = VV + DY
            Draw()
            Return
        End If

    End Sub

    ''' <summary>
    ''' Opens the settings dialog on the grid and redraws only when the dialog's View returns True.
    ''' </summary>
    Private Sub PictureView_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureView.MouseDoubleClick
        Dim f As New FormSetAnalysisGraphic
        If f.View(Grid) Then
            Draw()
        End If
        f.Dispose()
    End Sub

    ''' <summary>
    ''' The border is drawn first so a blank view still shows a frame, and it is drawn again after
    ''' the grid so the grid cannot cover it. Stored curves are painted first and the newest curve
    ''' goes on top.
    ''' </summary>
    Private Sub PictureView_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureView.Paint
        Dim i As Integer
        Dim x1 As Single, y1 As Single, X2 As Single, y2 As Single

        Static Pen As New Pen(Color.DarkGray, 1.0F)
        e.Graphics.DrawRectangle(Pen, 0, 0, PictureView.Width - 1, PictureView.Height - 1)
        If Not FirstTime Then Return

        Grid.DrawOnView(e)
        e.Graphics.DrawRectangle(Pen, 0, 0, PictureView.Width - 1, PictureView.Height - 1)

        For i = 1 To DataCollection.Count
            DataCollection(i).DrawGraphic(e, Grid)
        Next

        NewData.DrawGraphic(e, Grid)

        ' Joins the breakpoints in click order using Y, so at least two points are needed for a
        ' segment.
        If AttenuationVisible = True Then
            For i = 2 To Attenuation_dB.Count
                x1 = Grid.XMap(Attenuation_dB.Item(i - 1).X)
                X2 = Grid.XMap(Attenuation_dB.Item(i).X)
                y1 = Grid.YMap(Attenuation_dB.Item(i - 1).Y)
                y2 = Grid.YMap(Attenuation_dB.Item(i).Y)
                e.Graphics.DrawLine(AttenuationPen, x1, y1, X2, y2)
            Next
        End If

    End Sub

    Private Sub PictureGrid_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureGrid.Paint
        Static Pen As New Pen(Color.DarkGray, 1.0F)
        e.Graphics.DrawRectangle(Pen, 0, 0, PictureGrid.Width - 1, PictureGrid.Height - 1)
        If Not FirstTime Then Return
        ' SecondYAxis is True only while gain points are being entered in processed mode.
        Grid.DrawGrid(e, SecondYAxis)
    End Sub

    Private Sub PictureLegend_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureLegend.Paint
        Dim i As Integer
        Static Xpos As Integer
        Static Ypos As Integer
        Static Pen As New Pen(Color.DarkGray, 1.0F)
        e.Graphics.DrawRectangle(Pen, 0, 0, PictureLegend.Width - 1, PictureLegend.Height - 1)
        If Not FirstTime Then Return
        Xpos = 10
        ' Legend rows are 12 px apart starting at 12, and the newest sweep takes the row below the
        ' stored ones.
        For i = 1 To DataCollection.Count
            Ypos = i * 12
            DataCollection(i).DrawInfo(e, Xpos, Ypos)
        Next
        Ypos = (DataCollection.Count + 1) * 12
        NewData.DrawInfo(e, Xpos, Ypos)
    End Sub

    Private Sub CommandStore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandStore.Click
        ' View creates a new object for each sweep, so the stored curve is not overwritten.
        ' Resetting CountPw starts a fresh average. Before the first sweep there is nothing to store.
        If NewData IsNot Nothing Then DataCollection.Add(NewData)
        CountPw = 0
        Draw()
    End Sub

    ''' <summary>
    ''' Resetting CountPw starts a fresh average along with the empty list.
    ''' </summary>
    Private Sub CommandClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandClear.Click
        DataCollection.Clear()
        CountPw = 0
        Draw()
    End Sub

    Private Sub CommandXScale_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandXScale.Click
        ' The label always names the style just selected.
        If CommandXScale.Text = "Depth" Then
            CommandXScale.Text = "Delay"
            Grid.XAxisStyle = XAxis.YDELAY
        Else
            CommandXScale.Text = "Depth"
            Grid.XAxisStyle = XAxis.YDEPTH
        End If
        Draw()
    End Sub

    ''' <summary>
    ''' Runs a three-state cycle keyed on the button text. From "End setting" it computes C and
    ''' moves to "Reset gain". From "Reset gain" it drops the points and restores the mode's label.
    ''' From GAIN or STC it starts point entry. The compute step uses CurrentCamp and X from the
    ''' last View call, so a sweep must have been shown first, and View applies C only in processed
    ''' mode.
    ''' </summary>
    Private Sub CommandAttenuation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandAttenuation.Click
        SecondYAxis = False
        If CommandAttenuation.Text = "End setting" Then
            AttenuationVisible = False
            CommandAttenuation.Text = "Reset gain"
            If MySystemDiagnostic.InputDataType = "PRO" Then
                ReDim C(CurrentCamp)
                ComputeGAIN(Attenuation_dB, CurrentCamp, X, C)
            Else
                ReDim C(CurrentCamp)
                ComputeSTC(Attenuation_dB, CurrentCamp, X, C)
            End If
        ElseIf CommandAttenuation.Text = "Reset gain" Then
            AttenuationVisible = False
            Attenuation_dB.Clear()
            StcDefaultButton()
        Else
            If MySystemDiagnostic.InputDataType = "PRO" Then
                SecondYAxis = True
                Draw()
            End If
            CommandAttenuation.Text = "End setting"
            Attenuation_dB.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Each mode button disables itself, clears the stored curves and the average, sets the mode
    ''' string and clears FirstTime so the next sweep rebuilds the axes.
    ''' </summary>
    Private Sub CommandRaw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandRaw.Click
        SecondYAxis = False
        CommandRaw.Enabled = False
        CommandProcessed.Enabled = True
        CommandPower.Enabled = True
        CountPw = 0
        DataCollection.Clear()
        MySystemDiagnostic.InputDataType = "RAW"
        CommandAttenuation.Visible = False
        FirstTime = False
        PictureGrid.Refresh()
        Draw()
    End Sub

    Private Sub CommandProcessed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandProcessed.Click
        SecondYAxis = False
        CommandRaw.Enabled = True
        CommandProcessed.Enabled = False
        CommandPower.Enabled = True
        CountPw = 0
        DataCollection.Clear()
        MySystemDiagnostic.InputDataType = "PRO"
        ' A computed gain ("Reset gain") survives the switch. Otherwise the label and points are
        ' reset for this mode.
        If CommandAttenuation.Text <> "Reset gain" Then
            CommandAttenuation.Text = "GAIN"
            Attenuation_dB.Clear()
        End If
        CommandAttenuation.Visible = True
        FirstTime = False
        PictureGrid.Refresh()
        Draw()
    End Sub

    Private Sub CommandPower_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandPower.Click
        SecondYAxis = False
        CommandRaw.Enabled = True
        CommandProcessed.Enabled = True
        CommandPower.Enabled = False
        CountPw = 0
        DataCollection.Clear()
        MySystemDiagnostic.InputDataType = "POW"
        ' Same rule as in processed mode, with the STC label.
        If CommandAttenuation.Text <> "Reset gain" Then
            CommandAttenuation.Text = "STC"
            Attenuation_dB.Clear()
        End If
        CommandAttenuation.Visible = True
        FirstTime = False
        PictureGrid.Refresh()
        Draw()
    End Sub

    Private Sub CommandVp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandVp.Click

        ' Power mode shifts the window up by 10 dB while the top is below 120. Other modes change
        ' the top through Grid.ZoomScale with step 5 and mirror the bottom, keeping the window
        ' symmetric about zero, up to a top of 100.
        If MySystemDiagnostic.InputDataType = "POW" Then
            If Grid.YClipMax < 120 Then
                Grid.YClipMax += 10
                Grid.YClipMin += 10
            End If
        Else
            If Grid.YClipMax < 100 Then
                Grid.ZoomScale(True, 5, Grid.YClipMax)
                Grid.YClipMin = -Grid.YClipMax
            End If
        End If
        Draw()
    End Sub

    Private Sub CommandVm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandVm.Click
        If MySystemDiagnostic.InputDataType = "POW" Then
            ' The mirror image of CommandVp, with limits of -80 in power mode and 0.04 otherwise.
            If Grid.YClipMax > -80 Then
                Grid.YClipMax -= 10
                Grid.YClipMin -= 10
            End If
        Else
            If Grid.YClipMax > 0.04 Then
                Grid.ZoomScale(False, 5, Grid.YClipMax)
                Grid.YClipMin = -Grid.YClipMax
            End If
        End If
        Draw()
    End Sub

    Private Sub CommandXm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandXm.Click
        ' XClipMax is kept above 2 here and below 500 in CommandXp, and nothing is redrawn when
        ' the limit blocks the change.
        If Grid.XClipMax > 2 Then
            Grid.ZoomScale(False, 2, Grid.XClipMax)
            Draw()
        End If
    End Sub

    Private Sub CommandXp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandXp.Click
        If Grid.XClipMax < 500 Then
            Grid.ZoomScale(True, 2, Grid.XClipMax)
            Draw()
        End If
    End Sub

    Private Sub CommandDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandDefault.Click
        ' Grid.GetDefault restores the grid's default window, then the view is redrawn.
        Grid.GetDefault()
        Draw()
    End Sub
End Class
