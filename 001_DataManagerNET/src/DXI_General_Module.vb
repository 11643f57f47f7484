' Builds .Scan files in one module-level byte buffer that StartAcq must allocate first, sizing it
' from the channel and sampler counts. WriteFileScan, for each data type it is allowed to write,
' fills that buffer with a header, per-channel blocks, processing-step blocks and one record per
' sweep. It then zeroes the rest and writes all Max__Bytes bytes to the first unused numbered name
' in ZonePath.
Imports GPRConfigurationNET
Module DXI_General_Module


    Public MaxSweep As Integer
    ''' <summary>
    ''' Placeholder size; StartAcq replaces it and allocates DataBytes to match.
    ''' </summary>
    Private Max__Bytes As Integer = 10000000
    Private ProcessingSteps As New Collection
    Private DataBytes() As Byte
    Private FileScan As String = ""
    Private nChannels As Integer
    Private ds() As Byte
    Private dt() As Byte

    Public Sub StartAcq(ByVal n_Channels As Integer, ByVal nSamplers As Integer)


        Dim Ks As Single
        ' Fewer samples per sweep allow proportionally more sweeps: 256 samples gives Ks = 2, 512
        ' gives 1.
        Ks = (512 / nSamplers)

        MaxSweep = Ks * Math.Min(1000 * n_Channels, Max__Sweeps)

        ' Matches what WriteFileScan writes: 12 bytes plus 2 per sample per sweep, a 282-byte
        ' header, 14 bytes per channel and 390 for three 130-byte PR blocks. Example: 2 channels,
        ' 512 samples, MaxSweep 2000 gives 2000*1036 + 282 + 28 + 390 = 2072700.
        Max__Bytes = MaxSweep * (nSamplers * 2 + 12) + 282 + (n_Channels * 14) + 390

        nChannels = n_Channels

        ReDim DataBytes(Max__Bytes - 1)

    End Sub

    Public Sub WriteFileScan(ByRef MyDataType As Integer, ByRef IdSwath As Integer, ByRef IDScan As Integer, ByRef ConfigName As String, ByRef Channels() As DXI_Channel, ByRef SweepCounter As Integer, ByRef MySweeps() As DXI_Sweep, ByRef MyLongJ2Buffer() As Short)

        Dim L As Long
        Dim d() As Byte
        Dim dc() As Byte
        Dim dw() As Byte
        Dim dx() As Byte

        Dim Id_Trace, i As Integer
        Dim ID, Id1 As Integer
        Dim nBits As Short = 2

        ProcessingSteps.Clear()

        Dim FilePrefix As String = "RAW_"

        ' Raw files are written only with post-processing off and raw writing on; each other type
        ' is written only when exactly one of PostProcessingActive and its Write flag is True,
        ' such as post-processing on with the flag off.
        Select Case MyDataType
            Case DataTypes3.Typ_Raw
                If PostProcessingActive = True Or WriteRawFilesDuringAcq = False Then Exit Sub
                FilePrefix = "RAW_"
            Case DataTypes3.Typ_Processed
                If (PostProcessingActive = False And WriteProcessedFilesDuringAcq = False) Or (PostProcessingActive = True And WriteProcessedFilesDuringAcq = True) Then Exit Sub
                FilePrefix = "PRC_"
                ProcessingSteps.Add("Standard Process")
            Case DataTypes3.Typ_Migrated
                If (PostProcessingActive = False And WriteMigratedFilesDuringAcq = False) Or (PostProcessingActive = True And WriteMigratedFilesDuringAcq = True) Then Exit Sub
                FilePrefix = "PRC_"
                ProcessingSteps.Add("Standard Process")
                ProcessingSteps.Add("Migration")
            Case DataTypes3.Typ_Detect
                If (PostProcessingActive = False And WriteDetectedFilesDuringAcq = False) Or (PostProcessingActive = True And WriteDetectedFilesDuringAcq = True) Then Exit Sub
                FilePrefix = "PRC_"
                ProcessingSteps.Add("Standard Process")
                ProcessingSteps.Add("Migration")
                ProcessingSteps.Add("Detection")
        End Select

        Id1 = 1

        ' Mid drops the leading 1 to give a six-digit, zero-padded number: Id1 = 7 gives 1000007
        ' and so RAW_000007.Scan; the loop takes the first number with no file.
        FileScan = ZonePath & "\" & FilePrefix & Mid(CStr(1000000 + Id1), 2) & ".Scan"

        Do While My.Computer.FileSystem.FileExists(FileScan) = True
            Id1 = Id1 + 1
            FileScan = ZonePath & "\" & FilePrefix & Mid(CStr(1000000 + Id1), 2) & ".Scan"
        Loop

        ' Header: four signature bytes, then two-character tags each followed by the first two
        ' bytes of the BitConverter output.
        dt = System.Text.Encoding.Default.GetBytes("VH01")
        DataBytes(0) = dt(0)
        DataBytes(1) = dt(1)
        DataBytes(2) = dt(2)
        DataBytes(3) = dt(3)

        ds = System.Text.Encoding.Default.GetBytes("SW")
        DataBytes(4) = ds(0)
        DataBytes(5) = ds(1)
        ds = System.BitConverter.GetBytes(IdSwath)
        DataBytes(6) = ds(0)
        DataBytes(7) = ds(1)

        ds = System.Text.Encoding.Default.GetBytes("SC")
        DataBytes(8) = ds(0)
        DataBytes(9) = ds(1)
        ds = System.BitConverter.GetBytes(IDScan)
        DataBytes(10) = ds(0)
        DataBytes(11) = ds(1)

        ds = System.Text.Encoding.Default.GetBytes("CF")
        DataBytes(12) = ds(0)
        DataBytes(13) = ds(1)
        ' Config name fills bytes 14 to 269, one byte per character; longer names are cut at 256
        ' and shorter ones padded with zeros.
        For i = 1 To 256
            If i <= Len(ConfigName) Then
                ds = System.Text.Encoding.Default.GetBytes(Mid(ConfigName, i, 1))
                DataBytes(13 + i) = ds(0)
            Else
                DataBytes(13 + i) = 0
            End If
        Next

        ds = System.Text.Encoding.Default.GetBytes("TY")
        DataBytes(270) = ds(0)
        DataBytes(271) = ds(1)

        ds = System.BitConverter.GetBytes(nBits)
        DataBytes(272) = ds(0)
        DataBytes(273) = ds(1)

        ds = System.Text.Encoding.Default.GetBytes("NC")
        DataBytes(274) = ds(0)
        DataBytes(275) = ds(1)

        ds = System.BitConverter.GetBytes(nChannels)
        DataBytes(276) = ds(0)
        DataBytes(277) = ds(1)

        ds = System.Text.Encoding.Default.GetBytes("NP")
        DataBytes(278) = ds(0)
        DataBytes(279) = ds(1)

        ds = System.BitConverter.GetBytes(ProcessingSteps.Count)
        DataBytes(280) = ds(0)
        DataBytes(281) = ds(1)

        ' ID holds the index of the last byte written, so each block writes from ID + 1.
        ID = 281
        Dim Id2, Id4 As Integer

        For Id_Trace = 1 To nChannels
            ' Only channels with a positive sample count get a 14-byte CH block: tag, channel
            ' number, sample count (layer count for detection data), then IdSweepMin and
            ' IdSweepMax as four bytes each.
            If nSamplers(Id_Trace) > 0 Then
                ds = System.Text.Encoding.Default.GetBytes("CH")
                DataBytes(ID + 1) = ds(0)
                DataBytes(ID + 2) = ds(1)
                ds = System.BitConverter.GetBytes(CShort(Id_Trace))
                DataBytes(ID + 3) = ds(0)
                DataBytes(ID + 4) = ds(1)

                If MyDataType = DataTypes3.Typ_Detect Then
                    ds = System.BitConverter.GetBytes(NumLayersForDetection(Id_Trace))
                Else
                    ds = System.BitConverter.GetBytes(nSamplers(Id_Trace))
                End If
                DataBytes(ID + 5) = ds(0)
                DataBytes(ID + 6) = ds(1)

                dt = System.BitConverter.GetBytes(Channels(Id_Trace).IdSweepMin)
                DataBytes(ID + 7) = dt(0)
                DataBytes(ID + 8) = dt(1)
                DataBytes(ID + 9) = dt(2)
                DataBytes(ID + 10) = dt(3)

                dt = System.BitConverter.GetBytes(Channels(Id_Trace).IdSweepMax)
                DataBytes(ID + 11) = dt(0)
                DataBytes(ID + 12) = dt(1)
                DataBytes(ID + 13) = dt(2)
                DataBytes(ID + 14) = dt(3)

                ID = ID + 14
            End If
        Next

        ' Each step is a PR tag plus its name in 128 zero-padded bytes, 130 bytes in all.
        For Id2 = 1 To ProcessingSteps.Count
            ds = System.Text.Encoding.Default.GetBytes("PR")
            DataBytes(ID + 1) = ds(0)
            DataBytes(ID + 2) = ds(1)
            ID = ID + 2
            For Id4 = 1 To 128
                If Id4 <= Len(ProcessingSteps.Item(Id2)) Then
                    ds = System.Text.Encoding.Default.GetBytes(Mid(CStr(ProcessingSteps.Item(Id2)), Id4, 1))
                    DataBytes(ID + Id4) = ds(0)
                Else
                    DataBytes(ID + Id4) = 0
                End If
            Next
            ID = ID + 128
        Next
        ' From here ID is the next free byte; with two CH blocks and no steps it becomes 281 + 28
        ' + 1 = 310.
        ID = ID + 1
        L = 0
        L = ID

        ' Records come from MySweeps(1) to MySweeps(SweepCounter): D0 tag, two bytes of channel
        ' id, the first four bytes of wheel and clock counter, then the samples.
        For Id_Trace = 1 To SweepCounter
            dc = System.Text.Encoding.Default.GetBytes("D0")
            dw = System.BitConverter.GetBytes(MySweeps(Id_Trace).IdChannel)
            dx = System.BitConverter.GetBytes(MySweeps(Id_Trace).WheelCounter)
            d = System.BitConverter.GetBytes(MySweeps(Id_Trace).ClockCounter)
            DataBytes(ID) = dc(0)
            DataBytes(ID + 1) = dc(1)
            DataBytes(ID + 2) = dw(0)
            DataBytes(ID + 3) = dw(1)
            ID = ID + 4
            For Id4 = 0 To 3
                DataBytes(ID + Id4) = dx(Id4)
                DataBytes(ID + Id4 + 4) = d(Id4)
            Next
            ID = ID + 8
            For Id4 = 1 To MySweeps(Id_Trace).NSamplers
                ' Samples start at MyLongJ2Buffer(IndexBuffer) and run for NSamplers entries.
                ds = System.BitConverter.GetBytes(MyLongJ2Buffer(Id4 + MySweeps(Id_Trace).IndexBuffer - 1))
                DataBytes(ID) = ds(0)
                If nBits = 2 Then DataBytes(ID + 1) = ds(1)
                ID = ID + nBits
            Next
        Next

        ' The file is always Max__Bytes long; bytes from ID on are zeroed so data left in the shared
        ' buffer by an earlier, larger scan is not written.
        Do While ID < Max__Bytes
            DataBytes(ID) = 0
            ID = ID + 1
        Loop

        ' The name was checked to be unused, so this creates a new file holding the whole buffer.
        My.Computer.FileSystem.WriteAllBytes(FileScan, DataBytes, False)

    End Sub

End Module
