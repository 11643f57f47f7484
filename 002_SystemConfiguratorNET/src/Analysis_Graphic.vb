Imports System.Drawing.Drawing2D

Enum eClipGridStyle
    None
    Dash
    Solid
End Enum

Enum XAxis
    YDELAY
    YDEPTH
End Enum

''' <summary>
''' Axes and grid of the sweep plot. The clip window fills the view area given by Resize: X grows to
''' the right from XClipMin and Y upwards from YClipMin.
''' </summary>
Class Analysis_Graphic_Grid
    Public XClipMin As Single = 0, XClipMax As Single = 100, XClipStep As Single = 10
    Public YClipMin As Single = -10, YClipMax As Single = 10, YClipStep As Single = 2
    Public GridStyle As eClipGridStyle = eClipGridStyle.Dash
    Public XAxisStyle As XAxis = XAxis.YDEPTH
    Public Ordinate As String = ""
    Private XMinDefault As Single = 0, XMaxDefault As Single = 100
    Private YMinDefault As Single = -10, YMaxDefault As Single = 10
    Private Left, Top As Single
    Private Width As Single = 1, Height As Single = 1

    Public Sub Init()
        GetDefault()
    End Sub

    ''' <summary>
    ''' Makes the window the default one and shows it, with ten grid steps on each axis.
    ''' </summary>
    Public Sub SetAxis(ByVal XMin As Single, ByVal XMax As Single, ByVal YMin As Single, ByVal YMax As Single)
        XMinDefault = XMin
        XMaxDefault = XMax
        YMinDefault = YMin
        YMaxDefault = YMax
        GetDefault()
    End Sub

    Public Sub GetDefault()
        XClipMin = XMinDefault
        XClipMax = XMaxDefault
        XClipStep = (XMaxDefault - XMinDefault) / 10
        YClipMin = YMinDefault
        YClipMax = YMaxDefault
        YClipStep = (YMaxDefault - YMinDefault) / 10
    End Sub

    ''' <summary>
    ''' Multiplies Value by Factor when Enlarge is True, otherwise divides it.
    ''' </summary>
    Public Sub ZoomScale(ByVal Enlarge As Boolean, ByVal Factor As Single, ByRef Value As Single)
        If Enlarge Then
            Value = Value * Factor
        Else
            Value = Value / Factor
        End If
    End Sub

    Public Sub Resize(ByVal ViewLeft As Single, ByVal ViewTop As Single, ByVal ViewWidth As Single, ByVal ViewHeight As Single)
        Left = ViewLeft
        Top = ViewTop
        Width = ViewWidth
        Height = ViewHeight
    End Sub

    ''' <summary>
    ''' Pixel of the view for a data value; SweepView's mouse handlers hold the inverse.
    ''' </summary>
    Public Function XMap(ByVal X As Single) As Single
        Return (X - XClipMin) * Width / (XClipMax - XClipMin)
    End Function

    Public Function YMap(ByVal Y As Single) As Single
        Return (YClipMax - Y) * Height / (YClipMax - YClipMin)
    End Function

    ''' <summary>
    ''' Multiples of the step inside the window; the step is doubled until lines lie 25 pixels apart.
    ''' </summary>
    Private Function Ticks(ByVal ClipMin As Single, ByVal ClipMax As Single, ByVal ClipStep As Single, ByVal Pixels As Single) As List(Of Single)
        Dim I As Integer
        Ticks = New List(Of Single)
        Do While ClipStep * Pixels < 25 * (ClipMax - ClipMin) And ClipStep < ClipMax - ClipMin
            ClipStep = ClipStep * 2
        Loop
        For I = Math.Ceiling(ClipMin / ClipStep) To Math.Floor(ClipMax / ClipStep)
            Ticks.Add(I * ClipStep)
        Next
    End Function

    Public Sub DrawOnView(ByVal e As PaintEventArgs)
        Dim GridPen As New Pen(Color.DimGray, 1)
        If GridStyle = eClipGridStyle.None Then Return
        If GridStyle = eClipGridStyle.Dash Then GridPen.DashStyle = DashStyle.Dash
        For Each X As Single In Ticks(XClipMin, XClipMax, XClipStep, Width)
            e.Graphics.DrawLine(GridPen, XMap(X), 0, XMap(X), Height)
        Next
        For Each Y As Single In Ticks(YClipMin, YClipMax, YClipStep, Height)
            e.Graphics.DrawLine(GridPen, 0, YMap(Y), Width, YMap(Y))
        Next
    End Sub

    ''' <summary>
    ''' Tick labels and titles around the view. Depth is the two-way delay at 1e8 m/s. The second Y
    ''' axis is the gain scale, from 80 dB at the top edge to -80 dB at the bottom.
    ''' </summary>
    Public Sub DrawGrid(ByVal e As PaintEventArgs, ByVal SecondYAxis As Boolean)
        Dim TextFont As New Font("Arial", 8)
        Dim Label As String
        For Each X As Single In Ticks(XClipMin, XClipMax, XClipStep, Width)
            If XAxisStyle = XAxis.YDEPTH Then Label = ConvDepthToNewSTND(2, X * 0.05) Else Label = LimitedText(1, X)
            e.Graphics.DrawString(Label, TextFont, Brushes.White, Left + XMap(X) - 8, Top + Height + 4)
        Next
        For Each Y As Single In Ticks(YClipMin, YClipMax, YClipStep, Height)
            e.Graphics.DrawString(LimitedText(3, Y), TextFont, Brushes.White, 2, Top + YMap(Y) - 6)
        Next
        If XAxisStyle = XAxis.YDEPTH Then Label = "Depth " & NEW_DEPTH_AXIS Else Label = "Delay [ns]"
        e.Graphics.DrawString(Label, TextFont, Brushes.White, Left + Width / 2 - 25, Top + Height + 24)
        e.Graphics.DrawString(Ordinate, TextFont, Brushes.White, 2, Top + Height + 24)
        If SecondYAxis Then
            For V As Integer = -80 To 80 Step 20
                e.Graphics.DrawString(CStr(V), TextFont, Brushes.Yellow, Left + Width + 4, Top + (80 - V) / 160 * Height - 6)
            Next
            e.Graphics.DrawString("Gain [dB]", TextFont, Brushes.Yellow, Left + Width - 20, Top + Height + 24)
        End If
    End Sub
End Class

''' <summary>
''' One curve of the sweep plot, with its 1-based samples X(1 To Camp), V(1 To Camp).
''' </summary>
Class Analysis_Graphic_Data
    Private Name As String
    Private MyColor As Color
    Private Camp As Integer
    Private X(), V() As Single

    Public Sub Init(ByVal DataName As String, ByVal DataColor As Color, ByVal NSamples As Integer, ByVal XData() As Single, ByVal VData() As Single)
        Name = DataName
        MyColor = DataColor
        Camp = NSamples
        X = XData
        V = VData
    End Sub

    Public Sub DrawGraphic(ByVal e As PaintEventArgs, ByVal Grid As Analysis_Graphic_Grid)
        Dim i As Integer
        Dim Points(Camp - 1) As PointF
        For i = 1 To Camp
            Points(i - 1) = New PointF(Grid.XMap(X(i)), Grid.YMap(V(i)))
        Next
        If Camp > 1 Then e.Graphics.DrawLines(New Pen(MyColor, 1), Points)
    End Sub

    Public Sub DrawInfo(ByVal e As PaintEventArgs, ByVal Xpos As Integer, ByVal Ypos As Integer)
        e.Graphics.DrawString(Name, New Font("Arial", 8), New SolidBrush(MyColor), Xpos, Ypos)
    End Sub
End Class

''' <summary>
''' A point of the gain/STC curve: X, Y in plot units and Value on the gain scale in dB.
''' </summary>
Class Point
    Public X, Y, Value As Single
End Class
