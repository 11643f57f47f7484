' Holds module-wide state for the data manager: the process settings collection, a flag, and one
' calibration buffer per channel Id. StoreCalibration creates or updates a channel's buffer,
' GetCalibration and EnabledProcessing read it back, and ResetCalibration discards all buffers;
' each lookup is a linear scan on IdChannel.
Option Strict Off
Option Explicit On

Imports System
Module ACQ_StoreModule

    Public ProcessSettingCollection As New Collection
    Public OrfeusEnabled As Boolean = False

    ' calibrazioni
    Dim CalibrationBUffers As New Collection

    ''' <summary>
    ''' Storing again for the same channel overwrites the existing buffer through SetValues instead
    ''' of adding a second one; if several buffers match, the last one is updated.
    ''' </summary>
    Public Sub StoreCalibration(ByVal IdChannel As Integer, _
                                ByVal TSoilSample As Single, _
                                ByVal IndexYOffset As Integer, _
                                ByVal Camp As Integer, _
                                ByVal MeanValue() As Single, _
                                ByVal MeanPower() As Single, _
                                ByVal STC() As Single, _
                                ByVal MeanPower2() As Single, _
                                ByVal STC2() As Single)

        Dim NBuffers As Integer
        Dim ic As Integer
        Dim FoundIndex As Integer
        Dim MyBuffer As CalibrationBuffer

        FoundIndex = 0
        NBuffers = CalibrationBUffers.Count
        For ic = 1 To NBuffers
            If CalibrationBUffers(ic).IdChannel = IdChannel Then
                FoundIndex = ic
            End If
        Next ic

        If FoundIndex = 0 Then
            MyBuffer = New CalibrationBuffer
            MyBuffer.IdChannel = IdChannel
            CalibrationBUffers.Add(MyBuffer)
        Else
            MyBuffer = CalibrationBUffers.Item(FoundIndex)
        End If

        MyBuffer.SetValues(TSoilSample, IndexYOffset, Camp, MeanValue, MeanPower, STC, MeanPower2, STC2)

    End Sub
    ''' <summary>
    ''' True whenever any buffer exists for the channel, regardless of the values it holds.
    ''' </summary>
    Public Function EnabledProcessing(ByVal IdChannel As Integer) As Boolean
        Dim isok As Boolean = False
        Dim NBuffers As Integer
        Dim ic As Integer
        Dim FoundIndex As Integer
        Dim MyBuffer As CalibrationBuffer

        FoundIndex = 0
        NBuffers = CalibrationBUffers.Count
        For ic = 1 To NBuffers
            If CalibrationBUffers(ic).IdChannel = IdChannel Then
                isok = True
            End If
        Next ic

        Return isok

    End Function
    ''' <summary>
    ''' Returns False and leaves every ByRef argument untouched when the channel has no buffer;
    ''' otherwise the buffer fills them through GetValues.
    ''' </summary>
    Public Function GetCalibration(ByVal IdChannel As Integer, _
                                    ByRef TSoilSample As Single, _
                                    ByRef IndexYOffset As Integer, _
                                    ByRef MeanValue() As Single, _
                                    ByRef MeanPower() As Single, _
                                    ByRef STC() As Single, _
                                    ByRef MeanPower2() As Single, _
                                    ByRef STC2() As Single) As Boolean

        Dim NBuffers As Integer
        Dim ic As Integer
        Dim FoundIndex As Integer

        FoundIndex = 0
        NBuffers = CalibrationBUffers.Count
        For ic = 1 To NBuffers
            If CalibrationBUffers(ic).IdChannel = IdChannel Then
                FoundIndex = ic
            End If
        Next ic

        If FoundIndex = 0 Then
            GetCalibration = False
        Else
            GetCalibration = True
            CalibrationBUffers.Item(FoundIndex).GetValues(TSoilSample, IndexYOffset, MeanValue, MeanPower, STC, MeanPower2, STC2)

        End If

    End Function
    ''' <summary>
    ''' Removes every channel's buffer, so EnabledProcessing returns False for all channels until
    ''' StoreCalibration runs again.
    ''' </summary>
    Public Sub ResetCalibration()
        CalibrationBUffers.Clear()
    End Sub

End Module
