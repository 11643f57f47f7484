' Renders one device onto a configurator canvas by mapping its late-bound position and size from
' world units into pixels of the parent control. Init stores the device object, and each paint
' then calls Draw, or the ellipse-based DrawOld, with the parent size and the clip window. Draw
' either stretches a bitmap over the device footprint or, when no bitmap is held, falls back to a
' light-gray outline labelled by device type. The computed pixel bounds are kept in fields between
' calls, and Selected switches the outline to red.
Option Explicit On
Option Strict Off
Option Infer Off
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Math
Imports GPRConfigurationNET

Class DeviceDrawing

    ''' <summary>
    ''' When true, the filled style adds a red 3-pixel border and DrawOld uses a red 4-pixel pen.
    ''' </summary>
    Public Selected As Boolean

    ''' <summary>
    ''' Late-bound under Option Strict Off, so Width, Length, Xs, Ys, ObjectType, InitPicture and
    ''' Picture are resolved at run time, and a device lacking one fails only when it is drawn.
    ''' </summary>
    Private MyDevice As Object
    ''' <summary>
    ''' Pixel bounds from the most recent Draw; a style of 0 exits before they are recomputed, so
    ''' the previous values stay in place.
    ''' </summary>
    Private Width As Single
    Private Height As Single
    Private Left As Single
    Private Top As Single
    Private Right As Single
    Private Bottom As Single
    Private Pict1 As Bitmap

    ''' <summary>
    ''' Must run before Draw, which reads the stored device on every call.
    ''' </summary>
    Public Sub Init(ByVal Device As Object, ByVal pictureFileName As String)
        MyDevice = Device

        If Not String.IsNullOrEmpty(pictureFileName) And False Then
            If IO.File.Exists(pictureFileName) Then
                MyDevice.InitPicture(pictureFileName)
            End If
            Pict1 = Bitmap.FromFile(MyDevice.Picture)
        End If
    End Sub

    Public Sub Draw(ByVal e As PaintEventArgs, ByVal DrawingStyle As Integer, ByVal ParentWidth As Single, ByVal ParentHeight As Single, ByVal XClipMin As Single, ByVal XClipMax As Single, ByVal YClipMin As Single, ByVal YClipMax As Single)
        Dim FontSize As Integer = 8
        Dim MyPen1 As Pen = New Pen(Color.Black, 1)
        Dim MyPenRed As Pen = New Pen(Color.Red, 1)
        Dim MyPenBlue As Pen = New Pen(Color.Blue, 1)
        Dim MyHatchBrush As HatchBrush
        Dim fontString As Font = New Font("Times New Roman", FontSize, FontStyle.Regular)
        Dim frontCrossBrush As SolidBrush = New SolidBrush(Color.LightGray)
        Dim drawingFormat As StringFormat = New StringFormat
        Dim textDist As Single

        MyHatchBrush = New HatchBrush(HatchStyle.Cross, Color.White, Color.White)

        If DrawingStyle = 0 Then Exit Sub

        textDist = CSng(ParentWidth * 0.02 / (XClipMax - XClipMin) + 2)

        'True widht and height of the object drawing
        Width = ParentWidth * MyDevice.Width / (XClipMax - XClipMin) + 2
        ' Device width runs along the horizontal pixel axis and length along the vertical one,
        ' each scaled by its own clip range plus 2 pixels; e.g. ParentWidth 400, XClip -2..2 and
        ' Width 1 give 400*1/4+2 = 102.
        Height = ParentHeight * MyDevice.Length / (YClipMax - YClipMin) + 2
        'True upper corner coordinates of the object drawing
        Left = CSng((-MyDevice.Ys - MyDevice.Width / 2 - XClipMin) * ParentWidth / (XClipMax - XClipMin))
        ' World Ys is negated for the horizontal axis and Xs is measured down from YClipMax, so a
        ' larger Xs appears higher, and the device is centred on (Ys, Xs); e.g. Ys 0, Width 1 and
        ' XClipMin -2 give Left = (0-0.5+2)*400/4 = 150.
        Top = CSng((YClipMax - MyDevice.Xs - MyDevice.Length / 2) * ParentHeight / (YClipMax - YClipMin))
        'Lower right corner coordinates of the object drawing
        Right = Left + Width
        Bottom = Top + Height

        ' Without a loaded bitmap the filled style has no image to draw, so the schematic outline
        ' is used instead.
        If IsNothing(Pict1) Then DrawingStyle = DrawingStyleEnum.DrawDashed

        If DrawingStyle = DrawingStyleEnum.DrawFilled Then 'Real
            If Selected Then
                MyPen1 = New Pen(Color.Red, 3)
                e.Graphics.DrawImage(Pict1, Left, Top, Width, Height)
                e.Graphics.DrawRectangle(MyPen1, Left, Top, Width, Height)
            Else
                e.Graphics.DrawImage(Pict1, Left, Top, Width, Height)
            End If

        ElseIf DrawingStyle = DrawingStyleEnum.DrawDashed Then 'Schematic
            MyPen1 = New Pen(Color.LightGray, 1)
            e.Graphics.DrawRectangle(MyPen1, Left, Top, Width, Height)

            ' Only these two types get a label; any other type shows the bare rectangle.
            Select Case MyDevice.ObjectType
                Case "ENCODER"
                    e.Graphics.DrawString("Enc.", fontString, frontCrossBrush, Left, Top)
                Case "GPS"
                    e.Graphics.DrawString("GPS", fontString, frontCrossBrush, Left, Top)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Draws the device as an ellipse centred on its position instead of a footprint rectangle,
    ''' sized by device type rather than by the device dimensions.
    ''' </summary>
    Public Sub DrawOld(ByVal e As PaintEventArgs, ByVal DrawingStyle As Integer, ByVal ParentWidth As Single, ByVal ParentHeight As Single, ByVal XClipMin As Single, ByVal XClipMax As Single, ByVal YClipMin As Single, ByVal YClipMax As Single)
        Dim FontSize As Integer = 8
        Dim MyPen1 As Pen = New Pen(Color.Black, 1)
        Dim xRadius, yRadius As Single
        Dim fontString As Font = New Font("Times New Roman", FontSize, FontStyle.Regular)
        Dim drawingFormat As StringFormat = New StringFormat
        Dim MyHatchBrush As HatchBrush
        Dim x, y As Single
        MyHatchBrush = New HatchBrush(HatchStyle.Cross, Color.White, Color.White)

        Select Case DrawingStyle

            Case 0
                Exit Sub

            Case DrawingStyleEnum.DrawFilled
                If Selected Then
                    MyPen1 = New Pen(Color.Red, 4)
                Else
                    MyPen1 = New Pen(Color.Black, 2)
                End If
                ' Hatch fore and back colours are equal, so the brush fills solid; types other
                ' than these two keep the white brush.
                Select Case MyDevice.ObjectType
                    Case "ENCODER"
                        MyHatchBrush = New HatchBrush(HatchStyle.Cross, Color.LightGreen, Color.LightGreen)
                    Case "GPS"
                        MyHatchBrush = New HatchBrush(HatchStyle.Cross, Color.LightBlue, Color.LightBlue)
                End Select

            Case DrawingStyleEnum.DrawDashed
                If Selected Then
                    MyPen1 = New Pen(Color.Red, 4)
                Else
                    MyPen1 = New Pen(Color.LightGray, 1)
                End If

                MyHatchBrush = New HatchBrush(HatchStyle.Cross, Color.White, Color.White)
        End Select

        ' Both radii scale with the horizontal range only; e.g. ParentWidth 400 and XClip -2..2
        ' give an ENCODER circle of radius 400*0.05/4+2 = 7 and a GPS ellipse of radii 12 by 7.
        ' Other types leave both radii at 0.
        Select Case MyDevice.ObjectType
            Case "ENCODER"
                xRadius = CSng(ParentWidth * 0.05 / (XClipMax - XClipMin) + 2)
                yRadius = CSng(ParentWidth * 0.05 / (XClipMax - XClipMin) + 2)
            Case "GPS"
                xRadius = CSng(ParentWidth * 0.1 / (XClipMax - XClipMin) + 2)
                yRadius = CSng(ParentWidth * 0.05 / (XClipMax - XClipMin) + 2)
        End Select
        ' Subtracting the radii turns the centre into the top-left corner that FillEllipse and
        ' DrawEllipse expect.
        x = CSng((-MyDevice.Ys - XClipMin) * ParentWidth / (XClipMax - XClipMin) - xRadius)
        y = CSng((YClipMax - MyDevice.Xs) * ParentHeight / (YClipMax - YClipMin) - yRadius)
        ' Filling before outlining keeps the border on top of the fill.
        e.Graphics.FillEllipse(MyHatchBrush, x, y, 2 * xRadius, 2 * yRadius)
        e.Graphics.DrawEllipse(MyPen1, x, y, 2 * xRadius, 2 * yRadius)
        MyPen1.Dispose()
        fontString.Dispose()
        drawingFormat.Dispose()
        MyHatchBrush.Dispose()
    End Sub

End Class
