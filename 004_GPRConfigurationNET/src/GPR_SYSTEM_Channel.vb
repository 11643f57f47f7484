''' <summary>
''' Describes one measurement channel as a pairing of a transmitter element and a receiver element,
''' each named by antenna Id and element Id. CompleteData resolves those Ids against an antenna list
''' into object references. It then derives polarization, frequency, midpoint position and sample
''' cell sizes from the elements' absolute Xs, Ys, Zs and Orientation, which the antenna's
''' SetGeometry computes. InitFromObj copies every field and then calls CompleteData, so derived
''' values are recomputed whenever all lookups succeed.
''' </summary>
Public Class GPR_SYSTEM_Channel
    Public ObjectType As String = "Channel"
    Public Id As Integer = 0
    Public IdAntennaTX As Integer = 0
    Public IdAntennaRX As Integer = 0
    Public IdTX As Integer = 0
    Public IdRX As Integer = 0
    Public EncoderStack As Integer
    Public XCell As Single = 0
    Public Range_ns As Integer = 0
    Public NSamples As Integer = 0
    Public Enabled As Boolean = True
    Public MasterInterleaving As Boolean = False
    Public SlaveInterleaving As Boolean = False
    Public Freq_MHz As Integer
    Public Polarization As String = "HH"
    Public PropVel As Single = 100000000.0
    Public Xs As Single
    Public Ys As Single
    Public Zs As Single
    Public IdDAD As Integer = 0
    Public DBistatic As Single
    Public YTimeCell As Single
    Public YCell As Single

    Public MyTX As GPR_SYSTEM_RTX
    Public MyRx As GPR_SYSTEM_RTX
    Public MyAntennaTx As GPR_SYSTEM_Antenna
    Public MyAntennaRx As GPR_SYSTEM_Antenna


    ''' <summary>
    ''' Returns False without setting derived fields if either antenna or the TX/RX lookup fails.
    ''' Otherwise it sets PropVel, Polarization, Freq_MHz, DBistatic, the position Xs, Ys, Zs
    ''' (midpoint of TX and RX), YTimeCell and YCell.
    ''' </summary>
    Public Function CompleteData(ByVal Antennas As ArrayList) As Boolean
        Dim Res As Boolean = False

        ' AndAlso skips the RX antenna lookup once the TX lookup fails.
        If GetAntenna(Antennas, IdAntennaTX, MyAntennaTx) AndAlso GetAntenna(Antennas, IdAntennaRX, MyAntennaRx) Then Res = True
        If Not Res Then Return Res

        Res = False
        If GetTx(MyAntennaTx, IdTX, MyTX) AndAlso GetRx(MyAntennaRx, IdRX, MyRx) Then Res = True
        If Not Res Then Return Res

        PropVel = 100000000.0
        ' VV is chosen when the TX orientation is within 1 degree of 90, -90 or 270, for example
        ' 90.5 gives VV and 180 gives HH. Unwrapped angles such as 450 fall to HH.
        If Math.Abs(MyTX.Orientation - 90) < 1 Or Math.Abs(MyTX.Orientation + 90) < 1 Or Math.Abs(MyTX.Orientation - 270) < 1 Then
            Polarization = "VV"
        Else
            Polarization = "HH"
        End If
        ' Math.Round rounds halves to even, so TX 100 and RX 201 give 150.5, which becomes 150.
        Freq_MHz = Math.Round((MyTX.Freq_MHz + MyRx.Freq_MHz) / 2)

        ' Only the X separation counts toward DBistatic. Y and Z offsets are ignored.
        DBistatic = Math.Abs(MyTX.Xs - MyRx.Xs)
        Xs = (MyTX.Xs + MyRx.Xs) / 2
        Ys = (MyTX.Ys + MyRx.Ys) / 2
        Zs = (MyTX.Zs + MyRx.Zs) / 2
        ' Seconds per sample: Range_ns 100 with NSamples 500 gives 2e-10 s. YCell is then 2e-10 ×
        ' 1e8 / 2 = 0.01, halved for the two-way path. NSamples 0 gives Infinity, or NaN if
        ' Range_ns is also 0, rather than an error.
        YTimeCell = Range_ns / NSamples / 1000000000
        YCell = YTimeCell * PropVel / 2

        Return Res

    End Function

    Public Sub InitFromObj(ByVal Channel As GPR_SYSTEM_Channel, Antennas As ArrayList)
        Me.ObjectType = Channel.ObjectType
        Me.Id = Channel.Id
        Me.IdAntennaTX = Channel.IdAntennaTX
        Me.IdAntennaRX = Channel.IdAntennaRX
        Me.IdTX = Channel.IdTX
        Me.IdRX = Channel.IdRX
        Me.EncoderStack = Channel.EncoderStack
        Me.XCell = Channel.XCell
        Me.Range_ns = Channel.Range_ns
        Me.NSamples = Channel.NSamples
        Me.Enabled = Channel.Enabled
        Me.MasterInterleaving = Channel.MasterInterleaving
        Me.SlaveInterleaving = Channel.SlaveInterleaving
        Me.Freq_MHz = Channel.Freq_MHz
        Me.Polarization = Channel.Polarization
        Me.PropVel = Channel.PropVel
        Me.Xs = Channel.Xs
        Me.Ys = Channel.Ys
        Me.Zs = Channel.Zs
        Me.IdDAD = Channel.IdDAD
        Me.DBistatic = Channel.DBistatic
        Me.YTimeCell = Channel.YTimeCell
        Me.YCell = Channel.YCell

        ' The result is ignored. If a lookup fails, the derived values copied from the source stay
        ' in place.
        Me.CompleteData(Antennas)

    End Sub

End Class
