Imports System.Threading
Imports WelviLix.SimpleDNS
Imports Xunit

' The status output (DnsStatistics' writers) through the HTTP API, with the counts the request pipeline keeps.
<Collection("Server")>
Public Class StatusTests

    ''' <summary>
    ''' The server fixture is shared by every test in the Server collection, so its counters also
    ''' move with queries sent by the other tests of that collection.
    ''' </summary>
    Private ReadOnly Server As ServerFixture

    ''' <summary>
    ''' Endpoints.Ensure runs with the fixture in each constructor, so it has run before every test
    ''' of this class.
    ''' </summary>
    Public Sub New(ByVal fixture As ServerFixture)
        Server = fixture
        Endpoints.Ensure(fixture)
    End Sub

    ''' <summary>The JSON status as ID/value pairs of one section.</summary>
    Private Shared Function Section(ByVal id As String) As Dictionary(Of String, Long)
        ' Each call fetches a fresh status. Taking one before and one after a query gives the
        ' change that query caused. Single throws when no section has the ID or more than one has
        ' it, and ToDictionary throws on a repeated item ID.
        Dim r = Endpoints.Http("GET", Endpoints.Api("/status"))
        Assert.StartsWith("application/json", r.ContentType)
        Dim st = DirectCast(Json.Parse(Text.Encoding.UTF8.GetString(r.Body), 0), Json.Object)
        ' Every fetch also checks that ReqPerSec holds exactly 60 entries.
        Assert.Equal(60, st.GetArray("ReqPerSec").Count)
        Dim sect = st.GetArray("Sections").Cast(Of Json.Object).Single(Function(o) o.GetString("ID") = id)
        Return sect.GetArray("Items").Cast(Of Json.Object).ToDictionary(Function(o) o.GetString("ID"), Function(o) CLng(o.GetInt("Value")))
    End Function

    <Fact>
    Public Sub EachFormatShowsCountsThatRiseWithEachQuery()
        ' The counts are compared as before plus one, not as absolute values, because earlier
        ' tests may already have raised them.
        Dim before = Section("InReq")
        Server.AskUdp(ServerFixture.BuildQuery("www.example.com", DNSRecType.A))
        Server.AskTcp(ServerFixture.BuildQuery("www.example.com", DNSRecType.TXT))
        Endpoints.AskTls(ServerFixture.BuildQuery("example.com", DNSRecType.NS))
        Dim after = Section("InReq")
        Assert.Equal(before("total") + 3, after("total"))
        ' udp, tcp and dot are the item IDs of the three transports used above, and each rises by
        ' exactly one, e.g. tcp going from 4 to 5.
        For Each t In {"udp", "tcp", "dot"}
            Assert.Equal(before(t) + 1, after(t))
        Next
        Dim total = after("total").ToString()
        ' The same total, e.g. "7", must appear in each format: as an XML item element, as an HTML
        ' table row and as padded text.
        Assert.Contains("<item id=""total"" text=""Total"" value=""" & total & """ />", HttpText("GET", Api("/status?format=xml")).Text)
        Assert.Contains("<td>Total:</td><td>" & total & "</td>", HttpText("GET", Api("/status?format=html")).Text)
        Dim text = HttpText("GET", Api("/status?format=text")).Text
        ' In the text format a section title is underlined by dashes of its own length, 21 here,
        ' and each label is padded to 35 characters before its value.
        Assert.Contains(String.Join(Environment.NewLine, "DNS Requests Received", "---------------------", "Total:".PadRight(35) & total), text)
        Assert.Contains("Current state:".PadRight(35) & "Running", text)
    End Sub

    <Fact>
    Public Sub IgnoredUdpAnyAndRootRequestsHaveTheirOwnRows()
        ' With UdpAnyProc set to 1, an ANY query over UDP is dropped, so HandleRequestAsync
        ' returns no reply packets at all.
        ServerHost.Settings.UdpAnyProc = 1
        Try
            Dim before = Section("DropReq")
            Dim q = ServerFixture.BuildQuery("example.com", DNSRecType.ANY)
            Assert.Empty(DnsRequest.HandleRequestAsync(DnsRequest.Transport2.UDP, SdnsIPv4.Loopback, New DNSPacketReader(q), CancellationToken.None).Result)
            Dim after = Section("DropReq")
            ' Only ignoreudpany rises and ignoreroot keeps its value, which shows that the two
            ' kinds of drop are counted in separate rows.
            Assert.Equal(before("ignoreudpany") + 1, after("ignoreudpany"))
            Assert.Equal(before("ignoreroot"), after("ignoreroot"))
        Finally
            ' Settings are shared by the whole collection, so the value goes back to 0 even when
            ' an assertion fails.
            ServerHost.Settings.UdpAnyProc = 0
        End Try
    End Sub

End Class
