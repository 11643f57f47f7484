Class Point
    Public X As Single
    Public Y As Single
    Public Depth As Single
    Public PropVel As Single
    Public Value As Single
    'Col is the C-scan row (along Y), Row the C-scan column (along X)
    Public Col As Integer
    Public Row As Integer

    Sub InitFromThisPoint(ByVal P As Point)
        X = P.X
        Y = P.Y
        Depth = P.Depth
        PropVel = P.PropVel
        Value = P.Value
        Col = P.Col
        Row = P.Row
    End Sub
End Class
