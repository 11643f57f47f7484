' Builds and stores the trajectory of one survey swath as timed UTM markers, fed either by GPS
' fixes through AddUTMPositionPoint or by encoder distances along LineZero through AddRadarCoord,
' each dropping points too close to the last kept marker. SetLineZero must be called first, since
' adding encoder points, restoring and writing all read the LineZero field. EndPhase closes the
' swath with one extrapolated marker and writes the file, and ApplyNewGridTrajectoryToCurrentSwath
' re-projects the existing markers onto LineZero and rewrites it. RestoreFromFile and
' GetCurrentSwathInfo read back the tagged text format that WriteOnFile produces, and the first
' write keeps the earlier file as a _0 copy.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports GPRConfigurationNET
''' <summary>
''' Keeps the survey-line path as markers in Points(1) to Points(NMarkers); slot 0 is never used.
''' New markers are built in slot NMarkers + 1 before NMarkers is raised, so NMarkers must stay
''' below Max__Markers: the adds stop at Max__Markers - 1, which leaves EndPhase its slot.
''' </summary>
Public Class TrajectoryManager

    Private Const Max__Markers As Integer = 60000

    ''' <summary>
    ''' Subtracted from every incoming timestamp, so marker Time values are relative to it; saved
    ''' with ReferenceRadarTimeStamp under &lt;SYNCHRO&gt;.
    ''' </summary>
    Public ReferenceTimeStamp As Double
    Public ReferenceRadarTimeStamp As Double
    Public FirstTimeStamp As Double
    ''' <summary>
    ''' Relative time of the latest GPS fix that passed the 0.01 time check, set even when that fix
    ''' is then rejected for its jump.
    ''' </summary>
    Public LastTimeStamp As Double
    Public NMarkers As Integer
    Public Points(Max__Markers) As Marker
    Public GPSEnabled As Boolean
    Public AcqRadarPull As Boolean = False
    Public ZoneUTM As Integer = 0
    Public HemisphereUTM As Integer = 1
    ''' <summary>
    ''' Copied into the DataAcquiring flag of each marker added by AddUTMPositionPoint or
    ''' AddRadarCoord.
    ''' </summary>
    Public DataAcquiring As Boolean = True

    Private ExternalDeviceSystem As String = "ENCODER"
    Private MinNumSatellites As Integer = 5

    Private ApplicationPath As String

    Private TDirection As Boolean = False
    Private LineZero As LineZero

    Private Declare Function GeoConv_GGA_To_Geodetic_Deg Lib "GeoConv2.dll" (ByRef latDEG As Integer, ByRef latMIN As Double, ByRef lonDEG As Integer, ByRef lonMIN As Double, ByRef Latitude As Double, ByRef Longitude As Double) As Integer
    Private Declare Function GeoConv_Geodetic_Deg_To_UTM Lib "GeoConv2.dll" (ByRef Latitude As Double, ByRef Longitude As Double, ByRef ZoneUTM As Integer, ByRef HemisphereUTM As Integer, ByRef XUtm As Double, ByRef YUtm As Double) As Integer
    Private Declare Function GeoConv_Longitude_to_String Lib "GeoConv2.dll" (ByRef in_longitude As Double, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef Str As String, ByRef strSize As Integer, ByRef use_NSEW As Boolean, ByRef use_Minutes As Boolean, ByRef use_Seconds As Boolean) As Integer
    Private Declare Function GeoConv_Latitude_to_String Lib "GeoConv2.dll" (ByRef in_latitude As Double, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef Str As String, ByRef strSize As Integer, ByRef use_NSEW As Boolean, ByRef use_Minutes As Boolean, ByRef use_Seconds As Boolean) As Integer
    Private Declare Sub SetArrayConfig Lib "GredProcesKernelF6.dll" (ByRef NChannels As Integer, ByRef XBias As Single, ByRef YBias As Single)

    ''' <summary>
    ''' Fills every slot from 1 to Max__Markers with a new Marker and empties the trajectory, unlike
    ''' Clear, which only resets the count.
    ''' </summary>
    Public Sub ResetData()
        Dim i As Integer
        For i = 1 To Max__Markers
            Points(i) = New Marker
        Next i
        NMarkers = 0
    End Sub

    ''' <summary>
    ''' Adds one closing marker by straight-line extrapolation from the last two markers, then
    ''' writes the file; with fewer than two markers it only writes.
    ''' </summary>
    Public Sub EndPhase(ByVal LastTimeStamp As Double, ByVal FileGec As String)

        Dim Delta As Single

        Delta = 2.0#

        ' Delta is the gap to LastTimeStamp in units of the last marker spacing: markers at 10 and
        ' 12 with LastTimeStamp 13 give Delta 0.5 and a new marker at time 13, with X, Y and Z
        ' pushed half a step further along the last segment. Because of Math.Abs, a LastTimeStamp
        ' before the last marker still extrapolates forward.
        If NMarkers > 1 Then
            Delta = Math.Abs((LastTimeStamp - Points(NMarkers).Time) / (Points(NMarkers).Time - Points(NMarkers - 1).Time))

            Points(NMarkers + 1).Time = Points(NMarkers).Time + (Points(NMarkers).Time - Points(NMarkers - 1).Time) * Delta
            Points(NMarkers + 1).XH = Points(NMarkers).XH + (Points(NMarkers).XH - Points(NMarkers - 1).XH) * Delta
            Points(NMarkers + 1).YH = Points(NMarkers).YH + (Points(NMarkers).YH - Points(NMarkers - 1).YH) * Delta
            Points(NMarkers + 1).ZH = Points(NMarkers).ZH + (Points(NMarkers).ZH - Points(NMarkers - 1).ZH) * Delta

            Points(NMarkers + 1).DataAcquiring = True
            NMarkers = NMarkers + 1
        End If

        WriteOnFile(FileGec)

    End Sub

    ''' <summary>
    ''' Recomputes every marker's position from its distance along the path, so the swath follows
    ''' LineZero exactly and can be stretched to NewLenght.
    ''' </summary>
    Public Sub ApplyNewGridTrajectoryToCurrentSwath(ByVal FileGec As String, ByVal NewLenght As Single, ByVal LineZero As LineZero)
        Dim i As Integer

        ' CurvAbs(i) is the horizontal distance along the polyline from marker 1 to marker i; Z is
        ' ignored.
        Dim CurvAbs(NMarkers) As Single
        CurvAbs(1) = 0.0#
        For i = 2 To NMarkers
            CurvAbs(i) = CurvAbs(i - 1) + Math.Sqrt((Points(i).XH - Points(i - 1).XH) * (Points(i).XH - Points(i - 1).XH) + (Points(i).YH - Points(i - 1).YH) * (Points(i).YH - Points(i - 1).YH))
        Next i
        ' Scaling makes the last marker land at NewLenght: a path of 40 with NewLenght 50
        ' multiplies every distance by 1.25. A NewLenght of 0.001 or less keeps the original
        ' distances.
        If NewLenght > 0.001 Then
            Dim ScaleFactor As Single = NewLenght / CurvAbs(NMarkers)
            For i = 1 To NMarkers
                CurvAbs(i) = CurvAbs(i) * ScaleFactor
            Next
        End If
        ' The LineZero argument does the mapping and overwrites XH, YH and ZH in place;
        ' WriteOnFile still takes its header from the LineZero field.
        For i = 1 To NMarkers
            LineZero.GetUtmPosition(CurvAbs(i), Points(i).XH, Points(i).YH, Points(i).ZH)
        Next i
        WriteOnFile(FileGec)
    End Sub

    ''' <summary>
    ''' Writes the header tags, each followed by its values on the next line, then the marker count
    ''' and one line per marker. &lt;VALID_MARKERS_SWEEP&gt; must stay last among the tags, because
    ''' the readers stop scanning there and read the count next.
    ''' </summary>
    Private Sub WriteOnFile(ByVal FileGec As String)

        Dim NFileW As Integer
        Dim j As Integer
        Dim FileGec_0 As String

        FileGec_0 = FileGec & "_0"

        ' The copy is made only once, so the _0 file keeps the content from before the first
        ' rewrite, which GetCurrentSwathInfo reads as original data.
        If My.Computer.FileSystem.FileExists(FileGec) And Not My.Computer.FileSystem.FileExists(FileGec_0) Then
            My.Computer.FileSystem.CopyFile(FileGec, FileGec_0)
        End If

        NFileW = FreeFile()
        FileOpen(NFileW, FileGec, OpenMode.Output)

        PrintLine(NFileW, "<VERSION>")
        PrintLine(NFileW, "07.00.000")

        If GPSEnabled Then
            PrintLine(NFileW, "<GPS ENABLED>")
        End If

        If LineZero.CurrentInversion Then
            PrintLine(NFileW, "<INVERTED DIRECTION>")
        End If

        If AcqRadarPull Then
            PrintLine(NFileW, "<ACQ PULL>")
        End If

        If LineZero.CurrentDirection = "T" Then
            PrintLine(NFileW, "<T DIRECTION>")
        Else
            PrintLine(NFileW, "<L DIRECTION>")
        End If


        PrintLine(NFileW, "<T/L COORDINATES>")
        ' WriteLine writes the values comma-separated, matching the Input calls that read them
        ' back.
        WriteLine(NFileW, LineZero.CurrentTCoord0, LineZero.CurrentLCoord0)

        PrintLine(NFileW, "<UTM_ZONE>")
        WriteLine(NFileW, ZoneUTM, HemisphereUTM)

        PrintLine(NFileW, "<SYNCHRO>")
        WriteLine(NFileW, ReferenceTimeStamp, ReferenceRadarTimeStamp)
        PrintLine(NFileW, "<VALID_MARKERS_SWEEP>")
        WriteLine(NFileW, NMarkers)

        For j = 1 To NMarkers
            WriteLine(NFileW, Points(j).Time, Points(j).XH, Points(j).YH, Points(j).ZH)
        Next j

        FileClose(NFileW)

    End Sub

    ''' <summary>
    ''' Loads flags, header values and markers from a file written by WriteOnFile; a missing file
    ''' leaves everything unchanged.
    ''' </summary>
    Public Sub RestoreFromFile(ByVal SystemConfig As GPR_System_Configuration, ByVal FileGec As String)

        Dim NFileR As Integer
        Dim i As Integer
        Dim String_Read As String

        If My.Computer.FileSystem.FileExists(FileGec) Then

            ' Flags are reset because a tag only sets them when present; ZoneUTM, HemisphereUTM,
            ' ReferenceRadarTimeStamp and the T/L coordinates instead keep their previous values
            ' when their tags are missing.
            LineZero.CurrentDirection = "L"
            LineZero.CurrentInversion = False
            AcqRadarPull = False
            ' ReferenceTimeStamp stays 0 when the file has no <SYNCHRO> line.
            ReferenceTimeStamp = 0.0#
            GPSEnabled = False
            NMarkers = 0

            NFileR = FreeFile()
            FileOpen(NFileR, FileGec, OpenMode.Input)
            Try
                String_Read = ""
                ' If a file has no <VALID_MARKERS_SWEEP> line, LineInput reaches the end of the file
                ' and raises an error; the file is closed all the same.
                While String_Read <> "<VALID_MARKERS_SWEEP>"
                    String_Read = LineInput(NFileR)
                    If String_Read = "<INVERTED DIRECTION>" Then
                        LineZero.CurrentInversion = True
                    End If
                    If String_Read = "<ACQ PULL>" Then
                        AcqRadarPull = True
                    End If
                    If String_Read = "<GPS ENABLED>" Then
                        GPSEnabled = True
                    End If
                    If String_Read = "<T DIRECTION>" Then
                        LineZero.CurrentDirection = "T"
                    End If
                    If String_Read = "<T/L COORDINATES>" Then
                        Input(NFileR, LineZero.CurrentTCoord0)
                        Input(NFileR, LineZero.CurrentLCoord0)
                    End If
                    If String_Read = "<UTM_ZONE>" Then
                        Input(NFileR, ZoneUTM)
                        Input(NFileR, HemisphereUTM)
                    End If
                    If String_Read = "<SYNCHRO>" Then
                        Input(NFileR, ReferenceTimeStamp)
                        Input(NFileR, ReferenceRadarTimeStamp)
                    End If
                End While

                Input(NFileR, NMarkers)
                For i = 1 To NMarkers
                    Points(i) = New Marker
                    Input(NFileR, Points(i).Time)
                    Input(NFileR, Points(i).XH)
                    Input(NFileR, Points(i).YH)
                    Input(NFileR, Points(i).ZH)
                    Points(i).DataAcquiring = True
                Next i
            Finally
                FileClose(NFileR)
            End Try

        End If

    End Sub

    ''' <summary>
    ''' With OriginalData set and a _0 copy present, reads direction, inversion and T/L origin from
    ''' that copy; otherwise returns the LineZero field's current values. Always returns 0.
    ''' </summary>
    Public Function GetCurrentSwathInfo(ByVal OriginalData As Boolean, ByRef FileGec_0 As String, ByRef Direction As String, ByRef InvertedDirection As Boolean, _
                                        ByRef TCoord As Single, ByRef LCoord As Single) As Integer
        Dim NFileR As Integer
        Dim String_Read As String

        If Not OriginalData Or Not My.Computer.FileSystem.FileExists(FileGec_0) Then

            Direction = LineZero.CurrentDirection
            InvertedDirection = LineZero.CurrentInversion
            TCoord = LineZero.CurrentTCoord0
            LCoord = LineZero.CurrentLCoord0

        Else

            ' Defaults apply when a tag is absent from the copy; TCoord and LCoord keep whatever
            ' the caller passed if <T/L COORDINATES> is missing.
            InvertedDirection = False
            Direction = "L"

            NFileR = FreeFile()
            FileOpen(NFileR, FileGec_0, OpenMode.Input)
            Try
                String_Read = ""

                While String_Read <> "<VALID_MARKERS_SWEEP>"
                    String_Read = LineInput(NFileR)
                    If String_Read = "<INVERTED DIRECTION>" Then
                        InvertedDirection = True
                    End If
                    If String_Read = "<T DIRECTION>" Then
                        Direction = "T"
                    End If
                    If String_Read = "<T/L COORDINATES>" Then
                        Input(NFileR, TCoord)
                        Input(NFileR, LCoord)
                    End If
                End While
            Finally
                FileClose(NFileR)
            End Try

        End If

        GetCurrentSwathInfo = 0

    End Function

    Public Sub SetReferenceTimeStamp(ByVal Reference_Time_Stamp As Double)
        ReferenceTimeStamp = Reference_Time_Stamp
    End Sub

    ''' <summary>
    ''' Must be called before the methods that use the LineZero field.
    ''' </summary>
    Public Sub SetLineZero(ByRef Line_Zero As LineZero)
        LineZero = Line_Zero
    End Sub

    ''' <summary>
    ''' Only resets the count; marker slots keep their old values and are overwritten as new points
    ''' arrive.
    ''' </summary>
    Public Sub Clear()
        NMarkers = 0
    End Sub

    ''' <summary>
    ''' The first fix is always kept. Returns 0 when a fix is kept or ignored, and
    ''' Error_JumpPosition when it fails the jump check.
    ''' </summary>
    Public Function AddUTMPositionPoint(ByVal TimeStamp As Double, ByVal XH As Double, ByVal YH As Double, ByVal ZH As Double, ByVal Zone As Integer, ByVal Hemisphere As Integer) As Integer
        Dim Tempo As Double
        Dim Dato As Double
        Dim Delta As Double
        Dim ReturnCode As Integer

        ZoneUTM = Zone
        HemisphereUTM = Hemisphere

        GPSEnabled = True
        ReturnCode = 0
        If NMarkers = 0 Then
            NMarkers = NMarkers + 1
            Points(NMarkers).Time = TimeStamp - ReferenceTimeStamp
            LastTimeStamp = Points(NMarkers).Time
            Points(NMarkers).XH = XH
            Points(NMarkers).YH = YH
            Points(NMarkers).ZH = ZH
            Points(NMarkers).DataAcquiring = DataAcquiring
            Points(NMarkers).Index = NMarkers

            ModuleGeographical.UpdateLastMarker(Points(NMarkers).Time, Points(NMarkers).XH, Points(NMarkers).YH, Points(NMarkers).ZH)
        Else
            ' A fix that is not later than the last kept marker by more than 0.01 is ignored
            ' without error and leaves NMarkers unchanged.
            If TimeStamp - ReferenceTimeStamp > Points(NMarkers).Time + 0.01 Then
                Points(NMarkers + 1).Time = TimeStamp - ReferenceTimeStamp
                LastTimeStamp = Points(NMarkers + 1).Time
                Points(NMarkers + 1).XH = XH
                Points(NMarkers + 1).YH = YH
                Points(NMarkers + 1).ZH = ZH
                Points(NMarkers + 1).DataAcquiring = DataAcquiring
                ' The 1.0E-16 keeps the division defined. Example: last marker at (0, 0), time
                ' 1.0, and a new fix at (3, 4), time 1.5, give Dato 5, Delta 0.5 and Tempo 10,
                ' kept if 10 is below Max_Trj_Acceleration and 5 is above Min_Markers_Range_GPS.
                Delta = Math.Abs(Points(NMarkers).Time - Points(NMarkers + 1).Time) + 1.0E-16

                Dato = Math.Sqrt((Points(NMarkers).XH - XH) * (Points(NMarkers).XH - XH) + (Points(NMarkers).YH - YH) * (Points(NMarkers).YH - YH))
                Tempo = Dato / Delta

                ' Tempo is distance over elapsed time. A fix that breaks either limit, or comes when
                ' the trajectory is full, stays in the spare slot without being counted, and returns
                ' &H82.
                If (Tempo < Max_Trj_Acceleration) And Dato > Min_Markers_Range_GPS And NMarkers + 1 < Max__Markers Then
                    Points(NMarkers + 1).Index = NMarkers + 1
                    NMarkers = NMarkers + 1

                    ModuleGeographical.UpdateLastMarker(Points(NMarkers).Time, Points(NMarkers).XH, Points(NMarkers).YH, Points(NMarkers).ZH)
                Else
                    ReturnCode = Error_JumpPosition
                End If
            End If
        End If

        AddUTMPositionPoint = ReturnCode

    End Function

    ''' <summary>
    ''' For encoder use, Xs is a distance along LineZero. The first point is always kept. Later
    ''' points are kept only if they are more than Min_Markers_Range_NoGPS from the last kept
    ''' marker and the trajectory has room, and there is no time check.
    ''' </summary>
    Public Sub AddRadarCoord(ByVal TimeStamp As Double, ByVal Xs As Single)

        Dim Dato As Single

        GPSEnabled = False

        ' The candidate is always built in the spare slot; if it is rejected, the next call
        ' overwrites it.
        Points(NMarkers + 1).Time = TimeStamp - ReferenceTimeStamp
        Points(NMarkers + 1).DataAcquiring = DataAcquiring

        LineZero.GetUtmPosition(Xs, Points(NMarkers + 1).XH, Points(NMarkers + 1).YH, Points(NMarkers + 1).ZH)

        ' The first point is counted without calling ModuleGeographical.UpdateLastMarker, unlike
        ' later kept points.
        If NMarkers = 0 Then
            NMarkers = NMarkers + 1
        Else
            Dato = Math.Sqrt((Points(NMarkers).XH - Points(NMarkers + 1).XH) * (Points(NMarkers).XH - Points(NMarkers + 1).XH) + (Points(NMarkers).YH - Points(NMarkers + 1).YH) * (Points(NMarkers).YH - Points(NMarkers + 1).YH))
            If Dato > Min_Markers_Range_NoGPS And NMarkers + 1 < Max__Markers Then
                ModuleGeographical.UpdateLastMarker(Points(NMarkers + 1).Time, Points(NMarkers + 1).XH, Points(NMarkers + 1).YH, Points(NMarkers + 1).ZH)
                NMarkers = NMarkers + 1
            End If

        End If

    End Sub

    Public Sub GetMarkers(ByVal TimeStamp As Double, ByRef PointLeft As Marker, ByRef PointRight As Marker)

    End Sub
End Class
