''' <summary>
''' A modal dialog edits one text value. View shows it in TextValue and copies the edited text back
''' to the ByRef argument only when Apply set Ok. Both buttons hide the form, which ends ShowDialog.
''' </summary>
Friend Class FormSetValue
    Private Ok As Boolean
    Public Function View(ByRef Text As String) As Boolean
        Dim Restult As Boolean = False
        TextValue.Text = Text
        Me.ShowDialog()
        Restult = Ok
        If Restult Then
            Text = TextValue.Text
        End If
        Return Restult
    End Function

    Private Sub CommandApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandApply.Click
        Ok = True
        Me.Visible = False
    End Sub

    Private Sub CommandCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandCancel.Click
        Ok = False
        Me.Visible = False
    End Sub
End Class
