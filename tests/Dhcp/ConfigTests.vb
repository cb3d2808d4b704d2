Imports WelviLix.SimpleDNS
Imports Xunit

Public Class DhcpConfigTests

    Private Const OldConfig As String =
        "<DHCP Server=""192.168.1.1"" Mask=""24"" From=""192.168.1.100"" To=""192.168.1.200"" DNSSuffix=""lan.example"" LeaseTime=""3600"" UpdateForward=""true"" />" &
        "<AltDNS IP=""192.0.2.53"" /><Route Destination=""0.0.0.0/0"" Router=""192.168.1.254"" />" &
        "<Route Destination=""10.9.8.7/8"" Router=""192.168.1.253"" /><Reservation IP=""192.168.1.50"" MAC=""00:15:5d:0a:0b:0c"" />"

    <Fact>
    Public Sub OldFormatIsReadAndSavedInTheNewOneThatReadsBackTheSame()
        Dim cfg = dhcpConfig.Load(OldConfig)
        Assert.True(cfg.DynAssign)
        Assert.Equal("192.168.1.254", cfg.DefOptions.Gateway.ToString)
        Assert.Equal("10.0.0.0", Assert.Single(cfg.DefOptions.Routes).DestFirstIP.ToString)
        Assert.Equal("192.0.2.53", Assert.Single(cfg.DefOptions.DnsServers).ToString)
        Assert.Equal("00155D0A0B0C", Assert.Single(cfg.Reservations).HWAddr.ToHex)
        ' With no port given, 67 is used.
        Assert.Equal(67, cfg.Port)

        Dim saved = cfg.Save()
        ' The default port is not written, and the saved text loads and saves again unchanged.
        Assert.DoesNotContain("Port=", saved)
        Dim again = dhcpConfig.Load(saved)
        Assert.Equal(saved, again.Save())
        Assert.Equal(3600, again.DefOptions.LeaseTime)
        Assert.Equal("lan.example", again.DNSSuffix.ToString)

        ' A port other than 67 is written and read back.
        again.Port = 6767
        Assert.Equal(6767, dhcpConfig.Load(again.Save()).Port)
    End Sub

End Class
