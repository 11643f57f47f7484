''' <summary>
''' Holds an encoder's settings in public fields with constructor defaults; InitFromObj overwrites
''' them from another instance.
''' </summary>
Public Class GPR_SYSTEM_Encoder
    Public ObjectType As String
    Public Bidirectional As Boolean
    Public XStep As Single
    Public WheelStep As Single
    Public Clockwise As Boolean

    Public Xs As Single
    Public Ys As Single

    Public Width As Single
    Public Length As Single
    Public Picture As String

    Public Sub New()
        ObjectType = "Encoder"
        Bidirectional = True
        XStep = 0.002
        WheelStep = 0.002
        Clockwise = True

        Xs = 0
        Ys = 0

        Width = 0.2
        Length = 0.3
        Picture = ""
    End Sub

    ''' <summary>
    ''' Width, Length and Picture are not copied; the target keeps its own values for them.
    ''' </summary>
    Public Sub InitFromObj(ByVal Encoder As GPR_SYSTEM_Encoder)
        ' Encoder must not be Nothing, or this first read throws a NullReferenceException; the
        ' copied fields are value types or immutable strings, so later changes to the source never
        ' reach the target.
        ObjectType = Encoder.ObjectType
        Bidirectional = Encoder.Bidirectional
        XStep = Encoder.XStep
        WheelStep = Encoder.WheelStep
        Clockwise = Encoder.Clockwise

        Xs = Encoder.Xs
        Ys = Encoder.Ys
    End Sub

End Class
