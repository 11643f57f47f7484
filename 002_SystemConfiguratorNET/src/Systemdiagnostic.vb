' Wraps a diagnostic form for a multi-channel radar antenna system and feeds it sweeps from the
' channel currently selected there. InitSystem must run first: it loads the antenna configuration,
' builds the form bound to it, and sizes the per-channel status array that SetError later fills
' from the radar signal flags. AddSweep converts the raw 16-bit buffer to floats through native
' routines, optionally filters and aligns it, squares it for power input, and hands it to the
' form. The form's return value goes into DiagnosticOutput, and while that is nonzero no further
' sweeps are shown until InitSystem resets it.
Imports GPRConfigurationNET
Public Class SystemDiagnostic

    Public InputDataType As String
    Public DiagnosticOutput As Integer = 0
    'Ritorna il valore output della diagnostica impostato dal FORMDIAG quando chiuso
    Public FormDiagnostic As FormDiagnostic = New FormDiagnostic
    ''' <summary>
    ''' Holds the last RadarSignal flag per channel; AddSweep reads it by channel Id, and a zero
    ''' flag allows the filtering chain.
    ''' </summary>
    Private MyChannelsStatus As Integer()

    Private AntennaSystem As AntennaSystem = New AntennaSystem


    Public Sub InitSystem(ByVal Path As String, ByVal LanguagePath As String, ByVal SystemConfiguration As GPR_System_Configuration)
        DiagnosticOutput = 0
        Init(Path)


        Module1.LanguagePath = LanguagePath
        AntennaSystem.InitFromObj(SystemConfiguration)

        CreateFormDiagnostic()


        ' ReDim sets the upper bound, so with 4 channels indices 0 to 6 exist.
        ReDim MyChannelsStatus(AntennaSystem.Channels.Count + 2)

    End Sub

    Public Sub CreateFormDiagnostic()

        FormDiagnostic = New FormDiagnostic
        FormDiagnostic.Init(Me, AntennaSystem)
        FormDiagnostic.myAntennaSystem = AntennaSystem

    End Sub

    Public Sub View()
        If IsNothing(FormDiagnostic) Then
            FormDiagnostic = New FormDiagnostic
            FormDiagnostic.Init(Me, AntennaSystem)
            FormDiagnostic.myAntennaSystem = AntennaSystem
        End If
        FormDiagnostic.View()
    End Sub
    Public Sub Hide()
        FormDiagnostic.Hide()
    End Sub
    Public Sub SelectChannel(ByVal IdChannel As Integer)
        FormDiagnostic.ComboChannel.SelectedItem = CStr(IdChannel)

    End Sub
    ''' <summary>
    ''' RadarSignal must have at least Count+1 elements, since indices 1 to Count are copied into
    ''' the status array.
    ''' </summary>
    Public Sub SetError(ByRef RadarCommunication() As Boolean, ByRef AntennaConnection() As Short, ByRef RadarSignal() As Short)
        FormDiagnostic.SetError(RadarCommunication, AntennaConnection, RadarSignal)
        For Ch As Integer = 1 To AntennaSystem.Channels.Count

            MyChannelsStatus(Ch) = RadarSignal(Ch)
        Next
    End Sub
    Private Declare Sub ConvInt2ToReal Lib "GredDXIF6.DLL" (ByRef Camp As Integer, ByRef J2Buffer As System.Int16, ByRef Value As Single)


    Private Declare Sub FilterFir Lib "GredProcesKernelF6.DLL" (ByRef Cell As Single, ByRef FreqMin As Single, ByRef FreqMax As Single, ByRef LenArray As Integer, ByRef Value As Single)
    Private Declare Sub ZeroCross Lib "GredProcesKernelF6.DLL" (ByRef IndexYOffset As Integer, ByRef LenArray As Integer, ByRef Value As Single)
    Private Declare Sub ShiftSoilcalibration Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef IndexYOffset As Integer, ByRef Value As Single)

    Public Function AddSweep(ByVal IdChannel As Integer, ByVal Code As Integer, ByVal ClockCounter As Integer, ByVal WheelStepCounter As Integer, ByRef J2Buffer() As Short) As Integer
        Dim I, IndexOffset As Integer
        ' Static locals keep the resolved channel between calls, so the list is searched again
        ' only when IdChannel changes.
        Static Ch As GPR_SYSTEM_Channel
        Static PreviousIdChannel As Integer = -1
        Dim Signal() As Single

        IndexOffset = 1
        AddSweep = 0
        If FormDiagnostic.SelectedChannel = IdChannel Then
            For I = 0 To AntennaSystem.Channels.Count - 1
                If AntennaSystem.Channels(I).Id = IdChannel And PreviousIdChannel <> IdChannel Then
                    Ch = CType(AntennaSystem.Channels(I), GPR_SYSTEM_Channel)
                    PreviousIdChannel = Ch.Id
                End If
            Next
            AddSweep = 0
            If DiagnosticOutput = 0 Then
                ChDir(ApplicationPath)
                AddSweep = 0

                ' Signal is used 1-based: element 1 is passed by reference as the start of the
                ' block the native routine fills with NSamples values.
                ReDim Signal(Ch.NSamples)
                ConvInt2ToReal(Ch.NSamples, J2Buffer(1), Signal(1))

                ' Any exception from the native calls is swallowed, leaving Signal as processed up
                ' to that point.
                If (InputDataType = "PRO" Or InputDataType = "POW") And MyChannelsStatus(Ch.Id) = 0 Then
                    Try

                        FilterFir(Ch.YTimeCell, 100000000, 1500000000, Ch.NSamples, Signal(1))
                        ZeroCross(IndexOffset, Ch.NSamples, Signal(1))
                        ' Moves the zero-crossing index 10 samples earlier without going below 1,
                        ' e.g. 35 becomes 25 and 7 becomes 1.
                        IndexOffset = Math.Max(1, IndexOffset - 10)
                        ShiftSoilcalibration(Ch.NSamples, IndexOffset, Signal(1))
                    Catch
                    End Try
                End If
                If InputDataType = "POW" Then
                    For I = 1 To Ch.NSamples
                        ' Squaring runs after any filtering, so POW shows the power of the aligned
                        ' signal.
                        Signal(I) = Signal(I) * Signal(I)

                    Next
                End If

                ' Saving the result here means a nonzero value from the form stops later sweeps
                ' from being displayed.
                AddSweep = FormDiagnostic.ViewSweep(IdChannel, Ch.NSamples, Ch.YTimeCell, Signal)
                DiagnosticOutput = AddSweep

            End If

        End If



    End Function
End Class
