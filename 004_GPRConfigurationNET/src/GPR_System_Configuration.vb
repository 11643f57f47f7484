''' <summary>
''' Holds a whole system configuration: DAD, antenna and channel lists, encoder and GPS settings,
''' plus ChannelsArray, which regroups the channels by frequency and polarization. Items refer to
''' each other by Id, not by reference, so RemoveDAD and RemoveAntenna cascade down those links and
''' channel Ids are renumbered afterwards. NewId gives each added item the smallest unused positive
''' Id. The ArrayLists are untyped, so member access on their items is late-bound and resolved at
''' run time.
''' </summary>
Public Class GPR_System_Configuration
    Public Name As String = ""
    Public DADs As New ArrayList
    Public Antennas As New ArrayList
    Public Channels As New ArrayList
    ''' <summary>
    ''' Derived from Channels by DefineChannelsArray; AddChannel and Clear leave it unchanged, so it
    ''' is current only after InitFromObj, SetGeometry or RemoveAntenna.
    ''' </summary>
    Public ChannelsArray As New ArrayList
    Public Encoder As New GPR_SYSTEM_Encoder
    Public GPS As New GPR_SYSTEM_GPS
    Public GPSenabled As Boolean = False

    ''' <summary>
    ''' Deep copy: each DAD, antenna and channel is a new object filled by its own InitFromObj, and
    ''' ChannelsArray is rebuilt from the copies rather than copied.
    ''' </summary>
    Public Sub InitFromObj(ByVal Configuration As GPR_System_Configuration)
        Dim i As Integer
        Dim C1 As GPR_SYSTEM_DAD
        Dim C2 As GPR_SYSTEM_Antenna
        Dim C3 As GPR_SYSTEM_Channel

        Name = Configuration.Name

        DADs.Clear()
        For i = 0 To Configuration.DADs.Count - 1
            C1 = New GPR_SYSTEM_DAD()
            C1.InitFromObj(Configuration.DADs(i))
            DADs.Add(C1)
        Next

        Antennas.Clear()
        For i = 0 To Configuration.Antennas.Count - 1
            C2 = New GPR_SYSTEM_Antenna()
            C2.InitFromObj(Configuration.Antennas(i))
            Antennas.Add(C2)
        Next

        Channels.Clear()
        For i = 0 To Configuration.Channels.Count - 1
            C3 = New GPR_SYSTEM_Channel()
            ' Channels are copied after antennas because each one receives the new Antennas list,
            ' not the source configuration's list.
            C3.InitFromObj(Configuration.Channels(i), Antennas)
            Channels.Add(C3)
        Next

        Encoder.InitFromObj(Configuration.Encoder)
        GPS.InitFromObj(Configuration.GPS)

        DefineChannelsArray()

    End Sub

    Public Sub Clear()
        DADs.Clear()
        Antennas.Clear()
        Channels.Clear()

        GPSenabled = False
    End Sub

    ''' <summary>
    ''' Assignments narrow implicitly: Delay_ns and SosHigh round into Short fields and HWStacking
    ''' into UShort, and each throws OverflowException when out of range. portNumber, short_UD_wait,
    ''' slave and interleaving keep the constructor defaults.
    ''' </summary>
    Public Sub AddDAD(ByVal Delay_ns As Single, ByVal IPAddress As String, ByVal TxPhase As Single, ByVal RxPhase As Single, ByVal HWStacking As Integer, ByVal PRF As Integer, ByVal ADF As Integer, ByVal SosHigh As Single)
        Dim C As New GPR_SYSTEM_DAD

        C.Sync_Delay_ns = Delay_ns
        C.IPAddress = IPAddress
        C.DDS_TxPhase = TxPhase
        C.DDS_RxPhase = RxPhase
        C.Sos_Time = SosHigh
        C.HWStacking = HWStacking
        C.PRF = PRF
        C.ADF = ADF

        ' The Id is picked before insertion so that AddItemToThisArrayList keeps DADs in ascending
        ' Id order. With Ids 1 and 3 present, the new DAD gets 2 and lands between them.
        C.Id = NewId(DADs)

        AddItemToThisArrayList(C, DADs)
    End Sub

    Public Sub AddAntenna(ByVal Type As String, ByVal IdDAD As Integer, ByVal mux_type As Byte, ByVal Orientation As Single, ByVal X As Single, ByVal Y As Single, ByVal Z As Single)
        Dim C As New GPR_SYSTEM_Antenna()

        C.Type = Type
        C.IdDAD = IdDAD
        C.mux_type = mux_type
        C.Orientation = Orientation
        C.Xs = X
        C.Ys = Y
        C.Zs = Z

        C.SetGeometry()

        C.Id = NewId(Antennas)

        ' Unlike DADs, antennas are appended without sorting.
        Antennas.Add(C)

    End Sub

    Public Sub AddChannel(ByVal IdDAD As Integer, ByVal IdAntennaTx As Integer, ByVal IdTX As Integer, ByVal IdAntennaRx As Integer, ByVal IdRX As Integer, ByVal EncoderStack As Integer, ByVal XCell As Single, ByVal Range_ns As Single, ByVal NSamples As Integer)
        Dim C As New GPR_SYSTEM_Channel()

        C.IdDAD = IdDAD
        C.Id = NewId(Channels)
        C.IdAntennaTX = IdAntennaTx
        C.IdTX = IdTX

        C.IdAntennaRX = IdAntennaRx
        C.IdRX = IdRX

        C.EncoderStack = EncoderStack
        C.XCell = XCell
        C.Range_ns = Range_ns
        C.NSamples = NSamples

        C.CompleteData(Antennas)


        Channels.Add(C)

    End Sub

    ''' <summary>
    ''' Antennas are recomputed before channels because each channel's CompleteData is handed the
    ''' antenna list. The grouping is rebuilt last, from the completed channels.
    ''' </summary>
    Public Sub SetGeometry()
        Dim i As Integer

        For i = 0 To Antennas.Count - 1
            Antennas(i).SetGeometry
        Next

        For i = 0 To Channels.Count - 1
            Channels(i).CompleteData(Antennas)
        Next

        DefineChannelsArray()

    End Sub

    ''' <summary>
    ''' Each antenna on this DAD goes through RemoveAntenna, which drops its channels too. The loops
    ''' run backwards so that a removal never shifts an index still to be visited.
    ''' </summary>
    Public Sub RemoveDAD(ByVal IdDAD As Integer)
        Dim i As Integer

        For i = Antennas.Count - 1 To 0 Step -1
            If Antennas(i).IdDAD = IdDAD Then
                RemoveAntenna(Antennas(i).Id)
            End If
        Next

        For i = DADs.Count - 1 To 0 Step -1
            If DADs(i).Id = IdDAD Then
                DADs.Remove(DADs(i))
            End If
        Next

    End Sub

    Public Sub RemoveAntenna(ByVal IdAntenna As Integer)
        Dim i As Integer

        For i = Channels.Count - 1 To 0 Step -1
            If (Channels(i).IdAntennaTX = IdAntenna Or Channels(i).IdAntennaRX = IdAntenna) Then
                Channels.Remove(Channels(i))
            End If
        Next

        For i = Antennas.Count - 1 To 0 Step -1
            If Antennas(i).Id = IdAntenna Then
                Antennas.Remove(Antennas(i))
            End If
        Next

        SetGeometry()

        ' Renumbers channel Ids 1..Count in list order; for example, channels 1, 2, 3 with 2
        ' removed become 1 and 2.
        For i = 0 To Channels.Count - 1
            Channels(i).Id = i + 1
        Next

    End Sub

    ''' <summary>
    ''' Groups channels that share both Freq_MHz and Polarization, numbering the groups from 1 in
    ''' order of first appearance. For example, channels at 600, 600 and 900 MHz with one
    ''' polarization give group 1 holding the first two and group 2 holding the third.
    ''' </summary>
    Public Sub DefineChannelsArray()
        Dim i As Integer
        Dim j As Integer
        Dim Position As Integer
        Dim C As GPR_SYSTEM_ChannelArray

        ChannelsArray.Clear()

        For i = 0 To Channels.Count - 1
            Position = -1
            For j = 0 To ChannelsArray.Count - 1
                If Channels(i).Freq_MHz = ChannelsArray(j).Freq_MHz And Channels(i).Polarization = ChannelsArray(j).Polarization Then
                    Position = j
                End If
            Next

            If Position = -1 Then 'add
                C = New GPR_SYSTEM_ChannelArray()
                ChannelsArray.Add(C)
                Position = ChannelsArray.Count - 1
                C.Id = Position + 1
            End If

            ChannelsArray(Position).AddChannel(Channels(i))
        Next


    End Sub

    ''' <summary>
    ''' Reads one field with Input and drops everything through the first '='. It then puts the
    ''' space-separated tokens in Str(1), Str(2) and so on, leaving Str(0) unused, so Str must be
    ''' large enough. For example, '= 1 2' gives '1' and '2', and a trailing space adds an empty
    ''' token.
    ''' </summary>
    Private Sub ConvStrLine(ByVal FileNumber As Integer, ByRef Str() As String)
        Dim Start, Stop_Renamed, X, Pos As Integer
        Dim S1 As String = ""

        Input(FileNumber, S1)
        Start = 1
        While Mid$(S1, Start, 1) <> "="
            Start = Start + 1
        End While

        X = 0

        S1 = Mid$(S1, Start + 1)
        Start = 1
        While Start <= Len(S1)
            X = X + 1
            S1 = Mid$(S1, Start)
            If Len(S1) > 0 Then

                Start = 1
                While Mid$(S1, Start, 1) = " "
                    Start = Start + 1

                End While

                Pos = Start

                While Mid$(S1, Start, 1) <> " " And Start <= Len(S1)
                    Start = Start + 1
                End While
                Stop_Renamed = Start - 1

            End If

            Str(X) = Mid$(S1, Pos, Stop_Renamed - Pos + 1)

        End While


    End Sub

    ''' <summary>
    ''' The scan has no early exit, so with duplicate Ids the last match wins, and the result is
    ''' Nothing when the Id is absent. GetAntenna and GetChannel work the same way.
    ''' </summary>
    Public Function GetDad(ByVal Id As Integer) As GPR_SYSTEM_DAD
        Dim i As Integer
        Dim Dad As GPR_SYSTEM_DAD = Nothing


        For i = 0 To DADs.Count - 1
            If DADs(i).Id = Id Then Dad = DADs(i)
        Next

        Return Dad
    End Function

    Public Function GetAntenna(ByVal Id As Integer) As GPR_SYSTEM_Antenna
        Dim i As Integer
        Dim Antenna As GPR_SYSTEM_Antenna = Nothing


        For i = 0 To Antennas.Count - 1
            If Antennas(i).Id = Id Then Antenna = Antennas(i)
        Next

        Return Antenna
    End Function

    Public Function GetChannel(ByVal Id As Integer) As GPR_SYSTEM_Channel
        Dim i As Integer
        Dim Channel As GPR_SYSTEM_Channel = Nothing


        For i = 0 To Channels.Count - 1
            If Channels(i).Id = Id Then Channel = Channels(i)
        Next

        Return Channel
    End Function

    Public Function GetTX(ByVal Id As Integer, ByVal IdAntenna As Integer) As GPR_SYSTEM_RTX
        Dim Antenna As GPR_SYSTEM_Antenna

        Antenna = GetAntenna(IdAntenna)
        ' If IdAntenna is unknown, GetAntenna returns Nothing and this call throws
        ' NullReferenceException; GetRX behaves likewise.
        Return Antenna.GetTX(Id)
    End Function

    Public Function GetRX(ByVal Id As Integer, ByVal IdAntenna As Integer) As GPR_SYSTEM_RTX
        Dim Antenna As GPR_SYSTEM_Antenna

        Antenna = GetAntenna(IdAntenna)
        Return Antenna.GetRX(Id)
    End Function


End Class
