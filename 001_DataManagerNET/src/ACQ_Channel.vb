''' <summary>
''' Keeps one channel's radar sweeps in a fixed-size ring buffer and runs the per-sweep processing
''' chain as the data arrives. ACQ_AddSweep turns wheel-encoder counts into a distance and emits
''' sweeps spaced XCell apart. Each sweep is stored through AddSweep and passed to
''' ACQ_Process_OneVision, which calibrates once (ACQ_ExtimateParameters_OneVision or values from
''' ACQ_StoreModule) and then applies the FIR filter, shift-up, background removal, STC, migration,
''' ClearX and STC2. These steps share the MeanSweep/MeanPower/STC arrays and the counters CampX,
''' CampCalibration and CampStc2. Init must run before InitMemory, and SetTrajectoryManager must run
''' before any sweep is added. The remaining methods read the stored data back by sweep number, X,
''' time or depth.
''' </summary>
Friend Class ACQ_Channel

#Region "Const"
    ''' <summary>
    ''' Number of calls ACQ_ExtimateParameters_OneVision counts before it computes a calibration;
    ''' once CampCalibration is past this, the routine returns at once.
    ''' </summary>
    Const Calibration_Lenght As Integer = 2
#End Region
#Region "Public"

    ''' <summary>
    ''' Set by ACQ_AddSweep: true when the last call emitted at least one sweep.
    ''' </summary>
    Public DataAcquiring As Boolean = True
    ''' <summary>
    ''' Cleared when DiagnosticTest returns a positive code; GetData and GetLayer then return -1
    ''' until Init sets it again.
    ''' </summary>
    Public Valid As Boolean = True

    'Attribute for DATatoHD3 Import
    Public Status As Integer = 0
    Public IdDAD As Integer = 0
    ''' <summary>
    ''' Channel 1 is the only channel that updates the scan's direction and new-sweep flags in
    ''' ACQ_AddSweep.
    ''' </summary>
    Public IdChannel As Integer = 0
    Public Freq_MHz As Integer = 600
    Public Polarization As String = "HH"
    ''' <summary>
    ''' Count of sweeps acquired so far. It keeps growing past StoredSWeeps, and its ring slot is
    ''' ((CampX - 1) Mod StoredSWeeps) + 1.
    ''' </summary>
    Public CampX As Integer
    ''' <summary>
    ''' Samples per sweep. Every per-sample array is sized CampY + 1 and used from index 1.
    ''' </summary>
    Public CampY As Integer = 512
    ''' <summary>
    ''' Time window of one sweep; with the defaults, Init gives YTimeCell = 60 / 512 ns, about 0.117
    ''' ns per sample.
    ''' </summary>
    Public Range_ns As Single = 60
    Public PropVel As Single = MyVar.StandardPropVel
    ''' <summary>
    ''' Spacing along X between consecutive emitted sweeps, in the same units as WheelStep
    ''' distances.
    ''' </summary>
    Public XCell As Single
    Public IdTX As Integer
    Public IdAntennaTx As Integer
    Public IdRX As Integer
    Public IdAntennaRX As Integer
    Public XTx As Single = 0
    Public YTx As Single = 0
    Public XRx As Single = 0
    Public YRx As Single = 0
    Public Directory As String
    Public Direction As String = "L"
    Public CurrentTimeStamp As Double = 0

    ''' <summary>
    ''' Distance per wheel-encoder count; ACQ_AddSweep multiplies the unwrapped count by it.
    ''' </summary>
    Public WheelStep As Single = 0.02
    ''' <summary>
    ''' Modulus at which the wheel counter wraps. A jump larger than half of it between calls is
    ''' treated as a wrap.
    ''' </summary>
    Public MaxCountForWheelStep As Integer = 65536
    ''' <summary>
    ''' Depth per sample, set in Init as YTimeCell * PropVel / 2, the half accounting for the
    ''' two-way travel time.
    ''' </summary>
    Public YCell As Single
    ''' <summary>
    ''' X of the first sweep; sweep n sits at XOffset + (n - 1) * XCell.
    ''' </summary>
    Public XOffset As Single
    Public YOffset As Single
    ''' <summary>
    ''' Distance between transmitter and receiver, computed in Init from XTx/YTx/XRx/YRx.
    ''' </summary>
    Public DBistatic As Single
    ''' <summary>
    ''' Seconds per sample.
    ''' </summary>
    Public YTimeCell As Single

    Public Name As String
    ''' <summary>
    ''' X of the last emitted sweep. The sentinel -10000000 means nothing has been emitted yet, and
    ''' code tests it with &lt; -1000000.
    ''' </summary>
    Public CurrentX As Single
    ''' <summary>
    ''' Latest wheel-derived distance. Channel 1 compares it with the new distance to decide the
    ''' scan direction.
    ''' </summary>
    Public RealTimeX As Single
    ''' <summary>
    ''' X of the first sweep that went through processing; it stays at the sentinel until then.
    ''' </summary>
    Public XMinForDetection As Single
    ''' <summary>
    ''' X of the newest processed sweep; CheckDetection accepts positions up to it.
    ''' </summary>
    Public XMaxForDetection As Single 'Used for Line acquisition

    Public FullProcessed As Boolean
    Private XMax As Single 'Used for Line acquisition
#End Region
#Region "Private"

    'Misure
    Private AD_Offset As Single
    ''' <summary>
    ''' Time offset of the first sample kept after the shift, (IndexYOffset - 1) * YTimeCell; it is
    ''' stored with the calibration.
    ''' </summary>
    Private TSoilSample As Single
    Public ProcessSettings As New ProcessSettings
    Private IdScan As Integer
    Private LastSavedSweep As Integer = 0
    ''' <summary>
    ''' Capacity of the ring buffer set by InitMemory; sweeps older than this many are overwritten.
    ''' </summary>
    Public StoredSWeeps As Integer = 0
    ''' <summary>
    ''' Ring buffer with slots 1..StoredSWeeps; slot 0 is not used.
    ''' </summary>
    Public MySweeps() As ACQ_Sweep
    ''' <summary>
    ''' Scratch reference reassigned by GetMySweeps calls in migration, ClearX and diagnostics.
    ''' </summary>
    Private Sweep As ACQ_Sweep
    ''' <summary>
    ''' Cursor on the current sweep. Processing and queries move it, so GetTimeStamp and
    ''' ACQ_GetLastSweep report whichever sweep was selected last.
    ''' </summary>
    Private SelectedSweep As ACQ_Sweep
    Private MigrCounter As Integer
    Private StcCounter As Integer
    ''' <summary>
    ''' Accumulator for the migrated trace of one sweep before it is scaled into MigratedData.
    ''' </summary>
    Private MigrSweep() As Single
    ''' <summary>
    ''' Scratch copy of one sweep's samples, handed to the native kernels.
    ''' </summary>
    Private Value() As Single
    Private IdSWeep1 As Integer
    Private IdSweep2 As Integer
    ''' <summary>
    ''' Ring slots that GetData found inside the X window. Its size is StoredSWeeps + 1, enough for
    ''' every slot.
    ''' </summary>
    Private IndexSweeps() As Integer
    Private LastCampX As Integer
    Private MaxAcqSweep As Integer
    ''' <summary>
    ''' First sample kept by the shift-up step. Zero means not yet found, and only then does
    ''' calibration call ZeroCross.
    ''' </summary>
    Private IndexYOffset As Integer
    ''' <summary>
    ''' Supplies NMarkers, which AddSweep stamps on each new sweep as its marker id.
    ''' </summary>
    Private MyTrajectoryManager As TrajectoryManager
    ''' <summary>
    ''' Phase counter for STC2: 0 and 1 are warm-up, 2 computes the first gain, and 3 or more means
    ''' running updates.
    ''' </summary>
    Private CampStc2 As Integer = 0
    ''' <summary>
    ''' Sweeps between updates of the running calibration, the ClearX background and STC2.
    ''' </summary>
    Private Const UpdateRate As Integer = 10
    ''' <summary>
    ''' Background trace for processed data, averaged across sweeps and subtracted by
    ''' Process_BackGroundRemoval.
    ''' </summary>
    Private MeanSweep() As Single
    ''' <summary>
    ''' ClearX background built from migrated data in ComputeClearX2D.
    ''' </summary>
    Private MeanSweep2() As Single
    ''' <summary>
    ''' Gain curve for STC1 on processed data.
    ''' </summary>
    Private STC() As Single
    ''' <summary>
    ''' Gain curve for STC2 on migrated data.
    ''' </summary>
    Private STC2() As Single
    ''' <summary>
    ''' Per-sample mean power feeding the STC1 coefficients; it is converted with 10^(x/10) before
    ''' each running update.
    ''' </summary>
    Private MeanPower() As Single
    ''' <summary>
    ''' Per-sample mean power feeding the STC2 coefficients, updated the same way as MeanPower.
    ''' </summary>
    Private MeanPower2() As Single


    ''' <summary>
    ''' Counts calibration calls and also serves as the averaging count for running background and
    ''' STC1 updates. Values below 1 make ACQ_AddSweep write zero placeholder rows.
    ''' </summary>
    Private CampCalibration As Integer = 0
    Private EnabledMonitoring As Boolean
    ''' <summary>
    ''' Scan shared by all channels; it holds the direction flags and the swath that receives stored
    ''' sweeps.
    ''' </summary>
    Private MyScan As ACQ_Scan
    ''' <summary>
    ''' When false, ACQ_AddSweep still advances X but neither stores nor processes sweeps.
    ''' </summary>
    Public EnabledAcq As Boolean = True
    ''' <summary>
    ''' Gates the per-sweep processing chain; it is set once a calibration is available.
    ''' </summary>
    Public EnabledProcessing As Boolean = False
    ''' <summary>
    ''' When true, raw sweeps are not written to the swath.
    ''' </summary>
    Public ReViewPhase As Boolean = False
    Public Processed As Boolean = False
#End Region
#Region "Dll"
    Private Declare Sub SetName Lib "GredDXIF6.DLL" (ByRef FileName As String, ByVal LenFileName As Integer)
    Private Declare Sub WriteFileDT Lib "GredDXIF6.DLL" (ByRef CampX As Integer, ByRef CampY As Integer, ByRef XTx As Single, ByRef YTx As Single, ByRef XRx As Single, ByRef YRx As Single, ByRef FreqTx As Single, ByRef AlphaTx As Single, ByRef AlphaRx As Single, ByRef TCoord As Single, ByRef LCoord As Single, ByRef XOffset As Single, _
        ByRef TSoilSample As Single, ByRef IdSwat As Integer, ByRef IdScan As Integer, ByRef IdChannel As Integer, ByRef PropVel As Single, ByRef XCell As Single, ByRef YTimeCell As Single, ByRef AD_Offset As Single, ByRef Value As Single)

    ''' <summary>
    ''' Arrays are passed to the native routines as their element 1 by reference, so the kernels
    ''' receive the address of the first used sample.
    ''' </summary>
    Private Declare Sub ZeroCross Lib "GredProcesKernelF6.DLL" (ByRef IndexYOffset As Integer, ByRef LenArray As Integer, ByRef Value As Single)
    Private Declare Function IdStartTime Lib "GredProcesKernelF6.DLL" (ByRef CampX As Integer, ByRef CampY As Integer, ByRef Mat As Single) As Integer

    'Process
    Private Declare Sub BCKGRemoval Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef Value As Single, ByRef Mean_Value As Single)
    Private Declare Sub ClearArray Lib "GredProcesKernelF6.DLL" (ByRef CampX As Integer, ByRef CampWND As Integer, ByRef ArrayValue As Single)
    Private Declare Sub FilterFir Lib "GredProcesKernelF6.DLL" (ByRef Cell As Single, ByRef FreqMin As Single, ByRef FreqMax As Single, ByRef LenArray As Integer, ByRef Value As Single)
    Private Declare Sub StcLinMat Lib "GredProcesKernelF6.DLL" (ByRef CampX As Integer, ByRef CampY As Integer, ByRef IndexYOffset As Integer, ByRef YCell As Single, ByRef Mat As Single)
    Private Declare Sub StcSmoothMat Lib "GredProcesKernelF6.DLL" (ByRef XStcStep As Single, ByRef XOffset As Single, ByRef XMax As Single, ByRef XCell As Single, ByRef CampX As Integer, ByRef CampY As Integer, ByRef IndexYOffset As Integer, ByRef Mat As Single)
    Private Declare Sub MeanPowerArray Lib "GredProcesKernelF6.DLL" (ByRef nStep As Integer, ByRef LenArray As Integer, ByRef Value As Single, ByRef Meanvalue As Single)
    Private Declare Sub SmoothArray Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef IndexYOffset As Integer, ByRef JStar As Integer, ByRef JEnd As Integer, ByRef N__STC_Y_STEP As Integer, ByRef MeanPower As Single, ByRef STC As Single)
    Private Declare Sub CopyArray Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef Coeff As Single, ByRef Array1 As Single, ByRef Array2 As Single)
    Private Declare Sub StcLinCoeff Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef IndexYOffset As Integer, ByRef Ycell As Single, ByRef MeanPower As Single, ByRef STC As Single)
    Private Declare Sub StcSmoothCoeff Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef IndexYOffset As Integer, ByRef MeanPower As Single, ByRef STC As Single)
    Private Declare Sub LoadFromHD3File Lib "GredProcesKernelF6.DLL" (ByRef CampX As Integer, ByRef CampY As Integer, ByRef Mat As Single)
    Private Declare Function SigmaArray Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef Value As Single) As Single

    Private Declare Sub SetMigrParameters Lib "GredProcesKernelF6_New.DLL" (ByRef HAntenna As Single, ByRef Epsi As Single)

    Private Declare Sub ComputeMask Lib "GredProcesKernelF6.DLL" (ByRef WndWidth As Integer, ByRef IndexYOffset As Integer, ByRef CampY As Integer, ByRef DBistatic As Single, ByRef PropVel As Single, ByRef XCell As Single, ByRef YCell As Single, ByRef YTimeCell As Single, ByRef XTx As Single, ByRef YTx As Single, ByRef XRx As Single, ByRef YRx As Single)
    Private Declare Sub GetMask Lib "GredProcesKernelF6.DLL" (ByRef IdSample As Integer, ByRef Camp As Integer, ByRef Hyp As Integer)
    Private Declare Sub MigrationTD Lib "GredProcesKernelF6.DLL" (ByRef Code As Integer, ByRef IndexYOffset As Integer, ByRef IdSweep As Integer, ByRef CampX As Integer, ByRef CampY As Integer, ByRef LenArray As Integer, ByRef Value As Single, ByRef MigrValue As Single)
    Private Declare Sub MigrationTDStep Lib "GredProcesKernelF6.DLL" (ByRef Camp As Integer, ByRef IdSample1 As Integer, ByRef IdSample2 As Integer, ByRef DX As Single, ByRef Sweep As Single, ByRef MigrSWeep As Single)
#End Region


    ''' <summary>
    ''' Derives the sampling geometry and allocates the per-sample work arrays. Example: Tx at (0,0)
    ''' and Rx at (0.3,0) give DBistatic 0.3; Range_ns 60 and CampY 512 give YTimeCell 1.171875e-10
    ''' s.
    ''' </summary>
    Public Sub Init(ByVal ProjectPath As String, ByRef Scan As ACQ_Scan)
        MyScan = Scan
        Directory = ProjectPath
        DBistatic = Math.Sqrt((XTx - XRx) ^ 2 + (YTx - YRx) ^ 2)
        YTimeCell = Range_ns / CampY * 0.000000001
        YCell = YTimeCell * PropVel / 2
        ' The sentinel tells ACQ_AddSweep that the next call starts a new line.
        CurrentX = -10000000
        XMinForDetection = -10000000

        CampX = 0
        ' Each array gets CampY + 1 elements so samples can be indexed 1..CampY.
        ReDim MeanSweep(CampY)
        ReDim MeanSweep2(CampY)
        ReDim STC(CampY)
        ReDim STC2(CampY)
        ReDim Value(CampY)
        ReDim MeanPower(CampY)
        ReDim MeanPower2(CampY)
        ReDim MigrSweep(CampY)

        StcCounter = 0
        ' Processing starts enabled only if the store module already reports it for this channel;
        ' otherwise it waits for calibration.
        EnabledProcessing = ACQ_StoreModule.EnabledProcessing(IdChannel)
        Valid = True
    End Sub

    ''' <summary>
    ''' Releases all stored sweeps and shrinks the work arrays to one element. Init and InitMemory
    ''' must run again before more sweeps are added. Nothing happens when no sweep was acquired.
    ''' </summary>
    Public Sub ResetData()
        If CampX > 0 Then
            If Not (Sweep Is Nothing) Then Sweep.ResetData()
            If Not (SelectedSweep Is Nothing) Then SelectedSweep.ResetData()
            Dim I As Integer
            For I = 1 To StoredSWeeps
                MySweeps(I).ResetData()
                MySweeps(I) = Nothing
            Next I
            ReDim MySweeps(0)
            ReDim MeanSweep(0)
            ReDim MeanSweep2(0)
            ReDim STC(0)
            ReDim STC2(0)
            ReDim Value(0)
            ReDim MeanPower(0)
            ReDim MeanPower2(0)
            ReDim MigrSweep(0)
            ReDim IndexSweeps(0)
        End If
    End Sub

    ''' <summary>
    ''' Only acts while processing is enabled. Setting CampCalibration to 1 lets the next
    ''' calibration call reach Calibration_Lenght and recompute from recent sweeps, unless
    ''' GetCalibration returns stored values.
    ''' </summary>
    Public Sub ResetCalibration()
        If EnabledProcessing Then
            CampCalibration = 1
            ACQ_StoreModule.ResetCalibration()
            EnabledProcessing = False
        End If
    End Sub

    ''' <summary>
    ''' Allocates the ring buffer. It must follow Init, because each sweep is initialised with
    ''' YTimeCell and CampY.
    ''' </summary>
    Public Sub InitMemory(ByVal NumSweeps As Integer)
        StoredSWeeps = NumSweeps
        ReDim MySweeps(StoredSWeeps)
        ReDim IndexSweeps(StoredSWeeps)
        Dim I As Integer
        For I = 1 To StoredSWeeps
            MySweeps(I) = New ACQ_Sweep
            MySweeps(I).Data_Init(IdChannel, YTimeCell, CampY)
        Next I
    End Sub

    Public Sub SetTrajectoryManager(ByVal TrajectoryManager As TrajectoryManager)
        MyTrajectoryManager = TrajectoryManager
    End Sub

    ''' <summary>
    ''' Restarts the sweep count only; stored sweeps and CurrentX are left as they are.
    ''' </summary>
    Public Sub Reset()
        CampX = 0
    End Sub

    ''' <summary>
    ''' Writes into the ring slot for the current CampX, which the caller must already have
    ''' incremented. Example: StoredSWeeps 1000 and CampX 1001 reuse slot 1.
    ''' </summary>
    Public Sub AddSweep(ByRef ClockCounter As Integer, ByRef TimeStamp As Single, ByRef Code As Integer, ByRef WheelStepCounter As Integer, ByRef Xs As Single, ByRef J2Buffer() As Short)
        Dim Index As Integer = ((CampX - 1) Mod StoredSWeeps) + 1
        MySweeps(Index).Data_NewValue(ClockCounter, TimeStamp, Code, WheelStepCounter, Xs, YOffset, J2Buffer)
        MySweeps(Index).IndexSWeep = CampX
        MySweeps(Index).MaxDepth = ProcessSettings.MaxDepth
        MySweeps(Index).IdMarker = MyTrajectoryManager.NMarkers
        CurrentTimeStamp = TimeStamp
    End Sub

    ''' <summary>
    ''' Copies counters and raw samples from whatever sweep is currently selected. It always returns
    ''' 0, and DataType is not used.
    ''' </summary>
    Public Function ACQ_GetLastSweep(ByVal DataType As Integer, ByRef Code As Integer, ByRef ClockCounter As Integer, ByRef WheelStepCounter As Integer, ByRef J2Buffer() As Short) As Integer
        ACQ_GetLastSweep = 0
        If Not (SelectedSweep Is Nothing) Then
            Code = SelectedSweep.Code
            ClockCounter = SelectedSweep.ClockCounter
            WheelStepCounter = SelectedSweep.WheelCounter
            ' The output buffer is reallocated to CampY + 1 elements, indexed from 1.
            ReDim J2Buffer(CampY)
            For I As Integer = 1 To CampY
                J2Buffer(I) = SelectedSweep.RawData(I)
            Next I
        End If
    End Function


    ''' <summary>
    ''' Reads the timestamp of the selected sweep, not necessarily the newest one.
    ''' </summary>
    Public Function GetTimeStamp() As Double
        GetTimeStamp = 0
        If CampX > 0 Then
            GetTimeStamp = SelectedSweep.TimeStamp
        End If
    End Function


    ''' <summary>
    ''' Rejects requests when nothing is stored or the sweep is in the future. Sweep numbers more
    ''' than StoredSWeeps behind CampX land on slots already reused by newer sweeps. The call also
    ''' moves SelectedSweep.
    ''' </summary>
    Public Function GetSweepValue(ByVal DataType As Integer, ByVal IdSweep As Integer, ByVal IndexOffset As Integer, ByRef Value() As Single) As Boolean
        If CampX = 0 Or (IdSweep > CampX) Then
            GetSweepValue = False
            Exit Function
        End If
        Call GetMySweeps(IdSweep, SelectedSweep)
        SelectedSweep.Data_GetArray(DataType, IndexOffset, Value)
        GetSweepValue = True
    End Function


    ''' <summary>
    ''' Maps a sweep number to its ring slot; for example 1500 with 1000 slots gives slot 500. For
    ''' numbers 0 or below, Sweep is left unchanged.
    ''' </summary>
    Public Sub GetMySweeps(ByVal IdSweep As Integer, ByRef Sweep As ACQ_Sweep)
        If IdSweep <= 0 Then
            Exit Sub
        End If
        Dim Index As Integer = ((IdSweep - 1) Mod StoredSWeeps) + 1
        Sweep = MySweeps(Index)
    End Sub

    ''' <summary>
    ''' Returns a block laid out sweep by sweep from index 1. Example: sweeps 5..7 and samples 1..4
    ''' give 12 values, with Value(1..4) from sweep 5. Other DataType values return zeros.
    ''' </summary>
    Public Sub GetData(ByVal DataType As Integer, ByVal IdSweepMin As Integer, ByVal IdSweepMax As Integer, ByVal IdSampleMin As Integer, ByVal IdSampleMax As Integer, ByRef Value() As Single)
        Dim Camp As Integer = (IdSweepMax - IdSweepMin + 1) * (IdSampleMax - IdSampleMin + 1)
        ReDim Value(Camp)
        Dim IdStoredSweep, IdS As Integer
        Dim I As Integer = 0
        Select Case DataType
            Case MyVar.DataType_ProcessedData
                For IdS = IdSweepMin To IdSweepMax
                    IdStoredSweep = ((IdS - 1) Mod StoredSWeeps) + 1
                    For IdSample As Integer = IdSampleMin To IdSampleMax
                        I += 1
                        Value(I) = MySweeps(IdStoredSweep).StndProcessedData(IdSample)
                    Next
                Next
            Case MyVar.DataType_MigrateData
                For IdS = IdSweepMin To IdSweepMax
                    IdStoredSweep = ((IdS - 1) Mod StoredSWeeps) + 1
                    For IdSample As Integer = IdSampleMin To IdSampleMax
                        I += 1
                        Value(I) = MySweeps(IdStoredSweep).MigratedData(IdSample)
                    Next
                Next
        End Select

    End Sub


    ''' <summary>
    ''' Converts X to the nearest sweep number and clamps it into 1..CampX. Example: XOffset 0,
    ''' XCell 0.05, X 0.12 gives CInt(2.4) + 1 = 3. The function returns False when nothing is
    ''' stored or X is before XOffset.
    ''' </summary>
    Public Function GetMySweepAtX(ByVal X As Single, ByRef Sweep As ACQ_Sweep) As Boolean
        If CampX > 0 Then
            If X < XOffset Then Return False
            Dim IdSweep As Integer = CInt((X - XOffset) / XCell) + 1
            IdSweep = Math.Max(1, IdSweep)
            IdSweep = Math.Min(CampX, IdSweep)

            Dim Index As Integer = ((IdSweep - 1) Mod StoredSWeeps) + 1
            Sweep = MySweeps(Index)
            GetMySweepAtX = True
        End If
    End Function

    ''' <summary>
    ''' Marks sweeps whose timestamp lies in [T1, T2) with Alfa and valid geodata. The Static start
    ''' index persists across calls on this instance, so later windows scan only from the last
    ''' matched sweep onward, which assumes increasing times.
    ''' </summary>
    Public Sub SetAlfa(ByVal T1 As Double, ByVal T2 As Double, ByVal Alfa As Double)
        Static IdSweepSTart As Integer = 1
        Dim I As Integer
        For I = IdSweepSTart To CampX
            Dim IStoredArray As Integer = ((I - 1) Mod StoredSWeeps) + 1
            If (T1 <= MySweeps(IStoredArray).TimeStamp) And (T2 > MySweeps(IStoredArray).TimeStamp) Then
                IdSweepSTart = I
                MySweeps(IStoredArray).Alfa = Alfa
                MySweeps(IStoredArray).GeoDataValid = True
            End If
        Next I
    End Sub

    ''' <summary>
    ''' Counts stored sweeps with X in [XMin, XMax), scanning slots in slot order. On return, XMin
    ''' is the first match's X and XMax the last match's. With no match, XMax becomes the original
    ''' XMin.
    ''' </summary>
    Public Function GetCampXinThisInterval(ByRef XMin As Single, ByRef XMax As Single) As Integer
        GetCampXinThisInterval = 0
        Dim IStoredArray As Integer
        Dim LastCampX As Integer = Math.Min(CampX, StoredSWeeps)
        Dim XM As Single = XMin
        For IStoredArray = 1 To LastCampX
            If (MySweeps(IStoredArray).X >= XMin) And (MySweeps(IStoredArray).X < XMax) Then
                GetCampXinThisInterval = GetCampXinThisInterval + 1
                If GetCampXinThisInterval = 1 Then XMin = MySweeps(IStoredArray).X
                XM = MySweeps(IStoredArray).X
            End If
        Next
        XMax = XM
    End Function

  
    ''' <summary>
    ''' Finds the X range of sweeps timed in [TimeStamp1, TimeStamp2). It returns True once any
    ''' stored sweep is at or after TimeStamp2, meaning the window is complete. With no match, XMin
    ''' stays 1e9 and XMax -1e9.
    ''' </summary>
    Public Function GetInterval(ByVal TimeStamp1 As Double, ByVal TimeStamp2 As Double, ByRef XMin As Single, ByRef XMax As Single) As Boolean
        Dim IStoredArray As Integer
        Dim LastCampX As Integer = Math.Min(CampX, StoredSWeeps)
        XMin = 1000000000.0
        XMax = -XMin
        GetInterval = False
        For IStoredArray = 1 To LastCampX
            If (MySweeps(IStoredArray).TimeStamp >= TimeStamp1) And (MySweeps(IStoredArray).TimeStamp < TimeStamp2) Then
                If MySweeps(IStoredArray).X < XMin Then XMin = MySweeps(IStoredArray).X
                If MySweeps(IStoredArray).X > XMax Then XMax = MySweeps(IStoredArray).X
            End If
            If MySweeps(IStoredArray).TimeStamp >= TimeStamp2 Then GetInterval = True
        Next
    End Function

    ''' <summary>
    ''' Fills TimeStamp(1..Camp) with matching times in slot order. The caller must size the array;
    ''' matches beyond Camp are dropped, and Camp itself is not updated.
    ''' </summary>
    Public Sub GetTimeStamp(ByVal TimeStamp1 As Double, ByVal TimeStamp2 As Double, ByRef Camp As Integer, ByRef TimeStamp() As Double)
        Dim IStoredArray, I As Integer
        Dim LastCampX As Integer = Math.Min(CampX, StoredSWeeps)
        I = 0
        For IStoredArray = 1 To LastCampX
            If (MySweeps(IStoredArray).TimeStamp >= TimeStamp1) And (MySweeps(IStoredArray).TimeStamp < TimeStamp2) Then
                I += 1
                If I <= Camp Then
                    TimeStamp(I) = MySweeps(IStoredArray).TimeStamp
                End If
            End If
        Next

    End Sub

    Public Sub GetCoordsFromMarkers(ByVal XMin As Single, ByVal XMax As Single, ByVal Camp As Integer, ByRef IdMarker() As Integer, ByRef RangeFromMarker() As Single)
        Dim I As Integer
        Dim X As Single
        ' Both outputs are reallocated to Camp + 1 zeroed elements.
        ReDim IdMarker(Camp)
        ReDim RangeFromMarker(Camp)

        For I = 1 To Camp
            X = XMin + (I - 1) * XCell
            Call GetMySweepAtX(X, Sweep)

        Next
    End Sub

 
    ''' <summary>
    ''' IndexSweep is used directly as a ring slot, not converted from a sweep number.
    ''' </summary>
    Public Sub SetUTM(ByVal IndexSweep As Integer, ByVal Xutm As Double, ByVal Yutm As Double)
        MySweeps(IndexSweep).XUtm = Xutm
        MySweeps(IndexSweep).YUtm = Yutm
        MySweeps(IndexSweep).GeoDataValid = True
    End Sub

    ''' <summary>
    ''' Extracts a depth window for all stored sweeps near [XMin, XMax], widened by half a cell.
    ''' Example: XCell 0.05 accepts X in [0.975, 2.025) for 1.0..2.0. Output is sweep-major, in slot
    ''' order. Only SynthType 0 fills data; otherwise Camp_X stays 0 and XMax becomes XMin.
    ''' </summary>
    Public Function GetData(ByVal SynthType As Integer, ByVal DataType As Integer, ByRef XMin As Single, ByRef XMax As Single, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef Camp_X As Integer, ByRef CampDepth As Integer, ByVal IndexOffset As Integer, ByRef Depth() As Single, ByRef Value() As Single) As Integer
        If Valid = False Then
            Return -1
        End If
        GetData = 0
        Camp_X = 0
        Dim X1 As Single = 1000000000.0
        Dim X2 As Single = -X1
        If SynthType = 0 Then
            Dim LastCampX As Integer = Math.Min(CampX, StoredSWeeps)
            For IdStoredSweep = 1 To LastCampX
                If (MySweeps(IdStoredSweep).X >= (XMin - XCell / 2)) And (MySweeps(IdStoredSweep).X < (XMax + XCell / 2)) Then
                    Camp_X += 1
                    If MySweeps(IdStoredSweep).X > X2 Then X2 = MySweeps(IdStoredSweep).X
                    If MySweeps(IdStoredSweep).X < X1 Then X1 = MySweeps(IdStoredSweep).X
                    IndexSweeps(Camp_X) = IdStoredSweep
                End If
            Next

            Dim Z1 As Single = Math.Max(0, DepthMin)
            ' Depths are clamped to the sampled range. With YCell 0.01, DepthMin 0.1 maps to
            ' IndexZ1 = CInt(11) = 11.
            Dim Z2 As Single = Math.Min(CampY * YCell, DepthMax)
            Dim IndexZ1 As Integer = CInt(Z1 / YCell + 1)
            Dim IndexZ2 As Integer = CInt(Z2 / YCell + 1)
            CampDepth = IndexZ2 - IndexZ1 + 1
            ReDim Depth(CampDepth)
            ReDim Value(Camp_X * CampDepth)

            ' Depth(k) is the depth of row k, starting at Z1 in YCell steps.
            For IdStoredSweep = 1 To CampDepth
                Depth(IdStoredSweep) = Z1 + (IdStoredSweep - 1) * YCell
            Next

            Dim CampV As Integer = 0
            For IdStoredSweep = 1 To Camp_X
                For Idz = IndexZ1 To IndexZ2
                    CampV += 1
                    Value(CampV) = MySweeps(IndexSweeps(IdStoredSweep)).Data_GetValue(DataType, Idz)
                Next
            Next
        End If
        ' XMin and XMax are narrowed to the X values actually found.
        If Camp_X > 0 Then
            XMin = X1
            XMax = X2
        Else
            XMax = XMin
        End If
    End Function


    ''' <summary>
    ''' Builds one value per XCell step starting at XMin. Value is not reallocated, so it must hold
    ''' Camp_X + IndexOffset + 1 entries.
    ''' </summary>
    Public Function GetLayer(ByVal SynthType As Integer, ByVal DataType As Integer, ByVal XMin As Single, ByVal XMax As Single, ByVal DepthMin As Single, ByVal DepthMax As Single, ByVal Camp_X As Integer, ByVal IndexOffset As Integer, ByRef Value() As Single) As Integer
        If Valid = False Then
            Return -1
        End If
        GetLayer = 0
        Dim X As Single
        Dim IndexDepth As Integer
        Dim Sweep As ACQ_Sweep = Nothing
        ' The single-sample case reads the middle of the depth band. Example: DepthMin 0.2,
        ' DepthMax 0.4 and YCell 0.01 give sample CInt(31) = 31.
        IndexDepth = CInt((DepthMin + DepthMax) / 2 / YCell + 1)
        For IdSweep = 1 To Camp_X
            X = XMin + (IdSweep - 1) * XCell
            If GetMySweepAtX(X, Sweep) Then
                Select Case SynthType
                    ' Case 0 reads one sample, case 1 the band maximum and case 2 the band mean.
                    ' Other SynthType values leave the entry untouched.
                    Case 0
                        Value(IdSweep + IndexOffset) = Sweep.Data_GetValue(DataType, IndexDepth)
                    Case 1
                        Value(IdSweep + IndexOffset) = Sweep.Data_GetValueMax(DataType, DepthMin, DepthMax)
                    Case 2
                        Value(IdSweep + IndexOffset) = Sweep.Data_GetValueMean(DataType, DepthMin, DepthMax)
                End Select
            Else
                ' Positions with no sweep, such as X before XOffset, get the null marker.
                Value(IdSweep + IndexOffset) = MyVar.NullValue
            End If
        Next IdSweep
    End Function

    ''' <summary>
    ''' Reprocesses all CampX sweeps in one batch, choosing the step by a case-insensitive prefix of
    ''' Command.
    ''' </summary>
    Public Sub ProcessLine(ByVal Command As String)
        'Private primitive command
        'FILTER_FIR_Y Apply FIR along Y  in the range FREQ_MIN,FREQ_MAX
        'SOIL_SAMPLE  
        'CLEAR_X
        'STC_LIN
        Dim IdSweep As Integer
        If UCase(Mid(Command, 1, 12)) = "FILTER_FIR_Y" Then
            ' The range follows the command in Hz, e.g. "FILTER_FIR_Y 100000000,1500000000".
            Dim FreqMin, FreqMax As Single
            ' Text after the 12-character keyword is split on the comma, and Val skips leading
            ' spaces. Input without a comma makes Range(1) throw an index exception.
            Dim Range() As String = Split(Mid(Command, 13), ",")
            FreqMin = Val(Range(0)) : FreqMax = Val(Range(1))
            For IdSweep = 1 To CampX
                MySweeps(IdSweep).Process_Init(MyVar.DataType_ProcessedData)
                MySweeps(IdSweep).Process_FIR(FreqMin, FreqMax, True)
            Next IdSweep


        ElseIf UCase(Mid(Command, 1, 11)) = "SOIL_SAMPLE" Then
            ' The mean trace is cleared and then averaged over all sweeps. Each call passes the
            ' sweep number as the running count.
            For IdSweep = 1 To CampY
                MeanSweep(IdSweep) = 0
            Next IdSweep

            For IdSweep = 1 To CampX
                MySweeps(IdSweep).Data_GetAverageArray(MyVar.DataType_ProcessedData, IdSweep, MeanSweep)
            Next
            ' ZeroCross sets IndexYOffset from the mean trace. The mean is then moved up so that
            ' sample IndexYOffset becomes sample 1; for example, offset 20 moves MeanSweep(20) to
            ' MeanSweep(1).
            ZeroCross(IndexYOffset, CampY, MeanSweep(1))
            For IdSweep = IndexYOffset To CampY
                MeanSweep(IdSweep - IndexYOffset + 1) = MeanSweep(IdSweep)
            Next
            For IdSweep = 1 To CampX
                MySweeps(IdSweep).Process_ShiftUp(IndexYOffset, True)
            Next
        ElseIf UCase(Mid(Command, 1, 7)) = "CLEAR_X" Then
            For IdSweep = 1 To CampY
                MeanSweep(IdSweep) = 0
            Next IdSweep
            For IdSweep = 1 To CampX
                MySweeps(IdSweep).Data_GetAverageArray(MyVar.DataType_ProcessedData, IdSweep, MeanSweep)
            Next
            For IdSweep = 1 To CampX
                MySweeps(IdSweep).Process_BackGroundRemoval(MyVar.DataType_ProcessedData, MeanSweep, True)
            Next
        ElseIf UCase(Mid(Command, 1, 7)) = "STC_LIN" Then
            ' One gain curve is computed from all sweeps and applied to each sweep.
            ComputeSTCLin(1, CampX, STC)
            For IdSweep = 1 To CampX
                MySweeps(IdSweep).Process_DynamicCompensation(MyVar.DataType_ProcessedData, STC, True)
            Next
        ElseIf UCase(Mid(Command, 1, 10)) = "STC_SMOOTH" Then
            ComputeSTCSmooth(1, CampX, STC)
            For IdSweep = 1 To CampX
                MySweeps(IdSweep).Process_DynamicCompensation(MyVar.DataType_ProcessedData, STC, True)
            Next
        ElseIf UCase(Mid(Command, 1, 12)) = "MIGRATION_TD" Then
            ' The mask is built with fixed window, cell and zero antenna-geometry arguments, not
            ' the channel's own geometry.
            ComputeMask(256, 1, CampY, 0, MyVar.StandardPropVel, 0.01, YCell, YTimeCell, 0, 0, 0, 0)

            For IdSweep = 1 To CampX
                ComputeMigration2D(True, IdSweep)
            Next
        End If


    End Sub

    ''' <summary>
    ''' Averages the power of processed sweeps IdSWeep1..IdSWeep2 into MeanPower, passing the
    ''' running count I. It then derives linear STC coefficients and divides them by 1000.
    ''' </summary>
    Private Sub ComputeSTCLin(ByVal IdSWeep1 As Integer, ByVal IdSWeep2 As Integer, ByRef stc() As Single)
        Dim IdSweep As Integer
        Dim I As Integer = 0
        For IdSweep = IdSWeep1 To IdSWeep2
            Call GetMySweeps(IdSweep, SelectedSweep)
            SelectedSweep.Data_GetArray(MyVar.DataType_ProcessedData, 0, Value)
            I += 1

            MeanPowerArray(I, CampY, Value(1), MeanPower(1))
        Next
        Call StcLinCoeff(CampY, 1, YCell, MeanPower(1), stc(1))
        For IdSweep = 1 To CampY
            stc(IdSweep) = (stc(IdSweep)) / 1000
        Next
    End Sub
    ''' <summary>
    ''' Same as ComputeSTCSmooth's linear counterpart, but MeanPower is cleared first, smooth
    ''' coefficients are used, and the gain is halved.
    ''' </summary>
    Private Sub ComputeSTCSmooth(ByVal IdSWeep1 As Integer, ByVal IdSWeep2 As Integer, ByRef stc() As Single)
        Dim IdSweep As Integer
        Dim I As Integer = 0

        For IdSweep = 1 To CampY
            MeanPower(IdSweep) = 0
        Next IdSweep

        For IdSweep = IdSWeep1 To IdSWeep2
            Call GetMySweeps(IdSweep, SelectedSweep)
            SelectedSweep.Data_GetArray(MyVar.DataType_ProcessedData, 0, Value)
            I += 1

            MeanPowerArray(I, CampY, Value(1), MeanPower(1))
        Next

        Call StcSmoothCoeff(CampY, 1, MeanPower(1), stc(1))
        For IdSweep = 1 To CampY
            stc(IdSweep) = stc(IdSweep) * 0.5
        Next IdSweep

    End Sub



    ''' <summary>
    ''' Migrates one sweep by adding neighbours within ±Wnd_Migr / XCell / 2 sweeps. Example:
    ''' Wnd_Migr 1.0 and XCell 0.05 give 10 sweeps each side. During acquisition the current sweep
    ''' is CampX, so only earlier neighbours exist.
    ''' </summary>
    Private Sub ComputeMigration2D(ByVal Enabled As Boolean, ByVal IdSWeep As Integer)
        Call GetMySweeps(IdSWeep, SelectedSweep)

        If Enabled Then
            Dim WndMigr As Integer = CInt(ProcessSettings.Wnd_Migr / XCell / 2)
            Dim StartSweep As Integer = Math.Max(1, IdSWeep - WndMigr)
            Dim LastSweep As Integer = Math.Min(CampX, IdSWeep + WndMigr)
            Dim CampSWeep As Integer = 1
            Dim X1 As Single = SelectedSweep.X
            SelectedSweep.Data_GetArray(MyVar.DataType_ProcessedData, 0, MigrSweep)
            Dim IdSample1 As Integer = 1
            ' Migration stops at MaxDepth. Example: MaxDepth 3 and YCell 0.01 give sample 301,
            ' capped at CampY.
            Dim IdSample2 As Integer = CInt(Math.Min(ProcessSettings.MaxDepth / YCell + 1, CampY))
            For IdNear As Integer = StartSweep To LastSweep
                If IdNear <> IdSWeep Then
                    CampSWeep += 1
                    Call GetMySweeps(IdNear, Sweep)
                    Dim DeltaX As Single = X1 - Sweep.X
                    ' Each neighbour contributes through the native step routine with its X offset
                    ' from the target sweep.
                    Call MigrationTDStep(CampY, IdSample1, IdSample2, DeltaX, Sweep.StndProcessedData(1), MigrSweep(1))
                End If
            Next IdNear
            ' The sum is normalised by the square root of the trace count; for example, 21 traces
            ' scale by 1 / sqrt(21), about 0.218.
            Dim ScaleFactor As Single = 1 / Math.Sqrt(Math.Max(CampSWeep, 1))
            Call CopyArray(CampY, ScaleFactor, MigrSweep(1), SelectedSweep.MigratedData(1))
            ' Migrated samples are clipped to ±9.9 down to MaxDepth, and everything from MaxDepth
            ' down is zeroed.
            For IdSample As Integer = 1 To IdSample2
                If SelectedSweep.MigratedData(IdSample) > 9.9 Then
                    SelectedSweep.MigratedData(IdSample) = 9.9
                ElseIf SelectedSweep.MigratedData(IdSample) < -9.9 Then
                    SelectedSweep.MigratedData(IdSample) = -9.9
                End If
            Next IdSample
            For IdSample As Integer = IdSample2 To CampY
                SelectedSweep.MigratedData(IdSample) = 0
            Next IdSample
        Else
            ' With migration off, MigratedData is a copy of the processed data, so later steps
            ' always have migrated input.
            SelectedSweep.Data_GetArray(MyVar.DataType_ProcessedData, 0, SelectedSweep.MigratedData)
        End If

    End Sub

    ''' <summary>
    ''' Removes a background averaged over migrated data within ±Wnd_ClearX / XCell sweeps. The
    ''' Static Camp is per instance: the background is rebuilt on the first call and every
    ''' UpdateRate calls after that, and the calls in between reuse MeanSweep2. Nothing happens and
    ''' Camp does not advance when Enabled is false.
    ''' </summary>
    Public Sub ComputeClearX2D(ByVal Enabled As Boolean, ByVal IdSWeep As Integer)
        Static Camp As Integer = 0
        Dim I, StartSWeep, LastSweep As Integer
        If Enabled Then
            Call GetMySweeps(IdSWeep, SelectedSweep)
            If Camp = 0 Then
                ' Example: Wnd_ClearX 0.5 and XCell 0.05 give 10 sweeps each side, clipped to
                ' 1..CampX.
                StartSWeep = Math.Max(1, IdSWeep - CInt(ProcessSettings.Wnd_ClearX / XCell))
                LastSweep = Math.Min(CampX, IdSWeep + CInt(ProcessSettings.Wnd_ClearX / XCell))
                For IdSample As Integer = 1 To CampY
                    MeanSweep2(IdSample) = 0
                Next IdSample
                I = 0
                For IdSweep = StartSWeep To LastSweep
                    I += 1
                    Call GetMySweeps(IdSweep, Sweep)

                    Sweep.Data_GetAverageArray(MyVar.DataType_MigrateData, I, MeanSweep2)
                Next
            End If
            ' The native routine updates MigratedData of the selected sweep in place.
            BCKGRemoval(CampY, SelectedSweep.MigratedData(1), MeanSweep2(1))
            Camp += 1
            If Camp >= UpdateRate Then Camp = 0
        End If
    End Sub

    ''' <summary>
    ''' Applies STC2 to migrated data in phases driven by CampStc2. The parameter is ByRef and is
    ''' reassigned inside, so the caller's sweep variable moves with it.
    ''' </summary>
    Private Sub ExeSTC2(ByRef SelectedSweep As ACQ_Sweep)
        If ProcessSettings.EnabledSTC2 Then
            ' The first two calls only count, and their sweeps get no STC2 here.
            If CampStc2 < 2 Then
                CampStc2 += 1
            ElseIf CampStc2 = 2 Then
                'Store

                Dim IdSweep, I As Integer
                I = 0
                For IdSweep = 1 To CampY
                    MeanPower2(IdSweep) = 0
                Next IdSweep
                ' On the third call, the gain is computed from the last two sweeps with factor
                ' 0.1.
                For IdSweep = CampX - CampStc2 + 1 To CampX
                    Call GetMySweeps(IdSweep, SelectedSweep)
                    SelectedSweep.Data_GetArray(MyVar.DataType_MigrateData, 0, Value)
                    I += 1
                    MeanPowerArray(I, CampY, Value(1), MeanPower2(1))
                Next

                Call StcSmoothCoeff(CampY, 1, MeanPower2(1), STC2(1))
                For IdSweep = 1 To CampY
                    STC2(IdSweep) = STC2(IdSweep) * 0.1
                Next IdSweep
                CampStc2 += 1
                ' CampStc2 is now 3, so the gain is applied to the last three sweeps, catching up
                ' the warm-up sweeps. The result is then stored as calibration.
                For IdSweep = CampX - CampStc2 + 1 To CampX
                    Call GetMySweeps(IdSweep, SelectedSweep)
                    SelectedSweep.Process_DynamicCompensation(MyVar.DataType_MigrateData, STC2, ProcessSettings.EnabledSTC2)
                    
                Next IdSweep
                ACQ_StoreModule.StoreCalibration(IdChannel, TSoilSample, IndexYOffset, CampY, MeanSweep, MeanPower, STC, MeanPower2, STC2)
            Else
                
                ' Every UpdateRate sweeps, the power is converted with 10^(x/10) and the new sweep
                ' is averaged in with weight CampStc2. The gain is recomputed over the sweep's
                ' ValidCamp samples.
                If ((CampX Mod UpdateRate) = 0) And ProcessSettings.EnabledSTC2 Then
                    CampStc2 += 1
                    SelectedSweep.Data_GetArray(MyVar.DataType_MigrateData, 0, Value)
                    Dim I As Integer
                    For I = 1 To CampY
                        MeanPower2(I) = 10 ^ (MeanPower2(I) / 10)
                    Next
                    MeanPowerArray(CampStc2, CampY, Value(1), MeanPower2(1))
                    Call StcSmoothCoeff(SelectedSweep.ValidCamp, 1, MeanPower2(1), STC2(1))
                    For IdSweep = 1 To CampY
                        STC2(IdSweep) = STC2(IdSweep) * 0.1
                    Next IdSweep

                End If


                ' From this phase on, each call applies the current STC2 gain to its sweep.
                SelectedSweep.Process_DynamicCompensation(MyVar.DataType_MigrateData, STC2, ProcessSettings.EnabledSTC2)

            End If
        End If

    End Sub

    ''' <summary>
    ''' True for positions already covered by processed sweeps.
    ''' </summary>
    Public Function CheckDetection(ByVal X As Single) As Boolean
        CheckDetection = X <= XMaxForDetection
    End Function

    ''' <summary>
    ''' Checks the data every DiagnosticLoop calls by filtering copies of the newest sweep and of
    ''' the sweep DiagnosticLoop - 1 before it. Between checks it returns the last code, which is
    ''' kept in a Static. Static locals here are per instance, so the threshold is computed once.
    ''' </summary>
    Private Function DiagnosticTest() As Integer

        Static SelectedSweep As New ACQ_Sweep
        Static OldSweep As New ACQ_Sweep
        Static Camp As Integer = 0
        Static Threshold As Single = -1
        Static Threshold2 As Single = 0
        Static ErrorCode As Integer = 0
        Dim i As Integer
        Camp += 1
        Try
            If Threshold < 0 Then
                ' The moderate threshold is 20 % of the strong one; for example, 1.0 gives 0.2.
                Threshold = MyVar.ComputeAmplitudeThreshold(Freq_MHz, DBistatic)
                Threshold2 = Threshold * 0.2
            End If
            If Camp = MyVar.DiagnosticLoop Then
                Camp = 0
                ' Me. selects the field, not the Static local of the same name.
                Call GetMySweeps(CampX, Me.SelectedSweep)
                Call GetMySweeps(CampX - MyVar.DiagnosticLoop + 1, Sweep)
                SelectedSweep.Data_Init_From_Sweep(Me.SelectedSweep)
                SelectedSweep.Process_Init(MyVar.DataType_ProcessedData)
                SelectedSweep.Process_ClearY(True)
                SelectedSweep.Process_FIR(ProcessSettings.FirYFreqMin, ProcessSettings.FirYFreqMax, True)
                OldSweep.Data_Init_From_Sweep(Sweep)
                OldSweep.Process_Init(MyVar.DataType_ProcessedData)
                OldSweep.Process_ClearY(True)
                OldSweep.Process_FIR(ProcessSettings.FirYFreqMin, ProcessSettings.FirYFreqMax, True)

                ErrorCode = MyVar.Error_Data
                Dim StrongPositive As Boolean = False
                Dim ModerateNegative As Boolean = False
                Dim StrongNegative As Boolean = False
                Dim ModeratePositive As Boolean = False
                ' Only the first half of the samples is examined.
                For i = 1 To CampY / 2
                    If SelectedSweep.StndProcessedData(i) > Threshold Then
                        StrongPositive = True
                    End If
                    If SelectedSweep.StndProcessedData(i) < -Threshold2 Then
                        ModerateNegative = True
                    End If
                    If SelectedSweep.StndProcessedData(i) < -Threshold Then
                        StrongNegative = True
                    End If
                    If SelectedSweep.StndProcessedData(i) > Threshold2 Then
                        ModeratePositive = True
                    End If
                Next
                ' And binds tighter than Or: a trace passes with a strong peak of one sign plus at
                ' least a moderate one of the other sign. Example: +1.2 and -0.3 with Threshold
                ' 1.0 pass.
                If StrongPositive And ModerateNegative Or StrongNegative And ModeratePositive Then
                    ErrorCode = MyVar.NO_Error
                End If
                If ErrorCode = MyVar.Error_Data Then

                    StrongPositive = False
                    ModerateNegative = False
                    StrongNegative = False
                    ModeratePositive = False
                    'Second Sweep
                    For i = 1 To CampY / 2
                        If OldSweep.StndProcessedData(i) > Threshold Then
                            StrongPositive = True
                        End If
                        If OldSweep.StndProcessedData(i) < -Threshold2 Then
                            ModerateNegative = True
                        End If
                        If OldSweep.StndProcessedData(i) < -Threshold Then
                            StrongNegative = True
                        End If
                        If OldSweep.StndProcessedData(i) > Threshold2 Then
                            ModeratePositive = True
                        End If
                    Next
                    If StrongPositive And ModerateNegative Or StrongNegative And ModeratePositive Then
                        ErrorCode = MyVar.NO_Error
                    End If
                End If

                ' Good data can still fail when the two sweeps share a timestamp or wheel count,
                ' indicating that acquisition is not advancing.
                If ((ErrorCode = MyVar.NO_Error) AndAlso (Math.Abs(Me.SelectedSweep.TimeStamp - Sweep.TimeStamp) < 0.00001)) Then
                    ErrorCode = MyVar.Error_TimeStamp
                End If
                If ((ErrorCode = MyVar.NO_Error) AndAlso (Math.Abs(Me.SelectedSweep.WheelCounter - Sweep.WheelCounter) < 1)) Then
                    ErrorCode = MyVar.Error_WheelCounter
                End If
            End If

            DiagnosticTest = ErrorCode
        Catch

            ' Any exception during the check counts as a data error.
            DiagnosticTest = MyVar.Error_Data
        End Try
        ' Positive codes invalidate the channel for GetData and GetLayer.
        If DiagnosticTest > 0 Then
            Valid = False
        End If
    End Function

    ''' <summary>
    ''' Converts a wheel reading into sweeps on the XCell grid, stores and processes each one, and
    ''' returns the channel Status. The local CampX and CurrentX shadow the fields, so the fields
    ''' are reached only through Me.
    ''' </summary>
    Public Function ACQ_AddSweep(ByVal ClockCounter As Integer, ByVal TimeStamp As Single, ByVal Code As Integer, ByVal WheelStepCounterRaw As Integer, ByVal WheelStepCounter As Integer, ByVal J2Buffer() As Short) As Integer

        Dim MaxDistance As Single
        Dim CampX As Integer
        Dim CurrentX As Single
        Dim DeltaX As Single
        Dim DeltaTime As Single
        Static TimeStamp0 As Single
        Dim CurrentCode As Integer
        Static WheelCounterCycles As Integer = 0
        Static OldCurrentX As Single = 0
        Static PreviousWheelStepCounterRaw As Integer = 0
        Static PreviousWheelStepCounter As Long = 0
        Static J0Buffer() As Short
        Dim LoadAsNewSweep As Boolean
        Dim DiagnosticExe As Integer
        PreviousWheelStepCounterRaw = Math.Max(PreviousWheelStepCounterRaw, WheelStepCounterRaw)
        CurrentX = Me.CurrentX
        ' Unwraps the counter. Example with modulus 65536: previous 65500 and new 30 satisfy 65500
        ' > 30 + 32768, so the cycle count goes up and the distance keeps growing.
        If PreviousWheelStepCounter > WheelStepCounter + MaxCountForWheelStep / 2 Then
            WheelCounterCycles += 1
        End If
        If (PreviousWheelStepCounter < (WheelStepCounter - MaxCountForWheelStep / 2)) And (Me.CampX > 0) Then
            WheelCounterCycles -= 1
        End If
        ' Absolute distance from the unwrapped count. Example: WheelStep 0.02 and count 100 give
        ' 2.0.
        MaxDistance = WheelStep * (WheelStepCounter + WheelCounterCycles * MaxCountForWheelStep)
        ' On the first call of a line, the current distance becomes the origin and the zero
        ' placeholder buffer is sized.
        If CurrentX < -1000000 Then
            OldCurrentX = MaxDistance
            ReDim J0Buffer(CampY)
            For I As Integer = 1 To CampY
                J0Buffer(I) = 0
            Next
        End If

        PreviousWheelStepCounter = WheelStepCounter
        ' Makes the distance relative to the line start, so the first sweep lands at XOffset.
        MaxDistance = MaxDistance + XOffset - OldCurrentX

        ' Only channel 1 updates the direction and the new-sweep flag on the shared scan. Other
        ' channels read them. The first sweep goes forward.
        If IdChannel = 1 Then
            MyScan.GoingForward = (MaxDistance > RealTimeX) Or (CurrentX < -1000000)
            MyScan.NewSweepEnabled = (RealTimeX > CurrentX)
        End If
        RealTimeX = MaxDistance
        ' New sweeps are produced when the distance passed the last X or the scan allows it.
        If (RealTimeX > CurrentX) Or (MyScan.NewSweepEnabled) Then
            ' The first sweep of a line is a single sweep exactly one cell ahead of the start.
            If CurrentX < -1000000 Then
                CurrentX = MaxDistance - XCell
                DeltaX = XCell
                CampX = 1
                TimeStamp0 = TimeStamp
                DeltaTime = 0
            Else
                DeltaX = MaxDistance - CurrentX
                ' Sweeps to emit = CInt(distance / XCell). Example: last X 1.00, distance 1.13 and
                ' XCell 0.05 give CInt(2.6) = 3 steps of about 0.0433, with the time interval
                ' split evenly.
                CampX = CInt(DeltaX / XCell)
                DeltaTime = (TimeStamp - TimeStamp0) / Math.Max(CampX, 1)
            End If
            If Not (CampX <= 1) Then
                DeltaX = DeltaX / CampX
            End If
            If MyScan.GoingForward Then
                ' Moving forward always emits at least one sweep. A 0.02 advance gives CInt(0.4) =
                ' 0, which is raised to 1, so the sweep is emitted early. Backward moves can give
                ' zero sweeps.
                CampX = Math.Max(1, CampX)
            End If

            For ISweep = 1 To CampX
                CurrentX = CurrentX + DeltaX
                If EnabledAcq Then

                    Me.CampX = Me.CampX + 1
                    ' Only the last sweep of a batch carries the caller's Code; the intermediate
                    ' ones get 2.
                    If ISweep = CampX Then
                        CurrentCode = Code
                    Else
                        CurrentCode = 2
                    End If

                    ' X is snapped to the grid from the sweep count, so stored X never drifts from
                    ' XOffset + (n - 1) * XCell.
                    CurrentX = (Me.CampX - 1) * XCell + XOffset


                    ' Every sweep in the batch gets the same raw samples, with timestamps
                    ' interpolated from TimeStamp0.
                    AddSweep(ClockCounter, TimeStamp0 + ISweep * DeltaTime, CurrentCode, WheelStepCounterRaw, CurrentX, J2Buffer)
                    Call GetMySweeps(Me.CampX, SelectedSweep)
                    'Writing Raw Data If required

                    If ProcessSettings.EnabledWriteRawData And Not (ReViewPhase) And MyVar.EnabledBuffering Then
                        MyScan.MySwath.StoreSweep(MyVar.DataType_RawData, IdChannel, CurrentCode, ClockCounter, WheelStepCounterRaw, SelectedSweep.X, J2Buffer)
                        LoadAsNewSweep = False
                        ' Before any calibration, zero rows are written for the processed,
                        ' migrated and detection streams so they also get an entry for this sweep.
                        ' StoreData is then skipped.
                        If Not (EnabledProcessing) And (CampCalibration < 1) Then
                            MyScan.MySwath.StoreSweep(MyVar.DataType_ProcessedData, IdChannel, CurrentCode, ClockCounter, WheelStepCounterRaw, SelectedSweep.X, J0Buffer)
                            MyScan.MySwath.StoreSweep(MyVar.DataType_MigrateData, IdChannel, CurrentCode, ClockCounter, WheelStepCounterRaw, SelectedSweep.X, J0Buffer)
                            MyScan.MySwath.StoreSweep(MyVar.DetectionData, IdChannel, CurrentCode, ClockCounter, WheelStepCounterRaw, SelectedSweep.X, J0Buffer)
                            LoadAsNewSweep = True
                        End If
                    End If

                    ACQ_Process_OneVision(Me.CampX)
                    If Not (LoadAsNewSweep) Then
                        SelectedSweep.StoreData(MyVar.DataType_ProcessedData, MyScan.MySwath)
                    End If
                End If

            Next ISweep
            DataAcquiring = CampX > 0
            DiagnosticExe = 0
            If DataAcquiring Then
                ' Diagnostics run once per call, after the whole batch.
                DiagnosticExe = DiagnosticTest()
            End If
            ' Status keeps the first nonzero diagnostic code; later codes do not replace it.
            If Status = 0 And DiagnosticExe <> 0 Then Status = DiagnosticExe
            SelectedSweep.Status = DiagnosticExe
            Me.CurrentX = CurrentX
            ' The next call interpolates times from this reading.
            TimeStamp0 = TimeStamp
            ACQ_AddSweep = Status
        Else
            DataAcquiring = False
        End If
    End Function


    ''' <summary>
    ''' Runs the processing chain for the sweep just stored. Until CampX exceeds CalibrationCamp,
    ''' the background and STC1 are updated on every sweep; after that only when CampX is a multiple
    ''' of UpdateRate (10).
    ''' </summary>
    Private Sub ACQ_Process_OneVision(ByVal IdSWeep As Object)
        Dim UpdateRateCalibration As Integer = 1
        If CampX > ProcessSettings.CalibrationCamp Then
            UpdateRateCalibration = UpdateRate
        End If

        Call GetMySweeps(IdSWeep, SelectedSweep)
        If ProcessSettings.EnabledCalibration Then
            ' Called on every sweep when calibration is enabled; past Calibration_Lenght it
            ' returns immediately.
            ACQ_ExtimateParameters_OneVision()
        End If

        If EnabledProcessing Then
            SelectedSweep.Process_Init(MyVar.DataType_ProcessedData)
            SelectedSweep.Process_FIR(ProcessSettings.FirYFreqMin, ProcessSettings.FirYFreqMax, ProcessSettings.EnabledFIRY)
            SelectedSweep.Process_ShiftUp(IndexYOffset, ProcessSettings.EnabledSoilSample)
            If (CampX Mod UpdateRateCalibration) = 0 Then
                ' The incremented counter is the averaging weight for the running background.
                CampCalibration += 1
                SelectedSweep.Data_GetAverageArray(MyVar.DataType_ProcessedData, CampCalibration, MeanSweep)
            End If
            SelectedSweep.Process_BackGroundRemoval(MyVar.DataType_ProcessedData, MeanSweep, ProcessSettings.EnabledBackGroundRemoval)
            If ((CampX Mod UpdateRateCalibration) = 0) And ProcessSettings.EnabledSTC1 Then
                SelectedSweep.Data_GetArray(MyVar.DataType_ProcessedData, 0, Value)
                Dim I As Integer
                For I = 1 To CampY
                    ' MeanPower is converted with 10^(x/10) before the new sweep is averaged in
                    ' with weight CampCalibration.
                    MeanPower(I) = 10 ^ (MeanPower(I) / 10)
                Next
                MeanPowerArray(CampCalibration, CampY, Value(1), MeanPower(1))
                Call StcSmoothCoeff(SelectedSweep.ValidCamp, 1, MeanPower(1), STC(1))
                For I = 1 To CampY
                    STC(I) = STC(I) * 0.5
                Next I

            End If

            ' Order matters: compensation uses the processed data, migration reads the compensated
            ' data, and ClearX and STC2 work on the migrated result.
            SelectedSweep.Process_DynamicCompensation(MyVar.DataType_ProcessedData, STC, ProcessSettings.EnabledSTC1)
            'Migration
            ComputeMigration2D(ProcessSettings.EnabledMigration, IdSWeep)
            'CurrentClearX, ClearX are available
            ComputeClearX2D(ProcessSettings.EnabledClearX, IdSWeep)
            'STC-2 etc etc
            ExeSTC2(SelectedSweep)
            ' The first processed sweep fixes the start of the detectable range.
            If XMinForDetection < -1000 Then XMinForDetection = SelectedSweep.X

            SelectedSweep.ValidForDetection = True
            XMaxForDetection = SelectedSweep.X

        End If
    End Sub

    ''' <summary>
    ''' Obtains the calibration once per line. The first call tries stored values; the call that
    ''' reaches Calibration_Lenght computes them from recent sweeps. Calls after that exit at once.
    ''' </summary>
    Public Sub ACQ_ExtimateParameters_OneVision()
        Dim I As Integer

        CampCalibration += 1
        If CampCalibration > Calibration_Lenght Then
            Exit Sub
        End If

        ' Stored values enable processing immediately and skip the STC2 warm-up.
        If ACQ_StoreModule.GetCalibration(IdChannel, TSoilSample, IndexYOffset, MeanSweep, MeanPower, STC, MeanPower2, STC2) Then
            EnabledProcessing = True
            CampCalibration = Calibration_Lenght
            CampStc2 = 3
            Exit Sub
        ElseIf CampCalibration = Calibration_Lenght Then
            ' After a reset later in the line, the window widens to CalibrationCamp sweeps.
            ' Example: CalibrationCamp 50 and CampX 60 process sweeps 11..60. Early in the line
            ' the window is just 2 sweeps.
            If CampX > UpdateRate Then
                CampCalibration = ProcessSettings.CalibrationCamp
            End If
            Dim FirstSweep, CampS As Integer
            FirstSweep = Math.Max(CampX - CampCalibration + 1, 1)
            For IdSweep = FirstSweep To CampX
                Call GetMySweeps(IdSweep, SelectedSweep)
                SelectedSweep.Process_Init(MyVar.DataType_ProcessedData)
                SelectedSweep.Process_FIR(ProcessSettings.FirYFreqMin, ProcessSettings.FirYFreqMax, ProcessSettings.EnabledFIRY)
            Next IdSweep

            For IdSweep = 1 To CampY
                MeanSweep(IdSweep) = 0
            Next IdSweep

            CampS = 0
            For IdSweep = FirstSweep To CampX
                CampS = CampS + 1
                Call GetMySweeps(IdSweep, SelectedSweep)
                SelectedSweep.Data_GetAverageArray(MyVar.DataType_ProcessedData, CampS, MeanSweep)
            Next
            ' An offset already found is kept; ZeroCross runs only while it is 0.
            If IndexYOffset = 0 Then
                ZeroCross(IndexYOffset, CampY, MeanSweep(1))
            End If
            ' Example: IndexYOffset 21 and YTimeCell 1.17e-10 s give TSoilSample of about 2.34e-9
            ' s.
            TSoilSample = (IndexYOffset - 1) * YTimeCell
            ' The background is moved up to match the shifted sweeps.
            For I = IndexYOffset To CampY

                MeanSweep(I - IndexYOffset + 1) = MeanSweep(I)

            Next I
            For IdSweep = FirstSweep To CampX
                Call GetMySweeps(IdSweep, SelectedSweep)
                SelectedSweep.Process_ShiftUp(IndexYOffset, ProcessSettings.EnabledSoilSample)
            Next IdSweep
            For IdSweep = FirstSweep To CampX
                Call GetMySweeps(IdSweep, SelectedSweep)
                SelectedSweep.Process_BackGroundRemoval(MyVar.DataType_ProcessedData, MeanSweep, ProcessSettings.EnabledBackGroundRemoval)
            Next IdSweep
            If ProcessSettings.EnabledSTC1 Then
                ComputeSTCSmooth(FirstSweep, CampX, STC)
            End If

            ' Enabled before returning, so ACQ_Process_OneVision also runs the per-sweep chain on
            ' the newest sweep in this same call.
            EnabledProcessing = True

            For IdSweep = FirstSweep To CampX
                Call GetMySweeps(IdSweep, SelectedSweep)
                SelectedSweep.Process_DynamicCompensation(MyVar.DataType_ProcessedData, STC, ProcessSettings.EnabledSTC1)

            Next IdSweep
            For IdSweep = FirstSweep To CampX
                ComputeMigration2D(ProcessSettings.EnabledMigration, IdSweep)
            Next IdSweep
            For IdSweep = FirstSweep To CampX
                Call GetMySweeps(IdSweep, SelectedSweep)
                ' ExeSTC2 runs sweep by sweep in order, advancing the CampStc2 warm-up.
                ExeSTC2(SelectedSweep)
            Next
            ' Saves the calibration so GetCalibration can return it later.
            ACQ_StoreModule.StoreCalibration(IdChannel, TSoilSample, IndexYOffset, CampY, MeanSweep, MeanPower, STC, MeanPower2, STC2)
        End If
    End Sub




End Class
