Imports DnsRecords
Imports WelviLix.SimpleDNS
Imports Xunit

''' <summary>The editor's requests on the GUI port, through frmMain and ZoneRequests.</summary>
<Collection("GUI port")>
Public Class ExchangeTests

    <Fact>
    Public Sub ListsTheZoneAndSavesAChangedRecordWithTheSerialAdvanced()
        Dim zone = DomName.Parse("example.com", False)
        Dim records As New List(Of DnsRecords.DnsRecord) From {Soa("example.com", 2024010101UI), Rec("www.example.com", DNSRecType.A, 300, {192, 0, 2, 1})}
        Dim reply = NameBytes("{}").Concat(ZoneRequests.EncodeRecords(records)).ToArray()
        Dim port As Integer
        Dim peer = EditorKit.Peer({reply, New Byte() {}, reply}, port)
        Dim err As String = Nothing
        Assert.True(HostServices.Connect(Net.IPAddress.Loopback, port, err))
        Try
            DnsApplication.Program.ZoneName = zone
            Using f As New frmMain
                f.LoadZone()
                Assert.Equal(2, f.RecordList.Items.Count)
                Assert.Equal("192.0.2.1", f.RecordList.Items(1).SubItems(3).Text)
                CType(f.Records(1), IpSettings).IP = {192, 0, 2, 9}
                Assert.True(f.SaveZone())
            End Using
        Finally
            HostServices.Close()
        End Try
        Dim sent = peer.Result
        Assert.Equal(CByte(GUIConnection.ToServ.GetZone), sent(0).Item1)
        Assert.Equal(NameBytes("example.com"), sent(0).Item2)
        Assert.Equal(CByte(GUIConnection.ToServ.UpdateZoneRecords), sent(1).Item1)
        Dim pos = 0
        Assert.Equal("example.com", ZoneRequests.ReadString(sent(1).Item2, pos))
        Dim saved = ZoneRequests.DecodeRecords(sent(1).Item2, pos)
        Assert.Equal({192, 0, 2, 9}, saved(1).RawData)
        Assert.True(CType(saved(0), DnsRecords.SoaRecord).Serial > New SerialNumbers.SerialNumber(2024010101UI))
    End Sub

End Class
