' Copies a scan's file name, swath and scan ids, channel count and per-channel sweep ranges and
' sample counts out of a DXI_In in one Init call.
Option Strict On
Imports GPRConfigurationNET

Public Class ScanFileInfo
    Public FileName As String
    Public IdSwath As Integer
    Public IdScan As Integer
    Public DataType As Integer
    Public NChannels As Integer
    Public nSamplers() As Integer
    Public IdSweepMin() As Integer
    Public IDSweepMax() As Integer
    Public Sub Init(ByVal Dxi_in As DXI_In)
        FileName = Dxi_in.FileName
        NChannels = Dxi_in.nChannels
        ' Data type is one more than the number of processing steps, so no steps gives 1 and two
        ' steps gives 3.
        DataType = Dxi_in.ProcessingSteps.Count + 1
        IdScan = Dxi_in.IDScan
        IdSwath = Dxi_in.IdSwath
        ' Arrays get NChannels + 1 slots because channels are numbered from 1, which leaves index
        ' 0 unused.
        ReDim IdSweepMin(NChannels)
        ReDim IDSweepMax(NChannels)
        ReDim nSamplers(NChannels)
        Dim c As Integer
        For c = 1 To NChannels
            IdSweepMin(c) = Dxi_in.IdSweepMin(c)
            IDSweepMax(c) = Dxi_in.IdSweepMax(c)
            nSamplers(c) = Dxi_in.nSamplers(c)
        Next
    End Sub
End Class
