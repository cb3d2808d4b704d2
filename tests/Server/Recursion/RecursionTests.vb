' Tests the in-process server as a recursive resolver against upstream instances: resolution from
' the root down, CNAME and DNAME following, ACL refusal, NXDOMAIN redirect and NAT aliasing,
' forwarding, and the cache commands of the GUI port. The constructor saves the shared settings
' (recursion ACL, outbound port, forward zones), swaps in test values and empties the cache.
' Dispose puts the saved values back and empties the cache again, so no test inherits another's
' cached answers. Queries go through Ask, which sets RD, sends over UDP and parses the reply;
' Answers reduces that to the answer texts.
Imports System.Net.Sockets
Imports WelviLix.SimpleDNS
Imports Xunit

''' <summary>
''' Recursion, forwarding and the cache of the server (ServerFixture) against other instances of it
''' (UpstreamFixture): its root hints point at the root server on 127.0.0.2, its outbound port at theirs.
''' </summary>
<Collection("Server")>
Public Class RecursionTests
    Implements IClassFixture(Of UpstreamFixture), IDisposable

    Private ReadOnly Server As ServerFixture
    ''' <summary>
    ''' Values of the shared ServerHost.Settings taken in the constructor and put back by Dispose.
    ''' </summary>
    Private ReadOnly SavedAcl As IPACL
    Private ReadOnly SavedPort As Integer
    Private ReadOnly SavedForwards As Dictionary(Of DomName, ServerConfig.ForwardZone)

    Public Sub New(ByVal fixture As ServerFixture, ByVal upstream As UpstreamFixture)
        Server = fixture
        Dim s = ServerHost.Settings
        SavedAcl = s.RecursionAcl
        SavedPort = s.OutboundPort
        SavedForwards = s.ForwardZones
        s.RecursionAcl = New IPACL
        s.RecursionAcl.Add(SdnsIP.Parse("127.0.0.1"))
        s.OutboundPort = upstream.Port
        ' A fresh dictionary, so a forward zone a test adds is dropped by Dispose rather than left
        ' in the saved settings.
        s.ForwardZones = New Dictionary(Of DomName, ServerConfig.ForwardZone)
        SetRootHints("127.0.0.2")
        ' Without this, answers cached by an earlier test would let a query skip the upstream
        ' servers, and the request counts would no longer match.
        CacheManager.Clear()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ServerHost.Settings.RecursionAcl = SavedAcl
        ServerHost.Settings.OutboundPort = SavedPort
        ServerHost.Settings.ForwardZones = SavedForwards
        CacheManager.Clear()
    End Sub

    ''' <summary>The root hints as a named.root file gives them: one root server at address.</summary>
    Private Shared Sub SetRootHints(ByVal address As String)
        ' Parsed with the root as origin: one NS record for "." and the glue A record giving its
        ' address.
        CacheManager.SetRootHints(RecordTools.ParseZoneText(". 3600000 NS a.root.test." & vbLf & "a.root.test. 3600000 A " & address & vbLf, DomName.Root, True).Records)
    End Sub

    ''' <summary>A query with recursion desired (RD), its raw reply and the reply read.</summary>
    Private Function Ask(ByVal name As String, ByVal recType As DNSRecType) As (Raw As Byte(), Msg As DnsMessage2)
        Dim q = ServerFixture.BuildQuery(name, recType)
        ' Byte 2 is the first flag byte of the DNS header; its lowest bit is RD (recursion
        ' desired).
        q(2) = q(2) Or CByte(1)
        Dim raw = Server.AskUdp(q)
        Return (raw, ServerFixture.ParseReply(raw))
    End Function

    Private Function Answers(ByVal name As String, ByVal recType As DNSRecType) As String()
        ' Section 1 is the answer section; 2 is authority and 3 additional, as used in the tests
        ' below.
        Return ServerFixture.Records(Ask(name, recType).Msg, 1).Select(Function(r) r.Text).ToArray()
    End Function

    ''' <summary>Sends one GUI-port command to the server; with a reply expected, its text.</summary>
    Private Function GuiCommand(ByVal code As GUIConnection.ToServ, ByVal data As Byte(), ByVal reply As Boolean) As String
        ' The server greets each connection with 10 bytes, which are read and dropped before the
        ' command frame goes out.
        Using t As New TcpClient("127.0.0.1", Server.GuiPort), s = t.GetStream()
            s.ReadTimeout = 5000
            Dim hello(9) As Byte
            s.Read(hello, 0, 10)
            Dim frame As New BABuilder
            frame.Append(CByte(code))
            ' A frame is the command code, the data length, then the data; a reply mirrors this
            ' with a 5-byte head whose Int32 length starts at offset 1.
            frame.AppendNum(data.Length)
            frame.Append(data)
            s.Write(frame.ToBytes(), 0, frame.Length)
            If Not reply Then Return Nothing
            Dim head = ServerFixture.ReadAll(s, 5)
            Return Text.Encoding.UTF8.GetString(ServerFixture.ReadAll(s, head.GetInt32(1)))
        End Using
    End Function

    <Fact>
    Public Sub RecursiveQueriesAreResolvedFromTheRootDownThenAnsweredFromTheCache()
        Dim first = Ask("www.example.org", DNSRecType.A)
        Assert.Equal(DnsConstants.DnsResponseCode.NoError, first.Msg.ResponseCode)
        Assert.Equal({"www.example.org A 192.0.2.90"}, ServerFixture.Records(first.Msg, 1).Select(Function(r) r.Text))
        Assert.True(first.Msg.IsRecursionAvailable)
        Assert.False(first.Msg.IsAuthoritative)
        ' A CNAME answered with its target, and one whose target the server resolves itself (from the root).
        Assert.Equal({"ftp.example.org CNAME www.example.org", "www.example.org A 192.0.2.90"}, Answers("ftp.example.org", DNSRecType.A))
        ' The CNAME target lies in the root zone, so the server has to start a second resolution
        ' at the root; it ends at 127.0.0.2.
        Assert.Equal({"alias.example.org CNAME a.root.test", "a.root.test A 127.0.0.2"}, Answers("alias.example.org", DNSRecType.A))
        Dim nx = Ask("nope.example.org", DNSRecType.A).Msg
        Assert.Equal(DnsConstants.DnsResponseCode.NameError, nx.ResponseCode)
        ' The negative answer carries the zone's SOA in the authority section.
        Assert.Equal(DNSRecType.SOA, ServerFixture.Records(nx, 2).Single().Type)

        ' If this counter has not changed once the repeated queries are done, they were answered
        ' from the cache, the negative answer included.
        Dim sent = DnsStatistics.RequestsSent
        ' Sleeping over a second makes the cached TTL fall below the zone's 900, which gives the
        ' range 890 to 899 checked below.
        Threading.Thread.Sleep(1100)
        Dim again = Ask("www.example.org", DNSRecType.A).Msg
        Assert.Equal({"www.example.org A 192.0.2.90"}, ServerFixture.Records(again, 1).Select(Function(r) r.Text))
        ' The TTL counts down in the cache.
        Assert.Equal(900, first.Msg._sections(1).First().First().TTL)
        Assert.InRange(again._sections(1).First().First().TTL, 890, 899)
        Assert.Equal(DnsConstants.DnsResponseCode.NameError, Ask("nope.example.org", DNSRecType.A).Msg.ResponseCode)
        Assert.Equal(sent, DnsStatistics.RequestsSent)
    End Sub

    <Fact>
    Public Sub ADnameOfAnUpstreamReplyIsFollowedByTheCnameItGives()
        Dim reply As Byte()
        ' A reply built locally, with no server involved: a DNAME and the target's A record, but
        ' no CNAME record.
        Using b As New DnsMessageBuilder(1, DomName.Parse("www.example.org", False), DNSRecType.A)
            For Each r In RecordTools.ParseZoneText("example.org. 600 DNAME example.net." & vbLf & "www.example.net. 600 A 192.0.2.180" & vbLf, DomName.Root, True).Records
                Assert.True(b.TryAddRecord(1, r, -1))
            Next
            reply = b.ToArray()
        End Using
        Dim msg As DnsMessage2 = Nothing
        Assert.True(DnsMessage2.TryParseMessage(New DNSPacketReader(reply), msg))
        Assert.Equal(ReplyKind.Answer, msg.ResolveAnswer(SdnsIP.Parse("127.0.0.1"), DomName.Parse("www.example.org", False), DNSRecType.A, DomName.Root))
        Assert.Equal({"example.org DNAME example.net", "www.example.org CNAME www.example.net", "www.example.net A 192.0.2.180"}, ServerFixture.Records(msg, 1).Select(Function(r) r.Text))
    End Sub

    <Fact>
    Public Sub ClientOutsideTheRecursionAclIsRefused()
        ServerHost.Settings.RecursionAcl = New IPACL
        ServerHost.Settings.RecursionAcl.Add(SdnsIP.Parse("127.0.0.2"))
        Dim sent = DnsStatistics.RequestsSent
        Dim reply = Ask("www.example.org", DNSRecType.A).Msg
        Assert.Equal(DnsConstants.DnsResponseCode.Refused, reply.ResponseCode)
        Assert.False(reply.IsRecursionAvailable)
        Assert.Equal(sent, DnsStatistics.RequestsSent)
        ' With the lame-request option ReferRoot it gets the root servers of the root hints instead.
        ServerHost.Settings.LameAction = ServerConfig.LameAction2.ReferRoot
        ' The Finally block resets LameAction even if Ask throws, since the setting is shared with
        ' the other tests.
        Try
            reply = Ask("www.example.org", DNSRecType.A).Msg
        Finally
            ServerHost.Settings.LameAction = ServerConfig.LameAction2.Refuse
        End Try
        Assert.Equal(DnsConstants.DnsResponseCode.NoError, reply.ResponseCode)
        ' The referral lists the root server of the root hints in the authority section.
        Assert.Equal({"<root> NS a.root.test"}, ServerFixture.Records(reply, 2).Select(Function(r) r.Text))
    End Sub

    <Fact>
    Public Sub NxDomainRedirectAndNatAliasApplyToRecursiveAnswers()
        Dim s = ServerHost.Settings
        s.NxDomainEnabled = True
        s.NxDomainIPv4 = SdnsIPv4.Parse("192.0.2.1")
        s.NatAliasEnabled = True
        s.NatSelfOnLan = True
        s.NatAliases.Add(SdnsIP.Parse("192.0.2.90"), SdnsIP.Parse("10.0.0.90"))
        Try
            Dim nx = Ask("nope.example.org", DNSRecType.A).Msg
            Assert.Equal(DnsConstants.DnsResponseCode.NoError, nx.ResponseCode)
            Assert.Equal({"nope.example.org A 192.0.2.1"}, ServerFixture.Records(nx, 1).Select(Function(r) r.Text))
            ' The redirected answer carries one TXT record in the additional section.
            Assert.Equal(DNSRecType.TXT, ServerFixture.Records(nx, 3).Single().Type)
            Assert.Equal({"www.example.org A 10.0.0.90"}, Answers("www.example.org", DNSRecType.A))
        Finally
            s.NxDomainEnabled = False
            s.NatAliasEnabled = False
            s.NatAliases.Remove(SdnsIP.Parse("192.0.2.90"))
        End Try
    End Sub

    <Fact>
    Public Sub ForwardedDomainIsAskedOfItsForwarderOthersFailWithoutAnswer()
        SetRootHints("127.0.0.9")
        Dim fwd As New ServerConfig.ForwardZone With {.DomainName = DomName.Parse("example.net", False), .Addresses = New SortedItemList(Of SdnsIP)}
        fwd.Addresses.Add(SdnsIP.Parse("127.0.0.3"))
        ServerHost.Settings.ForwardZones.Add(fwd.DomainName, fwd)
        Assert.Equal({"www.example.net A 192.0.2.180"}, Answers("www.example.net", DNSRecType.A))
        ' The root server named is silent, so a name outside the forwarded domain gets no answer.
        Assert.Equal(DnsConstants.DnsResponseCode.ServerFailure, Ask("www.example.org", DNSRecType.A).Msg.ResponseCode)
    End Sub

    <Fact>
    Public Sub ClearCacheCommandEmptiesTheCache()
        Answers("www.example.org", DNSRecType.A)
        Assert.True(CacheManager.RecordsCachedCount() > 0)
        GuiCommand(GUIConnection.ToServ.ClearCache, {}, False)
        Dim until = DateTime.UtcNow.AddSeconds(10)
        ' The command gets no reply, so the test polls every 50 ms until the cache is empty or ten
        ' seconds pass.
        Do Until CacheManager.RecordsCachedCount() = 0 OrElse DateTime.UtcNow > until
            Threading.Thread.Sleep(50)
        Loop
        Assert.Equal(0, CacheManager.RecordsCachedCount())
    End Sub

    <Fact>
    Public Sub SnapshotWritesTheCacheForTheViewerOrReportsTheError()
        Answers("www.example.org", DNSRecType.A)
        Answers("nope.example.org", DNSRecType.A)
        Dim file = IO.Path.Combine(Server.DataDir, "cache.snap")
        ' The reply text is "1" once the snapshot file is written; a folder that does not exist
        ' gives a reply starting with "0".
        Assert.Equal("1", GuiCommand(GUIConnection.ToServ.CacheSnapshot, Text.Encoding.UTF8.GetBytes(file), True))
        ' A new root node, so the snapshot loads into an empty tree.
        RootNode = New CacheNode
        Assert.True(frmLoadFile.LoadSnapshot(file, True) >= 3)
        Dim www = frmFind.FindNode(DomName.Parse("www.example.org")).FirstRecord
        Assert.Equal((CInt(DNSRecType.A), False), (www.Type, www.NX))
        Assert.Equal(New Byte() {192, 0, 2, 90}, www.Data)
        Assert.InRange(www.TTL, 890, 900)
        Assert.Null(www.NextRecord)
        Dim nope = frmFind.FindNode(DomName.Parse("nope.example.org")).FirstRecord
        ' The negative entry is stored with type 255, the NX flag and empty data.
        Assert.Equal((255, True, 0), (nope.Type, nope.NX, nope.Data.Length))
        ' The org node has a record too: the delegation learned while resolving from the root.
        Assert.NotNull(frmFind.FindNode(DomName.Parse("org")).FirstRecord)
        Assert.StartsWith("0", GuiCommand(GUIConnection.ToServ.CacheSnapshot, Text.Encoding.UTF8.GetBytes(IO.Path.Combine(Server.DataDir, "missing", "cache.snap")), True))
    End Sub

End Class
