Imports DataManagerNET

''' <summary>
''' Drives the processing-settings dialog of a DataManager the way an operator would, then checks
''' what its Apply and Close buttons leave in ACQ_StoreModule.ProcessSettingCollection. Each dialog
''' test builds a fresh DataManager with the two-array radar. Operate then opens the dialog and runs
''' the given steps from a timer, one per tick, collecting the text of every message box. Two other
''' tests check the copy of a setting and the FIR band-pass command of a single channel directly.
''' </summary>
Public Class ProcessSettingsTests

    <Fact>
    Public Sub ApplyWritesTheSettingsTheAcquisitionReads()
        Dim Shown As String = ""
        Dim Messages As List(Of String) = Operate(NewDataManager(),
            Sub(D)
                ' The tab captions and high-cut texts are read before any edit, so they show each
                ' array's defaults.
                Shown = String.Join(" ", D.Tab.TabPages(0).Text, Page(D, 0).TextFreqMax.Text, D.Tab.TabPages(1).Text, Page(D, 1).TextFreqMax.Text)
                ' The text is in MHz: 250 is stored as 250000000 Hz in setting 2, which belongs to
                ' the VV array.
                Page(D, 1).TextFreqMin.Text = "250"
                ' No Close step follows and no message is expected, so a successful Apply must
                ' close the dialog itself before the 20 s deadline.
                D.CommandApply.PerformClick()
            End Sub)
        Assert.Empty(Messages)
        Assert.Equal("HH 600 MHz 1500 VV 200 MHz 1000", Shown)
        Assert.Equal(250000000.0F, ACQ_StoreModule.ProcessSettingCollection(2).FirYFreqMin)
        Assert.Equal(100000000.0F, ACQ_StoreModule.ProcessSettingCollection(1).FirYFreqMin)
    End Sub

    <Fact>
    Public Sub ApplyRefusesALowCutAboveTheHighCutAndCloseKeepsTheSettings()
        Dim Messages As List(Of String) = Operate(NewDataManager(),
            Sub(D)
                ' 1600 MHz is above the HH page's 1500 MHz high cut.
                Page(D, 0).TextFreqMin.Text = "1600"
                D.CommandApply.PerformClick()
            End Sub,
            Sub(D) D.CommandClose.PerformClick())
        ' The refused Apply leaves the dialog open, which is why the second step can still press
        ' Close.
        Assert.Equal({"HH 600 MHz: freq.max must be grater than freq.min"}, Messages)
        ' The rejected low cut is not saved and Close writes nothing, so setting 1 keeps 100 MHz.
        Assert.Equal(100000000.0F, ACQ_StoreModule.ProcessSettingCollection(1).FirYFreqMin)
    End Sub

    <Fact>
    Public Sub ApplyReadsADecimalComma()
        ' Under a decimal-comma culture a depth typed as 1,5 is saved as 1.5.
        Dim Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' Set before the dialog is created, so its parsing runs under de-DE; the Finally block
        ' restores the culture for the tests that follow.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Assert.Empty(Operate(NewDataManager(),
                Sub(D)
                    Page(D, 0).TextMaxDepth.Text = "1,5"
                    D.CommandApply.PerformClick()
                End Sub))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Culture
        End Try
        Assert.Equal(1.5F, ACQ_StoreModule.ProcessSettingCollection(1).MaxDepth)
    End Sub

    <Fact>
    Public Sub CopyTakesTheThresholdCamp()
        Dim Copy As New ProcessSettings
        Copy.InitFromThisSettings(New ProcessSettings With {.ExtimateThresholdCamp = 5})
        Assert.Equal(5, Copy.ExtimateThresholdCamp)
    End Sub

    <Fact>
    Public Sub FirCommandFiltersInItsBand()
        ' A 600 MHz pulse of 3 V, band-passed at 100 to 200 MHz, keeps well under 1 V.
        Dim Ch As New ACQ_Channel With {.CampY = 256, .Range_ns = 40}
        Ch.Init("", Nothing)
        Ch.InitMemory(1)
        Ch.SetTrajectoryManager(New TrajectoryManager)
        Ch.CampX = 1
        ' A period of 10.7 samples makes a 600 MHz pulse: one sample is 40 ns / 256 = 0.156 ns,
        ' and 1 / (600 MHz × 0.156 ns) ≈ 10.7.
        Ch.AddSweep(0, 0, 0, 0, 0, MakeSweep(256, 10.7, DirectSample, 1))
        Ch.ProcessLine("FILTER_FIR_Y 100000000,200000000")
        ' Sweep 1 is the one just added; the filter must bring its 3 V peak down to 1 or less.
        Assert.InRange(Ch.MySweeps(1).StndProcessedData.Max(Function(V) Math.Abs(V)), 0, 1)
    End Sub

    ''' <summary>
    ''' Settings 1 are the HH 600 MHz array's, 2 the VV 200 MHz array's.
    ''' </summary>
    Private Function NewDataManager() As DataManager
        ' A fixed folder under the temporary path, shared by every dialog test and never removed.
        Dim Zone As String = Path.Combine(Path.GetTempPath(), "ProcessSettingsTests")
        Dim DM As New DataManager
        DM.Init(Zone)
        DM.SetWorkingArea(Zone, "Test", Zone, "Zone")
        DM.SetRadarConfiguration(TwoArrayConfiguration())
        Return DM
    End Function

    Private Function Page(ByVal D As ACQ_Form_Process_Setting, ByVal Index As Integer) As ACQ_ProcessSettingPage
        ' Each tab page holds its settings page as its first control.
        Return D.Tab.TabPages(Index).Controls(0)
    End Function

    ''' <summary>
    ''' Opens the dialog through the data manager while a timer plays the operator: each message box
    ''' is read and closed; while the dialog shows with no box over it, the next step is posted to it.
    ''' A dialog still open 20 s on is closed. Returns the messages.
    ''' </summary>
    Private Function Operate(ByVal DM As DataManager, ByVal ParamArray Steps() As Action(Of ACQ_Form_Process_Setting)) As List(Of String)
        Dim Messages As New List(Of String)
        Dim NextStep As Integer = 0
        Dim Deadline As Date = Now.AddSeconds(20)
        ' A Windows Forms timer ticks on the UI thread, so it keeps firing inside the modal loops
        ' of the dialog and of any message box.
        Using Clock As New Timer With {.Interval = 100}
            AddHandler Clock.Tick,
                Sub()
                    ' The message box is found by its type name.
                    Dim Box As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(F) F.GetType().Name = "MessageBoxForm")
                    Dim D As ACQ_Form_Process_Setting = Application.OpenForms.OfType(Of ACQ_Form_Process_Setting).FirstOrDefault()
                    If Box IsNot Nothing Then
                        ' Mono's message box form keeps its text here.
                        Messages.Add(Box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Box))
                        Box.Close()
                    ElseIf D Is Nothing Then
                    ElseIf D.Visible And NextStep < Steps.Length Then
                        Dim S As Action(Of ACQ_Form_Process_Setting) = Steps(NextStep)
                        NextStep += 1
                        D.BeginInvoke(Sub() S(D))
                    ElseIf Now > Deadline Then
                        Messages.Add("still open")
                        D.Close()
                    End If
                End Sub
            ' Started before the dialog opens, so its ticks are already waiting when the dialog's
            ' loop runs.
            Clock.Start()
            DM.EditProcessingParameters()
        End Using
        ' Every step must have been posted before the dialog closed.
        Assert.Equal(Steps.Length, NextStep)
        Return Messages
    End Function

End Class
