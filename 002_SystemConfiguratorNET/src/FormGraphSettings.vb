''' <summary>
''' A modal dialog for choosing how antennas, devices and channels are drawn, and which channels are
''' visible. View fills three style combos and a channel checklist, and builds a list of distinct
''' frequency and polarization groups. It then shows the dialog and, when the OK flag is set, writes
''' the choices back through its ByRef arguments and each channel's Visible flag. Collection index i
''' always pairs with list row i-1.
''' </summary>
Friend Class FormGraphSettings
    Dim OK As Boolean
    ''' <summary>
    ''' One representative channel per distinct frequency and polarization pair, cleared and rebuilt
    ''' on each View call so its order matches the ListArray rows.
    ''' </summary>
    Dim Arrays As New Collection
    ''' <summary>
    ''' Keeps the caller's collection so the group-apply handler can reach the channels while View
    ''' is blocked in ShowDialog.
    ''' </summary>
    Dim MyChannels As Collection

    Public Function View(ByRef AntennaDrawingStyle As Integer, ByRef DeviceDrawingStyle As Integer, ByRef ChannelDrawingStyle As Integer, ByRef Channels As Collection) As Boolean
        Dim i, j As Integer
        Dim Found As Boolean
        View = False
        MyChannels = Channels
        'Set up drawing styles
        ComboAntenna.Items.Clear()
        ComboAntenna.Items.Add("Not visible")
        ComboAntenna.Items.Add("Solid")
        ComboAntenna.Items.Add("Ghost")
        ComboAntenna.SelectedIndex = 1
        ComboChannels.Items.Clear()
        ComboChannels.Items.Add("Not visible")
        ComboChannels.Items.Add("Solid")
        ComboChannels.Items.Add("Ghost")
        ComboChannels.SelectedIndex = 1

        ComboDevice.Items.Clear()
        ComboDevice.Items.Add("Not visible")
        ComboDevice.Items.Add("Solid")
        ComboDevice.Items.Add("Ghost")
        ComboDevice.SelectedIndex = 1

        ' Set Current Settings
        ComboAntenna.SelectedIndex = AntennaDrawingStyle
        ComboChannels.SelectedIndex = ChannelDrawingStyle
        ComboDevice.SelectedIndex = DeviceDrawingStyle

        'Scan channels

        ListChannel.Items.Clear()

        Arrays.Clear()

        For i = 1 To Channels.Count
            ListChannel.Items.Add("Ch. " + CStr(Channels.Item(i).IdChannel) + "  " + Channels.Item(i).polarization + "  " + CStr(Channels.Item(i).Freq_Mhz))
            ListChannel.SetItemChecked(i - 1, Channels.Item(i).Visible)
            'Check if it is already in the arrays
            Found = False
            For j = 1 To Arrays.Count
                ' For example, two channels both at 11700 MHz with the same polarization produce a
                ' single group.
                If Arrays.Item(j).Freq_MHz = Channels.Item(i).Freq_MHz And Arrays.Item(j).Polarization = Channels.Item(i).Polarization Then
                    Found = True
                End If
            Next
            If Not Found Then Arrays.Add(Channels.Item(i))

        Next

        'Scan Arrays'
        ListArray.Items.Clear()
        For i = 1 To Arrays.Count
            ListArray.Items.Add(Arrays.Item(i).polarization + "  " + CStr(Arrays.Item(i).Freq_Mhz))
            ' Groups always start checked, whatever the visibility of their channels.
            ListArray.SetItemChecked(i - 1, True)
        Next i
        ' Blocks until a button handler sets DialogResult.
        Me.ShowDialog()

        View = OK

        If View Then
            AntennaDrawingStyle = ComboAntenna.SelectedIndex
            ChannelDrawingStyle = ComboChannels.SelectedIndex
            DeviceDrawingStyle = ComboDevice.SelectedIndex
            ' Only channel visibility is written back; group check states are not kept.
            For i = 1 To Channels.Count
                Channels.Item(i).Visible = ListChannel.GetItemChecked(i - 1)
            Next
        End If

    End Function

    Private Sub ApplyArraySelection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplyArraySelection.Click
        Dim i, j As Integer
        Dim Selection As Boolean
        Dim Polarization As String
        Dim Frequency As Integer
        For i = 1 To Arrays.Count
            Selection = ListArray.GetItemChecked(i - 1)
            Polarization = Arrays.Item(i).Polarization
            Frequency = Arrays.Item(i).Freq_MHz
            For j = 1 To MyChannels.Count
                ' This changes only the checklist; the channels themselves change when View writes
                ' back after Apply.
                If (MyChannels.Item(j).Polarization = Polarization) And (MyChannels.Item(j).Freq_MHz = Frequency) Then
                    ListChannel.SetItemChecked(j - 1, Selection)
                End If
            Next
        Next i
    End Sub

    Private Sub CommandApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandApply.Click

        OK = True
        ' DialogResult hides the modal form and ends ShowDialog without disposing it, so View can
        ' still read the controls (hiding it by Visible leaves the owner disabled under Mono).
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub CommandCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandCancel.Click
        ' Cancel makes View skip the write-back, so the arguments and channel flags keep their old
        ' values.
        OK = False
        Me.DialogResult = DialogResult.Cancel
    End Sub
End Class
