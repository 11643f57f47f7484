''' <summary>
''' Describes one transmit or receive element with a selection flag, a type string, an Id, two
''' coordinate sets, Alpha, Orientation and a frequency in MHz; InitFromObj copies every field from
''' another instance.
''' </summary>
Public Class GPR_SYSTEM_RTX
    Public Selected As Boolean
    Public Type As String
    Public Id As Integer
    Public Xa As Single
    Public Ya As Single
    Public Za As Single
    Public Alpha As Single
    Public Xs As Single
    Public Ys As Single
    Public Zs As Single
    Public Orientation As Single
    Public Freq_MHz As Integer

    ''' <summary>
    ''' Only four fields get explicit values here; the coordinates and angles keep the Single
    ''' default of 0.
    ''' </summary>
    Public Sub New()
        Selected = False
        Type = "TX"
        Id = 0
        Freq_MHz = 600
    End Sub

    Public Sub InitFromObj(ByVal RTX As GPR_SYSTEM_RTX)
        Selected = RTX.Selected
        Type = RTX.Type
        Id = RTX.Id
        Xa = RTX.Xa
        Ya = RTX.Ya
        Za = RTX.Za
        Alpha = RTX.Alpha
        Xs = RTX.Xs
        Ys = RTX.Ys
        Zs = RTX.Zs
        Orientation = RTX.Orientation
        Freq_MHz = RTX.Freq_MHz
    End Sub
End Class
