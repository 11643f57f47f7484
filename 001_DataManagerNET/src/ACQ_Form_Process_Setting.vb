' Shows each process setting on its own tab of a modal dialog, titled by polarization and
' frequency, with an ACQ_ProcessSettingPage loaded from that setting. View fills the tabs, waits
' in ShowDialog, then returns whether Apply closed the dialog. The Ok field carries that result
' from the click handlers back to View.
Imports GPRConfigurationNET

Friend Class ACQ_Form_Process_Setting

    Private MyProcessSettings As Collection
    Private MyDataManager As DataManager
    Private Id As Integer = 0

    Private ProcessSettingsPages() As ACQ_ProcessSettingPage
    Private Ok As Boolean

    Public Function View(ByVal DataManager As DataManager, ByVal _
                    ProcessSettingsCollection As Collection) As Boolean
        CommandSKyCalibration.Visible = (MyVar.ApplicationType = eApplicationType.eFenrafenAntennaType)
        MyDataManager = DataManager
        MyProcessSettings = ProcessSettingsCollection

        ' Gives indices 0..Count, so pages sit at 1..Count to match the collection's 1-based Item;
        ' slot 0 stays empty.
        ReDim ProcessSettingsPages(MyProcessSettings.Count)
        Tab.TabPages.Clear()


        Dim i As Integer
        For i = 1 To MyProcessSettings.Count
            Tab.TabPages.Add(MyProcessSettings.Item(i).Polarization + " " + _
                             CStr(MyProcessSettings.Item(i).Freq_MHz) + " MHz")

            ProcessSettingsPages(i) = New ACQ_ProcessSettingPage
            ProcessSettingsPages(i).ArrayName = MyProcessSettings.Item(i).Polarization + " " + _
                                CStr(MyProcessSettings.Item(i).Freq_MHz) + " MHz"

            ' Tab pages are 0-based, so setting i goes on tab i-1.
            ProcessSettingsPages(i).Parent = Tab.TabPages.Item(i - 1)
            ProcessSettingsPages(i).ShowSettings(MyProcessSettings.Item(i))
        Next

        View = False
        Me.ShowDialog()
        View = Ok

        If Ok Then
            For i = 1 To MyProcessSettings.Count
                ProcessSettingsPages(i).ApplySettings(MyProcessSettings.Item(i))
            Next i
        End If


    End Function
    Private Sub CommandApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandApply.Click
        Dim i As Integer
        Ok = True
        For i = 1 To MyProcessSettings.Count
            ' VB's And does not short-circuit, so every page still applies its values after an
            ' earlier one fails.
            Ok = Ok And ProcessSettingsPages(i).ApplySettings(MyProcessSettings.Item(i))
        Next i
        ' Hiding the form ends ShowDialog in View only when every page applied.
        If Ok Then Me.Visible = False
    End Sub

    Private Sub CommandClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandClose.Click
        Ok = False
        Me.Visible = False
    End Sub

    Private Sub CommandSKyCalibration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandSKyCalibration.Click
        MyDataManager.SkyCalibration()
    End Sub
End Class
