''' <summary>
''' Holds one sweep of Camp samples from one channel in three parallel arrays (raw 16-bit, processed
''' and migrated), indexed 1 to Camp with index 0 unused, along with its counters, position and
''' detection layers. Data_Init sizes the arrays and Data_NewValue loads the raw samples.
''' Process_Init copies them into the processed array, which the Process_ steps then change in place
''' through native routines, each given element 1 by reference and a sample count. StoreData turns a
''' chosen array back into 16-bit values for a Swath, and the Data_Get members read single values,
''' statistics or copies. Process_ShiftUp sets ValidCamp, which background removal then uses as its
''' length.
''' </summary>
Class ACQ_Sweep
#Region "Data"
    'General
    Public Status As Integer = 0
    Public Camp As Integer
    ''' <summary>
    ''' Count of samples still meaningful after Process_ShiftUp. It stays 0 until that step runs
    ''' enabled, and Process_BackGroundRemoval uses it as its length.
    ''' </summary>
    Public ValidCamp As Integer
    Public IdDAD As Integer
    Public IdChannel As Integer
    Public IndexSWeep As Integer
    Public YTimeCell As Single
    Public WheelCounter As Integer
    Public X As Single
    Public YOffset As Single 'Y0 condiviso
    Public TimeStamp As Single     
    Public ClockCounter As Integer    
    ''' <summary>
    ''' Depth step per sample, derived from YTimeCell in Data_Init. Data_GetValueMax,
    ''' Data_GetValueMean and EncodeDepth use it to convert between depths and sample indices.
    ''' </summary>
    Public YCell As Single    
    Public Code As Integer
    Public Valid As Boolean
    Public ValidForDetection As Boolean
    Public MaxValue As Single
    Public MarkerCode As Integer    
    'Geodata
    Public XUtm As Double
    Public YUtm As Double
    Public ZUtm As Double
    Public Alfa As Single
    Public SynthValue As Single
    Public MaxDepth As Single = 2 'max depth is 2 m
    Public GeoDataValid As Boolean = False
    'Marker data
    Public IdMarker As Integer
    Public Saved As Boolean = False
    'Dati tracciati
    Public RawData() As Short
    Public StndProcessedData() As Single
    Public MigratedData() As Single
    'Detection    
    Public SamplesForLayer As Integer
    Public MaxForLayer(256) As Single
    ''' <summary>
    ''' Fixed at 257 elements. Layers use indices 1 to NumLayersForDetection, and a value above 0
    ''' (above 0.5 in Data_GetValue) marks a layer as set.
    ''' </summary>
    Public DetectionLayer(256) As Single
    'Buffers    
    Public JBuffer1() As Short
    Public JBuffer2() As Short
#End Region
#Region "DAD FUNCTION"
    'Functions of Dll deDICATED to Data Acquisition Device (DAD)
    Private Declare Sub FilterFirA Lib "GredProcesKernelF6.DLL" (ByRef Cell As Single, ByRef FreqMin As Single, ByRef FreqMax As Single, ByRef LenArray As Integer, ByRef Value As Single)
    Private Declare Sub FilterFir Lib "GredProcesKernelF6.DLL" (ByRef Cell As Single, ByRef FreqMin As Single, ByRef FreqMax As Single, ByRef LenArray As Integer, ByRef Value As Single)
    Private Declare Sub OverSampling Lib "GredProcesKernelF6_new.DLL" (ByRef CampIn As Integer, ByRef CampOut As Integer, ByRef VIn As Single, ByRef VOut As Single)
    Private Declare Sub SubSampling Lib "GredProcesKernelF6_new.DLL" (ByRef CampIn As Integer, ByRef CampOut As Integer, ByRef VIn As Single, ByRef VOut As Single)
    Private Declare Sub FilterHilbert Lib "GredProcesKernelF6_new.DLL" (ByRef LenArray As Integer, ByRef Value As Single)
    Private Declare Sub ZeroCross Lib "GredProcesKernelF6.DLL" (ByRef IndexYOffset As Integer, ByRef LenArray As Integer, ByRef Value As Single)
    Private Declare Sub ShiftSoilcalibration Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef IndexYOffset As Integer, ByRef Value As Single)
    Private Declare Sub BCKGRemoval Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef Value As Single, ByRef Mean_Value As Single)
    Private Declare Sub computeStcEvi2 Lib "GredProcesKernelF6.DLL" (ByVal LenArray As Integer)
    Private Declare Sub computeStcEvi Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef Value As Single, ByRef STC As Single, ByRef CoeffNorm As Single)
    Private Declare Sub ComputeSTC Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef Value As Single, ByRef STC As Single)
    Private Declare Sub CopyArray Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef Coeff As Single, ByRef Array1 As Single, ByRef Array2 As Single)
    Private Declare Sub ApplySTC Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef Value As Single, ByRef STC As Single)
    Private Declare Function ArraySum Lib "GredProcesKernelF6.DLL" (ByRef Code As Integer, ByRef LenArray As Integer, ByRef Value As Single) As Single
    Private Declare Sub MeanArray Lib "GredProcesKernelF6.DLL" (ByRef nStep As Integer, ByRef LenArray As Integer, ByRef Value As Single, ByRef Meanvalue As Single)
    Private Declare Sub MigrationTDStep Lib "GredProcesKernelF6.DLL" (ByRef Camp As Integer, ByRef IndexYOffset As Integer, ByRef DX As Single, ByRef Sweep As Single, ByRef MigrSWeep As Single)
    Private Declare Sub ConvInt2ToReal Lib "GredDXIF6.DLL" (ByRef Camp As Integer, ByRef J2Buffer As Short, ByRef Value As Single)
    Private Declare Sub ConvRealToInt2 Lib "GredDXIF6.DLL" (ByRef Camp As Integer, ByRef J2Buffer As Short, ByRef Value As Single)
    Private Declare Sub ConvRealToByte Lib "GredDXIF6.DLL" (ByRef DataType As Integer, ByRef Camp As Integer, ByRef VMin As Single, ByRef VMax As Single, ByRef Realvalues As Single, ByRef Bytes As Byte)
#End Region
    Public Sub Data_Init(ByVal Id_Channel As Integer, ByVal Y_Time_Cell As Single, ByVal New_Camp As Integer)
        IdChannel = Id_Channel
        YTimeCell = Y_Time_Cell
        ' Example: YTimeCell = 1E-10 gives YCell = 1E-10 * 1E8 / 2 = 0.005.
        YCell = YTimeCell * 100000000.0 / 2.0
        Camp = New_Camp
        ' ReDim allocates fresh zeroed arrays, so any earlier samples are lost.
        ReDim RawData(Camp)
        ReDim StndProcessedData(Camp)
        ReDim MigratedData(Camp)
        Code = 0
    End Sub
    ''' <summary>
    ''' Each array keeps a single element, so reading index 1 or above fails until Data_Init or
    ''' Data_Clear allocates them again.
    ''' </summary>
    Public Sub ResetData()
        'svuota gli array
        ReDim RawData(0)
        ReDim StndProcessedData(0)
        ReDim MigratedData(0)
        ReDim JBuffer1(0)
        ReDim JBuffer2(0)
    End Sub
    ''' <summary>
    ''' Copies the header fields and all three arrays into newly allocated arrays, so later changes
    ''' to one sweep do not reach the other. Geodata, marker, detection and status fields are left
    ''' as they were, and the source arrays must hold at least Camp + 1 elements.
    ''' </summary>
    Public Sub Data_Init_From_Sweep(ByRef Sweep As ACQ_Sweep)
        Dim I As Integer
        IdDAD = Sweep.IdDAD
        IdChannel = Sweep.IdChannel
        YTimeCell = Sweep.YTimeCell
        YTimeCell = Sweep.YTimeCell
        Camp = Sweep.Camp
        IndexSWeep = Sweep.IndexSWeep
        WheelCounter = Sweep.WheelCounter
        X = Sweep.X
        YOffset = Sweep.YOffset
        TimeStamp = Sweep.TimeStamp
        ClockCounter = Sweep.ClockCounter
        ReDim RawData(Camp)
        ReDim StndProcessedData(Camp)
        ReDim MigratedData(Camp)
        For I = 1 To Camp
            RawData(I) = Sweep.RawData(I)
            StndProcessedData(I) = Sweep.StndProcessedData(I)
            MigratedData(I) = Sweep.MigratedData(I)
        Next I
        Code = Sweep.Code
    End Sub
    Public Sub Data_Clear()
        ' Reallocates all three arrays, zeroed, at the current Camp and keeps every header field.
        ReDim RawData(Camp)
        ReDim StndProcessedData(Camp)
        ReDim MigratedData(Camp)
    End Sub
    ''' <summary>
    ''' The Code parameter shadows the field and is stored in Me.Code. J2Buffer must hold at
    ''' least Camp + 1 elements, and its index 0 is ignored.
    ''' </summary>
    Public Sub Data_NewValue(ByRef Clock_Counter As Integer, ByRef Time_Stamp As Single, ByRef Code As Integer, ByRef Wheel_Counter As Integer, ByRef Xs As Single, ByRef Y_Offset As Single, ByRef J2Buffer() As Short)
        ClockCounter = Clock_Counter
        TimeStamp = Time_Stamp
        Me.Code = Code
        WheelCounter = Wheel_Counter
        X = Xs
        YOffset = Y_Offset
        ' Only indices 1 to Camp are copied, and values are taken as they are, with no scaling.
        For I As Integer = 1 To Camp
            RawData(I) = J2Buffer(I)
        Next
        ' Flags derived from any earlier sweep no longer apply, so they drop to False. Status
        ' returns to 0, which lets StoreData hand over real data again instead of zeros.
        ValidForDetection = False
        GeoDataValid = False
        Status = 0
    End Sub
    Public Sub StoreData(ByVal DataType As Integer, ByVal Swath As Swath)
        ' Static locals in an instance method exist once per object. The buffer is allocated on
        ' the first call, sized from Camp at that moment, and then reused, so its contents carry
        ' over between calls.
        Static J2Buffer(Camp) As Short
        Static I As Integer
        If Status = 0 And EnabledBuffering = True Then
            Select Case DataType
                ' Raw data is not handed to the Swath: for type 1 with Status 0 the call does
                ' nothing.
                Case 1
                Case 2
                    ConvRealToInt2(Camp, J2Buffer(1), StndProcessedData(1))
                    Call Swath.StoreSweep(DataType, IdChannel, Code, ClockCounter, WheelCounter, X, J2Buffer)
                Case 3
                    ConvRealToInt2(Camp, J2Buffer(1), MigratedData(1))
                    Call Swath.StoreSweep(DataType, IdChannel, Code, ClockCounter, WheelCounter, X, J2Buffer)
                Case 4
                    ' Converts only NumLayersForDetection entries from index 1. Entries above that
                    ' keep whatever earlier calls left in the buffer.
                    ConvRealToInt2(NumLayersForDetection(IdChannel), J2Buffer(1), DetectionLayer(1))
                    For I = 1 To NumLayersForDetection(IdChannel)
                        If J2Buffer(I) <> 0 Then
                            ' Non-zero layers store the code of the depth of their maximum
                            ' (EncodeDepth): shallower gives a larger value. Zero stays 0.
                            J2Buffer(I) = EncodeDepth(I)
                        End If
                    Next
                    Call Swath.StoreSweep(DataType, IdChannel, Code, ClockCounter, WheelCounter, X, J2Buffer)
            End Select
        Else
            ' A non-zero Status still gives the Swath an entry for this sweep, with every sample
            ' zero, for any DataType including 1.
            If EnabledBuffering = True Then
                For I = 1 To Camp
                    J2Buffer(I) = 0
                Next
                Call Swath.StoreSweep(DataType, IdChannel, Code, ClockCounter, WheelCounter, X, J2Buffer)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Finds the sample with the largest absolute MigratedData value in the layer's range and
    ''' returns 255 minus that depth counted in steps of 0.02. Example: IndexMax 100 and YCell 0.005
    ''' give 100 * 0.005 / 0.02 = 25, so 230. If every sample in the range is zero, IndexMax stays 0
    ''' and the result is 255.
    ''' </summary>
    Private Function EncodeDepth(ByVal IndexLayer As Integer) As Short
        Dim MaxValue As Single
        Dim I As Integer, IndexMax As Integer
        If DetectionLayer(IndexLayer) > 0 Then 'Layer to flase until enable detaction wiht detection
            MaxValue = 0
            For I = (IndexLayer - 1) * SamplesForLayer + 1 To IndexLayer * SamplesForLayer
                ' Strict > keeps the first sample when several share the maximum.
                If Math.Abs(MigratedData(I)) > MaxValue Then
                    IndexMax = I 'trova il primo valore di max
                    MaxValue = Math.Abs(MigratedData(I))
                End If
            Next
            ' CInt rounds to the nearest integer, and halves go to the even one.
            EncodeDepth = 255 - CInt(IndexMax * YCell / 0.02)
        Else
            EncodeDepth = 0
        End If
    End Function
    Public Function Data_GetValue(ByVal DataType As Integer, ByVal Id As Integer) As Single
        ' Returns 0 for an Id above Camp and for a DataType outside 1 to 4. For type 4, Id matters
        ' only for that bound check.
        Data_GetValue = 0
        If Id <= Camp Then
            Select Case DataType
                Case 1
                    ' Example: a raw count of 16384 gives 16384 * 0.00030517578 = 5.0.
                    Data_GetValue = RawData(Id) * 0.00030517578F
                Case 2
                    Data_GetValue = StndProcessedData(Id)
                Case 3
                    Data_GetValue = MigratedData(Id)
                Case 4
                    Data_GetValue = 0
                    ' Walks from the highest layer index down, so the last match, the smallest
                    ' index above 0.5, decides the result. Example: with 8 layers and layers 3 and
                    ' 6 set, the result is 8 + 1 - 3 = 6; with no layer set it is 0.
                    For IndexLayer As Integer = NumLayersForDetection(IdChannel) To 1 Step -1
                        If DetectionLayer(IndexLayer) > 0.5 Then
                            Data_GetValue = NumLayersForDetection(IdChannel) + 1 - IndexLayer
                        End If
                    Next
            End Select
        End If
    End Function
    Public Function Data_GetValueMax(ByVal DataType As Integer, ByVal DepthMin As Single, ByVal DepthMax As Single) As Single
        Dim I As Integer
        Dim CampMin As Integer, CampMax As Integer
        ' Depths become sample indices: DepthMin 0.1 with YCell 0.005 gives CInt(21) = 21. The
        ' upper index is capped at Camp but the lower one is not, and an empty range returns 0.
        CampMin = CInt(DepthMin / YCell + 1)
        CampMax = CInt(Math.Min(DepthMax / YCell + 1, Camp))
        Data_GetValueMax = 0
        Select Case DataType
            Case 1
                For I = CampMin To CampMax
                    ' Math.Abs of Short.MinValue would overflow and throw, so that sample counts
                    ' as 32767, the largest magnitude possible.
                    If RawData(I) = Short.MinValue Then
                        Data_GetValueMax = 32767
                    Else
                        ' Type 1 results stay in raw counts, unlike the scaled values of
                        ' Data_GetValue.
                        Data_GetValueMax = Math.Max(Data_GetValueMax, Math.Abs(RawData(I)))
                    End If
                Next
            Case 2
                For I = CampMin To CampMax
                    Data_GetValueMax = Math.Max(Data_GetValueMax, Math.Abs(StndProcessedData(I)))
                Next
            Case 3
                For I = CampMin To CampMax
                    Data_GetValueMax = Math.Max(Data_GetValueMax, Math.Abs(MigratedData(I)))
                Next
        End Select
    End Function
    Public Function Data_GetValueMean(ByVal DataType As Integer, ByVal DepthMin As Single, ByVal DepthMax As Single) As Single
        Dim I As Integer
        Dim CampMin As Integer, CampMax As Integer
        CampMin = CInt(DepthMin / YCell + 1)
        CampMax = CInt(Math.Min(DepthMax / YCell + 1, Camp))
        Data_GetValueMean = 0
        Select Case DataType
            Case 1
                For I = CampMin To CampMax
                    ' Signed values are summed, so opposite polarities cancel. Type 1 stays in raw
                    ' counts.
                    Data_GetValueMean += RawData(I)
                Next
            Case 2
                For I = CampMin To CampMax
                    Data_GetValueMean += StndProcessedData(I)
                Next
            Case 3
                For I = CampMin To CampMax
                    Data_GetValueMean += MigratedData(I)
                Next
        End Select
        ' Math.Max keeps the divisor at least 1, so an empty range (CampMin above CampMax) returns
        ' 0 instead of dividing by zero.
        Data_GetValueMean /= Math.Max(1, CampMax - CampMin + 1)
    End Function
    ''' <summary>
    ''' Writes Camp values into ArrayValue starting at index 1 + IndexOffset, so the caller's array
    ''' needs at least IndexOffset + Camp + 1 elements. Raw data goes through ConvInt2ToReal, and
    ''' the other types are copied with coefficient 1.
    ''' </summary>
    Public Sub Data_GetArray(ByVal DataType As Integer, ByVal IndexOffset As Integer, ByRef ArrayValue() As Single)
        Select Case DataType
            Case 1
                ConvInt2ToReal(Camp, RawData(1), ArrayValue(1 + IndexOffset))
            Case 2
                CopyArray(Camp, 1, StndProcessedData(1), ArrayValue(1 + IndexOffset))
            Case 3
                CopyArray(Camp, 1, MigratedData(1), ArrayValue(1 + IndexOffset))
        End Select
    End Sub
    ''' <summary>
    ''' Works like the other overload but moves only MaxCamp samples, which must not exceed Camp.
    ''' </summary>
    Public Sub Data_GetArray(ByVal DataType As Integer, ByVal IndexOffset As Integer, ByVal MaxCamp As Integer, ByRef ArrayValue() As Single)
        Select Case DataType
            Case 1
                ConvInt2ToReal(MaxCamp, RawData(1), ArrayValue(1 + IndexOffset))
            Case 2
                CopyArray(MaxCamp, 1, StndProcessedData(1), ArrayValue(1 + IndexOffset))
            Case 3
                CopyArray(MaxCamp, 1, MigratedData(1), ArrayValue(1 + IndexOffset))
        End Select
    End Sub
    Public Sub Data_GetAverageArray(ByVal DataType As Integer, ByVal nStep As Integer, ByRef ArrayValue() As Single)
        ' A step of 1 is a plain copy at offset 0 and skips MeanArray.
        If nStep = 1 Then
            Data_GetArray(DataType, 0, ArrayValue)
        Else
            Select Case DataType
                Case 1
                    ' Raw samples are first converted into a temporary Single array, because
                    ' MeanArray takes Single input.
                    Dim RawValue(Camp) As Single
                    ConvInt2ToReal(Camp, RawData(1), RawValue(1))
                    MeanArray(nStep, Camp, RawValue(1), ArrayValue(1))
                Case 2
                    MeanArray(nStep, Camp, StndProcessedData(1), ArrayValue(1))
                Case 3
                    MeanArray(nStep, Camp, MigratedData(1), ArrayValue(1))
            End Select
        End If
    End Sub
#Region "PROCESSING"
    Public Sub Process_Init(ByVal DataType As Integer)
        Select Case DataType
            Case 2
                ' Only type 2 is handled. The processed array is rebuilt from the raw samples and
                ' earlier processing is discarded, so this runs before the other Process_ steps on
                ' StndProcessedData.
                ConvInt2ToReal(Camp, RawData(1), StndProcessedData(1))
        End Select
    End Sub
    Public Sub Process_ClearY(ByVal Enabled As Boolean)
        If Enabled Then
            'Calcola la media e la sottrae
            Dim I As Integer, Mean As Single
            Mean = 0
            For I = 1 To Camp
                Mean += StndProcessedData(I)
            Next
            ' Example: samples 1, 2, 3 give a mean of 2 and become -1, 0, 1.
            Mean /= Camp
            For I = 1 To Camp
                StndProcessedData(I) = StndProcessedData(I) - Mean
            Next
        End If
    End Sub
    Public Sub Process_FIR(ByVal FreqMin As Single, ByVal FreqMax As Single, ByVal Enabled As Boolean)
        If Enabled Then FilterFirA(YTimeCell, FreqMin, FreqMax, Camp, StndProcessedData(1))
    End Sub
    Public Sub Process_Hilbert(ByVal DataType As Integer, ByVal Enabled As Boolean)
        If Enabled Then
            Select Case DataType
                Case 2
                    FilterHilbert(Camp, StndProcessedData(1))
                Case 3
                    FilterHilbert(Camp, MigratedData(1))
            End Select
        End If
    End Sub
    Public Sub Process_ShiftUp(ByVal IndexYOffset As Integer, ByVal Enabled As Boolean)
        If Enabled Then
            ' IndexYOffset is in parentheses, so a copy is passed by reference and the native
            ' routine cannot change the caller's variable.
            ShiftSoilcalibration(Camp, (IndexYOffset), StndProcessedData(1))
            ' Example: Camp 512 and IndexYOffset 41 give ValidCamp 472. When the step is disabled,
            ' ValidCamp keeps its earlier value.
            ValidCamp = Camp - IndexYOffset + 1
        End If
    End Sub
    Public Sub Process_BackGroundRemoval(ByVal DataType As Integer, ByVal MeanSweep() As Single, ByVal Enabled As Boolean)
        If Enabled Then
            Select Case DataType
                Case 2
                    ' The length is ValidCamp, which is 0 until Process_ShiftUp runs enabled.
                    ' MeanSweep is read from index 1.
                    BCKGRemoval(ValidCamp, StndProcessedData(1), MeanSweep(1))
                Case 3
                    BCKGRemoval(ValidCamp, MigratedData(1), MeanSweep(1))
            End Select
        End If
    End Sub
    Public Sub Process_DynamicCompensation(ByVal DataType As Integer, ByRef STC() As Single, ByVal Enabled As Boolean)
        Dim I As Integer
        If Enabled Then
            Select Case DataType
                Case 2
                    ApplySTC(Camp, StndProcessedData(1), STC(1))
                    For I = 1 To Camp
                        ' Only processed data is clamped to -9.9 to 9.9 after the STC is applied.
                        ' Migrated data is not clamped.
                        If StndProcessedData(I) > 9.9 Then
                            StndProcessedData(I) = 9.9
                        ElseIf StndProcessedData(I) < -9.9 Then
                            StndProcessedData(I) = -9.9
                        End If
                    Next
                Case 3
                    ApplySTC(Camp, MigratedData(1), STC(1))
            End Select
        End If
    End Sub
#End Region
End Class
