' A modal dialog edits the X and Y clip range, step and grid line style of an analysis graph grid.
' View copies the grid's values into the text boxes and option buttons, shows the form, and writes
' the edited values back only when the Ok flag is set. Apply sets that flag and closes the dialog
' only after ValidData accepts every field. Cancel clears the flag. The Ok field is the only link
' between the button handlers and View.
Imports GPRConfigurationNET.GlobalVariable

Friend Class FormSetAnalysisGraphic

    Private Ok As Boolean

    ''' <summary>
    ''' Grid is passed ByRef and is changed only on Apply; the return value tells the caller whether
    ''' it was changed.
    ''' </summary>
    Public Function View(ByRef Grid As Analysis_Graphic_Grid) As Boolean
        ' Reset so that a value left from an earlier showing of the same form cannot count as
        ' Apply.
        Ok = False

        GroupX.Text = "X-Axis [Nsec]"
        GroupY.Text = Grid.Ordinate

        TextXmin.Text = LimitedText(3, Grid.XClipMin)
        TextXMax.Text = LimitedText(3, Grid.XClipMax)
        TextXStep.Text = LimitedText(3, Grid.XClipStep)

        TextYMin.Text = LimitedText(3, Grid.YClipMin)
        TextYMax.Text = LimitedText(3, Grid.YClipMax)
        TextYStep.Text = LimitedText(3, Grid.YClipStep)

        Option1.Checked = (Grid.GridStyle = eClipGridStyle.None)
        Option2.Checked = (Grid.GridStyle = eClipGridStyle.Dash)
        Option3.Checked = (Grid.GridStyle = eClipGridStyle.Solid)

        Me.ShowDialog()

        If (Ok) Then
            Grid.XClipMin = Val(TextXmin.Text)
            Grid.XClipMax = Val(TextXMax.Text)
            Grid.XClipStep = Val(TextXStep.Text)

            Grid.YClipMin = Val(TextYMin.Text)
            Grid.YClipMax = Val(TextYMax.Text)
            Grid.YClipStep = Val(TextYStep.Text)

            ' If no option button is checked, GridStyle keeps its previous value.
            If (Option1.Checked) Then
                Grid.GridStyle = eClipGridStyle.None
            ElseIf (Option2.Checked) Then
                Grid.GridStyle = eClipGridStyle.Dash
            ElseIf (Option3.Checked) Then
                Grid.GridStyle = eClipGridStyle.Solid
            End If
        End If
        View = Ok
    End Function

    Private Function ValidData() As Boolean
        ' Each check converts text to Single as Val reads it, with a decimal point and no thousands
        ' separator; a failed conversion jumps to err, which shows the msg set last.
        On Error GoTo err
        Dim k As Integer, msg As String
        Dim number As Single

        ' Each field gets focus before it is checked, so after the error message the failing box
        ' is the one with focus.
        TextXmin.Focus()
        msg = "Invalid X-Min "
        number = Single.Parse(TextXmin.Text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture)

        TextXMax.Focus()
        msg = "Invalid X-Max "
        number = Single.Parse(TextXMax.Text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture)

        TextXStep.Focus()
        msg = "Invalid X-Step "
        number = Single.Parse(TextXStep.Text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture)
        number = Val(TextXStep.Text)
        If (number <= 0) Then
            msg = "X-Step must be positive "
            ' Assigning a non-numeric string to a Single raises a conversion error, which sends
            ' the step and range rule failures to the same err handler as the parse failures.
            number = "p"
        End If

        number = Val(TextXmin.Text)
        Dim v As Single = Val(TextXMax.Text)

        ' Equal values fail too: X-Min 5 and X-Max 5 give v <= number and show the range message.
        If (v <= number) Then
            msg = "X-Max must be greater than X-Min "
            number = "p"
        End If

        TextYMin.Focus()
        msg = "Invalid Y-Min "
        number = Single.Parse(TextYMin.Text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture)

        TextYMax.Focus()
        msg = "Invalid Y-Max "
        number = Single.Parse(TextYMax.Text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture)

        TextYStep.Focus()
        msg = "Invalid Y-Step "
        number = Single.Parse(TextYStep.Text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture)
        number = Val(TextYStep.Text)
        If (number <= 0) Then
            msg = "Y-Step must be positive "
            number = "p"
        End If

        number = Val(TextYMin.Text)
        v = Val(TextYMax.Text)

        If (v <= number) Then
            msg = "Y-Max must be greater than Y-Min "
            number = "p"
        End If
        Return True
err:
        k = MsgBox(msg, MsgBoxStyle.Exclamation)
        Return False
    End Function

    Private Sub CommandApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandApply.Click
        If (ValidData()) Then
            Ok = True
            ' Setting DialogResult closes the modal dialog; when validation fails, the dialog
            ' stays open with Ok still False.
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub CommandCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandCancel.Click
        Ok = False
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class
