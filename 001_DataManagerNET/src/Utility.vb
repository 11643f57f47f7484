' Numeric and text helpers over 1-based arrays: a moving average, rounding to a fixed number of
' decimals as text, piecewise-linear interpolation, string padding and a maximum merge of two
' C-scan images stored row by row.
Imports GPRConfigurationNET
Module Utility

#Region "Utility public"

    ''' <summary>
    ''' Averages each sample over a window clipped to 1..Camp, writing to Tempo first so every
    ''' average uses unfiltered values. With Camp 10 and CampWND 4, sample 1 averages 1..4, sample 5
    ''' averages 3..7 and sample 9 averages 6..10.
    ''' </summary>
    Public Sub AverageFilter(ByVal Camp As Integer, ByVal CampWND As Integer, ByRef Value As Single())

        Dim i As Integer
        Dim j0 As Integer
        Dim j1 As Integer
        Dim j As Integer
        Dim c As Integer
        Dim Tempo(Camp) As Single

        For i = 1 To Camp
            j0 = CInt(i - CampWND / 2)
            j1 = CInt(i + CampWND / 2)
            If j0 <= 0 Then
                j0 = 1
                j1 = CampWND
            ElseIf j1 > Camp Then
                j1 = Camp
                j0 = Camp - CampWND
            End If
            If j0 < 1 Then j0 = 1
            If j1 > Camp Then j1 = Camp
            c = 0
            Tempo(i) = 0.0#
            For j = j0 To j1
                c = c + 1
                Tempo(i) = Tempo(i) + Value(j)
            Next j
            Tempo(i) = Tempo(i) / c
        Next i

        For i = 1 To Camp
            Value(i) = Tempo(i)
        Next i

    End Sub

    Public Function LimitedText(ByVal Ndecimal As Integer, ByVal V As Single) As String

        Dim Valore As Single
        Dim Testo As String
        Dim N As Integer
        Dim i As Integer

        Valore = V

        ' If CLng overflows, control jumps to Fine with Valore still holding V unrounded; an
        ' Ndecimal outside 0 to 4 also leaves V unrounded. CLng rounds halves to even.
        On Error GoTo Fine

        Select Case Ndecimal
            Case 0
                Valore = CLng(V)
            Case 1
                Valore = CLng(V * 10) / 10
            Case 2
                Valore = CLng(V * 100) / 100
            Case 3
                Valore = CLng(V * 1000) / 1000
            Case 4
                Valore = CLng(V * 10000) / 10000
        End Select

Fine:

        Testo = CStr(Valore)
        N = Len(Testo)

        ' Turns a culture's decimal comma into a dot, so 3.14159 with Ndecimal 2 gives 3.14 either
        ' way.
        For i = 1 To N
            If Mid$(Testo, i, 1) = "," Then
                Mid$(Testo, i, 1) = "."
            End If
        Next i

        LimitedText = Testo

    End Function

    ''' <summary>
    ''' Returns 0 when Camp is 0, and X must be ascending for the segment search. With X 1, 2, 4 and
    ''' Y 10, 20, 40, X0 3 falls in the last segment and gives 30, and X0 5 extrapolates along that
    ''' segment to 50. Segments shorter than 0.001 return Y(j0).
    ''' </summary>
    Public Function LinearInterpolation(ByVal Camp As Integer, ByVal X() As Single, ByVal Y() As Single, ByVal X0 As Single) As Single

        Dim j0 As Integer
        Dim j1 As Integer
        Dim j As Integer
        Dim V As Single

        V = 0.0#

        If Camp <> 0 Then

            If X0 < X(1) Then
                j0 = 1
                j1 = 2
            ElseIf X0 > X(Camp) Then
                j0 = Camp
                j1 = Camp - 1
            Else
                j0 = 1
                j1 = 2
                For j = 1 To Camp - 1
                    If X0 >= X(j) And X0 <= X(j + 1) Then
                        j0 = j
                        j1 = j + 1
                    End If
                Next j
            End If

            If Math.Abs(X(j0) - X(j1)) > 0.001 Then
                V = Y(j0) + (Y(j1) - Y(j0)) * (X0 - X(j0)) / (X(j1) - X(j0))
            Else
                V = Y(j0)
            End If

        End If

        LinearInterpolation = V

    End Function

    ''' <summary>
    ''' A negative tot pads on the left: Pad("7", -3, "0") gives "007"; text already that long is
    ''' returned unchanged.
    ''' </summary>
    Public Function Pad(ByVal txt As String, ByVal tot As Integer, Optional ByVal ch As String = " ") As String
        Dim tmp As Integer
        Dim PAD_Str As String
        tmp = Math.Abs(tot)
        If tmp <= Len(txt) Then
            Pad = txt
        Else
            PAD_Str = New String(CChar(ch), tmp - Len(txt))
            If tot < 0 Then
                Pad = PAD_Str + txt
            Else
                Pad = txt + PAD_Str
            End If
        End If
    End Function

    Public Sub CScanFusion(ByRef CampX1 As Integer, ByVal CampY1 As Integer, ByVal LCoord1() As Single, ByVal J2Buffer1() As Short, ByVal CampX As Integer, ByVal CampY As Integer, ByVal LCoord() As Single, ByRef J2Buffer() As Short)

        Dim Repeat As Integer
        Dim Reduce As Integer
        Dim i As Integer
        Dim i1, j, j1, k As Integer

        Repeat = CInt(CampX1 / CampX)
        Reduce = CInt(CampY / CampY1)

        ' Each row j of J2Buffer (Ys LCoord(j)) takes the larger of its value and the value of the
        ' other C-scan's row nearest in Ys, at the column covering the same place along X.
        For i = 1 To CampX
            ' i1 maps column i onto the other grid proportionally: CampX 4 and CampX1 8 take
            ' column 3 to column 5, capped at CampX1.
            i1 = Math.Min(CInt((i - 1) * CampX1 / CampX) + 1, CampX1)
            For j = 1 To CampY
                j1 = 1
                For k = 2 To CampY1
                    If Math.Abs(LCoord1(k) - LCoord(j)) < Math.Abs(LCoord1(j1) - LCoord(j)) Then j1 = k
                Next k
                J2Buffer((j - 1) * CampX + i) = Math.Max(J2Buffer((j - 1) * CampX + i), J2Buffer1((j1 - 1) * CampX1 + i1))
            Next j
        Next i

    End Sub

#End Region


End Module
