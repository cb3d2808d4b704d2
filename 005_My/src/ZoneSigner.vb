' Signs a DNS zone for DNSSEC in two calls that must come in order. TryPrepare checks the signing
' keys and sorts the input records into per-name groups, dropping any old NSEC/NSEC3 chain and any
' RRSIG it will not reuse. BuildSignedRecords then turns those groups into the signed output. The
' groups dictionary is the shared state: TryPrepare, the chain builders and AddRecord all add to
' it, and BuildSignedRecords finally walks it to emit each record set with its new signatures.
' apexSoa and sortedGroups, set earlier, supply the TTLs and the name order that the chain
' builders need.
Imports WelviLix.SimpleDNS

Namespace DnsSigning

Public NotInheritable Class ZoneSigner


    Friend ZoneName As DomName
    ''' <summary>
    ''' Each key's Kind and IsRevoked decide which record sets it signs and whether the existing
    ''' apex DNSKEYs survive.
    ''' </summary>
    Friend SigningKeys As List(Of DnsKeyTools.DnsKeyPair)
    Friend UseNsec3 As Boolean    'enable nsec3
    Friend Nsec3Iterations As Integer    'nsec3 iterations
    Friend Nsec3SaltLength As Integer    'nsec3 salt len
    Friend AutoUpdateSoa As Boolean = True    'update apex soa
    Friend KskLifetimeDays As Integer    'rrsig validity (days)
    Friend ZskLifetimeDays As Integer    'rrsig validity for keys being removed (days)
    'private
    Private groups As New Dictionary(Of DomName, NameGroup)
    ''' <summary>
    ''' Groups in the order given by their reversed names, built by BuildSignedRecords;
    ''' BuildNsecChain links its entries in this order.
    ''' </summary>
    Private sortedGroups As List(Of NameGroup)
    ''' <summary>
    ''' SOA taken from the input; its MinimumTtl becomes the TTL of every generated DNSKEY, NSEC,
    ''' NSEC3 and NSEC3PARAM record.
    ''' </summary>
    Private apexSoa As SoaRecord
    ''' <summary>
    ''' Set only when TryPrepare succeeds; BuildSignedRecords refuses to run otherwise.
    ''' </summary>
    Private isPrepared As Boolean = False
    ''' <summary>
    ''' True while no non-revoked KEY or REVOKE key exists; then the input's DNSKEY records and apex
    ''' DNSKEY signatures are passed through instead of new DNSKEYs being generated.
    ''' </summary>
    Private keepApexKeys As Boolean = True
    Private output As New List(Of DnsRecord)
    ''' <summary>
    ''' Existing RRSIGs over the apex DNSKEY set, re-emitted unchanged at the end of
    ''' BuildSignedRecords.
    ''' </summary>
    Private keptKeySigs As New List(Of RrsigRecord)

    ''' <summary>
    ''' Validates the keys and loads the records into groups; returns False with errorMessage set at
    ''' the first problem, in which case groups may already hold some records.
    ''' </summary>
    Friend Function TryPrepare(ByVal records As IEnumerable(Of DnsRecord), ByRef errorMessage As String) As Boolean
        'find entries we want to keep
        Dim rec As DnsRecord
        Dim key As DnsKeyTools.DnsKeyPair
        Dim recType As DNSRecType
        Dim hasActiveKey As Boolean = False
        ' A non-revoked KEY or REVOKE key re-signs the key set, so the existing apex DNSKEYs and
        ' their signatures are then discarded.
        keepApexKeys = True
        For Each key In SigningKeys
            If key.Kind = DnsKeyTools.DnsKeyPair.KeyKind.ZONE OrElse key.Kind = DnsKeyTools.DnsKeyPair.KeyKind.REVOKE Then
                If key.IsRevoked = False Then
                    hasActiveKey = True
                End If
            End If
            If key.Kind = DnsKeyTools.DnsKeyPair.KeyKind.KEY OrElse key.Kind = DnsKeyTools.DnsKeyPair.KeyKind.REVOKE Then
                If key.IsRevoked = False Then
                    keepApexKeys = False
                End If
            End If
            ' A key using one of these NSEC3-only algorithms is refused unless UseNsec3 is set.
            If key.Algorithm = DnsKeyTools.DnsAlgorithm.DSA_NSEC3 Or key.Algorithm = DnsKeyTools.DnsAlgorithm.RSA_NSEC3 Then
                If Me.UseNsec3 = False Then
                    errorMessage = "One or more keys use the DSA/NSEC3 or RSA/NSEC3 algorithm, but zone is not configured to use NSEC3 when signing (see Zone Properties dialog / DNSSEC tab)."
                    Return False
                End If
            End If
        Next
        ' At least one non-revoked ZONE or REVOKE key is required, since only those keys sign sets
        ' other than DNSKEY.
        If hasActiveKey = False Then
            errorMessage = "Keys do not include any ZSK or Simple keys (or they have the DNSKEY-only option set)."
            Return False
        End If
        Dim hasApexKey As Boolean = False
        For Each rec In records
            recType = rec.RecType
            Select Case recType
                Case DNSRecType.DNSKEY
                    If keepApexKeys Then
                        ' DNSKEY records at any name are kept, but only an apex DNSKEY with the
                        ' SEP flag satisfies the check after the loop.
                        If DirectCast(rec, DnskeyRecord).IsSecureEntryPoint() AndAlso rec.Name = Me.ZoneName Then
                            hasApexKey = True
                        End If
                        AddRecord(rec)
                    End If
                Case DNSRecType.RRSIG
                    If keepApexKeys Then
                        Dim sig As RrsigRecord = DirectCast(rec, RrsigRecord)
                        ' Only apex DNSKEY signatures are kept; every other RRSIG is dropped
                        ' because its set is signed again.
                        If sig.TypeCovered = DNSRecType.DNSKEY AndAlso rec.Name = Me.ZoneName Then
                            ' A kept signature is published unchanged, so one already past its
                            ' expiration makes the whole preparation fail.
                            If sig.Expiration < DateTime.UtcNow Then
                                errorMessage = "Keys do not include any KSK or Simple keys (or they have the DNSKEY-only option set), and one or more of the existing signature records (RRSIG) that cover the DNSKEY-records have expired."
                                Return False
                            End If
                            Me.keptKeySigs.Add(sig)
                        End If
                    End If
                Case DNSRecType.SOA
                    ' The last SOA seen becomes apexSoa; with AutoUpdateSoa its serial is advanced
                    ' via NextSerial before it is grouped.
                    Me.apexSoa = rec.Clone
                    If Me.AutoUpdateSoa Then Me.apexSoa.SetSerial(Me.apexSoa.Serial.NextSerial)
                    AddRecord(Me.apexSoa)
                Case DNSRecType.ALIAS
                    errorMessage = "Zone contains one or more ALIAS records (DNSSEC signing does not work with ALIAS records)."
                    Return False
                Case Else
                    ' Everything else is grouped unchanged, except NSEC, NSEC3PARAM and NSEC3
                    ' records, because BuildSignedRecords builds a fresh chain.
                    If recType <> DNSRecType.NSEC Then
                        If recType <> DNSRecType.NSEC3PARAM Then
                            If recType <> DNSRecType.NSEC3 Then
                                AddRecord(rec) 'drop the old NSEC/NSEC3 chain
                            End If
                        End If
                    End If
            End Select
        Next
        ' Needed because apexSoa supplies the TTL of every generated record.
        If Me.apexSoa Is Nothing Then
            errorMessage = "There is no SOA record for apex!"
            Return False
        End If
        ' Keeping apex keys needs at least one DNSKEY at the apex with the SEP flag (IsSecureEntryPoint).
        If keepApexKeys AndAlso Not hasApexKey Then
            errorMessage = "Keys do not include any KSK or Simple keys (or they all have the DNSKEY-only option set), and there are no existing DNSKEY-records with the Secure Entry Point (SEP) flag set."
            Return False
        End If
        isPrepared = True
        Return True
    End Function

    ''' <summary>
    ''' Sorts the names, removes delegated content from signing, adds new DNSKEYs if needed, builds
    ''' the denial chain, then signs each set and returns the accumulated output list.
    ''' </summary>
    Friend Function BuildSignedRecords() As List(Of DnsRecord)
        If isPrepared = False Then Throw New Exception("first call FilterAndCollect()")
        ' Keys are the reversed names; the delegation loop below relies on this order putting each
        ' name under a cut directly after the cut.
        Dim atres As New SortedDictionary(Of DomName, NameGroup)
        For Each value In Me.groups.Values
            atres.Add(value.Name.ReverseSegments, value)
        Next
        Me.sortedGroups = New List(Of NameGroup)(atres.Values)
        ' Index 0 is skipped, so the first name in sorted order is never treated as a delegation
        ' point.
        Dim pos As Integer = 1
        While pos < sortedGroups.Count
            Dim group As NameGroup = sortedGroups(pos)
            ' A name with NS here is a delegation: only its NS and DS sets stay in the group;
            ' every other set is output unsigned and removed. The loop runs backwards so RemoveAt
            ' does not shift the entries still to be visited.
            If group.RecordSets.ContainsKey(DNSRecType.NS) Then
                For j As Integer = group.RecordSets.Count - 1 To 0 Step -1
                    Select Case group.RecordSets.Keys(j)
                        Case DNSRecType.NS, DNSRecType.DS 'leave NS and DS alone
                        Case Else
                            'output everything else unsigned
                            Me.output.AddRange(group.RecordSets.Values(j).Records)
                            group.RecordSets.RemoveAt(j)
                    End Select
                Next
                While pos + 1 < sortedGroups.Count AndAlso sortedGroups(pos + 1).Name.EndsWith(group.Name)
                    For Each rrset As RecordSet In sortedGroups(pos + 1).RecordSets.Values
                        Me.output.AddRange(rrset.Records)
                    Next
                    Me.groups.Remove(sortedGroups(pos + 1).Name)
                    sortedGroups.RemoveAt(pos + 1)
                End While
            End If
            group = Nothing
            pos += 1
        End While

        ' Every signing key, revoked ones included, is published as an apex DNSKEY.
        If keepApexKeys = False Then
            For i As Integer = 0 To SigningKeys.Count - 1
                Dim key As DnsKeyTools.DnsKeyPair = SigningKeys(i)
                Dim keyRecord As DnskeyRecord = DnsRecord.Create(Me.ZoneName, DNSRecType.DNSKEY)
                keyRecord.TTL = Me.apexSoa.MinimumTtl
                keyRecord.RawData = key.ToRdata()
                keyRecord.Comment = "Key tag " & key.Label & "/" & CStr(key.KeyTag)
                AddRecord(keyRecord)
            Next
        End If

        ' The chain is built after pruning and after the DNSKEYs are added, so pruned names are
        ' left out and the apex type bitmap lists DNSKEY.
        If Me.UseNsec3 Then
            BuildNsec3Chain()
        Else
            BuildNsecChain()
        End If

        Dim entry As NameGroup
        Dim sig As RrsigRecord
        ' Read once so every signature shares the same inception and expiration.
        Dim signTime As Date = Date.UtcNow
        For Each entry In Me.groups.Values
            For Each rrset As RecordSet In entry.RecordSets.Values
                'output rrset
                Me.output.AddRange(rrset.Records)
                'sigs
                If rrset.RecordType <> DNSRecType.NS OrElse entry.Name.Length <= Me.ZoneName.Length Then
                    ' Built on first use and reused by every key signing this set; it stays
                    ' Nothing when no key qualifies.
                    Dim signData As RecordWriter = Nothing
                    For i As Integer = 0 To Me.SigningKeys.Count - 1
                        Dim key As DnsKeyTools.DnsKeyPair = SigningKeys(i)
                        If key.IsRevoked = False Then
                            ' KEY keys sign only DNSKEY sets and ZONE keys sign every other
                            ' set. REVOKE keys sign all sets, and revoked keys sign nothing.
                            If key.Kind = DnsKeyTools.DnsKeyPair.KeyKind.KEY Then
                                If rrset.RecordType <> DNSRecType.DNSKEY Then Continue For
                            ElseIf key.Kind = DnsKeyTools.DnsKeyPair.KeyKind.ZONE Then
                                If rrset.RecordType = DNSRecType.DNSKEY Then
                                    Continue For
                                End If
                            End If
                            If signData Is Nothing Then
                                signData = rrset.ToSignableData()
                            End If
                            sig = DnsRecord.Create(rrset.Name, DNSRecType.RRSIG)
                            ' The TTL of the first record stands for the whole set, matching the
                            ' TTL ToSignableData writes.
                            sig.TTL = rrset.Records(0).TTL
                            sig.TypeCovered = rrset.RecordType 'type
                            sig.Algorithm = key.Algorithm 'alg
                            ' A wildcard label is not counted: if *.a.example has SegmentCount 3,
                            ' Labels is 2.
                            sig.Labels = CByte(If(rrset.Name.IsWildcard, rrset.Name.SegmentCount - 1, rrset.Name.SegmentCount)) 'labels
                            sig.OriginalTtl = rrset.Records(0).TTL 'orig ttl
                            ' ZONE keys get ZskLifetimeDays of validity and all other keys get
                            ' KskLifetimeDays.
                            sig.Expiration = signTime.AddDays(If(key.Kind = DnsKeyTools.DnsKeyPair.KeyKind.ZONE, Me.ZskLifetimeDays, Me.KskLifetimeDays)) 'sigexp
                            ' Inception is set an hour back, so a validator whose clock runs
                            ' slightly behind still accepts the signature.
                            sig.Inception = signTime.AddHours(-1) 'siginc
                            sig.KeyTag = key.KeyTag 'key tag
                            sig.SignerName = Me.ZoneName 'signername
                            sig.Comment = "Key tag " & key.Label
                            ' The signature covers HeaderBytes followed by the set's signable
                            ' data, so every field above must be set before HeaderBytes is read.
                            Dim b1() As Byte = sig.HeaderBytes
                            ' Sized for both parts: a 20-byte header and 100 bytes of set data
                            ' give a 120-byte array, indices 0 to 119.
                            Dim b2(b1.Length + signData.Length - 1) As Byte
                            b1.CopyTo(b2, 0)
                            signData.CopyTo(b2, b1.Length)
                            sig.Signature = key.Sign(b2) 'sig
                            Me.output.Add(sig)
                        End If
                    Next
                End If
            Next
        Next
        ' While apex keys are kept, no non-revoked KEY or REVOKE key exists and ZONE keys skip
        ' DNSKEY sets, so these are the DNSKEY set's only signatures.
        If Me.keepApexKeys Then
            For Each sig In Me.keptKeySigs
                Me.output.Add(sig)
            Next
        End If
        Return Me.output
    End Function

    ''' <summary>
    ''' Links each name in sortedGroups to the next, and the last back to the first: a, b, c give
    ''' a→b, b→c, c→a. The bitmap lists RRSIG, NSEC and the name's current types.
    ''' </summary>
    Sub BuildNsecChain()
        'make nsec chain
        Dim i As Integer
        Dim soa As Integer = Me.apexSoa.MinimumTtl
        For i = 0 To Me.sortedGroups.Count - 1
            Dim group As NameGroup = Me.sortedGroups(i)
            Dim n As NsecRecord = DnsRecord.Create(group.Name, DNSRecType.NSEC)
            n.TTL = soa
            n.NextName = Me.sortedGroups(If(i < Me.sortedGroups.Count - 1, i + 1, 0)).Name
            n.Types = TypeBitmap.Combine(New Object() {DNSRecType.RRSIG, DNSRecType.NSEC, group.RecordSets.Keys})
            AddRecord(n)
            group = Nothing
        Next
    End Sub
    ''' <summary>
    ''' Hashes every group name and every empty parent between it and the apex with a random salt,
    ''' sorts the NSEC3 records by hashed owner name and links them in a ring, then publishes the
    ''' matching NSEC3PARAM.
    ''' </summary>
    Sub BuildNsec3Chain()
        'make nsec3 chain
        Const ver As Byte = 1

        Dim rnd As New Random
        ' Nsec3SaltLength of 0 gives an empty salt.
        Dim salt(Me.Nsec3SaltLength - 1) As Byte
        Dim soa As Integer = Me.apexSoa.MinimumTtl
        Dim apexlabels As Integer = Me.ZoneName.SegmentCount
' Jumping back here draws a new salt and re-creates both maps, so a collision restarts the whole
' chain.
RetryHash:
        rnd.NextBytes(salt)
        Dim mydics As New Dictionary(Of DomName, Nsec3Record)
        Dim sorted As New SortedDictionary(Of DomName, Nsec3Record)
        For Each group As NameGroup In Me.groups.Values
            Dim n As Nsec3Record = _
            Me.CreateNsec3Record(group.Name, soa, salt, group.RecordSets.Keys)
            ' Two names hashing to the same owner name would collide, so a new salt is tried.
            If sorted.ContainsKey(n.Name) Then GoTo RetryHash
            sorted.Add(n.Name, n)
            mydics.Add(group.Name, n)
        Next
        For Each group As NameGroup In Me.groups.Values
            Dim dom As DomName = group.Name
            ' Walks the parents strictly between the name and the apex: with apex example.com (2
            ' labels) and a.b.example.com (4), one step adds b.example.com if it has no group;
            ' such records list only RRSIG.
            For i = 1 To group.Name.SegmentCount - apexlabels - 1
                dom = dom.Parent
                If mydics.ContainsKey(dom) = False Then
                    Dim n As Nsec3Record = _
                    Me.CreateNsec3Record(dom, soa, salt, Nothing)
                    If sorted.ContainsKey(n.Name) Then GoTo RetryHash
                    sorted.Add(n.Name, n)
                    mydics.Add(dom, n)
                End If
            Next
        Next

        Dim result As New List(Of Nsec3Record)(sorted.Values)
        ' Each NextHash still holds its own record's hash; the first is saved before it is
        ' overwritten so the last record can point back to it.
        Dim firstHash() As Byte = result(0).NextHash
        For i As Integer = 0 To result.Count - 2
            result(i).NextHash = result(i + 1).NextHash
            AddRecord(result(i))
        Next
        result(result.Count - 1).NextHash = firstHash
        AddRecord(result(result.Count - 1))

        'nsec3param
        Dim paramRecord As Nsec3ParamRecord = DnsRecord.Create(Me.ZoneName, DNSRecType.NSEC3PARAM)
        paramRecord.Flags = 0
        paramRecord.HashAlgorithm = ver 'hash algo
        ' CByte raises an OverflowException if Nsec3Iterations is outside 0 to 255.
        paramRecord.Iterations = CByte(Me.Nsec3Iterations) 'iterations
        paramRecord.Salt = salt 'salt
        paramRecord.TTL = soa
        AddRecord(paramRecord)
    End Sub

    ''' <summary>
    ''' Owner is the base32hex hash under the zone name; NextHash starts as this record's own hash
    ''' and is replaced when BuildNsec3Chain links the chain.
    ''' </summary>
    Private Function CreateNsec3Record(ByVal name As DomName, ByVal ttl As Integer, ByVal salt() As Byte, ByVal types As IEnumerable(Of DNSRecType)) As Nsec3Record
        Dim hash() As Byte = ComputeNsec3Hash(name, salt)
        Dim rec As Nsec3Record = DnsRecord.Create(DomName.Parse(Nsec3Record.ToBase32Hex(hash), True) & ZoneName, DNSRecType.NSEC3)
        rec.TTL = ttl
        rec.HashAlgorithm = 1 'hash ver
        rec.Iterations = CByte(Me.Nsec3Iterations) 'hash iterations
        rec.Flags = 0 'hash flags
        rec.Salt = salt 'salt
        ' The apex bitmap lists NSEC3PARAM because BuildNsec3Chain adds that record afterwards.
        If name = Me.ZoneName Then
            rec.Types = TypeBitmap.Combine(New Object() {DNSRecType.RRSIG, DNSRecType.NSEC3PARAM, types})
        Else
            rec.Types = TypeBitmap.Combine(New Object() {DNSRecType.RRSIG, types})
        End If
        rec.NextHash = hash
        rec.Comment = "For: " & name.ToString(False)
        Return rec
    End Function

    ''' <summary>
    ''' Runs Nsec3Iterations + 1 SHA-1 rounds: the first over the name's bytes plus salt, each later
    ''' one over the previous digest plus salt; 2 iterations mean 3 hashes. The Static instance is
    ''' kept across calls on the same signer.
    ''' </summary>
    Friend Function ComputeNsec3Hash(ByVal name As DomName, ByVal salt() As Byte) As Byte()
        Static sha1 As New Security.Cryptography.SHA1CryptoServiceProvider
        Dim hash() As Byte = name.GetBytes
        Dim buffer As Byte() = Nothing
        For i As Integer = 0 To Me.Nsec3Iterations
            ' Resized at i = 0 for name plus salt and at i = 1 for digest plus salt, after which
            ' the length stays fixed: a 13-byte name with an 8-byte salt gives 21 bytes, then 28.
            If i < 2 Then 'buffer size changes after the first hash
                ReDim buffer(hash.Length + salt.Length - 1)
            End If
            hash.CopyTo(buffer, 0)
            salt.CopyTo(buffer, hash.Length)
            hash = sha1.ComputeHash(buffer)
        Next
        Return hash
    End Function

    ''' <summary>
    ''' Groups a record by owner name and then by type; records added after sortedGroups is built
    ''' are signed but not re-sorted.
    ''' </summary>
    Friend Sub AddRecord(ByVal record As DnsRecord)

        Dim group As NameGroup = Nothing
        If Me.groups.TryGetValue(record.Name, group) = False Then
            group = New NameGroup With {.Name = record.Name}
            Me.groups.Add(record.Name, group)
        End If
        group.Add(record)

    End Sub

    Friend NotInheritable Class RecordSet
        Friend Name As DomName
        Friend RecordType As DNSRecType
        Friend Records As New List(Of DnsRecord)

        ''' <summary>
        ''' Each record's canonical rdata is sorted bytewise, then written as owner name, type,
        ''' class, the first record's TTL, rdata length and rdata, so signer and validator hash the
        ''' same bytes.
        ''' </summary>
        Friend Function ToSignableData() As RecordWriter
            Dim list As New List(Of Byte())(Records.Count)
            For Each r In Records
                list.Add(r.CanonicalData())
            Next
            list.Sort(New ByteArrayComparer)
            Dim ttl As Integer = Records(0).TTL
            Dim res As New RecordWriter
            For Each b In list
                res.AppendDomName(Name)
                res.AppendNum(CUShort(RecordType))
                ' 1 is the IN class.
                res.AppendNum(1US)
                res.AppendNum(ttl)
                ' CUShort raises an OverflowException for rdata longer than 65535 bytes.
                res.AppendNum(CUShort(b.Length))
                res.Append(b)
            Next
            Return res
        End Function
        ''' <summary>
        ''' Orders rdata arrays with CompareDataTo for the sort in ToSignableData.
        ''' </summary>
        Public NotInheritable Class ByteArrayComparer : Implements IComparer(Of Byte())
            Public Function Compare(ByVal x() As Byte, ByVal y() As Byte) As Integer Implements IComparer(Of Byte()).Compare
                Return x.CompareDataTo(y)
            End Function
        End Class
    End Class
    ''' <summary>
    ''' All record sets for one owner name; the SortedList keeps them in ascending type order and
    ''' allows the index access used by the delegation pass.
    ''' </summary>
    Friend NotInheritable Class NameGroup
        Friend Name As DomName
        'record sets by type
        Friend RecordSets As New SortedList(Of DNSRecType, RecordSet)

        ''' <summary>
        ''' Adds the record to the set of its type, creating that set on first use.
        ''' </summary>
        Friend Sub Add(ByVal record As DnsRecord)
            Dim recSet As RecordSet = Nothing
            If Me.RecordSets.TryGetValue(record.RecType, recSet) = False Then
                recSet = New RecordSet With {.Name = record.Name, .RecordType = record.RecType}
                Me.RecordSets.Add(record.RecType, recSet)
            End If
            recSet.Records.Add(record)
        End Sub

    End Class
End Class
End Namespace
