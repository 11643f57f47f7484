' Collects the radar sweeps of one swath into a chain of scan objects and serves B-scans, C-scans,
' T-scans and timestamp lookups from them. Init must run first: it copies each channel's geometry
' from the system configuration into arrays indexed by channel Id and creates a timestamp table
' per channel. AddSweep then appends each sweep to the newest DXI_Scan, opening a new one when the
' current one is full, and records the sweep's time and the channel's latest X. Readers turn X or
' depth into 1-based sweep and sample indices with the per-channel steps, find the scans whose
' sweep range covers each index, and copy or reduce the samples into flat 1-based Short buffers.
' GetCscan caches its last marker range and X interval, and GetTimeStamps reuses them.
Imports System.Math
Imports DataManagerNET.MyVar


''' <summary>
''' The per-channel arrays below have slots 0 to 256 and are indexed directly by channel Id, so
''' configured Ids must fall in that range.
''' </summary>
Class DXI_Swath
    Public IdSwath As Integer
    ''' <summary>
    ''' Filled by Init from the caller's collection and handed to every DXI_Scan that AddSweep
    ''' creates.
    ''' </summary>
    Public ProcessingSteps As New Collection
    ''' <summary>
    ''' Init does not set this; the caller does. It is copied into every new scan and compared with
    ''' DataTypes3.Typ_Detect to pick the depth geometry and the C-scan fill value.
    ''' </summary>
    Public MyDataType As Integer

    ''' <summary>
    ''' MyScans is sized 0 to 512 with slot 0 unused, so at most 512 scans can be held.
    ''' </summary>
    Private Const Max__Scans As Integer = 512
    Private SystemConfig As GPRConfigurationNET.GPR_System_Configuration

    Private Declare Sub ConvInt2ToReal Lib "GredDXIF6.DLL" (ByRef Camp As Integer, ByRef J2Buffer As Short, ByRef Value As Single)

    ''' <summary>
    ''' NScans counts the scans in use in MyScans(1..NScans), and AddSweep keeps LastScan equal to
    ''' MyScans(NScans).
    ''' </summary>
    Public NScans As Integer
    Public MyScans() As DXI_Scan
    Public LastScan As DXI_Scan
    Private MySwath As Swath
    ''' <summary>
    ''' Samples per sweep for each channel; GetBscan, GetCscan and GetTscan clamp their depth
    ''' windows to it.
    ''' </summary>
    Public NSamplers(256) As Integer
    ''' <summary>
    ''' XOffset is the X of sweep 1 and XCell the X step between sweeps, so sweep k sits at XOffset
    ''' + (k - 1) * XCell.
    ''' </summary>
    Public XOffset(256) As Single
    Public XCell(256) As Single
    ''' <summary>
    ''' Depth per sample; sample k starts at depth (k - 1) * DepthCell.
    ''' </summary>
    Public DepthCell(256) As Single
    Public DelayCell(256) As Single
    ''' <summary>
    ''' X of the latest sweep per channel. Init sets -10000000 so no range is reported as acquired
    ''' before data arrives.
    ''' </summary>
    Public CurrentX(256) As Single

    Private MaxSamplersForSweep As Integer
    ''' <summary>
    ''' Per channel, the timestamp of each sweep index, written by AddSweep and searched by
    ''' GetInterval, GetTimeStamp and GetSweepsBetweenTimes.
    ''' </summary>
    Private MyTimeStamp(256) As DXI_TimeStamp

    ''' <summary>
    ''' Set by the first AddSweep; WriteEndAcq needs it because LastScan is Nothing until then.
    ''' </summary>
    Private MyDataValid As Boolean = False
    Private FileDebug As String
    Private FileNumber As Integer
    Private DebugEnabled As Boolean = False
    ''' <summary>
    ''' Cache written by the range form of GetCscan and read by GetTimeStamps when the same markers
    ''' and reference channel are asked for again.
    ''' </summary>
    Private LastMarker1 As Integer
    Private LastMarker2 As Integer
    Private LastX1 As Single
    Private LastX2 As Single
    Private LastIdChan As Integer

    ''' <summary>
    ''' Must run before AddSweep or any read. It can be called again: the step list is cleared and
    ''' MyScans is reallocated, which drops every scan held before.
    ''' </summary>
    Public Sub Init(ByRef System_Config As GPRConfigurationNET.GPR_System_Configuration, ByVal Max_SamplersForSweep As Integer, ByVal Zone_Path As String, ByRef Processing_Steps As Collection, ByRef Swath As Swath)
        Dim J As Integer
        Dim IdChan As Integer
        Dim DetectionProcessed As Boolean = False

        SystemConfig = System_Config
        Me.MaxSamplersForSweep = Max_SamplersForSweep
        Me.ProcessingSteps.Clear()
        For J = 1 To Processing_Steps.Count
            Me.ProcessingSteps.Add(CStr(Processing_Steps.Item(J)))
            ' A DETECTION step switches every channel to layer geometry further down.
            If CStr(Processing_Steps.Item(J)) = "DETECTION" Then
                DetectionProcessed = True
            End If
        Next

        For J = 0 To SystemConfig.Channels.Count - 1
            IdChan = SystemConfig.Channels.Item(J).Id
            Me.XOffset(IdChan) = SystemConfig.Channels.Item(J).Xs
            Me.XCell(IdChan) = SystemConfig.Channels.Item(J).XCell
            If DetectionProcessed = True Then
                ' Detection data use a fixed count of layers over CScanMaxDepth, so the depth step
                ' is CScanMaxDepth divided by the layer count; DelayCell is not set on this path.
                Me.NSamplers(IdChan) = NumLayersForDetection(IdChan)
                Me.DepthCell(IdChan) = CScanMaxDepth / NumLayersForDetection(IdChan)
            Else
                Me.NSamplers(IdChan) = SystemConfig.Channels.Item(J).NSamples
                ' The time step is two-way travel time, hence the division by 2: a time cell of
                ' 0.2 with a velocity of 0.1 gives a depth step of 0.01.
                Me.DepthCell(IdChan) = (SystemConfig.Channels.Item(J).YTimeCell * MyVar.StandardPropVel) / 2
                Me.DelayCell(IdChan) = SystemConfig.Channels.Item(J).YTimeCell
            End If
            Me.MyTimeStamp(IdChan) = New DXI_TimeStamp
            ' Each timestamp table holds up to 200000 sweeps.
            Me.MyTimeStamp(IdChan).Init(200000)
            Me.CurrentX(IdChan) = -10000000
        Next

        ' ZonePath lives in the shared MyVar module, so every instance sees the value from the
        ' last Init.
        MyVar.ZonePath = Zone_Path
        Me.MySwath = Swath
        Me.IdSwath = Me.MySwath.IdSwath
        Me.NScans = 0
        ReDim Me.MyScans(Max__Scans)
        ' The debug file name carries the swath Id and data type so that instances do not
        ' overwrite each other's files.
        If Me.DebugEnabled = True Then
            Me.FileNumber = FreeFile()
            FileOpen(Me.FileNumber, "Debug_" & Me.IdSwath & "_" & Me.MyDataType & ".txt", OpenMode.Output)
        End If
    End Sub

    ''' <summary>
    ''' Recomputes the depth step after MyVar.StandardPropVel changes. Detection data keep their
    ''' layer-based step.
    ''' </summary>
    Public Sub UpdatePropvel()
        Dim I As Integer
        Dim IdChan As Integer

        If Me.MyDataType <> DataTypes3.Typ_Detect Then
            For I = 0 To Me.SystemConfig.Channels.Count - 1
                IdChan = Me.SystemConfig.Channels.Item(I).Id
                Me.DepthCell(IdChan) = (Me.SystemConfig.Channels.Item(I).YTimeCell * MyVar.StandardPropVel) / 2
            Next
        End If

    End Sub


    ''' <summary>
    ''' Resets the data of scans 1..NScans and sets the count to zero; the array and scan objects
    ''' stay allocated. The return value is False in every case.
    ''' </summary>
    Public Function ResetData() As Boolean
        Dim I As Integer

        If Not IsNothing(Me.MyScans) Then
            For I = 1 To Me.NScans
                Me.MyScans(I).ResetData()
            Next
            Me.NScans = 0
        End If

        Return False
    End Function

    '--------------------------------------------
    '  AddSweep -
    '  Add a sweep to the object
    '  RETURN VALUES:
    '    0 = OK
    '--------------------------------------------
    Public Function AddSweep(ByVal IdChannel As Integer, ByVal Code As Integer, ByVal ClockCounter As Integer, ByVal WheelStepCounter As Integer, ByVal X As Single, ByVal J2Buffer() As Short) As Integer
        Dim I As Integer
        Dim J As Integer
        Dim IsOK As Boolean
        Dim LastSweep As Double
        Dim TimeStamp As Double

        ' The first scan is given the swath and its index, and it becomes LastScan.
        If Me.NScans = 0 Then
            Me.NScans = Me.NScans + 1
            Me.MyScans(Me.NScans) = New DXI_Scan
            Me.MyScans(Me.NScans).Init(SystemConfig, MaxSamplersForSweep, ProcessingSteps, MyVar.ZonePath, MySwath, Me.NScans)
            Me.MyScans(Me.NScans).MyDataType = Me.MyDataType
            Me.LastScan = Me.MyScans(Me.NScans)
        Else
            ' A new scan is opened only when the current one reports full. Later scans are
            ' initialised with the scan before them rather than the swath.
            If Me.MyScans(Me.NScans).IsFull = True Then
                Me.NScans = Me.NScans + 1
                Me.MyScans(Me.NScans) = New DXI_Scan
                Me.LastScan = Me.MyScans(Me.NScans)
                Me.LastScan.Init(SystemConfig, MaxSamplersForSweep, ProcessingSteps, MyVar.ZonePath, MyScans(Me.NScans - 1))
                Me.LastScan.MyDataType = Me.MyDataType
            End If
        End If

        ' The clock counter is scaled by 0.00001 and shifted by the trajectory's reference time.
        ' For example, 250000 counts gives 2.5 minus ReferenceRadarTimeStamp.
        TimeStamp = ClockCounter * 0.00001 - MySwath.TrajectoryManager.ReferenceRadarTimeStamp
        LastScan.AddSweep(IdChannel, Code, ClockCounter, TimeStamp, WheelStepCounter, X, J2Buffer)

        'Release unuseful Scan
        If LastScan.IsFull Then
            For I = Me.NScans - 2 To 1 Step -1
                Me.MyScans(I).ResetData()
            Next
            GC.Collect()
        End If
        ' The sweep index that the scan has just reached for this channel becomes the timestamp
        ' slot, so the timestamps stay in step with the sweep numbering used by readers.
        LastSweep = Me.LastScan.Channels(IdChannel).IdSweepMax
        Me.MyTimeStamp(IdChannel).TimeStamp(LastSweep) = TimeStamp
        Me.MyTimeStamp(IdChannel).IdSweepMax = LastSweep
        Me.CurrentX(IdChannel) = X
        Me.MyDataValid = True

        Return 0
    End Function

    ''' <summary>
    ''' Forwards the end of acquisition to the newest scan only once a sweep has been added.
    ''' </summary>
    Public Sub WriteEndAcq()
        If Me.MyDataValid = True Then
            Me.LastScan.WriteEndAcq()
        End If
    End Sub

    ''' <summary>
    ''' For each sweep index from IdSweep1 to IdSweep2, fills a static buffer with samples
    ''' IdSample1..IdSample2 from the covering scan. SynthType 0 copies all samples, 1 writes the
    ''' largest magnitude and 2 the mean magnitude, one value per sweep. The static arrays are
    ''' shared by all calls on the instance and limit a sweep to 4096 samples and the scan count to
    ''' 2048.
    ''' </summary>
    Private Sub GetData(ByVal SynthType As Integer, ByVal IdChannel As Integer, ByVal IdOffset As Long, ByVal IdSweep1 As Integer, ByVal IdSweep2 As Integer, ByVal IdSample1 As Integer, ByVal IdSample2 As Integer, ByRef J2Buffer() As Short)
        Static Sweep(4096) As Short
        Dim TotSweep As Integer
        Dim I As Integer
        Dim J As Integer
        Static SampleMinArray(2048) As Integer
        Static SampleMaxArray(2048) As Integer
        Static SweepFound As Boolean
        Dim ScanConsider As DXI_Scan
        Dim ValueTot As Integer
        Dim IdSample As Long

        ' Despite its name, TotSweep counts samples per sweep, with a minimum of 1.
        TotSweep = Max(IdSample2 - IdSample1 + 1, 1)

        ' The per-scan sweep ranges for this channel are read once per call, not once for every
        ' requested sweep.
        ScanConsider = Me.MyScans(1)
        For I = 1 To Me.NScans
            SampleMinArray(I) = Me.MyScans(I).Channels(IdChannel).IdSweepMin
            SampleMaxArray(I) = Me.MyScans(I).Channels(IdChannel).IdSweepMax
        Next
        For I = IdSweep1 To IdSweep2
            For J = 1 To TotSweep
                ' The buffer is cleared for each sweep, so a sweep that no scan covers yields
                ' zeros.
                Sweep(J) = 0
            Next
            SweepFound = False
            For J = 1 To Me.NScans
                ' After the first covering scan is met, SweepFound stays set for the rest of this
                ' pass, so the latest covering scan found so far is read on every remaining pass
                ' and later reads overwrite earlier ones.
                If I >= SampleMinArray(J) And I <= SampleMaxArray(J) Then
                    ScanConsider = Me.MyScans(J)
                    SweepFound = True
                End If
                If SweepFound = True Then
                    ScanConsider.GetData(IdChannel, I, IdSample1, IdSample2, 0, Sweep)
                End If
            Next
            ' The samples follow from IdOffset + 1. IdOffset is ByVal, so the caller's offset
            ' does not advance.
            Select Case SynthType
                Case 0
                    For J = 1 To TotSweep
                        IdOffset += 1
                        J2Buffer(IdOffset) = Sweep(J)
                    Next
                Case 1
                    'MIP
                    ValueTot = 0
                    For J = 1 To TotSweep
                        ' -32768 has no positive Short, and Math.Abs would overflow on it, so it
                        ' is mapped to 32767 first.
                        If Sweep(J) = -32768 Then
                            Sweep(J) = 32767
                        End If
                        ValueTot = Max(ValueTot, Math.Abs(Sweep(J)))
                    Next
                    IdOffset += 1
                    J2Buffer(IdOffset) = CShort(ValueTot)
                Case 2
                    'AVG
                    ValueTot = 0
                    For J = 1 To TotSweep
                        If Sweep(J) = -32768 Then
                            Sweep(J) = 32767
                        End If
                        ValueTot = ValueTot + Math.Abs(Sweep(J))
                    Next
                    ' The sum is divided in floating point and rounded back to Integer: a sum of 7
                    ' over 2 samples gives 3.5, which becomes 4.
                    ValueTot = ValueTot / TotSweep
                    IdOffset += 1
                    J2Buffer(IdOffset) = CShort(ValueTot)
            End Select
        Next
    End Sub


    ''' <summary>
    ''' Turns XMin into the first sweep index, rounded: with XOffset 0.2, XCell 0.05 and XMin 0.3
    ''' the result is 3. It then asks for CampX sweeps from there.
    ''' </summary>
    Private Function GetLayerMax(ByVal IdChannel As Integer, ByVal XMin As Single, ByVal CampX As Integer, ByVal IdSample1 As Integer, ByVal IdSample2 As Integer, ByRef IdOffset As Long, ByRef J2Buffer() As Short) As Integer
        Dim I As Integer
        Dim Err As Integer
        Dim IdSweep2 As Integer
        Dim Num As Long

        Num = IdOffset
        Err = 0
        I = (XMin - Me.XOffset(IdChannel)) / Me.XCell(IdChannel) + 1
        IdSweep2 = I + CampX - 1
        ' Sweep indices below 1 do not exist. Each one skipped moves the output offset by one, so
        ' the remaining columns still line up with their X positions.
        Do While I <= 0
            I += 1
            Num += 1
        Loop
        ' A window that ends before sweep 1 writes nothing and returns 0.
        If Not I > IdSweep2 Then Err = Me.GetLayerMax(IdChannel, I, IdSweep2, IdSample1, IdSample2, Num, J2Buffer)

        Return Err
    End Function


    ''' <summary>
    ''' Asks every scan whose range meets the sweep window to write its layer maxima into J2Buffer
    ''' starting after Num. Returns 1 when the window runs past the last acquired sweep, otherwise
    ''' 0.
    ''' </summary>
    Private Function GetLayerMax(ByVal IdChannel As Integer, ByVal IdSweep1 As Integer, ByVal IdSweep2 As Integer, ByVal IdSample1 As Integer, ByVal IdSample2 As Integer, ByRef IdOffset As Long, ByRef J2Buffer() As Short) As Integer
        Dim I As Long
        Dim Err As Integer
        Dim J As Long
        Dim L As Long
        Dim Num As Long
        Dim Scan As DXI_Scan

        Scan = Me.MyScans(1)
        ' If the channel's first sweep comes after IdSweep1, the missing sweeps are skipped in the
        ' output. For example, IdSweepMin 10 and IdSweep1 4 move the offset by 6.
        Num = IdOffset + Max(0, Scan.Channels(IdChannel).IdSweepMin - IdSweep1)
        Err = 0
        For I = 1 To Me.NScans
            If I > 1 Then
                Scan = Me.MyScans(CInt(I))
            End If
            ' J and L are fresh copies of the requested range for each scan, so every Inside check
            ' starts from the full window.
            J = IdSweep1
            L = IdSweep2
            If Scan.Inside(IdChannel, J, L) = True Then
                Scan.GetLayerMax(IdChannel, CInt(J), CInt(L), IdSample1, IdSample2, Num, J2Buffer)
            End If
        Next

        If IdSweep2 > Me.MyScans(Me.NScans).Channels(IdChannel).IdSweepMax Then Err = 1

        Return Err
    End Function


    '--------------------------------------------
    ' GetBScan:
    '  Return a Bscan composed by two Cannels
    '--------------------------------------------
    Public Sub GetBscan(ByVal IdChannel1 As Integer, ByVal IdChannel2 As Integer, ByRef XMin As Single, ByRef XMax As Single,
         ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef CampX As Integer,
         ByRef CampDepth As Integer, ByRef Depth() As Single, ByRef J2Buffer() As Short)
        ' Fetches single-channel B-scans of both channels over the same X and depth window and
        ' keeps only their X overlap. It resamples both onto the finer of the two X steps and
        ' blends them sample by sample with CFusion1 and CFusion2. On return XMin and XMax hold
        ' the overlap, and nothing is written when there is none.
        Dim I As Integer
        Dim CampX1 As Integer
        Dim CampX2 As Integer
        Dim CampDepth1 As Integer
        Dim CampDepth2 As Integer
        Dim XCell2 As Single
        Dim Depth1() As Single
        Dim Depth2() As Single
        Dim IdSampleStart1 As Integer
        Dim IdSampleStart2 As Integer
        Dim IdSample1 As Integer
        Dim IdSample2 As Integer
        Dim IdSample As Integer
        Dim J As Integer
        Dim J2Buffer1() As Short
        Dim J2Buffer2() As Short
        Dim Offset1 As Single
        Dim Offset2 As Single
        Dim XCell As Single
        Dim XStart1 As Single
        Dim XStart2 As Single
        Dim XEnd1 As Single
        Dim XEnd2 As Single

        ' Separate copies are needed because the single-channel GetBscan snaps its X bounds ByRef
        ' to that channel's grid.
        XStart1 = XMin
        XEnd1 = XMax
        XStart2 = XMin
        XEnd2 = XMax

        ' The arrays are created before they are passed ByRef; the calls below resize them.
        ReDim Depth1(0)
        ReDim Depth2(0)
        ReDim J2Buffer1(0)
        ReDim J2Buffer2(0)

        Me.GetBscan(IdChannel1, XStart1, XEnd1, DepthMin, DepthMax, CampX1, CampDepth1, Depth1, J2Buffer1)
        Me.GetBscan(IdChannel2, XStart2, XEnd2, DepthMin, DepthMax, CampX2, CampDepth2, Depth2, J2Buffer2)
        ' The channel-1 X step (XCell) and the channel-2 X step (XCell2). The finer of the
        ' two sets CampX over the overlap.
        XCell = (XEnd1 - XStart1) / CampX1
        XCell2 = (XEnd2 - XStart2) / CampX2
        XMin = Max(XStart1, XStart2)
        XMax = Min(XEnd1, XEnd2)
        If XMax > XMin Then
            ' The fractional column where the overlap starts in each channel's own buffer. For
            ' example, XStart1 1.0, XMin 1.2 and XCell 0.1 give 2.
            Offset1 = (XMin - XStart1) / XCell
            Offset2 = (XMin - XStart2) / XCell2
            XCell = Min(XCell, XCell2)
            ' The column count over the overlap is converted to Integer, so a span that is not a
            ' whole number of cells is rounded.
            CampX = (XMax - XMin) / XCell
            CampDepth = CampDepth1
            ReDim Depth(CampDepth)
            For J = 1 To CampDepth
                Depth(J) = Depth1(J)
            Next
            I = 0
            ReDim J2Buffer(CampX * CampDepth)
            ' The first sample of the depth window for each channel. Channel 2's start is used to
            ' place its depth index relative to the start of its own buffer.
            IdSample1 = Max(DepthMin / Me.DepthCell(IdChannel1) + 1, 1)
            IdSample2 = Max(DepthMin / Me.DepthCell(IdChannel2) + 1, 1)
            For J = 1 To CampX
                ' Each channel gives the column whose cell holds the middle of column J, and
                ' channel 2 the sample whose cell holds the middle of channel 1's sample.
                IdSampleStart1 = Int(Offset1 + (J - 0.5) * XCell / Me.XCell(IdChannel1)) * CampDepth1
                IdSampleStart2 = Int(Offset2 + (J - 0.5) * XCell / Me.XCell(IdChannel2)) * CampDepth2
                For IdSample = 1 To CampDepth
                    ' Incremented before use because the buffers are 1-based, so the first read is
                    ' element 1 of the column.
                    IdSampleStart1 += 1
                    I += 1
                    ' CFusion1 and CFusion2 weight the two channels per depth sample, from the
                    ' window's first sample. The output holds CampDepth samples for each column
                    ' in turn, and the depth axis comes from channel 1.
                    J2Buffer(I) = CFusion1(IdSample1 + IdSample - 1) * J2Buffer1(IdSampleStart1) + CFusion2(IdSample1 + IdSample - 1) * J2Buffer2(IdSampleStart2 + Min(Max(Int((IdSample1 + IdSample - 1.5) * Me.DepthCell(IdChannel1) / Me.DepthCell(IdChannel2)) + 2 - IdSample2, 1), CampDepth2))
                Next
            Next
        End If
    End Sub

    '--------------------------------------------
    ' GetBScan:
    '  Return the BScan depending on the distance
    '  The EndX variable returns the true end distance
    '    min = Cell * 1
    '--------------------------------------------
    Public Sub GetBscan(ByVal IdChannel As Integer, ByRef XMin As Single, ByRef XMax As Single, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef CampX As Integer,
            ByRef CampDepth As Integer, ByRef Depth() As Single, ByRef J2Buffer() As Short)
        ' Maps the X window to sweep indices and the depth window to sample indices, then copies
        ' them into J2Buffer with CampDepth samples per sweep, sweep after sweep. XMin and XMax
        ' are snapped ByRef to the sweep grid.
        Dim IdSweep1 As Integer
        Dim IdSweep2 As Integer
        Dim IdSample1 As Integer
        Dim IdSample2 As Integer
        ' A Static local in an instance method is kept per instance: the end sweep of the previous
        ' call for each channel.
        Static IdSweep1Saved(256) As Integer
        Dim J As Integer
        Dim L As Long
        Dim IdOffset As Long
        Dim Num As Integer
        Dim I As Integer

        '-- Horizontal window evaluation
        If Me.SystemConfig.Channels.Count >= IdChannel Then
            If Me.NScans = 0 Then Exit Sub
            ' The tenth-cell bias is subtracted before rounding, so an X just past a sweep's
            ' position still maps to that sweep. With XOffset 0, XCell 0.1 and XMin 0.5, (0.49 /
            ' 0.1) + 1 = 5.9 rounds to 6. The result is clamped to at least 1 and at most the last
            ' acquired sweep.
            IdSweep1 = Max(((XMin - Me.XOffset(IdChannel)) - (Me.XCell(IdChannel) / 10)) / Me.XCell(IdChannel) + 1, 1)
            IdSweep1 = Min(IdSweep1, Me.MyScans(Me.NScans).Channels(IdChannel).IdSweepMax)
            ' When a call starts where the previous one ended, the start moves up by one so that
            ' sweep is not returned twice.
            If IdSweep1 = IdSweep1Saved(IdChannel) Then
                IdSweep1 = IdSweep1 + 1
            End If
            IdSweep2 = Max(((XMax - Me.XOffset(IdChannel)) - (Me.XCell(IdChannel) / 10)) / Me.XCell(IdChannel) + 1, 1)
            IdSweep2 = Min(IdSweep2, Me.MyScans(Me.NScans).Channels(IdChannel).IdSweepMax)
            IdSweep1Saved(IdChannel) = IdSweep2
            ' XMax ends one cell after the last sweep's X: XMin + CampX * XCell.
            XMin = (IdSweep1 - 1) * Me.XCell(IdChannel) + Me.XOffset(IdChannel)
            XMax = (IdSweep2 - IdSweep1 + 1) * Me.XCell(IdChannel) + XMin

            If IdSweep2 >= IdSweep1 Then
                '-- Vertical window evaluation
                IdSample1 = Max(DepthMin / Me.DepthCell(IdChannel) + 1, 1)
                IdSample1 = Min(IdSample1, NSamplers(IdChannel))
                IdSample2 = Max(DepthMax / (Me.DepthCell(IdChannel)) + 1, IdSample1)
                IdSample2 = Min(IdSample2, NSamplers(IdChannel))
                CampX = IdSweep2 - IdSweep1 + 1
                CampDepth = IdSample2 - IdSample1 + 1
                ReDim Depth(CampDepth)
                For J = 1 To CampDepth
                    ' The depth axis starts at 0 for the first sample of the window, whatever
                    ' DepthMin is.
                    Depth(J) = (J - 1) * Me.DepthCell(IdChannel)
                Next
                Num = CampX * CampDepth
                ReDim J2Buffer(Num)
                IdOffset = 0
                Me.GetData(0, IdChannel, IdOffset, IdSweep1, IdSweep2, IdSample1, IdSample2, J2Buffer)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reports the whole extent of a channel: X origin and step, sweeps acquired so far (0 before
    ''' any sweep), sample count and depth step.
    ''' </summary>
    Public Sub GetBscanInfo(ByVal ChannelIndex As Integer, ByRef CampX As Integer, ByRef XMin As Single, ByRef X_Cell As Single, ByRef CampDepth As Integer, ByRef DepthMin As Single,
        ByRef Depth_Cell As Single)
        XMin = XOffset(ChannelIndex)
        X_Cell = XCell(ChannelIndex)
        CampX = 0
        If Not LastScan Is Nothing Then
            CampX = LastScan.Channels(ChannelIndex).IdSweepMax
        End If
        CampDepth = NSamplers(ChannelIndex)
        DepthMin = 0
        Depth_Cell = DepthCell(ChannelIndex)
    End Sub

    ''' <summary>
    ''' Returns the X of the sweep when a scan's range for the channel covers it, otherwise 0.
    ''' </summary>
    Private Function GetX(ByVal IdChannel, ByVal IdSweep) As Single
        Dim I As Integer
        Dim X As Single
        X = 0
        For I = 1 To Me.NScans
            If IdSweep >= Me.MyScans(I).Channels(IdChannel).IdSweepMin And IdSweep <= Me.MyScans(I).Channels(IdChannel).IdSweepMax Then
                X = (IdSweep - 1) * Me.XCell(IdChannel) + Me.XOffset(IdChannel)
            End If
        Next
        Return X
    End Function

    '------------------------------------------------------------------
    'GetXFromSweep -
    ' Return true if there is an X
    ' conjugated to a particular IdSweep value
    '------------------------------------------------------------------
    Public Function GetXFromSweep(ByVal IdChannel As Integer, ByVal IdSweep As Integer, ByRef X As Single) As Boolean
        ' X = XOffset + (IdSweep - 1) * XCell for sweeps 1 to the last acquired one, provided the
        ' newest scan holds columns for the channel. LastScan must already exist.
        Dim Found As Boolean
        Found = False
        If IdSweep > 0 And IdSweep <= Me.LastScan.Channels(IdChannel).IdSweepMax And LastScan.Channels(IdChannel).CampX > 0 Then
            Found = True
            X = Me.XOffset(IdChannel) + (IdSweep - 1) * Me.XCell(IdChannel)
        End If
        Return Found

    End Function

    '------------------------------------------------------------------
    'GetSweep -
    ' Return the IdSweep value of the TCoord X coordinate
    ' If X is off the range => return false
    '------------------------------------------------------------------
    Public Function GetSweepFromX(ByVal IdChannel As Integer, ByVal X As Single, ByRef IdSweep As Integer) As Boolean
        Dim Found As Boolean
        Found = False
        ' The inverse mapping, rounded to the nearest sweep: XOffset 0, XCell 0.1 and X 0.44 give
        ' 5.4, which becomes 5. Outside the acquired range IdSweep is set to 0.
        IdSweep = (X - Me.XOffset(IdChannel)) / Me.XCell(IdChannel) + 1
        If IdSweep > 0 And IdSweep <= Me.LastScan.Channels(IdChannel).IdSweepMax And LastScan.Channels(IdChannel).CampX > 0 Then
            Found = True
        Else
            IdSweep = 0
        End If

        Return Found

    End Function


    '--------------------------------------------
    '  GetScan -
    '  Find a CScan frame
    '--------------------------------------------
    Public Function GetCscan(ByVal Polarization As String, ByVal Freq_MHz As Integer, ByVal SynthType As Integer, ByRef IdMarker As Integer, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef Camp_X As Integer, ByRef J2Buffer() As Short) As Integer
        ' Starting at IdMarker, finds the next marker where data was being acquired and builds the
        ' C-scan between the two. The return value is the marker the caller should continue from.
        Dim I As Integer
        Dim Err As Integer
        Dim IdMarkerEnd As Integer
        Dim X_Start As Single

        ' IdMarker is returned unchanged when there are no scans, fewer than two markers, or the
        ' marker is out of range.
        GetCscan = IdMarker
        Camp_X = 0
        If Me.NScans = 0 Or MySwath.TrajectoryManager.NMarkers < 2 Or MySwath.TrajectoryManager.NMarkers <= IdMarker Or IdMarker <= 0 Then
            Exit Function
        End If
        ' When acquisition was off at the start marker, no frame is built and the next marker is
        ' returned, so the caller steps past it.
        If Not MySwath.TrajectoryManager.Points(IdMarker).DataAcquiring Then
            GetCscan = IdMarker + 1
        Else
            I = IdMarker + 1
            ' The search stops at the last marker even when acquisition was off there.
            Do While Not MySwath.TrajectoryManager.Points(I).DataAcquiring And I < MySwath.TrajectoryManager.NMarkers
                I = I + 1
            Loop
            If MySwath.TrajectoryManager.Points(I).DataAcquiring Then
                Err = Me.GetCscan(Polarization, Freq_MHz, SynthType, IdMarker, I, DepthMin, DepthMax, Camp_X, X_Start, J2Buffer)
                If Err = 0 Then
                    GetCscan = I
                Else
                    ' A failed frame leaves the return value at IdMarker and reports no columns.
                    Camp_X = 0
                End If
            End If
        End If
        If Me.DebugEnabled = True Then
            PrintLine(Me.FileNumber, "GetSCan-Out: " & IdMarker & " " & GetCscan)
        End If

    End Function

    '--------------------------------------------
    '  GetScan -
    '  Find a CScan frame
    '--------------------------------------------
    Public Function GetCscan(ByVal Polarization As String, ByVal Freq_MHz As Integer, ByVal SynthType As Integer, ByVal IdMarker1 As Integer, ByVal IdMarker2 As Integer, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef Camp_X As Integer, ByRef X_Start As Single, ByRef J2Buffer() As Short) As Integer
        Dim CA As GPRConfigurationNET.GPR_SYSTEM_ChannelArray
        Dim ChanArray As GPRConfigurationNET.GPR_SYSTEM_ChannelArray
        Dim I As Integer
        Dim IdChan As Integer
        Dim IdSample1 As Integer
        Dim IdSample2 As Integer
        Dim J As Integer
        Dim TReal_On_Marker1 As Single
        Dim TReal_On_Marker2 As Single
        Dim TotSample As Integer
        Dim IdOffset As Long

        ' Returns -1 on any failure. Otherwise it returns the sum of the GetLayerMax results,
        ' which is 0 when every channel's window lies inside the acquired sweeps.
        GetCscan = -1
        Camp_X = 0
        If Me.NScans = 0 Then Exit Function
        If IdMarker1 <= 0 Then Exit Function
        If IdMarker1 >= MySwath.TrajectoryManager.NMarkers Then Exit Function
        If IdMarker2 <= 0 Then Exit Function
        If IdMarker2 > MySwath.TrajectoryManager.NMarkers Then Exit Function

        ' Array 0 is the fallback when no array matches the frequency and polarization; when
        ' several match, the last one wins.
        CA = SystemConfig.ChannelsArray(0)
        For J = 0 To SystemConfig.ChannelsArray.Count - 1
            If SystemConfig.ChannelsArray(J).Freq_MHz = Freq_MHz And SystemConfig.ChannelsArray(J).Polarization = Polarization Then
                CA = SystemConfig.ChannelsArray(J)
            End If
        Next
        IdOffset = 0
        ' XOffset was filled from Xs in Init, so this keeps the channel with the smallest Xs as
        ' the reference for the X range.
        IdChan = CA.Channels(0).Id
        For I = 1 To CA.Channels.Count - 1
            If XOffset(IdChan) > CA.Channels(I).Xs Then
                IdChan = CA.Channels(I).Id
            End If
        Next

        ' The second marker's time is reduced by 0.0001, so a sweep stamped exactly at that marker
        ' falls outside the frame.
        If Not Me.GetInterval(IdChan, MySwath.TrajectoryManager.Points(IdMarker1).Time, MySwath.TrajectoryManager.Points(IdMarker2).Time - 0.0001, TReal_On_Marker1, TReal_On_Marker2) Then Exit Function
        ' Every channel of the array must have acquired past two cells beyond the frame's end, so
        ' channels with later offsets also cover it.
        If Not Me.CheckSweepAfterX(TReal_On_Marker2 + (2 * XCell(IdChan)), CA) Then Exit Function
        X_Start = TReal_On_Marker1
        ' Columns = (X2 - X1) / XCell + 1. For example, X1 2.0, X2 2.9 and XCell 0.1 give 10.
        Camp_X = ((TReal_On_Marker2 - TReal_On_Marker1) / XCell(IdChan)) + 1
        LastX1 = TReal_On_Marker1
        LastX2 = TReal_On_Marker2
        Me.LastMarker1 = IdMarker1
        Me.LastMarker2 = IdMarker2
        Me.LastIdChan = IdChan
        If Camp_X <= 0 Then Exit Function
        ' Channel I's values fill the block starting after I * Camp_X.
        TotSample = Camp_X * CA.Channels.Count
        ReDim J2Buffer(TotSample)
        ' The buffer is prefilled, 0 for detection data and 32767 otherwise, so columns that no
        ' scan covers keep that value.
        If MyDataType = DataTypes3.Typ_Detect Then
            For I = 1 To TotSample
                J2Buffer(I) = 0
            Next
            ' Detection data take the sample count from the depth span and start at DepthMin's
            ' sample. DepthMin 0.5, DepthMax 1.5 and DepthCell 0.1 give a count of 10 and samples
            ' 6 to 15.
            IdSample2 = (DepthMax - DepthMin) / DepthCell(IdChan)
            IdSample1 = Max(DepthMin / DepthCell(IdChan) + 1, 1)
            IdSample1 = Min(IdSample1, NSamplers(IdChan))
            IdSample2 = IdSample1 + IdSample2 - 1
            IdSample2 = Min(IdSample2, NSamplers(IdChan))
        Else
            For I = 1 To TotSample
                J2Buffer(I) = 32767
            Next
            IdSample1 = Max(DepthMin / DepthCell(IdChan) + 1, 1)
            IdSample1 = Min(IdSample1, NSamplers(IdChan))
            IdSample2 = Max(DepthMax / DepthCell(IdChan) + 1, 1)
            IdSample2 = Min(IdSample2, NSamplers(IdChan))
        End If
        If IdSample2 >= IdSample1 Then
            GetCscan = 0
            If Me.DebugEnabled = True Then
                PrintLine(Me.FileNumber, "GetSCan: " & IdMarker1 & " " & IdMarker2 & " " & Camp_X)
            End If
            For I = 0 To CA.Channels.Count - 1
                IdChan = CA.Channels(I).Id
                IdOffset = I * Camp_X
                GetCscan = GetCscan + Me.GetLayerMax(IdChan, TReal_On_Marker1, Camp_X, IdSample1, IdSample2, IdOffset, J2Buffer)
            Next
        End If
        If Camp_X < 1 Then
            GetCscan = -1
        End If

    End Function

    ''' <summary>
    ''' IdArray is 1-based. Fills TimeStamp(1..CampX) with the sweep times of the same X range that
    ''' GetCscan would use for these markers.
    ''' </summary>
    Public Sub GetTimeStamps(ByVal IdArray As Integer, ByVal IdMarker1 As Integer, ByVal IdMarker2 As Integer, ByRef CampX As Integer, ByRef TimeStamp() As Double)
        Dim IdChan As Integer
        Dim I As Integer
        Dim IdSweepMin As Integer
        Dim X1 As Single
        Dim X2 As Single
        Dim ChanArray As GPRConfigurationNET.GPR_SYSTEM_ChannelArray

        ChanArray = Me.SystemConfig.ChannelsArray(IdArray - 1)
        IdChan = ChanArray.Channels(0).Id

        For I = 1 To ChanArray.Channels.Count - 1
            If Me.XOffset(IdChan) > ChanArray.Channels(I).Xs Then
                IdChan = ChanArray.Channels(I).Id
            End If
        Next

        ' When the markers and channel match the last range GetCscan computed, the X range it
        ' cached is reused instead of searching timestamps again. No usable range gives no
        ' timestamps.
        If IdMarker1 = Me.LastMarker1 And IdMarker2 = Me.LastMarker2 And IdChan = Me.LastIdChan Then
            X1 = Me.LastX1
            X2 = Me.LastX2
        ElseIf Not Me.GetInterval(IdChan, MySwath.TrajectoryManager.Points(IdMarker1).Time, MySwath.TrajectoryManager.Points(IdMarker2).Time - 0.0001, X1, X2) Then
            CampX = 0
            ReDim TimeStamp(0)
            Exit Sub
        End If
        ' Same column count as GetCscan: (X2 - X1) / XCell + 1.
        CampX = ((X2 - X1) / Me.XCell(IdChan)) + 1
        ReDim TimeStamp(CampX)
        ' IdSweepMin is the sweep before X1, so TimeStamp(I) comes from sweep I + IdSweepMin. With
        ' XOffset 0, XCell 0.1 and X1 0.5 it is 5, and the first entry is sweep 6.
        IdSweepMin = (X1 - Me.XOffset(IdChan)) / Me.XCell(IdChan)
        ' A start before the channel's origin leaves every entry at zero.
        If IdSweepMin >= 0 Then
            For I = 1 To CampX
                TimeStamp(I) = Me.MyTimeStamp(IdChan).TimeStamp(I + IdSweepMin)
            Next
        End If
    End Sub


    ''' <summary>
    ''' True only when every channel of the array has a last sweep beyond the sweep index of X. An
    ''' array with no channels gives True.
    ''' </summary>
    Private Function CheckSweepAfterX(ByVal X As Single, ByVal ChannelArray As GPRConfigurationNET.GPR_SYSTEM_ChannelArray) As Boolean
        Dim I As Integer
        Dim IdChan As Integer
        Dim IdSample As Integer

        CheckSweepAfterX = True
        For I = 0 To ChannelArray.Channels.Count - 1
            IdChan = ChannelArray.Channels(I).Id
            IdSample = ((X - Me.XOffset(IdChan)) / Me.XCell(IdChan)) + 1
            CheckSweepAfterX = CheckSweepAfterX And Me.LastScan.Channels(IdChan).IdSweepMax > IdSample
        Next

    End Function

    ''' <summary>
    ''' Converts the sweep range from the index form into X positions. X1 and X2 are written even
    ''' when the result is False.
    ''' </summary>
    Public Function GetInterval(ByVal IdChannel As Integer, ByVal TimeStamp1 As Double, ByVal TimeStamp2 As Double, ByRef X1 As Single, ByRef X2 As Single) As Boolean
        Dim IdSweep1 As Integer
        Dim IdSweep2 As Integer

        GetInterval = Me.GetInterval(IdChannel, TimeStamp1, TimeStamp2, IdSweep1, IdSweep2)
        X1 = (IdSweep1 - 1) * XCell(IdChannel) + Me.XOffset(IdChannel)
        X2 = (IdSweep2 - 1) * XCell(IdChannel) + Me.XOffset(IdChannel)

    End Function


    Public Function GetInterval(ByVal IdChannel As Integer, ByVal TimeStamp1 As Double, ByVal TimeStamp2 As Double, ByRef IdSWeep1 As Integer, ByRef IdSweep2 As Integer) As Boolean
        Dim DeltaTime As Double
        Dim Distance As Double
        Dim I As Integer

        IdSWeep1 = 1000000000
        IdSweep2 = -IdSWeep1
        GetInterval = False
        Distance = 10000000

        ' A value of 0 after the search means the channel has no timestamps.
        IdSWeep1 = 0
        For I = 1 To Me.MyTimeStamp(IdChannel).IdSweepMax
            DeltaTime = Math.Abs(Me.MyTimeStamp(IdChannel).TimeStamp(I) - TimeStamp1)
            If DeltaTime < Distance Then
                IdSWeep1 = I
                Distance = DeltaTime
            End If
        Next
        If IdSWeep1 <> 0 Then
            ' Nearest-timestamp search. If the nearest sweep is earlier than TimeStamp1 beyond the
            ' 0.0001 tolerance, the next sweep is taken, so the range starts at or after that
            ' time. With times 1.00, 1.01, 1.02, 1.03 and TimeStamp1 1.014, the nearest is sweep 2
            ' and the start becomes 3.
            If Me.MyTimeStamp(IdChannel).TimeStamp(IdSWeep1) < TimeStamp1 - 0.0001 Then
                IdSWeep1 = IdSWeep1 + 1
            End If
            Distance = 10000000

            IdSweep2 = 0
            For I = 1 To Me.MyTimeStamp(IdChannel).IdSweepMax
                DeltaTime = Math.Abs(Me.MyTimeStamp(IdChannel).TimeStamp(I) - TimeStamp2)
                If DeltaTime < Distance Then
                    IdSweep2 = I
                    Distance = DeltaTime
                End If
            Next

            If IdSweep2 <> 0 Then
                ' In the same way the end steps back when its nearest sweep lies after TimeStamp2
                ' - 0.0001: TimeStamp2 1.026 picks sweep 4 at 1.03, and the end becomes 3. The end
                ' is then raised to at least the start.
                If Me.MyTimeStamp(IdChannel).TimeStamp(IdSweep2) > TimeStamp2 - 0.0001 Then
                    IdSweep2 = IdSweep2 - 1
                End If
                If IdSweep2 < IdSWeep1 Then
                    IdSweep2 = IdSWeep1
                End If
                If IdSweep2 < IdSWeep1 Then
                    IdSweep2 = IdSWeep1
                End If
                ' The range is usable only if the channel has already moved past the end sweep's X
                ' and spans fewer than 64000 sweeps. GetX returns 0 for an uncovered sweep, and
                ' the X comparison is then made against 0.
                GetInterval = Me.CurrentX(IdChannel) > Me.GetX(IdChannel, IdSweep2)
                GetInterval = GetInterval And Math.Abs(IdSweep2 - IdSWeep1) < 64000
            End If
        End If
    End Function

    '--------------------------------------------
    '  Tscan -
    '  Get Tscan
    '--------------------------------------------
    Public Function GetTscan(ByVal Polarization As String, ByVal Freq_MHz As Integer, ByVal X As Single, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef Camp_X As Integer, ByRef CampDepth As Integer, ByRef Depth() As Single, ByRef J2Buffer() As Short) As Boolean
        ' Builds a cross-track profile at one X: one trace per channel of the array that matches
        ' the frequency and polarization. The depth axis comes from the array's first channel.
        Dim CA As GPRConfigurationNET.GPR_SYSTEM_ChannelArray = Me.SystemConfig.ChannelsArray.Item(0)
        Dim ChanArray As GPRConfigurationNET.GPR_SYSTEM_ChannelArray
        Dim IdChan As Integer
        Dim I As Integer
        Dim Sweep As Integer
        Dim Result As Boolean = False
        Dim Sample1 As Integer
        Dim Sample2 As Integer
        Dim J As Integer
        Dim TotSample As Integer
        Dim IdOffset As Long
        Dim OK As Boolean = False

        If IsNothing(Me.LastScan) Then Return Result

        Camp_X = 0
        CampDepth = 0
        ' Leaving here returns False with no columns.
        If Me.NScans = 0 Then Exit Function
        For J = 0 To Me.SystemConfig.ChannelsArray.Count - 1
            If Me.SystemConfig.ChannelsArray(J).Freq_MHz = Freq_MHz And Me.SystemConfig.ChannelsArray(J).Polarization = Polarization Then
                CA = Me.SystemConfig.ChannelsArray.Item(J)
                ' The array needs more than one channel for a profile.
                Result = CA.Channels.Count > 1
            End If
        Next
        If Result = False Then Exit Function

        Result = False

        For J = 0 To CA.Channels.Count - 1
            IdChan = CA.Channels(J).Id
            ' Each channel has its own XOffset, so the same X maps to a different sweep index per
            ' channel.
            Sweep = (X - Me.XOffset(IdChan)) / Me.XCell(IdChan) + 1
            If Sweep >= 1 And Sweep <= Me.LastScan.Channels(IdChan).IdSweepMax Then
                Camp_X = Camp_X + 1
            End If
        Next
        ' At least half the channels must cover X: with 5 channels, 3 are needed.
        Result = Camp_X >= CA.Channels.Count / 2

        If Result = True Then
            IdChan = (CA.Channels(0).Id)
            ' From here Camp_X holds the channel count, not the number of channels that cover X.
            Camp_X = CA.Channels.Count
            Sample1 = Max(DepthMin / Me.DepthCell(IdChan) + 1, 1)
            Sample1 = Min(Sample1, Me.NSamplers(IdChan))
            Sample2 = Max(DepthMax / Me.DepthCell(IdChan) + 1, Sample1)
            Sample2 = Min(Sample2, Me.NSamplers(IdChan))
            CampDepth = Sample2 - Sample1 + 1
            ReDim Depth(CampDepth)
            For I = Sample1 To Sample2
                Depth(I - Sample1 + 1) = (I - 1) * (Me.DepthCell(IdChan))
            Next
            TotSample = Camp_X * CampDepth
            ReDim J2Buffer(TotSample)
            For J = 0 To CA.Channels.Count - 1
                ' Channel J's trace fills the block after J * CampDepth. A channel that does not
                ' cover X gets zeros, because GetData writes its cleared buffer when no scan
                ' covers the sweep.
                IdOffset = J * CampDepth
                IdChan = CA.Channels(J).Id
                Sweep = (X - Me.XOffset(IdChan)) / Me.XCell(IdChan) + 1
                Me.GetData(0, IdChan, IdOffset, Sweep, Sweep, Sample1, Sample2, J2Buffer)
            Next
        Else
            Camp_X = 0
        End If

        Return Result
    End Function


    '--------------------------------------------
    '  GetcurrentX -
    '  Return the current valid XMin and XMax value
    '--------------------------------------------
    Public Sub GetCurrentX(ByVal IdChannel As Integer, ByRef XMin As Single, ByRef XMax As Single)
        ' IdChannel 0 means all configured channels and returns the least and greatest current X
        ' among them. Any other value returns that channel's current X. Both bounds are -100 when
        ' no scan exists.
        If Me.NScans > 0 Then
            If IdChannel = 0 Then
                XMax = Me.CurrentX(Me.SystemConfig.Channels(0).Id)
                XMin = XMax
                For IdChannel = 1 To Me.SystemConfig.Channels.Count - 1
                    Dim CurX As Single = CurrentX(Me.SystemConfig.Channels.Item(IdChannel).Id)
                    If XMax < CurX Then XMax = CurX
                    If XMin > CurX Then XMin = CurX
                Next
            Else
                XMax = Me.CurrentX(IdChannel)
                XMin = XMax
            End If

        Else
            XMax = -100
            XMin = XMax
        End If
    End Sub

    '--------------------------------------------
    '  GetValue -
    '  Get a single Value
    '--------------------------------------------
    Public Function GetValue(ByVal IdChannel As Integer, ByVal IdSweep As Integer, ByVal IdSample As Integer) As Short
        ' Every scan is asked for the single sample, and the value read from the last scan in
        ' order is returned.
        Dim I As Integer
        Dim J2Buffer(2) As Short
        GetValue = 0
        For I = 1 To Me.NScans
            Me.MyScans(I).GetData(IdChannel, IdSweep, IdSample, IdSample, 0, J2Buffer)
            GetValue = J2Buffer(1)
        Next
    End Function

    Public Function GetSynthScan(ByRef IdMarker1 As Integer, ByRef CampX As Integer, ByRef CampY As Integer, ByVal X() As Single, ByVal Y() As Single, ByRef J2Buffer() As Short) As Integer
        Return 0

    End Function


    '-----------------------------------------------------------------
    '  GetSynthScan -
    '
    '  This function extract a X-Y Slice from a S4 Scan
    ' ATTENTION: FOR ESOTERIC REASON, SOME CELLS MAY BE NULL
    '  RETURN VALUES:
    '    CampX = Number of values on the X direction
    '    CampY = Number of channels
    '    J2Buffer(Y,X) = contain all the values
    '
    ' -----------------------------------------------------------------
    Public Function GetSynthScan(ByRef IdMarker1 As Integer, ByRef IdMarker2 As Integer, ByRef CampX As Integer, ByRef CampY As Integer, ByRef J2Buffer() As Short) As Integer
        ' Merges the C-scans of all channel arrays onto the grid of the array with the most
        ' channels. Each output cell is the largest of the reference value and the other arrays'
        ' values at the same X and reference Y. The output holds CampY rows of CampX values.
        Dim X() As Single
        Dim Y() As Single
        Static XStart As Single
        Static XCont As Single
        Dim I As Integer
        Static MaxCoordinateIsFirst As Boolean = True
        Static MaxChannelCamp As Integer = 0
        Static ChannelIdMax As Integer = 0
        Static CScanArray() As CScanData

        Dim IdChan As Integer
        Dim J As Integer
        Dim IdY As Integer
        Dim IdLoopSample As Integer
        Dim DepthMax As Single
        Dim Err As Short = 0

        GetSynthScan = 0

        ' The Static array table is built once per instance, on the first call, from the
        ' configuration as it is then.
        If MaxCoordinateIsFirst = True Then
            ReDim CScanArray(Me.SystemConfig.ChannelsArray.Count)
            For I = 1 To Me.SystemConfig.ChannelsArray.Count
                CScanArray(I) = New CScanData
                CScanArray(I).Freq_MHz = SystemConfig.ChannelsArray(I - 1).Freq_MHz
                CScanArray(I).Polarization = SystemConfig.ChannelsArray(I - 1).Polarization
                CScanArray(I).XCell = SystemConfig.ChannelsArray(I - 1).Channels(0).Xcell
                CScanArray(I).CampY = SystemConfig.ChannelsArray(I - 1).Channels.count
                ' The array with the most channels becomes the reference; on a tie the first one
                ' is kept.
                If CScanArray(I).CampY > MaxChannelCamp Then
                    MaxChannelCamp = CScanArray(I).CampY
                    ChannelIdMax = I
                End If
                ReDim CScanArray(I).Y(CScanArray(I).CampY)
                For J = 1 To SystemConfig.ChannelsArray(I - 1).Channels.count
                    CScanArray(I).Y(J) = SystemConfig.ChannelsArray(I - 1).Channels(J - 1).Ys
                Next
            Next
            MaxCoordinateIsFirst = False
        End If
        CampY = MaxChannelCamp
        For I = 1 To Me.SystemConfig.ChannelsArray.Count
            ' Each array is reduced with SynthType 1 (maximum magnitude) over depths 0 to 10.
            ' XStart receives that array's start X.
            GetCscan(CScanArray(I).Polarization, CScanArray(I).Freq_MHz, 1, IdMarker1, IdMarker2, 0, 10, CScanArray(I).CampX, XStart, CScanArray(I).J2Buffer)

            ' The X of each column is the array's start X plus whole steps of its first channel's
            ' XCell.
            ReDim CScanArray(I).X(CScanArray(I).CampX)
            For J = 1 To CScanArray(I).CampX
                CScanArray(I).X(J) = XStart + (J - 1) * CScanArray(I).XCell
            Next
        Next
        ' The output size comes from the reference array only.
        CampX = CScanArray(ChannelIdMax).CampX
        ReDim J2Buffer(CampX * CampY)
        IdLoopSample = 0
        For IdY = 1 To CampY
            For I = 1 To CampX
                XCont = CScanArray(ChannelIdMax).X(I)
                IdLoopSample = IdLoopSample + 1
                ' IdLoopSample runs row by row, which matches the channel-block layout of the
                ' reference C-scan buffer.
                J2Buffer(IdLoopSample) = CScanArray(ChannelIdMax).J2Buffer(IdLoopSample)
                For J = 1 To Me.SystemConfig.ChannelsArray.Count
                    If J <> ChannelIdMax Then
                        J2Buffer(IdLoopSample) = Math.Max(J2Buffer(IdLoopSample), CScanArray(J).GetValue(XCont, CScanArray(ChannelIdMax).Y(IdY)))
                    End If
                Next
            Next
        Next
    End Function

    '--------------------------------------------
    '  GetTimeStamp -
    '  Get the TimeStamp corresponding to a certain position
    '--------------------------------------------
    Public Function GetTimeStamp(ByVal IdChannel As Integer, ByVal TCoord As Single) As Double
        ' Interpolates a time for an X position. The sweep's timestamp is advanced by the fraction
        ' of the cell that X lies past the sweep. With XOffset 0, XCell 0.1 and TCoord 0.53, the
        ' sweep is 6 at X 0.5, and the result is its time plus 0.3 of the gap to sweep 7.
        Dim IdSweep As Integer
        Dim DeltaTimeStamp As Double
        Dim SweepTCoord As Single

        IdSweep = (TCoord - Me.XOffset(IdChannel)) / Me.XCell(IdChannel) + 1
        DeltaTimeStamp = 0

        ' The last recorded sweep has no successor, so it gets no interpolation step.
        If IdSweep >= Me.MyTimeStamp(IdChannel).IdSweepMin And IdSweep < Me.MyTimeStamp(IdChannel).IdSweepMax Then
            DeltaTimeStamp = Me.MyTimeStamp(IdChannel).TimeStamp(IdSweep + 1) - Me.MyTimeStamp(IdChannel).TimeStamp(IdSweep)
        End If

        SweepTCoord = (IdSweep - 1) * Me.XCell(IdChannel) + Me.XOffset(IdChannel)
        ' X positions outside the recorded sweeps give 0.
        If IdSweep < Me.MyTimeStamp(IdChannel).IdSweepMin Or IdSweep > Me.MyTimeStamp(IdChannel).IdSweepMax Then
            GetTimeStamp = 0
        Else
            GetTimeStamp = Me.MyTimeStamp(IdChannel).TimeStamp(IdSweep)
            GetTimeStamp = GetTimeStamp + (DeltaTimeStamp * (TCoord - SweepTCoord) / Me.XCell(IdChannel))
        End If

    End Function


    ''' <summary>
    ''' Counts the channel's sweeps whose timestamps fall in the half-open interval from TimeStamp1
    ''' up to, but not including, TimeStamp2.
    ''' </summary>
    Public Function GetSweepsBetweenTimes(ByVal IdChannel As Integer, ByVal TimeStamp1 As Double, ByVal TimeStamp2 As Double) As Integer
        Dim I As Integer
        Dim Camp As Integer

        Camp = 0
        For I = Me.MyTimeStamp(IdChannel).IdSweepMin To Me.MyTimeStamp(IdChannel).IdSweepMax
            If Me.MyTimeStamp(IdChannel).TimeStamp(I) >= TimeStamp1 And Me.MyTimeStamp(IdChannel).TimeStamp(I) < TimeStamp2 Then
                Camp += 1
            End If
        Next
        Return Camp
    End Function

End Class
