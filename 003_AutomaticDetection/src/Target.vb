Class Target
    Public Id As Integer
    Public Direction As String
    Public Points As Collection
    Public X0 As Single
    Public Y0 As Single
    Public Length As Single

    Sub Init()
        Points = New Collection
        Length = 0
    End Sub

    Sub ComputeLength()
        Dim P1 As Point = Points(1)
        Dim P2 As Point = Points(Points.Count)
        Length = Math.Sqrt((P2.X - P1.X) ^ 2 + (P2.Y - P1.Y) ^ 2)
    End Sub

    'A point within 2 columns of the last point of the target continues it
    Function DoesItIncludeThisPoint(ByVal P As Point) As Boolean
        Dim LastPoint As Point = Points(Points.Count)
        DoesItIncludeThisPoint = Math.Abs(LastPoint.Col - P.Col) <= 2
    End Function

    Sub AddPoint(ByVal P As Point)
        Points.Add(P)
        ComputeLength()
    End Sub

    'Each point takes the mean X and Depth of the points on its column in this target and in Targets
    Sub AverageTarget(ByVal Targets As Collection)
        Dim T As Target
        Dim Q As Point
        Dim SumX, SumDepth As Single
        Dim N As Integer
        For Each P As Point In Points
            SumX = P.X
            SumDepth = P.Depth
            N = 1
            For Each T In Targets
                For Each Q In T.Points
                    If Q.Col = P.Col Then
                        SumX = SumX + Q.X
                        SumDepth = SumDepth + Q.Depth
                        N = N + 1
                    End If
                Next
            Next
            P.X = SumX / N
            P.Depth = SumDepth / N
        Next
        ComputeLength()
    End Sub
End Class
