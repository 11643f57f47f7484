''' <summary>
''' Stores the last known position and time in one module-wide Marker. The four-argument
''' UpdateLastMarker also records the time in TLastSweep. The three-argument overload sets only the
''' position and stamps it 0.00001 after that recorded time, so it is always later than the last
''' timed update. GetLastMarker reads the four values back.
''' </summary>
Module ModuleGeographical
    Private MyLastMarker As New Marker
    Private TLastSweep As Double = 0

    Public Sub InitDefault()
        MyLastMarker.Time = 0
        MyLastMarker.XH = 0
        MyLastMarker.YH = 0
        MyLastMarker.ZH = 0
    End Sub

    Public Sub UpdateLastMarker(ByVal TimeStamp As Double, ByVal XUTM As Double, ByVal YUTM As Double, ByVal ZUTM As Double)
        MyLastMarker.Time = TimeStamp
        MyLastMarker.XH = XUTM
        MyLastMarker.YH = YUTM
        MyLastMarker.ZH = ZUTM
        TLastSweep = TimeStamp
    End Sub
    Public Sub UpdateLastMarker(ByVal XUTM As Double, ByVal YUTM As Double, ByVal ZUTM As Double)
        MyLastMarker.XH = XUTM
        MyLastMarker.YH = YUTM
        MyLastMarker.ZH = ZUTM
        MyLastMarker.Time = TLastSweep + 0.00001
    End Sub

    Public Sub GetLastMarker(ByRef TimeStamp As Double, ByRef XUTM As Double, ByRef YUTM As Double, ByRef ZUTM As Double)
        TimeStamp = MyLastMarker.Time
        XUTM = MyLastMarker.XH
        YUTM = MyLastMarker.YH
        ZUTM = MyLastMarker.ZH
    End Sub
End Module
