' Collects the per-channel B-scan objects of one antenna array, kept in ascending lateral Y
' offset, and runs cross-channel processing on the sweeps they hold at a shared X position. During
' acquisition, Process3D_RealTime waits until every channel has data and all valid channels accept
' CurrentX. It then loads one sweep per channel into MySweeps, runs the optional migration,
' background removal, STC and detection steps, stores the results and moves CurrentX forward by
' one XCell. AddBScan must end a group with Code 2 before BScans exists for the other methods, and
' Process3D_RealTime sizes Mat, YOffset and MySweeps, which ProcessLine and the cross-channel
' steps reuse. Time stamps of the channel with the smallest X offset go into TimeStamp, and
' EndAcquisition writes them to a text file.
Imports System.Runtime.InteropServices

Friend Class ACQ_ChArray
    Public Freq_MHz As Integer
    Public Polarization As String
    Public Type As String
    Public XOffset As Single
    Public NBscans As Integer
    ''' <summary>
    ''' Filled from index 1 to NBscans in ascending YOffset order by AddBScan with Code 2; index 0
    ''' is not used.
    ''' </summary>
    Public BScans() As ACQ_Channel
    Public IdArray As Integer
    Public NTimeStamp As Long
    ''' <summary>
    ''' Indexed by sweep number from 1 up to NTimeStamp, so a sweep index above 200000 is out of
    ''' range.
    ''' </summary>
    Public TimeStamp(200000) As Double
    Dim XCell As Single
    ''' <summary>
    ''' X position of the next sweep to process across the array; Process3D_RealTime advances it and
    ''' AddBScan raises it to the largest channel XOffset.
    ''' </summary>
    Dim CurrentX As Single
    Dim CampY As Integer
    Dim Value() As Single
    Dim MeanValue() As Single
    Dim MeanPower() As Single
    Dim STC() As Single
    Dim Mat() As Single
    Dim YOffset() As Single
    Dim MySweeps() As ACQ_Sweep
    Dim IdSample1 As Integer
    Dim IdSample2 As Integer
    ''' <summary>
    ''' Highest IdChannel passed to AddBScan so far; it only grows.
    ''' </summary>
    Dim MyLastIdChannel As Integer = 0
    Dim MyScan As ACQ_Scan
    Dim ReViewPhase As Boolean = False
    Dim FirstVV As Boolean = False
    Dim ViewPhaseCode As Integer = 0
    ''' <summary>
    ''' Native kernels; each array is handed over by passing its element 1 by reference, with the
    ''' length in a separate argument.
    ''' </summary>
    Private Declare Sub MigrationTDAll Lib "GredProcesKernelF6.DLL" (ByRef CampX As Integer, ByRef CampY As Integer, ByRef IdSample1 As Integer, ByRef IdSample2 As Integer, ByRef X0 As Single, ByRef X As Single, ByRef Mat As Single, ByRef MigrSWeep As Single)
    Private Declare Sub MigrationTDStep Lib "GredProcesKernelF6.DLL" (ByRef Camp As Integer, ByRef IdSample1 As Integer, ByRef IdSample2 As Integer, ByRef DX As Single, ByRef Sweep As Single, ByRef MigrSWeep As Single)

    Private Declare Sub MeanPowerArray Lib "GredProcesKernelF6.DLL" (ByRef nStep As Integer, ByRef LenArray As Integer, ByRef Value As Single, ByRef Meanvalue As Single)
    Private Declare Sub StcLinCoeff Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef IndexYOffset As Integer, ByRef Ycell As Single, ByRef MeanPower As Single, ByRef STC As Single)
    Private Declare Sub StcSmoothCoeff Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef IndexYOffset As Integer, ByRef MeanPower As Single, ByRef STC As Single)
    Private Declare Sub MaxForLayers Lib "GredProcesKernelF6.DLL" (ByRef NumLayers As Integer, ByRef CampForLayer As Integer, ByRef Sweep As Single, ByRef MaxValues As Single)
    Private Declare Sub ApplyThreshold Lib "GredProcesKernelF6.DLL" (ByRef Camp As Integer, ByRef Threshold As Single, ByRef Values As Single)
    Private Declare Sub CopyArray Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef Coeff As Single, ByRef Array1 As Single, ByRef Array2 As Single)

    ''' <summary>
    ''' Keeps the scan that supplies the swath id for file names and the swath passed to StoreData.
    ''' </summary>
    Sub Init(ByRef Scan As ACQ_Scan)
        MyScan = Scan

        NTimeStamp = 0
    End Sub

    Sub EndAcquisition()
        If WriteRawFilesDuringAcq Then
            Dim MyFile As String
            Dim FileN As Integer = FreeFile()
            Dim i As Integer
            ' Mid(10000 + IdSwath, 2) gives a four-digit, zero-padded swath number, e.g. IdSwath 7
            ' gives "10007" and then "0007".
            MyFile = MyVar.ZonePath & "\TS_" & Mid(10000 + MyScan.IdSwath, 2) & "_" & IdArray & ".txt"
            FileOpen(FileN, MyFile, OpenMode.Output)
            ' Index 0 is never written, so only slots 1 to NTimeStamp are saved, one per line.
            For i = 1 To NTimeStamp
                WriteLine(FileN, TimeStamp(i))
            Next
            FileClose(FileN)
        End If
    End Sub

    ''' <summary>
    ''' Static locals in the processing and detection methods keep their values; Mat, YOffset and
    ''' MySweeps are sized again by the setup in Process3D_RealTime, which runs again after this.
    ''' </summary>
    Sub ResetData()
        ' Value, MeanValue, MeanPower and STC are sized again by AddBScan when the next group of
        ' channels starts.
        ReDim Value(0)
        ReDim MeanValue(0)
        ReDim MeanPower(0)
        ReDim STC(0)
        ReDim Mat(0)
        ReDim YOffset(0)
        ReDim MySweeps(0)
        FirstVV = False
        ViewPhaseCode = 0
        NTimeStamp = 0
    End Sub

    ''' <summary>
    ''' Code 0 starts a new group, any other code except 2 adds to it, and Code 2 moves the
    ''' collected channels into BScans; the Static collection keeps the group between calls.
    ''' </summary>
    Sub AddBScan(ByVal Code As Integer, ByVal BScan As ACQ_Channel)
        Static CollChannel As New Collection
        Dim i As Integer
        ' Finalising copies the sorted collection into the 1-based BScans and empties it for the
        ' next group.
        If Code = 2 Then
            NBscans = CollChannel.Count
            ReDim BScans(NBscans)
            For i = 1 To NBscans
                BScans(i) = CollChannel.Item(i)
            Next
            CollChannel.Clear()
        Else
            If Code = 0 Then
                CollChannel.Clear()
            End If
            ' The first channel of a group sets the sample count, frequency, polarization, XCell
            ' and starting CurrentX for the whole array and sizes the per-sample work arrays.
            If CollChannel.Count = 0 Then
                ReDim Value(BScan.CampY)
                ReDim MeanValue(BScan.CampY)
                ReDim MeanPower(BScan.CampY)
                ReDim STC(BScan.CampY)

                Freq_MHz = BScan.Freq_MHz
                Polarization = BScan.Polarization
                Type = Polarization & "_" & Freq_MHz
                XOffset = BScan.XOffset
                CampY = BScan.CampY
                XCell = BScan.XCell
                CurrentX = BScan.XOffset
                CollChannel.Add(BScan)
            Else
                ' Insertion keeps the collection sorted by YOffset: a channel beyond the last one
                ' is appended, otherwise it goes before the first entry with a YOffset at least as
                ' large.
                If BScan.YOffset > CollChannel.Item(CollChannel.Count).YOffset Then
                    CurrentX = Math.Max(CurrentX, BScan.XOffset)
                    CollChannel.Add(BScan)
                Else
                    CurrentX = Math.Max(CurrentX, BScan.XOffset)

                    ' E.g. offsets 0.1 and 0.3 with a new 0.2: at i = 1 the test 0.2 <= 0.1 fails,
                    ' at i = 2 the test 0.2 <= 0.3 holds, so the channel is inserted before item
                    ' 2, giving 0.1, 0.2, 0.3.
                    i = 1
                    Do Until BScan.YOffset <= CollChannel.Item(i).YOffset
                        i += 1
                    Loop
                    CollChannel.Add(BScan, , i)
                End If
            End If
            MyLastIdChannel = Math.Max(MyLastIdChannel, BScan.IdChannel)
        End If
    End Sub

    Sub GetChannels(ByRef NumChannels As Integer, ByRef IdChannel() As Integer, ByRef X() As Single, ByRef Y() As Single)
        Dim MyChannel As ACQ_Channel
        Dim i As Integer
        NumChannels = NBscans
        ReDim IdChannel(NumChannels)
        ReDim X(NumChannels)
        ReDim Y(NumChannels)
        For i = 1 To NumChannels
            MyChannel = BScans(i)
            IdChannel(i) = MyChannel.IdChannel
            X(i) = MyChannel.XOffset
            Y(i) = MyChannel.YOffset
        Next
    End Sub

    ''' <summary>
    ''' Builds a depth-slice image by asking each channel for one layer over the sweep interval
    ''' between two time stamps; the result of the interval lookup on channel 1 is returned.
    ''' </summary>
    Function GetCscan(ByVal SynthType As Integer, ByVal DataType As Integer, ByVal TimeStamp1 As Double, ByVal TimeStamp2 As Double, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef Camp_X As Integer, ByRef Value() As Single) As Boolean
        Dim Camp_Depth As Integer
        Dim ViewDepth(2) As Single
        Dim i As Integer
        Dim k As Integer
        Dim IndexSweep1 As Single
        Dim IndexSweep2 As Single
        Dim StartingIndex As Integer

        ' The sweep interval is found on channel 1 only and then used for every channel.
        GetCscan = BScans(1).GetInterval(TimeStamp1, TimeStamp2, IndexSweep1, IndexSweep2)

        Camp_X = BScans(1).GetCampXinThisInterval(IndexSweep1, IndexSweep2)

        If Camp_X > 0 Then
            ' One block of Camp_X values per channel, e.g. Camp_X 50 and three channels put the
            ' channels at offsets 0, 50 and 100.
            ReDim Value(Camp_X * NBscans)
            Camp_Depth = 1
            ViewDepth(1) = (DepthMin + DepthMax) / 2
            For k = 1 To NBscans
                StartingIndex = (k - 1) * Camp_X
                BScans(k).GetLayer(SynthType, DataType, IndexSweep1, IndexSweep2, DepthMin, DepthMax, Camp_X, StartingIndex, Value)
            Next
        End If

    End Function

    ''' <summary>
    ''' Returns, for the sweep nearest to X, one depth trace per channel over DepthMin to DepthMax;
    ''' CampX becomes the channel count, or 0 when X lies outside the recorded sweeps.
    ''' </summary>
    Sub GetTscan(ByVal DataType As Integer, ByVal X As Single, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef CampX As Integer, ByRef CampDepth As Integer, ByRef Depth() As Single, ByRef Value() As Single)
        Static IdSweep As Integer
        Dim i As Integer
        Dim k As Integer
        Dim StartingIndex As Integer

        ' Converting to Integer rounds, e.g. X 1.0, XOffset 0.5 and XCell 0.05 give 10 + 1 = sweep
        ' 11.
        IdSweep = (X - BScans(1).XOffset) / BScans(1).XCell + 1
        CampX = 0
        ' The bounds are checked only against the first and last channel.
        If IdSweep > 0 And IdSweep <= BScans(1).CampX And IdSweep <= BScans(NBscans).CampX Then 'array della stessa lunghezza
            CampX = NBscans

            ' E.g. depths 0 to 1 with YCell 0.01 give 101 samples.
            CampDepth = (DepthMax - DepthMin) / BScans(1).YCell + 1
            ReDim Depth(CampDepth)
            ' The last channel's block starts at (CampX - 1) * CampDepth, and the array is sized
            ' so that a full trace of CampY samples fits from there.
            ReDim Value((CampX - 1) * CampDepth + BScans(1).CampY)
            For i = 1 To CampDepth
                Depth(i) = (i - 1) * BScans(1).YCell + DepthMin
            Next
            For k = 1 To NBscans
                StartingIndex = (k - 1) * CampDepth
                BScans(k).GetSweepValue(DataType, IdSweep, StartingIndex, Value)
            Next
        Else
            CampX = 0
            CampDepth = 0
        End If
    End Sub

    Sub SetAlfa(ByVal T1 As Double, ByVal T2 As Double, ByVal Alfa As Double)
        BScans(1).SetAlfa(T1, T2, Alfa)
    End Sub

    Sub Process3D_RealTime()
        Static IdChMinX As Integer = 1
        Static IdChMaxX As Integer = 1
        Static CampStepBack As Integer = 0
        Static MinX As Single = 1000
        Dim i As Integer
        Dim j As Integer
        Dim AllValid As Boolean
        Dim MaxX As Single
        Dim MySweep As ACQ_Sweep
        Dim Offset As Single
        MaxX = -1000
        If NBscans = 0 Then
            Exit Sub
        End If
        AllValid = True
        For i = 1 To NBscans
            AllValid = AllValid And BScans(i).CampX > 0
        Next
        If AllValid Then
            ' Runs once per object and again after ResetData, after every channel holds a sweep;
            ' MinX and MaxX start at 1000 and -1000, so offsets must lie inside that range.
            If FirstVV = False Then
                ' Mat holds CampY samples for each channel, one block after another, for
                ' MigrationT.
                ReDim Mat(CampY * NBscans)
                ReDim YOffset(NBscans)
                ReDim MySweeps(NBscans)
                For i = 1 To NBscans
                    YOffset(i) = BScans(i).YOffset

                    If BScans(i).XOffset > MaxX Then
                        MaxX = BScans(i).XOffset
                        IdChMaxX = i
                    End If
                    If BScans(i).XOffset < MinX Then
                        MinX = BScans(i).XOffset
                        IdChMinX = i
                    End If
                Next
                FirstVV = True
                ' Number of sweeps between the leading and the trailing channel, e.g. X offsets
                ' 0.1 and 0.3 with XCell 0.02 give 10.
                CampStepBack = (MaxX - MinX) / BScans(1).XCell
            End If
            ' CurrentX is kept just past the first X where the trailing channel allows detection.
            If CurrentX < BScans(IdChMinX).XMinForDetection Then
                CurrentX = BScans(IdChMinX).XMinForDetection + 0.001
            End If
            ' Processes only when every valid channel accepts CurrentX and has processing enabled;
            ' otherwise the array waits for more data.
            If CheckProcess() Then
                For i = 1 To NBscans
                    BScans(i).GetMySweepAtX(CurrentX, MySweeps(i))
                Next i

                ' Steps run in a fixed order on the same MigrateData buffers: migration,
                ' background removal, STC, then detection.
                MigrationT(BScans(1).ProcessSettings.EnabledMigrationT)

                ClearT(BScans(1).ProcessSettings.EnabledClearT)
                StcSmoothT(BScans(1).ProcessSettings.EnabledSTCT)

                If BScans(1).ProcessSettings.EnabledDetection Then
                    DetectionPhase()
                End If

                ' On the first processed position, the CampStepBack sweeps behind CurrentX of each
                ' channel at MinX are stored as well, so that the positions lying before the first
                ' processed X are also saved.
                If ViewPhaseCode = 0 And CampStepBack > 0 Then
                    MySweep = Nothing
                    For j = 1 To NBscans
                        If Math.Abs(BScans(j).XOffset - MinX) < 0.001 Then
                            For i = CampStepBack To 1 Step -1
                                BScans(j).GetMySweepAtX(CurrentX - i * BScans(j).XCell, MySweep)

                                If Not (MySweep Is Nothing) Then
                                    MySweep.StoreData(MyVar.DataType_MigrateData, MyScan.MySwath)
                                End If
                            Next
                        End If
                    Next
                End If
                ' After this, ViewPhaseCode is non-zero, so the back-filling blocks run only once
                ' until ResetData.
                ViewPhaseCode = ViewPhaseCode + 1

                For i = 1 To NBscans

                    MySweeps(i).StoreData(MyVar.DataType_MigrateData, MyScan.MySwath)

                    ' Time stamps come only from the channel with the smallest X offset.
                    If i = IdChMinX Then
                        AddTimeStamp(MySweeps(i).IndexSWeep, MySweeps(i).TimeStamp)

                        ' On the first pass every earlier sweep of that channel gets its time
                        ' stamp, walking back one XCell at a time, and the sweep at CurrentX is
                        ' reloaded afterwards because MySweeps(i) was overwritten.
                        If ViewPhaseCode = 1 Then
                            Offset = CurrentX
                            For j = MySweeps(i).IndexSWeep - 1 To 1 Step -1
                                Offset -= BScans(i).XCell
                                BScans(i).GetMySweepAtX(Offset, MySweeps(i))
                                AddTimeStamp(MySweeps(i).IndexSWeep, MySweeps(i).TimeStamp)
                            Next
                            BScans(i).GetMySweepAtX(CurrentX, MySweeps(i))
                        End If
                    End If
                Next
                ' Moves to the sweep after the one just processed, e.g. sweep index 11, XCell 0.02
                ' and XOffset 0.1 give 0.2 + 0.1 + 0.02 = 0.32.
                CurrentX = (MySweeps(1).IndexSWeep - 1) * XCell + BScans(1).XOffset + XCell
            Else
                CheckStore()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Records the time stamp of a sweep and copies it back into any earlier slots that are still
    ''' zero, so gaps left by skipped sweeps take the next known stamp.
    ''' </summary>
    Private Sub AddTimeStamp(ByVal IdSWeep As Integer, ByVal value As Single)
        Dim i As Integer
        If IdSWeep > NTimeStamp Then
            NTimeStamp = IdSWeep
        End If
        TimeStamp(IdSWeep) = value

        i = IdSWeep - 1
        ' E.g. stamps at sweep 5 and then sweep 9 give slots 6, 7 and 8 the stamp of sweep 9; the
        ' loop stops above index 1, so slot 1 is never back-filled.
        If i > 1 Then
            Do While TimeStamp(i) < 1.0E-11 And i > 1
                TimeStamp(i) = value
                i = i - 1
            Loop
        End If

    End Sub

    ''' <summary>
    ''' Runs a post-processing command over the whole recorded array: per-channel commands go to
    ''' every channel, cross-channel ones repeat a step at each X position of channel 1.
    ''' </summary>
    Sub ProcessLine(ByVal Command As String)
        Dim Offset As Single
        Dim i As Integer
        Dim j As Integer
        ' "MIGRATION_TD" must be tested here first, because it also starts with "MIGRATION_T",
        ' which the next branch catches.
        If UCase(Mid(Command, 1, 12)) = "FILTER_FIR_Y" Or UCase(Mid(Command, 1, 11)) = "SOIL_SAMPLE" Or UCase(Mid(Command, 1, 7)) = "CLEAR_X" Or UCase(Mid(Command, 1, 7)) = "STC_LIN" Or UCase(Mid(Command, 1, 10)) = "STC_SMOOTH" Or UCase(Mid(Command, 1, 12)) = "MIGRATION_TD" Then
            For i = 1 To NBscans
                BScans(i).ProcessLine(Command)
            Next
        ElseIf UCase(Mid(Command, 1, 11)) = "MIGRATION_T" Then
            ' MySweeps must already be sized by Process3D_RealTime, since each position reloads
            ' one sweep per channel into it before the step runs with Enabled True.
            For j = 1 To BScans(1).CampX
                Offset = (j - 1) * BScans(1).XCell + BScans(1).XOffset
                For i = 1 To NBscans
                    BScans(i).GetMySweepAtX(Offset, MySweeps(i))
                Next
                MigrationT(True)
            Next
        ElseIf UCase(Mid(Command, 1, 7)) = "CLEAR_T" Then
            For j = 1 To BScans(1).CampX
                Offset = (j - 1) * BScans(1).XCell + BScans(1).XOffset
                For i = 1 To NBscans
                    BScans(i).GetMySweepAtX(Offset, MySweeps(i))
                Next
                ClearT(True)
            Next
        ElseIf UCase(Mid(Command, 1, 5)) = "STC_T" Then
            For j = 1 To BScans(1).CampX
                Offset = (j - 1) * BScans(1).XCell + BScans(1).XOffset
                For i = 1 To NBscans
                    BScans(i).GetMySweepAtX(Offset, MySweeps(i))
                Next
                StcSmoothT(True)
            Next
        ElseIf UCase(Mid(Command, 1, 9)) = "DETECTION" Then
            For j = 1 To BScans(1).CampX
                Offset = (j - 1) * BScans(1).XCell + BScans(1).XOffset
                For i = 1 To NBscans
                    BScans(i).GetMySweepAtX(Offset, MySweeps(i))
                Next
                DetectionPhase()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Valid channels only; with none valid the result is True. The per-channel checks are left to
    ''' ACQ_Channel.
    ''' </summary>
    Function CheckProcess() As Boolean
        Static CheckProcessOk As Boolean
        Static Idx As Integer
        CheckProcessOk = True
        For Idx = 1 To NBscans
            If BScans(Idx).Valid Then
                CheckProcessOk = CheckProcessOk And BScans(Idx).CheckDetection(CurrentX) And BScans(Idx).EnabledProcessing
            End If
        Next
        CheckProcess = CheckProcessOk
    End Function

    ''' <summary>
    ''' True when every valid channel has advanced its own CurrentX at least as far as the array's
    ''' CurrentX.
    ''' </summary>
    Function CheckStore() As Boolean
        Static CheckStoreOk As Boolean
        Static Idx As Integer
        CheckStoreOk = True
        For Idx = 1 To NBscans
            If BScans(Idx).Valid Then
                CheckStoreOk = CheckStoreOk And (BScans(Idx).CurrentX >= CurrentX)
            End If
        Next
        CheckStore = CheckStoreOk
    End Function

    ''' <summary>
    ''' Combines the migrate data of all channels into each channel's MigratedData, then scales it,
    ''' clips it and clears it below the maximum depth.
    ''' </summary>
    Sub MigrationT(ByVal Enabled As Boolean)
        Dim StartingIndex As Integer
        Dim i As Integer
        Dim k As Integer
        Dim Value As Single = 1

        If Enabled Then
            IdSample1 = 1
            ' Sample index of the maximum depth, capped at CampY, e.g. MaxDepth 2.0 and YCell 0.01
            ' give 200.
            IdSample2 = BScans(1).ProcessSettings.MaxDepth / BScans(1).YCell
            IdSample2 = Math.Min(IdSample2, BScans(1).CampY)
            For k = 1 To NBscans
                ' Each channel fills its own CampY-long block of Mat, e.g. channel 3 starts at 2 *
                ' CampY.
                StartingIndex = (k - 1) * CampY
                If BScans(k).Valid Then
                    MySweeps(k).Data_GetArray(MyVar.DataType_MigrateData, StartingIndex, Mat)
                End If
            Next
            For k = 1 To NBscans
                If BScans(k).Valid Then
                    ' The channel's own Y offset and the first channel's Y offset are passed
                    ' together with the whole Mat.
                    MigrationTDAll(NBscans, CampY, IdSample1, CampY, YOffset(k), YOffset(1), Mat(1), MySweeps(k).MigratedData(1))

                    ' Scales by 1 over the square root of the channel count, e.g. four channels
                    ' give 0.5.
                    Value = CSng(1 / Math.Sqrt(Math.Max(NBscans, 1)))

                    CopyArray(CampY, Value, MySweeps(k).MigratedData(1), MySweeps(k).MigratedData(1))

                    ' Values down to the maximum depth are clipped to the range from -9.9 to 9.9.
                    For i = 1 To IdSample2
                        If MySweeps(k).MigratedData(i) > 9.9 Then
                            MySweeps(k).MigratedData(i) = 9.9
                        ElseIf MySweeps(k).MigratedData(i) < -9.9 Then
                            MySweeps(k).MigratedData(i) = -9.9
                        End If
                    Next

                    ' Samples from the maximum depth to the end are set to zero.
                    For i = IdSample2 To CampY
                        MySweeps(k).MigratedData(i) = 0
                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Starts each channel's MigratedData from its own standard-processed data, folds in every
    ''' other channel by MigrationTDStep using their absolute Y distance, then divides by the
    ''' channel count.
    ''' </summary>
    Sub MigrationT_Step(ByVal Enabled As Boolean)
        Static InitializeArray As Boolean = True
        Dim Coeff As Single
        Dim ForcedCoeff As Single
        Dim StepYoffset As Single
        Dim StartingIndex As Integer
        Dim i As Integer
        Dim j As Integer

        ' Floating division, e.g. three channels give about 0.333.
        ForcedCoeff = 1 / NBscans
        If Enabled Then

            IdSample1 = 1
            IdSample2 = BScans(1).ProcessSettings.MaxDepth / BScans(1).YCell

            For j = 1 To NBscans
                CopyArray(CampY, 1, MySweeps(j).StndProcessedData(1), MySweeps(j).MigratedData(1))
                For i = 1 To NBscans
                    If j <> i Then
                        StepYoffset = Math.Abs(YOffset(j) - YOffset(i))
                        MigrationTDStep(CampY, IdSample1, IdSample2, StepYoffset, MySweeps(i).StndProcessedData(1), MySweeps(j).MigratedData(1))
                    End If
                Next
            Next

            For j = 1 To NBscans
                CopyArray(CampY, ForcedCoeff, MySweeps(j).MigratedData(1), MySweeps(j).MigratedData(1))
            Next

        End If
    End Sub

    ''' <summary>
    ''' Removes the background from each valid channel's migrate data, using an average that the
    ''' sweeps of all valid channels build in MeanValue.
    ''' </summary>
    Private Sub ClearT(ByVal Enabled As Boolean)
        Static IdSweep As Integer = 0
        Dim i As Integer
        Dim j As Integer
        If Enabled Then
            ' IdSweep is set back to 0 at the end of each call, so the mean is rebuilt on every
            ' enabled call.
            If IdSweep = 0 Then
                For i = 1 To CampY
                    MeanValue(i) = 0
                Next
                For i = 1 To NBscans
                    If BScans(i).Valid Then
                        ' The channel number is passed along with the shared MeanValue, which
                        ' starts from zeros.
                        MySweeps(i).Data_GetAverageArray(MyVar.DataType_MigrateData, i, MeanValue)
                    End If
                Next
            End If
            For j = 1 To NBscans
                If BScans(j).Valid Then
                    MySweeps(j).Process_BackGroundRemoval(MyVar.DataType_MigrateData, MeanValue, True)
                End If
            Next
            IdSweep += 1
            If IdSweep >= 1 Then
                IdSweep = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds one STC curve from the mean power of all valid channels and applies it to each
    ''' channel's migrate data.
    ''' </summary>
    Private Sub StcSmoothT(ByVal Enabled As Boolean)
        Static IdSweep_stc As Integer = 0
        Static IdSmplToErase_stc As Integer
        Dim NwindLenT_STC As Integer
        Dim i As Integer
        ' Sample count for the curve, 20 samples short of the maximum depth, e.g. 200 - 20 = 180;
        ' it is worked out only while it is still 0.
        If IdSmplToErase_stc = 0 Then
            IdSmplToErase_stc = BScans(1).ProcessSettings.MaxDepth / BScans(1).YCell - 20
        End If
        If Enabled Then
            Dim StartingIndex2 As Integer
            Dim IdSample1 As Integer
            If IdSweep_stc = 0 Then
                For i = 1 To CampY
                    MeanPower(i) = 0
                    STC(i) = 0
                Next
                ' Each valid channel's migrate data is copied into Value and merged into
                ' MeanPower, with the channel number as the step.
                For i = 1 To NBscans
                    If BScans(i).Valid Then
                        MySweeps(i).Data_GetArray(MyVar.DataType_MigrateData, 0, Value)
                        MeanPowerArray(i, CampY, Value(1), MeanPower(1))
                    End If
                Next

                StcSmoothCoeff(IdSmplToErase_stc, 1, MeanPower(1), STC(1)) 'il mean power viene recuperato da almeno 2 processi in quel caso aggiornare array della media
                IdSample2 = BScans(1).ProcessSettings.MaxDepth / BScans(1).YCell
                ' From the maximum-depth sample onward each coefficient copies the previous one,
                ' so the curve stays flat below that depth.
                For i = IdSample2 To CampY
                    STC(i) = STC(i - 1)
                Next
            End If
            For i = 1 To NBscans
                If BScans(i).Valid Then
                    MySweeps(i).Process_DynamicCompensation(MyVar.DataType_MigrateData, STC, True)
                End If
            Next
            ' As in ClearT, the counter goes back to 0, so the curve is rebuilt on every enabled
            ' call.
            IdSweep_stc += 1
            If IdSweep_stc >= 1 Then
                IdSweep_stc = 0
            End If

        End If
    End Sub

    Private Sub DetectionPhase()
        If Polarization = "VV" Then
            DetectionPhaseVV()
        Else
            DetectionPhaseVV()
        End If
    End Sub

    Private Sub DetectionPhaseHH()
        Static CampForLayer As Integer
        Static ThresholdHH(32) As Single
        Static ThresholdFactor(32) As Single
        Dim MySweep As ACQ_Sweep
        Dim i As Integer
        Dim k As Integer

        Dim NumCampionatura As Integer
        Dim CurrentXToCheck As Single
        Dim LastX As Integer
        Dim X As Single

        Dim XToCheck As Single
        If CampForLayer = 0 Then
            CampForLayer = BScans(1).ProcessSettings.MaxDepth / MyVar.NumLayersForDetection(BScans(1).IdChannel) / BScans(1).YCell

            For i = 1 To MyVar.NumLayersForDetection(BScans(1).IdChannel)
                ThresholdFactor(i) = 10 ^ (BScans(1).ProcessSettings.DetectionThreshold_dB / 10)  'valore da settare come costante di inizializzazione
            Next
        End If
        If CurrentX > 6 Then
            For i = 1 To MyVar.NumLayersForDetection(BScans(1).IdChannel)
                ThresholdHH(i) = 0
            Next
            LastX = 0
            XToCheck = CurrentX - 6
            CurrentXToCheck = XToCheck + 3 - 0.2F
            For k = 0 To 1
                XToCheck += k * 3.2F ' serve per il doppio passaggio 
                CurrentXToCheck += k * 3.2F
                For X = XToCheck To CurrentXToCheck Step BScans(1).XCell
                    For i = 1 To NBscans
                        LastX = LastX + 1
                        BScans(i).GetMySweepAtX(X, MySweep)

                        MaxForLayers(MyVar.NumLayersForDetection(BScans(1).IdChannel), CampForLayer, MySweep.MigratedData(1), MySweep.MaxForLayer(1))
                        For NumCampionatura = 1 To MyVar.NumLayersForDetection(BScans(1).IdChannel)
                            ThresholdHH(NumCampionatura) = ThresholdHH(NumCampionatura) + MySweep.MaxForLayer(NumCampionatura)
                        Next

                    Next
                Next
            Next

            For NumCampionatura = 1 To MyVar.NumLayersForDetection(BScans(1).IdChannel)
                ThresholdHH(NumCampionatura) = ThresholdHH(NumCampionatura) / LastX * ThresholdFactor(NumCampionatura)
            Next

            XToCheck = CurrentX - 3
            For i = 1 To NBscans
                BScans(i).GetMySweepAtX(XToCheck, MySweep)
                MySweep.SamplesForLayer = CampForLayer
                For NumCampionatura = 1 To MyVar.NumLayersForDetection(BScans(1).IdChannel)
                    MySweep.DetectionLayer(NumCampionatura) = MySweep.MaxForLayer(NumCampionatura)
                Next
                ApplyThreshold(MyVar.NumLayersForDetection(BScans(i).IdChannel), ThresholdHH(1), MySweep.DetectionLayer(1))
                MySweep.StoreData(MyVar.DetectionData, MyScan.MySwath)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Finds the per-layer maxima of each channel's migrated sweep, builds thresholds from a run of
    ''' early sweeps, and after that marks layers above the thresholds before storing the detection
    ''' data.
    ''' </summary>
    Private Sub DetectionPhaseVV()
        Dim i As Integer
        Dim j As Integer
        Dim MySweep As ACQ_Sweep
        Dim BufTemp() As Single
        ReDim BufTemp(CampY)
        Static Threshold(32) As Single
        Static FlagThreshold As Boolean = False
        Static NwindLen As Integer
        Static CampExtimate As Integer
        Static CampForLayer As Integer

        ' Samples per layer, worked out once, e.g. 200 samples over 8 layers give 25.
        If CampForLayer = 0 Then
            CampForLayer = BScans(1).ProcessSettings.MaxDepth / MyVar.NumLayersForDetection(BScans(1).IdChannel) / BScans(1).YCell
        End If
        For i = 1 To NBscans
            MySweeps(i).SamplesForLayer = CampForLayer
            For j = 1 To CampY
                ' The first 10 samples are zeroed so they never become a layer maximum.
                If j <= 10 Then
                    BufTemp(j) = 0
                Else
                    BufTemp(j) = MySweeps(i).MigratedData(j)
                End If
            Next

            MaxForLayers(MyVar.NumLayersForDetection(BScans(1).IdChannel), CampForLayer, BufTemp(1), MySweeps(i).MaxForLayer(1))

            ' NwindLen counts calls, going up once per call on the last channel, while
            ' CampExtimate counts channel sweeps.
            If i = NBscans Then
                NwindLen = NwindLen + 1
            End If
            ' While estimating, each layer's maxima are summed over every channel and call, and
            ' the sweeps are stored without thresholding.
            If Not (FlagThreshold) Then
                For j = 1 To MyVar.NumLayersForDetection(BScans(1).IdChannel)
                    If j = 1 Then
                        CampExtimate = CampExtimate + 1
                    End If
                    Threshold(j) = Threshold(j) + MySweeps(i).MaxForLayer(j)
                Next
                ' After ExtimateThresholdCamp calls each threshold is the mean maximum times
                ' 10^(dB / 10), e.g. 6 dB gives about 3.98 times the mean; the thresholds then
                ' stay fixed.
                If NwindLen = BScans(NBscans).ProcessSettings.ExtimateThresholdCamp Then
                    For j = 1 To MyVar.NumLayersForDetection(BScans(1).IdChannel)
                        Threshold(j) = (Threshold(j) / CampExtimate * 10 ^ (BScans(1).ProcessSettings.DetectionThreshold_dB / 10))
                    Next
                    FlagThreshold = True
                End If
                MySweeps(i).StoreData(MyVar.DetectionData, MyScan.MySwath)
            Else
                ' From then on the detection layers start as the layer maxima and ApplyThreshold
                ' is given the layer count and the fixed thresholds.
                MySweeps(i).SamplesForLayer = CampForLayer
                For j = 1 To MyVar.NumLayersForDetection(BScans(1).IdChannel)
                    MySweeps(i).DetectionLayer(j) = MySweeps(i).MaxForLayer(j)
                Next

                ApplyThreshold(MyVar.NumLayersForDetection(BScans(1).IdChannel), Threshold(1), MySweeps(i).DetectionLayer(1))
                MySweeps(i).StoreData(MyVar.DetectionData, MyScan.MySwath)

            End If

        Next i
    End Sub

End Class
