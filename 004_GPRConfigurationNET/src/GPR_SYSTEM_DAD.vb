''' <summary>
''' Holds one DAD's settings: network address and port, an Id, PRF and ADF, two DDS phases, sync
''' delay, Sos_Time, short_UD_wait, hardware stacking and the slave and interleaving flags. The
''' constructor sets defaults and leaves slave and interleaving at False. InitFromObj copies every
''' field from another instance, which is how GPR_System_Configuration.InitFromObj deep-copies its
''' DAD list.
''' </summary>
Public Class GPR_SYSTEM_DAD
    Public ObjectType As String

    Public IPAddress As String
    Public portNumber As UInt32
    Public Id As Integer
    Public PRF As Single
    Public ADF As Single
    Public DDS_TxPhase As Single
    Public DDS_RxPhase As Single
    Public Sync_Delay_ns As Short
    Public Sos_Time As Short
    Public short_UD_wait As Short
    Public slave As Boolean ' For daisy chain
    Public HWStacking As UShort
    Public interleaving As Boolean
    Public Sub New()
        ObjectType = "Dad"
        IPAddress = "192.168.200.200"
        portNumber = 2000
        Id = 0
        PRF = 400
        ADF = 400
        DDS_TxPhase = 0
        DDS_RxPhase = 0
        Sync_Delay_ns = 0
        Sos_Time = 100
        short_UD_wait = 250
        HWStacking = 0
    End Sub

    Public Sub InitFromObj(ByVal DAD As GPR_SYSTEM_DAD)
        ObjectType = DAD.ObjectType

        Id = DAD.Id
        IPAddress = DAD.IPAddress
        Sync_Delay_ns = DAD.Sync_Delay_ns
        Sos_Time = DAD.Sos_Time
        DDS_TxPhase = DAD.DDS_TxPhase
        DDS_RxPhase = DAD.DDS_RxPhase
        PRF = DAD.PRF
        ADF = DAD.ADF
        HWStacking = DAD.HWStacking

        portNumber = DAD.portNumber
        short_UD_wait = DAD.short_UD_wait
        slave = DAD.slave
        interleaving = DAD.interleaving
    End Sub
End Class
