''' <summary>
''' Shared helpers: formatting a number with a dot decimal separator, splitting on semicolons,
''' finding antennas and TX/RX elements by Id, allocating the smallest free Id and inserting into an
''' Id-sorted list. The lookups return a found flag and pass the item back through a ByRef argument.
''' Items are reached late-bound, so they need an Id member.
''' </summary>
Public Module Utility
    ''' <summary>
    ''' Rounds V to Ndecimal places with CInt, which rounds halves to even; Ndecimal must be 0 to 4,
    ''' and any other count keeps V unchanged. For example, 1.25 with one decimal gives 12.5, then
    ''' 12, then 1.2. If CInt overflows, On Error jumps to the label with T still equal to V. Commas
    ''' produced by the culture's decimal separator become dots.
    ''' </summary>
    Public Function LimitedText(ByVal Ndecimal As Integer, ByVal V As Single) As String
        Dim T As Single = V
        Dim i As Integer
        Dim Str As String

        On Error GoTo Out_Limited_Text

        Select Case Ndecimal
            Case 0
                T = CInt(V)
            Case 1
                T = CInt(V * 10) / 10
            Case 2
                T = CInt(V * 100) / 100
            Case 3
                T = CInt(V * 1000) / 1000
            Case 4
                T = CInt(V * 10000) / 10000
        End Select

Out_Limited_Text:

        Str = T
        For i = 1 To Len(Str)
            If Mid$(Str, i, 1) = "," Then Mid$(Str, i, 1) = "."
        Next

        Return Str
    End Function

    ''' <summary>
    ''' Clears StrCollection, then splits Str on ';'. For example, 'a;b' gives 'a' and 'b', ';a'
    ''' gives '' and 'a', a trailing ';' adds no empty item, and an empty string yields none.
    ''' </summary>
    Public Sub ParserString(ByVal Str As String, ByRef StrCollection As ArrayList)
        Dim i, Start As Integer

        StrCollection.Clear()

        Start = 1
        For i = 1 To Len(Str)
            If Mid$(Str, i, 1) = ";" Then
                StrCollection.Add(Mid$(Str, Start, i - Start))
                Start = i + 1
            ElseIf i = Len(Str) Then
                StrCollection.Add(Mid$(Str, Start, i - Start + 1))
            End If

        Next

    End Sub

    ''' <summary>
    ''' Returns True when found; otherwise Antenna is left untouched. With duplicate Ids it ends as
    ''' the last match. GetTx and GetRx follow the same pattern.
    ''' </summary>
    Public Function GetAntenna(ByVal Antennas As ArrayList, ByVal Id As Integer, ByRef Antenna As GPR_SYSTEM_Antenna) As Boolean
        Dim Result As Boolean = False
        Dim i As Integer

        For i = 0 To Antennas.Count - 1
            If Antennas(i).Id = Id Then
                Antenna = Antennas(i)
                Result = True
            End If
        Next

        Return Result
    End Function

    Public Function GetTx(ByVal Antenna As GPR_SYSTEM_Antenna, ByVal Id As Integer, ByRef Tx As GPR_SYSTEM_RTX) As Boolean
        Dim Result As Boolean = False
        Dim i As Integer

        For i = 0 To Antenna.MyTx.Count - 1
            If Antenna.MyTx(i).Id = Id Then
                Tx = Antenna.MyTx(i)
                Result = True
            End If
        Next

        Return Result
    End Function

    Public Function GetRx(ByVal Antenna As GPR_SYSTEM_Antenna, ByVal Id As Integer, ByRef Rx As GPR_SYSTEM_RTX) As Boolean
        Dim Result As Boolean = False
        Dim i As Integer

        For i = 0 To Antenna.MyRx.Count - 1
            If Antenna.MyRx(i).Id = Id Then
                Rx = Antenna.MyRx(i)
                Result = True
            End If
        Next

        Return Result
    End Function


    ''' <summary>
    ''' Returns the smallest positive Id not in use, rescanning the whole list for each candidate.
    ''' For example, Ids 1, 2, 4 give 3, and an empty list gives 1.
    ''' </summary>
    Public Function NewId(ByVal DataCollection As ArrayList) As Integer
        Dim NewIdFound As Boolean = False
        Dim i As Integer
        Dim i_Id As Integer = 1

        NewIdFound = True

        While NewIdFound
            NewIdFound = False
            For i = 0 To DataCollection.Count - 1
                NewIdFound = NewIdFound Or (DataCollection.Item(i).Id = i_Id)
            Next i
            If NewIdFound Then i_Id = i_Id + 1
        End While
        Return i_Id

    End Function

    ''' <summary>
    ''' Inserts Obj before the first item whose Id is not smaller, or at the end if its Id exceeds
    ''' the last one, so order stays ascending when ObjList is already sorted. For example, with Ids
    ''' 1 and 3 and Obj Id 2, the loop exits at position 2 and Collection.Add inserts before it,
    ''' giving 1, 2, 3. The 1-based Collection is then copied back into ObjList.
    ''' </summary>
    Public Sub AddItemToThisArrayList(ByVal Obj As Object, ByRef ObjList As ArrayList)
        Dim i As Integer
        Dim TempList As New Collection()

        TempList.Clear()

        For i = 0 To ObjList.Count - 1
            TempList.Add(ObjList.Item(i))
        Next

        If TempList.Count = 0 Then
            TempList.Add(Obj)
        Else
            If Obj.Id > TempList.Item(TempList.Count).Id Then
                TempList.Add(Obj)
            Else
                For i = 1 To TempList.Count()
                    If Obj.Id > TempList.Item(i).Id Then
                    Else
                        Exit For
                    End If
                Next i
                TempList.Add(Obj, , i)
            End If
        End If

        ObjList.Clear()
        For i = 1 To TempList.Count()
            ObjList.Add(TempList.Item(i))
        Next

    End Sub


End Module
