''' <summary>
''' Keeps added scans in a collection. Each AddNewScan asks the scans older than the newest 12 to
''' ResetData and removes those that return True, walking backwards so removals don't shift indices
''' still to be visited. It always returns True.
''' </summary>
Module MemoryManager
    Private Const Max_Number_Active_Scans As Int16 = 12
    Private Scans As New Collection

    Function AddNewScan(ByVal Scan As DXI_Scan) As Boolean
        Dim Id As Integer
        Dim ResetDone As Boolean = True
        Scans.Add(Scan)

        For Id = Scans.Count - Max_Number_Active_Scans To 1 Step -1
            If Scans(Id).ResetData() Then
                Scans.Remove(Id)
            End If
        Next
        AddNewScan = ResetDone
    End Function

End Module
