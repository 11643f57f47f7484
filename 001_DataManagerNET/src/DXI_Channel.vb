' Keeps one channel's sweep range and the record index of each sweep: Init sizes the per-sweep
' table, then each NewSweep call stores one index and advances IdSweepMax.
Imports GPRConfigurationNET
Public Class DXI_Channel
    Public IdChannel As Integer
    Public IdSweepMin, IdSweepMax As Integer

    Public CampX As Integer = 0
    Public NRec() As Long
    Public Valid As Boolean = True

    Public MyDataType As Integer

    Public NSamples As Integer
    Public Xs As Single

    Public Sub Init(ByRef Channel_Config As GPR_SYSTEM_Channel, ByVal Id_SweepMin As Integer, ByVal Id_SweepMax As Integer, ByVal DataType As Integer)

        MyDataType = DataType

        Xs = Channel_Config.Xs
        IdChannel = Channel_Config.Id
        NSamples = Channel_Config.NSamples
        If MyDataType = DataTypes3.Typ_Detect Then
            NSamples = NumLayersForDetection(IdChannel)
        End If

        IdSweepMin = Id_SweepMin
        IdSweepMax = Id_SweepMax

        ReDim NRec(IdSweepMax - IdSweepMin + 10)

        CampX = 0

        ' The requested maximum only sizes NRec; after this IdSweepMax grows as sweeps arrive.
        IdSweepMax = IdSweepMin

    End Sub

    Public Function NewSweep(ByRef RecIndex As Long) As Boolean
        NewSweep = True

        ' Slots fill from NRec(1); after n calls IdSweepMax = IdSweepMin + n - 1.
        IdSweepMax = IdSweepMin + CampX
        CampX = CampX + 1
        NRec(CampX) = RecIndex
    End Function

    Public Sub ResetData()

        ReDim NRec(0)


    End Sub

End Class
