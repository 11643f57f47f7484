''' <summary>
''' Holds shared unit-conversion state and small numeric helpers. InitUnits sets the public factors
''' and axis labels that the four conversion functions read, so it must run before any of them. The
''' to-standard functions scale a value and format it through LimitedTextD. The reverse functions
''' parse text with Val and divide by the same factor. LimitedText and LimitedTextD round to a fixed
''' number of decimals and emit a dot as decimal separator, which is what Val reads back.
''' </summary>
Module Utility

    Public Counter As Integer
    Public NEW_X_AXIS As String
    Public NEW_X_UNITS As String
    Public NEW_DEPTH_AXIS As String
    Public NEW_DEPTH_UNITS As String
    Public NewProjectEnabled As Boolean
    Public ConvXToNewStd As Single
    Public ConvDepthToNewStd As Single
    
    ''' <summary>
    ''' Treats Color as a packed integer with red in the low byte, green in the next and blue above
    ''' it; e.g. 1193046 gives R 86, G 52, B 18, since 86 + 52*256 + 18*65536 = 1193046.
    ''' </summary>
    Public Sub ComputeRGB(Color As Long, ByRef R As Integer, ByRef G As Integer, ByRef B As Integer)

        Dim Red, Green As Long
        Dim Blue As Long
        Dim APP As Long
        
        Red = Color Mod 256
        APP = Color - Red
        Green = APP / 256 Mod 256
        APP = Red + Green * 256
        Blue = (Color - APP) / 256 / 256
    
        R = CInt(Red)
        G = CInt(Green)
        B = CInt(Blue)
    
    End Sub

    Public Function LimitedText(ByRef Ndecimal As Short, ByRef V As Single) As String
    
        Dim I As Integer
        Dim LimV As Single
      
        LimV = V
        
        ' If CInt overflows, e.g. V 300000 scaled for four decimals passes the Integer range,
        ' control jumps to Ereg and the unrounded V is formatted instead; an Ndecimal outside 0 to
        ' 4 also leaves V unrounded.
        On Error GoTo Ereg
        
        Select Case Ndecimal

            Case 0 ' Integer
                LimV = CInt(V)

            Case 1

                LimV = CInt(V * 10#) / 10#

            Case 2

                ' Rounds by scaling up, converting to the nearest integer and scaling back; e.g.
                ' 3.14159 with two decimals becomes 314.159, then 314, then 3.14.
                LimV = CInt(V * 100#) / 100#

            Case 3

                LimV = CInt(V * 1000#) / 1000#

            Case 4

                LimV = CInt(V * 10000#) / 10000#
                
        End Select
        
Ereg:
                
        Dim CampoV As String
        
        CampoV = CStr(LimV)
   
        ' CStr follows the current culture, so a comma decimal separator is turned into a dot so
        ' that the result always uses a dot.
        For I = 1 To Len(CampoV)
            
            If Mid(CampoV, I, 1) = "," Then Mid(CampoV, I, 1) = "."
            
        Next I
        Return CampoV
    End Function
    
    ''' <summary>
    ''' Double counterpart of LimitedText, with the same rounding, overflow fallback and dot
    ''' separator.
    ''' </summary>
    Public Function LimitedTextD(ByRef Ndecimal As Short, ByRef V As Double) As String
    
        Dim I As Integer
        Dim LimV As Double

        LimV = V
        
        On Error GoTo Ereg
        
        Select Case Ndecimal
    
            Case 0 ' Integer
                LimV = CInt(V)
            
            Case 1
            
                LimV = CInt(V * 10#) / 10#
                
            Case 2
                
                LimV = CInt(V * 100#) / 100#
        
            Case 3
                
                LimV = CInt(V * 1000#) / 1000#
            
            Case 4
                
                LimV = CInt(V * 10000#) / 10000#
                
        End Select
    
Ereg:
        Dim CampoV As String
        CampoV = CStr(LimV)
        For I = 1 To Len(CampoV)
            If Mid(CampoV, I, 1) = "," Then Mid(CampoV, I, 1) = "."
        Next I
        Return CampoV
    End Function
    
    
    ''' <summary>
    ''' Factors convert from metres to the chosen display units: miles and inches for ML, kilometres
    ''' and metres for KM. An unrecognised code only updates NEW_X_UNITS and leaves the previous
    ''' factors and labels in place.
    ''' </summary>
    Public Sub InitUnits(ByVal Code As String)
    
        NEW_X_UNITS = Code
    
        Select Case Code
            
            Case "M"
                ConvXToNewStd = 1
                ConvDepthToNewStd = 1
                NEW_X_AXIS = "[m]"
                NEW_DEPTH_AXIS = "[m]"
                NEW_DEPTH_UNITS = "M"
            Case "ML"
                ConvXToNewStd = 0.0006213712
                NEW_X_AXIS = "[ML]"
                ConvDepthToNewStd = 39.37008
                NEW_DEPTH_AXIS = "[inch]"
                NEW_DEPTH_UNITS = "INCH"
            Case "KM"
                ConvXToNewStd = 0.001
                ConvDepthToNewStd = 1
                NEW_X_AXIS = "[Km]"
                NEW_DEPTH_AXIS = "[m]"
                NEW_DEPTH_UNITS = "M"
            
        End Select
    
    End Sub
    
    Public Function ConvXToNewSTND(NDecimal As Integer, Value As Double) As String
    
        ConvXToNewSTND = LimitedTextD(NDecimal, Value * ConvXToNewStd)
        
    End Function
    
    Public Function ConvNewSTNDToX(TextValue As String) As Double
    
        ' Val reads a leading number with a dot separator, matching the formatting functions, and
        ' the division undoes ConvXToNewSTND; e.g. "2" in KM mode gives 2000.
        ConvNewSTNDToX = Val(TextValue) / ConvXToNewStd
        
    End Function
    Public Function ConvDepthToNewSTND(NDecimal As Integer, Value As Double) As String
    
        ConvDepthToNewSTND = LimitedTextD(NDecimal, Value * ConvDepthToNewStd)
        
    End Function
    
    Public Function ConvNewSTNDToDepth(TextValue As String) As Double
    
        ConvNewSTNDToDepth = Val(TextValue) / ConvDepthToNewStd
        
    End Function
    
    ''' <summary>
    ''' Moving average over Value(1) to Value(Camp). Near the edges the window is shifted inward
    ''' rather than shrunk, and it is clipped to the array when CampWND exceeds Camp.
    ''' </summary>
    Public Sub AverageFilter(Camp As Integer, CampWND As Integer, ByRef Value() As Single)
        
        Dim I As Integer
        Dim App(Camp) As Single
        Dim Nmax As Integer
        Dim Nmin As Integer
        Dim Num As Integer
        Dim N As Integer
        
        ' Averages go into App first so each window reads original values rather than ones already
        ' smoothed in this pass; e.g. CampWND 4 at I 10 averages Value(8) through Value(12).
        For I = 1 To Camp
            
            Nmin = I - CampWND / 2
            Nmax = I + CampWND / 2
            
            If Nmin <= 0 Then
                
                Nmin = 1
                Nmax = CampWND
                
            ElseIf Nmax > Camp Then
                
                Nmax = Camp
                Nmin = Camp - CampWND
                
            End If
            
            If Nmin < 1 Then Nmin = 1
            If Nmax > Camp Then Nmax = Camp
            
            Num = 0
            App(I) = 0
            
            For N = Nmin To Nmax
                
                Num = Num + 1
                App(I) = App(I) + Value(N)
                
            Next N
            
            App(I) = App(I) / Num
            
        Next I
        
        For I = 1 To Camp
            
            Value(I) = App(I)
            
        Next I
        
    End Sub
    
    ''' <summary>
    ''' Expects X ascending over its 1-based entries; returns 0 when Camp is 0.
    ''' </summary>
    Public Function LinearInterpolation(Camp As Integer, X() As Single, Y() As Single, X0 As Single) As Single
        
        Dim I As Integer  'indice
        
        Dim Value As Single
        Dim Xs1 As Integer
        Dim Xs2 As Integer
        
        Value = 0
        
        If Camp <> 0 Then
        
            ' Outside the table the result is extrapolated from the first two or last two points.
            If X0 < X(1) Then
            
                Xs1 = 1
                Xs2 = 2
                
            ElseIf X0 > X(Camp) Then
                
                Xs1 = Camp
                Xs2 = Camp - 1
                
            Else
                
                Xs1 = 1
                Xs2 = 2
                
                ' The loop does not stop on a match, so the last segment containing X0 is used;
                ' e.g. X 0 and 10 with Y 5 and 25 give 13 at X0 4.
                For I = 1 To Camp - 1
                    
                    If X0 >= X(I) And X0 <= X(I + 1) Then
                        
                        Xs1 = I
                        Xs2 = I + 1
                        
                    End If
                    
                Next I
                
            End If
            
            ' Points closer than 0.001 apart return Y(Xs1) instead of dividing by a near-zero gap.
            If Math.Abs(X(Xs1) - X(Xs2)) > 0.001 Then
                
                Value = Y(Xs1) + (Y(Xs2) - Y(Xs1)) * (X0 - X(Xs1)) / (X(Xs2) - X(Xs1))
                
            Else
                
                Value = Y(Xs1)
                
            End If
            
        End If
        
        Return Value
        
    End Function
    
End Module
