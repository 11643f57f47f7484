Imports System.IO
Imports DataManagerNET

''' <summary>
''' Checks that a DataManager initialises, creates the folder of its working area and takes the
''' two-array radar configuration.
''' </summary>
Public Class SetupTests

    <Fact>
    Public Sub SetUpDataManager()
        Dim Root As String = Path.Combine(Path.GetTempPath(), "SetupTests_" & Guid.NewGuid().ToString("N"))
        Dim Zone As String = Path.Combine(Root, "Zone1")
        Dim Dm As New DataManager
        ' Init returns 0 for a root given with a trailing slash.
        Assert.Equal(0, Dm.Init(Root & "/"))
        Dm.SetWorkingArea(Root, "Project", Zone, "Zone1")
        Assert.True(Directory.Exists(Zone))

        ' Builds the migration mask and the processing settings through the native stand-ins.
        Dm.SetRadarConfiguration(TwoArrayConfiguration())
        Assert.Equal(100000000.0F, Dm.GetPropvel())
        Directory.Delete(Root, True)
    End Sub

End Class
