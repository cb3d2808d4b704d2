Imports DnsRecords
Imports System.Windows.Forms
Imports WelviLix.SimpleDNS
Imports Xunit

''' <summary>The jobs done in the editor itself: zone signing and TSIG keys.</summary>
Public Class ZoneJobTests

    Private Shared ReadOnly Zone As DomName = DomName.Parse("example.com", False)

    <Fact>
    Public Sub SignedZoneHasKeysAChainAndVerifiableSignatures()
        ' DSA keys: the RSA hash names are hidden strings, so RSA keys cannot sign here.
        Dim ksk As New DnsKeyTools.DnsKeyPair(DnsKeyTools.DnsKeyPair.KeyKind.KEY, DnsKeyTools.DnsAlgorithm.DSA, 1024) With {.Label = "k"}
        Dim zsk As New DnsKeyTools.DnsKeyPair(DnsKeyTools.DnsKeyPair.KeyKind.ZONE, DnsKeyTools.DnsAlgorithm.DSA, 1024) With {.Label = "z"}
        Dim www = Rec("www.example.com", DNSRecType.A, 300, {192, 0, 2, 1})
        ' The signer needs the zone name and both kinds of key before TryPrepare.
        Dim signer As New DnsSigning.ZoneSigner With {.ZoneName = Zone, .SigningKeys = New List(Of DnsKeyTools.DnsKeyPair) From {ksk, zsk}, .KskLifetimeDays = 30, .ZskLifetimeDays = 10}
        Dim err As String = Nothing
        ' TryPrepare checks the records and keys; BuildSignedRecords is called only after it
        ' succeeds.
        Assert.True(signer.TryPrepare({Soa("example.com", 1UI), www}, err))
        Dim signed = signer.BuildSignedRecords()
        ' One DNSKEY record for each signing key.
        Assert.Equal(2, signed.Where(Function(r) r.RecType = DNSRecType.DNSKEY).Count())
        Assert.Equal("www.example.com", CType(signed.First(Function(r) r.RecType = DNSRecType.NSEC AndAlso r.Name = Zone), NsecRecord).NextName.ToString(False))
        Dim sig = signed.OfType(Of RrsigRecord)().Single(Function(s) s.TypeCovered = DNSRecType.A)
        ' The A set is signed by the ZSK, not by the KSK.
        Assert.Equal(zsk.KeyTag, sig.KeyTag)
        ' Rebuilds the signed data: the RRSIG header, then the A record in wire form with owner,
        ' type 1, class 1 (IN), TTL 300, data length 4 and the address.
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
        ' Verifying with the ZSK's key blob shows that the signature covers exactly these bytes.
        Assert.True(dsa.VerifyData(data.ToBytes(), sig.Signature))
    End Sub

    <Fact>
    Public Sub TsigKeyReadsBackFromItsTextAndJson()
        Dim key As DnsTsig.TsigRecord = Nothing
        Assert.True(DnsTsig.TsigRecord.TryParseMfString("xfr.example.com hmac-sha256 c2VjcmV0", key))
        ' The text form adds a trailing dot to the key name and writes the algorithm in upper
        ' case.
        Assert.Equal("xfr.example.com. HMAC-SHA256 c2VjcmV0", key.ToMfString())
        Dim back = JsonMapX.DeSerialize(Of DnsTsig.TsigRecord)(key.Serialize())
        ' The JSON round trip gives back the same text form.
        Assert.Equal(key.ToMfString(), back.ToMfString())
        ' The wire length is the key name and algorithm name lengths plus fixed parts.
        Assert.Equal(32 + key._keyName.Length + DnsTsig.TsigRecord.HmacSha256Name.Length + 26, back.GetRecordLength())
    End Sub

End Class
