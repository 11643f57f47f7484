Imports GPRConfigurationNET

Public Class ConfigurationTests

    <Fact>
    Public Sub ConfigureRadarSystem()
        ' The two arrays give five channels in all: channel 2 is the HH channel, and channels 3 to
        ' 5 are the VV channels.
        Dim Config As GPR_System_Configuration = TwoArrayConfiguration(2, 3)
        Assert.Equal(5, Config.Channels.Count)

        Dim HH As GPR_SYSTEM_Channel = Config.GetChannel(2)
        Assert.Equal("HH", HH.Polarization)
        Assert.Equal(600, HH.Freq_MHz)
        Assert.Equal(0.1F, HH.DBistatic, 4)
        Assert.Equal(0.0F, HH.Xs, 4)
        Assert.Equal(0.1F, HH.Ys, 4)
        ' The expected value is 0.0078125: 40 / 256 = 0.15625, scaled by 1e-9 and by 1e8, then
        ' halved.
        Assert.Equal(40 / 256 / 1000000000.0 * 100000000.0 / 2, HH.YCell, 6)

        ' The VV channels came in descending Ys; their array is ordered by Ys.
        Assert.Equal(2, Config.ChannelsArray.Count)
        Dim VV As GPR_SYSTEM_ChannelArray = Config.ChannelsArray(1)
        Assert.Equal("VV", VV.Polarization)
        Assert.Equal(200, VV.Freq_MHz)
        Assert.Equal({5, 4, 3}, VV.Channels.Cast(Of GPR_SYSTEM_Channel).Select(Function(C) C.Id).ToArray())
        Assert.Equal(0.2F, VV.Channels(2).Ys, 4)
        Assert.Equal("RX", Config.GetRX(3, 2).Type)

        Config.GetChannel(4).Enabled = False
        Dim Copy As New GPR_System_Configuration
        Copy.InitFromObj(Config)
        ' NotSame with equal Ys shows that InitFromObj builds new channel objects instead of
        ' sharing them.
        Assert.NotSame(Config.GetChannel(3), Copy.GetChannel(3))
        Assert.Equal(Config.GetChannel(3).Ys, Copy.GetChannel(3).Ys)
        Assert.False(Copy.GetChannel(4).Enabled)

        ' Removing antenna 1 drops VV channels 3 to 5 and their array, but Copy still holds all
        ' three.
        Config.RemoveAntenna(1)
        Assert.Equal({1, 2, 3}, Config.Channels.Cast(Of GPR_SYSTEM_Channel).Select(Function(C) C.Id).ToArray())
        Assert.Equal(1, Config.ChannelsArray.Count)
        Assert.Equal(3, Copy.ChannelsArray(1).Channels.Count)

        ' After the last DAD is removed, no antennas, channels or DADs remain.
        Config.RemoveDAD(1)
        Assert.Equal(0, Config.Antennas.Count + Config.Channels.Count + Config.DADs.Count)
    End Sub

End Class
