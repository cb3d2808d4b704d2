Imports System.Net
Imports WelviLix.SimpleDNS
Imports WelviLix.SimpleDNS.Plugin
Imports Xunit

Public Class DhcpServiceTests

    ''' <summary>The server side the plug-in reports to.</summary>
    Private Class TestHost
        Implements IHost
        Friend Errors As New List(Of Exception)
        Public Sub LogLine(msg As String) Implements IHost.LogLine
        End Sub
        Public Sub SaveConfig(config As String) Implements IHost.SaveConfig
        End Sub
        Public Sub AsyncError(ex As Exception) Implements IHost.AsyncError
            Errors.Add(ex)
        End Sub
        Public Function UpdateHost(hostName As DomName, ip As SdnsIP, ttl As Integer, comment As String) As Task Implements IHost.UpdateHost
            Return Task.CompletedTask
        End Function
        Public Function UpdatePTR(ip As SdnsIP, name As DomName, ttl As Integer, comment As String) As Task Implements IHost.UpdatePTR
            Return Task.CompletedTask
        End Function
    End Class

    Private Const Mac1 As String = "00155D000001"

    ''' <summary>A client's DHCP packet: type, hardware address, host name "pc1", and the requested address and server when given.</summary>
    Friend Shared Function Packet(msgType As Byte, mac As String, Optional requested As String = Nothing, Optional server As String = Nothing,
                                   Optional ciaddr As String = "0.0.0.0") As Byte()
        Dim p As New List(Of Byte)(New Byte(235) {})
        p(0) = 1 : p(1) = 1 : p(2) = 6 : p(4) = 7
        Dim ci = SdnsIPv4.Parse(ciaddr).GetBytes
        For i = 0 To 5
            If i < 4 Then p(12 + i) = ci(i)
            p(28 + i) = Convert.ToByte(mac.Substring(2 * i, 2), 16)
        Next
        p.AddRange({99, 130, 83, 99, 53, 1, msgType, 12, 3, 112, 99, 49, 55, 1, 121})
        If requested IsNot Nothing Then p.AddRange({50, 4}) : p.AddRange(SdnsIPv4.Parse(requested).GetBytes)
        If server IsNot Nothing Then p.AddRange({54, 4}) : p.AddRange(SdnsIPv4.Parse(server).GetBytes)
        p.Add(255)
        Return p.ToArray
    End Function

    ''' <summary>A reply's address (yiaddr) and options.</summary>
    Private Shared Function Read(reply As Byte(), ByRef yiaddr As String) As Dictionary(Of Byte, Byte())
        yiaddr = New IPAddress(reply.Skip(16).Take(4).ToArray).ToString
        Dim opts As New Dictionary(Of Byte, Byte()), i = 240
        While reply(i) <> 255
            opts(reply(i)) = reply.Skip(i + 2).Take(reply(i + 1)).ToArray
            i += 2 + reply(i + 1)
        End While
        Return opts
    End Function

    ''' <summary>Which address a client gets, and when it gets a NAK or nothing.</summary>
    <Fact>
    Public Sub AddressesAreChosenAsReservationsLeasesAndTheScopeSay()
        Dim p As New DHCPPlugIn With {.Host = New TestHost}
        p.LoadConfig("<Config Server=""192.168.1.1"" Mask=""24"" DNSSuffix=""lan.example"" From=""192.168.1.10"" To=""192.168.1.12"">" &
                     "<Options LeaseTime=""600""><Route Destination=""10.0.0.0/8"" Router=""192.168.1.2"" /></Options>" &
                     "<Reservation IP=""192.168.1.50"" MAC=""00155D0000AA"" SupplyHostName=""nas"" /></Config>", Guid.NewGuid, "")
        Dim from As New IPEndPoint(IPAddress.Parse("192.168.1.99"), 68), sendTo As IPEndPoint = Nothing, yi As String = Nothing
        Dim o As Dictionary(Of Byte, Byte()) = Nothing
        Dim ask = Function(pkt As Byte()) As String
                      Dim r = p.Answer(pkt, from, sendTo)
                      If r Is Nothing Then Return "none"
                      o = Read(r, yi)
                      Return o(53)(0) & " " & yi
                  End Function

        ' The reservation wins over what the client asks for, and supplies its host name.
        Assert.Equal("2 192.168.1.50", ask(Packet(1, "00155D0000AA", "192.168.1.11")))
        Assert.Equal("5 192.168.1.50", ask(Packet(3, "00155D0000AA", "192.168.1.50")))
        ' The acknowledgement carries the lease time, mask, DNS server, suffix and the routes asked for (option 55).
        Assert.Equal({0, 0, 2, 88}, o(51))
        Assert.Equal({255, 255, 255, 0}, o(1))
        Assert.Equal({192, 168, 1, 1}, o(6))
        Assert.Equal("lan.example", Text.Encoding.ASCII.GetString(o(15)))
        Assert.Equal({8, 10, 192, 168, 1, 2}, o(121))
        Assert.Equal("nas", p.Leases.Item(0).ClientName)
        ' A free address asked for is given; asking for another one then gets a NAK.
        Assert.Equal("5 192.168.1.11", ask(Packet(3, Mac1, "192.168.1.11")))
        Assert.Equal("6 0.0.0.0", ask(Packet(3, Mac1, "192.168.1.12")))
        ' A request that names another server gets no answer; a declined address is held back.
        Assert.Equal("none", ask(Packet(3, "00155D000002", "192.168.1.10", "192.168.1.2")))
        Assert.Equal("none", ask(Packet(4, "00155D000002", "192.168.1.10")))
        Assert.Equal("2 192.168.1.12", ask(Packet(1, "00155D000002")))
        ' A released lease expires and its address goes to the next client; a full scope offers nothing.
        Assert.Equal("none", ask(Packet(7, Mac1, ciaddr:="192.168.1.11")))
        Dim released As dhcpLease = Nothing
        Assert.True(p.Leases.TryGetValue(SdnsIPv4.Parse("192.168.1.11"), released) AndAlso released.HasExpired)
        Assert.Equal("5 192.168.1.11", ask(Packet(3, "00155D000003", "192.168.1.11")))
        Assert.Equal("5 192.168.1.12", ask(Packet(3, "00155D000002", "192.168.1.12")))
        Assert.Equal("none", ask(Packet(1, "00155D000004")))
        Assert.Equal(from, sendTo)
    End Sub

End Class
