Imports System.Text
Imports WelviLix.SimpleDNS

' The HTTP API (options HTTPAPI_*): a listener on HttpApiPrefix, Basic authentication with
' HttpApiUserId and HttpApiPassword when HttpApiAuth is not 0, CORS headers for the origins of
' CorsOrigins, and the router of its calls (described by the swagger files of Resources.resx).
' Version 1 answers only with HttpApiEnableV1. Requests run one at a time on ServerHost.UiContext,
' like the commands of the GUI port.
Partial Friend NotInheritable Class ZoneApi

    ''' <summary>
    ''' Set only after Start succeeds, and cleared by StopListener. AcceptLoop keeps its own
    ''' reference, so clearing this field does not stop the loop; closing the listener does.
    ''' </summary>
    Private Shared Listener As HttpListener

    ''' <summary>
    ''' Does nothing when the API is off. If the prefix cannot be registered or the listener cannot
    ''' start, the failure is logged as event 109 and Listener stays Nothing. AcceptLoop is an Async
    ''' Sub, so this returns once its first GetContextAsync awaits.
    ''' </summary>
    Friend Shared Sub StartListener()
        Dim cfg = ServerHost.Settings
        If Not cfg.HttpApiEnabled Then Exit Sub
        ' IgnoreWriteExceptions keeps a client that drops its connection from raising errors while
        ' a reply is written.
        Dim l As New HttpListener With {.IgnoreWriteExceptions = True, .Realm = "DNS server"}
        ' A CORS preflight request carries no credentials.
        If cfg.HttpApiAuth <> 0 Then l.AuthenticationSchemeSelectorDelegate = Function(r) If(r.HttpMethod = "OPTIONS", AuthenticationSchemes.Anonymous, AuthenticationSchemes.Basic)
        Try
            l.Prefixes.Add(cfg.HttpApiPrefix)
            l.Start()
        Catch ex As Exception
            ServerHost.LogEvent(EventLogEntryType.Error, 109, "Could not start the HTTP API at " & cfg.HttpApiPrefix & ": " & ex.Message, "")
            Exit Sub
        End Try
        Listener = l
        ServerHost.LogEvent(EventLogEntryType.Information, 4, "HTTP API at " & cfg.HttpApiPrefix, "")
        AcceptLoop(l)
    End Sub

    Friend Shared Sub StopListener()
        Dim l = Listener
        Listener = Nothing
        ' Closing makes the pending GetContextAsync fail, and AcceptLoop takes that as its signal
        ' to exit.
        If l IsNot Nothing Then l.Close()
    End Sub

    Private Shared Async Sub AcceptLoop(ByVal l As HttpListener)
        Do
            Dim ctx As HttpListenerContext
            Try
                ' Any exception ends the loop for good, including the one caused by closing the
                ' listener; there is no retry.
                ctx = Await l.GetContextAsync()
            Catch ex As Exception
                Exit Sub
            End Try
            ' A request that DohListener.AnsweredByListener reports as handled is not routed here.
            If DohListener.AnsweredByListener(ctx.Request) Then Continue Do
            ' Posting to UiContext runs API calls one after another alongside the GUI port's
            ' commands. The loop does not wait for the handler and goes straight back to
            ' accepting.
            ServerHost.UiContext.Post(Async Sub(state) Await HandleAsync(ctx), Nothing)
        Loop
    End Sub

    Private Shared Async Function HandleAsync(ByVal ctx As HttpListenerContext) As Task
        Dim cfg = ServerHost.Settings
        Dim req = ctx.Request
        ' Starts as "?" so the closing log line still has a value if reading the remote address
        ' throws.
        Dim from = "?"
        Dim status As Integer
        Try
            from = req.RemoteEndPoint.Address.ToString()
            Dim origin = req.Headers("Origin")
            ' The request's own Origin is echoed back, even when the list holds "*". An origin
            ' that is not listed gets no CORS headers.
            If cfg.CorsEnabled AndAlso origin IsNot Nothing AndAlso (cfg.CorsOrigins.Contains(origin) OrElse cfg.CorsOrigins.Contains("*")) Then
                ctx.Response.AddHeader("Access-Control-Allow-Origin", origin)
                ctx.Response.AddHeader("Access-Control-Allow-Headers", "Authorization, Content-Type")
                ctx.Response.AddHeader("Access-Control-Allow-Methods", "GET, PUT, POST, DELETE")
            End If
            ' With authentication off, ctx.User is Nothing and id stays Nothing. With it on, the
            ' selector set in StartListener makes the listener parse Basic credentials.
            Dim id = If(ctx.User Is Nothing, Nothing, TryCast(ctx.User.Identity, HttpListenerBasicIdentity))
            ' OPTIONS is answered with 204 before any credential check, matching the anonymous
            ' scheme chosen for it in StartListener.
            If req.HttpMethod = "OPTIONS" Then
                status = Reply(ctx, 204, "text/plain", "")
            ElseIf cfg.HttpApiAuth <> 0 AndAlso (id Is Nothing OrElse id.Name <> cfg.HttpApiUserId OrElse id.Password <> cfg.HttpApiPassword) Then
                ctx.Response.AddHeader("WWW-Authenticate", "Basic realm=""DNS server""")
                status = Reply(ctx, 401, "text/plain", "Unauthorized")
            Else
                status = Await RouteAsync(ctx)
            End If
        Catch ex As Exception
            ' The exception message is sent to the client with status 500. If that reply also
            ' fails, for example because the response is already closed, the empty Catch drops the
            ' error and status keeps its last value, which is 0 if nothing was sent.
            ServerHost.LogEvent(EventLogEntryType.Error, 110, "HTTP API error on " & req.HttpMethod & " " & req.Url.AbsolutePath & ": " & ex.Message, ServerHost.BuildExceptionReport(ex))
            Try
                status = Reply(ctx, 500, "text/plain", ex.Message)
            Catch
            End Try
        End Try
        ' Every request is logged here, whatever its outcome.
        DiagnosticLog.Write(0, "HTTP API: " & req.HttpMethod & " " & req.Url.PathAndQuery & " from " & from & " -> " & status, False)
    End Function

    ''' <summary>Answers one call; the path is taken relative to the prefix's path.</summary>
    Private Shared Async Function RouteAsync(ByVal ctx As HttpListenerContext) As Task(Of Integer)
        Dim cfg = ServerHost.Settings
        Dim req = ctx.Request
        Dim q = req.QueryString
        Dim prefixPath = cfg.HttpApiPrefix.Substring(cfg.HttpApiPrefix.IndexOf("/"c, cfg.HttpApiPrefix.IndexOf("://") + 3))
        ' Continuing the example, "/api/v2/zones" gives rel "/v2/zones". Math.Min keeps Substring
        ' in range when the request path is shorter than the prefix path, so "/api" gives rel "/".
        Dim rel = "/" & req.Url.AbsolutePath.Substring(Math.Min(prefixPath.Length, req.Url.AbsolutePath.Length))
        Dim seg = rel.Substring(1).Split("/"c)
        Dim route = req.HttpMethod & " " & If(seg.Length = 3 AndAlso seg(1) = "zones", "/" & seg(0) & "/zones/*", rel)
        ' Applies to every path under v1, its swagger.json included.
        If seg(0) = "v1" AndAlso Not cfg.HttpApiEnableV1 Then Return Reply(ctx, 404, "text/plain", "Version 1 of the HTTP API is not enabled")
        Dim zoneName As DomName = Nothing
        Dim zone As ManagedZone = Nothing
        If route.EndsWith("/zones/*") Then
            ' The zone segment is URL-decoded before parsing. A name that does not parse gives 400
            ' whatever the method.
            If Not DomName.TryParse(Uri.UnescapeDataString(seg(2)), zoneName, True) Then Return Reply(ctx, 400, "text/plain", "Invalid zone name")
            ZoneManager.Zones.TryGetValue(zoneName, zone)
            ' PUT and POST may name a zone that does not exist yet, since they add it. Every other
            ' wildcard route needs an existing zone, so the cases below can use zone without a
            ' Nothing check.
            If zone Is Nothing AndAlso Not route.StartsWith("PUT") AndAlso Not route.StartsWith("POST") Then Return Reply(ctx, 404, "text/plain", "Zone not found")
        End If
        Dim group As Integer = -1
        ' group is -1 when the parameter is absent. A value that is present but not an integer is
        ' rejected before routing.
        If q("group") IsNot Nothing AndAlso Not Integer.TryParse(q("group"), group) Then Return Reply(ctx, 400, "text/plain", "Invalid group")
        Select Case route
            Case "GET /"
                Return Reply(ctx, 200, "text/html", StringResources.GetIndexHtml())
            Case "GET /status"
                DnsStatistics.AdvanceSecond()
                Select Case q("format")
                    Case "xml"
                        Return Reply(ctx, 200, "text/xml", New DnsStatistics.XmlStatusWriter().GetOutput())
                    Case "html"
                        Return Reply(ctx, 200, "text/html", New DnsStatistics.HtmlStatusWriter().GetOutput())
                    Case "text"
                        Return Reply(ctx, 200, "text/plain", New DnsStatistics.TextStatusWriter().GetOutput())
                    Case Else
                        Return Reply(ctx, 200, "application/json", New DnsStatistics.JsonStatusWriter().GetOutput())
                End Select
            Case "GET /v1/swagger.json"
                Return Reply(ctx, 200, "application/json", StringResources.GetV1SwaggerJson())
            Case "GET /v2/swagger.json"
                Return Reply(ctx, 200, "application/json", StringResources.GetV2SwaggerJson())
            Case "GET /v1/zones"
                If q("format") = "xml" Then Return Reply(ctx, 200, "text/xml", ZoneManager.ZonesToXml(group))
                ' The position in this array is the mode passed to DescribeZones: all 0, primary
                ' 1, secondary 2, list 3. With no type parameter the mode is "all"; an unknown
                ' value gives -1.
                Dim mode = Array.IndexOf({"all", "primary", "secondary", "list"}, If(q("type"), "all"))
                If mode < 0 Then Return Reply(ctx, 400, "text/plain", "Invalid type")
                Return Reply(ctx, 200, "text/plain", ZoneManager.DescribeZones(mode, group))
            Case "GET /v1/zones/*"
                Using sw As New IO.StringWriter
                    ' The zone's settings are written first, then each record as a master-file
                    ' line relative to zone.Name.
                    zone.ZoneSettings.WriteFile(sw)
                    For Each r In zone.GetRecordSet()
                        sw.WriteLine(r.ToMasterFileLine(zone.Name))
                    Next
                    Return Reply(ctx, 200, "text/plain", sw.ToString())
                End Using
            Case "PUT /v1/zones/*", "POST /v1/zones/*"
                Dim ip As SdnsIP = Nothing
                If q("primaryip") IsNot Nothing AndAlso Not SdnsIP.TryParse(q("primaryip"), ip) Then Return Reply(ctx, 400, "text/plain", "Invalid primaryip")
                ' The body is read as UTF-8 whatever charset the request declares.
                Dim text = Await New IO.StreamReader(req.InputStream, Encoding.UTF8).ReadToEndAsync()
                If Not Await UpsertZoneAsync(zoneName, text, ip, group) Then Return Reply(ctx, 400, "text/plain", "Zone not added or updated: zone data missing or with errors, or the zone limit reached")
                ' zone was looked up before the upsert, so the message reflects whether the zone
                ' existed when the request arrived.
                Return Reply(ctx, 200, "text/plain", If(zone Is Nothing, "Zone added", "Zone updated"))
            Case "DELETE /v1/zones/*"
                ZoneManager.RemoveZone(zone)
                Return Reply(ctx, 200, "text/plain", "Zone removed")
            Case "GET /v1/plugin"
                Dim plugin = FindPlugin(q)
                If plugin Is Nothing Then Return Reply(ctx, 404, "text/plain", "Plug-in not found")
                Return Reply(ctx, 200, "application/json", plugin.ToJson().EncodeJson(True, 0))
            Case "GET /v2/zones"
                Dim secondary As Boolean? = Nothing
                ' Any other type value, or none, leaves secondary as Nothing, which means no
                ' filter. Likewise suspended is True only for the exact text "true"; any other
                ' value that is present means False.
                If q("type") = "primary" OrElse q("type") = "secondary" Then secondary = (q("type") = "secondary")
                Dim suspended As Boolean? = Nothing
                If q("suspended") IsNot Nothing Then suspended = (q("suspended") = "true")
                Return Reply(ctx, 200, "application/json", ZoneManager.ListZones(secondary, q("account"), group, suspended).EncodeJson(True, 0))
            Case Else
                Return Reply(ctx, 404, "text/plain", "Not found")
        End Select
    End Function

    ''' <summary>
    ''' Encodes the whole body as UTF-8, with Nothing treated as empty. It sets the length, writes
    ''' the body, closes the response and returns the status for the caller's log line. Once the
    ''' response is closed, a second Reply on the same context cannot succeed, which is why the 500
    ''' path wraps its call in Try.
    ''' </summary>
    Private Shared Function Reply(ByVal ctx As HttpListenerContext, ByVal status As Integer, ByVal contentType As String, ByVal text As String) As Integer
        Dim b = Encoding.UTF8.GetBytes(If(text, ""))
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = contentType & "; charset=utf-8"
        ctx.Response.ContentLength64 = b.Length
        ctx.Response.OutputStream.Write(b, 0, b.Length)
        ctx.Response.Close()
        Return status
    End Function

End Class
