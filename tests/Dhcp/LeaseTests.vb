Imports WelviLix.SimpleDNS
Imports Xunit

Public Class DhcpLeaseTests

    Private Shared Function Lease(ip As String, name As String, Optional expires As DateTime = Nothing) As dhcpLease
        Return New dhcpLease With {.IPAddr = SdnsIPv4.Parse(ip), .ClientName = name, .HWAddr = ByteLabel.FromHex("00155D0000" & ip.Split("."c)(3)),
                                   .Expires = If(expires = Nothing, DateTime.MaxValue, expires)}
    End Function

    <Fact>
    Public Sub LeaseTableIsKeptByAddressAndByNameAndThroughTheServersState()
        Dim p As New DHCPPlugIn
        ' The leases are added out of address order, and two of them share the name beta.
        For Each l In {Lease("192.168.1.12", "beta"), Lease("192.168.1.10", "alpha", #1/2/2030 3:04:05 AM#), Lease("192.168.1.11", "beta")}
            p.Leases.Add(l)
        Next
        ' Enumeration follows address order, whatever the order of adding.
        Assert.Equal({"192.168.1.10", "192.168.1.11", "192.168.1.12"}, p.Leases.Select(Function(l) l.IPAddr.ToString))
        ' In name order alpha is at index 0, so the first beta is at index 1.
        Assert.Equal(1, p.Leases.FindFirstNamed("beta"))
        ' Of the two betas, the one at .12 (added first) takes index 1 here. Once it is removed,
        ' .11 moves up to that index.
        Assert.Equal("192.168.1.12", p.Leases.ItemByNameIdx(1).IPAddr.ToString)
        p.Leases.Remove(SdnsIPv4.Parse("192.168.1.12"))
        Assert.Equal("192.168.1.11", p.Leases.ItemByNameIdx(1).IPAddr.ToString)
        Assert.Equal(-1, p.Leases.FindFirstNamed("gamma"))

        Dim restarted As New DHCPPlugIn
        ' SaveState text loaded into a new plug-in saves to identical text, and each expiry is
        ' kept to the second.
        restarted.LoadState(p.SaveState())
        Assert.Equal(p.SaveState(), restarted.SaveState())
        Dim l10 As dhcpLease = Nothing
        Assert.True(restarted.Leases.TryGetValue(SdnsIPv4.Parse("192.168.1.10"), l10))
        Assert.Equal(#1/2/2030 3:04:05 AM#, l10.Expires)
        ' An empty lease table saves as an empty string.
        Assert.Equal("", New DHCPPlugIn().SaveState())
    End Sub

    <Fact>
    Public Sub ViewThatAsksGetsEveryLeaseAsAMessageItReadsBack()
        Dim p As New DHCPPlugIn
        p.Leases.Add(Lease("192.168.1.10", "alpha", #1/1/1970 12:01:40 AM#))
        p.Leases.Add(Lease("192.168.1.11", "beta"))
        Dim sent As New List(Of Tuple(Of Integer, Byte()))
        AddHandler p.MsgToViewUI, Sub(id, data) sent.Add(Tuple.Create(id, data))
        ' Request 7 with data {1} makes one reply per lease, and each reply is sent with the same
        ' id 7.
        p.MsgFromViewUI(7, {1})
        Assert.Equal({7, 7}, sent.Select(Function(s) s.Item1))
        ' The first lease's message is checked byte for byte. The second is decoded with
        ' FromServiceMsg, showing that a MaxValue expiry, the name and the MAC survive.
        Assert.Equal("02-C0-A8-01-0A-00-00-00-64-00-06-00-15-5D-00-00-10-61-6C-70-68-61", BitConverter.ToString(sent(0).Item2))
        Dim back = dhcpLease.FromServiceMsg(sent(1).Item2)
        Assert.Equal("192.168.1.11", back.IPAddr.ToString)
        Assert.Equal("beta", back.ClientName)
        Assert.Equal(DateTime.MaxValue, back.Expires)
        Assert.Equal("00155D000011", back.HWAddr.ToHex)
    End Sub

End Class
