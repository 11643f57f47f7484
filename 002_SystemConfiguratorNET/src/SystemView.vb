' Shows an antenna system as a pannable, zoomable plan: DefineStructure turns the system's
' channels, antennas, encoder and optional GPS into drawing objects kept in three 1-based
' Collections, and the Select/Set methods change their flags. Painting the panel draws every
' object against the shared clip window (XClipMin..YClipMax), then axes and usage hints. The mouse
' handlers turn pixels into metres through that same window, pan it by dragging with the left
' button, and pass right-button and release positions to the owner form's CursorManager. Init must
' run before the mouse handlers that call the owner.
Imports GPRConfigurationNET

Friend Class SystemView
    Private MyAntennaSystem As AntennaSystem

    Private MyAntennaModules As New Collection
    Private MyChannelModules As New Collection
    Private MyDeviceModules As New Collection

    ''' <summary>
    ''' Axes and ticks are drawn only when this is 1.
    ''' </summary>
    Public DrawAxisStyle As Integer = 1
    Public AntennaDrawingStyle As Integer = DrawingStyleEnum.DrawFilled
    Public ChannelDrawingStyle As Integer = DrawingStyleEnum.DrawFilled
    Public DeviceDrawingStyle As Integer = DrawingStyleEnum.DrawFilled

    Public ApplicationType As String
    Public CommentOnSystemEnabled As Boolean = True
    ''' <summary>
    ''' Typed Object, so CursorManager is called late-bound and the owner must provide a method with
    ''' that name taking a command string and two coordinates.
    ''' </summary>
    Private MYOwnerForm As Object

    ''' <summary>
    ''' Set by a left press and cleared on release, double-click or zoom; only while it is set does
    ''' a left-button move pan the view.
    ''' </summary>
    Private EnabledMove As Boolean = False
    ''' <summary>
    ''' World coordinates of the left press, stored with swapped names: Y0 comes from the horizontal
    ''' pixel and X0 from the vertical one.
    ''' </summary>
    Private X0, Y0 As Single

    Private Sub SystemView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        PictureView.Width = Me.Width
        PictureView.Height = Me.Height
        PictureZoomOut.Top = 0
        PictureZoomIn.Top = PictureZoomOut.Top
        PictureZoomOut.Left = Me.Width - PictureZoomOut.Width
        ' Zoom buttons sit flush at the top right, with zoom-in one pixel to the left of zoom-out.
        PictureZoomIn.Left = PictureZoomOut.Left - PictureZoomOut.Width - 1
        ' Mono stacks the drawing panel over the controls in front of it until they are raised.
        LabelInfo.BringToFront()
        PictureZoomIn.BringToFront()
        PictureZoomOut.BringToFront()
        PictureArrow.BringToFront()
    End Sub
    Public Sub Init(ByVal MY_Owner_Form As Object)
        LabelInfo.Text = ""
        MYOwnerForm = MY_Owner_Form
    End Sub
    ''' <summary>
    ''' Rebuilds all drawing objects from scratch, so calling it again replaces rather than appends.
    ''' Channels, then antennas, then devices are added; the encoder is always device 1 and GPS
    ''' becomes device 2 only when GPSenabled.
    ''' </summary>
    Public Sub DefineStructure(ByVal AntennaSystem As AntennaSystem)

        MyAntennaModules.Clear()
        MyChannelModules.Clear()
        MyDeviceModules.Clear()
        MyAntennaSystem = AntennaSystem
        Dim i As Integer
        For i = 0 To MyAntennaSystem.Channels.Count - 1
            AddChannelModule(MyAntennaSystem.Channels(i))
        Next
        For i = 0 To MyAntennaSystem.Antennas.Count - 1
            AddAntennaModule(MyAntennaSystem.Antennas(i))
        Next
        AddDeviceModule(MyAntennaSystem.Encoder, ApplicationPath & "\Encoder.png")
        If MyAntennaSystem.GPSenabled Then AddDeviceModule(MyAntennaSystem.GPS, ApplicationPath & "\GPS.png")
    End Sub
    Private Sub AddDeviceModule(ByVal Device As Object, ByVal pictureFilename As String)
        Dim DeviceDraw As New DeviceDrawing
        DeviceDraw.Init(Device, pictureFilename)
        MyDeviceModules.Add(DeviceDraw)
    End Sub
    Private Sub AddAntennaModule(ByVal Antenna As GPR_SYSTEM_Antenna)
        Dim AntennaDraw As New AntennaDrawing
        AntennaDraw.Init(Antenna)
        MyAntennaModules.Add(AntennaDraw)
    End Sub
    Private Sub AddChannelModule(ByVal Channel As GPR_SYSTEM_Channel)
        Dim ChannelDraw As New ChannelDrawing
        ChannelDraw.Init(Channel)
        MyChannelModules.Add(ChannelDraw)
    End Sub
    ''' <summary>
    ''' Turns selection off on every antenna and back on for those whose Id matches, so an unmatched
    ''' Id leaves none selected.
    ''' </summary>
    Public Sub SelectAntenna(ByVal IdAntenna As Integer)
        For i = 1 To MyAntennaModules.Count
            MyAntennaModules(i).Selected = False
            If MyAntennaModules(i).Id = IdAntenna Then
                MyAntennaModules(i).Selected = True
            End If
        Next
    End Sub
    ''' <summary>
    ''' SelectedTx 0 means no transmitter is selected; only the antenna with the matching Id gets
    ''' IdTx.
    ''' </summary>
    Public Sub SelectTX(ByVal IdAntennaTx As Integer, ByVal IdTx As Integer)
        For i = 1 To MyAntennaModules.Count
            MyAntennaModules(i).SelectedTx = 0
            If MyAntennaModules(i).Id = IdAntennaTx Then
                MyAntennaModules(i).SelectedTx = IdTx
            End If
        Next
    End Sub
    Public Sub SelectRX(ByVal IdAntennaRX As Integer, ByVal IdRX As Integer)
        For i = 1 To MyAntennaModules.Count
            MyAntennaModules(i).SelectedRx = 0
            If MyAntennaModules(i).Id = IdAntennaRX Then
                MyAntennaModules(i).SelectedRx = IdRX
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same single-selection rule as SelectAntenna, applied to channels.
    ''' </summary>
    Public Sub SelectChannel(ByVal IdChannel As Integer)
        For i = 1 To MyChannelModules.Count
            MyChannelModules(i).Selected = False
            If MyChannelModules(i).Id = IdChannel Then
                MyChannelModules(i).Selected = True
            End If
        Next
    End Sub
    ''' <summary>
    ''' Unlike selection, other channels keep their current faulty state.
    ''' </summary>
    Public Sub SetChannelFaulty(ByVal IdChannel As Integer, ByVal Faulty As Boolean)
        For i = 1 To MyChannelModules.Count
            If MyChannelModules(i).Id = IdChannel Then
                MyChannelModules(i).Faulty = Faulty
            End If
        Next
    End Sub
    Public Sub SetAntennaFaulty(ByVal Id As Integer, ByVal Faulty As Boolean)
        For i = 1 To MyAntennaModules.Count
            If MyAntennaModules(i).Id = Id Then
                MyAntennaModules(i).Faulty = Faulty
            End If
        Next
    End Sub
    ''' <summary>
    ''' IdDevice is a 1-based position in the device list, not an Id match: 1 is the encoder, 2 is
    ''' GPS if present. Zero or less leaves all devices deselected.
    ''' </summary>
    Public Sub SelectDevice(ByVal IdDevice As Integer)
        For i = 1 To MyDeviceModules.Count
            MyDeviceModules(i).Selected = False
        Next
        If IdDevice > 0 Then MyDeviceModules(IdDevice).Selected = True
    End Sub
    ''' <summary>
    ''' Refresh makes PictureView raise its Paint event, which runs the private Draw overload.
    ''' </summary>
    Public Sub Draw()
        PictureView.Refresh()
    End Sub
    ''' <summary>
    ''' Maps the pixel to world space: with Width 400 and a clip of -2..2, e.X 100 gives -(0.25*4 -
    ''' 2) = 1; the horizontal result is negated and the vertical one counts down from YClipMax.
    ''' </summary>
    Private Sub PictureView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureView.MouseDown
        If e.Button.Equals(Windows.Forms.MouseButtons.Left) Then
            EnabledMove = True
            Y0 = -(e.X / Me.Width * (XClipMax - XClipMin) + XClipMin)
            X0 = YClipMax - e.Y / Me.Height * (YClipMax - YClipMin)
        End If
    End Sub
    Private Sub PictureView_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureView.MouseMove
        Static xOld As Single = -100000000.0!
        Static yOld As Single = -100000000.0!
        Dim deltaX As Single = (XClipMax - XClipMin) / 100
        Dim deltaY As Single = (YClipMax - YClipMin) / 100
        Dim y As Single
        Dim x As Single
        x = -(e.X / Me.Width * (XClipMax - XClipMin) + XClipMin)
        y = YClipMax - e.Y / Me.Height * (YClipMax - YClipMin)

        ' Shifting the clip by the distance from the press point makes the same pixel map back to
        ' Y0/X0. The grabbed world point therefore stays under the cursor for the whole drag.
        If e.Button.Equals(Windows.Forms.MouseButtons.Left) And EnabledMove Then
            x = -(e.X / Me.Width * (XClipMax - XClipMin) + XClipMin)
            y = YClipMax - e.Y / Me.Height * (YClipMax - YClipMin)
            deltaX = x - Y0
            deltaY = y - X0
            XClipMin = XClipMin + deltaX
            XClipMax = XClipMax + deltaX
            YClipMin = YClipMin - deltaY
            YClipMax = YClipMax - deltaY

            ' Keeps the shared view centre in step with the pan so that Zoom scales around what is
            ' on screen.
            Module1.X0 = (XClipMax + XClipMin) / 2
            Module1.Y0 = (YClipMax + YClipMin) / 2
            Draw()
            LabelInfo.Visible = False
        ElseIf e.Button.Equals(Windows.Forms.MouseButtons.Right) Then
            LabelInfo.Visible = False
            MYOwnerForm.CursorManager("MOVE_RIGHT", y, x)
        Else
            ' With no button pressed, the label tracks 2 px below and right of the cursor. It
            ' shows the vertical-derived value as X and the horizontal one as Y, matching the axis
            ' labels.
            LabelInfo.Visible = True
            LabelInfo.Text = "X: " & Utility.LimitedText(3, y) & "      Y: " & Utility.LimitedText(3, x)
            LabelInfo.Top = e.Y + 2
            LabelInfo.Left = e.X + 2
        End If
    End Sub
    Private Sub PictureView_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureView.MouseUp
        Dim y As Single
        Dim x As Single

        LabelInfo.Text = ""
        EnabledMove = False
        ' Release positions are reported in the same (vertical, horizontal) order as the moves.
        If e.Button.Equals(Windows.Forms.MouseButtons.Right) Then
            x = -(e.X / Me.Width * (XClipMax - XClipMin) + XClipMin)
            y = YClipMax - e.Y / Me.Height * (YClipMax - YClipMin)
            MYOwnerForm.CursorManager("UP_RIGHT", y, x)
        ElseIf e.Button.Equals(Windows.Forms.MouseButtons.Left) Then
            x = -(e.X / Me.Width * (XClipMax - XClipMin) + XClipMin)
            y = YClipMax - e.Y / Me.Height * (YClipMax - YClipMin)
            MYOwnerForm.CursorManager("UP_LEFT", y, x)
        End If
    End Sub
    Private Sub PictureView_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureView.MouseDoubleClick
        ' Redraws only when the settings dialog returns True.
        Dim f As New FormGraphSettings
        If f.View(AntennaDrawingStyle, DeviceDrawingStyle, ChannelDrawingStyle, MyChannelModules) Then
            Draw()
        End If
        f.Dispose()
        ' The double-click's own press set EnabledMove through MouseDown, so it is cleared here to
        ' stop a later move from panning.
        EnabledMove = False
    End Sub
    ''' <summary>
    ''' A positive Delta widens the window by 10 % (zoom out), otherwise it narrows it; for example
    ''' XWidth 10 around centre 0 becomes 11, giving a clip of -5.5..5.5. The window is re-centred
    ''' on Module1.X0/Y0.
    ''' </summary>
    Public Sub Zoom(ByVal Delta As Integer)
        LabelInfo.Text = ""
        EnabledMove = False
        If Delta > 0 Then
            XWidth = XWidth * 1.1
            YHeight = YHeight * 1.1
        Else
            XWidth = XWidth / 1.1
            YHeight = YHeight / 1.1
        End If
        XClipMin = Module1.X0 - XWidth / 2
        XClipMax = Module1.X0 + XWidth / 2
        YClipMin = Module1.Y0 - YHeight / 2
        YClipMax = Module1.Y0 + YHeight / 2
        Draw()
    End Sub

    ''' <summary>
    ''' Repainting the control forwards to the panel, whose Paint handler does the actual drawing.
    ''' </summary>
    Private Sub SystemView_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        PictureView.Refresh()
    End Sub
    Private Sub PictureView_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureView.Paint
        Draw(e, True)
    End Sub
    ''' <summary>
    ''' Draw order sets stacking: antennas first, then channels over them, then devices on top.
    ''' Empty antenna and channel entries are skipped.
    ''' </summary>
    Private Sub Draw(ByVal e As System.Windows.Forms.PaintEventArgs, ByVal DrawEnabled As Boolean)
        Dim l As Single = 0.2
        Dim M As Single
        Dim p As New Pen(Color.Black, 2)
        Dim sFace As New Font("Times New Roman", 10, FontStyle.Regular)
        Dim sBrush As New SolidBrush(Color.Black)
        Dim sFormat As New StringFormat
        Dim x1, y1, y2, y3, y4 As Single
        Dim i As Integer

        For i = 1 To MyAntennaModules.Count
            If Not IsNothing(MyAntennaModules(i)) Then
                MyAntennaModules(i).Draw(e, AntennaDrawingStyle, Me.Width, Me.Height, XClipMin, XClipMax, YClipMin, YClipMax)
            End If
        Next
        For i = 1 To MyChannelModules.Count
            If Not IsNothing(MyChannelModules(i)) Then
                MyChannelModules(i).Draw(e, ChannelDrawingStyle, Me.Width, Me.Height, XClipMin, XClipMax, YClipMin, YClipMax)
            End If
        Next
        For i = 1 To MyDeviceModules.Count
            MyDeviceModules(i).Draw(e, DeviceDrawingStyle, Me.Width, Me.Height, XClipMin, XClipMax, YClipMin, YClipMax)
        Next
        ' y4 is the pixel row of vertical world 0 and y2 the column of horizontal world 0. The
        ' horizontal axis runs from -LeftAxis through 0 to LeftAxis, with an arrowhead and "Y (m)"
        ' at the LeftAxis end.
        If DrawAxisStyle = 1 Then
            y2 = (-XClipMin) * Me.Width / (XClipMax - XClipMin)
            y4 = YClipMax * Me.Height / (YClipMax - YClipMin)
            y3 = y4
            y1 = (-LeftAxis - XClipMin) * Me.Width / (XClipMax - XClipMin)
            x1 = (LeftAxis - XClipMin) * Me.Width / (XClipMax - XClipMin)
            e.Graphics.DrawLine(p, y1, y4, y2, y3)
            e.Graphics.DrawLine(p, x1, y4, y2, y3)
            e.Graphics.DrawLine(p, x1 + 10, y4 - 4, x1, y4)
            e.Graphics.DrawLine(p, x1 + 10, y4 + 4, x1, y4)
            e.Graphics.DrawLine(p, x1 + 10, y4 + 4, x1 + 10, y4 - 4)
            e.Graphics.DrawString("Y (m)", sFace, sBrush, (x1 + 10), y4 + 10)
            M = 0
            y4 = YClipMax * Me.Height / (YClipMax - YClipMin) + 4
            y3 = y4 - 8
            ' Ticks go at M and -M every 0.2 m, 8 px tall, while M stays above LeftAxis; if
            ' LeftAxis is zero or positive, no ticks are drawn.
            Do While M > LeftAxis
                x1 = (M - XClipMin) * Me.Width / (XClipMax - XClipMin)
                y1 = (-M - XClipMin) * Me.Width / (XClipMax - XClipMin)
                e.Graphics.DrawLine(p, x1, y4, x1, y3)
                e.Graphics.DrawLine(p, y1, y4, y1, y3)

                M = M - l
            Loop
            x1 = -XClipMin * Me.Width / (XClipMax - XClipMin)
            y2 = x1
            ' The vertical axis runs through horizontal 0 from -TopAxis to TopAxis, with the
            ' arrowhead and "X (m)" at the TopAxis row.
            y4 = (YClipMax - TopAxis) * Me.Height / (YClipMax - YClipMin)
            y3 = YClipMax * Me.Height / (YClipMax - YClipMin)
            y1 = (YClipMax + TopAxis) * Me.Height / (YClipMax - YClipMin)
            e.Graphics.DrawLine(p, x1, y1, y2, y3)
            e.Graphics.DrawLine(p, x1, y4, y2, y3)
            e.Graphics.DrawLine(p, x1 - 4, y4 + 10, x1, y4)
            e.Graphics.DrawLine(p, x1 + 4, y4 + 10, x1, y4)
            e.Graphics.DrawLine(p, x1 + 4, y4 + 10, x1 - 4, y4 + 10)
            e.Graphics.DrawString("X (m)", sFace, sBrush, (x1 - 50), y4)
            M = 0
            x1 = -XClipMin * Me.Width / (XClipMax - XClipMin) - 4
            y2 = x1 + 8
            ' Ticks every 0.2 m while M is below TopAxis: with TopAxis 0.5, M takes 0, 0.2 and
            ' 0.4, and the pair at 0 overlaps.
            Do While M < TopAxis
                y4 = (YClipMax - M) * Me.Height / (YClipMax - YClipMin)
                y1 = (YClipMax + M) * Me.Height / (YClipMax - YClipMin)
                e.Graphics.DrawLine(p, x1, y4, y2, y4)
                e.Graphics.DrawLine(p, x1, y1, y2, y1)
                M = M + l
            Loop
        End If
        ' The arrow picture is pinned to the right edge at mid-height on every paint, so it
        ' follows resizes.
        PictureArrow.Left = Me.Width - 1.2 * PictureArrow.Width
        PictureArrow.Top = Me.Height / 2 - PictureArrow.Height
        ' Hint lines depend on ApplicationType; any other value draws no hint. In CHANNELS mode a
        ' circle marks TX and a square marks RX.
        If CommentOnSystemEnabled Then
            Select Case ApplicationType
                Case "ANTENNAS"
                    e.Graphics.DrawString(Translate("Insert antenna – RMB"), sFace, sBrush, 5, 4)
                    e.Graphics.DrawString(Translate("Select antenna – LMB"), sFace, sBrush, 5, 18)
                    e.Graphics.DrawString(Translate("Drag antenna – RMB"), sFace, sBrush, 5, 32)
                Case "DEVICES"
                    e.Graphics.DrawString(Translate("Select device – LMB"), sFace, sBrush, 5, 4)
                    e.Graphics.DrawString(Translate("Drag device – RMB"), sFace, sBrush, 5, 18)
                Case "CHANNELS"
                    e.Graphics.DrawEllipse(p, 5, 4, 12, 12)
                    e.Graphics.DrawString(Translate("TX"), sFace, sBrush, 20, 4)
                    e.Graphics.DrawRectangle(p, 60, 4, 12, 12)
                    e.Graphics.DrawString(Translate("RX"), sFace, sBrush, 75, 4)
                    e.Graphics.DrawString(Translate("TX/RX selection – RMB"), sFace, sBrush, 5, 18)
            End Select
        End If
        ' The pen, font, brush and format are created on each paint and released here.
        p.Dispose()
        sFace.Dispose()
        sBrush.Dispose()
        sFormat.Dispose()
    End Sub
    ''' <summary>
    ''' The zoom-in button narrows the window through a negative Delta, and zoom-out widens it.
    ''' </summary>
    Private Sub PictureZoomIn_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureZoomIn.MouseUp
        Zoom(-1)
    End Sub
    Private Sub PictureZoomOut_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureZoomOut.MouseUp
        Zoom(1)
    End Sub

End Class
