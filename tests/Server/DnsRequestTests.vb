Imports System.Threading
Imports WelviLix.SimpleDNS
Imports WelviLix.SimpleDNS.Plugin
Imports Xunit

<Collection("Server")>
Public Class DnsRequestTests

    Private ReadOnly Server As ServerFixture

    Public Sub New(ByVal fixture As ServerFixture)
        Server = fixture
    End Sub

    Private Shared Function Handle(ByVal query As Byte()) As Task(Of Byte()())
        Return DnsRequest.HandleRequestAsync(DnsRequest.Transport2.UDP, SdnsIP.Parse("127.0.0.1"), New DNSPacketReader(query), CancellationToken.None)
    End Function

    <Fact>
    Public Sub RequestIsAnsweredFromTheZone()
        ' The answer comes from the fixture's example.com zone, so the reply is authoritative and
        ' has the A record in section 1, the answer section.
        Dim msg = ServerFixture.ParseReply(Handle(ServerFixture.BuildQuery("www.example.com", DNSRecType.A)).Result.Single())
        Assert.True(msg.IsAuthoritative)
        Assert.Equal(DnsConstants.DnsResponseCode.NoError, msg.ResponseCode)
        Assert.Equal("192.0.2.80", DirectCast(ServerFixture.Records(msg, 1).Single().Record, ARecord).Address.ToString())
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub ListenersAnswerEachRecordType(ByVal overTcp As Boolean)
        ' Each case is a query name, a type and the display text of the first answer record. The
        ' whole list is sent once over UDP and once over TCP. The SOA's mailbox is displayed with
        ' @ in place of its first dot.
        Dim cases = {("www.example.com", DNSRecType.A, "192.0.2.80"), ("www.example.com", DNSRecType.AAAA, "2001:db8::80"),
                     ("example.com", DNSRecType.MX, "[10] mail.example.com"), ("example.com", DNSRecType.NS, "ns1.example.com"),
                     ("example.com", DNSRecType.SOA, "ns1.example.com hostmaster@example.com 2024010101 3600 600 1209600 300"),
                     ("ftp.example.com", DNSRecType.CNAME, "www.example.com"), ("example.com", DNSRecType.TXT, """v=spf1 -all"""),
                     ("_sip._tcp.example.com", DNSRecType.SRV, "[10, 60, 5060] mail.example.com"), ("80.2.0.192.in-addr.arpa", DNSRecType.PTR, "www.example.com")}
        For Each c In cases
            Dim q = ServerFixture.BuildQuery(c.Item1, c.Item2)
            Dim msg = ServerFixture.ParseReply(If(overTcp, Server.AskTcp(q), Server.AskUdp(q)))
            Dim answer = ServerFixture.Records(msg, 1).First()
            Assert.Equal(c.Item2, answer.Type)
            Assert.Equal(c.Item3, answer.Display)
        Next
    End Sub

    <Fact>
    Public Sub NegativeAnswersCarryTheSoa()
        ' A name missing from the zone gives NameError with the zone's SOA in the authority
        ' section (2). Its TTL of 300 equals the last SOA field in the cases above.
        Dim nx = ServerFixture.ParseReply(Server.AskUdp(ServerFixture.BuildQuery("nope.example.com", DNSRecType.A)))
        Assert.Equal(DnsConstants.DnsResponseCode.NameError, nx.ResponseCode)
        Dim soa = DirectCast(ServerFixture.Records(nx, 2).Single().Record, SoaRecord)
        Assert.Equal(300, soa.TTL)
        ' An existing name without the asked type gives NoError, an empty answer section, and the
        ' SOA again.
        Dim noData = ServerFixture.ParseReply(Server.AskUdp(ServerFixture.BuildQuery("www.example.com", DNSRecType.MX)))
        Assert.Equal(DnsConstants.DnsResponseCode.NoError, noData.ResponseCode)
        Assert.Empty(ServerFixture.Records(noData, 1))
        Assert.IsType(Of SoaRecord)(ServerFixture.Records(noData, 2).Single().Record)
    End Sub

    <Fact>
    Public Sub NameOutsideTheZonesIsRefusedWithoutRecursion()
        Dim q = ServerFixture.BuildQuery("other.org", DNSRecType.A)
        ' Byte 2 bit 0 of the header is RD. Even with recursion desired, the reply is Refused, and
        ' the RA bit (128 in byte 3) stays clear.
        q(2) = 1
        Dim reply = Server.AskUdp(q)
        Assert.Equal(DnsConstants.DnsResponseCode.Refused, ServerFixture.ParseReply(reply).ResponseCode)
        Assert.Equal(0, reply(3) And 128)
    End Sub

    <Fact>
    Public Sub WildcardCnameAndDelegation()
        ' A wildcard answer carries the asked name as its owner, not the wildcard name.
        Dim wild = ServerFixture.Records(ServerFixture.ParseReply(Server.AskUdp(ServerFixture.BuildQuery("foo.wild.example.com", DNSRecType.A))), 1).Single()
        Assert.Equal("foo.wild.example.com A 192.0.2.99", wild.Text)
        ' Asking for the A record of a CNAME gives the CNAME, followed by the target's A record.
        Dim chain = ServerFixture.Records(ServerFixture.ParseReply(Server.AskUdp(ServerFixture.BuildQuery("ftp.example.com", DNSRecType.A))), 1)
        Assert.Equal({DNSRecType.CNAME, DNSRecType.A}, chain.Select(Function(r) r.Type).ToArray())
        ' Below the delegated sub.example.com the reply is a referral: it is not authoritative,
        ' has the NS record in authority (2), and has its glue A record in additional (3).
        Dim referral = ServerFixture.ParseReply(Server.AskUdp(ServerFixture.BuildQuery("x.sub.example.com", DNSRecType.A)))
        Assert.False(referral.IsAuthoritative)
        Assert.Equal("sub.example.com NS ns.sub.example.com", ServerFixture.Records(referral, 2).Single().Text)
        Assert.Equal("ns.sub.example.com A 192.0.2.53", ServerFixture.Records(referral, 3).Single().Text)
    End Sub

    <Fact>
    Public Sub VersionBindAnswersOnlyWhenEnabled()
        ' version.bind is asked in class 3 (CHAOS). While the feature is disabled, the reply's
        ' RCODE, in the low four bits of byte 3, is NotImplemented.
        Dim q = ServerFixture.BuildQuery("version.bind", DNSRecType.TXT, cls:=3)
        Assert.Equal(DnsConstants.DnsResponseCode.NotImplemented, CType(Server.AskUdp(q)(3) And 15, DnsConstants.DnsResponseCode))
        ServerHost.Settings.BindVersionEnabled = True
        ServerHost.Settings.BindVersionText = DNSCharStr.Parse("test 1.0")
        Try
            ' Once enabled, the reply has RCODE 0 and one answer (ANCOUNT at bytes 6-7), and it
            ' ends with the eight characters of the TXT text.
            Dim reply = Server.AskUdp(q)
            Assert.Equal(0, reply(3) And 15)
            Assert.Equal(1, reply.GetUInt16(6))
            Assert.Equal("test 1.0", Text.Encoding.ASCII.GetString(reply, reply.Length - 8, 8))
        Finally
            ' Settings belong to the shared server, so the flag is reset whatever the asserts do.
            ServerHost.Settings.BindVersionEnabled = False
        End Try
    End Sub

    <Fact>
    Public Sub Edns0PayloadAndUnknownVersion()
        Dim reply = Server.AskUdp(ServerFixture.BuildQuery("www.example.com", DNSRecType.A, 4096))
        ' The OPT record closes the reply: root name, type 41, the server's payload size.
        Dim opt = reply.SubBuf(reply.Length - 11)
        ' The last 11 bytes are the root name (1), type (2), class (2), TTL (4) and RDATA length
        ' (2). The class field holds the payload size, which is the server's setting, not the 4096
        ' the query asked for.
        Assert.Equal(41, opt.GetUInt16(1))
        Assert.Equal(ServerHost.Settings.EdnsPayload, opt.GetUInt16(3))
        ' Version 1 gets no answers. The extended RCODE byte, the first TTL byte at length - 6, is
        ' 1; with a header RCODE of 0 that makes RCODE 16, BADVERS.
        Dim badVers = Server.AskUdp(ServerFixture.BuildQuery("www.example.com", DNSRecType.A, 4096, 1))
        Assert.Equal(0, badVers.GetUInt16(6))
        Assert.Equal(1, badVers(badVers.Length - 6))
    End Sub

    <Fact>
    Public Sub LongUdpReplyIsTruncatedAndWholeOverTcp()
        ' Twelve TXT records of 100 letters each (b through m) make a reply far larger than 512
        ' bytes.
        Dim text As New Text.StringBuilder("@ 3600 IN SOA ns1.example.com. hostmaster.example.com. 1 3600 600 1209600 300" & vbLf)
        For i = 1 To 12
            text.Append("big 3600 IN TXT """ & New String(ChrW(AscW("a"c) + i), 100) & """" & vbLf)
        Next
        Assert.True(ZoneApi.UpsertZoneAsync(DomName.Parse("big.test", False), text.ToString(), Nothing, -1).Result)
        Dim q = ServerFixture.BuildQuery("big.big.test", DNSRecType.TXT)
        ' Without a larger payload asked for, the UDP reply holds fewer than twelve records and
        ' has IsRecursive True. Over TCP all twelve come, and IsRecursive is False.
        Dim udp = ServerFixture.ParseReply(Server.AskUdp(q))
        Assert.True(udp.IsRecursive)
        Assert.True(ServerFixture.Records(udp, 1).Count < 12)
        Dim tcp = ServerFixture.ParseReply(Server.AskTcp(q))
        Assert.False(tcp.IsRecursive)
        Assert.Equal(12, ServerFixture.Records(tcp, 1).Count)
        ' A message of 256 bytes (its length's low byte 0) is read whole.
        Dim q256 = ServerFixture.BuildQuery(String.Join(".", New String("a"c, 63), New String("b"c, 63), New String("c"c, 63), New String("d"c, 46)), DNSRecType.A)
        Assert.Equal(256, q256.Length)
        Assert.Equal(q256.Take(2), Server.AskTcp(q256).Take(2))
    End Sub

    <Fact>
    Public Sub ARecordThatDoesNotFitLeavesTheNamesAfterItWhole()
        ' Parsed with the root as origin, the first record is a TXT of over 200 bytes that cannot
        ' fit the 100-byte limit; the second is a small A record.
        Dim records = RecordTools.ParseZoneText("mail.example.com. 60 TXT """ & New String("x"c, 200) & """" & vbLf & "www.example.com. 60 A 192.0.2.80" & vbLf, DomName.Root, True).Records
        Using b As New DnsMessageBuilder(1, DomName.Parse("q.test", False), DNSRecType.A) With {.SizeLimit = 100}
            ' A failed add must leave nothing behind: the finished message parses with the A
            ' record alone and its name intact.
            Assert.False(b.TryAddRecord(1, records(0), -1))
            Assert.True(b.TryAddRecord(1, records(1), -1))
            Assert.Equal({"www.example.com A 192.0.2.80"}, ServerFixture.Records(ServerFixture.ParseReply(b.ToArray()), 1).Select(Function(r) r.Text))
        End Using
    End Sub

    <Fact>
    Public Sub RepeatOfARequestStillWorkedOnIsDropped()
        ' PendingPlugin answers only when the test sets Answer, so the requests it handles stay
        ' pending until then.
        Dim plugin As New PendingPlugin
        Dim host As New PlugInHost With {._pluginConfig = New PluginSettings With {.AskDNS = TriState.True, .DisplayName = "pending",
                                                                                   .Info = New DnsNameKey With {.Kind = DomainName.GetHost}}}
        host.SetPlugIn(plugin)
        ' The host is marked Ready by hand and added to the plug-in list; Finally removes it by
        ' id, so later tests do not see it.
        host._state = PlugInHost.PlugInState.Ready
        PluginManager.Plugins.AddPlugin(host)
        Try
            Dim q = ServerFixture.BuildQuery("pending.test", DNSRecType.A)
            Dim first = Handle(q)
            ' The first task not being complete shows that the request is waiting on the plug-in.
            Assert.False(first.IsCompleted)
            Dim repeats = DnsStatistics.RepeatRequests
            ' The same query, sent while the first is pending, yields no reply at all and raises
            ' RepeatRequests by one.
            Assert.Empty(Handle(q).Result)
            Assert.Equal(repeats + 1, DnsStatistics.RepeatRequests)
            ' The listeners hand requests on from pool threads, many at once.
            Dim others(1999) As Task(Of Byte()())
            ' Two thousand distinct names with distinct IDs are started from parallel threads, and
            ' all of them wait on the same Answer task.
            Parallel.For(0, others.Length, Sub(i) others(i) = Handle(ServerFixture.BuildQuery("h" & i & ".pending.test", DNSRecType.A, id:=CUShort(i))))
            ' The one result completes every pending lookup. The first request gets the address,
            ' all the others must end within 20 seconds, and none may remain in PendingRequests.
            plugin.Answer.SetResult(New LookupResult(Of SdnsIP) With {.Value = SdnsIP.Parse("192.0.2.7"), .TTL = 60})
            Dim answer = ServerFixture.Records(ServerFixture.ParseReply(first.Result.Single()), 1).Single()
            Assert.Equal("pending.test A 192.0.2.7", answer.Text)
            Assert.True(Task.WaitAll(others, 20000))
            Assert.Empty(DnsRequest.PendingRequests)
        Finally
            PluginManager.Plugins.RemovePlugin(host._pluginConfig.Id)
        End Try
    End Sub

    ''' <summary>A host plug-in whose answer comes when the test gives it.</summary>
    Private NotInheritable Class PendingPlugin
        Inherits TestPluginBase
        Implements ILookupHost

        Friend ReadOnly Answer As New TaskCompletionSource(Of LookupResult(Of SdnsIP))

        ''' <summary>
        ''' Every caller gets the same task, so one SetResult answers all of them.
        ''' </summary>
        Public Function LookupHost(ByVal name As DomName, ByVal ipv6 As Boolean, ByVal request As IRequestContext) As Task(Of LookupResult(Of SdnsIP)) Implements ILookupHost.LookupHost
            Return Answer.Task
        End Function
    End Class

End Class
