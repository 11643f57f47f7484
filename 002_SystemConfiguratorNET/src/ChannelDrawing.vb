' Draws one GPR channel as a small rectangle plus a vertical line, using the same world-to-pixel
' mapping as the antenna drawing. Init copies fields from a GPR_SYSTEM_Channel and picks the
' rectangle's footprint. Draw must follow Init because it reads the stored channel. The line shows
' the Faulty and Selected state, while the rectangle's look follows the drawing style.
Imports GPRConfigurationNET

Class ChannelDrawing
    Public Visible As Boolean = True
    Public Selected As Boolean = False
    Public Faulty As Boolean = False
    Public Id As Integer
    Public Freq_MHz As Integer
    Public Polarization As String
    Public IdChannel As Integer
    Dim MyChannel As GPR_SYSTEM_Channel

    Private Width As Single
    Private Height As Single
    Private Left As Single
    Private Top As Single
    Private Right As Single
    Private Bottom As Single
    Private SizeX As Single = 0.02
    Private SizeY As Single = 0.02

    Public Sub Init(Channel As GPR_SYSTEM_Channel)
        Id = Channel.Id
        MyChannel = Channel
        Freq_MHz = Channel.Freq_MHz
        Polarization = Channel.Polarization
        IdChannel = Channel.Id
        ' HH gets a wide, flat footprint of 0.05 by 0.01 world units. Any other polarization gets
        ' the tall 0.01 by 0.05 one.
        If Polarization = "HH" Then
            SizeX = 0.05
            SizeY = 0.01
        Else
            SizeX = 0.01
            SizeY = 0.05
        End If
    End Sub
    Public Sub Draw(e As System.Windows.Forms.PaintEventArgs, DrawingStyle As Integer, ByVal ParentWidth As Single, ByVal ParentHeight As Single, XClipMin As Single, XClipMax As Single, YClipMin As Single, YClipMax As Single)
        Dim FontSize As Integer = 8
        Dim MyHatch As System.Drawing.Drawing2D.HatchBrush
        Dim LineSize As Int16 = 1
        Dim MyPen As New Pen(Color.Black, LineSize)
        Dim MyFont As New Font("Times New Roman", FontSize, FontStyle.Regular)
        Dim MyTextFormat As New StringFormat
        Dim MyBrush As New SolidBrush(Color.Black)

        MyHatch = New System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.Cross, Color.Orange, Color.Orange)

        ' Hidden channels and style 0 draw nothing.
        If Not Visible Then
            Exit Sub
        End If

        If DrawingStyle = 0 Then
            Exit Sub
        ElseIf DrawingStyle = DrawingStyleEnum.DrawDashed Then
            MyPen = New Pen(Color.LightGray, 1)
            MyHatch = New System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.Cross, Color.White, Color.White)
        End If
        Width = ParentWidth * SizeX / (XClipMax - XClipMin) + 2
        Height = ParentHeight * SizeY / (YClipMax - YClipMin) + 2
        Left = (-MyChannel.Ys - SizeX / 2 - XClipMin) * ParentWidth / (XClipMax - XClipMin)
        Top = (YClipMax - MyChannel.Xs - SizeY / 2) * ParentHeight / (YClipMax - YClipMin)
        Right = Left + Width
        Bottom = Top + Height
        If DrawingStyle = DrawingStyleEnum.DrawFilled Then
            e.Graphics.FillRectangle(MyHatch, Left, Top, Width, Height)
        End If

        e.Graphics.DrawRectangle(MyPen, Left, Top, Width, Height)
        Width = ParentWidth * SizeX / (XClipMax - XClipMin) + 2
        Height = ParentHeight * SizeY / (YClipMax - YClipMin) + 2
        Dim X1, X2, Y1, Y2 As Single
        X1 = (-MyChannel.Ys - XClipMin) * ParentWidth / (XClipMax - XClipMin)
        X2 = X1
        ' The line spans twice the clip extent. With clip -1..1 and ParentHeight 400, Y1 is 400
        ' and Y2 is -400, so the line runs past both edges of the view.
        Y1 = 2 * YClipMax * ParentHeight / (YClipMax - YClipMin)
        Y2 = 2 * YClipMin * ParentHeight / (YClipMax - YClipMin)
        ' Selection thickens the line to 3 pixels. Red marks a faulty channel and green any other,
        ' whatever the drawing style.
        If Selected Then
            LineSize = 3
        Else
            LineSize = 1
        End If
        If Faulty Then
            MyPen = New Pen(Color.Red, LineSize)
        Else
            MyPen = New Pen(Color.FromArgb(20, 242, 58), LineSize)
        End If
        e.Graphics.DrawLine(MyPen, X1, Y1, X2, Y2)
    End Sub
End Class
