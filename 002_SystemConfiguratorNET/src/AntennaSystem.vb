' Draws each antenna of a GPR system configuration onto a Windows Forms paint surface.
' AntennaDrawing must be initialised from one GPR_SYSTEM_Antenna before Draw, because Draw reads
' the stored antenna. Draw maps the antenna's world coordinates into pixels of the parent control
' through the visible clip window. It paints either the antenna's picture with a border showing
' its state or, when no picture was loaded, a light-gray outline with markers for its transmitter
' and receiver elements. AntennaSystem walks its inherited Antennas list and passes each one the
' grid, paint arguments and picture box.
Imports System.Drawing.Drawing2D
Imports GPRConfigurationNET
Class AntennaDrawing
    Dim MyAntenna As GPR_SYSTEM_Antenna
    Public Id As Integer
    Public Selected As Boolean
    Public Faulty As Boolean = False
    ''' <summary>
    ''' One-based index into MyTx of the marker outlined in red. The default 0 matches no element,
    ''' so no marker is highlighted.
    ''' </summary>
    Public SelectedTx As Integer = 0
    Public SelectedRx As Integer = 0

    Private Width As Single
    Private Height As Single
    Private Left As Single
    Private Top As Single
    Private Right As Single
    Private Bottom As Single
    Private Pict1 As Bitmap

    Public Sub Init(Antenna As GPR_SYSTEM_Antenna)
        Id = Antenna.Id
        MyAntenna = Antenna
        ' The picture file is named after the antenna type. If the file does not exist, Pict1
        ' stays Nothing and Draw falls back to the dashed outline.
        Dim path = ConfigurationImagePath & MyAntenna.Type & ".png"
        If (Not String.IsNullOrEmpty(path)) And My.Computer.FileSystem.FileExists(path) Then
            Pict1 = Image.FromFile(path)
        End If

    End Sub
    Public Sub Draw(e As System.Windows.Forms.PaintEventArgs, DrawingStyle As Integer, ByVal ParentWidth As Single, ByVal ParentHeight As Single, XClipMin As Single, XClipMax As Single, YClipMin As Single, YClipMax As Single)
        Dim FontSize As Integer = 8
        Dim MyHatch As HatchBrush
        Dim MyPen As New Pen(Color.Black, 1)
        Dim MyPenRed As New Pen(Color.Red, 1)
        Dim MyPenBlue As New Pen(Color.Blue, 1)
        Dim MyFont As New Font("Times New Roman", FontSize, FontStyle.Regular)
        Dim MyTextFormat As New StringFormat
        Dim MyBrush As New SolidBrush(Color.Black)
        Dim SizeDot As Single
        MyHatch = New HatchBrush(HatchStyle.Cross, Color.White, Color.White)

        If DrawingStyle = 0 Then
            Exit Sub
        End If


        ' Marker half-size in pixels: 0.02 world units scaled to the horizontal clip range, plus 2
        ' pixels so markers stay visible when zoomed out. With ParentWidth 400 and clip -1..1 it
        ' is 400*0.02/2+2 = 6.
        SizeDot = ParentWidth * 0.02 / (XClipMax - XClipMin) + 2


        Width = ParentWidth * MyAntenna.Width / (XClipMax - XClipMin) + 2
        Height = ParentHeight * MyAntenna.Length / (YClipMax - YClipMin) + 2
        ' Screen axes are swapped relative to the antenna: horizontal pixels come from the negated
        ' Ys and vertical pixels from YClipMax minus Xs. Example: Ys 0.5, Width 0.2, clip -1..1
        ' and ParentWidth 400 give Left (-0.5-0.1+1)*200 = 80 and Width 42.
        Left = (-MyAntenna.Ys - MyAntenna.Width / 2 - XClipMin) * ParentWidth / (XClipMax - XClipMin)
        Top = (YClipMax - MyAntenna.Xs - MyAntenna.Length / 2) * ParentHeight / (YClipMax - YClipMin)
        Right = Left + Width
        Bottom = Top + Height

        If IsNothing(Pict1) Then
            DrawingStyle = DrawingStyleEnum.DrawDashed
        End If
        ' Faulty takes precedence over Selected; each frames the picture with a 3-pixel border,
        ' red or green.
        If DrawingStyle = DrawingStyleEnum.DrawFilled Then
            If Faulty Then
                MyPen = New Pen(Color.Red, 3)
                e.Graphics.DrawImage(Pict1, Left, Top, Width, Height)
                e.Graphics.DrawRectangle(MyPen, Left, Top, Width, Height)
            ElseIf Selected Then
                MyPen = New Pen(Color.FromArgb(20, 242, 58), 3)
                e.Graphics.DrawImage(Pict1, Left, Top, Width, Height)
                e.Graphics.DrawRectangle(MyPen, Left, Top, Width, Height)
            Else
                e.Graphics.DrawImage(Pict1, Left, Top, Width, Height)
            End If

        ElseIf DrawingStyle = DrawingStyleEnum.DrawDashed Then
            MyPen = New Pen(Color.LightGray, 1)
            e.Graphics.DrawRectangle(MyPen, Left, Top, Width, Height)
            ' Transmitters are drawn as hatched circles with a short bar through them. The loop
            ' runs from 1, so i can be compared directly with the one-based SelectedTx while MyTx
            ' is indexed from zero.
            For i = 1 To MyAntenna.MyTx.Count
                Dim XTxF, YTxF As Single
                XTxF = (-MyAntenna.MyTx(i - 1).Ys - XClipMin) * ParentWidth / (XClipMax - XClipMin)
                YTxF = (YClipMax - MyAntenna.MyTx(i - 1).Xs) * ParentHeight / (YClipMax - YClipMin)
                ' An orientation within 1 degree of 0 or 180 draws the bar horizontally, and any
                ' other angle draws it vertically. The bar is 4*SizeDot long and centred on the
                ' element.
                If Math.Abs(MyAntenna.MyTx(i - 1).Orientation - 0) < 1 Or Math.Abs(MyAntenna.MyTx(i - 1).Orientation - 180) < 1 Then
                    e.Graphics.DrawLine(MyPen, XTxF - 2 * SizeDot, YTxF, XTxF + 2 * SizeDot, YTxF)
                Else
                    e.Graphics.DrawLine(MyPen, XTxF, YTxF - 2 * SizeDot, XTxF, YTxF + 2 * SizeDot)
                End If
                ' Shifted back by SizeDot so the 2*SizeDot circle is centred on the element.
                XTxF = (-MyAntenna.MyTx(i - 1).Ys - XClipMin) * ParentWidth / (XClipMax - XClipMin) - SizeDot
                YTxF = (YClipMax - MyAntenna.MyTx(i - 1).Xs) * ParentHeight / (YClipMax - YClipMin) - SizeDot
                If DrawingStyle = DrawingStyleEnum.DrawFilled Then
                    MyHatch = New HatchBrush(HatchStyle.Cross, Color.Gold, Color.Gold)
                End If
                e.Graphics.FillEllipse(MyHatch, XTxF, YTxF, 2 * SizeDot, 2 * SizeDot)
                If i = SelectedTx Then
                    e.Graphics.DrawEllipse(MyPenRed, XTxF, YTxF, 2 * SizeDot, 2 * SizeDot)
                Else
                    e.Graphics.DrawEllipse(MyPen, XTxF, YTxF, 2 * SizeDot, 2 * SizeDot)
                End If
            Next

            ' Receivers follow the same layout but use squares, outlined in blue when selected.
            For i = 1 To MyAntenna.MyRx.Count
                Dim XRxF, YRxF As Single
                XRxF = (-MyAntenna.MyRx(i - 1).Ys - XClipMin) * ParentWidth / (XClipMax - XClipMin)
                YRxF = (YClipMax - MyAntenna.MyRx(i - 1).Xs) * ParentHeight / (YClipMax - YClipMin)
                If Math.Abs(MyAntenna.MyRx(i - 1).Orientation - 0) < 1 Or Math.Abs(MyAntenna.MyRx(i - 1).Orientation - 180) < 1 Then
                    e.Graphics.DrawLine(MyPen, XRxF - 2 * SizeDot, YRxF, XRxF + 2 * SizeDot, YRxF)
                Else
                    e.Graphics.DrawLine(MyPen, XRxF, YRxF - 2 * SizeDot, XRxF, YRxF + 2 * SizeDot)
                End If

                XRxF = (-MyAntenna.MyRx(i - 1).Ys - XClipMin) * ParentWidth / (XClipMax - XClipMin) - SizeDot
                YRxF = (YClipMax - MyAntenna.MyRx(i - 1).Xs) * ParentHeight / (YClipMax - YClipMin) - SizeDot
                e.Graphics.FillRectangle(MyHatch, XRxF, YRxF, 2 * SizeDot, 2 * SizeDot)
                If i = SelectedRx Then
                    e.Graphics.DrawRectangle(MyPenBlue, XRxF, YRxF, 2 * SizeDot, 2 * SizeDot)
                Else
                    e.Graphics.DrawRectangle(MyPen, XRxF, YRxF, 2 * SizeDot, 2 * SizeDot)
                End If
            Next
        End If

    End Sub
End Class

Public Class AntennaSystem
    Inherits GPR_System_Configuration
    Dim MyFileName As String = 0
    ''' <summary>
    ''' Antennas are drawn in list order, so later ones paint over earlier ones where they overlap.
    ''' </summary>
    Public Sub Draw(Grid As Grid, e As System.Windows.Forms.PaintEventArgs, Picture As PictureBox)
        For indAntenna = 1 To Antennas.Count
            Antennas(indAntenna - 1).Draw(Grid, e, Picture)
        Next
    End Sub
End Class
