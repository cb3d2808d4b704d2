' Signs a DNS zone for DNSSEC and packs zone-transfer records into response messages. ZoneSigner
' works in two calls: RunPreflight checks the keys and loads the input into per-name nodes of
' per-type record sets, and SignZone, which throws unless that succeeded, then prunes below
' delegations, adds DNSKEY records and an NSEC or NSEC3 chain, and signs each set. The nodes
' dictionary is the shared state: everything added through AddRecord, including the generated
' chain, is later emitted and signed. ZoneTransferWriter fills successive response messages,
' optionally TSIG-signed, and returns them as raw packets.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Security.Cryptography
Imports WelviLix.SimpleDNS

Public NotInheritable Class ZoneSigner
    Friend Origin As DomName 'zone
    Friend Keys As List(Of DnssecUtil.DnsKey)
    Friend UseNsec3 As Boolean
    ''' <summary>
    ''' Number of extra hash rounds. It is written into records through CByte, so it must stay
    ''' within 0 to 255.
    ''' </summary>
    Friend Nsec3Iterations As Integer
    ''' <summary>
    ''' Number of random salt bytes, drawn anew each time the NSEC3 chain is built.
    ''' </summary>
    Friend SaltLength As Integer
    ''' <summary>
    ''' In the shown code this only decides whether the SOA is replaced by a copy carrying the next
    ''' date serial or kept as read.
    ''' </summary>
    Friend CopyDnskeyRecords As Boolean = True
    ''' <summary>
    ''' KSK and Simple keys both use this lifetime for their signatures; ZSK signatures use
    ''' ZskValidityDays.
    ''' </summary>
    Friend KskValidityDays As Integer
    Friend ZskValidityDays As Integer

    Private nodes As New Dictionary(Of DomName, NameNode) 'all records
    Private sortedNodes As List(Of NameNode) 'all records, sorted by name in reverse order (so parents come before children)
    Private soa As SoaRecord 'SOA record
    Private preflightOk As Boolean = False 'true if Preflight was successful
    Private noKsk As Boolean = True 'no signing KSK or Simple keys
    Private results As New List(Of DnsRecord)
    ''' <summary>
    ''' Existing RRSIGs over the apex DNSKEY set, kept and re-emitted when no key here can sign
    ''' DNSKEYs.
    ''' </summary>
    Private keySigs As New List(Of RRSIGrec)

    ''' <summary>
    ''' Returns an empty value on success or a message that explains the first problem found. It
    ''' must precede SignZone, because it fills nodes and soa, which SignZone relies on.
    ''' </summary>
    Friend Function RunPreflight(ByVal records As IEnumerable(Of DnsRecord)) As TextValue
        Dim soaRec As SoaRecord
        Dim hasZsk As Boolean = False
        noKsk = True
        ' A signing ZSK or Simple key is required. A signing KSK or Simple key clears noKsk.
        ' NSEC3-only algorithms need UseNsec3.
        For Each key As DnssecUtil.DnsKey In Keys
            If key.Role = DnssecUtil.DnsKey.KeyRole.ZSK OrElse key.Role = DnssecUtil.DnsKey.KeyRole.Simple Then
                If Not key.NoSign Then hasZsk = True
            End If
            If key.Role = DnssecUtil.DnsKey.KeyRole.KSK OrElse key.Role = DnssecUtil.DnsKey.KeyRole.Simple Then
                If Not key.NoSign Then noKsk = False
            End If
            If (key.Algorithm = DnssecUtil.DnssecAlgorithm.DSA_NSEC3 Or key.Algorithm = DnssecUtil.DnssecAlgorithm.RSA_NSEC3) AndAlso Not UseNsec3 Then
                Return TextValue.FromText("One or more keys use the DSA/NSEC3 or RSA/NSEC3 algorithm, but zone is not configured to use NSEC3 when signing (see Zone Properties dialog / DNSSEC tab).")
            End If
        Next
        If Not hasZsk Then
            Return TextValue.FromText("Keys do not include any ZSK or Simple keys (or they have the DNSKEY-only option set).")
        End If
        Dim foundSep As Boolean = False
        For Each record As DnsRecord In records
            Select Case record.RecType
                ' Input DNSKEYs are kept only when this run cannot produce its own. With a signing
                ' KSK they are dropped and regenerated from Keys.
                Case DNSRecType.DNSKEY
                    If noKsk Then
                        If CType(record, DNSKEYrec).IsSecureEntryPoint AndAlso record.Name = Origin Then foundSep = True
                        AddRecord(record)
                    End If
                Case DNSRecType.RRSIG
                    If noKsk Then
                        Dim sig As RRSIGrec = CType(record, RRSIGrec)
                        ' Only apex DNSKEY signatures are reused. A single expired one rejects the
                        ' zone, since it cannot be re-signed without a KSK.
                        If sig.TypeCovered = DNSRecType.DNSKEY AndAlso record.Name = Origin Then
                            If sig.Expiration < Date.UtcNow Then
                                Return TextValue.FromText("Keys do not include any KSK or Simple keys (or they have the DNSKEY-only option set), and one or more of the existing signature records (RRSIG) that cover the DNSKEY-records have expired.")
                            Else
                                keySigs.Add(CType(record, RRSIGrec))
                            End If
                        End If
                    End If
                Case DNSRecType.SOA
                    If CopyDnskeyRecords Then
                        soaRec = CType(record, SoaRecord)
                        soa = New SoaRecord(soaRec.Name, soaRec.TTL, soaRec.PrimaryServer, soaRec.ResponsiblePerson, soaRec.Serial.NextDateSerial, soaRec.Refresh, soaRec.Retry, soaRec.Expire, soaRec.MinimumTtl, soaRec.Comment)
                        soaRec = Nothing
                    Else
                        soa = CType(record, SoaRecord)
                    End If
                    AddRecord(soa)
                Case DNSRecType.ALIAS
                    Return TextValue.FromText("Zone contains one or more ALIAS records (DNSSEC signing does not work with ALIAS records).")
                ' Existing denial records are dropped because a fresh chain is always generated.
                Case DNSRecType.NSEC, DNSRecType.NSEC3, DNSRecType.NSEC3PARAM
                Case Else
                    AddRecord(record)
            End Select
        Next
        If soa Is Nothing Then Return TextValue.FromText("Zone has no SOA-record")
        ' Without a signing KSK, the zone needs a SEP-flagged DNSKEY from the input for its reused
        ' key signatures to anchor.
        If noKsk AndAlso Not foundSep Then Return TextValue.FromText("Keys do not include any KSK or Simple keys (or they all have the DNSKEY-only option set), and there are no existing DNSKEY-records with the Secure Entry Point (SEP) flag set.")
        preflightOk = True
        Return TextValue.GetEmpty()
    End Function

    ''' <summary>
    ''' Returns every output record: unsigned glue and delegated data, the signed sets, their RRSIGs
    ''' and, without a KSK, the reused key signatures.
    ''' </summary>
    Friend Function SignZone() As List(Of DnsRecord)
        If Not preflightOk Then Throw New Exception("Preflight not OK")
        Dim key As DnssecUtil.DnsKey
        Dim i As Integer
        Dim j As Integer
        Dim sigHeader As IWireWritable
        Dim rrSet As BABuilder

        'sort by name (reversed) & split
        Dim sorted As New SortedDictionary(Of DomName, NameNode)
        For Each node As NameNode In nodes.Values
            ' Keying on reversed segments makes the apex sort first and puts each name directly
            ' before its descendants, so a delegated subtree is one contiguous run.
            sorted.Add(node.Name.ReverseSegments, node)
        Next
        sortedNodes = New List(Of NameNode)(sorted.Values)

        'go thru delegations - pass on other records unsigned
        Dim delegation As NameNode
        ' Starts at 1 to skip the apex, which is listed first in this order and also holds NS
        ' records but is not a delegation.
        i = 1
        Do While i < sortedNodes.Count
            delegation = sortedNodes(i)
            ' At a delegation point only NS and DS stay in the node. Other sets are emitted
            ' unsigned and leave the chain.
            If delegation.RecordSets.ContainsKey(DNSRecType.NS) Then
                'in zone delegation - only NS & DS records are kept
                For j = delegation.RecordSets.Count - 1 To 0 Step -1
                    Select Case delegation.RecordSets.Keys(j)
                        Case DNSRecType.NS, DNSRecType.DS
                        Case Else
                            results.AddRange(delegation.RecordSets.Values(j).Records)
                            delegation.RecordSets.RemoveAt(j)
                    End Select
                Next
                'remove down chain
                Do While i + 1 < sortedNodes.Count AndAlso sortedNodes(i + 1).Name.EndsWith(delegation.Name)
                    For Each child As RecordSet In sortedNodes(i + 1).RecordSets.Values
                        results.AddRange(child.Records)
                    Next
                    nodes.Remove(sortedNodes(i + 1).Name)
                    sortedNodes.RemoveAt(i + 1)
                Loop
            End If
            delegation = Nothing
            i += 1
        Loop

        'add DNSKEY records
        If Not noKsk Then
            For j = 0 To Keys.Count - 1
                key = Keys(j)
                ' The apex node already exists from the SOA, so these records join the same
                ' NameNode object held in sortedNodes and show up in the NSEC type bitmap.
                AddRecord(New DNSKEYrec(Origin, soa.MinimumTtl, key.ToRecordData, "Key: " & key.Id & " / Tag: " & CStr(key.KeyTag)))
            Next
        End If

        If UseNsec3 Then
            'NSEC3
            AddNsec3Chain()
        Else
            'NSEC
            AddNsecChain()
        End If

        Dim signTime As DateTime = Date.UtcNow
        For Each node As NameNode In nodes.Values
            For Each rs As RecordSet In node.RecordSets.Values
                results.AddRange(rs.Records)
                ' NS sets are signed only at the apex. The NS sets left at delegation points are
                ' emitted without an RRSIG.
                If rs.RecType <> DNSRecType.NS OrElse node.Name.Length <= Origin.Length Then
                    rrSet = Nothing
                    For j = 0 To Keys.Count - 1
                        key = Keys(j)
                        If Not key.NoSign Then
                            ' KSK signs only DNSKEY, ZSK signs everything except DNSKEY, and
                            ' Simple keys sign every set.
                            If key.Role = DnssecUtil.DnsKey.KeyRole.KSK Then
                                'KSK signs DNSKEY records only
                                If rs.RecType <> DNSRecType.DNSKEY Then Continue For
                            ElseIf key.Role = DnssecUtil.DnsKey.KeyRole.ZSK AndAlso rs.RecType = DNSRecType.DNSKEY Then
                                Continue For
                            End If
                            If rrSet Is Nothing Then rrSet = rs.BuildRrSet
                            ' The labels field leaves out a leading wildcard label, so
                            ' "*.a.example.com" under a 3-segment count gives 3 rather than 4.
                            ' Inception is backdated one hour from signTime.
                            sigHeader = RRSIGrec.CreateHeader(rs.RecType, key.Algorithm, CByte(If(rs.Owner.IsWildcard, rs.Owner.SegmentCount - 1, rs.Owner.SegmentCount)), rs.Records(0).TTL, signTime.AddDays(If(key.Role = DnssecUtil.DnsKey.KeyRole.ZSK, ZskValidityDays, KskValidityDays)), signTime.AddHours(-1), key.KeyTag, Origin)
                            ' The signed data is the RRSIG header followed directly by the
                            ' canonical RRset wire form.
                            Dim data(sigHeader.Length + rrSet.Length - 1) As Byte
                            sigHeader.WriteTo(data, 0)
                            rrSet.CopyTo(data, sigHeader.Length)
                            results.Add(New RRSIGrec(rs.Owner, rs.Records(0).TTL, sigHeader, New IWireWritable(key.SignData(data)), "Key: " & key.Id))
                        End If
                    Next
                End If
            Next
        Next
        If noKsk Then
            For Each sig As RRSIGrec In keySigs
                results.Add(sig)
            Next
        End If
        Return results
    End Function

    ''' <summary>
    ''' Reads sortedNodes, so it must only run inside SignZone after the delegation pass. Each name
    ''' links to the next name in order, and the last one wraps to the first.
    ''' </summary>
    Public Sub AddNsecChain()
        Dim ttl As Integer = soa.MinimumTtl
        For i As Integer = 0 To sortedNodes.Count - 1
            With sortedNodes(i)
                AddRecord(New NSECrec(.Name, ttl, sortedNodes(If(i < sortedNodes.Count - 1, i + 1, 0)).Name, TypeBitmap.Combine(DNSRecType.RRSIG, DNSRecType.NSEC, .RecordSets.Keys), ""))
            End With
        Next
    End Sub

    ''' <summary>
    ''' Hashes every name, then every empty non-terminal between a name and the origin. If any two
    ''' hashes collide, the whole chain is rebuilt with a new salt.
    ''' </summary>
    Public Sub AddNsec3Chain()
        Dim rng As RandomNumberGenerator = RandomNumberGenerator.Create()
        Dim salt(SaltLength - 1) As Byte
        Dim ttl As Integer = soa.MinimumTtl
        Dim originSegments As Integer = Origin.SegmentCount
        Dim i As Integer
        Dim nsec3 As NSEC3rec
        Dim name As DomName
        Dim byName As Dictionary(Of DomName, NSEC3rec)
        Dim byHash As SortedDictionary(Of DomName, NSEC3rec)
        Do
            'gen all NSEC3 records - new salt on hash collision
            rng.GetBytes(salt)
            byName = New Dictionary(Of DomName, NSEC3rec)
            byHash = New SortedDictionary(Of DomName, NSEC3rec)
            For Each node As NameNode In nodes.Values
                nsec3 = CreateNsec3Record(node.Name, ttl, New IWireWritable(salt), node.RecordSets.Keys)
                ' Continue Do restarts the outer loop, which draws a fresh salt and discards the
                ' partial dictionaries.
                If byHash.ContainsKey(nsec3.Name) Then Continue Do
                byHash.Add(nsec3.Name, nsec3)
                byName.Add(node.Name, nsec3)
            Next
            For Each node As NameNode In nodes.Values
                name = node.Name
                ' Visits each ancestor strictly between the name and the origin. For
                ' a.b.example.com under a 2-segment origin this runs 4-2-1 = 1 time and reaches
                ' b.example.com.
                For i = 1 To node.Name.SegmentCount - originSegments - 1
                    name = name.Parent
                    If Not byName.ContainsKey(name) Then
                        nsec3 = CreateNsec3Record(name, ttl, New IWireWritable(salt), Nothing)
                        If byHash.ContainsKey(nsec3.Name) Then Continue Do
                        byHash.Add(nsec3.Name, nsec3)
                        byName.Add(name, nsec3)
                    End If
                Next
            Next
            Exit Do
        Loop
        Dim chain As New List(Of NSEC3rec)(byHash.Values)
        ' At creation each record's NextHashedOwner holds its own hash. Taking the first one
        ' before the rewrite lets the last record point back to the start.
        Dim firstHash As IWireWritable = chain(0).NextHashedOwner
        For i = 0 To chain.Count - 2
            With chain(i)
                ' Records are re-created with the following record's hash as their next owner.
                ' Hash order comes from byHash's sorted keys.
                AddRecord(New NSEC3rec(.Name, .TTL, .HashAlgorithm, .Flags, .Iterations, .Salt, chain(i + 1).NextHashedOwner, .Types, .Comment))
            End With
        Next
        With chain(chain.Count - 1)
            AddRecord(New NSEC3rec(.Name, .TTL, .HashAlgorithm, .Flags, .Iterations, .Salt, firstHash, .Types, .Comment))
        End With
        ' Records hash algorithm 1 and flags 0 at the apex, matching what CreateNsec3Record uses.
        AddRecord(New NSEC3PARAMrec(Origin, ttl, 1, 0, CByte(Nsec3Iterations), New IWireWritable(salt), ""))
    End Sub

    Private Function CreateNsec3Record(ByVal name As DomName, ByVal ttl As Integer, ByVal salt As IWireWritable, ByVal types As IEnumerable(Of DNSRecType)) As NSEC3rec
        Dim bitmap As TypeBitmap
        Dim hash As New IWireWritable(HashOwnerName(name, salt))
        ' The owner is the base32hex form of the hash used as one label under the origin.
        Dim hashedName As DomName = DomName.Parse(NSEC3rec.ToBase32Hex(hash), True) & Origin
        Dim hashAlgorithm As Byte = 1 'sha1
        Dim flags As Byte = 0 'flags
        If name = Origin Then
            bitmap = TypeBitmap.Combine(DNSRecType.RRSIG, DNSRecType.NSEC3PARAM, types)
        ElseIf types IsNot Nothing AndAlso types.Any(Function(t As DNSRecType) t <> DNSRecType.NS) Then
            bitmap = TypeBitmap.Combine(DNSRecType.RRSIG, types)
        Else
            ' An empty non-terminal has no types, and the NS set of a delegation without DS is not
            ' signed, so neither lists RRSIG (RFC 5155 7.1).
            bitmap = TypeBitmap.Combine(New DNSRecType() {}, types)
        End If
        Return New NSEC3rec(hashedName, ttl, hashAlgorithm, flags, CByte(Nsec3Iterations), salt, hash, bitmap, "For: " & name.ToString(False))
    End Function

    ''' <summary>
    ''' Runs Nsec3Iterations + 1 SHA-1 passes over (previous value &amp; salt), beginning with the
    ''' wire-form name.
    ''' </summary>
    Friend Function HashOwnerName(ByVal name As DomName, ByVal salt As IWireWritable) As Byte()
        Static hasher As New SHA1CryptoServiceProvider
        Dim hash As Byte()
        Dim buffer As Byte()
        hash = name.GetBytes
        Dim i As Integer
        For i = 0 To Nsec3Iterations
            ' The buffer is sized twice: first for the name bytes plus salt, then for the 20-byte
            ' digest plus salt. After that the digest length stays fixed.
            If i < 2 Then ReDim buffer(hash.Length + salt.Length - 1)
            hash.CopyTo(buffer, 0)
            salt.WriteTo(buffer, hash.Length)
            hash = hasher.ComputeHash(buffer)
        Next
        Return hash
    End Function

    ''' <summary>
    ''' Groups each record under its owner name and type, creating the node and set on first use, so
    ''' duplicate names merge.
    ''' </summary>
    Friend Sub AddRecord(ByVal record As DnsRecord)
        Dim node As NameNode = Nothing
        If Not nodes.TryGetValue(record.Name, node) Then
            node = New NameNode With {.Name = record.Name}
            nodes.Add(record.Name, node)
        End If
        node.AddToRecordSet(record)
    End Sub

    Friend NotInheritable Class NameNode
        Friend Name As DomName
        Friend RecordSets As New SortedList(Of DNSRecType, RecordSet)

        Friend Sub AddToRecordSet(ByVal record As DnsRecord)
            Dim recSet As RecordSet = Nothing
            If Not RecordSets.TryGetValue(record.RecType, recSet) Then
                recSet = New RecordSet With {.Owner = record.Name, .RecType = record.RecType}
                RecordSets.Add(record.RecType, recSet)
            End If
            recSet.Records.Add(record)
        End Sub
    End Class

    Friend NotInheritable Class RecordSet
        Friend Owner As DomName
        Friend RecType As DNSRecType
        Friend Records As New List(Of DnsRecord)

        ''' <summary>
        ''' Builds the canonical RRset: RDATA sorted bytewise, each record written as owner, type,
        ''' class 1, the first record's TTL and length-prefixed data.
        ''' </summary>
        Friend Function BuildRrSet() As BABuilder
            Dim rdatas As List(Of Byte())
            rdatas = New List(Of Byte())(Records.Count)
            For Each rec As DnsRecord In Records
                rdatas.Add(rec.GetCanonicalRData())
            Next
            rdatas.Sort(New CanonicalComparer)
            Dim ttl As Integer = Records(0).TTL
            Dim sink As New BABuilder
            For Each rdata As Byte() In rdatas
                sink.AppendDomName(Owner)
                sink.AppendNum(CUShort(RecType))
                sink.AppendNum(CUShort(1))
                sink.AppendNum(ttl)
                sink.AppendNum(CUShort(rdata.Length))
                sink.Append(rdata)
            Next
            Return sink
        End Function

        Public NotInheritable Class CanonicalComparer
            Implements IComparer(Of Byte())
            Public Function Compare(ByVal x As Byte(), ByVal y As Byte()) As Integer Implements IComparer(Of Byte()).Compare
                Return ArrayUtility.CompareDataTo(x, y)
            End Function
        End Class
    End Class

End Class

''' <summary>
''' Splits a transfer into response messages that share one ID and question, and keeps the finished
''' packets in order.
''' </summary>
Friend NotInheritable Class ZoneTransferWriter
    Implements IDisposable

    Private tsig As TsigResponseWriter
    Private message As DnsMessageBuilder
    Private packets As New List(Of Byte())
    Private disposed As Boolean

    Friend Sub New(ByVal zoneName As DomName, ByVal id As UShort, ByVal tsigKey As TsigContext, ByVal keyInfo As MasterKeyInfo, Optional ByVal qType As DNSRecType = DNSRecType.AXFR)
        message = New DnsMessageBuilder(id, zoneName, qType, DnsMessageBuilder.DnsFlags.Response Or DnsMessageBuilder.DnsFlags.AuthoritativeAnswer, DnsConstants.DnsOpCode.Query, DnsConstants.DnsResponseCode.NoError)
        ' Saves the state right after the header and question, so RestoreState returns to an empty
        ' answer section for the next packet.
        message.SaveState()
        If tsigKey IsNot Nothing Then
            tsig = New TsigResponseWriter With {.Context = tsigKey, .Key = keyInfo}
            ' Space for the TSIG record is held back so that signing never pushes a packet past
            ' the limit.
            message.SizeLimit -= tsig.Key.TsigSize
        End If
    End Sub

    Friend Sub WriteRecord(ByVal record As DnsRecord)
        ' Section 1 is the answer section. A record that does not fit closes the current packet
        ' and is retried in a new one; failing again means it cannot fit even when alone.
        If Not message.TryAddRecord(1, record, -1) Then
            EndPacket()
            If Not message.TryAddRecord(1, record, -1) Then Throw New Exception("Could not add record to empty zone transfer packet?")
        End If
        ' This setting forces one record per message by closing the packet after each write.
        If ServerHost.Settings.OneRecordPerMessage Then EndPacket()
    End Sub

    Friend Sub FlushPacket()
        ' Skips empty packets, so calling it twice in a row adds nothing.
        If message.GetCountAt(1) > 0 Then EndPacket()
    End Sub

    Private Sub EndPacket()
        Dim data() As Byte = message.ToArray
        If tsig IsNot Nothing Then
            ' Each packet is signed separately as it is finished, in the order written.
            data = tsig.Sign(data, DnsConstants.DnsResponseCode.NoError)
        End If
        packets.Add(data)
        message.RestoreState()
    End Sub

    ''' <summary>
    ''' Flushes pending records first, so callers get the final partial packet without calling
    ''' FlushPacket themselves.
    ''' </summary>
    Public Function GetPackets() As Byte()()
        FlushPacket()
        Return packets.ToArray
    End Function

    Protected Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
            If disposing Then
                message.Dispose()
            End If
        End If
        disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub
End Class
