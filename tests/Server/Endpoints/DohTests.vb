Imports WelviLix.SimpleDNS
Imports Xunit

' DNS over HTTPS (DohListener) as the server starts it from its endpoints.
<Collection("Server")>
Public Class DohTests

    ''' <summary>
    ''' Every test class in the collection calls Endpoints.Ensure. It adds the endpoints and
    ''' restarts the server only on its first call, so whichever class runs first pays that cost.
    ''' </summary>
    Public Sub New(ByVal fixture As ServerFixture)
        Endpoints.Ensure(fixture)
    End Sub

    Private Shared Function Url(ByVal ssl As Boolean, Optional ByVal path As String = "/doh/dns-query") As String
        Return If(ssl, "https://localhost:" & Endpoints.DohsPort, "http://127.0.0.1:" & Endpoints.DohPort) & path
    End Function

    Private Shared Function Base64Url(ByVal b As Byte()) As String
        ' This is base64url without padding, the form the dns parameter takes. For example, {255,
        ' 254} encodes as "//4=", which becomes "__4".
        Return Convert.ToBase64String(b).TrimEnd("="c).Replace("+"c, "-"c).Replace("/"c, "_"c)
    End Function

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub GetAndPostAreAnsweredFromTheZones(ByVal ssl As Boolean)
        ' Tests in the "Server" collection run one at a time. The counter should therefore rise by
        ' exactly this test's three requests, the NXDOMAIN GET included.
        Dim before = DnsStatistics.DohRequests
        Dim get1 = Endpoints.Http("GET", Url(ssl) & "?dns=" & Base64Url(ServerFixture.BuildQuery("www.example.com", DNSRecType.A)))
        Assert.Equal(200, get1.Status)
        Assert.Equal("application/dns-message", get1.ContentType)
        Assert.Equal("192.0.2.80", Endpoints.FirstAnswer(get1.Body))
        Dim post = Endpoints.Http("POST", Url(ssl), ServerFixture.BuildQuery("example.com", DNSRecType.MX), "application/dns-message")
        Assert.Equal(200, post.Status)
        Assert.Equal("[10] mail.example.com", Endpoints.FirstAnswer(post.Body))
        Dim nx = ServerFixture.ParseReply(Endpoints.Http("GET", Url(ssl) & "?dns=" & Base64Url(ServerFixture.BuildQuery("nope.example.com", DNSRecType.A))).Body)
        Assert.Equal(DnsConstants.DnsResponseCode.NameError, nx.ResponseCode)
        Assert.Equal(before + 3, DnsStatistics.DohRequests)
    End Sub

    <Fact>
    Public Sub ClientBehindAProxyMayHaveAnIpv6Address()
        Dim ep = ServerHost.Settings.ListenEndpoints.Single(Function(e) e.Kind = DnsEndpoint.EndpointType.DoH AndAlso e.Port = Endpoints.DohPort)
        ' This changes the endpoint object in the live settings. The Finally puts it back so later
        ' tests see the direct case.
        ep.BehindProxy = True
        Try
            ' The request is built by hand because Endpoints.Http cannot add headers. The
            ' forwarded list ends with an IPv6 address, and the test only needs an answer to come
            ' back.
            Dim req = DirectCast(Net.WebRequest.Create(Url(False) & "?dns=" & Base64Url(ServerFixture.BuildQuery("www.example.com", DNSRecType.A))), Net.HttpWebRequest)
            req.Headers("X-Forwarded-For") = "192.0.2.1, 2001:db8::1"
            req.Timeout = 10000
            Using resp = req.GetResponse(), ms As New IO.MemoryStream
                resp.GetResponseStream().CopyTo(ms)
                Assert.Equal("192.0.2.80", Endpoints.FirstAnswer(ms.ToArray()))
            End Using
        Finally
            ep.BehindProxy = False
        End Try
    End Sub

    <Fact>
    Public Sub BadRequestsGetTheListenersErrors()
        Dim response = ServerFixture.BuildQuery("www.example.com", DNSRecType.A)
        ' Sets the top bit of the third header byte, the QR flag, so the POST body reads as a
        ' response rather than a query.
        response(2) = response(2) Or CByte(128)
        For Each c In {("GET", "", Nothing, 400, "Query parameter 'dns' missing or empty"),
                       ("GET", "?dns=a*b", Nothing, 400, "Error decoding 'dns' query parameter"),
                       ("GET", "?dns=" & Base64Url({1, 2, 3}), Nothing, 400, "DNS message is too short"),
                       ("POST", "", response, 400, "Data is not a DNS query"),
                       ("PUT", "", response, 405, "Method not allowed - GET or POST only")}
            ' Only cases with a body send a content type. Item5 is a prefix of the error text, not
            ' the whole text.
            Dim r = Endpoints.Http(c.Item1, Url(False) & c.Item2, c.Item3, If(c.Item3 Is Nothing, Nothing, "application/dns-message"))
            Assert.Equal(c.Item4, r.Status)
            Assert.StartsWith(c.Item5, Text.Encoding.UTF8.GetString(r.Body))
        Next
        Assert.Equal(404, Endpoints.Http("GET", Url(False, "/doh/other")).Status)
        ' A POST without a length is refused by the HTTP listener itself; the server goes on serving.
        Using t As New Net.Sockets.TcpClient("127.0.0.1", Endpoints.DohPort), s = t.GetStream()
            Dim req = Text.Encoding.ASCII.GetBytes("POST /doh/dns-query HTTP/1.1" & vbCrLf & "Host: 127.0.0.1" & vbCrLf & vbCrLf)
            s.Write(req, 0, req.Length)
            ' A 100-byte buffer is enough for the status line. The read timeout makes a silent
            ' listener fail the test rather than hang it.
            Dim buf(99) As Byte
            s.ReadTimeout = 5000
            Assert.StartsWith("HTTP/1.1 411", Text.Encoding.ASCII.GetString(buf, 0, s.Read(buf, 0, buf.Length)))
        End Using
        ' A normal query afterwards shows the refused request did not stop the DoH endpoint.
        Assert.Equal(200, Endpoints.Http("GET", Url(False) & "?dns=" & Base64Url(ServerFixture.BuildQuery("www.example.com", DNSRecType.A))).Status)
    End Sub

End Class
