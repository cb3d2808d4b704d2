Imports System.Net
Imports System.Net.Sockets
Imports WelviLix.SimpleDNS
Imports Xunit

''' <summary>
''' Zone transfers out (AXFR, IXFR), TSIG, dynamic updates and NOTIFY of the in-process server, on a
''' zone of its own (xfr.test: transfers and updates allowed to 127.0.0.1).
''' </summary>
<Collection("Server")>
Public Class TransferTests
    Implements IDisposable

    Private ReadOnly Server As ServerFixture
    Private ReadOnly ZoneName As DomName = DomName.Parse("xfr.test", False)
    ''' <summary>
    ''' xUnit makes a new instance for each test, so this constructor and Dispose run around every
    ''' test, and the query is built once per test.
    ''' </summary>
    Private ReadOnly Axfr As Byte() = ServerFixture.BuildQuery("xfr.test", DNSRecType.AXFR)

    Public Sub New(ByVal fixture As ServerFixture)
        Server = fixture
        Assert.True(ZoneApi.UpsertZoneAsync(ZoneName, ";$AllowZT 127.0.0.1" & vbLf & ";$AllowUpdate 127.0.0.1" & vbLf &
            "@ 3600 IN SOA ns1.xfr.test. hostmaster.xfr.test. 1 3600 600 1209600 300" & vbLf & "@ 3600 IN NS ns1.xfr.test." & vbLf &
            "www 3600 IN A 192.0.2.1" & vbLf & "mail 3600 IN A 192.0.2.2" & vbLf, Nothing, -1).Result)
        Dim k = TransferKit.Key()
        ServerHost.Settings.ZoneTransferKeys(k.KeyName) = k
        ServerHost.Settings.TSigUpdateKeys(k.KeyName) = New TSigUpdateKey With {.KeyName = k.KeyName, .Algorithm = k.Algorithm, .Secret = k.Secret}
    End Sub

    ''' <summary>
    ''' Dispose removes the zone and both keys so the next test starts from the same state. Key()
    ''' builds a new object each call; only its KeyName is used here.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ZoneManager.RemoveZone(ZoneManager.Zones(ZoneName))
        ServerHost.Settings.ZoneTransferKeys.Remove(TransferKit.Key().KeyName)
        ServerHost.Settings.TSigUpdateKeys.Remove(TransferKit.Key().KeyName)
    End Sub

    ''' <summary>
    ''' The zone is looked up on each use, so it always reflects the changes a test has made.
    ''' </summary>
    Private ReadOnly Property Zone As ManagedZone
        Get
            Return ZoneManager.Zones(ZoneName)
        End Get
    End Property

    Private Function AnswerOf(ByVal name As String) As String
        Return TransferKit.AnswerOf(Server.DnsPort, name)
    End Function

    <Fact>
    Public Sub ZoneTransferGoesToAllowedAddressesOnly()
        ' The SOA opens and closes the transfer. SOA lines are cut to their first 12 characters
        ' ("xfr.test SOA") because the serial and timers that follow can change.
        Dim records = Answers(Handle("127.0.0.1", Axfr))
        Assert.Equal({"xfr.test SOA", "xfr.test NS ns1.xfr.test", "www.xfr.test A 192.0.2.1", "mail.xfr.test A 192.0.2.2", "xfr.test SOA"},
                     records.Select(Function(r) If(r.Contains(" SOA "), r.Substring(0, 12), r)).ToArray())
        For Each refused In {Handle("192.0.2.7", Axfr), Handle("127.0.0.1", Axfr, DnsRequest.Transport2.UDP)}
            Assert.Equal(DnsConstants.DnsResponseCode.Refused, ServerFixture.ParseReply(refused.Single()).ResponseCode)
        Next
    End Sub

    <Fact>
    Public Sub SubnetZeroAllowsTransfersFromEveryAddress()
        Dim name = DomName.Parse("all.test", False)
        Assert.True(ZoneApi.UpsertZoneAsync(name, ";$AllowZT 0.0.0.0/0" & vbLf &
            "@ 3600 IN SOA ns1.all.test. hostmaster.all.test. 1 3600 600 1209600 300" & vbLf & "@ 3600 IN NS ns1.all.test." & vbLf, Nothing, -1).Result)
        Try
            Assert.Equal(3, Answers(Handle("192.0.2.7", ServerFixture.BuildQuery("all.test", DNSRecType.AXFR))).Count)
        Finally
            ZoneManager.RemoveZone(ZoneManager.Zones(name))
        End Try
    End Sub

    <Fact>
    Public Sub IncrementalTransferSendsTheChangesSinceTheVersionHeld()
        ' The SOA from before both changes. The IXFR reply should be the current SOA, then one
        ' difference (old SOA, deleted www, new SOA, added new) and the current SOA again.
        Dim held = Zone.ZoneData.Soa
        Zone.RemoveRecordsAsync(Function(r) r.Name = DomName.Parse("www.xfr.test", False), "test").Wait()
        Zone.AddRecordAsync(New ARecord(DomName.Parse("new.xfr.test", False), 600, New Byte() {192, 0, 2, 9}), "test").Wait()
        Dim current = Zone.ZoneData.Soa
        Dim changes = Answers(Handle("127.0.0.1", IxfrQuery(ZoneName, held)))
        Assert.Equal({current.ToString(), held.ToString(), "www.xfr.test A 192.0.2.1", current.ToString(), "new.xfr.test A 192.0.2.9", current.ToString()}, changes)
        ' Holding the current version: the SOA alone; a version not kept: the whole zone.
        Assert.Equal({current.ToString()}, Answers(Handle("127.0.0.1", IxfrQuery(ZoneName, current.WithSerial(New SerialNumber(current.Serial.Value + 5UI))))))
        ' Serial 0 is no kept version, so the whole zone comes back: SOA, NS, mail A, new A and
        ' SOA make 5.
        Assert.Equal(5, Answers(Handle("127.0.0.1", IxfrQuery(ZoneName, held.WithSerial(New SerialNumber(0UI))))).Count)
    End Sub

    <Fact>
    Public Sub SignedTransferAndUpdateNeedTheRightKey()
        ' With one record per message, the 5 records of the AXFR arrive in 5 packets. The setting
        ' is reset in Finally because the server is shared.
        ServerHost.Settings.OneRecordPerMessage = True
        Try
            ' Not an allowed address, but signed with a key of the server: one message per record, each signed.
            Dim signer As New TsigResponseWriter With {.Key = TransferKit.Key()}
            Dim packets = Handle("192.0.2.7", signer.SignRequest(Axfr))
            Assert.Equal(5, packets.Length)
            Assert.Equal(5, Answers(packets.Select(Function(p) signer.VerifyReply(p))).Count)
            ' A wrong secret gives NotAuth in the header's RCODE (the low 4 bits of byte 3) and
            ' BadSig in the TSIG record's error field.
            Dim wrong = Handle("192.0.2.7", New TsigResponseWriter With {.Key = TransferKit.Key(True)}.SignRequest(Axfr)).Single()
            Assert.Equal(DnsConstants.DnsResponseCode.NotAuth, CType(wrong(3) And 15, DnsConstants.DnsResponseCode))
            Assert.Equal(DnsConstants.DnsResponseCode.BadSig, CType(TsigError(wrong), DnsConstants.DnsResponseCode))
        Finally
            ServerHost.Settings.OneRecordPerMessage = False
        End Try
        Dim add = UpdateMessage("xfr.test", {}, ("signed.xfr.test", DNSRecType.A, 1US, 300, New Byte() {192, 0, 2, 5}))
        Dim reply = Handle("192.0.2.7", New TsigResponseWriter With {.Key = TransferKit.Key(True)}.SignRequest(add), DnsRequest.Transport2.UDP).Single()
        Assert.Equal(DnsConstants.DnsResponseCode.NotAuth, CType(reply(3) And 15, DnsConstants.DnsResponseCode))
        Assert.Equal(DnsConstants.DnsResponseCode.BadSig, CType(TsigError(reply), DnsConstants.DnsResponseCode))
        ' Unsigned from a disallowed address it is refused. RCODE 3 (NXDOMAIN) then shows that
        ' neither failed request added the record.
        Assert.Equal(DnsConstants.DnsResponseCode.Refused, CType(Handle("192.0.2.7", add, DnsRequest.Transport2.UDP).Single()(3) And 15, DnsConstants.DnsResponseCode))
        Assert.Equal("RCODE 3", AnswerOf("signed.xfr.test"))
        Dim updater As New TsigResponseWriter With {.Key = TransferKit.Key()}
        reply = updater.VerifyReply(Handle("192.0.2.7", updater.SignRequest(add), DnsRequest.Transport2.UDP).Single())
        Assert.Equal(0, reply(3) And 15)
        Assert.Equal("192.0.2.5", AnswerOf("signed.xfr.test"))
    End Sub

    <Fact>
    Public Sub UpdateAddsAndDeletesRecords()
        Dim ip = New Byte() {192, 0, 2, 3}
        ' Class 1 adds new A. 255 (ANY) with empty data deletes the whole www A set. 254 (NONE)
        ' deletes only mail's A 192.0.2.2. A CNAME is then added at new, which already has an A
        ' record.
        Dim reply = Handle("127.0.0.1", UpdateMessage("xfr.test", {},
            ("new.xfr.test", DNSRecType.A, 1US, 300, ip), ("www.xfr.test", DNSRecType.A, 255US, 0, {}),
            ("mail.xfr.test", DNSRecType.A, 254US, 0, New Byte() {192, 0, 2, 2}),
            ("new.xfr.test", DNSRecType.CNAME, 1US, 300, DomName.Parse("www.xfr.test", False).GetBytes())), DnsRequest.Transport2.UDP).Single()
        Assert.Equal(0, reply(3) And 15)
        ' The CNAME beside the new A record is ignored (RFC 2136 3.4.2.2).
        Assert.Equal("192.0.2.3", AnswerOf("new.xfr.test"))
        Assert.Equal("RCODE 3", AnswerOf("www.xfr.test"))
        Assert.Equal("RCODE 3", AnswerOf("mail.xfr.test"))
        ' A prerequisite that fails (www must have A records) leaves the zone as it is.
        Dim serial = Zone.ZoneData.GetSerial()
        ' Prerequisite class ANY, type A means "www has A records"; www's were just deleted, so
        ' NXRRSet. The unchanged serial shows nothing was applied.
        reply = Handle("127.0.0.1", UpdateMessage("xfr.test", {("www.xfr.test", DNSRecType.A, 255US, 0, {})},
            ("new.xfr.test", DNSRecType.A, 255US, 0, {})), DnsRequest.Transport2.UDP).Single()
        Assert.Equal(DnsConstants.DnsResponseCode.NXRRSet, CType(reply(3) And 15, DnsConstants.DnsResponseCode))
        Assert.Equal(serial, Zone.ZoneData.GetSerial())
        Assert.Equal(DnsConstants.DnsResponseCode.Refused, CType(Handle("192.0.2.7", UpdateMessage("xfr.test", {},
            ("new.xfr.test", DNSRecType.A, 255US, 0, {})), DnsRequest.Transport2.UDP).Single()(3) And 15, DnsConstants.DnsResponseCode))
    End Sub

    <Fact>
    Public Sub ChangeIsNotifiedAgainUntilAcknowledged()
        ' The listener on a free loopback port stands in for a secondary. OutboundPort points
        ' NOTIFY there, and AlsoNotify adds 127.0.0.1.
        Using listener As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            Dim savedPort = ServerHost.Settings.OutboundPort
            ServerHost.Settings.SendNotify = True
            ServerHost.Settings.OutboundPort = DirectCast(listener.Client.LocalEndPoint, IPEndPoint).Port
            Zone.ZoneSettings.AlsoNotify.Add(SdnsIP.Parse("127.0.0.1"))
            Try
                Zone.AddRecordAsync(New ARecord(DomName.Parse("n.xfr.test", False), 600, New Byte() {192, 0, 2, 4}), "test").Wait()
                listener.Client.ReceiveTimeout = 5000
                Dim from As New IPEndPoint(IPAddress.Any, 0)
                Dim first = listener.Receive(from)
                Dim msg = ServerFixture.ParseReply(first)
                ' The opcode is bits 3 to 6 of byte 2; 4 is NOTIFY. Byte 0x20 gives (0x20 >> 3)
                ' And 15 = 4.
                Assert.Equal(4, (first(2) >> 3) And 15)
                Assert.Equal(Zone.ZoneData.Soa.ToString(), ServerFixture.Records(msg, 1).Single().Text)
                ' Not acknowledged: sent again (after 2 seconds), then acknowledged.
                Dim again = listener.Receive(from)
                Assert.Equal(first, again)
                ' Setting bit 7 of byte 2 (QR) turns the repeated NOTIFY into a response with the
                ' same ID and question, which serves as the acknowledgement.
                again(2) = again(2) Or CByte(128)
                listener.Send(again, again.Length, from)
            Finally
                ServerHost.Settings.SendNotify = False
                ServerHost.Settings.OutboundPort = savedPort
            End Try
        End Using
    End Sub

End Class
