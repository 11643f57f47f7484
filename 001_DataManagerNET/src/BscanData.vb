''' <summary>
''' Describes sweeps IdSweepMin to IdSweepMax with NSamplers samples each. Init resets IdOffset and
''' allocates count * NSamplers + 1 elements; for example, sweeps 5 to 9 with 512 samples give 2561.
''' </summary>
Public Class BScanData
    Public NSamplers As Integer
    Public IdSweepMin As Integer
    Public IdSweepMax As Integer
    Public J2Buffer() As Short
    Public IdOffset As Integer
    Public Sub Init(ByVal N_Samplers As Integer, ByVal Id_SweepMin As Integer, ByVal Id_SweepMax As Integer)
        NSamplers = N_Samplers
        IdSweepMin = Id_SweepMin
        IdSweepMax = Id_SweepMax
        IdOffset = 0
        Dim Campione As Long
        Campione = (IdSweepMax - IdSweepMin + 1) * NSamplers
        ReDim J2Buffer(Campione)
    End Sub
End Class
