''' <summary>
''' Groups channels and keeps Channels sorted by ascending Ys through insertion into a per-instance
''' Collection. The first channel added sets the group's Freq_MHz and Polarization.
''' </summary>
Public Class GPR_SYSTEM_ChannelArray
    Public Freq_MHz As Integer
    Public Id As Integer
    Public Polarization As String = "HH"
    Public Channels As New ArrayList

    Public Sub New()
    End Sub

    Public Sub AddChannel(ByVal Channel As GPR_SYSTEM_Channel)

        ' The Static local persists between calls on the same instance. It is cleared whenever
        ' Channels is empty. Collection indexes start at 1.
        Static List As New Collection

        Dim Index As Integer = 1

        If Me.Channels.Count = 0 Then
            List.Clear()
            Me.Freq_MHz = Channel.Freq_MHz
            Me.Polarization = Channel.Polarization
        End If


        If List.Count = 0 Then
            List.Add(Channel, Before:=Nothing, After:=Nothing)
        Else
            ' A channel with Ys above the last item is appended. Otherwise it is inserted before
            ' the first item whose Ys is equal or greater, for example adding 2 to 1,3 gives
            ' 1,2,3.
            If List.Item(Me.Channels.Count).Ys < Channel.Ys Then
                List.Add(Channel, Before:=Nothing, After:=Nothing)
            Else
                Do While Channel.Ys > List.Item(Index).ys
                    Index += 1
                Loop
                List.Add(Channel, Before:=Index, After:=Nothing)
            End If
        End If


        Me.Channels.Clear()
        For Index = 1 To List.Count
            Me.Channels.Add(List.Item(Index))
        Next
    End Sub
End Class
