Imports GPRConfigurationNET
Imports DataManagerNET

Public Class ReviewTests

    ''' <summary>
    ''' The B-scans of a channel at data types 1 to 4 over the whole swath and 0 to 2 m, read
    ''' from the detection level on.
    ''' </summary>
    Private Function Bscans(ByVal DM As DataManager, ByVal IdChannel As Integer) As Short()()
        Dim Result(3)() As Short
        For Each DataType As Integer In {4, 1, 2, 3}
            Dim XMin As Single = 0, XMax As Single = 5, CampX, CampDepth As Integer
            Dim Depth() As Single = Nothing
            DM.GetBscan(IdChannel, DataType, XMin, XMax, 0, 2, CampX, CampDepth, Depth, Result(DataType - 1))
        Next
        Return Result
    End Function

    ''' <summary>
    ''' What re-processing yields: the B-scans of the last channel, the HH C-scan between markers
    ''' 1 and 4 and the sweeps between those markers.
    ''' </summary>
    Private Function Reprocessed(ByVal DM As DataManager) As List(Of Object)
        Dim CampX As Integer, Value() As Short = Nothing, IdSweep1(), IdSweep2() As Integer
        DM.GetCscan(1, 1, 3, 1, 4, 0, 2, CampX, Value)
        DM.GetSweepsBetweenMarkers(1, 1, 4, IdSweep1, IdSweep2)
        Return New List(Of Object)(Bscans(DM, 7)) From {Value, IdSweep1, IdSweep2}
    End Function

    <Fact>
    Public Sub ReadBackSelectedSwath()
        ' Swath 1 has a pipe across at X = 0.9, swath 2 at X = 0.7; each is reviewed once acquired.
        Dim Config As GPR_System_Configuration = TwoArrayConfiguration(NSamples:=64)
        Dim Zone As String = Nothing
        Dim DM As DataManager = NewDataManager(Config, Zone)
        Dim Reviewed As New List(Of Short()())
        For IdSwath As Integer = 1 To 2
            RunAcquisition(DM, Config, 80 - 10 * IdSwath, PipeX:=1.1F - 0.2F * IdSwath)
            DM.SelectSwath(IdSwath)
            Assert.True(Directory.Exists(Path.Combine(Zone, "Swath_000" & IdSwath)))
            Reviewed.Add(Bscans(DM, 4))
        Next
        Dim Ids As New ArrayList
        DM.GetIdSwath(Ids)
        Ids.Sort()
        Assert.Equal({1, 2}, Ids.ToArray())
        Assert.Equal(2, DM.GetLastIdSwath())

        ' Swath 2: the raw B-scan is the fed sweeps 0 to 59 of channel 4, the detection level has
        ' 58 sweeps of 4 layers, and the trajectory, the end of the swath and the detection C-scan
        ' of the HH array (the pipe at X = 0.7) are those of swath 2.
        Dim Raw As New List(Of Short) From {0}
        For C As Integer = 0 To 59
            Raw.AddRange(FedSweep(Config, Config.GetChannel(4), C, PipeX:=0.7F).Skip(1))
        Next
        Assert.Equal(Raw, Reviewed(1)(0))
        Assert.Equal(58 * 4 + 1, Reviewed(1)(3).Length)
        Dim CampX, CampDepth As Integer, XMin, XCell, DepthMin, DepthCell As Single
        DM.GetBscanInfo(4, 4, CampX, XMin, XCell, CampDepth, DepthMin, DepthCell)
        Assert.Equal({58, 4}, {CampX, CampDepth})
        Dim NMarkers, UtmZone As Integer, North As Boolean, T(), XUtm(), YUtm(), ZUtm() As Double
        DM.GetTrajectory(NMarkers, T, XUtm, YUtm, ZUtm, UtmZone, North)
        Assert.Equal(4, NMarkers)
        Dim IdSweep As Integer
        Assert.False(DM.GetSweepFromX(4, 1.3F, IdSweep))
        Dim Value() As Short = Nothing
        Assert.Equal(0, DM.GetCscan(1, 1, 4, 1, 4, 0, 2, CampX, Value))
        Dim Marked = Enumerable.Range(0, CampX).Where(Function(I) Value(I + 1) <> 0).Select(Function(I) I * 0.02F).ToArray()
        Assert.NotEmpty(Marked)
        Assert.All(Marked, Sub(X) Assert.InRange(X, 0.6F, 0.8F))
        Dim IdMarker As Integer = 1
        Assert.Equal(2, DM.GetCscan(1, 1, 4, IdMarker, 0, 2, CampX, Value))
        Assert.Equal(21, CampX)

        ' Back on swath 1, every reader answers as it did before swath 2 was acquired.
        DM.SelectSwath(1)
        Assert.Equal(Reviewed(0), Bscans(DM, 4))
        DM.GetTrajectory(NMarkers, T, XUtm, YUtm, ZUtm, UtmZone, North)
        Assert.Equal(5, NMarkers)
        Assert.True(DM.GetSweepFromX(4, 1.3F, IdSweep))
        Directory.Delete(Path.GetDirectoryName(Zone), True)
    End Sub

    <Fact>
    Public Sub DeleteOneOfTwoSwaths()
        ' DeleteSwath(1) removes what acquiring and reviewing swath 1 wrote, and nothing of swath 2.
        Dim Config As GPR_System_Configuration = TwoArrayConfiguration(NSamples:=32)
        Dim Zone As String = Nothing
        Dim DM As DataManager = NewDataManager(Config, Zone)
        RunAcquisition(DM, Config, 20)
        DM.SelectSwath(1)
        Dim OfSwath1 = Directory.GetFileSystemEntries(Zone, "*", SearchOption.AllDirectories)
        RunAcquisition(DM, Config, 20)
        DM.SelectSwath(2)
        Dim Kept = Directory.GetFileSystemEntries(Zone, "*", SearchOption.AllDirectories).Except(OfSwath1)
        DM.DeleteSwath(1)
        Assert.Equal(Kept.OrderBy(Function(F) F), Directory.GetFileSystemEntries(Zone, "*", SearchOption.AllDirectories).OrderBy(Function(F) F))
        Dim Ids As New ArrayList
        DM.GetIdSwath(Ids)
        Assert.Equal({2}, Ids.ToArray())
        Directory.Delete(Path.GetDirectoryName(Zone), True)
    End Sub

    <Fact>
    Public Sub ReprocessRawRecordings()
        ' Acquired with the raw level only, a swath re-processed from its RAW file reads back as
        ' the same acquisition processed live: B-scans of the last channel, HH C-scan, markers.
        Dim Config As GPR_System_Configuration = TwoArrayConfiguration(NSamples:=32)
        Dim ZoneLive As String = Nothing, Zone As String = Nothing
        Dim Live As DataManager = NewDataManager(Config, ZoneLive)
        RunAcquisition(Live, Config, 60, PipeX:=0.8F)
        Live.SelectSwath(1)
        Dim Expected = Reprocessed(Live)
        Dim Login As String = Path.Combine(Directory.GetCurrentDirectory(), "OneVision.Login")
        Try
            File.WriteAllLines(Login, {"<WRITE_PROCESSED_FILES_DURING_ACQ>", "#FALSE#", "<WRITE_MIGRATED_FILES_DURING_ACQ>", "#FALSE#", "<WRITE_DETECTED_FILES_DURING_ACQ>", "#FALSE#"})
            Dim DM As DataManager = NewDataManager(Config, Zone)
            RunAcquisition(DM, Config, 60, PipeX:=0.8F)
            Assert.Empty(Directory.GetFiles(Zone, "PRC_*"))
            ' The calibration starts afresh, as it did in the live acquisition.
            DM.ResetCalibration()
            DM.ProcessThisSwath(1)
            Assert.True(File.Exists(Path.Combine(Zone, "Log0001.txt")))
            DM.SelectSwath(1)
            Assert.Equal(Expected, Reprocessed(DM))
            Dim Files = Directory.GetFiles(Zone)
            DM.ProcessThisSwath(1)
            Assert.Equal(Files, Directory.GetFiles(Zone))
        Finally
            File.WriteAllLines(Login, {"<WRITE_PROCESSED_FILES_DURING_ACQ>", "#TRUE#", "<WRITE_MIGRATED_FILES_DURING_ACQ>", "#TRUE#", "<WRITE_DETECTED_FILES_DURING_ACQ>", "#TRUE#"})
            Live.SetRadarConfiguration(Config)
            File.Delete(Login)
        End Try
        Directory.Delete(Path.GetDirectoryName(ZoneLive), True)
        Directory.Delete(Path.GetDirectoryName(Zone), True)
    End Sub

    <Fact>
    Public Sub CScanWindowBetweenMarkers()
        ' Markers lie every 0.4 m; the C-scan between markers 3 and 4 (with the pipe at X = 0.9)
        ' is the last columns of the one between markers 1 and 4, row by row.
        Dim Config As GPR_System_Configuration = TwoArrayConfiguration(NSamples:=32)
        Dim Zone As String = Nothing
        Dim DM As DataManager = NewDataManager(Config, Zone)
        RunAcquisition(DM, Config, 70, PipeX:=0.9F)
        DM.SelectSwath(1)
        Dim CampX14, CampX34 As Integer, All(), Window() As Short
        DM.GetCscan(1, 1, 3, 1, 4, 0, 2, CampX14, All)
        DM.GetCscan(1, 1, 3, 3, 4, 0, 2, CampX34, Window)
        Assert.Equal(21, CampX34)
        For Row As Integer = 0 To 3
            Assert.Equal(All.Skip(1 + Row * CampX14 + CampX14 - CampX34).Take(CampX34), Window.Skip(1 + Row * CampX34).Take(CampX34))
        Next
        Directory.Delete(Path.GetDirectoryName(Zone), True)
    End Sub

    <Fact>
    Public Sub SynthScanFusesByYs()
        ' The VV array (4 channels at Ys 0, 0.1, 0.2, 0.3) is the base; the HH array (3 channels
        ' at Ys 0, 0.3, 0.6) marks the pipe. Each row takes the
        ' larger of its value and that of the HH row nearest in Ys (rows 1, 1, 2, 2), at the same
        ' place along X.
        Dim Config As New GPR_System_Configuration
        Config.AddDAD(0, "127.0.0.1", 0, 0, 1, 400, 400, 0)
        AddArrayAntenna(Config, 600, 0, 3, 0.3, 40, 64, False)
        AddArrayAntenna(Config, 200, 90, 4, 0.1, 80, 64, True)
        Config.SetGeometry()
        Dim Zone As String = Nothing
        Dim DM As DataManager = NewDataManager(Config, Zone)
        RunAcquisition(DM, Config, 70, PipeX:=0.9F)
        DM.SelectSwath(1)
        Dim IdHH As Integer = Config.ChannelsArray.Cast(Of GPR_SYSTEM_ChannelArray).First(Function(A) A.Polarization = "HH").Id
        Dim CampX, CampXHH, CampXVV As Integer, Synth(), HH(), VV() As Short
        DM.GetCscan(IdHH, 1, 4, 1, 4, 0, 2, CampXHH, HH)
        DM.GetCscan(3 - IdHH, 1, 4, 1, 4, 0, 2, CampXVV, VV)
        DM.GetSynthScan(1, 4, CampX, Synth)
        Assert.Equal(CampXVV, CampX)
        Assert.Contains(HH, Function(V) V <> 0)
        Dim NearestHH() As Integer = {0, 0, 1, 1}
        Assert.Equal(Enumerable.Range(0, 4 * CampX).Select(Function(K) Math.Max(VV(K + 1), HH(NearestHH(K \ CampX) * CampXHH + CInt((K Mod CampX) * CampXHH / CampX) + 1))).Prepend(0S), Synth)
        Directory.Delete(Path.GetDirectoryName(Zone), True)
    End Sub

    <Fact>
    Public Sub ScanFileWriterAndReader()
        ' Channels 2 (4 samples) and 3 (2000 samples, sample k = k): 100 sweeps of 3 with 3 of 2
        ' among them fill the first file, 2 more of 3 the second, 1 the text-header third. Each
        ' file ends with its last record and its header gives its own sweep ids; GetData reads a
        ' record from its start and GetBScan of channel 2 steps over channel 3's records.
        Dim Zone As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Zone)
        Dim Out As New DXI_Out
        Out.Init(Zone, 2, {0, 2, 3}, {0, 4, 2000}, 2, "Test", 1, 1, New Collection)
        Dim S3 = Enumerable.Range(0, 2001).Select(Function(K) CShort(K)).ToArray()
        For S As Integer = 1 To 103
            Out.AddSweep(False, 3, S, S, S, S3)
            If S <= 3 Then Out.AddSweep(False, 2, S, S, S, New Short() {0, -10 * S - 1, -10 * S - 2, -10 * S - 3, -10 * S - 4})
            If S = 100 Or S = 102 Then Out.WriteFileScan()
        Next
        Out.WriteFileScan2()
        Dim Files = Directory.GetFiles(Zone).OrderBy(Function(F) F).ToArray()
        Assert.Equal(282L + 28 + 100 * 4012 + 3 * 20, New FileInfo(Files(0)).Length)
        Dim Header As String = File.ReadAllText(Files(2), System.Text.Encoding.GetEncoding(28591))
        Assert.Equal(4012, Header.Length - Header.IndexOf("<DD>") - 4)
        Dim DxiIn As New DXI_In
        DxiIn.ReadHeader(Files(1))
        Assert.Equal({101, 102}, {DxiIn.IdSweepMin(3), DxiIn.IdSweepMax(3)})
        DxiIn = New DXI_In
        DxiIn.Load(Files(0))
        Dim Offset As Long = 0, J2(15) As Short
        DxiIn.GetData(DxiIn.CurrentRec, 1, 3, Offset, J2)
        DxiIn.GetBScan(2, 1, 3, 1, 4, Offset, J2)
        Assert.Equal(New Short() {0, 1, 2, 3, -11, -12, -13, -14, -21, -22, -23, -24, -31, -32, -33, -34}, J2)

        ' Samples of 4 bytes are stored whole, as Single.
        Out.Init(Zone, 1, {0, 2}, {0, 2}, 4, "Test", 1, 1, New Collection)
        Out.AddSweep(False, 2, 1, 1, 1, New Short() {0, -3, 700})
        Out.WriteFileScan()
        Dim Bytes() As Byte = File.ReadAllBytes(Directory.GetFiles(Zone).OrderBy(Function(F) F).Last())
        Assert.Equal({-3.0F, 700.0F}, {BitConverter.ToSingle(Bytes, 296 + 12), BitConverter.ToSingle(Bytes, 296 + 16)})
        Directory.Delete(Zone, True)
    End Sub

    <Fact>
    Public Sub CScanFileLayers()
        ' A C-scan of 3 sweeps by 2 rows and 4 layers, cell i of layer l holding 100 l + i: the
        ' maximum over layers 2 and 3 (0 to 0.1 m past the first) from sweep 2 is layer 3's.
        Dim FileName As String = Path.GetTempFileName()
        Dim DxiIn As New DXI_In
        DxiIn.WriteHeaderCScan(FileName, 3, 2, 4, 0.02, 0.1, 0.1, New Single(3) {})
        For L As Integer = 1 To 4
            DxiIn.WriteFileCScan(FileName, 3, 2, L, Enumerable.Range(100 * L, 7).Select(Function(V) CShort(V)).ToArray())
        Next
        Dim NSweeps As Integer = 2, J2() As Short = Nothing
        DxiIn.GetCScan(FileName, 3, 2, NSweeps, 0, 0.1, J2)
        Assert.Equal(New Short() {303, 304, 305, 306}, J2.Skip(1).Take(4))
        File.Delete(FileName)
    End Sub

End Class
