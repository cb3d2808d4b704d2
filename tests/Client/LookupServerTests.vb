Imports System.Net
Imports System.Net.Sockets
Imports System.Windows.Forms
Imports WelviLix.SimpleDNS
Imports Xunit

''' <summary>
''' The suite's server (sdnsmain) started in this process on 127.0.0.1 for the look-up tool: a fresh
''' data folder, DNS on a free port, zone transfers to 127.0.0.1 one record per message, and the
''' zones example.com and 2.0.192.in-addr.arpa.
''' </summary>
Public NotInheritable Class LookupServerFixture
    Implements IDisposable

    Friend ReadOnly DataDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "lookup-server-" & Guid.NewGuid().ToString("N"))
    Friend ReadOnly Port, TlsPort As Integer

    Public Sub New()
        Port = ServerFixture.FreePort()
        TlsPort = ServerFixture.FreePort()
        IO.Directory.CreateDirectory(DataDir)
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Server", "Endpoints", "localhost.pfx"), IO.Path.Combine(DataDir, "tls.pfx"))
        Database.Open(IO.Path.Combine(DataDir, Database.FileName))
        Database.SetJson("options", DirectCast(Json.Parse("{""DNS_In_EndPoints"":[{""type"":""DNS"",""port"":" & Port & ",""ip"":""127.0.0.1""}," &
            "{""type"":""DoT"",""port"":" & TlsPort & ",""ip"":""127.0.0.1"",""hostname"":""localhost"",""certificate"":""tls.pfx""}]," &
            """DNS_Misc_SendNotify"":false,""DNS_ZoneTransfer_IPs"":{""State"":""Some"",""IPs"":[""127.0.0.1""]},""DNS_ZoneTransfer_OneRec"":true}", 0), Json.Object))
        Database.Close()
        ServerHost.DataDirectory = DataDir
        Task.Run(AddressOf ServerHost.Start).Wait()
        Assert.True(ZoneApi.UpsertZoneAsync(DomName.Parse("example.com", False), String.Join(vbLf, {"$TTL 3600",
            "@ IN SOA ns1.example.com. hostmaster.example.com. ( 2024010101 3600 600 1209600 300 )", "@ IN NS ns1.example.com.",
            "@ IN MX 10 mail.example.com.", "@ IN TXT ""v=spf1 -all""", "ns1 IN A 127.0.0.1", "mail IN A 192.0.2.25",
            "www IN A 192.0.2.80", "www IN AAAA 2001:db8::80", "ftp IN CNAME www", "_sip._tcp IN SRV 10 60 5060 mail", ""}), Nothing, -1).Result)
        Assert.True(ZoneApi.UpsertZoneAsync(DomName.Parse("2.0.192.in-addr.arpa", False),
            "@ 3600 IN SOA ns1.example.com. hostmaster.example.com. 1 3600 600 1209600 300" & vbLf & "80 3600 IN PTR www.example.com." & vbLf, Nothing, -1).Result)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ServerHost.StopServer("Tests done", True)
        Try
            IO.Directory.Delete(DataDir, True)
        Catch ex As IO.IOException
        End Try
    End Sub

End Class

<CollectionDefinition("Look-up server")>
Public NotInheritable Class LookupServerCollection
    Implements ICollectionFixture(Of LookupServerFixture)
End Class

' The look-up tool's lookups, as the window runs them, against the suite's server.
<Collection("Look-up server")>
Public Class LookupServerTests
    Implements IDisposable

    Private ReadOnly Server As LookupServerFixture
    Private ReadOnly Dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "lookup" & Guid.NewGuid().ToString("N"))
    Private ReadOnly W As LookupTests.LookupForm

    Public Sub New(server As LookupServerFixture)
        Me.Server = server
        IO.Directory.CreateDirectory(Dir)
        W = New LookupTests.LookupForm(Dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        W.Dispose()
        IO.Directory.Delete(Dir, True)
    End Sub

    Private Function C(Of X)(name As String) As X
        Return W.C(Of X)(name)
    End Function

    ' One lookup as the Look Up menu runs it: the protocol, the type, the text typed; the result text.
    Private Function LookUp(protocol As Integer, type As DNSRecType, text As String) As String
        C(Of ComboBox)("ddProtocol").SelectedIndex = protocol
        C(Of NumericUpDown)("numDnsPort").Value = If(protocol = 2, Server.TlsPort, Server.Port)
        C(Of ComboBox)("ddDomain").Text = text
        W.Run("SetLookUpType", type)
        W.Run("DoLookUp")
        Assert.True(PumpUntil(Function() C(Of ToolStripSplitButton)("btnLookup").Enabled))
        Return W.Result
    End Function

    <Fact>
    Public Sub LooksUpRecordTypesOverUdpAndTcp()
        For Each q In {(0, DNSRecType.A, "www.example.com", "A-record for www.example.com:" & vbLf & "    IP address: 192.0.2.80"),
                       (1, DNSRecType.AAAA, "www.example.com", "    IPv6 address: 2001:db8::80"),
                       (0, DNSRecType.ANY, "example.com", "MX-record for example.com:")}
            Dim result = LookUp(q.Item1, q.Item2, q.Item3)
            Assert.Contains("Authoritative response (AA): Yes", result)
            Assert.Contains(q.Item4, result)
            Assert.Equal(q.Item1 = 0, result.StartsWith("Response received from 127.0.0.1:"))
        Next
        Assert.Equal({"example.com", "www.example.com"},
                     C(Of ComboBox)("ddDomain").Items.Cast(Of String).OrderBy(Function(s) s, StringComparer.Ordinal))
    End Sub

    <Fact>
    Public Sub LooksUpOverTls()
        Dim result = LookUp(2, DNSRecType.A, "www.example.com")
        Assert.Contains("A-record for www.example.com:" & vbLf & "    IP address: 192.0.2.80", result)
        Assert.True(C(Of Panel)("pnlTLS").Visible)
    End Sub

    <Fact>
    Public Sub MissingNameAndTypedIp()
        Assert.Contains("RCODE 3 - Name error (domain does not exist)" & vbLf & vbLf & "Authority section:" & vbLf & "SOA-record for example.com:",
                        LookUp(0, DNSRecType.A, "nothere.example.com"))
        Assert.Contains("PTR-record for 80.2.0.192.in-addr.arpa:" & vbLf & "    Points to: www.example.com", LookUp(0, DNSRecType.A, "192.0.2.80"))
        Assert.Equal("80.2.0.192.in-addr.arpa", C(Of ComboBox)("ddDomain").Text)
    End Sub

    <Fact>
    Public Sub ZoneTransferListsTheZoneFromManyMessages()
        Dim result = LookUp(0, DNSRecType.AXFR, "example.com")
        Dim heads = result.Split(CChar(vbLf)).Where(Function(l) l.Contains("-record for ")).ToArray()
        Assert.Equal(11, heads.Length)
        Assert.Equal("SOA-record for example.com:", heads.First())
        Assert.Equal("SOA-record for example.com:", heads.Last())
        Assert.DoesNotContain("Incomplete", result)
        Assert.Equal("Ready", C(Of ToolStripStatusLabel)("StatusLabel").Text)
    End Sub

    <Fact>
    Public Sub QueryOptionsReachTheServer()
        C(Of CheckBox)("chkDO").Checked = True
        Dim withEdns = LookUp(0, DNSRecType.A, "www.example.com")
        Assert.Contains("Authentic Data (AD): No", withEdns)
        Assert.Contains("EDNS0 options:" & vbLf & "    UDP payload size: ", withEdns)
        C(Of CheckBox)("chkEDNS0").Checked = False
        Dim without = LookUp(0, DNSRecType.A, "www.example.com")
        Assert.DoesNotContain("EDNS0 options:", without)
        Assert.DoesNotContain("Authentic Data", without)
        ' BIND version asks version.bind whatever was typed.
        LookUp(0, DNSRecType.BINDVERSION, "www.example.com")
        Assert.Equal("version.bind", C(Of ComboBox)("ddDomain").Text)
    End Sub

End Class
