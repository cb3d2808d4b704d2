Imports WelviLix.SimpleDNS
Imports Xunit

''' <summary>The in-process server with a second server (PeerServer) on loopback: secondary zones and master zone lists.</summary>
<Collection("Server")>
Public Class PeerTests

    Private ReadOnly Server As ServerFixture

    Public Sub New(ByVal fixture As ServerFixture)
        Server = fixture
    End Sub

    <Fact>
    Public Sub SecondaryZoneIsLoadedAndFollowsItsPrimary()
        Dim name = DomName.Parse("peer.test", False)
        Using primary As New PeerServer("""DNS_Out_ServerPort"":" & Server.DnsPort & ",""DNS_ZoneTransfer_Keys"":[" & KeyJson() & "],""DNS_TSIGUpdate_Keys"":[" & KeyJson() & "]",
                                        ("peer.test", "{""Type"":""Primary"",""AlsoNotify"":[""127.0.0.1""]}"))
            Dim savedPort = ServerHost.Settings.OutboundPort
            ServerHost.Settings.OutboundPort = primary.Port
            Try
                ' The secondary here signs its requests with the key the primary knows (it allows no address).
                Assert.True(ZoneApi.UpsertZoneAsync(name, ";$ZTKey tk.test hmac-sha256 " & Convert.ToBase64String(Secret), SdnsIP.Parse("127.0.0.1"), -1).Result)
                WaitFor(Function() ZoneManager.Zones(name).ZoneData IsNot Nothing)
                Assert.Equal(DNSRecType.SOA, ServerFixture.Records(ServerFixture.ParseReply(Server.AskUdp(ServerFixture.BuildQuery("peer.test", DNSRecType.SOA))), 1).Single().Type)
                ' A signed update on the primary: its NOTIFY brings the change here (an incremental transfer).
                Dim signer As New TsigResponseWriter With {.Key = TransferKit.Key()}
                Dim reply = signer.VerifyReply(AskUdp(primary.Port, signer.SignRequest(UpdateMessage("peer.test", {}, ("www.peer.test", DNSRecType.A, 1US, 300, New Byte() {192, 0, 2, 10})))))
                Assert.Equal(0, reply(3) And 15)
                WaitFor(Function() AnswerOf(Server.DnsPort, "www.peer.test") = "192.0.2.10")
                Assert.Contains("incremental zone transfer for peer.test", primary.Log)
            Finally
                ServerHost.Settings.OutboundPort = savedPort
                If ZoneManager.Zones.ContainsKey(name) Then ZoneManager.RemoveZone(ZoneManager.Zones(name))
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ZoneListOfTheMasterMakesTheSlaveFollowItsZones()
        Dim ip = SdnsIP.Parse("127.0.0.1"), name = DomName.Parse("list.test", False)
        Dim settings = ServerHost.Settings, savedPort = ServerHost.Settings.OutboundPort
        settings.SlaveAddresses.Add(ip)
        settings.SendNotify = True
        Try
            Using slave As New PeerServer("""DNS_Out_ServerPort"":" & Server.DnsPort & ",""DNS_MasterSlave_Masters"":[{""IP"":""127.0.0.1""}],""DNS_Misc_SendNotify"":false")
                settings.OutboundPort = slave.Port
                ' The whole list at the slave's start: the zones here become secondaries there.
                WaitFor(Function() AnswerOf(slave.Port, "www.example.com") = "192.0.2.80")
                ' A zone added here, then removed: the slave hears of each by a NOTIFY and takes the changes.
                Assert.True(ZoneApi.UpsertZoneAsync(name, "@ 3600 IN SOA ns1.list.test. h.list.test. 1 3600 600 1209600 300" & vbLf &
                                                    "www 3600 IN A 192.0.2.11", Nothing, -1).Result)
                WaitFor(Function() AnswerOf(slave.Port, "www.list.test") = "192.0.2.11")
                ZoneManager.RemoveZone(ZoneManager.Zones(name))
                WaitFor(Function() AnswerOf(slave.Port, "www.list.test") = "RCODE 5")
            End Using
        Finally
            If ZoneManager.Zones.ContainsKey(name) Then ZoneManager.RemoveZone(ZoneManager.Zones(name))
            settings.SlaveAddresses.Remove(ip)
            settings.SendNotify = False
            settings.OutboundPort = savedPort
        End Try
    End Sub

    <Fact>
    Public Sub ListedZonesAreTransferredSignedWithTheMastersKey()
        Dim ip = SdnsIP.Parse("127.0.0.1"), k = TransferKit.Key()
        Dim settings = ServerHost.Settings
        settings.SlaveAddresses.Add(ip)
        settings.UnsignedZoneTransfer = False
        settings.ZoneTransferKeys(k.KeyName) = k
        Try
            ' This master takes signed transfers only: the slave signs the list and each zone listed with the master's key.
            Using slave As New PeerServer("""DNS_Out_ServerPort"":" & Server.DnsPort & ",""DNS_MasterSlave_Masters"":[{""IP"":""127.0.0.1"",""TSigKey"":" & KeyJson() & "}]")
                WaitFor(Function() AnswerOf(slave.Port, "www.example.com") = "192.0.2.80")
            End Using
        Finally
            settings.SlaveAddresses.Remove(ip)
            settings.UnsignedZoneTransfer = True
            settings.ZoneTransferKeys.Remove(k.KeyName)
        End Try
    End Sub

End Class
