' Holds a DNS message as three record sections (Answer, Authority and Additional) stored in one
' flat record list, with the question kept apart as a query name and type. TryParseMessage reads
' the header and first question and keeps the reader. ParseRecords then reads the record sections
' through a visitor that decides what is kept; it is called from ResolveAnswer, FindSoaRecord,
' GetZoneTransferRecords and GetZoneAndGlue. The Add methods refuse a record key already held by
' an earlier section, remove it from later ones, and pull in address records for named hosts from
' managed zones or the cache. GetReplyBytes writes the sections back out, trims them to size
' limits and sets the truncation flag. The nested Section and SectionRecordList structures are
' views over the shared _records and _sectionBounds lists, and they adjust the bounds on every
' insert or removal.
Imports WelviLix.SimpleDNS

''' <summary>
''' Represents a DNS packet (query or reply) split into sections.
''' </summary>
Partial Friend NotInheritable Class DnsMessage2
    ''' <summary>
    ''' Type of the first question, set by TryParseMessage; any further questions are skipped there.
    ''' </summary>
    Public QuestionType As DNSRecType
    Public MessageId As UShort
    Public IsRecursionAvailable As Boolean
    Public IsAuthoritative As Boolean
    Public ResponseCode As DnsConstants.DnsResponseCode
    ''' <summary>
    ''' TryParseMessage fills this from the reader's TC flag, not from a recursion bit.
    ''' </summary>
    Public IsRecursive As Boolean
    ''' <summary>
    ''' TryParseMessage leaves this reader positioned after the question section, and ParseRecords
    ''' continues from there, so it must be set before any of the parsing methods run.
    ''' </summary>
    Friend PacketReader As RecordReader
    ''' <summary>
    ''' Set when an ALIAS record enters the Answer section; RemoveMarkerRecord clears it only when
    ''' it removes a whole ALIAS set.
    ''' </summary>
    Friend HasPendingChange As Boolean = False

    ''' <summary>List of records</summary>
    Private ReadOnly _records As New Generic.List(Of DnsRecord)
    ''' <summary>Start positions of the record sets in <see cref="_records"/>.</summary>
    Private ReadOnly _sectionBounds As New Generic.List(Of Integer)(New Integer() {0})
    ''' <summary>
    ''' Index 0 stands for the question section and holds no sets. Sections 1 to 3 keep their sets
    ''' contiguously in that order, and each Start points into _sectionBounds. Set i spans _records
    ''' from _sectionBounds(i) to _sectionBounds(i + 1) - 1, and the last bound marks the end of the
    ''' list. Example: Answer with one set of two records plus Additional with one set of one record
    ''' gives bounds {0, 2, 3}, with Answer Start 0 and Authority and Additional Start 1.
    ''' </summary>
    Friend ReadOnly _sections() As Section = {New Section(), New Section(1, Me), New Section(2, Me), New Section(3, Me)}

    ''' <summary>
    ''' Query name as read from the question; _lowerQueryName is its ToLower form.
    ''' </summary>
    Private _queryName As DomName
    Private _lowerQueryName As DomName
    ''' <summary>
    ''' Stays False when the message had no question, and IsQueryNameUnset reports that.
    ''' </summary>
    Private _queryNameSet As Boolean = False

    'names of sections
    Friend Shared ReadOnly SectionNames() As String = New String() {"Question", "Answer", "Authority", "Additional"}

    Public Function GetQueryName() As DomName
        Return _queryName
    End Function

    ''' <summary>
    ''' Both fields are private and set only here, so the lowercase copy always matches the current
    ''' name.
    ''' </summary>
    Public Sub SetQueryName(value As DomName)
        _queryName = value
        _lowerQueryName = value.ToLower()
        _queryNameSet = True
    End Sub

    Public Function GetLowerQueryName() As DomName
        Return _lowerQueryName
    End Function

    Public Function IsQueryNameUnset() As Boolean
        Return Not _queryNameSet
    End Function

    ''' <summary>
    ''' Returns the first record of the first ALIAS set in the Answer section, scanning sets in
    ''' section order, or Nothing when there is none.
    ''' </summary>
    Friend Function FindMarkerRecord() As RecordEntry
        For Each rs In _sections(1)
            If rs.Key().RecType = DNSRecType.ALIAS Then Return CType(rs.First(), RecordEntry)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Acts only on the first ALIAS set in the Answer section; the loop ends after it.
    ''' </summary>
    Public Sub RemoveMarkerRecord()
        ' sec is a copy of the structure. That is enough, because RemoveSetAt changes only the
        ' Start of later sections, through Owner, and this section's Start stays the same.
        Dim sec = _sections(1)
        For i = 0 To sec.GetCount() - 1
            Dim rs = sec.GetRecordSet(i)
            If rs.Key().RecType = DNSRecType.ALIAS Then
                ' Removing the whole set clears HasPendingChange. Otherwise only RemoveAt(0) is
                ' applied, and the flag stays set.
                If rs.Count() = 1 Then
                    sec.RemoveSetAt(i)
                    HasPendingChange = False
                Else
                    rs.RemoveAt(0)
                End If
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Add a record to the packet.
    ''' </summary>
    ''' <returns>True if successful; otherwise False.</returns>
    Public Function AddRecordToSection(sect As Integer, rec As DnsRecord, notify As Boolean, lookupCache As Boolean, zone As ManagedZone) As Boolean
        ' A key already held by a more important section (a lower number) is refused, while a set
        ' with the same key in the target section is merged into. Example: if Answer already has
        ' an A set for a host, adding that host's A record to Additional returns False.
        Dim key As RecordKey = rec.GetKey()
        For i = 1 To sect - 1
            If _sections(i).ContainsSet(key) Then Return False
        Next
        ' An ALIAS record may only go into the Answer section, and adding it sets
        ' HasPendingChange.
        If rec.RecType = DNSRecType.ALIAS Then
            If sect <> 1 Then Return False
            HasPendingChange = True
        End If
        With _sections(sect)
            Dim existing As RecordSet = Nothing
            If .TryGetSet(key, existing) Then
                'already a record set here
                existing.Add(rec)
            Else
                'new record set
                .AddRecord(rec)
                'remove it from the less important sections
                For i = sect + 1 To 3
                    _sections(i).RemoveSet(key)
                Next
                If Not zone Is Nothing Then
                    Dim cname As RecordSet = Nothing
                    ' When TryGetSignatures yields a further set for this name and type, that set is added to
                    ' the same section. lookupZones False in that call limits this to one step.
                    If zone.ZoneData.TryGetSignatures(rec.Name, rec.RecType, cname) Then
                        AddRecordSet(sect, cname, False, True, False, Nothing)
                    End If
                End If
            End If
        End With
        ' lookupZones is True only when a zone was passed in.
        If notify Then NotifyNameRecord(rec, lookupCache, Not zone Is Nothing)
        ' Returns True whether the record started a new set or joined an existing one.
        Return True
    End Function

    ''' <summary>
    ''' Unlike AddRecordToSection, the check here also covers the target section itself, so a set
    ''' whose key is already there is refused rather than merged. Any copy in a later section is
    ''' then removed, the set is appended, and each record goes to NotifyNameRecord when notify is
    ''' set.
    ''' </summary>
    Friend Function AddRecordSet(sect As Integer, rs As RecordSet, notify As Boolean, lookupCache As Boolean, lookupZones As Boolean, zone As ManagedZone) As Boolean
        For i = 1 To sect
            If _sections(i).ContainsSet(rs.Key()) Then Return False
        Next
        For i = sect + 1 To 3
            _sections(i).RemoveSet(rs.Key())
        Next
        _sections(sect).AddRecordSet(rs)
        ' The nested call passes lookupZones False and no zone, so the signature lookup goes at
        ' most one level deep.
        If lookupZones And Not zone Is Nothing Then
            Dim cname As RecordSet = Nothing
            If zone.ZoneData.TryGetSignatures(rs.Key().Name, rs.Key().RecType, cname) Then
                AddRecordSet(sect, cname, False, True, False, Nothing)
            End If
        End If
        If notify Then
            For Each rec In rs
                NotifyNameRecord(rec, lookupCache, lookupZones)
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Only record types that name another host are handled: NS, MD, MF, MB and SRV targets, the
    ''' SOA primary server, and the MX, AFSDB and RT host name. Every other type returns at once.
    ''' </summary>
    Friend Sub NotifyNameRecord(rec As DnsRecord, lookupCache As Boolean, lookupZones As Boolean)
        Dim target As DomName
        Select Case rec.RecType
            Case DNSRecType.NS, DNSRecType.MD, DNSRecType.MF, DNSRecType.MB
                target = CType(rec, DomainRecord).Target
            Case DNSRecType.SOA
                target = CType(rec, SoaRecord).PrimaryServer
            Case DNSRecType.MX, DNSRecType.AFSDB, DNSRecType.RT
                target = CType(rec, NameRecord).HostName
            Case DNSRecType.SRV
                target = CType(rec, SrvRecord).Target
            Case Else
                Exit Sub
        End Select
        ' Walks from the target towards the root and hands the work to the first managed zone
        ' found, which is the one closest to the target; the cache is then not consulted. Example:
        ' for ns1.example.com the keys tried are ns1.example.com, example.com, com and the root.
        If ZoneManager.Zones.Count > 0 Then
            Dim parent = target
            Dim zone As ManagedZone = Nothing
            Do
                If ZoneManager.Zones.TryGetValue(parent, zone) Then
                    zone.AddAddressRecords(Me, target, lookupZones)
                    Exit Sub
                End If
                If parent.IsRoot() Then Exit Do
                parent = parent.Parent()
            Loop
        End If
        ' Reached only when no managed zone encloses the target, or when no zones exist at all.
        If lookupCache Then CacheManager.AddCachedAddresses(Me, target)
    End Sub

    ''' <summary>
    ''' Parses a DNS packet.
    ''' </summary>
    ''' <param name="reader">The reader to parse.</param>
    ''' <param name="result">The resulting packet</param>
    ''' <returns>True if successful; otherwise False</returns>
    Public Shared Function TryParseMessage(reader As RecordReader, ByRef result As DnsMessage2) As Boolean
        ' Reads only the header and the question section. The reader stays in PacketReader,
        ' positioned at the first Answer record, for a later ParseRecords call. result is written
        ' only on success.
        Dim qname As DomName = Nothing
        Dim msg As New DnsMessage2
        msg.PacketReader = reader
        msg.MessageId = reader.ID()
        msg.IsAuthoritative = reader.AA()
        msg.IsRecursive = reader.TC()
        msg.IsRecursionAvailable = reader.RA()
        msg.ResponseCode = reader.RCode()

        ' Only the first question is kept. It needs 4 bytes after the name for type and class, and
        ' the class is skipped unread. Each further question is skipped as a name plus 4 bytes,
        ' and any short read fails the whole parse. With no question at all, the query name stays
        ' unset.
        If reader.SecCt(0) > 0 Then
            If Not reader.TryReadDomain(qname, True) Then Return False
            msg.SetQueryName(qname)
            If reader.Remaining() < 4 Then Return False
            msg.QuestionType = CType(reader.ReadUInt16(), DNSRecType)
            reader.Skip(2)
            For i = 2 To reader.SecCt(0)
                If Not reader.TrySkipDomain() Then Return False
                If Not reader.TrySkip(4) Then Return False
            Next
        End If

        result = msg
        Return True
    End Function

    ''' <summary>
    ''' Delegate to filter reply sections as they are parsed.
    ''' </summary>
    ''' <returns>True to add the record to the packet; a record the filter puts in rec is added instead.</returns>
    Friend Delegate Function RecordVisitor(sect As Integer, num As Integer, ByRef rec As DnsRecord) As Boolean

    ''' <summary>
    ''' Parses records from the packet reader and adds them to this packet.
    ''' </summary>
    Friend Function ParseRecords(doServerLimits As Boolean, filter As RecordVisitor, ttlAdj As Func(Of Integer, Integer)) As Boolean
        ' Reads Answer, Authority and Additional in that order, using the per-section counts from
        ' the header. Each record needs 10 fixed bytes after its name: type at offset 0, class at
        ' 2, TTL at 4 and data length at 8. All of them are peeked before Skip(10).
        Dim rname As DomName = Nothing
        Dim section As Integer = 1
        Do
            Dim rtype As DNSRecType
            For idx = 1 To PacketReader.SecCt(section)
                If Not PacketReader.TryReadDomain(rname, False) OrElse PacketReader.Remaining() < 10 Then GoTo Invalid
                Dim dataLength = PacketReader.PeekUInt16(8)
                If PacketReader.Remaining() < 10 + dataLength Then GoTo Invalid
                rtype = CType(PacketReader.PeekUInt16(0), DNSRecType)
                ' Type 0 and the query-only types 251 to 255 (IXFR, AXFR, MAILB, MAILA, ANY)
                ' cannot be stored records, so they make the message invalid.
                If rtype = 0 Or (rtype > 250 And rtype < 256) Then GoTo Invalid
                If rtype = DNSRecType.OPT Then
                    ' An OPT record is accepted only in Additional, with the root as owner and
                    ' byte 5 of the fixed part (the EDNS version) equal to 0. Its class field
                    ' holds the sender's UDP payload size. It is logged if enabled and skipped,
                    ' never stored.
                    If section <> 3 OrElse Not rname.IsRoot() OrElse PacketReader.PeekByte(5) <> 0 Then GoTo Invalid
                    Dim udpSize As Integer = PacketReader.PeekUInt16(2)
                    If doServerLimits AndAlso ServerHost.Settings.LogEdns0 Then
                        DiagnosticLog.Write(2, "-> EDNS0: UDP payload size = " & udpSize & " bytes", True)
                    End If
                    PacketReader.Skip(10 + dataLength)
                Else
                    ' Any other record must have class 1 (IN).
                    If PacketReader.PeekUInt16(2) <> 1 Then GoTo Invalid
                    Dim ttl = PacketReader.PeekInt32(4)
                    ' ttlAdj gets the raw TTL from the wire; ResolveAnswer uses it to clamp TTLs
                    ' and turn them into expiry values.
                    If Not ttlAdj Is Nothing Then ttl = ttlAdj(ttl)
                    PacketReader.Skip(10)
                    ' DnsRecord.Create gets a reader over exactly dataLength bytes, and a Nothing
                    ' result is treated as invalid data.
                    Dim rec = DnsRecord.Create(rname, rtype, ttl, PacketReader.ReadReader(dataLength), "")
                    If rec Is Nothing Then GoTo Invalid
                    If doServerLimits AndAlso ServerHost.Settings.LogRecords Then DiagnosticLog.Write(3, "-> " & SectionNames(section) & ": " & rec.ToString(ServerHost.Settings.LogIdnNative), True)

                    ' The filter may replace rec through its ByRef argument, and the replacement
                    ' is what gets added. idx is the 1-based position within the section. Records
                    ' added before an invalid one stay in the message.
                    If filter Is Nothing OrElse filter(section, idx, rec) Then
                        _sections(section).AddOrMerge(rec)
                    End If
                End If
            Next
            section += 1
        Loop While section <= 3

        DiagnosticLog.EndEntry()
        Return True

' Any failure ends parsing at that record, and the rest of the packet is left unread.
Invalid:
        If doServerLimits Then DiagnosticLog.Write(3, "-> *** Invalid record data ***", True)

        DiagnosticLog.EndEntry()
        Return False
    End Function

    ''' <summary>
    ''' Checks an upstream reply for queryName and queryType against zoneName, the zone it was asked
    ''' of, keeps only the records that fit, and classifies the reply. The visitor and TTL function
    ''' capture local variables, so hasAnswer, hasSoa, referralNames and the updated queryName, all
    ''' set during ParseRecords, are read afterwards.
    ''' </summary>
    Friend Function ResolveAnswer(clientAddress As SdnsIP, queryName As DomName, queryType As DNSRecType, zoneName As DomName) As ReplyKind
        Dim logEnabled As Boolean = DiagnosticLog.Enabled And ServerHost.Settings.LogOutgoing
        Dim zoneLabelCount As Integer = zoneName.SegmentCount()
        ' baseTtl is minus the seconds since DnsRecord.Epoch, and clampTtl returns baseTtl - ttl,
        ' so stored TTLs are negated expiry moments. Example: 1000 seconds after the epoch, a TTL
        ' of 300 is stored as -1000 - 300 = -1300.
        Dim baseTtl As Integer = -CInt(Timestamp.Now().Subtract(DnsRecord.Epoch).TotalSeconds)
        Dim hasAnswer As Boolean = False
        Dim hasSoa As Boolean = False
        Dim referralNames As HashSet(Of DomName)
        Dim referralZoneName As DomName

        Dim acceptRecord As RecordVisitor =
            Function(sect As Integer, num As Integer, ByRef rec As DnsRecord) As Boolean
                ' Every record outside zoneName is dropped, whatever its section.
                If Not rec.Name.EndsWith(zoneName) Then Return False

                Select Case sect
                    Case 1
                        ' A DNAME applies only before an answer is found, and only when its owner
                        ' is a proper suffix of the current queryName.
                        If rec.RecType = DNSRecType.DNAME AndAlso queryType <> DNSRecType.DNAME Then
                            If hasAnswer Then Return False
                            If rec.Name.Length() >= queryName.Length() Then Return False
                            If Not queryName.EndsWith(rec.Name) Then Return False
                            Dim dname = CType(rec, DomainRecord)
                            Dim newName As DomName = queryName.GetSegments(0, queryName.SegmentCount() - rec.Name.SegmentCount()) & dname.Target
                            If newName.Length() > 255 Then Return False
                            ' The DNAME itself goes straight into Answer. rec is then replaced
                            ' with a synthesized CNAME from the old name to newName, and
                            ' ParseRecords adds that. Later Answer records must follow newName.
                            _sections(1).AddOrMerge(rec)
                            rec = New DomainRecord(queryName, DNSRecType.CNAME, DnsRecord.ExpiryTtl(0), newName, "")
                            queryName = newName
                        ElseIf rec.Name = queryName Then
                            If queryType = DNSRecType.ANY Or queryType = rec.RecType Then
                                hasAnswer = True
                            ElseIf rec.RecType = DNSRecType.CNAME Then
                                If hasAnswer Then Return False
                                queryName = CType(rec, DomainRecord).Target
                                hasAnswer = False
                            Else
                                Return False
                            End If
                        Else
                            Return False
                        End If
                    Case 2
                        ' A referral is accepted only when the first Authority record is an NS
                        ' record for a name below zoneName, that is, with more labels. Later NS
                        ' records must share its owner and add a new target; other owners and
                        ' duplicate targets are dropped.
                        If rec.RecType = DNSRecType.NS Then
                            If referralNames Is Nothing Then
                                If num > 1 Then Return False
                                If rec.Name.SegmentCount() <= zoneLabelCount Then Return False
                                referralZoneName = rec.Name
                                referralNames = New HashSet(Of DomName)
                                referralNames.Add(CType(rec, DomainRecord).Target)
                            ElseIf referralZoneName = rec.Name Then
                                If Not referralNames.Add(CType(rec, DomainRecord).Target) Then Return False
                            Else
                                Return False
                            End If
                        ElseIf rec.RecType = DNSRecType.SOA Then
                            ' An SOA counts only as the first Authority record, with no answer
                            ' found and the final queryName inside the zone.
                            If num > 1 Then Return False
                            If hasAnswer Then Return False
                            If Not queryName.EndsWith(zoneName) Then Return False
                            hasSoa = True
                        Else
                            Return False
                        End If
                    Case 3
                        ' Additional keeps only A and AAAA records, and they are not checked
                        ' against the NS targets.
                        If rec.RecType <> DNSRecType.A AndAlso rec.RecType <> DNSRecType.AAAA Then Return False
                End Select

                ' Unless TrustedFilter matches the client, A and AAAA records whose address matches RemoveFilter are
                ' dropped from every section.
                If ServerHost.Settings.ResponseFilterEnabled AndAlso (rec.RecType = DNSRecType.A Or rec.RecType = DNSRecType.AAAA) AndAlso Not ServerHost.Settings.TrustedFilter.Contains(clientAddress) Then
                    If (rec.RecType = DNSRecType.A AndAlso ServerHost.Settings.RemoveFilter.Contains(CType(rec, ARecord).Address)) OrElse
                       (rec.RecType = DNSRecType.AAAA AndAlso ServerHost.Settings.RemoveFilter.Contains(CType(rec, AaaaRecord).Address)) Then
                        If logEnabled AndAlso ServerHost.Settings.LogRecords Then DiagnosticLog.Write(3, "[Removed by response filtering]", True)
                        Return False
                    End If
                End If

                Return True
            End Function

        Dim clampTtl As Func(Of Integer, Integer) =
            Function(ttl As Integer) As Integer
                ' Each TTL is clamped to the range CacheMinTtl to CacheMaxTtl before baseTtl is applied. Example:
                ' with CacheMinTtl 60 and CacheMaxTtl 86400, a TTL of 30 becomes 60 and a TTL of 100000 becomes
                ' 86400. baseTtl is taken once, so all records of one reply share it.
                If ttl < ServerHost.Settings.CacheMinTtl Then ttl = ServerHost.Settings.CacheMinTtl
                If ttl > ServerHost.Settings.CacheMaxTtl Then ttl = ServerHost.Settings.CacheMaxTtl
                Return baseTtl - ttl
            End Function

        ' A parse failure discards the whole reply, even though some records may already have been
        ' added.
        If Not ParseRecords(logEnabled, acceptRecord, clampTtl) Then
            Return ReplyKind.Discard
        End If

        ' NXDOMAIN is kept only when no answer was found and an SOA was accepted; otherwise it
        ' becomes no_errors. Example: an NXDOMAIN reply that carries only a referral becomes
        ' no_errors and is classified as Referral below.
        If ResponseCode = DnsConstants.DnsResponseCode.nx_domain Then
            If hasAnswer OrElse Not hasSoa Then
                'fix incorrect response code
                ResponseCode = DnsConstants.DnsResponseCode.no_errors
            End If
        End If

        If ServerHost.Settings.CacheEnabled Then
            ' queryName here is the end of any CNAME or DNAME chain followed in the Answer
            ' section.
            CacheManager.CacheReply(Me, queryName, queryType)
        End If

        ' The checks run in order. Any Answer set, even a lone CNAME chain, gives Answer; then
        ' NXDOMAIN or an SOA gives NegativeAnswer; then a referral; then an authoritative empty
        ' reply; otherwise NoData.
        If _sections(1).GetCount() > 0 Then Return ReplyKind.Answer
        If ResponseCode = DnsConstants.DnsResponseCode.nx_domain OrElse hasSoa Then Return ReplyKind.NegativeAnswer
        If Not referralNames Is Nothing Then Return ReplyKind.Referral
        If IsAuthoritative Then Return ReplyKind.NegativeAnswer
        Return ReplyKind.NoData
    End Function

    ''' <summary>
    ''' The visitor never keeps a record, so the message is unchanged. It only notes the first
    ''' Answer record when that record is an SOA owned by name. The parse result is ignored, so an
    ''' SOA read before invalid data is still returned; otherwise the result is Nothing.
    ''' </summary>
    Friend Function FindSoaRecord(name As DomName) As SoaRecord
        Dim found As SoaRecord = Nothing

        Dim matchSoa As RecordVisitor =
            Function(sect As Integer, num As Integer, ByRef rec As DnsRecord) As Boolean
                If sect = 1 AndAlso num = 1 AndAlso rec.RecType = DNSRecType.SOA AndAlso rec.Name = name Then
                    found = CType(rec, SoaRecord)
                End If
                Return False
            End Function

        ParseRecords(DiagnosticLog.Enabled And ServerHost.Settings.LogOutgoing, matchSoa, Nothing)

        Return found
    End Function

    ''' <summary>
    ''' Collects the Answer records in wire order without adding them to the message, and returns
    ''' Nothing if parsing fails. Everything after that only writes to the log.
    ''' </summary>
    Friend Function GetZoneTransferRecords(isZoneList As Boolean) As Generic.List(Of DnsRecord)
        'used to convert zone transfers to individual records
        Dim records As New Generic.List(Of DnsRecord)

        Dim collectRecord As RecordVisitor =
            Function(sect As Integer, num As Integer, ByRef item As DnsRecord) As Boolean
                If sect = 1 Then
                    records.Add(item)
                End If
                Return False
            End Function

        If Not ParseRecords(False, collectRecord, Nothing) Then Return Nothing
        If DiagnosticLog.Enabled And ServerHost.Settings.LogOutgoing And ServerHost.Settings.LogRecords Then
            'show the transfer in logs
            If records.Count >= 2 AndAlso records(1).RecType = DNSRecType.SOA Then
                Dim add As Boolean = True
                Dim serial As SerialNumber = Nothing
                For i = 1 To records.Count - 2
                    Dim rec = records(i)
                    If Not isZoneList Then
                        If rec.RecType = DNSRecType.SOA Then add = Not add
                        DiagnosticLog.Write(3, If(add, "-> Add: ", "-> Delete: ") & rec.ToString(ServerHost.Settings.LogIdnNative), True)
                    ElseIf rec.RecType = DNSRecType.SOA Then
                        add = Not add
                    Else
                        Dim name As DomName
                        Dim show, suspended As Boolean
                        If rec.RecType = DNSRecType.NULL Then
                            name = rec.Name
                            ' A NULL record carries a serial only when it has at least 4 data
                            ' bytes, read from position 0. Bit 0 of the TTL marks a suspended zone.
                            If CType(rec, NullRecord).Data.Length >= 4 Then
                                serial = SerialNumber.FromPosition(CType(rec, NullRecord).Data, 0)
                                suspended = (rec.TTL And 1) = 1
                                show = True
                            Else
                                show = False
                                suspended = False
                            End If
                        ElseIf rec.RecType = DNSRecType.PTR Then
                            name = CType(rec, DomainRecord).Target
                            show = False
                            suspended = False
                        Else
                            Continue For
                        End If
                        If add Then
                            DiagnosticLog.Write(3, "-> Add zone: " & name.ToString(ServerHost.Settings.LogIdnNative) & If(show, " [" & serial & "]", "") & If(suspended, " (suspended)", ""), True)
                        Else
                            DiagnosticLog.Write(3, "-> Delete zone: " & name.ToString(ServerHost.Settings.LogIdnNative), True)
                        End If
                    End If
                Next
            Else
                For Each rec In records
                    DiagnosticLog.Write(3, "-> " & SectionNames(1) & ": " & rec.ToString(ServerHost.Settings.LogIdnNative), True)
                Next
            End If
        End If
        DiagnosticLog.EndEntry()
        Return records
    End Function

    ''' <summary>
    ''' Collects root NS records from Answer, one per distinct target, and A or AAAA records from
    ''' Additional owned by one of those targets. The visitor keeps nothing in the message.
    ''' </summary>
    Friend Function GetZoneAndGlue() As (List(Of DomainRecord), List(Of DnsRecord))
        'returns NS records for the root and the A/AAAA records of their targets
        Dim zones As New Generic.List(Of DomainRecord)
        ' seenNames holds NS targets, so Additional records are matched against target names, not
        ' zone names.
        Dim seenNames As New HashSet(Of DomName)
        Dim glue As New Generic.List(Of DnsRecord)
        Dim glueNames As New HashSet(Of DomName)

        Dim collectZoneAndGlue As RecordVisitor =
            Function(sect As Integer, num As Integer, ByRef rec As DnsRecord) As Boolean
                If sect = 1 AndAlso rec.RecType = DNSRecType.NS Then
                    If rec.Name.IsRoot() Then
                        If seenNames.Add(CType(rec, DomainRecord).Target) Then zones.Add(CType(rec, DomainRecord))
                    End If
                ElseIf sect = 3 Then
                    If rec.RecType = DNSRecType.A OrElse rec.RecType = DNSRecType.AAAA Then
                        If seenNames.Contains(rec.Name) Then
                            glue.Add(rec)
                            glueNames.Add(rec.Name)
                        End If
                    End If
                End If
                Return False
            End Function

        If Not ParseRecords(DiagnosticLog.Enabled And ServerHost.Settings.LogOutgoing, collectZoneAndGlue, Nothing) Then Return (Nothing, Nothing)

        'keep only the name servers that have address records
        Dim i = 0
        ' Drops in place each name server that has no address; i advances only when nothing was
        ' removed. The result is (Nothing, Nothing) when parsing fails or no server has an
        ' address.
        Do While i < zones.Count
            If glueNames.Contains(zones(i).Target) Then
                i += 1
            Else
                zones.RemoveAt(i)
            End If
        Loop

        If zones.Count = 0 Then
            Return (Nothing, Nothing)
        Else
            Return (zones, glue)
        End If
    End Function

    ''' <summary>
    ''' Follows the CNAME records in the Answer section starting from a name.
    ''' </summary>
    Friend Function ResolveCname(name As DomName) As DomName
        ' A single pass in set order, so a link is followed only if its set comes after the
        ' previous one. Example: sets a→b then b→c give c for a, while b→c then a→b give b. Only
        ' the first record of each CNAME set is used.
        For Each rs In _sections(1)
            If rs.Key().RecType = DNSRecType.CNAME AndAlso rs.Key().Name = name Then
                name = CType(rs.First(), DomainRecord).Target
            End If
        Next
        Return name
    End Function

    ''' <summary>
    ''' Creates reply to send to client
    ''' </summary>
    ''' <returns>Reply packet data</returns>
    Public Function GetReplyBytes(req As DnsRequest) As Byte()
        ' NXDOMAIN redirection needs the feature enabled, IsTcpRecursionAllowed true and class IN.
        ' It applies only to A and AAAA queries that have a configured address.
        If ResponseCode = DnsConstants.DnsResponseCode.nx_domain AndAlso ServerHost.Settings.NxDomainEnabled AndAlso req.IsTcpRecursionAllowed() AndAlso req.QueryClass = DnsConstants.QueryClass.[IN] Then
            Dim useRedirect As Boolean
            Select Case req.QueryType
                Case DNSRecType.A
                    ' With NxDomainExceptDnsbl set, a name whose first four labels form an IP address and that has
                    ' more labels after them is not redirected, for example 10.0.0.1.example.com.
                    useRedirect = ServerHost.Settings.NxDomainIPv4 IsNot Nothing AndAlso
                        Not (ServerHost.Settings.NxDomainExceptDnsbl AndAlso req.QueryName.SegmentCount() > 4 AndAlso req.QueryName.GetSegments(0, 4).IsIPAddress())
                Case DNSRecType.AAAA
                    useRedirect = ServerHost.Settings.NxDomainIPv6 IsNot Nothing
                Case Else
                    useRedirect = False
            End Select
            ' Further exceptions: authoritative replies when NxDomainExceptAa is set, names not
            ' starting with www when NxDomainOnlyWww is set, and listed client addresses.
            If useRedirect AndAlso Not (ServerHost.Settings.NxDomainExceptAa And IsAuthoritative) AndAlso
               (Not ServerHost.Settings.NxDomainOnlyWww OrElse req.QueryName.StartsWithWWW()) AndAlso
               Not ServerHost.Settings.NxDomainExceptIPs.Contains(req.ClientIp) Then
                If ServerHost.Settings.NxDomainExceptDomains.Count > 0 Then
                    ' Any parent name of the query, down to level 1, found in NxDomainExceptDomains turns
                    ' redirection off.
                    For Each parentName In req.QueryName.UpToLevel(1)
                        If ServerHost.Settings.NxDomainExceptDomains.ContainsKey(parentName) Then
                            useRedirect = False
                            Exit For
                        End If
                    Next
                End If
                If useRedirect Then
                    ' The replacement message carries the A or AAAA answer with TTL 0 and, when
                    ' NxDomainTxt is set, a TXT record in Additional. It is encoded by this same
                    ' method, and this message's own sections are not used.
                    Dim redirect As New DnsMessage2
                    redirect.IsAuthoritative = IsAuthoritative
                    If req.QueryType = DNSRecType.A Then
                        redirect.AddRecordToSection(1, New ARecord(req.QueryName, 0, ServerHost.Settings.NxDomainIPv4, ""), False, True, Nothing)
                    Else
                        redirect.AddRecordToSection(1, New AaaaRecord(req.QueryName, 0, ServerHost.Settings.NxDomainIPv6, ""), False, True, Nothing)
                    End If
                    If ServerHost.Settings.NxDomainTxt.Length() > 0 Then
                        redirect.AddRecordToSection(3, New ResponseRecord(req.QueryName, DNSRecType.TXT, 0, ServerHost.Settings.NxDomainTxt, ""), False, True, Nothing)
                    End If
                    Return redirect.GetReplyBytes(req)
                End If
            End If
        End If

        If DiagnosticLog.Enabled Then
            If req.QueryType = DNSRecType.AXFR Then
                DiagnosticLog.Write(0, "Sending reply to " & req.ClientIp.ToString() & " about zone transfer for " & req.RawQueryName.ToString(ServerHost.Settings.LogIdnNative) & ":", True)
            ElseIf req.QueryType = DNSRecType.IXFR Then
                DiagnosticLog.Write(0, "Sending reply to " & req.ClientIp.ToString() & " about incremental zone transfer for " & req.RawQueryName.ToString(ServerHost.Settings.LogIdnNative) & ":", True)
            Else
                DiagnosticLog.Write(0, "Sending reply to " & req.ClientIp.ToString() & " about " & ModuleDNSRecTypes.Name(req.QueryType) & "-record for " & req.RawQueryName.ToString(ServerHost.Settings.LogIdnNative) & ":", True)
            End If
            If ResponseCode <> DnsConstants.DnsResponseCode.no_errors Then DiagnosticLog.Write(0, "-> Header: " & DnsConstants.ResponseCodeName(ResponseCode), True)
        End If

        Using builder As New DnsMessageBuilder(req, If(req.EdnsPayloadSize > 0, 11, 0))
            ' Starts from IsRecursive, the TC value taken from the parsed reply, so a truncated
            ' upstream reply stays marked truncated.
            Dim truncated As Boolean = IsRecursive
            ' LccMax applies only when IsTcpRecursionAllowed and LccEnabled are both true;
            ' otherwise -1 is passed to TryAddRecord.
            Dim sizeLimit As Integer = If(req.IsTcpRecursionAllowed() AndAlso ServerHost.Settings.LccEnabled, ServerHost.Settings.LccMax, -1)

            Dim logLines As Generic.List(Of String) = Nothing
            If DiagnosticLog.Enabled AndAlso ServerHost.Settings.LogRecords Then logLines = New Generic.List(Of String)

            ' Required sections run up to lastRequired: Answer alone, or Authority as well when
            ' Answer is empty.
            Dim lastRequired As Integer = 1
            If _sections(1).GetCount() = 0 Then lastRequired = 2

            Dim mapped As SdnsIP = Nothing
            Dim clientAllowed As Boolean = req.IsClientAllowed()
            For sect = 1 To 3
                builder.SaveState()
                For Each rs In _sections(sect)
                    ' Without the DO bit, signatures and denial records are left out unless asked for (RFC 4035 3.2.1).
                    If Not req.DnssecOk AndAlso rs.Key().RecType <> req.QueryType AndAlso {DNSRecType.RRSIG, DNSRecType.NSEC, DNSRecType.NSEC3}.Contains(rs.Key().RecType) Then Continue For
                    ' State is saved at the start of each section, before each set in optional
                    ' sections, and before each record in required ones. On overflow, a required
                    ' section loses only the record that did not fit and sets truncated. An
                    ' optional section loses the whole partial set and leaves truncated alone.
                    ' Example: with Answer empty, an Additional glue set that does not fit is
                    ' dropped whole and TC stays clear.
                    If sect > lastRequired Then builder.SaveState()
                    ' Round-robin order is asked for only in Answer.
                    For Each rec In rs.GetRecords(sect = 1 And ServerHost.Settings.RoundRobin)
                        If sect <= lastRequired Then builder.SaveState()
                        Dim outRec As DnsRecord
                        'is address mapping on?
                        If clientAllowed AndAlso rec.RecType = DNSRecType.A AndAlso ServerHost.Settings.NatAliases.TryGetValue(CType(CType(rec, ARecord).Address, SdnsIP), mapped) Then
                            outRec = New ARecord(rec.Name, rec.TTL, CType(mapped, SdnsIPv4), "")
                        ElseIf clientAllowed AndAlso rec.RecType = DNSRecType.AAAA AndAlso ServerHost.Settings.NatAliases.TryGetValue(CType(CType(rec, AaaaRecord).Address, SdnsIP), mapped) Then
                            outRec = New AaaaRecord(rec.Name, rec.TTL, CType(mapped, SdnsIPv6), "")
                        Else
                            outRec = rec
                        End If

                        If Not logLines Is Nothing Then logLines.Add("-> " & SectionNames(sect) & ": " & outRec.ToString(ServerHost.Settings.LogIdnNative))

                        If Not builder.TryAddRecord(sect, outRec, sizeLimit) Then
                            builder.RestoreState()
                            If sect <= lastRequired Then truncated = True
                            ' The first record that does not fit ends the whole reply, and later
                            ' sets and sections are not tried.
                            GoTo Finished
                        End If
                    Next
                Next
            Next
Finished:
            If Not logLines Is Nothing Then
                ' logLines also holds lines for records that were rolled back. Every dropped
                ' record comes after all kept ones, so the first lines, as many as the builder
                ' kept, match the reply.
                Dim lastLine As Integer = builder.GetCountAt(1) + builder.GetCountAt(2) + builder.GetCountAt(3) - 1
                For i = 0 To lastLine
                    DiagnosticLog.Write(1, logLines(i), True)
                Next
            End If

            ' The OPT record goes after all sections, and only when the request used EDNS.
            If req.EdnsPayloadSize > 0 Then
                builder.AddOptRecord(req.DnssecOk)
                If ServerHost.Settings.LogEdns0 Then DiagnosticLog.Write(0, "-> EDNS0: UDP payload size = " & ServerHost.Settings.EdnsPayload & " bytes" & If(req.DnssecOk, ", DNSSEC OK", ""), True)
            End If

            Dim flags As DnsMessageBuilder.DnsFlags = DnsMessageBuilder.DnsFlags.Response
            If IsAuthoritative Then flags = flags Or DnsMessageBuilder.DnsFlags.Authoritative
            If truncated Then flags = flags Or DnsMessageBuilder.DnsFlags.Truncated
            If req.IsTcp Then flags = flags Or DnsMessageBuilder.DnsFlags.RecursionDesired
            If req.IsRecursionAllowed Then flags = flags Or DnsMessageBuilder.DnsFlags.RecursionAvailable

            DiagnosticLog.EndEntry()

            ' Assigning to the function name sets the result; the Using block then disposes the
            ' builder.
            GetReplyBytes = builder.BuildReply(req, flags, DnsConstants.DnsOpCode.Query, ResponseCode)
        End Using
    End Function

    ''' <summary>
    ''' Finds the NS set for name in Authority and, for each target, its AAAA and then A records in
    ''' Additional, for each enabled address family. A target with no set of a family gets a single
    ''' entry made from the target and True (AAAA branch) or False (A branch). An empty list is
    ''' returned when Authority has no NS set for name.
    ''' </summary>
    Public Function GetAddressesForNames(name As DomName) As List(Of AddressEntry)
        'returns the AAAA and A addresses of the name servers of a name

        Dim result As New List(Of AddressEntry)

        Dim nsSet As RecordSet = Nothing
        If Not _sections(2).TryGetSetByName(name, DNSRecType.NS, nsSet) Then Return result

        For Each rec In nsSet
            Dim target = CType(rec, DomainRecord).Target
            If ServerHost.Settings.OutboundViaIPv6 Then
                Dim found As RecordSet = Nothing
                If _sections(3).TryGetSetByName(target, DNSRecType.AAAA, found) Then
                    For Each addr In found
                        result.Add(New AddressEntry(target, CType(CType(addr, AaaaRecord).Address, SdnsIP)))
                    Next
                Else
                    'no address found
                    result.Add(New AddressEntry(target, True))
                End If
            End If
            If ServerHost.Settings.OutboundViaIPv4 Then
                Dim found As RecordSet = Nothing
                If _sections(3).TryGetSetByName(target, DNSRecType.A, found) Then
                    For Each addr In found
                        result.Add(New AddressEntry(target, CType(CType(addr, ARecord).Address, SdnsIP)))
                    Next
                Else
                    'no address found
                    result.Add(New AddressEntry(target, False))
                End If
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Copy records from another packet into this one
    ''' </summary>
    ''' <param name="other">Packet to copy from</param>
    Public Sub CopyFrom(ByRef other As DnsMessage2)
        ' NXDOMAIN is taken over from other but never cleared here.
        If other.ResponseCode = DnsConstants.DnsResponseCode.nx_domain Then Me.ResponseCode = DnsConstants.DnsResponseCode.nx_domain

        ' Answer sets from other are appended only when their key is absent. Existing sets are
        ' kept whole, and no cross-section checks are made.
        For Each rs In other._sections(1)
            If Not Me._sections(1).ContainsSet(rs.Key()) Then Me._sections(1).AddRecordSet(rs)
        Next

        With Me._sections(2)
            ' Authority keeps only NSEC, NSEC3 and the RRSIG sets whose Covers is NSEC or NSEC3. All
            ' other sets are dropped, and the other message's sets are added where absent.
            .RemoveWhere(Function(key As RecordKey) key.RecType <> DNSRecType.NSEC AndAlso key.RecType <> DNSRecType.NSEC3 AndAlso (key.RecType <> DNSRecType.RRSIG OrElse (key.Covers <> DNSRecType.NSEC AndAlso Not key.Covers = DNSRecType.NSEC3)))
        End With
        For Each rs In other._sections(2)
            If Not Me._sections(2).ContainsSet(rs.Key()) Then Me._sections(2).AddRecordSet(rs)
        Next
        ' Additional is replaced entirely by other's sets.
        Me._sections(3).Clear()
        For Each rs In other._sections(3)
            Me._sections(3).AddRecordSet(rs)
        Next
    End Sub

    ''' <summary>
    ''' creates a copy
    ''' </summary>
    Friend Function Clone() As DnsMessage2
        ' Only the record sets of sections 1 to 3 are copied. Header fields, the query name,
        ' PacketReader and HasPendingChange keep their defaults.
        Dim result As New DnsMessage2
        For i = 1 To 3
            For Each rs In Me._sections(i)
                result._sections(i).AddRecordSet(rs)
            Next
        Next
        Return result
    End Function


    ''' <summary>
    ''' A list view over one record set, where Index is the set's position in _sectionBounds. Reads
    ''' and writes go to the shared _records, and Insert and RemoveAt shift every later bound so
    ''' other sets keep their ranges.
    ''' </summary>
    Private Structure SectionRecordList
        Implements Generic.IList(Of DnsRecord)

        Friend ReadOnly Index As Integer
        Friend ReadOnly Owner As DnsMessage2
        Public Sub New(index As Integer, owner As DnsMessage2)
            Me.Index = index
            Me.Owner = owner
        End Sub
        ''' <summary>Offset of the record set in the record list</summary>
        Private Function GetOffset() As Integer
            Return Owner._sectionBounds(Index)
        End Function
        Public ReadOnly Property Count As Integer Implements Generic.ICollection(Of DnsRecord).Count
            Get
                ' Count is the gap to the next bound; the end bound in _sectionBounds makes this
                ' work for the last set too.
                Return Owner._sectionBounds(Index + 1) - GetOffset()
            End Get
        End Property

        Default Public Property Item(position As Integer) As DnsRecord Implements Generic.IList(Of DnsRecord).Item
            Get
                If position < 0 OrElse position >= Count Then Throw New IndexOutOfRangeException
                Return Owner._records(GetOffset() + position)
            End Get
            Set(value As DnsRecord)
                If position < 0 OrElse position >= Count Then Throw New IndexOutOfRangeException
                Owner._records(GetOffset() + position) = value
            End Set
        End Property

        Public ReadOnly Property IsReadOnly As Boolean Implements Generic.ICollection(Of DnsRecord).IsReadOnly
            Get
                Return False
            End Get
        End Property

        Public Sub Insert(position As Integer, rec As DnsRecord) Implements Generic.IList(Of DnsRecord).Insert
            If position < 0 OrElse position > Count Then Throw New IndexOutOfRangeException
            Owner._records.Insert(GetOffset() + position, rec)
            ' Example: with bounds {0, 2, 3}, adding a record at the end of set 0 puts it at index
            ' 2 and makes the bounds {0, 3, 4}.
            For i = Index + 1 To Owner._sectionBounds.Count - 1
                Owner._sectionBounds(i) += 1
            Next
        End Sub

        Public Sub Add(item As DnsRecord) Implements Generic.ICollection(Of DnsRecord).Add
            Insert(Count, item)
        End Sub

        Public Sub RemoveAt(position As Integer) Implements Generic.IList(Of DnsRecord).RemoveAt
            If position < 0 OrElse position >= Count Then Throw New IndexOutOfRangeException
            Owner._records.RemoveAt(GetOffset() + position)
            For i = Index + 1 To Owner._sectionBounds.Count - 1
                Owner._sectionBounds(i) -= 1
            Next
        End Sub

        ''' <summary>
        ''' Removes from the front one record at a time so each removal updates the bounds; the
        ''' set's own bound entry stays in place.
        ''' </summary>
        Public Sub Clear() Implements Generic.ICollection(Of DnsRecord).Clear
            While Count > 0
                RemoveAt(0)
            End While
        End Sub

        Public Sub CopyTo(array() As DnsRecord, arrayIndex As Integer) Implements Generic.ICollection(Of DnsRecord).CopyTo
            For i = 0 To Count - 1
                array(arrayIndex + i) = Owner._records(GetOffset() + i)
            Next
        End Sub

        ''' <summary>
        ''' Searching by value is not supported: IndexOf, Contains and Remove all throw.
        ''' </summary>
        Public Function IndexOf(item As DnsRecord) As Integer Implements Generic.IList(Of DnsRecord).IndexOf
            Throw New NotSupportedException()
        End Function

        Public Function Contains(item As DnsRecord) As Boolean Implements Generic.ICollection(Of DnsRecord).Contains
            Throw New NotSupportedException()
        End Function

        Public Function Remove(item As DnsRecord) As Boolean Implements Generic.ICollection(Of DnsRecord).Remove
            Throw New NotSupportedException()
        End Function

        Public Iterator Function GetEnumerator() As Generic.IEnumerator(Of DnsRecord) Implements Generic.IEnumerable(Of DnsRecord).GetEnumerator
            For i = 0 To Count - 1
                Yield Owner._records(GetOffset() + i)
            Next
        End Function

        Private Function GetNonGenericEnumerator() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Structure


    ''' <summary>
    ''' Represents the record sets in a specific section of a packet
    ''' </summary>
    Friend Structure Section
        Implements Generic.IEnumerable(Of RecordSet)

        Friend ReadOnly Index As Integer
        Friend ReadOnly Owner As DnsMessage2
        ''' <summary>
        ''' Position in _sectionBounds of this section's first set. Earlier sections update it when
        ''' they add or remove sets.
        ''' </summary>
        Friend Start As Integer
        Public Sub New(sect As Integer, owner As DnsMessage2)
            Index = sect
            Me.Owner = owner
        End Sub

        Private Function GetRecordList(position As Integer) As SectionRecordList
            ' position may equal GetCount(), one past the last set.
            If position < 0 OrElse position > GetCount() Then Throw New IndexOutOfRangeException
            Return New SectionRecordList(Start + position, Owner)
        End Function

        ''' <summary>Gets a record set at a specific index.</summary>
        ''' <param name="position">Index of the record set.</param>
        ''' <returns>The record set.</returns>
        Public Function GetRecordSet(position As Integer) As RecordSet
            Return New RecordSet(GetRecordList(position))
        End Function

        Friend Function GetFirstRecordSet() As RecordSet
            Return GetRecordSet(0)
        End Function

        ''' <summary>Index of the last record set of the section</summary>
        Private Function GetLastIndex() As Integer
            ' Section 3 ends just before the end bound, and the others end just before the next
            ' section's Start. An empty section gives Start - 1, so GetCount returns 0.
            Return (If(Index = 3, Owner._sectionBounds.Count - 1, Owner._sections(Index + 1).Start) - 1)
        End Function

        ''' <summary>
        ''' Gets the number of record sets in the section.
        ''' </summary>
        Public Function GetCount() As Integer
            Return GetLastIndex() - Start + 1
        End Function

        ''' <summary>Add a record as a new record set at the end of the section.</summary>
        Public Sub AddRecord(rec As DnsRecord)
            ' Duplicates the bound after the last set, which makes an empty set at the end of the
            ' section. It then moves later sections' Start up by one and adds the record to that
            ' set, which shifts later bounds. Example: from bounds {0}, adding to Answer gives {0,
            ' 0}, sets Authority and Additional Start to 1, then gives {0, 1}.
            Owner._sectionBounds.Insert(GetLastIndex() + 1, Owner._sectionBounds(GetLastIndex() + 1))
            For i = Index + 1 To 3
                Owner._sections(i).Start += 1
            Next
            Dim list = New SectionRecordList(GetLastIndex(), Owner)
            list.Add(rec)
        End Sub

        Public Sub AddRecordSet(rs As RecordSet)
            ' Works like AddRecord but copies every record of rs into the new set.
            Owner._sectionBounds.Insert(GetLastIndex() + 1, Owner._sectionBounds(GetLastIndex() + 1))
            For i = Index + 1 To 3
                Owner._sections(i).Start += 1
            Next
            Dim list = New SectionRecordList(GetLastIndex(), Owner)
            For Each rec In rs
                list.Add(rec)
            Next
        End Sub

        Friend Function FindSetIndex(key As RecordKey) As Integer
            For i = Start To GetLastIndex()
                ' A set is identified by the key of its first record, so each set must hold at
                ' least one record. The result is the position relative to Start, or -1.
                If Owner._records(Owner._sectionBounds(i)).GetKey() = key Then Return i - Start
            Next
            Return -1
        End Function

        Friend Function ContainsSet(key As RecordKey) As Boolean
            Return FindSetIndex(key) >= 0
        End Function

        Friend Function TryGetSet(key As RecordKey, ByRef rs As RecordSet) As Boolean
            Dim position = FindSetIndex(key)
            If position < 0 Then Return False
            rs = GetRecordSet(position)
            Return True
        End Function

        Friend Function TryGetSetByName(name As DomName, type As DNSRecType, ByRef rs As RecordSet) As Boolean
            Return TryGetSet(New RecordKey(name, type), rs)
        End Function

        Friend Sub RemoveSetAt(position As Integer)
            ' Clearing first leaves the set empty, so its start bound equals the next one and can
            ' be removed without moving any records.
            GetRecordList(position).Clear()
            Owner._sectionBounds.RemoveAt(Start + position)
            For i = Index + 1 To 3
                Owner._sections(i).Start -= 1
            Next
        End Sub

        Friend Function RemoveSet(key As RecordKey) As Boolean
            Dim position = FindSetIndex(key)
            If position < 0 Then Return False
            RemoveSetAt(position)
            Return True
        End Function

        Friend Sub RemoveWhere(predicate As Predicate(Of RecordKey))
            Dim i = 0
            ' i advances only when nothing is removed, because a removal moves the next set into
            ' position i.
            While i < GetCount()
                If predicate(Owner._records(Owner._sectionBounds(Start + i)).GetKey()) Then
                    RemoveSetAt(i)
                Else
                    i += 1
                End If
            End While
        End Sub

        ''' <summary>Deletes all record sets and records</summary>
        Friend Sub Clear()
            While GetCount() > 0
                RemoveSetAt(0)
            End While
        End Sub

        ''' <summary>Adds a record to the matching record set in the section, or as a new record set.</summary>
        Friend Function AddOrMerge(rec As DnsRecord) As Boolean
            Dim rs As RecordSet = Nothing
            ' A merge returns rs.Add's result, while a new set always returns True.
            If TryGetSet(rec.GetKey(), rs) Then
                Return rs.Add(rec)
            Else
                AddRecord(rec)
                Return True
            End If
        End Function

        ''' <summary>
        ''' Enumerates all the record sets in the section
        ''' </summary>
        Public Iterator Function GetEnumerator() As Generic.IEnumerator(Of RecordSet) Implements Generic.IEnumerable(Of RecordSet).GetEnumerator
            ' Sets are built on demand from their current positions, and GetCount is read once
            ' when the loop starts.
            For i = 0 To GetCount() - 1
                Yield GetRecordSet(i)
            Next
        End Function

        Private Function GetNonGenericEnumerator() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Structure

End Class
