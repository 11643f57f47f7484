''' <summary>
''' One longitudinal pipe followed along X, column by column, at the positive row nearest to its
''' position. It is lost when no positive row lies within MaxDistance rows of it.
''' </summary>
Class TrackPipe
    Public Active As Boolean
    Private Y As Single
    Private MaxDistance As Single
    Private CScan As CScanData
    Private XFirst As Single
    Private Length As Single
    'Point of the last update, not yet handed over
    Private LastPoint As Point

    Sub Init(ByVal Y_Start As Single, ByVal Max_Distance As Single, ByVal C_Scan As CScanData)
        Y = Y_Start
        MaxDistance = Max_Distance
        CScan = C_Scan
        XFirst = (CScan.CampX - 1) * CScan.XCell + CScan.XStart
        Length = 0
        Active = True
    End Sub

    Sub Update(ByVal Tracker As TrackLPipes)
        Dim Row As Integer
        Dim RowFound As Integer = 0
        Dim RowTrack As Integer = CInt((Y - CScan.YMin) / CScan.YCell) + 1
        If Not Active Then Exit Sub
        For Row = 1 To CScan.CampY
            If CScan.GetValue(CScan.CampX, Row) > 0 And Math.Abs(Row - RowTrack) <= MaxDistance Then
                If RowFound = 0 OrElse Math.Abs(Row - RowTrack) < Math.Abs(RowFound - RowTrack) Then RowFound = Row
            End If
        Next
        If RowFound = 0 Then
            Active = False
            Exit Sub
        End If
        Y = (RowFound - 1) * CScan.YCell + CScan.YMin
        LastPoint = New Point
        LastPoint.X = (CScan.CampX - 1) * CScan.XCell + CScan.XStart
        LastPoint.Y = Y
        LastPoint.Value = CScan.GetValue(CScan.CampX, RowFound)
        LastPoint.Depth = GetDepthFromValue(LastPoint.Value)
        LastPoint.PropVel = PropVel
        LastPoint.Col = RowFound
        LastPoint.Row = CScan.CampX
        Length = LastPoint.X - XFirst
    End Sub

    'Hands over the point of the last update once the track is at least MinLength long
    Sub GetLastPoint(ByVal MinLength As Single, ByVal NewPoints As Collection)
        If LastPoint Is Nothing Or Length < MinLength Then Exit Sub
        NewPoints.Add(LastPoint)
        LastPoint = Nothing
    End Sub
End Class
