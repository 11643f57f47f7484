''' <summary>
''' Holds a grid of 16-bit values over CampX by CampY points, with axis coordinates in X and Y, both
''' 1-based. GetValue picks the nearest X and the nearest Y by linear scan, taking the first point
''' on ties.
''' </summary>
Public Class CScanData
Public FileName As String
Public IdSwath As Integer
Public IdArray As Integer
Public DataType As Integer
Public Freq_MHz As Integer
Public Polarization As String
Public CampX As Integer
Public CampY As Integer
Public CampDepth As Integer
Public XCell As Single
Public YCell As Single
Public DepthCell As Single
Public X() As Single
Public Y() As Single
Public J2Buffer() As Short
Public Function GetValue(ByVal Xs As Single, ByVal Ys As Single) As Short
    Static I As Integer
    Static ICamp As Integer
    Static JCamp As Integer
    Static DMin As Single
    Static D As Single
    DMin = 1000
    For I = 1 To CampX
        D = Math.Abs(Xs - X(I))
        If D < DMin Then
            DMin = D
            ICamp = I
        End If
    Next
    DMin = 1000
    For I = 1 To CampY
        D = Math.Abs(Ys - Y(I))
        If D < DMin Then
            DMin = D
            JCamp = I
        End If
    Next
    ' Row-major lookup: with CampX 10 and nearest points I 3 and J 2, it reads element 13.
    GetValue = J2Buffer((JCamp - 1) * CampX + ICamp)
End Function
End Class
