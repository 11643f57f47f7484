Class TrackLPipes
    'This value allows to update the position of the track every "SynthesisAlongX__update_Rate" scans
    Private Const SynthesisAlongX__Update_Rate As Integer = 4
    'This value represents the maximum distance of the actual position of the track from the position in the last scan before losing the track
    Private Const Max__Distance_Before_Losing_Trace As Single = 5
    'This value represents the length of the track in collumn after which the track must be converted into a target
    Private Const Track__Min_Length As Single = 0.2

    'Collections of tracks
    Private MyTracks As New Collection
    'It's the collection of target
    Private FinalTargets As New Collection
    'Variable used for the read of the scan
    Private CScan As CScanData
    Private TargetUtility As Object
    Sub Init(ByRef Target_Utility As Object, ByRef C_Scan As CScanData)
        TargetUtility = Target_Utility
        CScan = C_Scan

        'Empyting the collection of targets
        MyTracks.Clear()
        FinalTargets.Clear()
    End Sub
    Sub Exe()
        Dim I As Integer
        Dim Y As Single
        Dim Ipipe As Integer

        Dim NewPoints As New Collection
        NewPoints.Clear()
        ' Walk backwards so that removing an inactive track does not shift the indexes of tracks
        ' still to be visited.
        For I = MyTracks.Count To 1 Step -1
            MyTracks(I).Update(Me)
            ' An inactive track still hands over its last point before it is removed.
            MyTracks(I).GetLastPoint(Track__Min_Length, NewPoints)
            If Not MyTracks(I).Active Then MyTracks.Remove(I)
        Next

        Call PipesDetection(NewPoints)

        I = 0
        ' Each run of positive values in column CampX starts one new track at the run's middle
        ' row.
        While I < CScan.CampY
            I = I + 1
            If CScan.GetValue(CScan.CampX, I) <= 0 Then
                GoTo Finepassaggio
            End If
            Ipipe = I
            ' The loop stops on the last positive row of the run.
            While CScan.GetValue(CScan.CampX, I + 1) > 0 And I < CScan.CampY
                I = I + 1
            End While
            ' Rows 10 to 14 give (10+14)/2 = 12; rows 10 to 11 give 10.5, which CInt rounds half
            ' to even, giving 10.
            Ipipe = CInt((Ipipe + I) / 2)
            ' Row 1 maps to YMin, and each further row adds YCell.
            Y = (Ipipe - 1) * CScan.YCell + CScan.YMin

            Dim MyTrack As New TrackPipe
            MyTrack.Init(Y, Max__Distance_Before_Losing_Trace, CScan)
            MyTrack.Update(Me)
            MyTracks.Add(MyTrack)
Finepassaggio:
        End While

    End Sub
    Private Sub PipesDetection(ByVal NewPoints As Collection)
        Static TargetIndex As Integer = 0
        Dim PointIndex As Integer
        Dim TargetId As Integer
        Dim Point1 As Point
        Dim Point2 As Point
        Dim FreePoints As New Collection
        Dim MyTarget As Target
        Dim MyPoint As Point
        Dim NewTarget As Target


        For PointIndex = 1 To NewPoints.Count
            Point1 = NewPoints(PointIndex)
            TargetId = 0
            For j = 1 To FreePoints.Count
                Point2 = FreePoints(j) ' mi prendo un punto già caricato all'interno della nuova collection 
                ' New points within 2 columns of a free point merge into it; when several match,
                ' the last one wins.
                If Math.Abs(Point2.Col - Point1.Col) <= 2 Then
                    TargetId = j
                End If
            Next
            If TargetId = 0 Then
                MyPoint = New Point
                MyPoint.InitFromThisPoint(Point1)
                MyPoint.Value = 1
                MyPoint.PropVel = PropVel
                FreePoints.Add(MyPoint)
            Else
                ' This is a running mean weighted by Value. For example, Y 2.0 with Value 1 plus a
                ' new Y of 3.0 gives 2.5 and Value 2.
                FreePoints(TargetId).Y = (FreePoints(TargetId).Y * FreePoints(TargetId).value + Point1.Y) / (FreePoints(TargetId).Value + 1)
                ' Col is recomputed from the averaged Y with the inverse of the row-to-Y mapping.
                FreePoints(TargetId).Col = (FreePoints(TargetId).Y - CScan.YMin) / CScan.YCell + 1
                FreePoints(TargetId).Value = FreePoints(TargetId).value + 1
                FreePoints(TargetId).PropVel = PropVel
            End If
        Next

        For PointIndex = 1 To FreePoints.Count


            Point1 = FreePoints(PointIndex)
            TargetId = 0
            For j = 1 To FinalTargets.Count
                MyTarget = FinalTargets(j)
                If MyTarget.DoesItIncludeThisPoint(Point1) Then
                    TargetId = j
                End If
            Next

            If TargetId = 0 Then

                NewTarget = New Target
                NewTarget.Id = TargetUtility.GetTargetIndex()
                TargetIndex = TargetIndex + 1
                NewTarget.Init()
                NewTarget.Direction = "L"
                NewTarget.Points.Add(Point1)
                NewTarget.ComputeLength()
                FinalTargets.Add(NewTarget)

            Else
                MyTarget = FinalTargets(TargetId)
                MyTarget.AddPoint(Point1)
            End If
        Next
        FreePoints.Clear()


    End Sub

    Function NewName() As String
        Static Name = 0
        Name = Name + 1
        NewName = Name
    End Function

    ''' <summary>
    ''' Npoints is not reset, so matches are appended after the caller's count starting at index
    ''' Npoints+1, and X must lie in [TCoord1, TCoord2).
    ''' </summary>
    Sub GetTargets(ByVal TCoord1 As Single, ByVal TCoord2 As Single, ByRef Npoints As Integer, ByRef IdTarget() As Integer, ByRef Direction() As String, ByRef IdChannel() As Integer, ByRef TCoord() As Single, ByRef LCoord() As Single, ByRef Depth() As Single, ByRef PropVel() As Single)
        Dim TargetIndex As Integer
        Dim PointIndex As Integer
        Dim MyPoint As Point
        Dim MyTarget As Target
        For TargetIndex = 1 To FinalTargets.Count
            MyTarget = FinalTargets(TargetIndex)
            For PointIndex = 1 To MyTarget.Points.Count
                MyPoint = MyTarget.Points(PointIndex)
                If MyPoint.X >= TCoord1 And MyPoint.X < TCoord2 Then
                    Npoints = Npoints + 1
                    IdTarget(Npoints) = MyTarget.Id
                    Direction(Npoints) = MyTarget.Direction
                    TCoord(Npoints) = MyPoint.X
                    LCoord(Npoints) = MyPoint.Y
                    Depth(Npoints) = MyPoint.Depth
                    PropVel(Npoints) = MyPoint.PropVel
                End If
            Next
        Next
    End Sub
End Class
