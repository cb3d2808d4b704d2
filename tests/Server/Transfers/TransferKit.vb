Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports WelviLix.SimpleDNS
Imports Xunit

''' <summary>Requests of the transfer tests: updates, IXFR, TSIG keys, requests to the server in-process or to a peer.</summary>
Friend Module TransferKit

    Friend ReadOnly Secret As Byte() = Text.Encoding.ASCII.GetBytes("a secret of thirty-two bytes !!!")

    ''' <summary>The key tk.test (HMAC-SHA256); with another secret when wrong.</summary>
    Friend Function Key(Optional ByVal wrong As Boolean = False) As MasterKeyInfo
        Return New MasterKeyInfo With {.KeyName = DomName.Parse("tk.test", False), .Algorithm = MasterKeyInfo.TsigStatus.HmacSHA256,
                                       .Secret = If(wrong, Text.Encoding.ASCII.GetBytes("another secret, thirty-two bytes"), Secret)}
    End Function

    ''' <summary>The key as the options JSON writes it (an update key may update every zone).</summary>
    Friend Function KeyJson() As String
        Return "{""Name"":""tk.test"",""Algorithm"":""hmac-sha256"",""Secret"":""" & Convert.ToBase64String(Secret) & """,""AllowUpdate"":0,""Domains"":[]}"
    End Function

    ''' <summary>The in-process server's replies to a request from an address.</summary>
    Friend Function Handle(ByVal from As String, ByVal request As Byte(), Optional ByVal transport As DnsRequest.Transport2 = DnsRequest.Transport2.TCP) As Byte()()
        Return DnsRequest.HandleRequestAsync(transport, SdnsIP.Parse(from), New DNSPacketReader(request), CancellationToken.None).Result
    End Function

    ''' <summary>The answer records of a transfer's messages in their order, as text (owner type data).</summary>
    Friend Function Answers(ByVal packets As IEnumerable(Of Byte())) As List(Of String)
        Return packets.SelectMany(Function(p)
                                      Dim msg As DnsMessage2 = Nothing
                                      Assert.True(DnsMessage2.TryParseMessage(New DNSPacketReader(p), msg))
                                      Return msg.GetZoneTransferRecords(False).Select(Function(r) r.ToString(False))
                                  End Function).ToList()
    End Function

    ''' <summary>An IXFR request from the version of held.</summary>
    Friend Function IxfrQuery(ByVal zone As DomName, ByVal held As SoaRecord) As Byte()
        Using b As New DnsMessageBuilder(4711, zone, DNSRecType.IXFR)
            b.TryAddRecord(2, held, -1)
            Return b.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' An update (RFC 2136) of zone: prerequisites and changes as owner, type, class (1 add, 254
    ''' NONE, 255 ANY), TTL and data.
    ''' </summary>
    Friend Function UpdateMessage(ByVal zone As String, ByVal prerequisites As (Name As String, Type As DNSRecType, Cls As UShort, Ttl As Integer, Data As Byte())(),
                                  ByVal ParamArray changes As (Name As String, Type As DNSRecType, Cls As UShort, Ttl As Integer, Data As Byte())()) As Byte()
        Dim b As New BABuilder
        b.AppendNum(CUShort(4712))
        b.AppendNum(CUShort(5 << 11))
        b.AppendNum(1US)
        b.AppendNum(CUShort(prerequisites.Length))
        b.AppendNum(CUShort(changes.Length))
        b.AppendNum(0US)
        b.AppendDomName(DomName.Parse(zone, False))
        b.AppendNum(CUShort(DNSRecType.SOA))
        b.AppendNum(1US)
        For Each item In prerequisites.Concat(changes)
            b.AppendDomName(DomName.Parse(item.Name, False))
            b.AppendNum(CUShort(item.Type))
            b.AppendNum(item.Cls)
            b.AppendNum(item.Ttl)
            b.AppendNum(CUShort(item.Data.Length))
            b.Append(item.Data)
        Next
        Return b.ToBytes()
    End Function

    ''' <summary>The TSIG error of a signed reply.</summary>
    Friend Function TsigError(ByVal reply As Byte()) As Integer
        Dim r As New DNSPacketReader(reply)
        Assert.True(r.TrySkipQuestions(r.SecCt(0)) AndAlso r.TrySkipRecs(r.SecCt(1) + r.SecCt(2) + r.SecCt(3) - 1))
        Return r.ReadTsig(False).Error
    End Function

    Friend Function AskUdp(ByVal port As Integer, ByVal query As Byte()) As Byte()
        Using u As New UdpClient()
            u.Client.ReceiveTimeout = 5000
            u.Send(query, query.Length, New IPEndPoint(IPAddress.Loopback, port))
            Dim from As New IPEndPoint(IPAddress.Any, 0)
            Return u.Receive(from)
        End Using
    End Function

    ''' <summary>The A records of name a server on port answers, else its response code (RCODE n).</summary>
    Friend Function AnswerOf(ByVal port As Integer, ByVal name As String) As String
        Dim msg = ServerFixture.ParseReply(AskUdp(port, ServerFixture.BuildQuery(name, DNSRecType.A)))
        If msg.ResponseCode <> DnsConstants.DnsResponseCode.NoError Then Return "RCODE " & CInt(msg.ResponseCode)
        Return String.Join(" ", ServerFixture.Records(msg, 1).Select(Function(r) r.Display))
    End Function

    Friend Sub WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 15)
        Dim until = DateTime.UtcNow.AddSeconds(seconds)
        Do Until condition()
            If DateTime.UtcNow > until Then Throw New TimeoutException()
            Thread.Sleep(100)
        Loop
    End Sub

End Module
