Imports System.Net
Imports WelviLix.SimpleDNS
Imports Xunit

' The HTTP API (ZoneApi's listener and router) as the server starts it from its options.
<Collection("Server")>
Public Class HttpApiTests

    ''' <summary>
    ''' The fixture is kept to send UDP queries, checking that what the API changed is what the
    ''' server actually answers.
    ''' </summary>
    Private ReadOnly Server As ServerFixture

    Public Sub New(ByVal fixture As ServerFixture)
        Server = fixture
        Endpoints.Ensure(fixture)
    End Sub

    <Fact>
    Public Sub ZoneIsListedAddedChangedAndRemoved()
        ' The primary-zone list has one name per line. Splitting on CRLF or LF keeps the check
        ' independent of the line endings used.
        Assert.Contains("example.com", HttpText("GET", Api("/v1/zones?type=primary")).Text.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries))
        ' This is a zone in master-file text, with @ standing for the zone name. The www record is
        ' the one the later queries check.
        Dim zone = "@ 3600 IN SOA ns1.example.org. hostmaster.example.org. 1 3600 600 1209600 300" & vbLf & "@ 3600 IN NS ns1.example.org." & vbLf & "www 600 IN A 198.51.100.1" & vbLf
        ' The group=3 setting is checked again in the list, XML and v2 JSON listings below.
        Assert.Equal((200, "Zone added"), HttpText("PUT", Api("/v1/zones/example.org?group=3"), zone))
        ' A UDP query proves the added zone is served at once, not just stored.
        Assert.Equal("198.51.100.1", Endpoints.FirstAnswer(Server.AskUdp(ServerFixture.BuildQuery("www.example.org", DNSRecType.A))))
        Assert.Contains("P example.org - 3", HttpText("GET", Api("/v1/zones?type=list")).Text)
        Assert.Contains("<zone name=""example.org"" type=""primary"" group=""3"" />", HttpText("GET", Api("/v1/zones?format=xml")).Text)
        Dim listed = DirectCast(Json.Parse(HttpText("GET", Api("/v2/zones?group=3")).Text, 0), Json.Array)
        Assert.Equal("example.org", DirectCast(listed.Single(), Json.Object).GetString("Name"))

        ' The zone file read back, changed and sent again.
        Dim text = HttpText("GET", Api("/v1/zones/example.org")).Text
        ' When read back, records come as tab-separated fields, so the text can be sent back
        ' unchanged except for the address.
        Assert.Contains("www" & vbTab & "600" & vbTab & "A" & vbTab & "198.51.100.1", text)
        ' This PUT gives no group, and because the zone already exists, the reply is "Zone
        ' updated" rather than "Zone added".
        Assert.Equal((200, "Zone updated"), HttpText("PUT", Api("/v1/zones/example.org"), text.Replace("198.51.100.1", "198.51.100.2")))
        Assert.Equal("198.51.100.2", Endpoints.FirstAnswer(Server.AskUdp(ServerFixture.BuildQuery("www.example.org", DNSRecType.A))))

        Assert.Equal((200, "Zone removed"), HttpText("DELETE", Api("/v1/zones/example.org")))
        ' A second delete finds nothing and returns 404 instead of 200.
        Assert.Equal((404, "Zone not found"), HttpText("DELETE", Api("/v1/zones/example.org")))
        Assert.Equal((404, "Zone not found"), HttpText("GET", Api("/v1/zones/example.org")))
        ' With the zone gone, the server answers Refused rather than NXDOMAIN.
        Assert.Equal(DnsConstants.DnsResponseCode.Refused, ServerFixture.ParseReply(Server.AskUdp(ServerFixture.BuildQuery("www.example.org", DNSRecType.A))).ResponseCode)
    End Sub

    <Fact>
    Public Sub BadCallsGetErrors()
        Assert.Equal(400, HttpText("PUT", Api("/v1/zones/example.org"), "www IN A not-an-address").Status)
        ' An unusable primaryip is rejected even when the body is empty.
        Assert.Equal(400, HttpText("PUT", Api("/v1/zones/example.org?primaryip=nowhere"), "").Status)
        Assert.Equal((400, "Invalid type"), HttpText("GET", Api("/v1/zones?type=other")))
        Assert.Equal((404, "Not found"), HttpText("GET", Api("/v1/other")))
        ' Confirms that neither failed PUT left a zone behind.
        Assert.False(ZoneManager.Zones.ContainsKey(DomName.Parse("example.org", False)))
        Assert.Equal((404, "Plug-in not found"), HttpText("GET", Api("/v1/plugin?name=dhcp")))
        ' A plug-in entry with display name DHCP is added only for this lookup. Since name=dhcp
        ' finds it, the match ignores case.
        ServerHost.Plugins.Instances.Add(New PluginSettings With {.DisplayName = "DHCP", .Config = "", .AskDNS = TriState.False,
                                                              .Info = New DnsNameKey With {.Kind = DomainName.NoDNS, .FileName = "DHCPPlugIn.dll", .TypeName = "DHCPPlugIn"}})
        Try
            Dim found = HttpText("GET", Api("/v1/plugin?name=dhcp"))
            Assert.Equal(200, found.Status)
            Assert.Equal("DHCP", DirectCast(Json.Parse(found.Text, 0), Json.Object).GetString("DisplayName"))
        Finally
            ' Removes the entry just appended at the end, leaving the list as other tests expect
            ' it.
            ServerHost.Plugins.Instances.RemoveAt(ServerHost.Plugins.Instances.Count - 1)
        End Try
        ' No listener restart follows, so switching v1 off takes effect immediately, while v2
        ' stays available.
        ServerHost.Settings.HttpApiEnableV1 = False
        Try
            Assert.Equal((404, "Version 1 of the HTTP API is not enabled"), HttpText("GET", Api("/v1/zones")))
            Assert.Equal(200, HttpText("GET", Api("/v2/zones")).Status)
        Finally
            ServerHost.Settings.HttpApiEnableV1 = True
        End Try
    End Sub

    <Fact>
    Public Sub AnOlderConfigGivesAPrefixTheListenerTakes()
        Dim x As New Xml.XmlDocument
        x.LoadXml("<config Version=""5.2.0""><HTTPAPI Enabled=""true"" IP=""127.0.0.1"" Port=""8054"" Password=""#""><ACL all=""true"" /></HTTPAPI></config>")
        Dim c As New ServerConfig
        ' The same ServerConfig is loaded twice from one document, the second time after the IP
        ' attribute is emptied.
        Assert.True(c.LoadFromXml(x, False))
        Assert.Equal("http://127.0.0.1:8054/", c.HttpApiPrefix)
        x.DocumentElement("HTTPAPI").SetAttribute("IP", "")
        Assert.True(c.LoadFromXml(x, False))
        Assert.Equal("http://127.0.0.1:8054/", c.HttpApiPrefix)
    End Sub

    <Fact>
    Public Sub AuthenticationAndCors()
        Dim s = ServerHost.Settings
        ' Unlike the v1 switch, these options take effect only after RestartListener.
        s.HttpApiAuth = 1
        s.CorsEnabled = True
        s.HttpApiPassword = "secret"
        s.CorsOrigins = New List(Of String) From {"https://console.example"}
        RestartListener()
        Try
            ' Both a request with no credentials and one with a wrong password get 401; only the
            ' configured password gets through.
            Assert.Equal(401, HttpText("GET", Api("/v2/zones")).Status)
            Assert.Equal(401, HttpText("GET", Api("/v2/zones"), credentials:=New NetworkCredential("admin", "wrong")).Status)
            Assert.Equal(200, HttpText("GET", Api("/v2/zones"), credentials:=New NetworkCredential("admin", "secret")).Status)
            ' A CORS preflight needs no credentials; only the origins listed are allowed.
            For Each origin In {"https://console.example", "https://other.example"}
                Dim req = WebRequest.CreateHttp(Api("/v2/zones"))
                req.Method = "OPTIONS"
                req.Headers("Origin") = origin
                Using resp = DirectCast(req.GetResponse(), HttpWebResponse)
                    Assert.Equal(HttpStatusCode.NoContent, resp.StatusCode)
                    ' The header echoes only the listed origin. For any other origin the header is
                    ' absent, so the indexer returns Nothing.
                    Assert.Equal(If(origin.Contains("console"), origin, Nothing), resp.Headers("Access-Control-Allow-Origin"))
                End Using
            Next
        Finally
            ' The password and origin list are left set; switching auth and CORS off and
            ' restarting is enough for later tests.
            s.HttpApiAuth = 0
            s.CorsEnabled = False
            RestartListener()
        End Try
    End Sub

    ' Off the test's thread, whose synchronization context the listener must not take.
    Private Shared Sub RestartListener()
        ZoneApi.StopListener()
        ' Wait blocks until StartListener returns, so the listener is up before the next request,
        ' and any exception from it surfaces here.
        Task.Run(AddressOf ZoneApi.StartListener).Wait()
    End Sub

End Class
