Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports WelviLix.SimpleDNS

''' <summary>
''' The endpoints of DoH, DoT and the HTTP API, added once to the options of the suite's server
''' (ServerFixture), which then starts again from them: DoH over HTTP for any host name (the
''' default host name), DoH over HTTPS for localhost (with the certificate that Mono's HttpListener
''' takes for its port), DoT with the certificate file localhost.pfx, the HTTP API with version 1.
''' </summary>
Friend Module Endpoints

    ''' <summary>
    ''' These ports are chosen by the first Ensure call and shared by all test classes; they stay
    ''' zero until that call.
    ''' </summary>
    Friend DohPort, DohsPort, DotPort, ApiPort As Integer
    ''' <summary>
    ''' Being module-level, this flag holds for the whole test run, so the endpoints are added and
    ''' the server restarted only once.
    ''' </summary>
    Private Started As Boolean

    Friend Sub Ensure(ByVal server As ServerFixture)
        If Started Then Return
        Started = True
        DohPort = ServerFixture.FreePort()
        DohsPort = ServerFixture.FreePort()
        DotPort = ServerFixture.FreePort()
        ApiPort = ServerFixture.FreePort()
        Dim certs = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Server", "Endpoints")
        ' The DoT endpoint names tls.pfx as its certificate, so the file is copied into the
        ' server's data directory under that name. True overwrites a copy left by an earlier run.
        IO.File.Copy(IO.Path.Combine(certs, "localhost.pfx"), IO.Path.Combine(server.DataDir, "tls.pfx"), True)
        Dim monoDir = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), ".mono", "httplistener")
        IO.Directory.CreateDirectory(monoDir)
        ' Mono's HttpListener looks for <port>.cer and <port>.pvk in this folder. For example, a
        ' DohsPort of 45123 gives 45123.cer and 45123.pvk.
        Dim monoFiles = {".cer", ".pvk"}.Select(Function(ext) IO.Path.Combine(monoDir, DohsPort & ext)).ToArray()
        IO.File.Copy(IO.Path.Combine(certs, "localhost.cer"), monoFiles(0), True)
        IO.File.Copy(IO.Path.Combine(certs, "localhost.pvk"), monoFiles(1), True)
        Dim s = ServerHost.Settings
        ' With no HostName, this plain-HTTP endpoint answers for any host.
        s.ListenEndpoints.Add(New DnsEndpoint With {.Kind = DnsEndpoint.EndpointType.DoH, .Port = CUShort(DohPort), .UseSsl = False})
        s.ListenEndpoints.Add(New DnsEndpoint With {.Kind = DnsEndpoint.EndpointType.DoH, .Port = CUShort(DohsPort), .HostName = DomName.Parse("localhost", False)})
        s.ListenEndpoints.Add(New DnsEndpoint With {.Kind = DnsEndpoint.EndpointType.DoT, .Address = SdnsIPv4.Loopback, .Port = CUShort(DotPort),
                              .HostName = DomName.Parse("localhost", False), .CertificateName = "tls.pfx"})
        ' Version 1 is turned on because HttpApiTests exercise the /v1 routes.
        s.HttpApiPrefix = "http://127.0.0.1:" & ApiPort & "/"
        s.HttpApiEnableV1 = True
        ' The settings are saved before the stop so the server, when started again by Restart,
        ' runs with the new endpoints and API options.
        s.Save()
        ServerHost.StopServer("Endpoints added", True)
        server.Restart()
        ' The listener has read them at its start.
        For Each f In monoFiles
            ' The key files are removed once read, so they stay on disk only as long as the
            ' listener needs them.
            IO.File.Delete(f)
        Next
    End Sub

    ''' <summary>One HTTP request (any certificate accepted); the status, content type and body.</summary>
    Friend Function Http(ByVal method As String, ByVal url As String, Optional ByVal body As Byte() = Nothing, Optional ByVal contentType As String = Nothing,
                         Optional ByVal credentials As NetworkCredential = Nothing) As (Status As Integer, ContentType As String, Body As Byte())
        Dim req = DirectCast(WebRequest.Create(url), HttpWebRequest)
        req.Method = method
        ' Any server certificate is accepted, which lets the HTTPS DoH endpoint use the localhost
        ' test certificate.
        req.ServerCertificateValidationCallback = Function(s, c, ch, e) True
        req.Timeout = 10000
        ' Setting the header directly sends Basic credentials with the first request, instead of
        ' only after a 401 challenge.
        If credentials IsNot Nothing Then req.Headers("Authorization") = "Basic " & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(credentials.UserName & ":" & credentials.Password))
        If contentType IsNot Nothing Then req.ContentType = contentType
        If body IsNot Nothing Then
            req.ContentLength = body.Length
            Using s = req.GetRequestStream()
                s.Write(body, 0, body.Length)
            End Using
        End If
        Dim resp As HttpWebResponse
        Try
            resp = DirectCast(req.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            resp = DirectCast(ex.Response, HttpWebResponse)
        End Try
        Using ms As New IO.MemoryStream
            resp.GetResponseStream().CopyTo(ms)
            resp.Close()
            ' The body is copied out before the response is closed, so the caller gets a byte
            ' array that stays valid afterwards.
            Return (CInt(resp.StatusCode), resp.ContentType, ms.ToArray())
        End Using
    End Function

    Friend Function HttpText(ByVal method As String, ByVal url As String, Optional ByVal body As String = Nothing,
                             Optional ByVal credentials As NetworkCredential = Nothing) As (Status As Integer, Text As String)
        ' A string body is sent as UTF-8 text/plain. With no body, neither a body nor a content
        ' type is set.
        Dim r = Http(method, url, If(body Is Nothing, Nothing, Text.Encoding.UTF8.GetBytes(body)), If(body Is Nothing, Nothing, "text/plain"), credentials)
        Return (r.Status, Text.Encoding.UTF8.GetString(r.Body))
    End Function

    Friend Function Api(ByVal path As String) As String
        Return "http://127.0.0.1:" & ApiPort & path
    End Function

    ''' <summary>Queries over one TLS connection to the DoT endpoint; the replies in order.</summary>
    Friend Function AskTls(ParamArray queries As Byte()()) As List(Of Byte())
        Dim replies As New List(Of Byte())
        Using t As New TcpClient("127.0.0.1", DotPort), ssl As New SslStream(t.GetStream(), False, Function(s, c, ch, e) True)
            ssl.ReadTimeout = 5000
            ssl.AuthenticateAsClient("localhost")
            For Each q In queries
                ' Each DNS message on the stream is preceded by its length as two bytes, high byte
                ' first. For example, a 300-byte query is prefixed with 1 and 44.
                ssl.Write({CByte(q.Length >> 8), CByte(q.Length And 255)}, 0, 2)
                ssl.Write(q, 0, q.Length)
                ' Each reply is read before the next query is written, so replies line up with
                ' queries. The read timeout fails a missing reply rather than hanging.
                Dim len = ServerFixture.ReadAll(ssl, 2)
                replies.Add(ServerFixture.ReadAll(ssl, CInt(len(0)) << 8 Or len(1)))
            Next
        End Using
        Return replies
    End Function

    ''' <summary>The first answer record's display text.</summary>
    Friend Function FirstAnswer(ByVal reply As Byte()) As String
        ' First throws when the reply has no answer records, so asking for a missing name raises
        ' an exception here instead of returning an empty string.
        Return ServerFixture.Records(ServerFixture.ParseReply(reply), 1).First().Display
    End Function

End Module
