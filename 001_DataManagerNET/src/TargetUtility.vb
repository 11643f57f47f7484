''' <summary>
''' Hands out increasing target ids per instance, the first call returning 1.
''' </summary>
Public Class TargetUtility
    Dim TargetMaxId As Integer = 0

    Public Function GetTargetIndex() As Integer
        TargetMaxId += 1
        Return TargetMaxId
    End Function
End Class
