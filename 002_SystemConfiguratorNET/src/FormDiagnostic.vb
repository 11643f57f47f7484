' Shows a diagnostic window with the antenna system drawing, three red/green status indicators
' (radar communication, antenna connection, radar signal) and the sweep of one chosen channel.
' Init must run first: it binds the diagnostic and antenna system, fills the channel combo and
' collapses the window, and View then draws and shows it. Callers push fault arrays through
' SetError and sweep data through ViewSweep, which draws only sweeps whose channel equals
' SelectedChannel. The combo, the previous/next buttons, SetError and a click in CursorManager all
' pick a channel by setting the combo index, whose change handler updates SelectedChannel and the
' drawing.
Imports GPRConfigurationNET

Public Class FormDiagnostic
    Public myAntennaSystem As AntennaSystem
    ''' <summary>
    ''' Holds a 1-based channel number matching the combo text; 0 means none is selected, and
    ''' ViewSweep then draws nothing.
    ''' </summary>
    Public SelectedChannel As Integer = 3 ' selezionare il canale dark verde tramite aggiornamento continuo
    ''' <summary>
    ''' Returned as the result of ViewSweep.
    ''' </summary>
    Private Status As Integer = 0
    Private counter As Integer = 0

    Private MySystemDiagnostic As SystemDiagnostic

    ''' <summary>
    ''' Combo entries are the texts "1".."N", so index i-1 stands for channel i. Setting
    ''' SelectedIndex to 0 raises the change handler, which reads myAntennaSystem, so that field
    ''' must be assigned before the combo is filled, and at least one channel must exist.
    ''' </summary>
    Public Sub Init(ByVal SystemDiagnostic As SystemDiagnostic, ByVal AntennaSystem As AntennaSystem)
        MySystemDiagnostic = SystemDiagnostic
        myAntennaSystem = AntennaSystem
        SystemView.DefineStructure(myAntennaSystem)
        SystemView.CommentOnSystemEnabled = False
        SweepView.Init(SystemDiagnostic)
        ComboChannel.Items.Clear()
        For i = 1 To myAntennaSystem.Channels.Count
            ComboChannel.Items.Add(CStr(i))
        Next
        ComboChannel.SelectedIndex = 0
        PictureRadarCommunication.Image = My.Resources.led_green
        PictureAntennaConnection.Image = My.Resources.led_green
        PictureRadarSignal.Image = My.Resources.led_green
        SystemView.DrawAxisStyle = GridDrawingStyleEnum.Disabled
        SystemView.AntennaDrawingStyle = DrawingStyleEnum.DrawFilled
        SystemView.ChannelDrawingStyle = DrawingStyleEnum.DrawDashed
        SystemView.DeviceDrawingStyle = DrawingStyleEnum.DrawFilled
        ConfigureClosed()
        ' The resize button stays hidden and disabled until ViewSweep is first called.
        CommandResize.Enabled = False
        CommandResize.Visible = False
    End Sub
    ''' <summary>
    ''' Overrides Init's dashed channel style with filled channels before drawing; always returns 0.
    ''' </summary>
    Public Function View() As Integer
        Me.Text = Translate("System diagnostic")
        SystemView.AntennaDrawingStyle = GPRConfigurationNET.DrawingStyleEnum.DrawFilled
        SystemView.ChannelDrawingStyle = GPRConfigurationNET.DrawingStyleEnum.DrawFilled
        SystemView.DeviceDrawingStyle = GPRConfigurationNET.DrawingStyleEnum.DrawFilled
        SystemView.Init(Me)
        SystemView.ApplicationType = "DEVICES"
        SystemView.Draw()
        Show()
        Return 0
    End Function
    ''' <summary>
    ''' Each array is read from index 1 up to its item count, so it needs Count+1 elements and index
    ''' 0 is ignored. Each label is reset to OK and green, turns red with a prefix on the first
    ''' failure, then gets each failing number appended; DADs 2 and 4 failing give "Failure on DAD:
    ''' 2  4".
    ''' </summary>
    Public Sub SetError(ByVal RadarCommunication() As Boolean, ByVal AntennaConnection() As Int16, ByVal RadarSignal() As Int16)
        ' A Static local keeps its value between calls, so only the first faulty channel ever
        ' found moves the combo; later calls leave the user's choice alone.
        Static FlagSetOnChannel As Boolean = True
        LabelRadarCommunication.Text = "Radar communication OK"
        PictureRadarCommunication.Image = My.Resources.led_green
        For i = 1 To myAntennaSystem.DADs.Count
            If RadarCommunication(i) = False Then
                ' Comparing with the OK text is how the first failure is detected, so both strings
                ' must be changed together.
                If LabelRadarCommunication.Text = "Radar communication OK" Then
                    LabelRadarCommunication.Text = "Failure on DAD: "
                    PictureRadarCommunication.Image = My.Resources.led_red
                End If
                LabelRadarCommunication.Text = LabelRadarCommunication.Text + "  " + CStr(i)
            End If

        Next
        LabelAntennaConnection.Text = "Antenna connection OK"
        PictureAntennaConnection.Image = My.Resources.led_green

        For i = 1 To myAntennaSystem.Antennas.Count
            ' Antenna and signal codes count as faults when greater than zero; radar communication
            ' fails on False.
            If AntennaConnection(i) > 0 Then
                If LabelAntennaConnection.Text = "Antenna connection OK" Then
                    LabelAntennaConnection.Text = "Failure on antenna: "
                    PictureAntennaConnection.Image = My.Resources.led_red
                End If
                SystemView.SetAntennaFaulty(i, True)
                SystemView.SelectAntenna(i)
                LabelAntennaConnection.Text = LabelAntennaConnection.Text + "  " + CStr(i)
            Else
                SystemView.SetAntennaFaulty(i, False)
            End If
        Next
        LabelRadarSignal.Text = "Radar signal OK"
        PictureRadarSignal.Image = My.Resources.led_green
        For i = 1 To myAntennaSystem.Channels.Count
            If RadarSignal(i) > 0 Then
                SystemView.SetChannelFaulty(i, True)
                If FlagSetOnChannel = True Then
                    ' Changing the index raises the combo handler, so ViewSweep starts showing
                    ' this faulty channel.
                    ComboChannel.SelectedIndex = i - 1
                    FlagSetOnChannel = False
                End If
                If LabelRadarSignal.Text = "Radar signal OK" Then
                    LabelRadarSignal.Text = "Failure on channels: "
                    PictureRadarSignal.Image = My.Resources.led_red
                End If
                LabelRadarSignal.Text = LabelRadarSignal.Text + "  " + CStr(i)
            Else
                SystemView.SetChannelFaulty(i, False)
            End If
        Next
        SystemView.Draw()
    End Sub

    ''' <summary>
    ''' Only "UP_LEFT" acts: the channel whose Ys is nearest to Y and strictly within 0.2 is chosen.
    ''' With Y = 1.05 and channels at 1.0 and 1.3, the distances are 0.05 and 0.25, so channel 1 is
    ''' chosen. When none is close enough, SelectedChannel stays 0 and sweeps stop being drawn.
    ''' </summary>
    Public Sub CursorManager(ByVal StatusCode As String, ByVal X As Single, ByVal Y As Single)
        Static CursorId As Integer = 0
        Dim DistXDrw As Single
        Dim MinDistXDrw As Single
        Dim i As Integer
        Static dbClosestChannel(2) As Integer, TotDbClosestChannel(2) As Integer
        Select Case StatusCode
            Case "UP_LEFT"
                MinDistXDrw = 0.2
                SelectedChannel = 0
                For i = 1 To myAntennaSystem.Channels.Count
                    DistXDrw = Math.Abs(Y - myAntennaSystem.Channels(i - 1).Ys)
                    If DistXDrw < MinDistXDrw Then
                        MinDistXDrw = DistXDrw
                        SelectedChannel = i
                    End If
                Next
                If SelectedChannel > 0 Then
                    ComboChannel.SelectedIndex = SelectedChannel - 1
                End If
            Case "UP_RIGHT"

        End Select
    End Sub

    Public Function ViewSweep(ByVal IdChannel As Integer, ByVal Camp As Integer, ByVal YTimeCell As Single, ByVal Sweep() As Single) As Integer
        Static DiagnosticCViewSweep As Integer = 1
        ' IdChannel must use the same 1-based numbering as SelectedChannel.
        If IdChannel = SelectedChannel And SelectedChannel > 0 Then
            '26/11/2015 blocca il resize nel diagnostico in caso di alimentazioni non abilitate
            If Not CommandResize.Enabled Then CommandResize.Enabled = True
            SweepView.View(IdChannel, Camp, YTimeCell, Sweep)
        End If

        ' The button appears on any call, but it is enabled only by a sweep from the selected
        ' channel.
        If Not CommandResize.Visible Then CommandResize.Visible = True
        Return Status
    End Function


    ''' <summary>
    ''' Looks up the channel whose Id equals the combo text, falling back to the first channel when
    ''' no Id matches, then fills the detail labels and selects its channel and transmitting antenna
    ''' in the drawing.
    ''' </summary>
    Private Sub ComboChannel_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboChannel.SelectedIndexChanged
        Dim Channel As GPRConfigurationNET.GPR_SYSTEM_Channel
        Channel = myAntennaSystem.Channels(0)
        For i = 1 To myAntennaSystem.Channels.Count
            If myAntennaSystem.Channels(i - 1).Id = CInt(ComboChannel.Text) Then
                Channel = myAntennaSystem.Channels(i - 1)
            End If
        Next
        LabelPolarization.Text = Channel.Polarization
        LabelFreq.Text = CStr(Channel.Freq_MHz)
        LabelXcell.Text = Utility.ConvXToNewSTND(3, Channel.XCell)
        LabelRange.Text = CStr(Channel.Range_ns)
        LabelTx.Text = CStr(Channel.IdTX)
        LabelRx.Text = CStr(Channel.IdRX)
        SelectedChannel = CInt(ComboChannel.Text)
        SystemView.SelectChannel(SelectedChannel)
        SystemView.SelectAntenna(Channel.IdAntennaTX)
        SystemView.Draw()
    End Sub

    Private Sub CommandPreviousCh_Click(sender As System.Object, e As System.EventArgs) Handles CommandPreviousCh.Click
        ' Wraps around, so going back from the first entry selects the last.
        If ComboChannel.SelectedIndex = 0 Then
            ComboChannel.SelectedIndex = ComboChannel.Items.Count - 1
        Else
            ComboChannel.SelectedIndex = ComboChannel.SelectedIndex - 1
        End If
    End Sub

    Private Sub CommandNextCh_Click(sender As System.Object, e As System.EventArgs) Handles CommandNextCh.Click
        ' Wraps around, so going forward from the last entry selects the first.
        If ComboChannel.SelectedIndex = ComboChannel.Items.Count - 1 Then
            ComboChannel.SelectedIndex = 0
        Else
            ComboChannel.SelectedIndex = ComboChannel.SelectedIndex + 1
        End If
    End Sub

    Private Sub CommandResize_Click(sender As System.Object, e As System.EventArgs) Handles CommandResize.Click
        ' The button text doubles as the expanded/collapsed state and is set only by
        ' ConfigureClosed and ConfigureExpanded.
        If CommandResize.Text = "Show advanced" Then
            ConfigureExpanded()
        Else
            ConfigureClosed()
        End If
    End Sub

    Private Sub ConfigureClosed()
        ' The width is SystemView's right edge plus its left margin, which mirrors the margin on
        ' the right and leaves SweepView outside the client area.
        Me.ClientSize = New Size(SystemView.Right + SystemView.Left, ClientSize.Height)
        CommandResize.Text = "Show advanced"
    End Sub
    Private Sub ConfigureExpanded()
        ' Widening to SweepView's right edge brings the sweep panel into view.
        Me.ClientSize = New Size(SweepView.Right + SystemView.Left, ClientSize.Height)
        CommandResize.Text = "Hide advanced"
    End Sub

    Private Function ValidData() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Asks the diagnostic object to create a form through CreateFormDiagnostic once this one is
    ''' disposed.
    ''' </summary>
    Private Sub FormDiagnostic_Disposed(sender As Object, e As System.EventArgs) Handles MyBase.Disposed
        MySystemDiagnostic.CreateFormDiagnostic()
    End Sub

    Private Sub FormDiagnostic_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
    End Sub
End Class
