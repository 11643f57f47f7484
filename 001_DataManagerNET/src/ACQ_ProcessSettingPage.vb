' A settings page for an eleven-stage signal processing chain. ShowSettings copies a
' ProcessSettings value into on/off buttons and text boxes. ApplySettings copies them back and
' checks the numbers first. Each button keeps its state as "TRUE" or "FALSE" in its Tag.
' SetButtonStatus refreshes the Enabled state of every title label, input box and unit label from
' those Tags, so only the inputs of stages that are switched on are checked and stored. The two
' maximum-depth boxes echo each other's text and feed the single MaxDepth field.
Imports GPRConfigurationNET
Imports GPRConfigurationNET.Utility

Friend Class ACQ_ProcessSettingPage
    ''' <summary>
    ''' Put at the front of every message box, so the user can tell which page or array the error
    ''' belongs to. It stays empty until the caller sets it.
    ''' </summary>
    Public ArrayName As String = ""


    ''' <summary>
    ''' Each SetButtonStatus call below also refreshes the Enabled state of all controls from all
    ''' button Tags. After the eleventh call, every input box is enabled or disabled to match its
    ''' stage.
    ''' </summary>
    Public Sub ShowSettings(ByVal ProcessSettings As ProcessSettings)
        SetButtonStatus(ProcessSettings.EnabledFIRY, Button1_TimedomainBPfilter)
        SetButtonStatus(ProcessSettings.EnabledSoilSample, Button2_SoilCalibration)
        SetButtonStatus(ProcessSettings.EnabledBackGroundRemoval, Button3_BackgroundRemoval)
        SetButtonStatus(ProcessSettings.EnabledSTC1, Button4_GainSTC)
        SetButtonStatus(ProcessSettings.EnabledMigration, Button5_Migration)
        SetButtonStatus(ProcessSettings.EnabledClearX, Button6_SpaceHPMovingAvg)
        SetButtonStatus(ProcessSettings.EnabledSTC2, Button7_2ndGainSTC)
        SetButtonStatus(ProcessSettings.EnabledMigrationT, Button8_CrossMigration)
        SetButtonStatus(ProcessSettings.EnabledClearT, Button9_CrossSpaceHPAvg)
        SetButtonStatus(ProcessSettings.EnabledSTCT, Button10_CrossGainSTC)
        SetButtonStatus(ProcessSettings.EnabledDetection, Button11_Synthesis)

        ' Stored frequencies are multiplied by 1.0E-6 for display, and ApplySettings multiplies by
        ' 1.0E+6 on the way back. A stored 2.0E8 shows as 200, in the MHz unit the range messages
        ' use.
        TextFreqMin.Text = LimitedText(3, ProcessSettings.FirYFreqMin * 1.0E-6)
        TextFreqMax.Text = LimitedText(3, ProcessSettings.FirYFreqMax * 1.0E-6)


        TextMaxDepth.Text = LimitedText(3, ProcessSettings.MaxDepth)
        ' Both depth boxes show the same MaxDepth. Their TextChanged handlers keep them equal
        ' after this.
        TextMaxDepthT.Text = LimitedText(3, ProcessSettings.MaxDepth)


        TextClearXwindow.Text = Utility.LimitedText(3, ProcessSettings.Wnd_ClearX)

        ' The depth step is always shown as 0.5 and cannot be edited. ApplySettings never reads it
        ' back.
        TextDepthStep.Text = Utility.LimitedText(3, 0.5)
        TextDepthStep.ReadOnly = True
        TextThreshold.Text = Utility.LimitedText(3, ProcessSettings.DetectionThreshold_dB)

    End Sub

    ''' <summary>
    ''' Returns True only if every enabled input passes its checks. The stage flags are written
    ''' before any check. A False result therefore leaves the flags and any earlier stored numbers
    ''' already changed in ProcessSettings.
    ''' </summary>
    Public Function ApplySettings(ByRef ProcessSettings As ProcessSettings) As Boolean
        ApplySettings = True

        ' GetButtonStatus takes its first argument ByRef. VB copies the converted Tag back into
        ' the ProcessSettings member, which is how each flag is set.
        GetButtonStatus(ProcessSettings.EnabledFIRY, Button1_TimedomainBPfilter)
        GetButtonStatus(ProcessSettings.EnabledSoilSample, Button2_SoilCalibration)
        GetButtonStatus(ProcessSettings.EnabledBackGroundRemoval, Button3_BackgroundRemoval)
        GetButtonStatus(ProcessSettings.EnabledSTC1, Button4_GainSTC)
        GetButtonStatus(ProcessSettings.EnabledMigration, Button5_Migration)
        GetButtonStatus(ProcessSettings.EnabledClearX, Button6_SpaceHPMovingAvg)
        GetButtonStatus(ProcessSettings.EnabledSTC2, Button7_2ndGainSTC)
        GetButtonStatus(ProcessSettings.EnabledMigrationT, Button8_CrossMigration)
        GetButtonStatus(ProcessSettings.EnabledClearT, Button9_CrossSpaceHPAvg)
        GetButtonStatus(ProcessSettings.EnabledSTCT, Button10_CrossGainSTC)
        GetButtonStatus(ProcessSettings.EnabledDetection, Button11_Synthesis)

        Dim X As Integer
        If TextFreqMin.Enabled Then
            ' ValidText shows its own "Invalid" message, so none is added here.
            If Not ValidText(TextFreqMin.Text, LabelTitle_1.Text & " " & Label_TimeDomainBP_Filter_1.Text) Then

                Return False
            End If
            If Not ValidText(TextFreqMax.Text, LabelTitle_1.Text & " " & Label_TimeDomainBP_Filter_3.Text) Then
                Return False
            End If
            ' Val only accepts a period as the decimal mark, so commas are replaced first. For
            ' example, "1,5" becomes 1.5. The range of 10 to 5000 includes both ends.
            If Val(Replace(TextFreqMin.Text, ",", ".")) < 10 Or Val(Replace(TextFreqMin.Text, ",", ".")) > 5000 Then
                ApplySettings = False
                X = MsgBox(ArrayName + ": Low Cut must be a number between " & LimitedText(2, 10) & " and " & LimitedText(2, 5000) & " MHz", MsgBoxStyle.Exclamation)
                Exit Function
            End If
            If Val(Replace(TextFreqMax.Text, ",", ".")) < 10 Or Val(Replace(TextFreqMax.Text, ",", ".")) > 5000 Then
                ApplySettings = False
                X = MsgBox(ArrayName + ": High Cut must be a number between " & LimitedText(2, 10) & " and " & LimitedText(2, 5000) & " MHz", MsgBoxStyle.Exclamation)
                Exit Function
            End If

            ' The minimum must be strictly below the maximum, so equal values are rejected.
            ' Accepted text is stored in Hz: "200" becomes 2.0E8.
            If Val(Replace(TextFreqMin.Text, ",", ".")) < Val(Replace(TextFreqMax.Text, ",", ".")) Then
                If TextFreqMin.Enabled Then
                    ProcessSettings.FirYFreqMin = Val(Replace(TextFreqMin.Text, ",", ".")) * 1.0E+6
                End If
                If TextFreqMax.Enabled Then
                    ProcessSettings.FirYFreqMax = Val(Replace(TextFreqMax.Text, ",", ".")) * 1.0E+6
                End If

            Else
                ApplySettings = False
                X = MsgBox(ArrayName + ": freq.max must be grater than freq.min", MsgBoxStyle.Exclamation)
                Exit Function
            End If
        End If

        If TextMaxDepth.Enabled Then

            If Not ValidText(TextMaxDepth.Text, LabelTitle_5.Text & " " & Label_Migration_1.Text) Then
                ApplySettings = False
                Exit Function
            End If
            ' Depth must lie between 0 and 10, both ends included. A blank box is normally
            ' rejected earlier by ValidText.
            If Val(Replace(TextMaxDepth.Text, ",", ".")) < 0 Or Val(Replace(TextMaxDepth.Text, ",", ".")) > 10 Then
                ApplySettings = False
                X = MsgBox(ArrayName + ": depth.max must be a positive number smaller than " & LimitedText(2, 10), vbExclamation)
                Exit Function
            End If
            ProcessSettings.MaxDepth = Val(Replace(TextMaxDepth.Text, ",", "."))

        End If

        ' The cross depth box is checked only when the main depth box is off. When both are on,
        ' they hold the same text and write the same MaxDepth, so one check is enough.
        If TextMaxDepthT.Enabled And Not TextMaxDepth.Enabled Then

            If Not ValidText(TextMaxDepthT.Text, LabelTitle_8.Text & " " & Label_MaxDepth_1.Text) Then
                ApplySettings = False
                Exit Function
            End If
            If Val(Replace(TextMaxDepthT.Text, ",", ".")) < 0 Or Val(Replace(TextMaxDepthT.Text, ",", ".")) > 10 Then
                ApplySettings = False
                X = MsgBox(ArrayName + ": depth.max must be a positive number smaller than " & LimitedText(2, 10), vbExclamation)
                Exit Function
            End If
            ProcessSettings.MaxDepth = Val(Replace(TextMaxDepthT.Text, ",", "."))

        End If


        If TextClearXwindow.Enabled Then
            If Not ValidText(TextClearXwindow.Text, LabelTitle_6.Text & " " & Label_ClearX_1.Text) Then
                ApplySettings = False
                Exit Function
            End If
            ' Zero is accepted here. Only negative window widths are rejected.
            If Val(Replace(TextClearXwindow.Text, ",", ".")) < 0 Then
                ApplySettings = False
                X = MsgBox(ArrayName + ": " & LabelTitle_6.Text & ",window width must be a positive number!", vbExclamation)
                Exit Function
            End If
            If TextClearXwindow.Enabled Then
                ProcessSettings.Wnd_ClearX = Val(Replace(TextClearXwindow.Text, ",", "."))
            End If
        End If


        If TextThreshold.Enabled Then

            ' This is the last block, so If/ElseIf replaces Exit Function. A failure only sets the
            ' False result, and control falls through to the end.
            If Not ValidText(TextThreshold.Text, LabelTitle_11.Text & " " & Label_Synth_3.Text) Then
                ApplySettings = False
            ElseIf Val(Replace(TextThreshold.Text, ",", ".")) < 1 Or Val(Replace(TextThreshold.Text, ",", ".")) > 30 Then
                ApplySettings = False
                X = MsgBox(ArrayName + ": Threshold must be a number between " & LimitedText(2, 1) & " and " & LimitedText(2, 30) & " dB", MsgBoxStyle.Exclamation)
            Else
                ProcessSettings.DetectionThreshold_dB = Val(Replace(TextThreshold.Text, ",", "."))

            End If
        End If

    End Function

    ''' <summary>
    ''' Assigning the string to a Single uses VB's implicit conversion, which depends on the current
    ''' culture. A conversion error jumps to L0, which shows a message and returns False. The result
    ''' only says whether the text converts. Range checks and the comma-to-period handling are left
    ''' to the caller.
    ''' </summary>
    Public Function ValidText(ByVal Str As String, ByVal Name As String) As Boolean
        On Error GoTo L0
        Dim X As Integer
        Dim temp As Single
        ValidText = True
        temp = Str
        Exit Function
L0:
        ValidText = False
        X = MsgBox(ArrayName + ": Invalid " & Name, vbExclamation)
    End Function

    ''' <summary>
    ''' The Tag string "TRUE" or "FALSE" is converted to Boolean when assigned, inverted, and
    ''' written back through SetButtonStatus.
    ''' </summary>
    Private Sub ChangeButtonStatus(ByRef Button As Button)
        Dim Active As Boolean
        Active = Button.Tag
        Active = Not Active
        SetButtonStatus(Active, Button)
    End Sub

    Private Sub SetButtonStatus(ByVal Active As Boolean, ByRef Button As Button)
        ' The state is stored as an upper-case string. GetButtonStatus and ChangeButtonStatus
        ' convert it back to Boolean.
        Button.Tag = UCase(CStr(Active))
        If Active Then
            Button.BackgroundImage = My.Resources.accensione_on3

        Else
            Button.BackgroundImage = My.Resources.accensione_off
        End If
        ' Each property passed ByRef here receives the button's Boolean state through VB's
        ' copy-back. This calls GetButtonStatus to switch each stage's title label on or off with
        ' its button.
        GetButtonStatus(LabelTitle_1.Enabled, Button1_TimedomainBPfilter)
        GetButtonStatus(LabelTitle_2.Enabled, Button2_SoilCalibration)
        GetButtonStatus(LabelTitle_3.Enabled, Button3_BackgroundRemoval)
        GetButtonStatus(LabelTitle_4.Enabled, Button4_GainSTC)
        GetButtonStatus(LabelTitle_5.Enabled, Button5_Migration)
        GetButtonStatus(LabelTitle_6.Enabled, Button6_SpaceHPMovingAvg)
        GetButtonStatus(LabelTitle_7.Enabled, Button7_2ndGainSTC)
        GetButtonStatus(LabelTitle_8.Enabled, Button8_CrossMigration)
        GetButtonStatus(LabelTitle_9.Enabled, Button9_CrossSpaceHPAvg)
        GetButtonStatus(LabelTitle_10.Enabled, Button10_CrossGainSTC)
        GetButtonStatus(LabelTitle_11.Enabled, Button11_Synthesis)


        ' The same copy-back makes each stage's input boxes and unit labels follow its button.
        ' ApplySettings relies on these Enabled flags to decide which inputs to check and store.
        ' Stages without inputs have only their title label updated.
        GetButtonStatus(TextFreqMin.Enabled, Button1_TimedomainBPfilter)
        GetButtonStatus(TextFreqMax.Enabled, Button1_TimedomainBPfilter)
        GetButtonStatus(Label_TimeDomainBP_Filter_1.Enabled, Button1_TimedomainBPfilter)
        GetButtonStatus(Label_TimeDomainBP_Filter_2.Enabled, Button1_TimedomainBPfilter)
        GetButtonStatus(Label_TimeDomainBP_Filter_3.Enabled, Button1_TimedomainBPfilter)
        GetButtonStatus(Label_TimeDomainBP_Filter_4.Enabled, Button1_TimedomainBPfilter)

        GetButtonStatus(TextMaxDepth.Enabled, Button5_Migration)
        GetButtonStatus(Label_Migration_1.Enabled, Button5_Migration)
        GetButtonStatus(Label_Migration_2.Enabled, Button5_Migration)

        GetButtonStatus(TextClearXwindow.Enabled, Button6_SpaceHPMovingAvg)
        GetButtonStatus(Label_ClearX_1.Enabled, Button6_SpaceHPMovingAvg)
        GetButtonStatus(Label_ClearX_2.Enabled, Button6_SpaceHPMovingAvg)

        GetButtonStatus(TextMaxDepthT.Enabled, Button8_CrossMigration)
        GetButtonStatus(Label_MaxDepth_1.Enabled, Button8_CrossMigration)
        GetButtonStatus(Label_MaxDepth_2.Enabled, Button8_CrossMigration)

        GetButtonStatus(TextThreshold.Enabled, Button11_Synthesis)
        GetButtonStatus(TextDepthStep.Enabled, Button11_Synthesis)
        GetButtonStatus(Label_Synth_1.Enabled, Button11_Synthesis)
        GetButtonStatus(Label_Synth_2.Enabled, Button11_Synthesis)
        GetButtonStatus(Label_Synth_3.Enabled, Button11_Synthesis)
        GetButtonStatus(Label_Synth_4.Enabled, Button11_Synthesis)

    End Sub

    ''' <summary>
    ''' Converts the Tag to Boolean and assigns it to the ByRef target. The target can be a settings
    ''' member or a control property.
    ''' </summary>
    Private Sub GetButtonStatus(ByRef Active As Boolean, ByVal Button As Button)
        Active = CType(Button.Tag, Boolean)
    End Sub

    ''' <summary>
    ''' Each button's Click handler only toggles that button's state, which also refreshes the
    ''' Enabled state of all inputs.
    ''' </summary>
    Private Sub Button1_TimedomainBPfilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1_TimedomainBPfilter.Click
        ChangeButtonStatus(Button1_TimedomainBPfilter)
    End Sub

    Private Sub Button2_SoilCalibration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2_SoilCalibration.Click
        ChangeButtonStatus(Button2_SoilCalibration)

    End Sub

    Private Sub Button3_BackgroundRemoval_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3_BackgroundRemoval.Click
        ChangeButtonStatus(Button3_BackgroundRemoval)

    End Sub

    Private Sub Button4_GainSTC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4_GainSTC.Click
        ChangeButtonStatus(Button4_GainSTC)

    End Sub

    Private Sub Button5_Migration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5_Migration.Click
        ChangeButtonStatus(Button5_Migration)

    End Sub

    Private Sub Button6_SpaceHPMovingAvg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6_SpaceHPMovingAvg.Click
        ChangeButtonStatus(Button6_SpaceHPMovingAvg)

    End Sub

    Private Sub Button7_2ndGainSTC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7_2ndGainSTC.Click
        ChangeButtonStatus(Button7_2ndGainSTC)

    End Sub

    Private Sub Button8_CrossMigration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8_CrossMigration.Click
        ChangeButtonStatus(Button8_CrossMigration)

    End Sub

    Private Sub Button9_CrossSpaceHPAvg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9_CrossSpaceHPAvg.Click
        ChangeButtonStatus(Button9_CrossSpaceHPAvg)

    End Sub

    Private Sub Button10_CrossGainSTC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10_CrossGainSTC.Click
        ChangeButtonStatus(Button10_CrossGainSTC)

    End Sub

    Private Sub Button11_Synthesis_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11_Synthesis.Click
        ChangeButtonStatus(Button11_Synthesis)

    End Sub

    Private Sub TextMaxDepth_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextMaxDepth.TextChanged
        ' Keeps the cross depth box equal to the main one. Echoing the same text back to a text
        ' box that already holds it should not change its text, so the two handlers do not keep
        ' calling each other.
        TextMaxDepthT.Text = TextMaxDepth.Text

    End Sub

    Private Sub TextMaxDepthT_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextMaxDepthT.TextChanged
        ' The reverse echo: edits in the cross depth box are copied to the main depth box.
        TextMaxDepth.Text = TextMaxDepthT.Text

    End Sub

End Class
