Imports System.Security.Cryptography
Imports WelviLix.SimpleDNS
Imports Xunit

''' <summary>
''' DNSSEC on the running server: keys, signing, answers with the DO bit, denial records, DS, re-signing.
''' Every signature found is checked with .NET's own RSA and DSA against the DNSKEY set the server serves.
''' </summary>
<Collection("Server")>
Public Class DnssecTests

    Private ReadOnly Server As ServerFixture

    Public Sub New(ByVal fixture As ServerFixture)
        Server = fixture
    End Sub

    ''' <summary>
    ''' Names are relative to the zone, with a $TTL of 3600. The zone covers the cases the tests
    ''' need: a wildcard under wild, an SRV whose owner makes _tcp an empty non-terminal, and a
    ''' delegation to sub with its glue address.
    ''' </summary>
    Private Const Zone As String =
        "$TTL 3600" & vbLf &
        "@ IN SOA ns1 hostmaster 1 3600 600 1209600 300" & vbLf &
        "@ IN NS ns1" & vbLf &
        "@ IN MX 10 mail" & vbLf &
        "ns1 IN A 127.0.0.1" & vbLf &
        "mail IN A 192.0.2.25" & vbLf &
        "www IN A 192.0.2.80" & vbLf &
        "www IN AAAA 2001:db8::80" & vbLf &
        "_sip._tcp IN SRV 10 60 5060 mail" & vbLf &
        "*.wild IN TXT ""wild""" & vbLf &
        "sub IN NS ns.sub" & vbLf &
        "ns.sub IN A 192.0.2.53" & vbLf

    ''' <summary>A new zone here (name.test) from text.</summary>
    Private Shared Function AddZone(ByVal name As String, Optional ByVal text As String = Zone) As ManagedZone
        Dim dn = DomName.Parse(name, False)
        ' An existing zone with the same name is removed first, so each call loads the text into a
        ' fresh zone.
        If ZoneManager.Zones.ContainsKey(dn) Then ZoneManager.RemoveZone(ZoneManager.Zones(dn))
        ' UpsertZoneAsync must report success before the zone is looked up by name.
        Assert.True(ZoneApi.UpsertZoneAsync(dn, text, Nothing, -1).Result)
        Return ZoneManager.Zones(dn)
    End Function

    ''' <summary>A zone signed with a new KSK and ZSK of the algorithm.</summary>
    Private Shared Function SignedZone(ByVal name As String, ByVal alg As DnssecUtil.DnssecAlgorithm, Optional ByVal nsec3 As Boolean = False) As ManagedZone
        Dim z = AddZone(name)
        ' NSEC3 and the iteration count are set before signing; Nsec3Hash below reads the
        ' iterations back from the zone's NSEC3PARAM record.
        z.ZoneSettings.NSEC3 = nsec3
        z.ZoneSettings.NSEC3Iterations = 3
        ' Signing needs both a KSK and a ZSK; without a ZSK, SignZone refuses, as
        ' SigningIsRefusedWhereTheSignerCannot shows.
        z.CreateDnsSecKey(DnssecUtil.DnsKey.KeyRole.KSK, alg, 1024)
        z.CreateDnsSecKey(DnssecUtil.DnsKey.KeyRole.ZSK, alg, 1024)
        ' SignZone returns a null result on success; otherwise it returns an error whose Id holds
        ' the text.
        Assert.True(z.SignZone().IsNull())
        Return z
    End Function

    ''' <summary>The reply over TCP to a query with EDNS0, the DO bit set when asked.</summary>
    Private Function Ask(ByVal name As String, ByVal t As DNSRecType, Optional ByVal dnssecOk As Boolean = True) As DnsMessage2
        Dim q = ServerFixture.BuildQuery(name, t, 4096)
        ' Length - 4 is the first flags byte of the query's closing OPT record, and &H80 in it is
        ' the DO bit.
        If dnssecOk Then q(q.Length - 4) = &H80
        ' TCP is used so that large signed replies are not cut short.
        Return ServerFixture.ParseReply(Server.AskTcp(q))
    End Function

    ' The record class goes unnamed (see ServerFixture.Records).
    Private Shared Function Wire(ByVal msg As DnsMessage2, ByVal section As Integer) As List(Of (Name As DomName, Type As DNSRecType, Ttl As Integer, RData As Byte(), Record As Object))
        ' Sections hold groups of records. They are flattened, OPT is skipped, and each record's
        ' RDATA is taken in canonical form, the form signatures cover.
        Return msg._sections(section).SelectMany(Function(rs) rs).Where(Function(r) r.RecType <> DNSRecType.OPT).
            Select(Function(r) (r.Name, r.RecType, r.TTL, r.GetCanonicalRData(), CObj(r))).ToList()
    End Function

    Private Function ServedKeys(ByVal zone As String) As List(Of DNSKEYrec)
        Return Wire(Ask(zone, DNSRecType.DNSKEY), 1).Select(Function(r) r.Record).OfType(Of DNSKEYrec)().ToList()
    End Function

    ''' <summary>What an RRSIG signs (RFC 4034 3.1.8.1): its data up to the signature, then the set in canonical form.</summary>
    Private Shared Function SignedData(ByVal sig As RRSIGrec, ByVal rrset As IEnumerable(Of (Name As DomName, Type As DNSRecType, Ttl As Integer, RData As Byte(), Record As Object))) As Byte()
        ' RRSIG RDATA starts with 18 fixed bytes: type covered (0-1), algorithm (2), labels (3),
        ' original TTL (4-7), expiration and inception, then key tag (16-17). FromBytes moves pos
        ' past the signer's name that follows.
        Dim d = sig.Data.ToArray()
        Dim pos = 18
        DomName.FromBytes(d, pos)
        Dim b As New BABuilder
        ' Everything up to the signature, the signer's name included, is part of the signed data.
        b.Append(d, 0, pos)
        Dim owner = rrset.First().Name.ToLower()
        ' More owner labels than the RRSIG's label count means the answer came from a wildcard.
        ' For x.wild.nsec.test (4 labels) with a count of 3, the signed owner is *.wild.nsec.test.
        If owner.SegmentCount() > d(3) Then owner = DomName.Parse("*", False) & owner.GetSegments(owner.SegmentCount() - d(3), d(3))
        ' Records are signed in canonical RDATA order. Each is written as owner, type, class IN
        ' (1), the RRSIG's original TTL rather than the served one, RDATA length and RDATA.
        For Each rd In rrset.Select(Function(r) r.RData).OrderBy(Function(x) x, Comparer(Of Byte()).Create(Function(x, y) x.CompareDataTo(y)))
            b.AppendDomName(owner)
            b.AppendNum(CUShort(sig.TypeCovered))
            b.AppendNum(1US)
            b.AppendNum(CInt(d.GetUInt32(4)))
            b.AppendNum(CUShort(rd.Length))
            b.Append(rd)
        Next
        Return b.ToBytes()
    End Function

    ''' <summary>The signature checked with .NET's RSA or DSA and the served key its tag and algorithm name.</summary>
    Private Shared Function Verify(ByVal sig As RRSIGrec, ByVal data As Byte(), ByVal keys As IEnumerable(Of DNSKEYrec)) As Boolean
        ' The key tag at bytes 16-17 and the algorithm at byte 2 pick the candidate keys. DNSKEY
        ' RDATA holds the algorithm at byte 3, after two flag bytes and the protocol byte, and the
        ' public key from byte 4 on.
        Dim d = sig.Data.ToArray()
        Dim pos = 18
        DomName.FromBytes(d, pos)
        Dim signature = d.SubBuf(pos)
        For Each k In keys.Where(Function(x) DnsSec.CalcKeyTag(x.Data.ToArray()) = d.GetUInt16(16) AndAlso x.Data(3) = d(2))
            Dim pk = k.Data.ToArray().SubBuf(4)
            If d(2) = 3 OrElse d(2) = 6 Then
                ' A DSA key is T, then Q of 20 bytes, then P, G and Y of 64 + 8T bytes each; a
                ' 1024-bit key has T = 8 and 128-byte parts. The signature is T followed by R and
                ' S, 41 bytes in all, and T is dropped before the SHA-1 hash is checked.
                Dim len = 64 + 8 * pk(0)
                Using dsa As New DSACryptoServiceProvider
                    dsa.ImportParameters(New DSAParameters With {.Q = pk.SubBuf(1, 20), .P = pk.SubBuf(21, len), .G = pk.SubBuf(21 + len, len), .Y = pk.SubBuf(21 + 2 * len, len)})
                    If signature.Length = 41 AndAlso dsa.VerifySignature(SHA1.Create().ComputeHash(data), signature.SubBuf(1)) Then Return True
                End Using
            Else
                Using rsa As New RSACryptoServiceProvider
                    ' The RSA key is read as a one-byte exponent length, the exponent, then the
                    ' modulus. Algorithm 8 uses SHA-256, 10 uses SHA-512, and the others tested (5
                    ' and 7) use SHA-1.
                    rsa.ImportParameters(New RSAParameters With {.Exponent = pk.SubBuf(1, pk(0)), .Modulus = pk.SubBuf(1 + pk(0))})
                    If rsa.VerifyData(data, If(d(2) = 8, "SHA256", If(d(2) = 10, "SHA512", "SHA1")), signature) Then Return True
                End Using
            End If
        Next
        Return False
    End Function

    ''' <summary>Checks every signature of the section against its set; the number of signed sets.</summary>
    Private Shared Function VerifySection(ByVal msg As DnsMessage2, ByVal section As Integer, ByVal keys As List(Of DNSKEYrec)) As Integer
        ' For each RRSIG, the covered set is every record in the section with the same owner and
        ' the covered type. That set must exist and verify, and the number of RRSIGs is returned.
        Dim recs = Wire(msg, section)
        Dim sigs = recs.Where(Function(r) r.Type = DNSRecType.RRSIG).ToList()
        For Each s In sigs
            Dim sig = DirectCast(s.Record, RRSIGrec)
            Dim rrset = recs.Where(Function(r) r.Type = sig.TypeCovered AndAlso r.Name = s.Name).ToList()
            Assert.NotEmpty(rrset)
            Assert.True(Verify(sig, SignedData(sig, rrset), keys), "signature of " & s.Name.ToString(False) & " " & ModuleDNSRecTypes.Name(sig.TypeCovered))
        Next
        Return sigs.Count
    End Function

    ''' <summary>
    ''' Algorithms 7 and 6 are the NSEC3 variants of RSA/SHA-1 and DSA, so those zones are signed
    ''' with NSEC3.
    ''' </summary>
    <Theory>
    <InlineData(8)>
    <InlineData(10)>
    <InlineData(5)>
    <InlineData(7)>
    <InlineData(3)>
    <InlineData(6)>
    Public Sub SignedZoneAnswersWithSignaturesThatVerify(ByVal algorithm As Byte)
        Dim alg = CType(algorithm, DnssecUtil.DnssecAlgorithm)
        Dim name = "alg" & CInt(alg) & ".test"
        SignedZone(name, alg, alg = DnssecUtil.DnssecAlgorithm.RSA_NSEC3 OrElse alg = DnssecUtil.DnssecAlgorithm.DSA_NSEC3)
        Dim keys = ServedKeys(name)
        ' The flags of the two served keys are 256 (ZSK) and 257 (KSK, which carries the
        ' secure-entry-point bit).
        Assert.Equal({256, 257}, keys.Select(Function(k) CInt(k.Data(0)) << 8 Or k.Data(1)).OrderBy(Function(f) f).ToArray())
        ' The DNSKEY answer carries exactly one RRSIG, and it verifies.
        Assert.Equal(1, VerifySection(Ask(name, DNSRecType.DNSKEY), 1, keys))
        For Each q In {("www." & name, DNSRecType.A), ("www." & name, DNSRecType.AAAA), (name, DNSRecType.MX), (name, DNSRecType.NS), ("_sip._tcp." & name, DNSRecType.SRV)}
            Dim msg = Ask(q.Item1, q.Item2)
            ' Each answer carries one RRSIG, over the asked type, and it verifies.
            Assert.Equal(1, VerifySection(msg, 1, keys))
            Assert.Contains(q.Item2, Wire(msg, 1).Select(Function(r) r.Type))
        Next
    End Sub

    <Fact>
    Public Sub DoBitDecidesWhetherSignaturesAndDenialsAreSent()
        SignedZone("do.test", DnssecUtil.DnssecAlgorithm.RSASHA256)
        ' Without DO, whether over TCP with EDNS0 or over UDP without it, the answer holds the A
        ' record alone, and a missing name's authority section holds only the SOA.
        Assert.Equal({DNSRecType.A}, Wire(Ask("www.do.test", DNSRecType.A, False), 1).Select(Function(r) r.Type).ToArray())
        Assert.Equal({DNSRecType.A}, Wire(ServerFixture.ParseReply(Server.AskUdp(ServerFixture.BuildQuery("www.do.test", DNSRecType.A))), 1).Select(Function(r) r.Type).ToArray())
        Assert.Equal({DNSRecType.SOA}, Wire(Ask("none.do.test", DNSRecType.A, False), 2).Select(Function(r) r.Type).ToArray())
        ' With DO, the A set comes with its RRSIG.
        Assert.Equal({DNSRecType.A, DNSRecType.RRSIG}, Wire(Ask("www.do.test", DNSRecType.A), 1).Select(Function(r) r.Type).ToArray())
        ' Asked for by type, signatures come without the DO bit too.
        Assert.Equal({DNSRecType.A, DNSRecType.AAAA, DNSRecType.NSEC},
                     Wire(Ask("www.do.test", DNSRecType.RRSIG, False), 1).Select(Function(r) DirectCast(r.Record, RRSIGrec).TypeCovered).OrderBy(Function(x) x).ToArray())
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub DenialsCarryTheRecordsThatProveThem(ByVal nsec3 As Boolean)
        Dim name = If(nsec3, "nsec3.test", "nsec.test")
        Dim z = SignedZone(name, DnssecUtil.DnssecAlgorithm.RSASHA256, nsec3)
        Dim keys = ServedKeys(name)
        Dim t = If(nsec3, DNSRecType.NSEC3, DNSRecType.NSEC)
        ' Which names the denial records of a reply match or cover, by what they prove.
        Dim proves = Function(msg As DnsMessage2, n As String) As String
                         ' An empty n stands for the zone apex; otherwise n is put in front of the
                         ' zone name.
                         Dim target = If(n = "", z.Name, DomName.Parse(n & "." & name, False))
                         ' For NSEC3 the name is compared in hashed form: the base32hex of its
                         ' hash as one label in front of the zone name.
                         Dim hashed = If(nsec3, DomName.Parse(NSEC3rec.ToBase32Hex(New IWireWritable(Nsec3Hash(target, z))), False) & z.Name, target)
                         For Each r In Wire(msg, 2).Where(Function(x) x.Type = t)
                             Dim nextName = If(nsec3, DomName.Parse(NSEC3rec.ToBase32Hex(DirectCast(r.Record, NSEC3rec).NextHashedOwner), False) & z.Name,
                                               DomName.FromBytes(r.RData, 0))
                             ' An equal owner is a match. For NSEC3 the type list is appended, so
                             ' an empty non-terminal gives "match " with a trailing space.
                             If r.Name = hashed Then Return "match" & If(nsec3, " " & DirectCast(r.Record, NSEC3rec).Types.ToText(), "")
                             ' A record covers the name when the name lies strictly between the
                             ' record's owner and its next name in canonical order.
                             Dim afterOwner = DomName.CompareCanonical(r.Name, hashed) < 0
                             Dim beforeNext = DomName.CompareCanonical(hashed, nextName) < 0
                             ' The last record of the chain covers what follows it and what precedes the first.
                             If If(DomName.CompareCanonical(r.Name, nextName) < 0, afterOwner AndAlso beforeNext, afterOwner OrElse beforeNext) Then Return "cover"
                         Next
                         Return "none"
                     End Function
        Dim nx = Ask("a.b.nope." & name, DNSRecType.A)
        Assert.Equal(DnsConstants.DnsResponseCode.NameError, nx.ResponseCode)
        ' NSEC: the name and the wildcard are covered; NSEC3: the closest encloser matches, the next
        ' closer name and the wildcard are covered.
        If nsec3 Then
            Assert.StartsWith("match", proves(nx, ""))
            Assert.Equal("cover", proves(nx, "nope"))
        Else
            Assert.Equal("cover", proves(nx, "a.b.nope"))
        End If
        ' Both kinds of denial prove that no wildcard exists at the apex.
        Assert.Equal("cover", proves(nx, "*"))
        Dim noData = Ask("www." & name, DNSRecType.MX)
        ' www exists but has no MX, so its own record matches and lists the types that are
        ' present.
        Assert.StartsWith("match", proves(noData, "www"))
        Dim ent = Ask("_tcp." & name, DNSRecType.A)
        ' NSEC3: an empty non-terminal has its own record, listing no types (RFC 5155 7.1).
        Assert.Equal(If(nsec3, "match ", "cover"), proves(ent, "_tcp"))
        ' A wildcard answer still carries a denial covering x.wild, proving that no closer name
        ' exists than the wildcard.
        Dim wild = Ask("x.wild." & name, DNSRecType.TXT)
        Assert.Equal(DNSRecType.TXT, Wire(wild, 1).First().Type)
        Assert.Equal("cover", proves(wild, "x.wild"))
        Dim wildNoData = Ask("x.wild." & name, DNSRecType.A)
        ' Asked for a type the wildcard lacks, the reply's denial matches *.wild itself.
        Assert.StartsWith("match", proves(wildNoData, "*.wild"))
        Dim referral = Ask("x.sub." & name, DNSRecType.A)
        ' A delegation without DS: its NS set is not signed, so NSEC3 lists NS alone.
        Assert.Equal(If(nsec3, "match NS", "match"), proves(referral, "sub"))
        ' Every denial reply's authority section holds at least one signature that verifies
        ' against the served keys.
        For Each msg In {nx, noData, ent, wild, wildNoData, referral}
            Assert.True(VerifySection(msg, 2, keys) >= 1)
        Next
        ' The wildcard answer's TXT signature verifies only with the * owner that SignedData
        ' rebuilds.
        Assert.Equal(1, VerifySection(wild, 1, keys))
    End Sub

    ''' <summary>The NSEC3 hash of a name (RFC 5155 5) with the zone's salt and iterations.</summary>
    Private Shared Function Nsec3Hash(ByVal name As DomName, ByVal z As ManagedZone) As Byte()
        ' Single requires exactly one NSEC3PARAM record in the signed zone.
        Dim param = z.ZoneData.OfType(Of NSEC3PARAMrec)().Single()
        Dim salt = param.Salt.ToArray()
        Dim hash = name.ToLower().GetBytes()
        ' 0 To Iterations runs Iterations + 1 SHA-1 rounds: the first over the lower-cased wire
        ' name with the salt appended, each later one over the previous hash and the salt. With 3
        ' iterations that makes four rounds.
        For i = 0 To param.Iterations
            hash = SHA1.Create().ComputeHash(hash.Concat(salt))
        Next
        Return hash
    End Function

    <Fact>
    Public Sub KeyTagAndDsFollowTheStandardExample()
        ' RFC 4034 5.4: the key of dskey.example.com, tag 60485, and its DS.
        Dim parsed = RecordTools.ParseZoneText("dskey 86400 IN DNSKEY 256 3 5 ( AQOeiiR0GOMYkDshWoSKz9XzfwJr1AYtsmx3TGkJaNXVbfi/" & vbLf &
            " 2pHm822aJ5iI9BMzNXxeYCmZDRD99WYwYqUSdjMmmAphXdvx egXd/M5+X7OrzKBaMbCVdFLUUh6DhweJBjEVv5f2wwjM9Xzc" & vbLf &
            " nOf+EPbtG9DMBmADjFDc2w/rljwvFw== ) ; key id = 60485", DomName.Parse("example.com", False), False)
        Dim key = DirectCast(parsed.Records.Single(), DNSKEYrec)
        ' ComputeKeyTag must give the tag the example names, and CreateDs with SHA-1 must give the
        ' example's digest.
        Assert.Equal(60485, CInt(DnssecUtil.ComputeKeyTag(key.Data)))
        Assert.Equal("60485 5 1 2BB183AF5F22588179A53B0A98631FAD1A292118",
                     DnssecUtil.CreateDs(key.Name, 86400, key.Data, DnsSec.DsDigest.SHA1).ToMasterFileData())
        ' A zone's DS records: SHA-1 and SHA-256 of its key signing key, as the served KSK gives them.
        Dim z = SignedZone("ds.test", DnssecUtil.DnssecAlgorithm.RSASHA256)
        ' The KSK is the served key with the secure-entry-point flag.
        Dim ksk = ServedKeys("ds.test").Single(Function(k) k.IsSecureEntryPoint)
        Dim ds = z.GetDsRecords().Select(Function(r) r.ToMasterFileData()).ToArray()
        ' The digest types come in order: 1 (SHA-1) first, then 2 (SHA-256).
        Assert.Equal({1, 2}, ds.Select(Function(s) CInt(s.Split(" "c)(2))).ToArray())
        ' Each DS begins with the KSK's tag and algorithm 8.
        Assert.All(ds, Sub(s) Assert.StartsWith(DnsSec.CalcKeyTag(ksk.Data.ToArray()) & " 8 ", s))
        ' The SHA-256 digest covers the owner's wire name followed by the DNSKEY RDATA.
        ' BitConverter gives upper-case hex with dashes, and the dashes are removed before
        ' comparing.
        Assert.EndsWith(BitConverter.ToString(SHA256.Create().ComputeHash(z.Name.GetBytes().Concat(ksk.Data.ToArray()))).Replace("-", ""), ds(1))
    End Sub

    <Fact>
    Public Sub ZoneIsSignedByTheJobAndAgainAfterAChange()
        Dim z = AddZone("auto.test")
        z.CreateDnsSecKey(DnssecUtil.DnsKey.KeyRole.KSK, DnssecUtil.DnssecAlgorithm.RSASHA256, 1024)
        Dim zsk = z.CreateDnsSecKey(DnssecUtil.DnsKey.KeyRole.ZSK, DnssecUtil.DnssecAlgorithm.RSASHA256, 1024)
        z.ZoneSettings.AutoSign = True
        ' Setting AutoSign alone signs nothing; signatures appear only once the job runs.
        Assert.Empty(z.ZoneData.OfType(Of RRSIGrec)())
        z.RunSigningJob()
        Dim serial = z.ZoneData.GetSerial()
        Assert.NotEmpty(z.ZoneData.OfType(Of RRSIGrec)())
        ' Not due again: nothing changes.
        z.RunSigningJob()
        Assert.Equal(serial, z.ZoneData.GetSerial())
        ' Adding a record to the signed zone re-signs it: the new A set verifies, and an NSEC
        ' owned by the new name appears.
        Assert.True(z.AddRecordAsync(New ARecord(DomName.Parse("new.auto.test", False), 600, SdnsIP.Parse("192.0.2.7")), "test").Result.IsNull())
        Dim keys = ServedKeys("auto.test")
        Assert.Equal(1, VerifySection(Ask("new.auto.test", DNSRecType.A), 1, keys))
        Assert.Contains(Wire(Ask("new.auto.test", DNSRecType.MX), 2), Function(r) r.Type = DNSRecType.NSEC AndAlso r.Name = DomName.Parse("new.auto.test", False))
        ' With GenZSK, a ZSK GenZSKDays old gives way to a new one, and stays published unused.
        z.ZoneSettings.GenZSK = True
        ' Backdating Created by GenZSKDays + 1 days makes the ZSK due for replacement.
        zsk.Created = DateTime.UtcNow.AddDays(-z.ZoneSettings.GenZSKDays - 1)
        z.RunSigningJob()
        ' The job adds a third key, and the old ZSK is marked NoSign with a delete date still
        ' ahead.
        Assert.Equal(3, z.DnsSecKeys.Count)
        Assert.True(zsk.NoSign AndAlso zsk.DeleteDate > DateTime.UtcNow)
        ' The new key is taken as the last entry of DnsSecKeys; bytes 16-17 of every RRSIG over
        ' www's A set must hold its tag.
        Dim newZsk = z.DnsSecKeys.Last()
        Dim sigs = Wire(Ask("www.auto.test", DNSRecType.A), 1).Select(Function(r) r.Record).OfType(Of RRSIGrec)().ToList()
        Assert.Equal({CInt(newZsk.KeyTag)}, sigs.Select(Function(s) CInt(s.Data.ToArray().GetUInt16(16))).ToArray())
        ' All three keys are still served while the old one waits for its delete date.
        Assert.Equal(3, ServedKeys("auto.test").Count)
        ' Past its delete date the old key goes.
        zsk.DeleteDate = DateTime.UtcNow.AddDays(-1)
        z.RunSigningJob()
        Assert.Equal(2, ServedKeys("auto.test").Count)
        ' The keys are kept in the zone's row.
        Dim saved As String = Nothing
        ' The zone's row keeps the keys as JSON in its dnsseckeys column, and KeysFromJson reads
        ' back two.
        Database.Read("SELECT dnsseckeys FROM zone WHERE id=@p1", {z.DBIndex}, Sub(rd) saved = CStr(rd(0)))
        Assert.Equal(2, ManagedZone.KeysFromJson(saved).Count)
    End Sub

    <Fact>
    Public Sub KeyFileDirectiveCreatesKeysAndSignsTheZone()
        Dim file = IO.Path.Combine(Server.DataDir, "ZoneFiles", "file.test.keys")
        ' The directive sits on a line starting with ;. Loading the zone creates the named key
        ' file in ZoneFiles, serves two keys, and signs the zone.
        Dim z = AddZone("file.test", ";$DNSSECKeyFile file.test.keys" & vbLf & Zone)
        Assert.True(IO.File.Exists(file))
        Dim keys = ServedKeys("file.test")
        Assert.Equal(2, keys.Count)
        Assert.Equal(1, VerifySection(Ask("www.file.test", DNSRecType.A), 1, keys))
        ' Loaded again with a new record: the same keys sign the changed zone.
        Dim serial = z.ZoneData.GetSerial()
        ' Loading again with one more record raises the serial, reuses the same keys from the
        ' file, and signs the new record.
        Assert.True(ZoneApi.UpsertZoneAsync(z.Name, ";$DNSSECKeyFile file.test.keys" & vbLf & Zone & "ftp IN A 192.0.2.21" & vbLf, Nothing, -1).Result)
        Assert.True(z.ZoneData.GetSerial() > serial)
        Assert.Equal(keys.Select(Function(k) k.ToMasterFileData()), ServedKeys("file.test").Select(Function(k) k.ToMasterFileData()))
        Assert.Equal(1, VerifySection(Ask("ftp.file.test", DNSRecType.A), 1, keys))
        Assert.Equal(2, ManagedZone.KeysFromJson(IO.File.ReadAllText(file)).Count)
        ' A key file that does not read leaves the zone loaded, unsigned.
        IO.File.WriteAllText(file, "not keys")
        Assert.True(ZoneApi.UpsertZoneAsync(z.Name, ";$DNSSECKeyFile file.test.keys" & vbLf & Zone, Nothing, -1).Result)
        Assert.Empty(z.ZoneData.OfType(Of RRSIGrec)())
        Assert.Equal(DnsConstants.DnsResponseCode.NameError, Ask("ftp.file.test", DNSRecType.A).ResponseCode)
    End Sub

    <Fact>
    Public Sub DnssecRecordsReadBackFromTheirPresentationForm()
        Dim z = SignedZone("text.test", DnssecUtil.DnssecAlgorithm.RSASHA256, True)
        ' The zone's own records and its DS records are each turned into a master-file line, kept
        ' beside their RDATA for comparison.
        Dim signedRecs = z.ZoneData.Select(Function(r) (Line:=r.ToMasterFileLine(z.Name), Type:=r.RecType, Data:=r.GetDataBytes())).
            Concat(z.GetDsRecords().Select(Function(r) (Line:=r.ToMasterFileLine(z.Name), Type:=r.RecType, Data:=r.GetDataBytes()))).ToList()
        Dim types = {DNSRecType.DNSKEY, DNSRecType.RRSIG, DNSRecType.NSEC3, DNSRecType.NSEC3PARAM, DNSRecType.DS}
        ' The signed NSEC3 zone must yield each of these DNSSEC types at least once.
        Assert.All(types, Sub(t) Assert.Contains(t, signedRecs.Select(Function(r) r.Type)))
        For Each r In signedRecs.Where(Function(x) types.Contains(x.Type))
            ' Each line must use the type's own presentation form, not the generic \# form, and
            ' must parse back without errors to the same RDATA.
            Assert.DoesNotContain("\#", r.Line)
            Dim back = RecordTools.ParseZoneText(r.Line, z.Name, False)
            Assert.Empty(back.Errors)
            Assert.Equal(r.Data, back.Records.Single().GetDataBytes())
        Next
        ' Of four hand-written lines, an NSEC with a TYPE1234 entry and a DS in generic \# form
        ' parse. An NSEC with an unknown type name and an RRSIG with unreadable signature text
        ' each give an error and no record.
        Dim nsec = RecordTools.ParseZoneText("a IN NSEC b.text.test. A MX RRSIG NSEC TYPE1234" & vbLf & "c IN DS \# 5 0001080201" & vbLf &
                                             "d IN NSEC b A NOTATYPE" & vbLf & "e IN RRSIG A 8 2 300 20300101000000 20200101000000 1 text.test. !!", z.Name, False)
        ' The generic DS data reads as key tag 1, algorithm 8, digest type 2, and a one-byte
        ' digest 01.
        Assert.Equal({"b.text.test A MX RRSIG NSEC TYPE1234", "1 8 2 01"}, nsec.Records.Select(Function(r) r.ToDisplayString(False)).ToArray())
        Assert.Equal(2, nsec.Errors.Count)
    End Sub

    <Fact>
    Public Sub SigningIsRefusedWhereTheSignerCannot()
        Dim z = AddZone("refused.test")
        ' With no keys, the refusal names the missing ZSK; the error text is in Id.
        Assert.StartsWith("Keys do not include any ZSK", z.SignZone().Id)
        z.CreateDnsSecKey(DnssecUtil.DnsKey.KeyRole.KSK, DnssecUtil.DnssecAlgorithm.RSA_NSEC3, 1024)
        z.CreateDnsSecKey(DnssecUtil.DnsKey.KeyRole.ZSK, DnssecUtil.DnssecAlgorithm.RSA_NSEC3, 1024)
        ' Keys of an NSEC3-only algorithm are refused while the zone uses NSEC.
        Assert.Contains("NSEC3", z.SignZone().Id)
        z.ZoneSettings.NSEC3 = True
        Assert.True(z.AddRecordAsync(New RecordEntry(DomName.Parse("alias.refused.test", False), 600, DomName.Parse("www.refused.test", False)), "test").Result.IsNull())
        ' Even with NSEC3 on, the record added here stops signing, and the error names ALIAS; no
        ' RRSIG is left in the zone.
        Assert.Contains("ALIAS", z.SignZone().Id)
        Assert.Empty(z.ZoneData.OfType(Of RRSIGrec)())
    End Sub

End Class
