' Maps positions given relative to a polyline of vertices into X, Y, Z coordinates, where T is a
' distance along the line and L a sideways offset from it. Init or InitDefault loads the vertices
' and precomputes cumulative distances and segment directions, which every position call then
' reads through GetMarkerId. A trajectory is chosen either by SetNewGridTrajectory, or by
' DefineGrid followed by GetGridTrajectory; both set the direction, origin and sign that
' GetUtmPosition uses to turn a running abscissa into coordinates. Lengthwise trajectories run
' along an offset copy of the line whose corners are intersected and then rounded, and that copy
' is cached until the offset or the line changes.
Imports System.Math


Public Class LineZero
    ''' <summary>
    ''' Vertex count; the coordinate and direction arrays are used from index 1 to Camp, and index 0
    ''' is left unused.
    ''' </summary>
    Public Camp As Integer
    ''' <summary>
    ''' Only "T" selects the transverse path in GetUtmPosition; any other value is handled as
    ''' lengthwise.
    ''' </summary>
    Public CurrentDirection As String = "L"
    ''' <summary>
    ''' Origin of the current trajectory: the along-line distance (T) and the sideways offset (L)
    ''' that GetUtmPosition adds the running abscissa to.
    ''' </summary>
    Public CurrentTCoord0 As Single
    Public CurrentLCoord0 As Single
    ''' <summary>
    ''' Set by SetNewGridTrajectory; CoeffInv holds the matching sign used in the arithmetic.
    ''' </summary>
    Public CurrentInversion As Boolean = False

    Public X() As Double
    Public Y() As Double
    Public Z() As Double

    ''' <summary>
    ''' Xs(I) is the cumulative distance from vertex 1 to vertex I, with Xs(1) = 0. SinAlfa(I) and
    ''' CosAlfa(I) give the direction of the segment that ends at vertex I, and index 1 copies index
    ''' 2.
    ''' </summary>
    Private Xs() As Single
    Private SinAlfa() As Single
    Private CosAlfa() As Single
    ''' <summary>
    ''' Either +1 or -1; it multiplies the running abscissa, so an inverted trajectory runs
    ''' backwards from its origin.
    ''' </summary>
    Private CoeffInv As Single

    ''' <summary>
    ''' Grid built by DefineGrid: NScans lines stored from index 1, each with a direction "T" or "L"
    ''' and its fixed coordinate.
    ''' </summary>
    Private NScans As Integer
    Private Directions() As String
    Private RefCoord() As Single
    Private StreetLenght As Single
    Private StreetWidth As Single

    ''' <summary>
    ''' Forces GetUtmPositionL to rebuild its cached offset line on its first call after the line is
    ''' loaded.
    ''' </summary>
    Dim NewInit As Boolean = True

    Public Sub InitDefault()
        Camp = 2
        ReDim X(Camp), Y(Camp), Z(Camp)
        ReDim Xs(Camp), SinAlfa(Camp), CosAlfa(Camp)
        Dim I As Integer
        For I = 1 To Camp
            X(I) = 0
            Y(I) = 0
            Z(I) = 0
            Xs(I) = 0
            SinAlfa(I) = 0
            CosAlfa(I) = 1
        Next

        X(2) = 1000
        Xs(2) = 1000

        CoeffInv = 1
        NScans = 0

        ReDim Directions(NScans), RefCoord(NScans)
        NewInit = True
    End Sub

    ''' <summary>
    ''' Copies vertices 1 to N_Camp and derives cumulative distances and segment directions. At
    ''' least two vertices are needed, because vertex 1 borrows the direction of segment 2. Example:
    ''' (0,0,0), (10,0,0), (10,10,0) gives Xs = 0, 10, 20; vertex 2 gets cos 1, sin 0 and vertex 3
    ''' gets cos 0, sin 1.
    ''' </summary>
    Public Sub Init(ByVal N_Camp As Integer, ByVal Xp() As Double, ByVal Yp() As Double, ByVal Zp() As Double)
        Dim I As Integer
        Dim D As Double
        Camp = N_Camp

        ReDim X(Camp), Y(Camp), Z(Camp)
        For I = 1 To N_Camp
            X(I) = Xp(I)
            Y(I) = Yp(I)
            Z(I) = Zp(I)
        Next
        ReDim Xs(Camp), SinAlfa(Camp), CosAlfa(Camp)
        For I = 1 To Camp
            If I > 1 Then

                ' The segment length includes the Z difference, so Xs is a 3D path length.
                D = Sqrt((X(I) - X(I - 1)) ^ 2 + (Y(I) - Y(I - 1)) ^ 2 + (Z(I) - Z(I - 1)) ^ 2)

                Xs(I) = Xs(I - 1) + D
                ' The added 1e-9 keeps a repeated vertex (D = 0) from dividing by zero; that
                ' vertex's sine and cosine then become 0.
                SinAlfa(I) = (Y(I) - Y(I - 1)) / (D + 0.000000001)
                CosAlfa(I) = (X(I) - X(I - 1)) / (D + 0.000000001)
            End If
        Next
        ' No segment ends at vertex 1, so positions before the start of the line reuse the first
        ' segment's direction.
        CosAlfa(1) = CosAlfa(2)
        SinAlfa(1) = SinAlfa(2)
        CoeffInv = 1
        NewInit = True
    End Sub

    ''' <summary>
    ''' Xps is the running distance along the current trajectory, measured from its origin and
    ''' scaled by CoeffInv.
    ''' </summary>
    Public Sub GetUtmPosition(ByVal Xps As Single, ByRef Xh As Double, ByRef Yh As Double, ByRef Zh As Double)
        If CurrentDirection = "T" Then
            GetUtmPositionT(Xps, Xh, Yh, Zh)
        Else
            GetUtmPositionL(Xps, Xh, Yh, Zh)
        End If
    End Sub
    ''' <summary>
    ''' Transverse trajectory: the along-line position stays at CurrentTCoord0 and Xps moves the
    ''' sideways offset. The point is vertex Id moved back along its segment by Xs(Id) - T, then
    ''' moved sideways by L along the normal (-sin, cos), which is 90 degrees counterclockwise from
    ''' the segment direction. Z is taken from the vertex and is not interpolated.
    ''' </summary>
    Public Sub GetUtmPositionT(ByVal Xps As Single, ByRef Xh As Double, ByRef Yh As Double, ByRef Zh As Double)
        Dim Id As Integer = 1
        Dim L As Double
        Dim T As Double
        T = CurrentTCoord0
        L = CurrentLCoord0 + CoeffInv * Xps
        Id = GetMarkerId(T, Camp, Xs)
        T = T - Xs(Id)
        Xh = T * CosAlfa(Id) - L * SinAlfa(Id) + X(Id)
        Yh = T * SinAlfa(Id) + L * CosAlfa(Id) + Y(Id)
        Zh = Z(Id)
    End Sub

    ''' <summary>
    ''' Same mapping as GetUtmPositionT, but for an explicit T and L. Example on the line (0,0),
    ''' (10,0), (10,10): T = 4.8 and L = 1 pick Id 2, T becomes -5.2, and the result is (4.8, 1).
    ''' </summary>
    Private Sub GetUtmPositionStandard(ByVal T As Single, ByVal L As Single, ByRef Xh As Double, ByRef Yh As Double, ByRef Zh As Double)
        Dim Id As Integer = 1
        Id = GetMarkerId(T, Camp, Xs)
        T = T - Xs(Id)
        Xh = T * CosAlfa(Id) - L * SinAlfa(Id) + X(Id)
        Yh = T * SinAlfa(Id) + L * CosAlfa(Id) + Y(Id)
        Zh = Z(Id)
    End Sub

    ''' <summary>
    ''' Gives the point at distance T along the passed arrays, taken on the straight segment from
    ''' vertex Id-1 toward vertex Id; past the last vertex it extrapolates. When T lies before
    ''' Xs(1), Id is 1 and Xh, Yh are left as they came in.
    ''' </summary>
    Private Sub GetUtmPositionOnZeroLine(ByVal Camp As Integer, ByVal X() As Double, ByVal Y() As Double, ByVal Xs() As Single, ByVal T As Single, ByRef Xh As Double, ByRef Yh As Double)
        Dim Id As Integer = 1
        Id = GetMarkerId(T, Camp, Xs)
        If Id > 1 Then
            ExtrapolatePoint(X(Id - 1), Y(Id - 1), X(Id), Y(Id), T - Xs(Id - 1), Xh, Yh)
        End If
    End Sub

    ''' <summary>
    ''' Lengthwise trajectory: the whole line is offset sideways by CurrentLCoord0 and then walked.
    ''' The offset line is kept in Static locals, which VB.NET keeps per instance in an instance
    ''' method. It is rebuilt only when the offset moves by more than 0.01 or NewInit is set.
    ''' </summary>
    Public Sub GetUtmPositionL(ByVal Xps As Single, ByRef Xh As Double, ByRef Yh As Double, ByRef Zh As Double)
        Static Xmark_Street_L As Single = -1000  'Posizione lungo-strada dell'ultimo Street
        Static Camp_Street As Integer            'Numero di campioni dello Street
        Static XCamp_Street() As Double          'Array delle posizioni dei Canmpioni dello Street
        Static YCamp_Street() As Double
        Static XsCamp_Street() As Single
        Static SinAlfa_Street() As Single
        Static CosAlfa_Street() As Single

        Dim Id As Integer = 1
        Dim L As Double
        Dim T As Double

        If (Abs(CurrentLCoord0 - Xmark_Street_L) > 0.01) Or NewInit Then
            NewInit = False
            Camp_Street = Camp
            ReDim XCamp_Street(Camp_Street), YCamp_Street(Camp_Street), XsCamp_Street(Camp_Street)
            Xmark_Street_L = CurrentLCoord0

            'x Comodita, Calcolo il primo e l'ultimo campione in uno Street rettilineo (ignorando le roundedcorners):
            GetUtmPositionStandard(Xs(1), Xmark_Street_L, XCamp_Street(1), YCamp_Street(1), 0)
            GetUtmPositionStandard(Xs(Camp_Street), Xmark_Street_L, XCamp_Street(Camp_Street), YCamp_Street(Camp_Street), 0)

            Dim Xthis As Double
            Dim Ythis As Double
            Dim Xprev As Double
            Dim Yprev As Double
            Dim Xnext As Double
            Dim Ynext As Double
            Dim Xafter As Double
            Dim Yafter As Double

            Dim D As Double

            'x Calcolo tutti gli altri campioni interni:
            For Id = 2 To Camp_Street - 1
                ' For interior vertex Id, two points 0.4 apart around the midpoint of the incoming
                ' segment and two around the midpoint of the outgoing segment, all shifted by L,
                ' define the two offset edges. Their intersection is the offset corner. Example:
                ' the line (0,0), (10,0), (10,10) with L = 1 gives the edges y = 1 and x = 9, and
                ' the corner (9,1).
                GetUtmPositionStandard((Xs(Id) + Xs(Id - 1)) / 2 - 0.2, Xmark_Street_L, Xprev, Yprev, 0)
                GetUtmPositionStandard((Xs(Id) + Xs(Id - 1)) / 2 + 0.2, Xmark_Street_L, Xthis, Ythis, 0)
                GetUtmPositionStandard((Xs(Id) + Xs(Id + 1)) / 2 - 0.2, Xmark_Street_L, Xnext, Ynext, 0)
                GetUtmPositionStandard((Xs(Id) + Xs(Id + 1)) / 2 + 0.2, Xmark_Street_L, Xafter, Yafter, 0)
                IntersectionPoint(Xprev, Yprev, Xthis, Ythis, Xnext, Ynext, Xafter, Yafter, XCamp_Street(Id), YCamp_Street(Id))
            Next

            'x Calcolo l'Array vettorializzato delle posizioni sullo Street:
            For Id = 1 To Camp_Street
                If Id > 1 Then
                    D = Sqrt((XCamp_Street(Id) - XCamp_Street(Id - 1)) ^ 2 + (YCamp_Street(Id) - YCamp_Street(Id - 1)) ^ 2)
                    XsCamp_Street(Id) = XsCamp_Street(Id - 1) + D
                End If
            Next

            ' Replaces each interior corner with ten arc points. Camp_Street and the coordinate
            ' arrays become the longer polyline, so distances and directions are recomputed below.
            RoundedCorners(Camp_Street, XCamp_Street, YCamp_Street, XsCamp_Street)

            ReDim XsCamp_Street(Camp_Street), SinAlfa_Street(Camp_Street), CosAlfa_Street(Camp_Street)
            For Id = 1 To Camp_Street
                If Id > 1 Then
                    D = Sqrt((XCamp_Street(Id) - XCamp_Street(Id - 1)) ^ 2 + (YCamp_Street(Id) - YCamp_Street(Id - 1)) ^ 2)
                    XsCamp_Street(Id) = XsCamp_Street(Id - 1) + D
                    SinAlfa_Street(Id) = (YCamp_Street(Id) - YCamp_Street(Id - 1)) / (D + 0.000000001)
                    CosAlfa_Street(Id) = (XCamp_Street(Id) - XCamp_Street(Id - 1)) / (D + 0.000000001)
                End If
            Next
            CosAlfa_Street(1) = CosAlfa_Street(2)
            SinAlfa_Street(1) = SinAlfa_Street(2)
        End If

        Id = 1
        ' T is measured along the offset, rounded line, which is shorter on the inside of a bend;
        ' the example above is 18 long rather than 20 before rounding. The offset is already built
        ' into the line, so L is not applied and Z is 0.
        T = CurrentTCoord0 + CoeffInv * Xps
        L = CurrentLCoord0

        Id = GetMarkerId(T, Camp_Street, XsCamp_Street)
        T = T - XsCamp_Street(Id)
        Xh = T * CosAlfa_Street(Id) + XCamp_Street(Id)
        Yh = T * SinAlfa_Street(Id) + YCamp_Street(Id)
        Zh = 0
    End Sub

    ''' <summary>
    ''' Meeting point of the line through a1, a2 and the line through b1, b2, found as the fraction
    ''' Ma of the step from a1 to a2, so vertical lines need no care. Lines parallel to within 1e-4
    ''' in the cross product Qa of the two steps (each about 0.4 long) are taken as one straight
    ''' line, and the point halfway between a2 and b1 is returned.
    ''' </summary>
    Private Sub IntersectionPoint(ByVal Xa1 As Double, ByVal Ya1 As Double, ByVal Xa2 As Double, ByVal Ya2 As Double, _
                                  ByVal Xb1 As Double, ByVal Yb1 As Double, ByVal Xb2 As Double, ByVal Yb2 As Double, _
                                  ByRef X As Double, ByRef Y As Double)
        Dim Ma, Qa As Double
        Qa = (Xa2 - Xa1) * (Yb2 - Yb1) - (Ya2 - Ya1) * (Xb2 - Xb1)
        If Abs(Qa) > 0.0001 Then
            Ma = ((Xb1 - Xa1) * (Yb2 - Yb1) - (Yb1 - Ya1) * (Xb2 - Xb1)) / Qa
            X = Xa1 + Ma * (Xa2 - Xa1)
            Y = Ya1 + Ma * (Ya2 - Ya1)
        Else
            X = (Xa2 + Xb1) / 2
            Y = (Ya2 + Yb1) / 2
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the polyline keeping the first and last vertices and replacing each interior vertex
    ''' with ten points on an arc, so Camp becomes 10 * (Camp - 2) + 2. X and Y are read through
    ''' GetUtmPositionOnZeroLine, which requires Xs to hold their cumulative plane distances.
    ''' </summary>
    Private Sub RoundedCorners(ByRef Camp As Integer, ByRef X() As Double, ByRef Y() As Double, ByVal Xs() As Single)
        Dim V1 As Double
        Dim V2 As Double
        Dim Id As Integer
        Dim Id2 As Integer

        Dim Xa As Double
        Dim Ya As Double
        Dim Xb As Double
        Dim Yb As Double

        Dim Xt As Double
        Dim Yt As Double

        Dim Dab As Double
        Dim R As Single
        Dim Straight As Boolean

        Dim Xp As Double()
        Dim Yp As Double()

        Dim XPoly As New Collection
        Dim YPoly As New Collection
        Dim XCorner As Double
        Dim YCorner As Double

        XPoly.Add(X(1))
        YPoly.Add(Y(1))

        ReDim Xp(Camp * 10), Yp(Camp * 10)

        Dim Count As Integer = 0

        For Id = 2 To Camp - 1
            ' Takes points R = 1 before and after the corner, R less where the line starts or ends
            ' sooner. A shorter segment inside the line puts them in the neighbouring segment.
            R = Min(1, Min(Xs(Id) - Xs(1), Xs(Camp) - Xs(Id)))
            GetUtmPositionOnZeroLine(Camp, X, Y, Xs, Xs(Id) - R, Xa, Ya)
            GetUtmPositionOnZeroLine(Camp, X, Y, Xs, Xs(Id) + R, Xb, Yb)

            Xt = (Xa + Xb) / 2
            Yt = (Ya + Yb) / 2

            ' The arc centre lies 8 from the corner, on the side of the chord midpoint. A corner
            ' within 0.001 of the midpoint is straight, and its points stay on the chord.
            Straight = Sqrt((Xt - X(Id)) ^ 2 + (Yt - Y(Id)) ^ 2) < 0.001
            ' Example: the corner (9,1) between (0,1) and (9,10) with R = 1 gives A = (8,1), B =
            ' (9,2), a chord midpoint of (8.5,1.5), and a centre near (3.34, 6.66).
            ExtrapolatePoint(X(Id), Y(Id), Xt, Yt, 8, XCorner, YCorner)

            Dab = Sqrt((Xa - XCorner) ^ 2 + (Ya - YCorner) ^ 2)
            ' The radius is the centre's distance to B, which replaces the value on the line
            ' above. The arc therefore ends exactly at B, and it starts at A when R is equal on
            ' both sides.
            Dab = Sqrt((Xb - XCorner) ^ 2 + (Yb - YCorner) ^ 2)

            ' Id2 running from 9 down to 0 walks the chord from A (V1 = 1) to B (V1 = 0) in ten
            ' steps. Each chord point is pushed out from the centre to the radius, or kept on the
            ' chord for a straight corner.
            For Id2 = 9 To 0 Step -1
                Count = Count + 1
                V1 = Id2 / 9
                V2 = 1 - V1
                Xt = (V1 * Xa + V2 * Xb)
                Yt = (V1 * Ya + V2 * Yb)
                If Straight Then Xp(Count) = Xt : Yp(Count) = Yt Else ExtrapolatePoint(XCorner, YCorner, Xt, Yt, Dab, Xp(Count), Yp(Count))
                XPoly.Add(Xp(Count))
                YPoly.Add(Yp(Count))
            Next
        Next
        XPoly.Add(X(Camp))
        YPoly.Add(Y(Camp))

        ' Collections are 1-based, so their items map directly to indices 1 to Camp of the resized
        ' arrays.
        Camp = XPoly.Count()

        ReDim X(Camp), Y(Camp)
        For Id = 1 To Camp
            X(Id) = XPoly(Id)
            Y(Id) = YPoly(Id)
        Next
    End Sub

    ''' <summary>
    ''' Gives the point at distance R from A in the direction of B, lying beyond B when R exceeds
    ''' the length of AB. If A and B coincide, the length is zero and the result is not a finite
    ''' point. The factor t is a Single, so the step carries Single precision.
    ''' </summary>
    Private Sub ExtrapolatePoint(ByVal Xa As Double, ByVal Ya As Double, ByVal Xb As Double, ByVal Yb As Double, _
                                 ByVal R As Single, ByRef X As Double, ByRef Y As Double)
        Dim DX As Double
        Dim DY As Double
        Dim t As Single
        DX = Xb - Xa
        DY = Yb - Ya
        t = R / Sqrt(DX ^ 2 + DY ^ 2)
        X = Xa + DX * t
        Y = Ya + DY * t

    End Sub
    ''' <summary>
    ''' Returns the index of the vertex that ends the segment containing T, which is the vertex
    ''' callers measure back from. With Xs = 0, 10, 20, T = 5 returns 2 and T = 15 returns 3. A T
    ''' below Xs(1) returns 1 and one above Xs(Camp) returns Camp, so callers extrapolate along the
    ''' first or last segment. A T equal to Xs(I) with I &gt; 1 returns I.
    ''' </summary>
    Private Function GetMarkerId(ByVal T As Single, ByVal Camp As Integer, ByVal Xs() As Single) As Integer
        Dim Id As Integer = 1

        If T < Xs(1) Then
            Id = 1
        ElseIf T > Xs(Camp) Then
            Id = Camp
        Else
            Dim flag As Boolean
            flag = False
            Do While Not flag
                flag = (T >= Xs(Id)) And (T <= Xs(Id + 1))
                ' Id is advanced after the test, so the loop exits holding the segment's end
                ' index; Mod Camp wraps Camp back to 1.
                Id = Id Mod Camp + 1
            Loop
        End If
        GetMarkerId = Id
    End Function

    '********************************************************************************
    '          METODI PER RCS
    '********************************************************************************
    Public Function DefineGrid(ByVal Street_Lenght As Single, ByVal Street_Width As Single, ByVal TCoordStep As Single, ByVal LCoordStep As Single) As Integer
        Dim I As Integer = 0
        Dim Id As Integer
        Dim Nline_T As Integer
        Dim Nline_L As Integer

        StreetLenght = Street_Lenght
        StreetWidth = Street_Width

        Nline_T = StreetLenght / TCoordStep
        Nline_L = StreetWidth / LCoordStep
        ' The +2 counts the line at coordinate 0 in each direction.
        NScans = Nline_L + Nline_T + 2

        ReDim RefCoord(NScans), Directions(NScans)

        I = 0
        For Id = 0 To Nline_T
            I = I + 1
            RefCoord(I) = Id * TCoordStep
            Directions(I) = "T"
        Next

        For Id = 0 To Nline_L
            I = I + 1
            RefCoord(I) = Id * LCoordStep
            Directions(I) = "L"
        Next

        DefineGrid = I
    End Function

    ''' <summary>
    ''' Sets the state that GetUtmPosition reads: the direction, the origin and the inversion sign.
    ''' A new L origin makes GetUtmPositionL rebuild its offset line on its next call.
    ''' </summary>
    Public Sub SetNewGridTrajectory(ByVal Direction As String, ByVal InvertedDirection As Boolean, ByVal TCoord As Single, ByVal LCoord As Single)
        CurrentTCoord0 = TCoord
        CurrentLCoord0 = LCoord
        CurrentInversion = InvertedDirection
        CurrentDirection = UCase(Direction)
        If CurrentInversion Then
            CoeffInv = -1
        Else
            CoeffInv = 1
        End If
    End Sub

    ''' <summary>
    ''' Samples grid entry IdTrajectory, from 1 up to the count DefineGrid returned, into 1-based
    ''' arrays sized here. CoeffInv is not touched, so the inversion last set by
    ''' SetNewGridTrajectory still applies.
    ''' </summary>
    Public Sub GetGridTrajectory(ByVal IdTrajectory As Integer, ByRef Direction As String, ByRef NPoints As Integer, ByRef XUTM() As Double, ByRef YUTM() As Double, ByRef ZUTM() As Double)
        Dim Id As Integer
        Dim I As Integer
        Dim K As Long
        Dim Temp As Single
        Dim Traiettoria As Collection

        CurrentDirection = UCase(Directions(IdTrajectory))

        If Directions(IdTrajectory) = "T" Then
            Direction = "T"
            CurrentLCoord0 = 0
            CurrentTCoord0 = RefCoord(IdTrajectory)
            ' Places one point every 0.1 across the width with both edges included: a width of 2
            ' gives 21 points at offsets 0 to 2.
            NPoints = StreetWidth / 0.1F + 1
            ReDim XUTM(NPoints), YUTM(NPoints), ZUTM(NPoints)
            For Id = 1 To NPoints
                Temp = (Id - 1) * 0.1F
                GetUtmPosition(Temp, XUTM(Id), YUTM(Id), ZUTM(Id))
            Next
        Else
            Traiettoria = New Collection
            Direction = "L"
            CurrentTCoord0 = 0
            CurrentLCoord0 = RefCoord(IdTrajectory)
            Temp = 0
            I = 2
            ' Places points every 0.1 from 0 to StreetLenght. Each vertex distance Xs(I) that
            ' falls strictly inside the current 0.1 step also adds a pair of points 0.01 either
            ' side of it.
            Do While Temp <= StreetLenght
                Traiettoria.Add(Temp)
                If (I <= Camp) Then
                    If (Xs(I) > Temp) And (Xs(I) < (Temp + 0.1F)) Then
                        Traiettoria.Add(Xs(I) - 0.01)
                        Traiettoria.Add(Xs(I) + 0.01)
                        I = I + 1
                    End If
                End If
                ' Temp is recomputed as Id * 0.1 rather than summed, so rounding error does not
                ' build up over long lines; Id starts here at 0.
                Id = Id + 1 : Temp = Id * 0.1F
            Loop
            NPoints = Traiettoria.Count()
            ReDim XUTM(NPoints), YUTM(NPoints), ZUTM(NPoints)
            For Id = 1 To NPoints
                Temp = Traiettoria(Id)
                GetUtmPosition(Temp, XUTM(Id), YUTM(Id), ZUTM(Id))
            Next
        End If

        ' Rounds coordinates to thousandths through the Long conversion, which rounds to nearest:
        ' 123.45678 becomes 123457 and then 123.457.
        K = 1
        For Id = 1 To NPoints
            K = XUTM(Id) * 1000
            XUTM(Id) = K * 0.001
            K = YUTM(Id) * 1000
            YUTM(Id) = K * 0.001
        Next

    End Sub

    ''' <summary>
    ''' Loads LZ with a line on which the current trajectory has a sideways offset of zero. For a
    ''' transverse trajectory, LZ is a copy with the same settings. For a lengthwise one, LZ gets
    ''' the offset line sampled at both ends and 0.01 either side of each interior vertex distance,
    ''' which is 2 * (Camp - 2) + 2 points, and its L origin is set to 0.
    ''' </summary>
    Public Sub CreateSwathLineZero(ByVal LZ As LineZero)
        Dim Id As Integer
        Dim IdX As Integer

        Dim Coeff As Single

        Dim NCamp As Integer
        Dim XNew() As Double
        Dim YNew() As Double
        Dim ZNew() As Double

        LZ.InitDefault()
        If CurrentDirection = "T" Then
            LZ.Init(Camp, X, Y, Z)
            LZ.SetNewGridTrajectory(CurrentDirection, CurrentInversion, CurrentTCoord0, CurrentLCoord0)
        Else
            ' Inversion is suspended so that T = CurrentTCoord0 + (Xs(Id) - CurrentTCoord0) lands
            ' exactly on Xs(Id); the saved sign is restored at the end.
            Coeff = CoeffInv
            CoeffInv = 1
            NCamp = (Camp - 2) * 2 + 2
            ReDim XNew(NCamp), YNew(NCamp), ZNew(NCamp)

            GetUtmPosition(Xs(1) - CurrentTCoord0, XNew(1), YNew(1), ZNew(1))
            GetUtmPosition(Xs(Camp) - CurrentTCoord0, XNew(NCamp), YNew(NCamp), ZNew(NCamp))
            IdX = 1
            For Id = 2 To Camp - 1
                IdX = IdX + 1
                GetUtmPosition(Xs(Id) - 0.01 - CurrentTCoord0, XNew(IdX), YNew(IdX), ZNew(IdX))
                IdX = IdX + 1
                GetUtmPosition(Xs(Id) + 0.01 - CurrentTCoord0, XNew(IdX), YNew(IdX), ZNew(IdX))
            Next
            LZ.Init(NCamp, XNew, YNew, ZNew)
            LZ.SetNewGridTrajectory(CurrentDirection, CurrentInversion, CurrentTCoord0, 0)
            CoeffInv = Coeff
        End If
    End Sub
    ''' <summary>
    ''' Writes the vertex count, then X, Y, Z for each vertex in the order Init takes them, to
    ''' Zone.LineZero in the folder MyVar.ZonePath, replacing any earlier file. Nothing is written
    ''' when that path is empty.
    ''' </summary>
    Public Sub SaveOnFile()
        If MyVar.ZonePath <> "" Then
            Dim filepathname As String
            Dim Ifile As Integer
            Dim I As Integer

            filepathname = MyVar.ZonePath & "\Zone.LineZero"
            Ifile = FreeFile()
            FileOpen(Ifile, filepathname, OpenMode.Output)
            WriteLine(Ifile, Camp)
            For I = 1 To Camp
                WriteLine(Ifile, X(I), Y(I), Z(I))
            Next
            FileClose(Ifile)
        End If
    End Sub

End Class
