''' <summary>
''' Sweep record made only of public fields, with no behaviour: channel, code, clock and wheel
''' counters, time stamp, X, sample count and buffer index.
''' </summary>
Public Class DXI_Sweep
    Public IdChannel As Integer
    Public Code As Integer
    Public ClockCounter As Integer
    Public WheelCounter As Integer
    Public TimeStamp As Double
    Public X As Single
    Public NSamplers As Integer
    Public IndexBuffer As Long
End Class
