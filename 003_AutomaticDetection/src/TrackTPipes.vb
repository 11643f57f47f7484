''' <summary>
''' Scans new columns of a C-scan for straight tracks crossing it at angles between -60 and +60
''' degrees and turns them into targets. Init must run first to supply the scan and the object that
''' issues target ids. Each Exe call tries every angle at three vertical placements for each column,
''' keeps the fullest track, erases its cells from the scan and passes it to AddFinalTarget, which
''' merges targets that start close together. GetTargets then copies the points of the stored
''' targets that fall within a coordinate range into caller arrays.
''' </summary>
Friend Class TrackTPipes
    'This class implements a translated pipes tracking algorithms
    '************************************************************
    Dim CScan As CScanData
    Dim NewTargets As New Collection
    ''' <summary>
    ''' Final targets in order of arrival; with 1-based Collection indexing, the last item is the
    ''' one that later targets are merged into.
    ''' </summary>
    Dim FinalTargets As New Collection
    ''' <summary>
    ''' Late-bound object; only its GetTargetIndex method is called.
    ''' </summary>
    Dim TargetUtility
    '************************************************************
    Public Sub Init(ByRef Target_Utility As Object, ByRef C_Scan As CScanData)
        TargetUtility = Target_Utility
        CScan = C_Scan
    End Sub

    Public Sub Exe()
        'The main routine of the class
        '*****************************
        Static NoChangeCnt As Integer = 0
        Static XStart As Single = CScan.XStart + 0.1F
        Static SearchBoxIx As Integer = 5
        Static Ix As Integer
        Static Iy As Integer
        Static Jy As Integer
        Static TPosOffset() As Integer

        Dim Slope As Single
        Dim Npoints As Long
        Dim RowShift() As Integer
        Dim value, V2, V1, TanSlope As Single
        Dim Target As Target
        Dim P As Point

        Npoints = 0

        ReDim RowShift(3)

        Static Initialized As Boolean = True
        If Initialized = True Then
            RowShift(1) = 0
            ' Integer conversion rounds, so with CampY = 8 the three placements are 0, -4 and +4
            ' rows.
            RowShift(2) = (-CScan.CampY) / 2
            RowShift(3) = CScan.CampY / 2

            '       Compute the slope table
            Npoints = 0
            ' This counting pass sizes the table to one entry per angle and row, so the fill loop
            ' below and the search loop must step through angles and rows in this same order.
            For Slope = -60 * Math.PI / 180 To 60 * Math.PI / 180 Step 5 * Math.PI / 180
                For Jy = 1 To CScan.CampY

                    Npoints = Npoints + 1
                Next
            Next
            ReDim TPosOffset(Npoints)

            Npoints = 0
            For Slope = -60 * Math.PI / 180 To 60 * Math.PI / 180 Step 5 * Math.PI / 180
                TanSlope = Math.Tan(Slope)
                For Jy = 1 To CScan.CampY
                    Npoints = Npoints + 1
                    V2 = CScan.YOffset(Jy) * TanSlope
                    V1 = Math.Sqrt(V2 * V2 + CScan.YOffset(Jy) * CScan.YOffset(Jy))
                    ' Converts the sideways shift into whole cells, for example YOffset 2 at 45
                    ' degrees with XCell 0.5 gives 2 / 0.5 = 4 cells.
                    TPosOffset(Npoints) = V2 / CScan.XCell
                Next

            Next
        End If
        NoChangeCnt = NoChangeCnt + 1


        For Ix = CScan.LastCampX To CScan.CampX
            For Iy = 1 To 3
                Target = Nothing

                Npoints = 0
                ' Npoints restarts for each placement so that it walks the offset table exactly as
                ' it was filled.
                For Slope = -60 * Math.PI / 180 To 60 * Math.PI / 180 Step 5 * Math.PI / 180

                    Dim NewTarget As New Target
                    NewTarget.Init()
                    NewTarget.Direction = "T"


                    NewTarget.X0 = (Ix - 1) * CScan.XCell + CScan.XStart
                    NewTarget.Y0 = RowShift(Iy) * CScan.YCell

                    For Jy = 1 To CScan.CampY
                        Npoints = Npoints + 1
                        value = CScan.GetValue(Ix + TPosOffset(Npoints), Jy + RowShift(Iy))
                        If value > 0 Then
                            P = New Point
                            P.Value = value
                            P.X = (Ix + TPosOffset(Npoints) - 1) * CScan.XCell + CScan.XStart
                            P.Y = CScan.YOffset(Jy) + RowShift(Iy) * CScan.YCell
                            P.Depth = GetDepthFromValue(value)
                            P.PropVel = PropVel
                            P.Row = Ix + TPosOffset(Npoints)
                            P.Col = (P.Y - CScan.YMin) / CScan.YCell + 1

                            NewTarget.Points.Add(P)
                        End If


                        '********************Saves the best point*************************
                        If NewTarget.Points.Count > SearchBoxIx And Target Is Nothing Then

                            Target = NewTarget

                        ElseIf (Not Target Is Nothing) And NewTarget.Points.Count > SearchBoxIx Then

                            If NewTarget.Points.Count > Target.Points.Count Then Target = NewTarget

                        End If
                    Next
                Next
                If Not Target Is Nothing Then

                    Target.ComputeLength()

                    Target.Id = TargetUtility.GetTargetIndex()
                    For Jy = 1 To Target.Points.Count

                        ' Zeroing the used cells keeps later placements and calls from building
                        ' another track from the same points.
                        CScan.SetValue(Target.Points.Item(Jy).Row, Target.Points.Item(Jy).Col, 0)

                    Next
                    AddFinalTarget(Target)
                    NoChangeCnt = 0

                End If


            Next
        Next

        ' The next call starts at the first column not yet scanned.
        CScan.LastCampX = CScan.CampX + 1
        XStart = XStart + 0.1F
    End Sub
    Private Sub AddFinalTarget(ByVal Target As Target)
        ' Static, so targets waiting to be merged persist between calls; the newest group is
        ' averaged only when a later target closes it.
        Static rowCollection As New Collection
        Dim OldTarget As Target

        If FinalTargets.Count = 0 Then
            FinalTargets.Add(Target)
            rowCollection.Clear()

        Else
            OldTarget = FinalTargets.Item(FinalTargets.Count)
            ' Example: if the last final target starts at 1.0, a target at 1.2 joins the group,
            ' while one at 1.4 closes it.
            If Target.X0 > OldTarget.X0 + 0.3F Then
                FinalTargets.Item(FinalTargets.Count).AverageTarget(rowCollection)
                rowCollection.Clear()
                FinalTargets.Add(Target)
            Else
                rowCollection.Add(Target)
            End If

        End If


    End Sub
    ''' <summary>
    ''' Npoints is the caller's current fill count, and entries are written from Npoints + 1 upward,
    ''' so the arrays must be large enough for every matching point.
    ''' </summary>
    Public Sub GetTargets(ByVal TCoord1 As Single, ByVal TCoord2 As Single, ByRef Npoints As Integer, ByRef IdTarget() As Integer, ByRef Direction() As String, ByRef IdChannel() As Integer, ByRef TCoord() As Single, ByRef LCoord() As Single, ByRef Depth() As Single, ByRef PropVel() As Single)
        Dim P As Point
        Dim T As Target

        For I As Integer = 1 To FinalTargets.Count
            T = FinalTargets.Item(I)

            For J As Integer = 1 To T.Points.Count
                P = T.Points.Item(J)
                ' The range is half-open, so a point exactly at TCoord2 is left for the next
                ' range.
                If (P.X >= TCoord1) And (P.X < TCoord2) Then
                    Npoints = Npoints + 1
                    IdTarget(Npoints) = T.Id
                    Direction(Npoints) = T.Direction
                    TCoord(Npoints) = P.X
                    LCoord(Npoints) = P.Y
                    Depth(Npoints) = P.Depth
                    PropVel(Npoints) = P.PropVel
                End If

            Next J
        Next I

    End Sub


End Class
