''' <summary>
''' Holds one marker as public fields: a time; coordinates XH, YH, ZH; latitude, longitude and
''' altitude with zone and hemisphere fields; a position Xs with an angle and its sine and cosine;
''' channel, sweep and sample indices; and a display colour.
''' </summary>
Public Class Marker
    Public Valid As Boolean = True
    Public value As Single
    Public Index As Integer
    Public Type As String
    Public Descriptor As String
    Public Time As Double
    Public XH As Double = 0
    Public YH As Double = 0
    Public ZH As Double = 0
    Public Lat As Double
    Public Lon As Double
    Public Alt As Double
    Public ZoneUTM As Integer
    Public HemisphereUTM As Integer
    Public EastWest As String
    Public NorthSouth As String
    Public Xs As Single
    Public Depth As Single
    Public Alfa As Single
    Public CosAlfa As Single
    Public SinAlfa As Single

    Public IdChannel As Integer
    Public IdSweep As Integer
    Public IdSample As Integer
    Public DataAcquiring As Boolean = True
    Public color As Drawing.Color
End Class
