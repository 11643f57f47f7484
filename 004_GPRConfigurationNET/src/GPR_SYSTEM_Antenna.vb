''' <summary>
''' Holds one antenna's placement (Xs, Ys, Orientation in degrees) and its transmitter and receiver
''' elements. SetGeometry turns each element's local offset (Xa, Ya) and angle Alpha into absolute
''' Xs, Ys and Orientation, so it must run after the antenna's pose and element lists are set.
''' InitFromObj copies another antenna, building new element objects. GetTX and GetRX find an
''' element by Id.
''' </summary>
Public Class GPR_SYSTEM_Antenna
    Public ObjectType As String = "Antenna"
    Public Id As Integer = 0
    Public Type As String = ""
    Public IdDAD As Integer = 0
    Public mux_type As Integer
    Public Orientation As Single = 0
    Public Xs As Single = 0
    Public Ys As Single = 0
    Public Zs As Single = 0
    Public Width As Single = 0
    Public Length As Single = 0
    Public MyTx As New ArrayList
    Public MyRx As New ArrayList

    Public Sub SetGeometry()
        Dim CosAlfa As Double
        Dim CosBeta As Double
        Dim I As Integer

        ' CosAlfa holds the sine and CosBeta the cosine of Orientation. Rounding to 7 decimals
        ' makes 90° give exactly 0 instead of a tiny residue. Example: Orientation 90 gives
        ' CosAlfa 1, CosBeta 0, so an element at Xa 0.1, Ya 0 lands at Xs = Me.Xs, Ys = Me.Ys +
        ' 0.1.
        CosAlfa = Math.Round(Math.Sin(Me.Orientation * Math.PI / 180), 7)
        CosBeta = Math.Round(Math.Cos(Me.Orientation * Math.PI / 180), 7)

        For I = 0 To Me.MyTx.Count - 1
            ' A counterclockwise 2D rotation followed by a shift to the antenna position. Element
            ' Zs is left unchanged.
            Me.MyTx.Item(I).Xs = MyTx.Item(I).Xa * CosBeta - MyTx.Item(I).Ya * CosAlfa + Me.Xs
            Me.MyTx.Item(I).Ys = MyTx.Item(I).Xa * CosAlfa + MyTx.Item(I).Ya * CosBeta + Me.Ys
            ' The angles are summed without wrapping, so results can exceed 360 or fall below 0.
            Me.MyTx.Item(I).Orientation = MyTx.Item(I).Alpha + Me.Orientation
        Next

        For I = 0 To Me.MyRx.Count - 1
            Me.MyRx.Item(I).Xs = MyRx.Item(I).Xa * CosBeta - MyRx.Item(I).Ya * CosAlfa + Me.Xs
            Me.MyRx.Item(I).Ys = MyRx.Item(I).Xa * CosAlfa + MyRx.Item(I).Ya * CosBeta + Me.Ys
            Me.MyRx.Item(I).Orientation = MyRx.Item(I).Alpha + Me.Orientation
        Next

    End Sub

    Public Sub InitFromObj(ByVal Antenna As GPR_SYSTEM_Antenna)
        Dim I As Integer
        Dim TX As GPR_SYSTEM_RTX
        Dim Rx As GPR_SYSTEM_RTX

        Me.Id = Antenna.Id
        Me.ObjectType = Antenna.ObjectType
        Me.Type = Antenna.Type
        Me.IdDAD = Antenna.IdDAD
        Me.mux_type = Antenna.mux_type

        Me.Orientation = Antenna.Orientation
        Me.Xs = Antenna.Xs
        Me.Ys = Antenna.Ys
        Me.Zs = Antenna.Zs
        Me.Width = Antenna.Width
        Me.Length = Antenna.Length

        ' The lists are cleared first so that calling this again replaces the elements rather than
        ' appending to them.
        Me.MyTx.Clear()
        For I = 0 To Antenna.MyTx.Count - 1
            TX = New GPR_SYSTEM_RTX
            ' Each element is a new GPR_SYSTEM_RTX filled from the source, so the two antennas do
            ' not share element objects.
            TX.InitFromObj(Antenna.MyTx(I))
            Me.MyTx.Add(TX)
        Next

        Me.MyRx.Clear()
        For I = 0 To Antenna.MyRx.Count - 1
            Rx = New GPR_SYSTEM_RTX
            Rx.InitFromObj(Antenna.MyRx(I))
            Me.MyRx.Add(Rx)
        Next

    End Sub

    Function GetTX(ByVal Id As Integer) As GPR_SYSTEM_RTX
        Dim I As Integer
        GetTX = Nothing
        For I = 0 To MyTx.Count - 1
            ' The loop does not stop on a match, so with duplicate Ids the last one wins. Nothing
            ' is returned when no element matches.
            If MyTx.Item(I).Id = Id Then GetTX = CType(MyTx.Item(I), GPR_SYSTEM_RTX)
        Next
    End Function

    Function GetRX(ByVal Id As Integer) As GPR_SYSTEM_RTX
        Dim I As Integer
        GetRX = Nothing
        For I = 0 To MyRx.Count - 1
            If MyRx.Item(I).Id = Id Then GetRX = CType(MyRx.Item(I), GPR_SYSTEM_RTX)
        Next
    End Function

End Class
