Imports GPRConfigurationNET

''' <summary>
''' Builds radar configurations for the tests the way a host does, through GPR_System_Configuration.
''' </summary>
Public Module TestRadar

    ''' <summary>
    ''' One DAD; an HH array of NHH channels at 600 MHz and a VV array of NVV channels at 200 MHz,
    ''' channels Spacing apart across the swath (the VV channels added in descending Ys).
    ''' </summary>
    Public Function TwoArrayConfiguration(Optional ByVal NHH As Integer = 4, Optional ByVal NVV As Integer = 3, Optional ByVal NSamples As Integer = 256, Optional ByVal Spacing As Single = 0.1) As GPR_System_Configuration
        Dim Config As New GPR_System_Configuration
        Config.Name = "Test"
        Config.AddDAD(0, "127.0.0.1", 0, 0, 1, 400, 400, 0)
        AddArrayAntenna(Config, 600, 0, NHH, Spacing, 40, NSamples, False)
        AddArrayAntenna(Config, 200, 90, NVV, Spacing, 80, NSamples, True)
        Config.SetGeometry()
        Return Config
    End Function

    ''' <summary>
    ''' An antenna at the origin whose element pair k (TX at Xa -0.05, RX at Xa 0.05) lies at
    ''' Ya = (k - 1) * Spacing, with one channel per pair.
    ''' </summary>
    Public Sub AddArrayAntenna(ByVal Config As GPR_System_Configuration, ByVal Freq_MHz As Integer, ByVal Alpha As Single, ByVal N As Integer, ByVal Spacing As Single, ByVal Range_ns As Single, ByVal NSamples As Integer, ByVal Descending As Boolean)
        Dim k As Integer
        Config.AddAntenna("Array", 1, 0, 0, 0, 0, 0)
        Dim Antenna As GPR_SYSTEM_Antenna = Config.Antennas(Config.Antennas.Count - 1)
        For k = 1 To N
            Antenna.MyTx.Add(NewElement("TX", k, Freq_MHz, Alpha, -0.05, (k - 1) * Spacing))
            Antenna.MyRx.Add(NewElement("RX", k, Freq_MHz, Alpha, 0.05, (k - 1) * Spacing))
        Next
        Antenna.SetGeometry()
        For k = 1 To N
            Dim IdElement As Integer = If(Descending, N + 1 - k, k)
            Config.AddChannel(1, Antenna.Id, IdElement, Antenna.Id, IdElement, 1, 0.02, Range_ns, NSamples)
        Next
    End Sub

    Private Function NewElement(ByVal Type As String, ByVal Id As Integer, ByVal Freq_MHz As Integer, ByVal Alpha As Single, ByVal Xa As Single, ByVal Ya As Single) As GPR_SYSTEM_RTX
        Dim E As New GPR_SYSTEM_RTX
        E.Type = Type
        E.Id = Id
        E.Freq_MHz = Freq_MHz
        E.Alpha = Alpha
        E.Xa = Xa
        E.Ya = Ya
        Return E
    End Function

End Module
