''' <summary>
''' Detection C-scan read by the trackers: column 1 to CampX along X, row 1 to CampY for the
''' array's channels in Ys order. Cells never set read 0.
''' </summary>
Class CScanData
    Public CampX As Integer
    Public CampY As Integer
    Public XCell As Single
    Public YCell As Single
    Public XStart As Single
    Public YMin As Single
    Public YOffset() As Single
    'First column not yet scanned by TrackTPipes
    Public LastCampX As Integer = 1
    Private Values(,) As Single

    Public Function GetValue(ByVal Column As Integer, ByVal Row As Integer) As Single
        If Values Is Nothing OrElse Row < 1 OrElse Row > CampY OrElse Column < 1 OrElse Column > Values.GetUpperBound(1) Then Return 0
        Return Values(Row, Column)
    End Function

    Public Sub SetValue(ByVal Column As Integer, ByVal Row As Integer, ByVal Value As Single)
        If Row < 1 OrElse Row > CampY OrElse Column < 1 Then Exit Sub
        If Values Is Nothing Then
            ReDim Values(CampY, Column)
        ElseIf Column > Values.GetUpperBound(1) Then
            ReDim Preserve Values(CampY, Column)
        End If
        Values(Row, Column) = Value
    End Sub
End Class
