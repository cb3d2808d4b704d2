Imports System.Net
Imports System.Net.Sockets
Imports WelviLix.SimpleDNS
Imports Xunit

''' <summary>
''' The real server (sdnsmain) started in this process on 127.0.0.1: a fresh data folder, DNS on a
''' free port, the GUI port (registry value GuiPort) on another, and the zone example.com.
''' </summary>
Public NotInheritable Class ServerFixture
    Implements IDisposable

    ''' <summary>
    ''' Example.com's records for the tests: SOA, NS, MX, SPF text, address records, a CNAME, an
    ''' SRV, a wildcard under wild and a delegation of sub with its glue address. Each line ends
    ''' with a bare LF, and owners without a trailing dot are relative to the zone.
    ''' </summary>
    Friend Const ZoneText As String =
        "$TTL 3600" & vbLf &
        "@ IN SOA ns1.example.com. hostmaster.example.com. ( 2024010101 3600 600 1209600 300 )" & vbLf &
        "@ IN NS ns1.example.com." & vbLf &
        "@ IN MX 10 mail.example.com." & vbLf &
        "@ IN TXT ""v=spf1 -all""" & vbLf &
        "ns1 IN A 127.0.0.1" & vbLf &
        "mail IN A 192.0.2.25" & vbLf &
        "www IN A 192.0.2.80" & vbLf &
        "www IN AAAA 2001:db8::80" & vbLf &
        "ftp IN CNAME www" & vbLf &
        "_sip._tcp IN SRV 10 60 5060 mail" & vbLf &
        "*.wild IN A 192.0.2.99" & vbLf &
        "sub IN NS ns.sub.example.com." & vbLf &
        "ns.sub IN A 192.0.2.53" & vbLf

    ''' <summary>
    ''' A new GUID in "N" form (32 hex digits, no hyphens) gives each fixture its own folder under
    ''' the temp path.
    ''' </summary>
    Friend ReadOnly DataDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "sdns-test-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Both ports are picked when the fixture is constructed, before the server binds them.
    ''' </summary>
    Friend ReadOnly DnsPort As Integer = FreePort()
    Friend ReadOnly GuiPort As Integer = FreePort()
    ''' <summary>
    ''' The registry's GUI port from before the tests. The constructor overwrites it and Dispose
    ''' puts it back.
    ''' </summary>
    Private ReadOnly SavedGuiPort As Integer

    ''' <summary>
    ''' The order matters. The GUI port is written before the server starts so the server reads the
    ''' test's port. The database is seeded and closed before Start, so the server opens it itself.
    ''' The zones are added only after Start, through the running server.
    ''' </summary>
    Public Sub New()
        SavedGuiPort = Connection.ReadGuiPort()
        Connection.WriteGuiPort(GuiPort)
        IO.Directory.CreateDirectory(DataDir)
        Database.Open(IO.Path.Combine(DataDir, Database.FileName))
        Dim options = DirectCast(Json.Parse("{""DNS_In_EndPoints"":[{""type"":""DNS"",""port"":" & DnsPort & ",""ip"":""127.0.0.1""}],""DNS_Misc_SendNotify"":false}", 0), Json.Object)
        Database.SetJson("options", options)
        Database.Close()
        ServerHost.DataDirectory = DataDir
        ' Started on a pool thread for the same reason as Restart. Wait blocks the constructor
        ' until Start returns.
        Task.Run(AddressOf ServerHost.Start).Wait()
        Assert.True(ZoneApi.UpsertZoneAsync(DomName.Parse("example.com", False), ZoneText, Nothing, -1).Result)
        Assert.True(ZoneApi.UpsertZoneAsync(DomName.Parse("2.0.192.in-addr.arpa", False),
            "@ 3600 IN SOA ns1.example.com. hostmaster.example.com. 1 3600 600 1209600 300" & vbLf & "80 3600 IN PTR www.example.com.", Nothing, -1).Result)
    End Sub

    ''' <summary>
    ''' Starts the server again after a test stopped it, off the test's thread: its listeners must not
    ''' take the test runner's synchronization context (sdnsmain.exe has none).
    ''' </summary>
    Friend Sub Restart()
        Task.Run(AddressOf ServerHost.Start).Wait()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The server is stopped first, then the registry is restored, then the folder is deleted.
        ' An IOException from the delete is swallowed so Dispose still finishes; other exceptions
        ' propagate.
        ServerHost.StopServer("Tests done", True)
        Connection.WriteGuiPort(SavedGuiPort)
        Try
            IO.Directory.Delete(DataDir, True)
        Catch ex As IO.IOException
        End Try
    End Sub

    ''' <summary>
    ''' Binding port 0 makes the OS pick a free loopback port. The listener is stopped right away so
    ''' the server can bind that port.
    ''' </summary>
    Friend Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim p = DirectCast(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return p
    End Function

    ''' <summary>A query: one question, RD unset, with an OPT record when ednsSize is given.</summary>
    Friend Shared Function BuildQuery(ByVal name As String, ByVal recType As DNSRecType, Optional ByVal ednsSize As Integer = 0,
                                      Optional ByVal ednsVersion As Byte = 0, Optional ByVal cls As UShort = 1, Optional ByVal id As UShort = 4711) As Byte()
        ' Header: ID, flags 0 (a query, RD unset), one question, no answer or authority records,
        ' and an additional count of 1 only when the OPT record follows.
        Dim b As New BABuilder
        b.AppendNum(id)
        b.AppendNum(0US)
        b.AppendNum(1US)
        b.AppendNum(0US)
        b.AppendNum(0US)
        b.AppendNum(If(ednsSize > 0, 1US, 0US))
        b.AppendDomName(DomName.Parse(name, False))
        b.AppendNum(CUShort(recType))
        b.AppendNum(cls)
        ' OPT record: a root owner (a single 0 byte) and type 41. The class field carries the UDP
        ' payload size, so ednsSize 1232 is written as 0x04D0. The TTL field holds extended RCODE
        ' 0, the version and zero flags, then RDLENGTH 0.
        If ednsSize > 0 Then
            b.Append(CByte(0))
            b.AppendNum(41US)
            b.AppendNum(CUShort(ednsSize))
            b.Append(CByte(0))
            b.Append(ednsVersion)
            b.AppendNum(0US)
            b.AppendNum(0US)
        End If
        Return b.ToBytes()
    End Function

    ''' <summary>A reply read with the server's own message classes (records of sections 1 to 3).</summary>
    Friend Shared Function ParseReply(ByVal data As Byte()) As DnsMessage2
        Dim msg As DnsMessage2 = Nothing
        ' TryParseMessage reads the header and question; ParseRecords then reads the record
        ' sections. Both are asserted, so a malformed reply fails the test here.
        Assert.True(DnsMessage2.TryParseMessage(New DNSPacketReader(data), msg))
        Assert.True(msg.ParseRecords(False, Nothing, Nothing))
        Return msg
    End Function

    ' The record class goes unnamed: the tests also see the client parts' DNSRecord, the same name in VB.
    Friend Shared Function Records(ByVal msg As DnsMessage2, ByVal section As Integer) As List(Of (Type As DNSRecType, Text As String, Display As String, Record As Object))
        ' Flattens every record set of one section (1 answer, 2 authority, 3 additional) into
        ' tuples. AnswerOf uses Display for the address text.
        Return msg._sections(section).SelectMany(Function(rs) rs).Select(Function(r) (r.RecType, r.ToString(False), r.ToDisplayString(False), CObj(r))).ToList()
    End Function

    Friend Function AskUdp(ByVal query As Byte()) As Byte()
        Return TransferKit.AskUdp(DnsPort, query)
    End Function

    Friend Function AskTcp(ByVal query As Byte()) As Byte()
        ' DNS over TCP frames each message with a two-byte big-endian length: a 33-byte query is
        ' sent as {0, 33}. Reads time out after 5 seconds.
        Using t As New TcpClient("127.0.0.1", DnsPort), s = t.GetStream()
            s.ReadTimeout = 5000
            s.Write({CByte(query.Length >> 8), CByte(query.Length And 255)}, 0, 2)
            s.Write(query, 0, query.Length)
            Dim len = ReadAll(s, 2)
            ' The reply's length comes from its own prefix: bytes {1, 2} give 258.
            Return ReadAll(s, CInt(len(0)) << 8 Or len(1))
        End Using
    End Function

    ''' <summary>
    ''' Stream.Read may return fewer bytes than asked, so it loops until count bytes have arrived. A
    ''' 0 return means the peer closed, and it throws. A count of 0 returns an empty array.
    ''' </summary>
    Friend Shared Function ReadAll(ByVal s As IO.Stream, ByVal count As Integer) As Byte()
        Dim buf(count - 1) As Byte
        Dim pos = 0
        Do While pos < count
            Dim n = s.Read(buf, pos, count - pos)
            If n = 0 Then Throw New IO.EndOfStreamException()
            pos += n
        Loop
        Return buf
    End Function

End Class

''' <summary>
''' xUnit builds one ServerFixture for every class marked Collection("Server") and disposes it after
''' all of them. Tests in one collection do not run in parallel, so they can change the shared
''' server's settings.
''' </summary>
<CollectionDefinition("Server")>
Public NotInheritable Class ServerCollection
    Implements ICollectionFixture(Of ServerFixture)
End Class
