''' <summary>
''' Holds a frequency in MHz with three single-precision coefficients A, K and d.
''' </summary>
Public Class AmplitudeThreshold
    Public Freq_MHz As Integer
    Public A As Single
    Public K As Single
    Public d As Single
End Class
