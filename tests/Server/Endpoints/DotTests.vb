Imports WelviLix.SimpleDNS
Imports Xunit

' DNS over TLS (DotListener) as the server starts it from its endpoints.
<Collection("Server")>
Public Class DotTests

    Public Sub New(ByVal fixture As ServerFixture)
        Endpoints.Ensure(fixture)
    End Sub

    <Fact>
    Public Sub QueriesOnOneTlsConnectionAreAnswered()
        Dim before = DnsStatistics.DotRequests
        ' Both queries share one TLS connection, so the counter rising by two shows that each
        ' query on that connection is counted.
        Dim replies = Endpoints.AskTls(ServerFixture.BuildQuery("www.example.com", DNSRecType.AAAA), ServerFixture.BuildQuery("_sip._tcp.example.com", DNSRecType.SRV))
        Assert.Equal("2001:db8::80", Endpoints.FirstAnswer(replies(0)))
        Assert.Equal("[10, 60, 5060] mail.example.com", Endpoints.FirstAnswer(replies(1)))
        Assert.Equal(before + 2, DnsStatistics.DotRequests)
    End Sub

    <Fact>
    Public Sub EndpointWhoseCertificateFileIsMissingIsNotStarted()
        Dim port = ServerFixture.FreePort()
        ' Ensure provides only tls.pfx, so this endpoint has no certificate file to load.
        DotListener.Start(New DnsEndpoint With {.Kind = DnsEndpoint.EndpointType.DoT, .Address = SdnsIPv4.Loopback, .Port = CUShort(port), .CertificateName = "missing.pfx"})
        ' A refused connection on this fresh port shows that Start opened no listening socket for
        ' the endpoint.
        Assert.Throws(Of Net.Sockets.SocketException)(Sub() Call New Net.Sockets.TcpClient("127.0.0.1", port).Close())
    End Sub

End Class
