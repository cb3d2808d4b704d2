' Answers DNS-over-HTTP queries at the path /doh/dns-query on an HttpListener. TryStart builds the
' prefix from Options, starts the listener and launches ListenLoop without waiting for it.
' ListenLoop takes requests until Stop sets _stopped and hands each one to HandleRequest.
' HandleRequest reads the DNS message from a GET parameter or a POST body, checks it, works out
' the client address and passes it to DnsRequest.HandleRequestAsync, then writes back the single
' reply packet. Options must be assigned before TryStart is called.
Imports WelviLix.SimpleDNS
Imports System.Text

Public NotInheritable Class DohListener
    Friend Options As DnsEndpoint

    Private _listener As System.Net.HttpListener
    Private _stopped As Boolean = False
    Friend Prefix As String

    Friend Function TryStart(ByRef errorMessage As String) As Boolean
        Prefix = (If(Options.UseSsl, "https://", "http://")) + If(Options.HostName = DomName.Root, "*", Options.HostName.ToString(False)) +
            If(Options.Port = If(Options.UseSsl, 443, 80), "", ":" & Options.Port) + "/doh/"
        _listener = New System.Net.HttpListener()
        _listener.IgnoreWriteExceptions = True
        Try
            _listener.Prefixes.Add(Prefix)
            _listener.Start()
        Catch ex As Exception
            errorMessage = ex.Message
            Return False
        End Try
        ServerHost.LogEvent(EventLogEntryType.Information, 1, "Listening for DNS requests via HTTP (DoH) at " + Prefix + "dns-query", "")
        ' ListenLoop is an Async Sub and is not awaited, so TryStart returns True while the loop
        ' keeps running.
        ListenLoop()
        Return True
    End Function

    Private Async Sub ListenLoop()
        While Not _stopped
            Dim ctx As System.Net.HttpListenerContext
            Try
                ctx = Await _listener.GetContextAsync
            Catch ex As Exception
                ' Stop makes the pending GetContextAsync fail, and _stopped tells that apart from
                ' a real error. In both cases the loop ends, so any failure to get a context stops
                ' all listening.
                If _stopped Then Exit Sub
                DiagnosticLog.Write(0, "DoH listener - error getting HTTP request context: " + ex.Message, False)
                Exit Sub
            End Try
            If AnsweredByListener(ctx.Request) Then Continue While
            ' HandleRequest is not awaited either, so several requests can be in progress at the
            ' same time.
            HandleRequest(ctx)
        End While
    End Sub

    ''' <summary>
    ''' Mono answers a POST or PUT that has no Content-Length and is not chunked with 411 itself,
    ''' and still hands the request on, its response closed.
    ''' </summary>
    Friend Shared Function AnsweredByListener(ByVal req As System.Net.HttpListenerRequest) As Boolean
        Return req.Headers("Content-Length") Is Nothing AndAlso (req.HttpMethod = "POST" OrElse req.HttpMethod = "PUT") AndAlso
            Not String.Equals(req.Headers("Transfer-Encoding"), "chunked", StringComparison.OrdinalIgnoreCase)
    End Function

    Friend Sub [Stop]()
        ' Repeated calls do nothing after the first one.
        If _stopped Then Exit Sub
        _stopped = True
        Try
            _listener.Stop()
        Catch
        End Try
    End Sub

    Private Async Sub HandleRequest(ByVal ctx As System.Net.HttpListenerContext)
        ctx.Response.AddHeader("Server", "Simple-DNS-Plus/" + My.Application.Info.Version.ToString(3))
        ' Because chunking is off, ContentLength64 has to be set before the body is written, which
        ' both SendError and the reply path do.
        ctx.Response.SendChunked = False
        ctx.Response.KeepAlive = True
        ctx.Response.AddHeader("Cache-Control", "max-age=0")
        If ctx.Request.Url.AbsolutePath <> "/doh/dns-query" Then
            SendError(ctx, 404, "Not found")
            Exit Sub
        End If

        Dim qdns As Byte()
        If ctx.Request.HttpMethod = "GET" Then
            Dim dns As String = ctx.Request.QueryString("dns")
            If dns Is Nothing Then
                SendError(ctx, 400, "Query parameter 'dns' missing or empty")
                Exit Sub
            End If

            ' This turns base64url into standard base64 and restores the padding. A length of 10
            ' leaves a remainder of 2, so "==" is added. A remainder of 1 adds "===", which
            ' FromBase64String rejects, and the client gets a 400.
            dns = dns.Replace("-"c, "+"c).Replace("_"c, "/"c)
            If dns.Length Mod 4 > 0 Then dns += "===".Substring(0, 4 - dns.Length Mod 4)
            Try
                qdns = Convert.FromBase64String(dns)
            Catch ex As Exception
                SendError(ctx, 400, "Error decoding 'dns' query parameter: " + ex.Message)
                Exit Sub
            End Try
        ElseIf ctx.Request.HttpMethod = "POST" Then
            ' ContentLength64 is -1 when the request carries no Content-Length header.
            If ctx.Request.ContentLength64 < 0 Then
                SendError(ctx, 411, "Length required")
                Exit Sub
            End If
            ' 65535 is the largest DNS message, and the cap also keeps the CInt conversion below
            ' in range.
            If ctx.Request.ContentLength64 > UShort.MaxValue Then
                SendError(ctx, 413, "DNS message is too long")
                Exit Sub
            End If
            qdns = New Byte(CInt(ctx.Request.ContentLength64) - 1) {}
            Dim total As Integer = 0
            ' ReadAsync can return fewer bytes than asked for, so reading repeats until the buffer
            ' is full. A result of 0 means the body ended early.
            While total < qdns.Length
                Dim n As Integer = Await ctx.Request.InputStream.ReadAsync(qdns, total, qdns.Length - total)
                If n = 0 Then
                    SendError(ctx, 400, "DNS message is incomplete")
                    Exit Sub
                End If
                total += n
            End While
        Else
            SendError(ctx, 405, "Method not allowed - GET or POST only")
            Exit Sub
        End If

        ' 12 bytes is the fixed size of a DNS header.
        If qdns.Length < 12 Then
            SendError(ctx, 400, "DNS message is too short")
            Exit Sub
        End If
        ' The high bit of byte 2 is the QR flag, which is set in responses.
        If (qdns(2) And &H80) > 0 Then
            SendError(ctx, 400, "Data is not a DNS query")
            Exit Sub
        End If

        Dim ipa = SdnsIP.FromIPAddress(ctx.Request.RemoteEndPoint.Address)

        ' Only the last comma-separated entry is used. "[v6]:port" keeps what is inside the
        ' brackets, and "host:port" with a single colon drops the port. A bare IPv6 address has
        ' several colons, so it is left unchanged.
        If Options.BehindProxy Then
            Dim s As String = ctx.Request.Headers("x-forwarded-for")
            If s IsNot Nothing Then
                Dim parts As String() = s.Split(","c)
                s = parts(parts.Length - 1).Trim()
                If s.StartsWith("[") Then
                    Dim endIdx As Integer = s.IndexOf("]")
                    If endIdx > 0 Then s = s.Substring(1, endIdx - 1)
                Else
                    Dim idx As Integer = s.IndexOf(":")
                    If idx > 0 AndAlso idx = s.LastIndexOf(":") Then s = s.Substring(0, idx)
                End If
                ipa = SdnsIP.Parse(s)
            End If
        End If

        DnsStatistics.DohRequests += 1
        Dim tok = ServerHost.StopSource.Token

        Dim res As Byte()() = Await DnsRequest.HandleRequestAsync(DnsRequest.Transport2.doh, ipa, New RecordReader(qdns), tok)

        ' If the server stopped or was cancelled during resolution, nothing is written back.
        If Not _stopped AndAlso Not tok.IsCancellationRequested Then
            ' An empty result aborts the connection without sending any HTTP response.
            If res.Length = 0 Then
                ctx.Response.Abort()
            ElseIf res.Length > 1 Then
                ' DoH carries one DNS message per HTTP response.
                Throw New Exception("Can only send single response packet via DoH")
            Else
                DnsStatistics.RecordPacket(New ArraySegment(Of Byte)(res(0)))
                Metrics.RecordActivity(1)
                ' Write failures, for example when the client has already disconnected, are
                ' swallowed here.
                Try
                    ctx.Response.ContentType = "application/dns-message"
                    ctx.Response.ContentLength64 = res(0).Length
                    ctx.Response.OutputStream.Write(res(0), 0, res(0).Length)
                    ctx.Response.Close()
                Catch
                End Try
            End If
        End If
    End Sub

    Private Sub SendError(ByVal ctx As System.Net.HttpListenerContext, ByVal statusCode As Integer, ByVal message As String)
        ctx.Response.StatusCode = statusCode
        ctx.Response.ContentType = "text/plain"
        Dim b() As Byte = Encoding.UTF8.GetBytes(message)
        ctx.Response.ContentLength64 = b.Length
        ctx.Response.OutputStream.Write(b, 0, b.Length)
        ctx.Response.Close()
    End Sub

End Class
