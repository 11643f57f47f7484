' Paints rounded rectangles from plain GDI+ arcs, lines, rectangles and ellipses.
' PaintRoundedRectangle builds a pen and a hatch brush whose two colours are equal, so the hatch
' fills solid, then fills before outlining so the border lies over the fill edge. Both helpers
' take the same box and corner diameter, and neither disposes the pen or brush passed to it.
Imports System.Drawing.Drawing2D
Imports System.Math
Module DrawUtility

    Public Sub PaintRoundedRectangle(ByVal objGraphics As Graphics, ByVal BorderWidth As Integer, ByVal BorderColor As Color, ByVal FillColor As Color, ByVal X1 As Single, ByVal Y1 As Single, ByVal Width As Single, ByVal Height As Single, ByVal Diameter As Single)

        Dim rectPen As Pen = New Pen(BorderColor, BorderWidth)

        Dim rectBrush = New HatchBrush(HatchStyle.Cross, FillColor, FillColor)

        FillRoundedRectangle(objGraphics, rectBrush, X1, Y1, Width, Height, Diameter)
        DrawRoundedRectangle(objGraphics, rectPen, X1, Y1, Width, Height, Diameter)
        rectPen.Dispose()
        rectBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Each corner is a quarter arc inside a diameter-sized square paired with one straight edge,
    ''' with angles going clockwise from 180 at top-left through 270, 0 and 90. Edges start and stop
    ''' at CInt(diameter/2), which rounds half to even: diameter 5 gives 2, so edge ends can miss
    ''' the arc ends by up to half a pixel.
    ''' </summary>
    Private Sub DrawRoundedRectangle(ByVal objGraphics As Graphics, ByVal MyPen As Pen, ByVal m_intxAxis As Single, _
         ByVal m_intyAxis As Single, ByVal m_intWidth As Single, ByVal m_intHeight As Single, ByVal m_diameter As Single)

        ' Create a rectangle (as place holder for circle/arc) drawing path
        ' for rounded rectangles

        Dim arcRect As RectangleF
        Dim rf As RectangleF = New RectangleF(m_intxAxis, m_intyAxis, m_intWidth, m_intHeight)
        ' Top line
        arcRect = New RectangleF(rf.Location, New SizeF(m_diameter, m_diameter))
        objGraphics.DrawArc(MyPen, arcRect, 180, 90)
        objGraphics.DrawLine(MyPen, m_intxAxis + CInt(m_diameter / 2), m_intyAxis, _
         m_intxAxis + m_intWidth - CInt(m_diameter / 2), m_intyAxis)

        ' Top right Arc and Right Line
        arcRect.X = rf.Right - m_diameter
        ' arcRect keeps its Y from the previous step, so changing X, then Y, then X walks it
        ' clockwise through the corners.
        objGraphics.DrawArc(MyPen, arcRect, 270, 90)
        objGraphics.DrawLine(MyPen, m_intxAxis + m_intWidth, _
         m_intyAxis + CInt(m_diameter / 2), m_intxAxis + m_intWidth, _
         m_intyAxis + m_intHeight - CInt(m_diameter / 2))

        ' Bottom right Arc and bottom Line
        arcRect.Y = rf.Bottom - m_diameter
        objGraphics.DrawArc(MyPen, arcRect, 0, 90)
        objGraphics.DrawLine(MyPen, m_intxAxis + CInt(m_diameter / 2), _
            m_intyAxis + m_intHeight, m_intxAxis + m_intWidth - _
            CInt(m_diameter / 2), m_intyAxis + m_intHeight)

        ' Bottom left Arc and left Line
        arcRect.X = rf.Left
        objGraphics.DrawArc(MyPen, arcRect, 90, 90)
        objGraphics.DrawLine(MyPen, m_intxAxis, m_intyAxis + _
         CInt(m_diameter / 2), m_intxAxis, m_intyAxis + m_intHeight - _
         CInt(m_diameter / 2))

    End Sub ' DrawRoundedRectangle

    ''' <summary>
    ''' Covers the shape with two overlapping bands forming a cross plus a circle in each corner;
    ''' e.g. a 100 by 60 box at (0,0) with diameter 20 gives a full-width band 40 high at y 10, a
    ''' full-height band 80 wide at x 10, and circles at (0,0), (80,0), (0,40) and (80,40).
    ''' </summary>
    Public Sub FillRoundedRectangle(ByVal objGraphics As Graphics, ByVal myBrush As Brush, ByVal x As Single, ByVal y As _
       Single, ByVal width As Single, ByVal height As Single, ByVal diameter As Single)

        ' Create a rectangle (as place holder for circle/arc) drawing path
        ' for rounded rectangles
        Dim rectOuterX = x + diameter / 2
        Dim rectOuterY = y + diameter / 2
        Dim rectOuterWidth = width - diameter
        Dim rectOuterHeight = height - diameter

        ' Fill rounded square
        objGraphics.FillRectangle(myBrush, x, rectOuterY, width, rectOuterHeight)
        objGraphics.FillRectangle(myBrush, rectOuterX, y, rectOuterWidth, height)
        objGraphics.FillEllipse(myBrush, x, y, diameter, diameter)
        objGraphics.FillEllipse(myBrush, x + width - diameter, y, diameter, diameter)
        objGraphics.FillEllipse(myBrush, x, y + height - diameter, diameter, diameter)
        objGraphics.FillEllipse(myBrush, x + width - diameter, y + height - diameter, diameter, diameter)

    End Sub ' FillRoundedRectangle

End Module
