Imports DnsRecords
Imports System.Windows.Forms
Imports WelviLix.SimpleDNS
Imports Xunit

''' <summary>The zone-wide jobs: bulk update, zone options, DNSSEC keys and signing, TSIG keys.</summary>
<Collection("GUI port")>
Public Class ZoneJobTests

    Private Shared ReadOnly Zone As DomName = DomName.Parse("example.com", False)

    ''' <summary>Runs job with HostServices connected to a peer that answers with replies; returns the requests.</summary>
    Private Shared Function WithPeer(ByVal replies As Byte()(), ByVal job As Action) As List(Of Tuple(Of Byte, Byte()))
        Dim port As Integer
        Dim peer = EditorKit.Peer(replies, port)
        Dim err As String = Nothing
        Assert.True(HostServices.Connect(Net.IPAddress.Loopback, port, err))
        Try
            job()
        Finally
            HostServices.Close()
        End Try
        Return peer.Result
    End Function

    <Fact>
    Public Sub BulkUpdateWizardSendsTheAddressChange()
        Dim update As BulkUpdates.BulkUpdate = Nothing
        Using dlg As New RecordOptionsForm
            Drive(Sub() dlg.ShowDialog(), Sub(f)
                                               dlg.TopRadioButton.Checked = True
                                               dlg.OkButton.PerformClick()
                                               dlg.GetPrimaryIp.Text = "192.0.2.1"
                                               dlg.GetSecondaryIp.Text = "192.0.2.2"
                                           End Sub, Function(f) dlg.OkButton)
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
            update = dlg.GetUpdate()
        End Using
        Dim sent = WithPeer({Text.Encoding.UTF8.GetBytes("1 zone updated")}, Sub() Assert.Equal("1 zone updated", ZoneRequests.SendBulkUpdate(update)))
        Assert.Equal(CByte(GUIConnection.ToServ.BulkUpdate), sent(0).Item1)
        Assert.Equal("{""Type"":""IP"",""OldIP"":""192.0.2.1"",""NewIP"":""192.0.2.2""}", Text.Encoding.UTF8.GetString(sent(0).Item2))
    End Sub

    <Fact>
    Public Sub ZoneTransferAccessIsAddedToTheZoneOptionsAndSaved()
        Dim sent = WithPeer({New Byte() {}}, Sub()
                                                   DnsApplication.Program.ZoneName = Zone
                                                   Using f As New frmMain
                                                       f.ZoneSettings = ZoneOptions.FromText(Zone, "{}")
                                                       Drive(Sub() f.AddTransferAddress(), Sub(d)
                                                                                                 Dim e = CType(d, IpEntryDialog)
                                                                                                 e.StartAddress.Text = "198.51.100.7"
                                                                                             End Sub, Function(d) CType(d.AcceptButton, Button))
                                                   End Using
                                               End Sub)
        Assert.Equal(CByte(GUIConnection.ToServ.UpdateZoneSettings), sent(0).Item1)
        Dim pos = 0
        Assert.Equal("example.com", ZoneRequests.ReadString(sent(0).Item2, pos))
        ' The role is written and read under two different hidden strings, so it is left out here; the
        ' options then read it from whether a primary server is named.
        Dim o = CType(Json.Parse(Text.Encoding.UTF8.GetString(sent(0).Item2, pos, sent(0).Item2.Length - pos), 0), Json.Object)
        o.Members.Remove(StringTable.Get(-1683176628))
        Dim saved = ZoneOptions.FromJson(Zone, o)
        Assert.True(saved._transferList.Contains(SdnsIP.Parse("198.51.100.7")))
    End Sub

    <Fact>
    Public Sub KeysAreMadeImportedAndSaved()
        Dim path = IO.Path.GetTempFileName()
        Dim made As New DnsKeyTools.DnsKeyPair(DnsKeyTools.DnsKeyPair.KeyKind.ZONE, DnsKeyTools.DnsAlgorithm.RSASHA256, 1024) With {.Label = "old", .Created = Date.UtcNow}
        Dim doc As New Xml.XmlDocument
        doc.AppendChild(doc.CreateElement("keys")).AppendChild(doc.CreateElement("key"))
        Dim el = CType(doc.DocumentElement.FirstChild, Xml.XmlElement)
        made.SaveToXml(el)
        ' The file names the algorithm by number: its names are hidden strings.
        el.SetAttribute(StringTable.GetString(-1683174837), "8")
        doc.Save(path)
        Dim sent = WithPeer({Text.Encoding.UTF8.GetBytes("[]"), New Byte() {}}, Sub()
                                                                                     Using dlg As New DnsKeysDialog(Zone, False)
                                                                                         dlg.Show()
                                                                                         dlg.AddKey(DnsKeyTools.DnsKeyPair.KeyKind.KEY)
                                                                                         dlg.ImportKeys(path)
                                                                                         Assert.Equal(2, dlg.KeyList.Items.Count)
                                                                                         Assert.True(dlg.SaveKeys())
                                                                                     End Using
                                                                                 End Sub)
        IO.File.Delete(path)
        Assert.Equal(CByte(GUIConnection.ToServ.GetDnsSecKeys), sent(0).Item1)
        Assert.Equal(CByte(GUIConnection.ToServ.UpdateDnsSecKeys), sent(1).Item1)
        Dim pos = 0
        ZoneRequests.ReadString(sent(1).Item2, pos)
        Dim keys = CType(Json.Parse(Text.Encoding.UTF8.GetString(sent(1).Item2, pos, sent(1).Item2.Length - pos), 0), Json.Array).Select(Function(k) DnsKeyTools.DnsKeyPair.FromJson(CType(k, Json.Object))).ToList()
        Assert.Equal(DnsKeyTools.DnsKeyPair.KeyKind.KEY, keys(0).Format)
        Assert.Equal(made.KeyTag, keys(1).KeyTag)
    End Sub

    <Fact>
    Public Sub SignedZoneHasKeysAChainAndVerifiableSignatures()
        ' DSA keys: the RSA hash names are hidden strings, so RSA keys cannot sign here.
        Dim ksk As New DnsKeyTools.DnsKeyPair(DnsKeyTools.DnsKeyPair.KeyKind.KEY, DnsKeyTools.DnsAlgorithm.DSA, 1024) With {.Label = "k"}
        Dim zsk As New DnsKeyTools.DnsKeyPair(DnsKeyTools.DnsKeyPair.KeyKind.ZONE, DnsKeyTools.DnsAlgorithm.DSA, 1024) With {.Label = "z"}
        Dim www = Rec("www.example.com", DNSRecType.A, 300, {192, 0, 2, 1})
        Dim signer As New DnsSigning.ZoneSigner With {.ZoneName = Zone, .SigningKeys = New List(Of DnsKeyTools.DnsKeyPair) From {ksk, zsk}, .KskLifetimeDays = 30, .ZskLifetimeDays = 10}
        Dim err As String = Nothing
        Assert.True(signer.TryPrepare({Soa("example.com", 1UI), www}, err))
        Dim signed = signer.BuildSignedRecords()
        Assert.Equal(2, signed.Where(Function(r) r.RecType = DNSRecType.DNSKEY).Count())
        Assert.Equal("www.example.com", CType(signed.First(Function(r) r.RecType = DNSRecType.NSEC AndAlso r.Name = Zone), NsecRecord).NextName.ToString(False))
        Dim sig = signed.OfType(Of RrsigRecord)().Single(Function(s) s.TypeCovered = DNSRecType.A)
        Assert.Equal(zsk.KeyTag, sig.KeyTag)
        Dim data As New BABuilder
        data.Append(sig.HeaderBytes)
        data.AppendDomName(www.Name)
        data.AppendNum(1US)
        data.AppendNum(1US)
        data.AppendNum(300)
        data.AppendNum(4US)
        data.Append(www.RawData)
        Dim dsa As New Security.Cryptography.DSACryptoServiceProvider
        dsa.ImportCspBlob(zsk.ExportKeyBlob())
        Assert.True(dsa.VerifyData(data.ToBytes(), sig.Signature))
    End Sub

    <Fact>
    Public Sub TsigKeyReadsBackFromItsTextAndJson()
        Dim key As DnsTsig.TsigRecord = Nothing
        Assert.True(DnsTsig.TsigRecord.TryParseMfString("xfr.example.com hmac-sha256 c2VjcmV0", key))
        Assert.Equal("xfr.example.com. HMAC-SHA256 c2VjcmV0", key.ToMfString())
        Dim back = JsonMapX.DeSerialize(Of DnsTsig.TsigRecord)(key.Serialize())
        Assert.Equal(key.ToMfString(), back.ToMfString())
        Assert.Equal(32 + key._keyName.Length + DnsTsig.TsigRecord.HmacSha256Name.Length + 26, back.GetRecordLength())
    End Sub

End Class
