Imports System.Runtime.CompilerServices
Imports WelviLix.SimpleDNS

' DNSSEC of a primary zone: its keys (the zone table's dnsseckeys, or the file the ;$DNSSECKeyFile
' directive names), signing with ZoneSigner after each change and by the hourly job, and the
' denial records (NSEC, NSEC3) and delegation signers that answers carry.
Partial Friend NotInheritable Class ManagedZone

    ''' <summary>Set while SignZone saves records it signed itself, so that SetRecords does not sign them again.</summary>
    Private SignedByCaller As Boolean

#Region "Keys"

    ''' <summary>The keys as the dnsseckeys column keeps them; with forConfig without the private keys.</summary>
    Friend Function GetDnsSecKeysJson(ByVal forConfig As Boolean) As Json.Array
        Dim a As New Json.Array
        For Each k In DnsSecKeys
            a.Add(k.ToJson(forConfig))
        Next
        Return a
    End Function

    Friend Shared Function KeysFromJson(ByVal text As String) As List(Of DnssecUtil.DnsKey)
        Return CType(Json.Parse(text, 0), Json.Array).Select(Function(jo) DnssecUtil.DnsKey.FromJson(CType(jo, Json.[Object]))).ToList()
    End Function

    ''' <summary>Takes keys in place of the zone's, saves them and signs a zone that signs on changes.</summary>
    Friend Sub SetDnsSecKeys(ByVal keys As List(Of DnssecUtil.DnsKey))
        SyncLock ChangeLock
            DnsSecKeys = keys
            SaveDnsSecKeys()
        End SyncLock
        Dim err = If(SignsOnChange(), SignZone(), TextValue.GetEmpty())
        If err.IsNotNull() Then ServerHost.LogEvent(EventLogEntryType.Error, 221, "Zone " & Name.ToString(False) & " not signed: " & err.Id, "")
    End Sub

    ''' <summary>Writes the keys to the zone's row and, when the zone names one, to its key file.</summary>
    Friend Sub SaveDnsSecKeys()
        Dim text = GetDnsSecKeysJson(False).EncodeJson(True, 0)
        Database.Modify("UPDATE zone SET dnsseckeys=@p2 WHERE id=@p1", DBIndex, text)
        If Not String.IsNullOrEmpty(ZoneSettings.DNSSECKeyFile) Then IO.File.WriteAllText(KeyFilePath(), text)
    End Sub

    ''' <summary>A new key pair of the algorithm and size (bits), added to the zone's keys and saved.</summary>
    Friend Function CreateDnsSecKey(ByVal role As DnssecUtil.DnsKey.KeyRole, ByVal algorithm As DnssecUtil.DnssecAlgorithm, ByVal size As Integer) As DnssecUtil.DnsKey
        Dim key As New DnssecUtil.DnsKey(role, algorithm, size) With {.Id = Guid.NewGuid().ToString("N"), .Created = DateTime.UtcNow}
        SyncLock ChangeLock
            DnsSecKeys = DnsSecKeys.Concat({key}).ToList()
            SaveDnsSecKeys()
        End SyncLock
        Return key
    End Function

    ''' <summary>The DS records (SHA-1 and SHA-256) of the zone's key signing keys, for its parent zone.</summary>
    Friend Function GetDsRecords() As List(Of DnsRecord)
        Dim ttl = If(Soa Is Nothing, ZoneSettings.DefaultTTL, Soa.MinimumTTL)
        Return DnsSecKeys.Where(Function(k) k.Role <> DnssecUtil.DnsKey.KeyRole.ZSK).SelectMany(
            Function(k) {DnsSec.DsDigest.SHA1, DnsSec.DsDigest.SHA256}.Select(Function(d) CType(DnssecUtil.CreateDs(Name, ttl, k.ToRecordData(), d), DnsRecord))).ToList()
    End Function

    ''' <summary>A key file without a path is in the ZoneFiles folder of the data folder.</summary>
    Private Function KeyFilePath() As String
        Return IO.Path.Combine(ServerHost.DataDirectory, "ZoneFiles", ZoneSettings.DNSSECKeyFile)
    End Function

    ''' <summary>
    ''' Takes the keys of the key file. Where the file does not exist yet it is written with the
    ''' zone's keys or, when the zone has none, with a new KSK and ZSK of the algorithm and size the
    ''' zone's options give generated keys.
    ''' </summary>
    Private Sub LoadKeyFile()
        If IO.File.Exists(KeyFilePath()) Then
            DnsSecKeys = KeysFromJson(IO.File.ReadAllText(KeyFilePath()))
            Database.Modify("UPDATE zone SET dnsseckeys=@p2 WHERE id=@p1", DBIndex, GetDnsSecKeysJson(False).EncodeJson(True, 0))
        ElseIf DnsSecKeys.Count > 0 Then
            SaveDnsSecKeys()
        Else
            CreateDnsSecKey(DnssecUtil.DnsKey.KeyRole.KSK, ZoneSettings.GenZSKAlgo, ZoneSettings.GenZSKKeySize)
            CreateDnsSecKey(DnssecUtil.DnsKey.KeyRole.ZSK, ZoneSettings.GenZSKAlgo, ZoneSettings.GenZSKKeySize)
            ServerHost.LogEvent(EventLogEntryType.Information, 220, "DNSSEC keys created for zone " & Name.ToString(False) & " in " & KeyFilePath() &
                "; DS records for the parent zone:" & vbCrLf & String.Join(vbCrLf, GetDsRecords().Select(Function(r) r.ToMasterFileLine(DomName.Root))), "")
        End If
    End Sub

#End Region

#Region "Signing"

    ''' <summary>A primary zone is signed after each change when AutoSign is on or a key file is named.</summary>
    Friend Function SignsOnChange() As Boolean
        Return ZoneSettings.IsPrimary() AndAlso (ZoneSettings.AutoSign OrElse Not String.IsNullOrEmpty(ZoneSettings.DNSSECKeyFile))
    End Function

    ''' <summary>
    ''' The records signed with the zone's keys: DNSKEY, RRSIG and the NSEC or NSEC3 chain (the
    ''' zone's NSEC3 options), the SOA serial moved on. Nothing, and the reason in err, when the
    ''' signer refuses them.
    ''' </summary>
    Friend Function SignRecords(ByVal records As IEnumerable(Of DnsRecord), ByVal kskDays As Integer, ByVal zskDays As Integer, ByRef err As TextValue) As List(Of DnsRecord)
        Dim signer As New ZoneSigner With {.Origin = Name, .Keys = DnsSecKeys, .UseNsec3 = ZoneSettings.NSEC3, .Nsec3Iterations = ZoneSettings.NSEC3Iterations,
                                           .SaltLength = ZoneSettings.NSEC3SaltLength, .KskValidityDays = kskDays, .ZskValidityDays = zskDays}
        err = signer.RunPreflight(records)
        If err.IsNotNull() Then Return Nothing
        Return signer.SignZone()
    End Function

    ''' <summary>
    ''' Signs the zone now and saves it as a new version; an empty value on success, else the
    ''' reason. Signatures last AutoSignValidDays in a zone that signs on changes, else
    ''' DefaultKSKDays for the key set and DefaultZSKDays for the rest.
    ''' </summary>
    Friend Function SignZone() As TextValue
        If ZoneSettings.IsSecondary() OrElse ZoneData Is Nothing Then Return TextValue.FromText("Zone " & Name.ToString(False) & " is not a primary zone")
        SyncLock ChangeLock
            If Not String.IsNullOrEmpty(ZoneSettings.DNSSECKeyFile) Then LoadKeyFile()
            Dim auto = SignsOnChange()
            Dim err As TextValue = Nothing
            Dim signed = SignRecords(GetRecordSet(), If(auto, ZoneSettings.AutoSignValidDays, ZoneSettings.DefaultKSKDays),
                                     If(auto, ZoneSettings.AutoSignValidDays, ZoneSettings.DefaultZSKDays), err)
            If signed Is Nothing Then Return err
            SignedByCaller = True
            Try
                SetRecords(signed, "Zone signed")
            Finally
                SignedByCaller = False
            End Try
        End SyncLock
        OnRecordsChanged(True)
        Return TextValue.GetEmpty()
    End Function

    ''' <summary>SetRecords' step: a zone that signs on changes gets its new records signed.</summary>
    Private Function SignIfEnabled(ByVal records As List(Of DnsRecord)) As List(Of DnsRecord)
        If SignedByCaller OrElse Not SignsOnChange() Then Return records
        Dim err As TextValue = Nothing
        Try
            If Not String.IsNullOrEmpty(ZoneSettings.DNSSECKeyFile) Then LoadKeyFile()
            Dim signed = SignRecords(records, ZoneSettings.AutoSignValidDays, ZoneSettings.AutoSignValidDays, err)
            If signed IsNot Nothing Then Return signed
        Catch ex As Exception
            err = TextValue.FromText(ex.Message)
        End Try
        ServerHost.LogEvent(EventLogEntryType.Error, 221, "Zone " & Name.ToString(False) & " not signed: " & err.Id, "")
        Return records
    End Function

    ''' <summary>
    ''' The hourly job of a zone that signs on changes: keys past their delete date go; with
    ''' AutoSign and GenZSK a new ZSK takes over once the signing ZSKs are GenZSKDays old (they stay
    ''' published, unused, GenZSKRemoveDays more); the zone is signed when it is not yet, its keys
    ''' changed or AutoSignRepeatDays passed since it was.
    ''' </summary>
    Friend Sub RunSigningJob()
        If Not SignsOnChange() OrElse ZoneData Is Nothing Then Return
        Try
            Dim now = DateTime.UtcNow
            Dim due As Boolean
            SyncLock ChangeLock
                If Not String.IsNullOrEmpty(ZoneSettings.DNSSECKeyFile) Then LoadKeyFile()
                Dim keys = DnsSecKeys.Where(Function(k) k.DeleteDate <= #1/1/1970# OrElse k.DeleteDate > now).ToList()
                Dim zsks = keys.Where(Function(k) k.Role = DnssecUtil.DnsKey.KeyRole.ZSK AndAlso Not k.NoSign).ToList()
                due = keys.Count < DnsSecKeys.Count
                DnsSecKeys = keys
                If ZoneSettings.AutoSign AndAlso ZoneSettings.GenZSK AndAlso zsks.All(Function(k) k.Created.AddDays(ZoneSettings.GenZSKDays) <= now) Then
                    For Each k In zsks
                        k.NoSign = True
                        k.DeleteDate = now.AddDays(ZoneSettings.GenZSKRemoveDays)
                    Next
                    CreateDnsSecKey(DnssecUtil.DnsKey.KeyRole.ZSK, ZoneSettings.GenZSKAlgo, ZoneSettings.GenZSKKeySize)
                    due = True
                ElseIf due Then
                    SaveDnsSecKeys()
                End If
                Dim sigs As RecordSet = Nothing
                If Not ZoneData.TryGetSignatures(Name, DNSRecType.SOA, sigs) Then
                    due = True
                ElseIf sigs.Max(Function(s) DirectCast(s, RRSIGrec).Inception).AddHours(1).AddDays(ZoneSettings.AutoSignRepeatDays) <= now Then
                    due = True
                End If
            End SyncLock
            If Not due Then Return
            Dim err = SignZone()
            If err.IsNotNull() Then ServerHost.LogEvent(EventLogEntryType.Error, 221, "Zone " & Name.ToString(False) & " not signed: " & err.Id, "")
        Catch ex As Exception
            ServerHost.LogEvent(EventLogEntryType.Error, 221, "Zone " & Name.ToString(False) & " not signed: " & ex.Message, "")
        End Try
    End Sub

#End Region

#Region "Answers"

    ''' <summary>The denial records of a zone version, found once per version.</summary>
    Private NotInheritable Class DenialChain
        Friend ReadOnly Nsec As New List(Of DnsRecord)
        ''' <summary>NSEC3 records by their hash label (base32hex sorts as the hashes do).</summary>
        Friend ReadOnly Nsec3 As New SortedList(Of String, DnsRecord)(StringComparer.Ordinal)
        ''' <summary>Hashes names with the chain's iterations.</summary>
        Friend Hasher As ZoneSigner
        Friend Salt As IWireWritable
    End Class

    Private Shared ReadOnly Chains As New ConditionalWeakTable(Of ZoneRecords, DenialChain)

    ''' <summary>The chain of the version, or Nothing when it has no NSEC or NSEC3 records (not signed).</summary>
    Private Shared Function GetChain(ByVal data As ZoneRecords) As DenialChain
        Dim chain = Chains.GetValue(data,
            Function(d)
                Dim c As New DenialChain
                For Each r In d
                    If r.RecType = DNSRecType.NSEC Then c.Nsec.Add(r)
                    If r.RecType = DNSRecType.NSEC3 Then c.Nsec3(r.Name.GetSegments(0, 1).ToString(False)) = r
                Next
                c.Nsec.Sort(Function(a, b) DomName.CompareCanonical(a.Name, b.Name))
                If c.Nsec3.Count > 0 Then
                    Dim first = DirectCast(c.Nsec3.Values(0), NSEC3rec)
                    c.Hasher = New ZoneSigner With {.Nsec3Iterations = first.Iterations}
                    c.Salt = first.Salt
                End If
                Return c
            End Function)
        Return If(chain.Nsec.Count + chain.Nsec3.Count = 0, Nothing, chain)
    End Function

    ''' <summary>The NSEC or NSEC3 record that matches name or, when none does, covers it.</summary>
    Private Shared Function FindDenial(ByVal chain As DenialChain, ByVal name As DomName) As DnsRecord
        If chain.Nsec3.Count > 0 Then
            Dim label As String
            SyncLock chain.Hasher
                label = NSEC3rec.ToBase32Hex(New IWireWritable(chain.Hasher.HashOwnerName(name.ToLower(), chain.Salt)))
            End SyncLock
            Return chain.Nsec3.Values(LastAtOrBefore(chain.Nsec3.Count, Function(i) String.CompareOrdinal(chain.Nsec3.Keys(i), label)))
        End If
        Return chain.Nsec(LastAtOrBefore(chain.Nsec.Count, Function(i) DomName.CompareCanonical(chain.Nsec(i).Name, name)))
    End Function

    ''' <summary>The last index whose item compares at or before the sought one; the last item when none does (the chain wraps).</summary>
    Private Shared Function LastAtOrBefore(ByVal count As Integer, ByVal compare As Func(Of Integer, Integer)) As Integer
        Dim lo = 0, hi = count - 1, found = count - 1
        Do While lo <= hi
            Dim m = (lo + hi) \ 2
            If compare(m) <= 0 Then
                found = m
                lo = m + 1
            Else
                hi = m - 1
            End If
        Loop
        Return found
    End Function

    ''' <summary>A denial record with its signatures into the authority section.</summary>
    Private Sub AddProof(ByVal msg As DnsMessage2, ByVal chain As DenialChain, ByVal name As DomName)
        msg.AddRecordSet(2, New RecordSet(New List(Of DnsRecord) From {FindDenial(chain, name)}), False, False, True, Me)
    End Sub

    ''' <summary>The signatures of the SOA a negative answer carries, with its TTL.</summary>
    Private Sub AddSoaSignatures(ByVal msg As DnsMessage2, ByVal data As ZoneRecords)
        Dim sigs As RecordSet = Nothing
        If Not data.TryGetSignatures(Name, DNSRecType.SOA, sigs) Then Return
        For Each s In sigs
            msg.AddRecordToSection(2, s.CloneWith(s.Name, Math.Min(s.TTL, data.Soa.MinimumTTL), ""), False, False, Nothing)
        Next
    End Sub

    ''' <summary>The closest name above qname that the zone has (with records or names below it).</summary>
    Private Function ClosestEncloser(ByVal data As ZoneRecords, ByVal qname As DomName) As DomName
        Dim n = qname.Parent()
        Do While n <> Name AndAlso data.GetNode(n) Is Nothing AndAlso Not data.HasNamesBelow(n)
            n = n.Parent()
        Loop
        Return n
    End Function

    ''' <summary>The name one label longer than the closest encloser, toward qname.</summary>
    Private Shared Function NextCloser(ByVal qname As DomName, ByVal encloser As DomName) As DomName
        Dim skip = qname.SegmentCount() - encloser.SegmentCount() - 1
        Return qname.GetSegments(skip, qname.SegmentCount() - skip)
    End Function

    ''' <summary>
    ''' NXDOMAIN in a signed zone: NSEC records covering the name and the wildcard at its closest
    ''' encloser, or NSEC3 records of the closest encloser proof (RFC 4035 3.1.3, RFC 5155 7.2).
    ''' </summary>
    Private Sub AddNameDenial(ByVal msg As DnsMessage2, ByVal data As ZoneRecords, ByVal qname As DomName)
        Dim chain = GetChain(data)
        If chain Is Nothing Then Return
        AddSoaSignatures(msg, data)
        Dim encloser = ClosestEncloser(data, qname)
        If chain.Nsec3.Count > 0 Then
            AddProof(msg, chain, encloser)
            AddProof(msg, chain, NextCloser(qname, encloser))
        Else
            AddProof(msg, chain, qname)
        End If
        AddProof(msg, chain, DomName.Parse("*", False) & encloser)
    End Sub

    ''' <summary>
    ''' A NODATA answer (owner is qname, or the wildcard that matched) or a wildcard answer in a
    ''' signed zone: the records that prove the type or the name absent, and for a wildcard answer
    ''' the wildcard's signatures under qname.
    ''' </summary>
    Private Sub AddAnswerProof(ByVal msg As DnsMessage2, ByVal data As ZoneRecords, ByVal qname As DomName, ByVal owner As DomName)
        Dim chain = GetChain(data)
        If chain Is Nothing Then Return
        Dim noData = msg._sections(1).GetCount() = 0
        If noData Then AddSoaSignatures(msg, data)
        If owner = qname Then
            If noData Then AddProof(msg, chain, qname)
            Return
        End If
        If Not noData Then
            For Each key In msg._sections(1).Select(Function(rs) rs.Key()).Where(Function(k) k.Name = qname).ToList()
                Dim sigs As RecordSet = Nothing
                If data.TryGetSignatures(owner, key.RecType, sigs) Then
                    For Each s In sigs
                        msg.AddRecordToSection(1, s.CloneWith(qname), False, False, Nothing)
                    Next
                End If
            Next
        End If
        AddProof(msg, chain, If(chain.Nsec3.Count > 0, NextCloser(qname, owner.Parent()), qname))
        If noData Then
            If chain.Nsec3.Count > 0 Then AddProof(msg, chain, owner.Parent())
            AddProof(msg, chain, owner)
        End If
    End Sub

    ''' <summary>A referral from a signed zone: the DS set of the child with its signatures, or the record proving it has none.</summary>
    Private Sub AddDelegationProof(ByVal msg As DnsMessage2, ByVal data As ZoneRecords, ByVal cut As DomName)
        Dim chain = GetChain(data)
        If chain Is Nothing Then Return
        Dim ds As RecordSet = Nothing
        If data.TryGetSet(cut, DNSRecType.DS, ds) Then
            msg.AddRecordSet(2, ds, False, False, True, Me)
        Else
            AddProof(msg, chain, cut)
        End If
    End Sub

#End Region

End Class
