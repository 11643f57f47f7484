''' <summary>
''' Holds the minimum and maximum of one axis's visible clip range.
''' </summary>
Public Class Axis
    Public ClipMin, ClipMax As Single
End Class
