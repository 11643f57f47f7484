' Serves review of acquired GPR data for one zone folder. Init stores the folder and a copy of the
' system configuration, mirrored for pull acquisition, and UpDate indexes the folder's top-level
' .Scan files into FilesScan. SelectSwath sets the swath that later calls filter on and loads its
' trajectory markers from Swath_NNNN.pos. B-scan, T-scan and C-scan requests turn positions and
' depths into 1-based sweep and sample indices through the per-channel arrays, then read data
' through the single shared DXIin reader. C-scan files are written per swath and array by
' WriteFileCscan, read back whole and cached by GetCscan, and matched to markers through their
' timestamps.
Option Strict Off
Option Explicit On

Imports GPRConfigurationNET

Module ReviewModule
    ''' <summary>
    ''' Shared reader: every header read and data load goes through this one instance, so each
    ''' ReadHeader replaces what the previous call left in it.
    ''' </summary>
    Private DXIin As New DXI_In
    ''' <summary>
    ''' Cache of loaded CScanData, looked up by IdSwath and IdArray; GetCscan fills it and only Init
    ''' empties it.
    ''' </summary>
    Private CScans As New Collection 'collezione globale di cscan
    ''' <summary>
    ''' Zone folder holding the Swath_NNNN.pos files, the .Scan files and one Swath_NNNN subfolder
    ''' per swath for its CScan files; UpDate does nothing while it is Nothing.
    ''' </summary>
    Private Path As String
    ''' <summary>
    ''' Selected swath; it stays 0 until SelectSwath, and GetCurrentSwathInfo and
    ''' RestoreCurrentSwathInfo return 1 while it is not positive.
    ''' </summary>
    Private IdSwath As Integer 'ID SWATH ATTULE
    ''' <summary>
    ''' 1-based Collection of ScanFileInfo, one per .Scan file found by UpDate; callers filter it by
    ''' IdSwath and DataType.
    ''' </summary>
    Private FilesScan As New Collection 'Collezione di raggruppamento degli scanfile della stessa videata
    Private MySystemConfig As New GPR_System_Configuration
    Private MyTrajectoryManager As New TrajectoryManager
    ''' <summary>
    ''' Per-channel sample counts, indexed by channel Id like XOffset, XCell and DepthCell; all are
    ''' sized by DefineConfigurationSystem.
    ''' </summary>
    Public nSamplers() As Integer

    ''' <summary>
    ''' Smallest and largest channel X offset of each channel array, indexed by array Id.
    ''' </summary>
    Public XMinArray() As Single
    Public XMaxArray() As Single
    ''' <summary>
    ''' Per channel Id: X offset of the channel, sweep spacing along X, and depth covered by one
    ''' sample.
    ''' </summary>
    Public XOffset() As Single
    Public XCell() As Single
    Public DepthCell() As Single

    ''' <summary>
    ''' The reader and the C-scan cache are reset before the new folder is stored, so no C-scan
    ''' cached for an earlier zone is reused. DefineConfigurationSystem already rescans the folder,
    ''' and the trailing UpDate rescans it again.
    ''' </summary>
    Public Sub Init(ByRef SystemConfig As GPR_System_Configuration, ByVal AcqRadarPull As Boolean, ByVal ZonePath As String)

        DXIin = Nothing
        DXIin = New DXI_In
        CScans.Clear()
        Path = ZonePath
        'Setta il sistema precedentemente caricato
        DefineConfigurationSystem(SystemConfig, AcqRadarPull)
        'Pulisce la Collezione di Scan
        FilesScan.Clear()

        Call UpDate()
        Exit Sub

    End Sub
    ''' <summary>
    ''' For pull acquisition every channel's Xs and Ys are negated and a bidirectional encoder's
    ''' direction is flipped, mirroring the geometry. The method ends with UpDate, so it can also be
    ''' called on its own without Init.
    ''' </summary>
    Public Sub DefineConfigurationSystem(ByVal SystemConfig As GPR_System_Configuration, ByVal AcqRadarPull As Boolean)
        Dim i, j As Integer
        Dim Index As Integer

        MySystemConfig.InitFromObj(SystemConfig)
        If AcqRadarPull Then
            For i = 0 To MySystemConfig.Channels.Count - 1
                MySystemConfig.Channels.Item(i).Xs = -MySystemConfig.Channels.Item(i).Xs
                MySystemConfig.Channels.Item(i).Ys = -MySystemConfig.Channels.Item(i).Ys

            Next
            If MySystemConfig.Encoder.Bidirectional Then
                MySystemConfig.Encoder.Clockwise = Not MySystemConfig.Encoder.Clockwise
            End If
        End If

        ' The upper bound is Channels.Count, so slots run from 0 to Count and are indexed by
        ' channel Id, which must not exceed Count.
        ReDim XOffset(MySystemConfig.Channels.Count)
        ReDim XCell(MySystemConfig.Channels.Count)
        ReDim DepthCell(MySystemConfig.Channels.Count)
        ReDim nSamplers(MySystemConfig.Channels.Count)
        For i = 0 To MySystemConfig.Channels.Count - 1
            Index = MySystemConfig.Channels.Item(i).Id
            XOffset(Index) = MySystemConfig.Channels.Item(i).Xs
            XCell(Index) = MySystemConfig.Channels.Item(i).XCell
            ' Sample time converted to depth with two-way travel at StandardPropVel; e.g.
            ' YTimeCell 0.1 and velocity 0.1 give 0.1 * 0.1 / 2 = 0.005 per sample.
            DepthCell(Index) = MySystemConfig.Channels.Item(i).YTimeCell * StandardPropVel / 2
            nSamplers(Index) = MySystemConfig.Channels.Item(i).NSamples
        Next i
        ReDim XMaxArray(MySystemConfig.ChannelsArray.Count)
        ReDim XMinArray(MySystemConfig.ChannelsArray.Count)
        For i = 0 To MySystemConfig.ChannelsArray.Count - 1
            ' The seeds -1000 and 1000 are replaced by the first channel's offset; an array with
            ' no channels keeps them.
            XMaxArray(MySystemConfig.ChannelsArray.Item(i).Id) = -1000
            XMinArray(MySystemConfig.ChannelsArray.Item(i).Id) = 1000
            For j = 0 To MySystemConfig.ChannelsArray.Item(i).Channels.Count - 1
                XMaxArray(MySystemConfig.ChannelsArray.Item(i).Id) = Math.Max(XMaxArray(MySystemConfig.ChannelsArray.Item(i).Id), XOffset(MySystemConfig.ChannelsArray.Item(i).Channels(j).Id))
                XMinArray(MySystemConfig.ChannelsArray.Item(i).Id) = Math.Min(XMinArray(MySystemConfig.ChannelsArray.Item(i).Id), XOffset(MySystemConfig.ChannelsArray.Item(i).Channels(j).Id))
            Next j
        Next i

        'Pulisce la Collezione di Scan
        FilesScan.Clear()

        Call UpDate()
        Exit Sub

    End Sub
    Public Sub SetLineZero(ByRef LineZero As LineZero)
        MyTrajectoryManager.SetLineZero(LineZero)
    End Sub
    ''' <summary>
    ''' Modified is True when the .pos_0 backup exists. The call returns 1 with no swath selected,
    ''' otherwise whatever TrajectoryManager returns.
    ''' </summary>
    Public Function GetCurrentSwathInfo(ByVal OriginalData As Boolean, ByRef Direction As String, ByRef InvertedDirection As Boolean, ByRef TCoord As Single, ByRef LCoord As Single, ByRef Modified As Boolean) As Integer
        Dim ConfSwath As String
        If IdSwath > 0 Then
            ' Mid(CStr(10000 + Id), 2) zero-pads to four digits: Id 7 gives "10007" and then
            ' "0007", so Ids 1 to 9999 give distinct names.
            ConfSwath = Path & "\" & "Swath_" & Mid(CStr(10000 + IdSwath), 2) & ".pos_0"
            Modified = My.Computer.FileSystem.FileExists(ConfSwath)
            GetCurrentSwathInfo = MyTrajectoryManager.GetCurrentSwathInfo(OriginalData, ConfSwath, Direction, InvertedDirection, TCoord, LCoord)
        Else
            GetCurrentSwathInfo = 1
        End If
    End Function
    ''' <summary>
    ''' The .pos_0 copy replaces .pos and is then removed, and the trajectory is reloaded from the
    ''' restored .pos. Returns 0 on restore, 2 when no .pos_0 exists and 1 when no swath is
    ''' selected.
    ''' </summary>
    Public Function RestoreCurrentSwathInfo() As Integer
        Dim ConfSwath As String
        Dim ConfSwathMods As String
        If IdSwath > 0 Then
            ConfSwath = Path & "\" & "Swath_" & Mid(CStr(10000 + IdSwath), 2) & ".pos"
            ConfSwathMods = Path & "\" & "Swath_" & Mid(CStr(10000 + IdSwath), 2) & ".pos_0"
            If My.Computer.FileSystem.FileExists(ConfSwathMods) Then
                If My.Computer.FileSystem.FileExists(ConfSwath) Then
                    ' CopyFile without overwrite fails when the target exists, so the old .pos is
                    ' deleted first.
                    My.Computer.FileSystem.DeleteFile(ConfSwath)
                End If
                My.Computer.FileSystem.CopyFile(ConfSwathMods, ConfSwath)
                My.Computer.FileSystem.DeleteFile(ConfSwathMods)
                MyTrajectoryManager.RestoreFromFile(MySystemConfig, ConfSwath)
                RestoreCurrentSwathInfo = 0
            Else
                RestoreCurrentSwathInfo = 2
            End If

        Else
            RestoreCurrentSwathInfo = 1
        End If
    End Function

    ''' <summary>
    ''' Path must already be set by Init, because the .pos name is built from it.
    ''' </summary>
    Public Sub SelectSwath(ByVal SwathIndex As Integer)
        Dim ConfSwath As String

        IdSwath = SwathIndex
        ConfSwath = Path & "\" & "Swath_" & Mid(CStr(10000 + IdSwath), 2) & ".pos"
        MyTrajectoryManager.RestoreFromFile(MySystemConfig, ConfSwath)
    End Sub
    ''' <summary>
    ''' Uses the swath last set by SelectSwath.
    ''' </summary>
    Public Sub ApplyNewGridTrajectoryToCurrentSwath(ByVal NewLenght As Single, ByVal LineZero As LineZero)
        Dim ConfSwath As String

        ConfSwath = Path & "\" & "Swath_" & Mid(CStr(10000 + IdSwath), 2) & ".pos"
        MyTrajectoryManager.ApplyNewGridTrajectoryToCurrentSwath(ConfSwath, NewLenght, LineZero)

    End Sub
    ''' <summary>
    ''' FilesScan is rebuilt from scratch, so entries never pile up across calls; with no folder set
    ''' it is left as it is.
    ''' </summary>
    Public Sub UpDate()
        Dim i As Integer
        Dim FilesInFolder2 As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Dim ScanF As ScanFileInfo

        If Path Is Nothing Then
            Exit Sub
        End If

        ' Only top-level *.Scan files are listed. Each header is read through the shared DXIin,
        ' which replaces the header it held before. A new DXIin also lists the files anew for
        ' the B-scan reader.
        DXIin = New DXI_In
        FilesInFolder2 = My.Computer.FileSystem.GetFiles(Path, FileIO.SearchOption.SearchTopLevelOnly, "*.Scan")
        FilesScan.Clear()
        For i = 0 To FilesInFolder2.Count - 1
            Call DXIin.ReadHeader(FilesInFolder2.Item(i))
            ScanF = New ScanFileInfo
            ScanF.Init(DXIin)
            FilesScan.Add(ScanF)
        Next i
    End Sub
    ''' <summary>
    ''' CampX is the largest sweep count any file of the selected swath and type reports for the
    ''' channel, and 0 when none match. The depth axis uses ChannelDepthCell and ChannelSamples, so
    ''' detection data gets its layer grid.
    ''' </summary>
    Public Sub GetBscanInfo(ByVal IdChannel As Integer, ByVal DataType As Integer, ByRef CampX As Integer, ByRef XMin As Single, ByRef X_Cell As Single, ByRef CampDepth As Integer, ByRef DepthMin As Single, ByRef Depth_Cell As Single)
        Dim i As Integer

        'Analisi del Primo Scan file relativo allo swath attuale
        CampX = 0
        For i = 1 To FilesScan.Count
            If FilesScan.Item(i).IdSwath = IdSwath And FilesScan.Item(i).DataType = DataType Then
                CampX = Math.Max(CampX, FilesScan.Item(i).IDSweepMax(IdChannel))
            End If
        Next i

        'Imposta l'informazione estratta ai parametri del canale
        'senza recuperare l'offset della strumentazione (sarà un parametro a parte da gestire da visualizzazione)
        XMin = XOffset(IdChannel)
        X_Cell = XCell(IdChannel)
        Depth_Cell = ChannelDepthCell(IdChannel, DataType)
        DepthMin = 0
        CampDepth = ChannelSamples(IdChannel, DataType)

    End Sub
    ''' <summary>
    ''' Detection data (type 4) holds NumLayersForDetection layers over CScanMaxDepth, as the live
    ''' DXI_Swath.Init sets them; the other types hold the channel's samples.
    ''' </summary>
    Private Function ChannelSamples(ByVal IdChannel As Integer, ByVal DataType As Integer) As Integer
        If DataType = DetectionData Then Return NumLayersForDetection(IdChannel)
        Return nSamplers(IdChannel)
    End Function
    ''' <summary>
    ''' Detection data spreads CScanMaxDepth over its layers; e.g. 2.0 over 40 layers gives 0.05 per
    ''' layer. Other types use DepthCell from the configuration.
    ''' </summary>
    Private Function ChannelDepthCell(ByVal IdChannel As Integer, ByVal DataType As Integer) As Single
        If DataType = DetectionData Then Return CScanMaxDepth / NumLayersForDetection(IdChannel)
        Return DepthCell(IdChannel)
    End Function
    ''' <summary>
    ''' Returns False with IdSweep untouched for channel Ids outside 1..Channels.Count. Otherwise
    ''' IdSweep is computed from X, and the result is True only when it lies between 1 and the
    ''' largest raw-data sweep count of the selected swath.
    ''' </summary>
    Public Function GetSweepFromX(ByVal IdChannel As Integer, ByVal X As Single, ByRef IdSweep As Integer) As Boolean
        Dim i, nFileSwath As Integer

        GetSweepFromX = False

        If IdChannel <= 0 Or IdChannel > MySystemConfig.Channels.Count Then
            Exit Function
        End If

        'Analisi del Primo Scan file relativo allo swath attuale
        'Determinazione massimo numero di sweep
        nFileSwath = 0
        For i = 1 To FilesScan.Count
            If FilesScan.Item(i).IdSwath = IdSwath And FilesScan.Item(i).DataType = RawData Then
                nFileSwath = Math.Max(nFileSwath, FilesScan.Item(i).IDSweepMax(IdChannel))
            End If
        Next i
        'Imposta l'informazione estratta ai parametri del canale
        'senza recuperare l'offset della strumentazione (sarà un parametro a parte da gestire da visualizzazione)
        IdSweep = (X - XOffset(IdChannel)) / XCell(IdChannel) + 1
        ' IdSweep is rounded to the nearest sweep: XOffset 0.1, XCell 0.02 and X 0.5 give 0.4 /
        ' 0.02 + 1 = 21, accepted only if some raw file of the swath reaches 21 sweeps.
        GetSweepFromX = (IdSweep > 0) And (IdSweep <= nFileSwath)

    End Function
    ''' <summary>
    ''' Inverse of GetSweepFromX without range checks, so it always returns True: sweep 21 with
    ''' XOffset 0.1 and XCell 0.02 gives 0.1 + 20 * 0.02 = 0.5.
    ''' </summary>
    Public Function GetXFromSweep(ByVal IdChannel As Integer, ByVal IdSweep As Integer, ByRef X As Single) As Boolean

        GetXFromSweep = True
        X = XOffset(IdChannel) + (IdSweep - 1) * XCell(IdChannel)

    End Function
    ''' <summary>
    ''' Only DepthCell is recomputed after StandardPropVel changes; XOffset, XCell and nSamplers
    ''' keep their values.
    ''' </summary>
    Public Sub UpdatePropvel()
        Dim i, Index As Integer
        For i = 0 To MySystemConfig.Channels.Count - 1
            Index = MySystemConfig.Channels.Item(i).Id
            DepthCell(Index) = MySystemConfig.Channels.Item(i).YTimeCell * StandardPropVel / 2
        Next i
    End Sub
    ''' <summary>
    ''' Fuses two channels over the X range both cover. Each channel is read by the single-channel
    ''' overload, and each output value is CFusion1 times channel 1's value plus CFusion2 times
    ''' channel 2's, both weights taken at channel 1's absolute sample index. Depth and CampDepth
    ''' come from channel 1 and CampX from the finer sweep spacing. When the ranges do not overlap,
    ''' CampX, CampDepth, Depth and J2Buffer are left as the caller passed them.
    ''' </summary>
    Public Sub GetBscan(ByVal IdChannel1 As Integer, ByVal IdChannel2 As Integer, ByVal DataType As Integer, ByRef XMin As Single, ByRef XMax As Single, _
                        ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef CampX As Integer, ByRef CampDepth As Integer, _
                        ByRef Depth() As Single, ByRef J2Buffer() As Short)

        Dim CampDepthc1, CampDepthc2 As Integer
        Dim l, l1, l2 As Integer
        Dim Depth1(), Depth2() As Single
        Dim J2B1(), J2B2() As Short
        Dim x1, x2 As Integer
        Dim iDepth As Integer
        Dim iDepth1 As Integer
        Dim iDepth2 As Integer
        Dim XMin1, XMin2 As Single
        Dim XMax1, XMax2 As Single
        Dim Dx1, Dx2 As Single
        Dim app As Single
        Dim i1, i2 As Single
        Dim ValL1 As Integer 'Indice per il Buffer di Lettura
        Dim ValL2 As Integer 'Indice per il Buffer di Lettura

        'Imposta l'informazione estratta ai parametri del canale
        'senza recuperare l'offset della strumentazione (sarà un parametro a parte da gestire da visualizzazione)
        XMin1 = XMin
        ' The window is copied for each channel because each inner call snaps XMin and XMax to
        ' that channel's own sweep grid.
        XMax1 = XMax
        XMin2 = XMin
        XMax2 = XMax
        ReDim Depth1(0)
        ReDim Depth2(0)
        ReDim J2B1(0)
        ' The inner calls take DepthMin ByRef, and here it is ByVal, so they snap only this local
        ' copy: first to channel 1's sample grid, then to channel 2's, which is the value iDepth2
        ' is computed from.
        ReDim J2B2(0)
        ' The window's first sample of channel 1, from which CFusion1 and CFusion2 are read.
        iDepth1 = System.Math.Max(DepthMin / ChannelDepthCell(IdChannel1, DataType) + 1, 1)
        'Acquisisce canale 1
        Call GetBscan(IdChannel1, DataType, XMin1, XMax1, DepthMin, DepthMax, l1, CampDepthc1, Depth1, J2B1)
        'Acquisisce canale 2
        Call GetBscan(IdChannel2, DataType, XMin2, XMax2, DepthMin, DepthMax, l2, CampDepthc2, Depth2, J2B2)
        ' The window's first sample of channel 2, to which its call snapped DepthMin.
        iDepth2 = DepthMin / ChannelDepthCell(IdChannel2, DataType) + 1
        'Calcola il delta x tra un pixel e l'altro
        Dx1 = (XMax1 - XMin1) / (l1 - 1)
        ' When a channel returned more than one column, its spacing here equals its XCell.
        Dx2 = (XMax2 - XMin2) / (l2 - 1)

        'Cerca range comune
        XMin = Math.Max(XMin1, XMin2)
        ' Overlap of the two snapped ranges; e.g. 0.50–0.88 and 0.52–1.00 give 0.52–0.88.
        XMax = Math.Min(XMax1, XMax2)

        If XMax > XMin Then

            'Calcola indice di partenza
            i1 = (XMin - XMin1) / Dx1
            ' Fractional column offsets of the overlap start inside each channel's buffer.
            i2 = (XMin - XMin2) / Dx2
            'Calcola numero punti da Visualizzare
            app = System.Math.Min(Dx1, Dx2)
            ' Columns follow the finer spacing: an overlap of 0.36 with spacings 0.02 and 0.04
            ' gives 0.36 / 0.02 + 1 = 19 columns.
            CampX = (XMax - XMin) / app + 1
            'Imposta Depth
            CampDepth = CampDepthc1

            ReDim Depth(CampDepth)
            For x2 = 1 To CampDepthc1
                Depth(x2) = Depth1(x2)
            Next x2

            'Effettua il Fusing
            'Creo il buffer per l'acquisizione
            l = 0
            ReDim J2Buffer(CampX * CampDepth)

            For x1 = 1 To CampX

                ' Column c of a channel starts right after (c-1) times its depth count, and the
                ' inner loop pre-increments because the buffers are 1-based. Each channel gives
                ' the column whose cell holds the middle of column x1, and channel 2 the sample
                ' whose cell holds the middle of channel 1's sample.
                ValL1 = (Int(i1 + (x1 - 0.5) * app / Dx1) * CampDepth)
                ' With Dx1 = 0.02, Dx2 = 0.04, app = 0.02 and both offsets 0, column x1 = 3 is
                ' centred 2.5 cells in. Channel 1 then uses Int(2.5) = 2, its third column, and
                ' channel 2 uses Int(1.25) = 1, its second.
                ValL2 = (Int(i2 + (x1 - 0.5) * app / Dx2) * CampDepthc2)

                For iDepth = 1 To CampDepth
                    ValL1 = ValL1 + 1
                    l = l + 1
                    ' Channel 2's sample, e.g. for cells 0.01 and 0.02 and windows both starting
                    ' at sample 1: iDepth = 3 gives Int(2.5 * 0.5) + 2 - 1 = 2. The index is held
                    ' within 1..CampDepthc2, so channel 1 samples beyond channel 2's window reuse
                    ' its edge samples.
                    J2Buffer(l) = CFusion1(iDepth1 + iDepth - 1) * J2B1(ValL1) + CFusion2(iDepth1 + iDepth - 1) * J2B2(ValL2 + System.Math.Min(System.Math.Max(Int((iDepth1 + iDepth - 1.5) * ChannelDepthCell(IdChannel1, DataType) / ChannelDepthCell(IdChannel2, DataType)) + 2 - iDepth2, 1), CampDepthc2))
                Next iDepth
            Next x1

        End If

    End Sub
    ''' <summary>
    ''' Converts the requested X and depth range of one channel into 1-based sweep and sample
    ''' indices, clamps them to what the files and channel hold, and writes the snapped range back
    ''' into XMin, XMax and DepthMin. J2Buffer then receives CampX columns of CampDepth samples from
    ''' DXIin for sweeps i1..i2 and samples appd..l.
    ''' </summary>
    Public Sub GetBscan(ByVal IdChannel As Integer, ByVal DataType As Integer, ByRef XMin As Single, ByRef XMax As Single, _
                        ByRef DepthMin As Single, ByRef DepthMax As Single, ByRef CampX As Integer, ByRef CampDepth As Integer, _
                        ByRef Depth() As Single, ByRef J2Buffer() As Short)

        Dim l As Integer
        Dim IdSwathInFiles() As Integer 'se Bscan prendo file compreso tra i e i1
        Dim nFiles As Integer
        Dim lBuffer As Long
        Dim i0 As Integer
        Dim i1 As Integer
        Dim i2 As Integer
        Dim appd As Integer

        lBuffer = 0
        ReDim IdSwathInFiles(512)
        'Calcola di quanti punti si sposta su dx tra ogni Scan
        'Calcola gli ID dei sweep relativi
        i1 = ((XMin - XOffset(IdChannel)) / XCell(IdChannel)) + 1
        ' Sweep indices are rounded to the nearest sweep and kept at 1 or above; the upper end is
        ' clamped only after the files are scanned.
        i1 = System.Math.Max(i1, 1)
        i2 = ((XMax - XOffset(IdChannel)) / XCell(IdChannel)) + 1
        i2 = System.Math.Max(i2, 1)
        appd = ((DepthMin) / ChannelDepthCell(IdChannel, DataType)) + 1
        appd = System.Math.Max(appd, 1)
        ' The sample window appd..l is held within 1..ChannelSamples, so a range deeper than the
        ' channel stops at its last sample.
        appd = System.Math.Min(appd, ChannelSamples(IdChannel, DataType))
        l = (((DepthMax) / ChannelDepthCell(IdChannel, DataType) + 1))
        l = System.Math.Max(l, 1)
        l = System.Math.Min(l, ChannelSamples(IdChannel, DataType))
        'Calcola i punti da prendere su Z
        CampDepth = l - appd + 1
        ReDim Depth(CampDepth)
        DepthMin = (appd - 1) * ChannelDepthCell(IdChannel, DataType)
        ' Depth values start at 0 for the window's first sample; the true start of the window is
        ' returned in DepthMin.
        For i0 = 1 To CampDepth
            Depth(i0) = ((i0 - 1) * ChannelDepthCell(IdChannel, DataType))
        Next i0


        CampX = 0
        nFiles = 0
        For i0 = 1 To FilesScan.Count
            If FilesScan.Item(i0).IdSwath = IdSwath And FilesScan.Item(i0).DataType = DataType Then
                CampX = System.Math.Max(CampX, FilesScan.Item(i0).IDSweepMax(IdChannel))
                nFiles = nFiles + 1
                ' Records the matching FilesScan positions, up to 512 of them.
                IdSwathInFiles(nFiles) = i0
            End If
        Next i0

        'Determina Campionamento lungo x definitivo
        i2 = System.Math.Min(i2, CampX)
        ' Example: XOffset 0.1, XCell 0.02, XMin 0.5 and XMax 1.0 give i1 = 21 and i2 = 46. If the
        ' files hold 40 sweeps, i2 becomes 40, CampX 20, XMin 0.5 and XMax 0.5 + 19 * 0.02 = 0.88.
        ' CampX is zero or negative when i1 lies past the last sweep.
        CampX = i2 - i1 + 1
        'Imposta l'informazione estratta ai parametri del canale
        'senza recuperare l'offset della strumentazione (sarà un parametro a parte da gestire da visualizzazione)
        XMin = XOffset(IdChannel) + ((i1 - 1) * XCell(IdChannel))
        XMax = XMin + ((CampX - 1) * XCell(IdChannel))

        'Creo il buffer per l'acquisizione
        ReDim J2Buffer(CampX * CampDepth)
        lBuffer = 0
        Call DXIin.GetBscanFromBuffer(Path, MySystemConfig, IdSwath, IdChannel, DataType, i1, i2, appd, l, lBuffer, J2Buffer)

    End Sub
    ''' <summary>
    ''' Interval n runs from marker IdMarker1 + n - 1 to the next marker. IdSweep1(n) and
    ''' IdSweep2(n) receive the first and last C-scan sweep whose timestamp falls in [start, end),
    ''' or 0 in both when none does. The arrays are 1-based with IdMarker2 - IdMarker1 entries.
    ''' </summary>
    Public Sub GetSweepsBetweenMarkers(ByVal IdArray As Integer, ByVal IdMarker1 As Integer, ByVal IdMarker2 As Integer, ByRef IdSweep1() As Integer, ByRef IdSweep2() As Integer)
        Dim iMarker As Integer
        Dim iSweep As Integer
        Dim nSweep As Integer
        Dim LastSweep As Integer
        Dim j As Integer
        Static CTS() As Single 'Array Cscan timestamp
        Static nCTS As Integer 'Numer of Cscan timestamp
        Static IdSwathInit As Integer
        Static IdArrayInit As Integer
        Dim DeltaSample As Single
        Dim NSweep_Ret As Integer

        If IdSwathInit <> IdSwath Or IdArray <> IdArrayInit Then
            ' Timestamps come from CScan_0<IdArray>.CScan in the swath subfolder and are read
            ' again whenever the swath or array differs from IdSwathInit and IdArrayInit.
            Call DXIin.GetCscanTimeStamp(Path & "\Swath_" & Mid(CStr(10000 + IdSwath), 2) & "\CScan_0" + CStr(IdArray) + ".CScan", nCTS, CTS)
            For j = 1 To nCTS
                ' Each stamp is shifted by 0.0001, and a stamp lower than its predecessor becomes
                ' the predecessor plus the step before it. For example 1.0, 1.1, 1.2, 0.5 become
                ' 1.0001, 1.1001, 1.2001, 1.3001. For j up to 2 the step is still 0, so a drop
                ' there copies the previous stamp, and j = 1 compares with CTS(0).
                CTS(j) = CTS(j) + 0.0001
                If j > 2 Then
                    DeltaSample = CTS(j - 1) - CTS(j - 2)
                End If
                If CTS(j) < CTS(j - 1) Then
                    CTS(j) = CTS(j - 1) + DeltaSample
                End If
            Next j
        End If
        'Prendo numero di Sweep tra un Marker e quello dopo
        NSweep_Ret = IdMarker2 - IdMarker1
        ReDim IdSweep1(NSweep_Ret)
        ReDim IdSweep2(NSweep_Ret)
        For iSweep = 1 To NSweep_Ret
            IdSweep1(iSweep) = 0
            IdSweep2(iSweep) = 0
        Next iSweep
        ' iSweep carries over between intervals, so each interval resumes where the previous one
        ' stopped.
        iSweep = 1
        For iMarker = IdMarker1 To IdMarker2 - 1
            nSweep = iMarker - IdMarker1 + 1
            LastSweep = nCTS
            If iSweep <= nCTS Then
                ' If the next unread sweep is already at or past the interval's end, the interval
                ' stays 0 and iSweep does not move.
                If CTS(iSweep) >= MyTrajectoryManager.Points(iMarker + 1).Time Then
                    'Siamo fuori da tutto perchè lo sweep è ben più avanti del Marker 2
                    'Mi sposto anche l'iSweep di partenza al Next iSamp
                Else
                    'Cerchiamo Sweep partendo da dove ci siamo arrivati
                    'Next element dopo l'ultima
                    'Prima Imposto gli elementi da sotto e sopra alla soglia a zero
                    Do While iSweep <= LastSweep
                        ' Sweeps before the interval are skipped and those inside extend it. The
                        ' first sweep after it sets LastSweep to 0, which ends the loop once
                        ' iSweep has been incremented.
                        If CTS(iSweep) >= MyTrajectoryManager.Points(iMarker).Time And CTS(iSweep) < MyTrajectoryManager.Points(iMarker + 1).Time Then
                            If IdSweep1(nSweep) = 0 Then
                                IdSweep1(nSweep) = iSweep
                            End If
                            IdSweep2(nSweep) = iSweep
                        ElseIf CTS(iSweep) < MyTrajectoryManager.Points(iMarker).Time Then
                            'Sono prima!!! vado avanti!
                        Else
                            'Sono dopo il Marker... è inutile che vada avanti
                            LastSweep = 0
                        End If
                        iSweep = iSweep + 1
                    Loop
                    ' Resumes after the interval's last sweep, so the sweep that ended the loop is
                    ' checked again for the next interval; an interval with no sweep sends iSweep
                    ' back to 1. E.g. markers at times 0, 1, 2 and sweeps at 0.2, 0.6, 1.3, 1.8,
                    ' 2.5 give intervals 1–2 and 3–4.
                    iSweep = IdSweep2(nSweep) + 1
                End If

            Else
                'Non siamo piu nel vettore degli Sweep avanzati
            End If
        Next iMarker
    End Sub
    ''' <summary>
    ''' Returns 0 with J2buffer filled for array IdArray between two markers, or -1 when no data is
    ''' available. A C-scan already cached for the selected swath and array is reused whatever
    ''' DataType asks for. Otherwise the file is loaded and cached only when DataType is above 2.
    ''' </summary>
    Public Function GetCscan(ByVal IdArray As Integer, ByVal DataType As Integer, ByVal IdMarker1 As Integer, ByVal IdMarker2 As Integer, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef CampX As Integer, ByRef J2buffer() As Short) As Integer
        Dim MyCS As New CScanData
        Dim i As Integer
        Dim IdxCScan As Integer = -1
        Dim IdSampX As Integer
        Dim SearchCscan As Integer

        SearchCscan = 0
        'Cerca la Cscan nella collezione globale
        For i = 1 To CScans.Count
            ' Later matches overwrite SearchCscan, so the last cached entry for the swath and
            ' array wins.
            If IdSwath = CScans.Item(i).IdSwath And IdArray = CScans.Item(i).IdArray Then
                SearchCscan = i
            End If
        Next i
        If SearchCscan > 0 Then
            'Found! Use the saved cscan data
            MyCS = CScans.Item(SearchCscan)
            IdxCScan = 0
        ElseIf DataType > 2 Then
            MyCS = New CScanData
            'Not Found! Have to Load the Cscan Data!
            MyCS.FileName = Path & "\Swath_" & Mid(CStr(10000 + IdSwath), 2) & "\CScan_0" + CStr(IdArray) + ".CScan"
            MyCS.IdSwath = IdSwath
            MyCS.IdArray = IdArray
            If DXIin.GetTheWholeCscan(MyCS) Then
                CScans.Add(MyCS)
                IdxCScan = 0
            Else
                IdxCScan = -1
            End If
        End If
        If IdxCScan = 0 Then
            Dim IdSampYMin As Integer
            Dim IdSampYMax As Integer
            Dim CampY As Integer
            Dim J2B_Offset As Integer
            Dim J2B_Index As Integer
            Dim j, l As Integer
            Dim J2_Index As Integer

            'Il metodo prevede che le linee siano allineate a DepthMax
            'Cerco Indice di partenza e di stop asse Y(Profondità)
            If DataType = DetectionData Then
                ' Detection data uses plane 1 only. Other types map the depth window to planes
                ' 2..CampDepth; e.g. DepthMin 0.3 with DepthCell 0.1 gives plane 5.
                IdSampYMin = 1
                IdSampYMax = 1
            Else
                IdSampYMin = (DepthMin / MyCS.DepthCell) + 2  'Il primo elemento del Cscan è lo SlantRange!
                IdSampYMin = System.Math.Max(IdSampYMin, 2)
                IdSampYMin = System.Math.Min(IdSampYMin, MyCS.CampDepth)
                IdSampYMax = (DepthMax / MyCS.DepthCell) + 2  'Il primo elemento del Cscan è lo SlantRange!
                IdSampYMax = System.Math.Max(IdSampYMax, 2)
                IdSampYMax = System.Math.Min(IdSampYMax, MyCS.CampDepth)
            End If
            'Cerco Indice di partenza e di stop asse X(Sweep)
            IdSampX = GetSweepFromMarker(IdArray, IdMarker1)
            ' Counts sweeps from IdMarker1's sweep to IdMarker2's sweep, both included.
            CampX = GetSweepFromMarker(IdArray, IdMarker2) - IdSampX + 1
            'Cerco campionamento y
            CampY = MySystemConfig.ChannelsArray.Item(IdArray - 1).Channels.count
            ' Slot 0 stays unused, and since the buffer starts at zeros the maximum below never
            ' goes under 0.
            ReDim J2buffer(CampY * CampX)

            For i = IdSampYMin To IdSampYMax
                J2B_Index = 0
                ' Source planes follow one another, sweep-major inside each plane, while the
                ' output is channel-major with CampX consecutive sweeps per row. For a 100 by 8
                ' C-scan, plane 3 starts at 1600, so sweep 10, channel 2 reads 9 * 8 + 2 + 1600 =
                ' 1674.
                J2B_Offset = (i - 1) * MyCS.CampX * MyCS.CampY
                For j = 1 To CampY
                    For l = 1 To CampX
                        J2B_Index = J2B_Index + 1
                        J2_Index = (IdSampX + l - 2) * CampY + j + J2B_Offset
                        ' Keeps the maximum over the depth planes for each sweep and channel.
                        If MyCS.J2Buffer(J2_Index) > J2buffer(J2B_Index) Then
                            J2buffer(J2B_Index) = MyCS.J2Buffer(J2_Index)
                        End If
                    Next l
                Next j
            Next i

        End If
        GetCscan = IdxCScan

    End Function
    ''' <summary>
    ''' Takes the C-scan sweep whose timestamp is closest to the marker's time, ignoring near-zero
    ''' stamps after the first. It then adds, in sweeps, the distance from the X reference to the
    ''' array's rearmost channel. A marker outside 1..NMarkers gives sweep 0 before that shift.
    ''' </summary>
    Private Function GetSweepFromMarker(ByVal IdArray As Integer, ByVal Idmarker As Integer) As Integer
        Dim CurrentArray As GPR_SYSTEM_ChannelArray
        Dim iSweep As Integer
        Dim i As Integer
        Dim DeltaTime As Double
        Dim MinDeltaTime As Double
        Dim MinDeltaSweep As Integer
        Static CTS() As Single 'Array Cscan timestamp
        Static nCTS As Integer 'Numer of Cscan timestamp
        Static IdSwathInit As Integer
        Static IdArrayInit As Integer
        Dim ValueMax As Single
        Dim ValueMin As Single
        Dim CampX As Integer

        If IdSwathInit <> IdSwath Or IdArray <> IdArrayInit Then
            ' Unlike GetSweepsBetweenMarkers, the stamps are used as read, with no shift or
            ' repair.
            Call DXIin.GetCscanTimeStamp(Path & "\Swath_" & Mid(CStr(10000 + IdSwath), 2) & "\CScan_0" + CStr(IdArray) + ".CScan", nCTS, CTS)
        End If
        'Trova Il marker
        MinDeltaTime = 100000
        MinDeltaSweep = 0
        If Idmarker > 0 And Idmarker <= MyTrajectoryManager.NMarkers Then
            For iSweep = 1 To nCTS
                DeltaTime = Math.Abs(MyTrajectoryManager.Points(Idmarker).Time - CTS(iSweep))
                If DeltaTime < MinDeltaTime And (CTS(iSweep) > 0.00001 Or iSweep = 1) Then
                    MinDeltaTime = DeltaTime
                    MinDeltaSweep = iSweep
                End If
            Next iSweep
        End If

        ValueMin = 100
        ValueMax = 0
        ' The reference is the GPS Xs when the trajectory has GPS, else 0. ValueMin starts at 100,
        ' so any channel offset below 100 replaces it.
        If MyTrajectoryManager.GPSEnabled Then
            ValueMax = MySystemConfig.GPS.Xs
        End If
        CurrentArray = MySystemConfig.ChannelsArray.Item(IdArray - 1)
        For i = 0 To CurrentArray.Channels.Count - 1
            ValueMin = Math.Min(ValueMin, CurrentArray.Channels.Item(i).Xs)
        Next i
        ' E.g. GPS Xs 0.5, rearmost channel at -0.3 and Xcell 0.02 give (0.5 + 0.3) / 0.02 = 40
        ' sweeps added, rounded to the nearest integer.
        CampX = (ValueMax - ValueMin) / (CurrentArray.Channels.Item(0).Xcell)

        GetSweepFromMarker = MinDeltaSweep + CampX


    End Function
    ''' <summary>
    ''' Builds the C-scan of one channel array from every .Scan file of the selected swath and data
    ''' type. The buffer has CampX columns and one row per channel, and each file is read into DXIin
    ''' and given the same J2Buffer with the first channel's depth cell.
    ''' </summary>
    Private Sub GetCscanFromScanFile(ByVal Array As GPR_SYSTEM_ChannelArray, ByVal DataType As Integer, ByRef XMin As Single, ByRef XMax As Single, ByRef DepthMin As Single, ByRef DepthMax As Single, ByRef CampX As Integer, ByRef J2Buffer() As Short)
        Dim l As Integer
        Dim CampY As Integer
        ' Holds up to 512 FilesScan positions.
        Dim CScanFileIndex(512) As Integer
        Dim nCscanFile As Integer
        nCscanFile = 0
        For l = 1 To FilesScan.Count
            If FilesScan.Item(l).IdSwath = IdSwath And FilesScan.Item(l).DataType = DataType Then
                nCscanFile = nCscanFile + 1
                CScanFileIndex(nCscanFile) = l
            End If
        Next l

        'Caricamento Dei CSCAN Scan File
        'Determina Campionamento lungo x definitivo
        CampY = Array.Channels.Count 'Numero di Canali da Visualizzare!
        CampX = (XMax - XMin) / Array.Channels.Item(0).XCell + 1
        'Creo il buffer per l'acquisizione
        ReDim J2Buffer(CampX * CampY)

        'Creazione del cscan dallo corrispondente array
        If Not Array Is Nothing Then
            For l = 1 To nCscanFile
                Call DXIin.ReadHeader(FilesScan.Item(CScanFileIndex(l)).Filename)
                Call DXIin.Load(FilesScan.Item(CScanFileIndex(l)).Filename)
                Call DXIin.GetCScan(Array, XMin, XMax, DepthMin, DepthMax, Array.Channels.Item(0).YTimeCell * StandardPropVel / 2, CampX, J2Buffer)
            Next l
        End If

    End Sub
    ''' <summary>
    ''' Writes CScan_0&lt;Array.Id&gt;.CScan for the selected swath, taking geometry from the last
    ''' matching file's header. X spans from the lowest channel offset to the farthest last sweep,
    ''' with one row per channel. DeltaY is the spacing of the first two channels, or 0.05 with a
    ''' single channel. Planes use the coarser of CScanDepthCell and the first channel's depth cell.
    ''' </summary>
    Public Sub WriteFileCscan(ByRef Array As GPR_SYSTEM_ChannelArray, ByRef TimeStamp() As Single)
        Dim l, k, Id As Integer
        Dim XMin, XMax, X_Cell, YMin, YMax, YTimeCell As Single
        Dim DeltaY As Single
        Dim CampX As Integer
        Dim CampY As Integer
        Dim CScanFileIndex() As Integer
        Dim nCscanFile As Integer
        Dim J2Buffer() As Short
        Dim Path2 As String
        Dim FileCScan As String
        Dim DataType As Integer
        Dim CampYMax As Integer

        'Creazione del cscan dallo corrispondente array
        If Not Array Is Nothing Then
            Path2 = Path & "\" & "Swath_" & Mid(CStr(10000 + IdSwath), 2)

            ReDim CScanFileIndex(512)
            ReDim J2Buffer(0)
            'Create Base Folder
            My.Computer.FileSystem.CreateDirectory(Path2)
            FileCScan = Path2 & "\CScan_0" & CStr(Array.Id) + ".CScan"
            CampYMax = 0

            ' The order matters: a type handled first sets CampYMax, so the migrated pass then
            ' skips the header and writes its planes with that earlier geometry.
            For DataType = DetectionData To MigratedData Step -1
                nCscanFile = 0
                For l = 1 To FilesScan.Count
                    If FilesScan.Item(l).IdSwath = IdSwath And FilesScan.Item(l).DataType = DataType Then
                        nCscanFile = nCscanFile + 1
                        CScanFileIndex(nCscanFile) = l
                    End If
                Next l

                If nCscanFile > 0 Then
                    If DataType = MigratedData Then
                        If CampYMax = 0 Then
                            Call DXIin.ReadHeader(FilesScan.Item(CScanFileIndex(nCscanFile)).Filename)
                            X_Cell = Array.Channels.Item(0).XCell
                            XMin = Array.Channels.Item(0).Xs
                            Id = Array.Channels.Item(0).Id
                            XMax = Array.Channels.Item(0).Xs + (DXIin.IdSweepMax(Id) - 1) * X_Cell
                            For l = 1 To Array.Channels.Count - 1
                                XMin = Math.Min(XMin, Array.Channels.Item(l).Xs)
                                Id = Array.Channels.Item(l).Id
                                XMax = Math.Max(XMax, Array.Channels.Item(l).Xs + (DXIin.IdSweepMax(Id) - 1) * X_Cell)
                            Next l

                            'Determina Campionamento lungo x definitivo
                            CampX = (XMax - XMin) / X_Cell + 1
                            CampY = Array.Channels.Count 'Numero di Canali da Visualizzare!
                            DeltaY = 0.05
                            If Array.Channels.Count > 1 Then
                                DeltaY = Math.Abs(Array.Channels.Item(0).Ys - Array.Channels.Item(1).Ys)
                            End If
                            YTimeCell = Math.Max(CScanDepthCell, Array.Channels.Item(0).YTimeCell * StandardPropVel / 2)
                            ' E.g. a plane cell of 0.05 and CScanMaxDepth 2.0 give CInt(40) = 40,
                            ' capped by NSamples, plus 1, so 41 planes.
                            CampYMax = Math.Min(CInt(CScanMaxDepth / YTimeCell), Array.Channels.Item(0).NSamples) + 1

                            'Creo il buffer per l'acquisizione
                            ReDim J2Buffer(CampX * CampY)
                            YMin = 0
                            YMax = (CampYMax - 1) * YTimeCell

                            'Scrivo Header Cscan
                            Call DXIin.WriteHeaderCScan(FileCScan, CampX, CampY, CampYMax, X_Cell, DeltaY, YTimeCell, TimeStamp)

                            'Scrivo la Prima Linea File Cscan (Asse di Fusione!!!)
                            Call DXIin.WriteFileCScan(FileCScan, CampX, CampY, 25, J2Buffer)

                        End If

                        ' Plane l covers depths from (l - 1) to l times YTimeCell; every file is
                        ' merged into J2Buffer, which is then written as line l.
                        For l = 1 To CampYMax - 1
                            YMin = (l - 1) * YTimeCell
                            YMax = l * YTimeCell
                            For k = 1 To nCscanFile
                                Call DXIin.ReadHeader(FilesScan.Item(CScanFileIndex(k)).Filename)
                                Call DXIin.Load(FilesScan.Item(CScanFileIndex(k)).Filename)
                                Call DXIin.GetCScan(Array, XMin, XMax, YMin, YMax, YTimeCell, CampX, J2Buffer)
                            Next k
                            Call DXIin.WriteFileCScan(FileCScan, CampX, CampY, l, J2Buffer)
                        Next l
                    Else
                        Call DXIin.ReadHeader(FilesScan.Item(CScanFileIndex(nCscanFile)).Filename)
                        X_Cell = Array.Channels.Item(0).XCell
                        XMin = Array.Channels.Item(0).Xs
                        Id = Array.Channels.Item(0).Id
                        XMax = Array.Channels.Item(0).Xs + (DXIin.IdSweepMax(Id) - 1) * X_Cell

                        For l = 1 To Array.Channels.Count - 1
                            XMin = Math.Min(XMin, Array.Channels.Item(l).Xs)
                            Id = Array.Channels.Item(l).Id
                            XMax = Math.Max(XMax, Array.Channels.Item(l).Xs + (DXIin.IdSweepMax(Id) - 1) * X_Cell)
                        Next l

                        'Determina Campionamento lungo x definitivo
                        CampX = (XMax - XMin) / X_Cell + 1
                        CampY = Array.Channels.Count 'Numero di Canali da Visualizzare!
                        DeltaY = 0.05
                        If Array.Channels.Count > 1 Then
                            DeltaY = Math.Abs(Array.Channels.Item(0).Ys - Array.Channels.Item(1).Ys)
                        End If
                        YTimeCell = Math.Max(CScanDepthCell, Array.Channels.Item(0).YTimeCell * StandardPropVel / 2)
                        CampYMax = Math.Min(CInt(CScanMaxDepth / YTimeCell), Array.Channels.Item(0).NSamples) + 1
                        'Creo il buffer per l'acquisizione
                        ReDim J2Buffer(CampX * CampY)
                        YMin = 0
                        YMax = (CampYMax - 1) * YTimeCell

                        ' Other types read the whole depth range into one buffer, then write the
                        ' header and that buffer.
                        For k = 1 To nCscanFile
                            Call DXIin.ReadHeader(FilesScan.Item(CScanFileIndex(k)).Filename)
                            Call DXIin.Load(FilesScan.Item(CScanFileIndex(k)).Filename)
                            Call DXIin.GetCScan(Array, XMin, XMax, YMin, YMax, 0.5, CampX, J2Buffer)
                        Next k
                        Call DXIin.WriteHeaderCScan(FileCScan, CampX, CampY, CampYMax, X_Cell, DeltaY, YTimeCell, TimeStamp)

                        Call DXIin.WriteFileCScan(FileCScan, CampX, CampY, 25, J2Buffer)
                    End If
                End If
            Next DataType

        End If
    End Sub
    ''' <summary>
    ''' Fills 1-based arrays with NMarkers + 1 slots; HemisphereNord is True only when HemisphereUTM
    ''' is 1.
    ''' </summary>
    Public Sub GetTrajectory(ByRef NMarkers As Integer, ByRef TimeStamp() As Double, ByRef XUTM() As Double, ByRef YUTM() As Double, ByRef ZUTM As Double(), ByRef Zone As Integer, ByRef HemisphereNord As Boolean)
        Dim i As Integer
        NMarkers = MyTrajectoryManager.NMarkers
        ReDim TimeStamp(NMarkers)
        ReDim XUTM(NMarkers)
        ReDim YUTM(NMarkers)
        ReDim ZUTM(NMarkers)
        For i = 1 To MyTrajectoryManager.NMarkers
            TimeStamp(i) = MyTrajectoryManager.Points(i).Time
            XUTM(i) = MyTrajectoryManager.Points(i).XH
            YUTM(i) = MyTrajectoryManager.Points(i).YH
            ZUTM(i) = MyTrajectoryManager.Points(i).ZH
        Next i
        Zone = MyTrajectoryManager.ZoneUTM
        HemisphereNord = (MyTrajectoryManager.HemisphereUTM = 1)
    End Sub
    ''' <summary>
    ''' Reads one trace per channel of array IdArray at position X, and CampX is the channel count.
    ''' Each channel's sweep is X rounded on its own grid, at least 1, while the depth window comes
    ''' from the first channel and is reused for all. Depth holds absolute depths from the snapped
    ''' DepthMin, which is not returned to the caller.
    ''' </summary>
    Public Sub GetTscan(ByVal IdArray As Integer, ByVal DataType As Integer, ByVal X As Single, ByVal DepthMin As Single, ByVal DepthMax As Single, _
                        ByRef CampX As Integer, ByRef CampDepth As Integer, ByRef Depth() As Single, ByRef Value() As Short)

        Dim l As Integer
        Dim l1 As Integer
        Dim IdSamp As Integer
        Dim lBuffer As Long
        Dim i0 As Integer
        Dim i1 As Integer
        Dim CurrentArray As GPR_SYSTEM_ChannelArray
        Dim Unlimited As Boolean
        Dim IdCh As Integer


        lBuffer = 0
        CurrentArray = MySystemConfig.ChannelsArray.Item(IdArray - 1)
        Unlimited = False

        'Calcola di quanti punti si sposta su dx tra ogni Scan
        'Calcola gli ID dei sweep relativi
        'Calcola i Sample da prendere!
        If CurrentArray Is Nothing = True Then
            Exit Sub
        End If
        CampX = CurrentArray.Channels.Count

        For l = 0 To CurrentArray.Channels.Count - 1
            IdCh = CurrentArray.Channels.Item(l).Id

            IdSamp = (X - XOffset(IdCh)) / XCell(IdCh) + 1
            IdSamp = System.Math.Max(IdSamp, 1)

            If l = 0 Then
                lBuffer = 0
                i0 = (DepthMin / ChannelDepthCell(IdCh, DataType)) + 1
                i0 = System.Math.Max(i0, 1)
                i0 = System.Math.Min(i0, ChannelSamples(IdCh, DataType))
                i1 = (DepthMax / ChannelDepthCell(IdCh, DataType)) + 1
                i1 = System.Math.Max(i1, 1)
                i1 = System.Math.Min(i1, ChannelSamples(IdCh, DataType))
                CampDepth = (i1 - i0 + 1)
                ReDim Depth(CampDepth)
                DepthMin = (i0 - 1) * ChannelDepthCell(IdCh, DataType)
                For l1 = 1 To CampDepth
                    Depth(l1) = ((l1 - 1) * ChannelDepthCell(IdCh, DataType)) + DepthMin
                Next l1
                ' Sized from the first channel's sample count times the number of channels.
                ReDim Value(ChannelSamples(IdCh, DataType) * CurrentArray.Channels.Count)
            End If

            ' lBuffer is zeroed only for the first channel and passed ByRef to every call, so
            ' whatever value the reader leaves in it carries into the next channel's call.
            Call DXIin.GetBscanFromBuffer(Path, MySystemConfig, IdSwath, IdCh, DataType, IdSamp, IdSamp, i0, i1, lBuffer, Value)

        Next l

    End Sub

End Module
