''' <summary>
''' Init sizes TimeStamp to indices 0 through NSweeps and resets IdSweepMax to 0, leaving IdSweepMin
''' unchanged, so the range starts with min 1 above max 0.
''' </summary>
Public Class DXI_TimeStamp
    Public TimeStamp() As Double
    Public IdSweepMin As Integer = 1
    Public IdSweepMax As Integer = 0

    Public Sub Init(ByVal NSweeps As Integer)
        ReDim TimeStamp(NSweeps)
        IdSweepMax = 0
    End Sub
End Class
