Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports WelviLix.SimpleDNS
Imports WelviLix.SimpleDNS.Plugin
Imports Xunit

''' <summary>The plug-in host: the DHCP plug-in loaded from the plugins folder, and queries passed through plug-ins.</summary>
<Collection("Server")>
Public Class PluginHostTests

    Private ReadOnly Server As ServerFixture

    Public Sub New(ByVal fixture As ServerFixture)
        Server = fixture
    End Sub

    Private Shared Function Handle(ByVal name As String, ByVal type As DNSRecType, Optional ByVal rd As Boolean = False) As Byte()()
        Dim q = ServerFixture.BuildQuery(name, type)
        If rd Then q(2) = 1
        Return DnsRequest.HandleRequestAsync(DnsRequest.Transport2.UDP, SdnsIP.Parse("127.0.0.1"), New DNSPacketReader(q), CancellationToken.None).Result
    End Function

    ''' <summary>The reply's code and answer records, e.g. "NoError www.example.com A 192.0.2.80".</summary>
    Private Shared Function Answer(ByVal name As String, ByVal type As DNSRecType) As String
        ' Single throws unless exactly one reply came back. The result is the response code's name
        ' followed by each answer-section record, joined by " | ".
        Dim msg = ServerFixture.ParseReply(Handle(name, type).Single())
        Return String.Join(" | ", {Codes(msg.ResponseCode)}.Concat(ServerFixture.Records(msg, 1).Select(Function(r) r.Text)))
    End Function

    ''' <summary>
    ''' The array is indexed by the DNS response code, 0 to 5, so a reply with a higher code would
    ''' throw in Answer.
    ''' </summary>
    Private Shared ReadOnly Codes As String() = {"NoError", "FormatError", "ServerFailure", "NameError", "NotImplemented", "Refused"}

    Private Shared Function Always(ByVal name As String) As PluginSettings
        ' AskDNS True makes the plug-in be asked for every query, whatever its rule.
        Return New PluginSettings With {.DisplayName = name, .AskDNS = TriState.True}
    End Function

    Private Shared Function ReadFrame(ByVal s As IO.Stream) As (Code As Byte, Data As Byte())
        ' A frame is a one-byte code and a length read from offset 1 of the five-byte head,
        ' followed by that many data bytes. This matches the frames built in the DHCP test.
        Dim head = ServerFixture.ReadAll(s, 5)
        Return (head(0), ServerFixture.ReadAll(s, head.GetInt32(1)))
    End Function

    <Fact>
    Public Sub DhcpPluginIsLoadedFromThePluginsFolderAndItsLeasesUpdateTheZones()
        ' Forward and reverse zones are created first so that the lease updates have zones to land
        ' in.
        Assert.True(ZoneApi.UpsertZoneAsync(DomName.Parse("dhcp.test", False), "@ 3600 IN SOA ns1.dhcp.test. hostmaster.dhcp.test. 1 3600 600 1209600 300", Nothing, -1).Result)
        Assert.True(ZoneApi.UpsertZoneAsync(DomName.Parse("0.0.127.in-addr.arpa", False), "@ 3600 IN SOA ns1.dhcp.test. hostmaster.dhcp.test. 1 3600 600 1209600 300", Nothing, -1).Result)
        Dim port As Integer
        ' Binding port 0 lets the system choose a free UDP port. The probe is then closed so that
        ' the DHCP plug-in can bind that port.
        Using probe As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            port = DirectCast(probe.Client.LocalEndPoint, IPEndPoint).Port
        End Using
        Dim id = Guid.NewGuid()
        Dim config = "<Config Server=""127.0.0.1"" Mask=""8"" DNSSuffix=""dhcp.test"" From=""127.0.0.50"" To=""127.0.0.60"" UpdateForward=""true"" UpdateReverse=""true"" Port=""" & port & """ />"
        ' The server in the tests loads its plug-ins from plugins/ beside the test assembly, as beside sdnsmain.exe:
        ' the folder is there for this test only (the GUI's tests read it too).
        Dim folder = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "plugins")
        IO.Directory.CreateDirectory(folder)
        ' The DLL is copied from bin/plugins two levels above the test output, overwriting any
        ' copy left by an earlier run.
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "bin", "plugins", "DHCPPlugIn.dll"), IO.Path.Combine(folder, "DHCPPlugIn.dll"), True)
        Dim saved = ServerHost.Plugins
        ' The config is JSON-escaped with Json.String before being embedded. AskDNS Never keeps
        ' the plug-in out of queries, so it works only through its DHCP port and its host's
        ' updates.
        ServerHost.Plugins = PlugInCollection.Load("{""Instances"":[{""ID"":""" & id.ToString() & """,""DisplayName"":""DHCP"",""Interface"":""NoDNS"",""DLL"":""DHCPPlugIn.dll""," &
                                                   """TypeName"":""DHCPPlugIn"",""AskDNS"":""Never"",""Config"":" & New Json.String(config).EncodeJson(False, 0) & "}],""LocalZones"":0}")
        ' Loading comes before starting. The Finally block stops the plug-ins first and then loads
        ' the restored collection.
        PluginManager.LoadPlugins()
        PluginManager.StartPlugins()
        Try
            ' Single also shows that only the one configured instance was loaded.
            Dim host = PluginManager.Plugins.Single()
            Assert.Equal((DomainName.NoDNS, PlugInHost.PlugInState.Ready), (host._pluginConfig.Info.Kind, host._state))
            Using client As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
                client.Client.ReceiveTimeout = 5000
                Dim from As IPEndPoint = Nothing
                Dim discover = DhcpServiceTests.Packet(1, "020000000001")
                client.Send(discover, discover.Length, New IPEndPoint(IPAddress.Loopback, port))
                ' Bytes 16 to 19 of a DHCP reply hold the address offered to the client, here the
                ' first of the range.
                Assert.Equal("127.0.0.50", New IPAddress(client.Receive(from).Skip(16).Take(4).ToArray()).ToString())
                Dim request = DhcpServiceTests.Packet(3, "020000000001", "127.0.0.50")
                client.Send(request, request.Length, New IPEndPoint(IPAddress.Loopback, port))
                ' The test expects the message-type option right after the magic cookie, so byte
                ' 242 holds its value, and 5 is an acknowledgement.
                Assert.Equal(5, client.Receive(from)(242))
                ' The lease gets the client's name under the suffix, both ways.
                WaitFor(Function() Answer("pc1.dhcp.test", DNSRecType.A) = "NoError | pc1.dhcp.test A 127.0.0.50" AndAlso
                            Answer("50.0.0.127.in-addr.arpa", DNSRecType.PTR) = "NoError | 50.0.0.127.in-addr.arpa PTR pc1.dhcp.test")

                ' A view of the plug-in in the GUI opens over the GUI port and asks for the leases.
                Using t As New TcpClient("127.0.0.1", Server.GuiPort), s = t.GetStream()
                    ' The server first sends a 10-byte greeting, which is read and discarded
                    ' before any frame is written.
                    s.ReadTimeout = 5000
                    Dim hello(9) As Byte
                    s.Read(hello, 0, 10)
                    ' Each frame is the code byte, the data length as four bytes in network order,
                    ' and then the data.
                    Dim frame = Function(code As GUIConnection.ToServ, data As Byte()) {CByte(code)}.Concat(BitConverter.GetBytes(IPAddress.HostToNetworkOrder(data.Length))).Concat(data).ToArray()
                    ' Both frames go in one write. The view is opened for the plug-in's ID, and
                    ' then a view message made of the ID followed by byte 1 asks for the leases.
                    Dim msgs = frame(GUIConnection.ToServ.ConnPlugInView, id.ToByteArray()).Concat(frame(GUIConnection.ToServ.PlugInViewMsg, id.ToByteArray().Concat({CByte(1)}).ToArray())).ToArray()
                    s.Write(msgs, 0, msgs.Length)
                    Dim reply = ReadFrame(s)
                    Assert.Equal(CByte(GUIConnection.ToClient.PlugInViewMsg), reply.Code)
                    ' The reply starts with the plug-in's 16-byte ID, and the rest is one lease,
                    ' whose client name pc1 matches the forward record.
                    Assert.Equal(id.ToByteArray(), reply.Data.Take(16).ToArray())
                    Dim lease = dhcpLease.FromServiceMsg(reply.Data.Skip(16).ToArray())
                    Assert.Equal(("127.0.0.50", "pc1"), (lease.IPAddr.ToString(), lease.ClientName))
                End Using

                ' A release names the leased address in ciaddr. The plug-in then removes both
                ' records, so both names answer NameError.
                Dim release = DhcpServiceTests.Packet(7, "020000000001", ciaddr:="127.0.0.50")
                client.Send(release, release.Length, New IPEndPoint(IPAddress.Loopback, port))
                ' The two records go in two updates: both are waited for.
                WaitFor(Function() Answer("pc1.dhcp.test", DNSRecType.A) = "NameError" AndAlso Answer("50.0.0.127.in-addr.arpa", DNSRecType.PTR) = "NameError")
            End Using
        Finally
            ' Stopping first frees the DHCP port. Then the saved collection is restored and
            ' loaded, and the copied folder is removed so that no later test finds it.
            PluginManager.StopPlugins()
            ServerHost.Plugins = saved
            PluginManager.LoadPlugins()
            IO.Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub PtrOfAPluginGoesUnderAReverseZoneOfA16Range()
        Dim zone = DomName.Parse("51.198.in-addr.arpa", False)
        Assert.True(ZoneApi.UpsertZoneAsync(zone, "@ 3600 IN SOA ns1.dhcp.test. hostmaster.dhcp.test. 1 3600 600 1209600 300", Nothing, -1).Result)
        Dim p As New TestPlugin
        Try
            Using TestPlugin.Load((p, New PluginSettings With {.DisplayName = "ptr", .AskDNS = TriState.False}))
                ' Wait(10000) gives False if the update hasn't finished within ten seconds, which
                ' fails the test instead of hanging it.
                Assert.True(p.Host.UpdatePTR(SdnsIP.Parse("198.51.100.7"), DomName.Parse("pc7.dhcp.test", False), 60, "").Wait(10000))
                Assert.Equal("NoError | 7.100.51.198.in-addr.arpa PTR pc7.dhcp.test", Answer("7.100.51.198.in-addr.arpa", DNSRecType.PTR))
            End Using
        Finally
            ' The zone is removed even when an assertion fails.
            ZoneManager.RemoveZone(ZoneManager.Zones(zone))
        End Try
    End Sub

    <Fact>
    Public Sub HostPluginAnswersBeforeOrAfterTheZonesAndIsLogged()
        ' As the assertions below show, the test plug-in answers A with Address, TXT with Text and
        ' PTR with Reverse, and records the queries it is asked in Asked.
        Dim p As New TestPlugin With {.Address = SdnsIP.Parse("192.0.2.7"), .Text = "hello", .Reverse = DomName.Parse("host.plugin.test", False)}
        Dim log = ServerHost.Settings.ActiveLogBuffer
        ' The log buffer is turned on so that LogText can read what the plug-in and the pipeline
        ' log.
        ServerHost.Settings.ActiveLogBuffer = True
        ' LocalZoneCount 1 means a plug-in in the first place is asked before the zones.
        ServerHost.Plugins.LocalZoneCount = 1
        Try
            Using TestPlugin.Load((p, Always("host")))
                ' Asked before the zones, the plug-in answers for names in them; what it has no answer for the zone answers.
                Assert.Equal("NoError | www.example.com A 192.0.2.7", Answer("www.example.com", DNSRecType.A))
                Assert.Equal("NoError | www.example.com TXT ""hello""", Answer("www.example.com", DNSRecType.TXT))
                Assert.Equal("NoError | 80.2.0.192.in-addr.arpa PTR host.plugin.test", Answer("80.2.0.192.in-addr.arpa", DNSRecType.PTR))
                ' The plug-in has no MX, so the zone's own record answers, and the MX query is not
                ' among those recorded in Asked.
                Assert.Equal("NoError | example.com MX [10] mail.example.com", Answer("example.com", DNSRecType.MX))
                ' An IPv4 address for an AAAA query is the plug-in's error.
                Assert.Equal("ServerFailure", Answer("www.example.com", DNSRecType.AAAA))
                Assert.Equal({"A www.example.com", "TXT www.example.com", "PTR 192.0.2.80", "AAAA www.example.com"}, p.Asked)
                ' Asked after the zones, it answers only for names outside them.
                ServerHost.Plugins.LocalZoneCount = 0
                Assert.Equal("NoError | www.example.com A 192.0.2.80", Answer("www.example.com", DNSRecType.A))
                Assert.Equal("NoError | other.org A 192.0.2.7", Answer("other.org", DNSRecType.A))
                p.Host.LogLine("a line")
                p.Host.AsyncError(New Exception("went wrong"))
                ' The asynchronous error reaches the log later, so the test polls until its text
                ' appears and only then checks the earlier lines.
                WaitFor(Function() LogText().Contains("went wrong"))
                Dim text = LogText()
                Assert.Contains("Plug-in ""host"" matched A-record for other.org", text)
                Assert.Contains("Plug-in ""host"": a line", text)
                Assert.Contains("Asynchronous operation error in plug-in ""host"": went wrong", text)
            End Using
        Finally
            ' Both shared settings are put back even when an assertion fails.
            ServerHost.Plugins.LocalZoneCount = 0
            ServerHost.Settings.ActiveLogBuffer = log
        End Try
    End Sub

    <Fact>
    Public Sub APluginThatFailsToLoadLeavesTheOthersInTheirPass()
        Dim saved = ServerHost.Plugins
        ' The instance names a DLL that isn't there, so it fails to load. LocalZones 1 still
        ' counts that failed instance as the one placed before the zones.
        ServerHost.Plugins = PlugInCollection.Load("{""Instances"":[{""ID"":""" & Guid.NewGuid().ToString() & """,""DisplayName"":""gone"",""Interface"":""GetHost"",""DLL"":""Gone.dll"",""TypeName"":""Gone""," &
                                                   """AskDNS"":""Always"",""Config"":""""}],""LocalZones"":1}")
        PluginManager.LoadPlugins()
        Try
            ' The plug-in after the one that failed is asked after the zones, as its place says.
            Using TestPlugin.Load((New TestPlugin With {.Address = SdnsIP.Parse("192.0.2.7")}, Always("host")))
                Assert.Equal("NoError | www.example.com A 192.0.2.80", Answer("www.example.com", DNSRecType.A))
                Assert.Equal("NoError | other.org A 192.0.2.7", Answer("other.org", DNSRecType.A))
            End Using
        Finally
            ' The saved collection is restored and loaded again so that the failed instance is
            ' gone for later tests.
            ServerHost.Plugins = saved
            PluginManager.LoadPlugins()
        End Try
    End Sub

    Private Shared Function LogText() As String
        ' Each buffer entry is one UTF-8 line. The lock on the buffer object is held while the
        ' entries are enumerated, and they are joined by LF.
        SyncLock DiagnosticLog.LogBuffer
            Return String.Join(vbLf, DiagnosticLog.LogBuffer.Select(Function(b) Text.Encoding.UTF8.GetString(b)))
        End SyncLock
    End Function

    <Fact>
    Public Sub AskDnsAndItsRuleDecideWhetherThePluginIsAsked()
        ' UseDefault hands the choice to the rule, which matches only names under plugin.test.
        Dim settings As New PluginSettings With {.DisplayName = "when", .AskDNS = TriState.UseDefault,
            .AskDNSWhen = DirectCast(DnsRules.RuleBase.FromJson(DirectCast(Json.Parse("{""Type"":""RuleList"",""MatchAll"":true,""SubRules"":[{""Type"":""QNameIs"",""Domain"":""*.plugin.test""}]}", 0), Json.Object)), DnsRules.CompositeRule)}
        Using TestPlugin.Load((New TestPlugin With {.Address = SdnsIP.Parse("192.0.2.7")}, settings))
            Assert.Equal("NoError | a.plugin.test A 192.0.2.7", Answer("a.plugin.test", DNSRecType.A))
            ' other.org fails the rule, and with no zone and no recursion the request is refused.
            Assert.Equal("Refused", Answer("other.org", DNSRecType.A))
            ' A plug-in that would be asked but is not running fails the request.
            Dim host = PluginManager.Plugins.Last()
            ' The loaded plug-in's host is the last one in the list and is marked Stopped
            ' directly.
            host._state = PlugInHost.PlugInState.Stopped
            ' A matching query now fails with ServerFailure, while a non-matching one is
            ' unchanged.
            Assert.Equal("ServerFailure", Answer("a.plugin.test", DNSRecType.A))
            Assert.Equal("Refused", Answer("other.org", DNSRecType.A))
            ' The host reads the same settings object, so setting AskDNS to False takes effect at
            ' once. The plug-in is then no longer asked, whatever its state.
            settings.AskDNS = TriState.False
            Assert.Equal("Refused", Answer("a.plugin.test", DNSRecType.A))
        End Using
    End Sub

    <Fact>
    Public Sub SkipIgnoreRecordAndAnswerPlugins()
        ' Order matters here: every query passes the ignore plug-in first, then skip, record and
        ' answer. Count 1 makes skip pass over the one plug-in after it.
        Dim skip As New SkipPlugin With {.Count = 1}, ignore As New IgnorePlugin With {.Listed = Function(n) n = "drop.plugin.test"}
        Dim record As New RecordPlugin With {.Record = New RecordData With {.RRType = DNSRecType.MX, .TTL = 60, .Data = "10 mail.plugin.test"}}
        ' AA False in the plug-in's answer clears the authoritative flag of the reply.
        Dim whole As New AnswerPlugin With {.Answer = New DNSAnswer With {.AA = TriState.False}}
        whole.Answer.Answer.Add(New Plugin.DNSRecord With {.Name = DomName.Parse("x.plugin.test", False), .RRType = DNSRecType.A, .TTL = 60, .Data = "192.0.2.9"})
        whole.Answer.Authority.Add(New Plugin.DNSRecord With {.Name = DomName.Parse("plugin.test", False), .RRType = DNSRecType.NS, .TTL = 60, .Data = "ns.plugin.test."})
        Using TestPlugin.Load((ignore, Always("ignore")), (skip, Always("skip")), (record, Always("record")), (whole, Always("answer")))
            ' Skip 1: the record plug-in after it is not asked, the answer plug-in answers.
            Dim msg = ServerFixture.ParseReply(Handle("x.plugin.test", DNSRecType.A).Single())
            Assert.False(msg.IsAuthoritative)
            Assert.Equal({"x.plugin.test A 192.0.2.9"}, ServerFixture.Records(msg, 1).Select(Function(r) r.Text))
            Assert.Equal({"plugin.test NS ns.plugin.test"}, ServerFixture.Records(msg, 2).Select(Function(r) r.Text))
            Assert.Empty(record.Asked)
            ' With Count 0 nothing is skipped, so the record plug-in answers the MX query.
            skip.Count = 0
            Assert.Equal("NoError | x.plugin.test MX [10] mail.plugin.test", Answer("x.plugin.test", DNSRecType.MX))
            ' Ignored requests and answers with the drop code get no reply.
            Assert.Empty(Handle("drop.plugin.test", DNSRecType.A))
            record.Record = Nothing
            ' With no record, the query reaches the answer plug-in. Its NotifReply code is treated
            ' as the drop code, so no packet is sent.
            whole.Answer.RCode = DnsConstants.DnsResponseCode.NotifReply
            Assert.Empty(Handle("x.plugin.test", DNSRecType.A))
            ' Record data that does not read is the plug-in's error.
            whole.Answer.RCode = 0
            ' Answer data that can't be read as an address for an A record gives ServerFailure.
            whole.Answer.Answer(0).Data = "not an address"
            Assert.Equal("ServerFailure", Answer("x.plugin.test", DNSRecType.A))
            ' Five queries were handled, and the ignore plug-in saw each one first, including the
            ' dropped one and the two that got no reply.
            Assert.Equal({"ignore x.plugin.test", "ignore x.plugin.test", "ignore drop.plugin.test", "ignore x.plugin.test", "ignore x.plugin.test"}, ignore.Asked)
        End Using
    End Sub

    <Fact>
    Public Sub ListPluginsAllowRecursionAndExemptBlocklistAddresses()
        ' Listed is called with the client address as text, and both loopback addresses are on the
        ' list.
        Dim lists As New TestPlugin With {.Listed = Function(ip) ip = "127.0.0.1" OrElse ip = "127.0.0.2"}
        Dim reply = Handle("other.org", DNSRecType.A, rd:=True).Single()
        Assert.Equal(DnsConstants.DnsResponseCode.Refused, ServerFixture.ParseReply(reply).ResponseCode)
        Using TestPlugin.Load((lists, New PluginSettings With {.DisplayName = "lists", .IPListAllowRecursion = True, .DNSBLWhiteList = True}))
            ' The client may recurse (the cache has nothing for it).
            reply = Handle("other.org", DNSRecType.A, rd:=True).Single()
            ' Bit 128 of header byte 3 is recursion available, set now that the listed client may
            ' recurse. With nothing cached, the lookup itself still fails.
            Assert.Equal(128, reply(3) And 128)
            Assert.Equal(DnsConstants.DnsResponseCode.ServerFailure, ServerFixture.ParseReply(reply).ResponseCode)
            ' A blocklist query for a listed address says it is not blocked.
            Dim msg = ServerFixture.ParseReply(Handle("2.0.0.127.bl.test", DNSRecType.A).Single())
            Assert.Equal(DnsConstants.DnsResponseCode.NameError, msg.ResponseCode)
            Assert.Equal("""127.0.0.2 is whitelisted from all DNSBLs by plug-in 'lists'""", ServerFixture.Records(msg, 3).Single().Display)
            Assert.Equal(DnsConstants.DnsResponseCode.Refused, ServerFixture.ParseReply(Handle("3.0.0.127.bl.test", DNSRecType.A).Single()).ResponseCode)
        End Using
    End Sub

End Class
