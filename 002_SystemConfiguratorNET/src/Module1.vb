''' <summary>
''' Paths, language and the plan view's window. The window is in plan-view units: across is -Y
''' (XClipMin to XClipMax), up is X (YClipMin to YClipMax); X0, Y0 is its centre.
''' </summary>
Module Module1
    Public ApplicationPath As String
    Public LanguagePath As String
    Public ConfigurationImagePath As String
    Public XClipMin, XClipMax, YClipMin, YClipMax As Single
    Public XWidth, YHeight As Single
    Public X0, Y0 As Single
    Public LeftAxis, TopAxis As Single

    Public Sub Init(ByVal Path As String)
        ApplicationPath = Path
        ConfigurationImagePath = IO.Path.Combine(Path, "Images") & IO.Path.DirectorySeparatorChar
        ' A 3 m by 2.2 m window centred on the origin, near the plan view's aspect.
        X0 = 0
        Y0 = 0
        XWidth = 3
        YHeight = 2.2
        XClipMin = X0 - XWidth / 2
        XClipMax = X0 + XWidth / 2
        YClipMin = Y0 - YHeight / 2
        YClipMax = Y0 + YHeight / 2
        LeftAxis = -1
        TopAxis = 0.8
    End Sub

    ''' <summary>
    ''' The language file at LanguagePath holds lines "text=translation"; a text it lacks is
    ''' returned as it is.
    ''' </summary>
    Public Function Translate(ByVal Text As String) As String
        Static Words As Dictionary(Of String, String), WordsPath As String
        If Words Is Nothing OrElse WordsPath <> LanguagePath Then
            WordsPath = LanguagePath
            Words = New Dictionary(Of String, String)
            If IO.File.Exists(LanguagePath) Then
                For Each Line As String In IO.File.ReadAllLines(LanguagePath)
                    If Line.IndexOf("=") > 0 Then Words(Line.Substring(0, Line.IndexOf("="))) = Line.Substring(Line.IndexOf("=") + 1)
                Next
            End If
        End If
        If Words.ContainsKey(Text) Then Return Words(Text)
        Return Text
    End Function
End Module

''' <summary>
''' Parameter type of AntennaSystem.Draw, which nothing calls.
''' </summary>
Public Class Grid
End Class
