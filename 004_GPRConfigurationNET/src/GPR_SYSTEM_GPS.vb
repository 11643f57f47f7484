''' <summary>
''' Holds a GPS type code and X, Y and Z offsets, all zero by default; InitFromObj copies every
''' field so a configuration can clone its GPS settings.
''' </summary>
Public Class GPR_SYSTEM_GPS
    Public ObjectType As String
    Public Type As Integer
    Public Xs As Single
    Public Ys As Single
    Public Zs As Single
    Public Sub New()
        ObjectType = "GPS"
        Type = 0
        Xs = 0
        Ys = 0
        Zs = 0
    End Sub
    Public Sub InitFromObj(ByVal GPS As GPR_SYSTEM_GPS)
        ObjectType = GPS.ObjectType
        Type = GPS.Type
        Xs = GPS.Xs
        Ys = GPS.Ys
        Zs = GPS.Zs
    End Sub
End Class
