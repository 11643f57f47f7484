' Finds the shallowest point of a reflection in a scan window of sweeps by samples near a given
' position and depth, and can also pick the propagation velocity that best focuses it.
' GetTopHyperbole loads the window into the shared 1-based ValueStandard array and sets CampX,
' CampDepth, Camp and MyChannel. Only after that can FindTop run, because every other method reads
' those fields. FindTop builds a rectangle around the current guess and takes the strongest sample
' in each sweep. It then runs filters that mark points invalid and colour them by filter, and
' averages the points still valid into a new centre, repeating until the centre is well inside the
' rectangle.
Imports System.Windows.Forms
Imports GPRConfigurationNET
Public Class Hyperbole

    ''' <summary>
    ''' Each filter has an Enabled flag that runs it and a ClearAfter flag that removes invalid
    ''' points before the next filter. Removing points changes the neighbours seen by the spike and
    ''' derivative filters.
    ''' </summary>
    Public Enabled_FilteringTheAmplitude As Boolean = True
    Public ClearAfter_FilteringTheAmplitude As Boolean = False

    Public Enabled_FilteringTheSpikes As Boolean = True
    Public ClearAfter_FilteringTheSpikes As Boolean = False

    Public Enabled_FilteringThePhase As Boolean = True
    Public ClearAfter_FilteringThePhase As Boolean = False

    Public Enabled_FilteringTheDerivate As Boolean = True
    Public ClearAfter_FilteringTheDerivate As Boolean = False

    Public Enabled_FilteringTheDepth As Boolean = True
    Public ClearAfter_FilteringTheDepth As Boolean = False

    ''' <summary>
    ''' CoeffThresholdAmplitude scales the middle sorted amplitude into the rejection threshold.
    ''' CoeffThresholdLambda scales StandardPropVel/(Freq_MHz·1e6) into the vertical half-height of
    ''' the search rectangle.
    ''' </summary>
    Public CoeffThresholdAmplitude As Single = 0.4
    Public CoeffThresholdLambda As Single = 0.6

    ''' <summary>
    ''' Horizontal half-width of the search rectangle, in the same units as XCell; DefineRectangle
    ''' divides it by XCell to get sweeps.
    ''' </summary>
    Public XTreshold As Single = 0.3


    Dim MyChannel As GPR_SYSTEM_Channel

    ''' <summary>
    ''' Inclusive sweep and sample bounds of the current search rectangle, clamped to 1..CampX and
    ''' 1..CampDepth. FindMaxCollection reads them, and FindTop measures the centre's distance to
    ''' them.
    ''' </summary>
    Dim IdSWeep1 As Integer
    Dim IdSweep2 As Integer
    Dim IdSample1 As Integer
    Dim IdSample2 As Integer
    ''' <summary>
    ''' One Marker per sweep of the rectangle, in sweep order, holding the strongest sample of that
    ''' sweep.
    ''' </summary>
    Dim Points As Collection
    Dim Lambda As Single

    ''' <summary>
    ''' Scan window flattened sweep by sweep, CampDepth samples each, used from index 1 to Camp;
    ''' index 0 is unused.
    ''' </summary>
    Dim ValueStandard() As Single
    Dim Camp As Integer
    Dim CampX As Integer
    Dim CampDepth As Integer

    Private Declare Sub ConvInt2ToReal Lib "GredDXIF6.DLL" (ByRef Camp As Integer, ByRef J2Buffer As Short, ByRef Value As Single)
    Private Declare Sub GetMask Lib "GredProcesKernelF6.DLL" (ByRef IdSample As Integer, ByRef Camp As Integer, ByRef Hyp As Integer)
    ''' <summary>
    ''' GetMask takes no velocity or geometry, so Data_GetMigratedValue calls ComputeMask with them
    ''' before each GetMask.
    ''' </summary>
    Private Declare Sub ComputeMask Lib "GredProcesKernelF6.DLL" (ByRef WndWidth As Integer, ByRef IndexYOffset As Integer, ByRef CampY As Integer, ByRef DBistatic As Single, ByRef PropVel As Single, ByRef XCell As Single, ByRef YCell As Single, ByRef YTimeCell As Single, ByRef XTx As Single, ByRef YTx As Single, ByRef XRx As Single, ByRef YRx As Single)

    ''' <summary>
    ''' X, Depth and PropVel go in as the starting guess and come back as the found top and, when
    ''' estimated, the velocity. The window is X±0.8 and depths 0 to 3.
    ''' </summary>
    Public Sub GetTopHyperbole(ByVal DataManager As DataManager, ByVal Channel As GPR_SYSTEM_Channel, ByRef X As Single, ByRef Depth As Single, ByRef PropVel As Single)

        MyChannel = Channel

        Dim ZTmp, Dist As Single
        Dim ZStart, ZStop As Single
        Dim XStart, XStop As Single
        Dim DepthArray() As Single
        Dim IdSweep, IdSample As Integer
        Dim ZArray() As Short
        Dim MyMarker As Marker

        'definisce un area
        XStart = X - 0.8
        XStop = X + 0.8

        ZStart = 0.0
        ZStop = 3

        ReDim DepthArray(0)
        ReDim ZArray(0)
        ' DepthArray(1..CampDepth) and ZArray(1..Camp) are read afterwards, so both are treated as
        ' 1-based.
        DataManager.GetBscan(Channel.Id, MyVar.StdProcessData, XStart, XStop, ZStart, ZStop, CampX, CampDepth, DepthArray, ZArray)

        Camp = CampX * CampDepth
        ReDim ValueStandard(Camp)
        ' ZArray(1) and ValueStandard(1) are passed by reference so the native routine works on
        ' Camp consecutive elements from index 1.
        ConvInt2ToReal(Camp, ZArray(1), ValueStandard(1))

        ' X lies 0.8 past XStart, so with XCell 0.02 this gives 0.8/0.02 + 1 = 41, and the line
        ' after FindTop maps sweep 41 back to exactly X.
        IdSweep = (X - XStart) / Channel.XCell + 1
        IdSample = 0
        Dist = 1000
        ' Snaps the requested depth to the nearest sample by scanning the depth axis.
        For i = 1 To CampDepth
            ZTmp = Math.Abs(DepthArray(i) - Depth)
            If ZTmp < Dist Then
                IdSample = i
                Dist = ZTmp
            End If
        Next
        MyMarker = FindTop(IdSweep, IdSample, PropVel)

        X = XStart + (MyMarker.IdSweep - 1) * Channel.XCell
        Depth = DepthArray(MyMarker.IdSample)

    End Sub

    ''' <summary>
    ''' Depends on the fields set by GetTopHyperbole. PropVel is only overwritten when the final
    ''' centre is at least 3 cells inside every rectangle edge.
    ''' </summary>
    Public Function FindTop(ByVal IdSweep As Integer, ByVal IdSample As Integer, ByRef PropVel As Single) As Marker

        Dim NewMarker As Marker
        Dim Retry As Integer
        Dim Dist As Single

        Dist = 0
        NewMarker = New Marker
        NewMarker.IdSweep = IdSweep
        NewMarker.IdSample = IdSample
        Retry = 0
        ' At most three passes. Each pass re-centres the rectangle on the previous average, so a
        ' top found near an edge gets another try.
        Do While Dist < 3.0 And Retry < 3
            '------------------------------------------------------------------------------
            Retry = Retry + 1
            '------------------------------------------------------------------------------

            Points = New Collection

            ' With StandardPropVel 1e8 and Freq_MHz 500, this gives 0.6·1e8/500·1e-6 = 0.12.
            Lambda = CoeffThresholdLambda * MyVar.StandardPropVel / MyChannel.Freq_MHz * 0.000001

            DefineRectangle(NewMarker.IdSweep, NewMarker.IdSample)

            FindMaxCollection()

            ' The order matters because later filters see the validity and, when cleared, the
            ' point list left by earlier ones.
            If Enabled_FilteringTheAmplitude Then FilteringTheAmplitude()
            If ClearAfter_FilteringTheAmplitude Then ClearCollection()

            If Enabled_FilteringTheSpikes Then FilteringTheSpikes()
            If ClearAfter_FilteringTheSpikes Then ClearCollection()

            If Enabled_FilteringThePhase Then FilteringThePhase()
            If ClearAfter_FilteringThePhase Then ClearCollection()

            If Enabled_FilteringTheDerivate Then FilteringTheDerivate()
            If ClearAfter_FilteringTheDerivate Then ClearCollection()

            If Enabled_FilteringTheDepth Then FilteringTheDepth()
            If ClearAfter_FilteringTheDepth Then ClearCollection()

            AverageTop(NewMarker.IdSweep, NewMarker.IdSample)

            ' Dist is the centre's smallest distance to any of the four edges, mixing sweeps and
            ' samples. A value of 3 or more ends the loop.
            Dist = Math.Abs(NewMarker.IdSweep - IdSWeep1)
            Dist = Math.Min(Dist, Math.Abs(NewMarker.IdSweep - IdSweep2))
            Dist = Math.Min(Dist, Math.Abs(NewMarker.IdSample - IdSample1))
            Dist = Math.Min(Dist, Math.Abs(NewMarker.IdSample - IdSample2))

            Application.DoEvents()

            ' Application.DoEvents lets the form process pending messages during the long velocity
            ' scan.
            If Dist >= 3 Then
                'Se sono un borderline cerco la velocità caratteristica
                PropVel = CSng(ExtimatePropVel(MyChannel, NewMarker.IdSweep, NewMarker.IdSample))
                Application.DoEvents()
            End If

        Loop

        Return NewMarker

    End Function


    ''' <summary>
    ''' Tries every point of the 7×7 block around the centre and keeps the velocity whose focused
    ''' value is highest. If no focused value is positive, StandardPropVel is returned.
    ''' </summary>
    Private Function ExtimatePropVel(ByVal Channel As GPR_SYSTEM_Channel,
                                ByVal IdSweep As Integer,
                                ByVal IdSample As Integer)
        Dim I, J As Integer
        Dim PropVel As Object, TmpPropVel As Single
        Dim VMax, TmpVMax As Single

        'Valore iniziale valore normale di velocità di propagazione 
        PropVel = MyVar.StandardPropVel
        VMax = 0

        For I = IdSweep - 3 To IdSweep + 3
            For J = IdSample - 3 To IdSample + 3
                FindPropVel(I, J, TmpPropVel, TmpVMax)
                If TmpVMax > VMax Then
                    'Aggiorno il massimo se è diverso dalla soglia 
                    VMax = TmpVMax
                    PropVel = TmpPropVel
                End If
            Next
        Next

        Return PropVel

    End Function


    ''' <summary>
    ''' Scans 111 velocities, 70e6 to 180e6 in steps of 1e6. Only positive values count, so with
    ''' none, Vmax stays 0 and PropVel stays 1e8.
    ''' </summary>
    Private Sub FindPropVel(ByVal IdSweep As Integer, ByVal IdSample As Integer, ByRef PropVel As Single, ByRef Vmax As Single)

        Dim thisPropVel, v As Single

        Dim StepPV As Integer

        Vmax = 0.0
        PropVel = 1.0E+08
        For StepPV = 70 To 180
            thisPropVel = StepPV * 1000000
            v = Data_GetMigratedValue(thisPropVel, IdSweep, IdSample)
            If v > Vmax Then
                Vmax = v
                PropVel = thisPropVel
            End If
        Next

    End Sub

    ''' <summary>
    ''' Averages 49 values along a curve through the given point: the point itself plus 24 sweeps on
    ''' each side. A 7×7 search with 111 velocities therefore makes 5439 mask computations.
    ''' </summary>
    Private Function Data_GetMigratedValue(ByVal ThisPropVel As Single, ByVal IdSweep As Integer, ByVal IdSample As Integer) As Single

        Dim I As Integer
        Dim Hyper() As Integer
        Dim Hyp As Integer
        Dim Tmp As Single
        Dim WndWidth As Integer
        '------------------------------------------------------------------------------
        WndWidth = 24
        WndWidth = 2 * 12
        '------------------------------------------------------------------------------

        ComputeMask(WndWidth, 1, CampDepth, 0.0, ThisPropVel,
                    MyChannel.XCell, MyChannel.YCell, MyChannel.YTimeCell,
                    MyChannel.MyTX.Xs, MyChannel.MyTX.Ys, MyChannel.MyRx.Xs, MyChannel.MyRx.Ys)

        ' Hyper(1..WndWidth) are read as the sample index to use at sweep offsets 1..WndWidth. The
        ' same sample is used on the left and right sides.
        ReDim Hyper(WndWidth)
        GetMask(IdSample, WndWidth, Hyper(1))

        Tmp = Data_GetValue(IdSweep, IdSample)

        For I = 1 To WndWidth
            Hyp = Hyper(I)
            Tmp = Tmp + Data_GetValue(IdSweep - I, Hyp) + Data_GetValue(IdSweep + I, Hyp)
        Next
        ' Reads beyond the window count as zero but still count in the 49 divisor, so focusing
        ' near an edge yields smaller averages.
        Tmp = Tmp / (2 * WndWidth + 1)

        Data_GetMigratedValue = Tmp

    End Function

    Private Function Data_GetValue(ByVal IdSweep As Integer, ByVal IdSample As Integer) As Single
        Dim PData As Integer
        ' Samples are stored sweep by sweep, CampDepth per sweep, 1-based. Sweep 3, sample 5 with
        ' CampDepth 100 gives index 205. Indices outside 1..Camp, or samples below CampDepth, read
        ' as zero, so the window may run past the scan edges.
        PData = (IdSweep - 1) * CampDepth + IdSample
        Data_GetValue = 0.0
        If PData <= Camp And PData > 0 And IdSample <= CampDepth Then Data_GetValue = ValueStandard(PData)
    End Function


    ''' <summary>
    ''' Walks backwards so removing an item does not shift the indices still to be visited.
    ''' </summary>
    Private Sub ClearCollection()
        For I = Points.Count To 1 Step -1
            If Not Points.Item(I).valid Then Points.Remove(I)
        Next
    End Sub


    ''' <summary>
    ''' For example, XTreshold 0.3 and XCell 0.02 give ±15 sweeps, and Lambda 0.12 with YCell 0.01
    ''' gives ±12 samples.
    ''' </summary>
    Private Sub DefineRectangle(ByVal IdSweep As Integer, ByVal IdSample As Integer)

        IdSWeep1 = CInt(IdSweep - XTreshold / MyChannel.XCell)
        IdSweep2 = CInt(IdSweep + XTreshold / MyChannel.XCell)
        IdSample1 = CInt(IdSample - Lambda / MyChannel.YCell)
        IdSample2 = CInt(IdSample + Lambda / MyChannel.YCell)
        IdSWeep1 = Math.Max(IdSWeep1, 1)
        IdSweep2 = Math.Min(IdSweep2, CampX)
        IdSample1 = Math.Max(IdSample1, 1)
        IdSample2 = Math.Min(IdSample2, CampDepth)

    End Sub

    ''' <summary>
    ''' The clamping done in DefineRectangle keeps Rif inside 1..Camp, so it indexes ValueStandard
    ''' directly.
    ''' </summary>
    Private Sub FindMaxCollection()

        Dim MyMarker As Marker
        Dim I, J As Integer
        Dim Rif As Integer

        Points.Clear()
        For I = IdSWeep1 To IdSweep2
            'Appena cambia la linea resetto il massimo 
            MyMarker = New Marker
            MyMarker.IdSweep = I
            MyMarker.value = 0
            MyMarker.Valid = True
            For J = IdSample1 To IdSample2
                Rif = (I - 1) * CampDepth + J
                ' Because the comparison is strict, ties keep the shallowest sample, and a sweep
                ' of zeros keeps value 0.
                If Math.Abs(ValueStandard(Rif)) > Math.Abs(MyMarker.value) Then
                    'Aggiorno il massimo se è diverso dalla soglia 
                    MyMarker.value = ValueStandard(Rif)
                    MyMarker.IdSample = J
                End If
            Next
            Points.Add(MyMarker)
        Next

    End Sub

    ''' <summary>
    ''' Builds an ascending list by insertion. Equal values go before existing ones, and the inner
    ''' loop always stops because the value is at most the last entry.
    ''' </summary>
    Private Sub FilteringTheAmplitude()

        Dim UpperValue As Single
        Dim Values() As Single
        Dim ValuesCollection As Collection
        Dim I, J As Integer

        'Trovo valore ampiezza "top", se stessa ampiezza (1 valore)
        UpperValue = 0
        ValuesCollection = New Collection
        ReDim Values(Points.Count)

        'Calcola il valore assoluto di ampiezza dei via via dei punti
        For I = 1 To Points.Count
            Values(I) = Math.Abs(Points.Item(I).value)
            If ValuesCollection.Count = 0 Then
                ValuesCollection.Add(Values(I))
            Else
                If Values(I) > ValuesCollection.Item(ValuesCollection.Count) Then
                    'Appending a new value
                    ValuesCollection.Add(Values(I))
                Else
                    J = 1
                    Do While Values(I) > ValuesCollection.Item(J)
                        J = J + 1
                    Loop
                    ValuesCollection.Add(Values(I), , J)
                End If
            End If

        Next

        ' For example, amplitudes 1,3,5,7,9,11 give index 3, value 5, and a threshold of 5·0.4 =
        ' 2, so only the point with amplitude 1 is marked.
        UpperValue = (ValuesCollection.Item(Math.Max(ValuesCollection.Count / 2, 1))) * CoeffThresholdAmplitude


        'toglie gli ammassi inferiori al valore del percentile
        For I = Points.Count To 1 Step -1
            If Math.Abs(Points.Item(I).value) < UpperValue Then
                ' Colour is set only if the point was still valid, so the first filter to reject a
                ' point decides its colour.
                If Points.Item(I).Valid Then Points.Item(I).Color = Drawing.Color.Red
                Points.Item(I).Valid = False
            End If
        Next

    End Sub

    Private Sub FilteringTheSpikes()

        Dim SlopeAfter As Single
        Dim SlopeBefore As Single
        Dim I As Integer
        Dim MinimumSlopeToSelect As Single

        'Gap Huge
        MinimumSlopeToSelect = 3.0
        ' Slopes are in samples per sweep. Points with samples 10, 20, 11 on consecutive sweeps
        ' give slopes +10 and −9, so the middle point is marked as a spike.
        For I = 2 To Points.Count - 1
            SlopeBefore = CSng(
                Points.Item(I).IdSample - Points.Item(I - 1).IdSample) /
                (Points.Item(I).IdSweep - Points.Item(I - 1).IdSweep)

            SlopeAfter = CSng(
                Points.Item(I + 1).IdSample - Points.Item(I).IdSample) /
                (Points.Item(I + 1).IdSweep - Points.Item(I).IdSweep)


            'Se è abbastanza carting (tg minima) e se BEFORE e AFTER sono di segno opposto 
            If (Math.Abs(SlopeBefore) >= MinimumSlopeToSelect) And (Math.Abs(SlopeAfter) >= MinimumSlopeToSelect) And
                       SlopeBefore * SlopeAfter < 0.0 Then
                If Points.Item(I).Valid Then Points.Item(I).Color = Drawing.Color.Yellow
                Points.Item(I).Valid = False
            End If

        Next

        For I = Points.Count To 1 Step -1
        Next

    End Sub


    Private Sub FilteringThePhase()

        Dim AuxR As Single
        Dim I As Integer
        Dim RifPhase As Single

        ' The sum of signs gives the majority polarity. With signs +,+,− it is 1 and the negative
        ' point is marked. On a tie it is 0, and no point is marked.
        For I = 1 To Points.Count
            RifPhase = RifPhase + Math.Sign(Points.Item(I).value)
        Next

        For I = Points.Count To 1 Step -1
            AuxR = Points.Item(I).Value * RifPhase
            If AuxR < 0.0 Then
                If Points.Item(I).Valid Then Points.Item(I).Color = Drawing.Color.Fuchsia
                Points.Item(I).Valid = False
            End If
        Next

    End Sub


    Private Sub FilteringTheDerivate()

        Dim I, At, Before, After, InfMin As Integer
        Dim Derivate As Single

        'Controllo che ci sia abbastanza densità di punti

        InfMin = 1
        ' The first sum telescopes to s(I) − s(max(I−4,1)) and the second to s(min(I+1,n)) −
        ' s(min(I+4,n)), where s is IdSample. With samples 20,15,12,10,9,10,12,15,20, point 8
        ' gives 15−10 = 5 > 0.1 and is marked, and point 2 gives 12−10 = 2 on the second test.
        ' Apex point 5 passes both tests.
        For I = InfMin To Points.Count
            Derivate = 0.0
            For At = 0 To 3
                Before = Math.Max(I - At, 1)
                After = Math.Max(Before - 1, 1)
                Derivate = Derivate + Points.Item(Before).IdSample - Points.Item(After).IdSample
            Next
            If Derivate > 0.1 Then
                If Points.Item(I).Valid Then Points.Item(I).Color = Drawing.Color.Aquamarine
                Points.Item(I).Valid = False
            End If

            Derivate = 0.0
            For At = 1 To 3
                Before = Math.Min(I + At, Points.Count)
                After = Math.Min(Before + 1, Points.Count)
                Derivate = Derivate + Points.Item(Before).IdSample - Points.Item(After).IdSample
            Next
            If Derivate > 0.1 Then
                If Points.Item(I).Valid Then Points.Item(I).Color = Drawing.Color.Aquamarine
                Points.Item(I).Valid = False
            End If
        Next


    End Sub


    Private Sub FilteringTheDepth()

        Dim I, IdSampleTip As Integer
        IdSampleTip = MyChannel.NSamples

        'Toglie la punta come ultimo punto 

        For I = 1 To Points.Count
            ' Only valid points set the tip, which starts at NSamples.
            If Points.Item(I).Valid Then
                IdSampleTip = Math.Min(IdSampleTip, Points.Item(I).IdSample)
            End If
        Next

        ' Every point deeper than the shallowest valid sample is marked. With valid samples
        ' 12,10,10,11, only the two at 10 remain.
        For I = Points.Count To 1 Step -1
            If Points.Item(I).IdSample > IdSampleTip Then
                If Points.Item(I).Valid Then Points.Item(I).Color = Drawing.Color.Blue
                Points.Item(I).Valid = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' The averaged sweep and sample become FindTop's new centre and the next pass's rectangle
    ''' centre.
    ''' </summary>
    Private Sub AverageTop(ByRef IdSweep As Integer, ByRef IDSample As Integer)

        Dim I, N, IdSweep0, IdSample0 As Integer

        IdSweep0 = IdSweep
        IdSample0 = IDSample
        IdSweep = 0
        IDSample = 0
        N = 0
        For I = 1 To Points.Count
            If Points.Item(I).valid Then
                IdSweep = IdSweep + Points.Item(I).IdSweep
                IDSample = IDSample + Points.Item(I).IDSample
                N = N + 1
            End If
        Next
        ' Assigning to an Integer rounds to nearest, with halves going to even. If no point is
        ' valid, the centre stays where it was.
        IdSweep = IdSweep / Math.Max(N, 1)
        IDSample = IDSample / Math.Max(N, 1)
        If N = 0 Then IdSweep = IdSweep0 : IDSample = IdSample0

    End Sub

End Class
