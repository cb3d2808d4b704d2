Imports WelviLix.SimpleDNS

''' <summary>
''' The DNS cache: record sets from other servers' replies, each record with an absolute TTL (see
''' DnsRecord.CurrentTtl), and negative answers, kept until they expire or the cache is cleared.
''' Beside it, the root hints: the root name servers and their addresses that recursion starts from.
''' </summary>
Friend Module CacheManager

    Private ReadOnly Sets As New Dictionary(Of RecordKey, List(Of DnsRecord))
    ''' <summary>The records in Sets, which CacheMaxRecords limits.</summary>
    Private RecordCount As Integer
    ''' <summary>Keyed by name and type, or by name and ANY when the name does not exist.</summary>
    Private ReadOnly NegativeAnswers As New Dictionary(Of RecordKey, NegativeEntry)
    Private RootHints As List(Of DnsRecord)

    ''' <summary>A negative reply (its SOA in Authority) and when it stops counting.</summary>
    Private NotInheritable Class NegativeEntry
        Friend Reply As DnsMessage2
        Friend Expires As Timestamp
    End Class

    ''' <summary>The root hints file in the data folder; without it the built-in copy (resource named_root).</summary>
    Friend Const RootHintsFile As String = "named.root"

    Friend Function RecordsCachedCount() As Integer
        SyncLock Sets
            Return RecordCount
        End SyncLock
    End Function

    Friend Sub Clear()
        SyncLock Sets
            Sets.Clear()
            RecordCount = 0
            NegativeAnswers.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Keeps the record sets of a reply (as ResolveAnswer filtered it) and, when it says that name
    ''' (the end of any CNAME chain) has no records of the type or does not exist, the negative
    ''' answer, for the SOA's negative TTL up to CacheMaxNegativeTtl.
    ''' </summary>
    Friend Sub CacheReply(ByVal msg As DnsMessage2, ByVal name As DomName, ByVal recType As DNSRecType)
        SyncLock Sets
            For sect = 1 To 3
                For Each rs In msg._sections(sect)
                    Dim l = rs.ToList(), old As List(Of DnsRecord) = Nothing
                    If Sets.TryGetValue(rs.Key(), old) OrElse RecordCount < ServerHost.Settings.CacheMaxRecords Then
                        RecordCount += l.Count - If(old Is Nothing, 0, old.Count)
                        Sets(rs.Key()) = l
                    End If
                Next
            Next
            If msg._sections(1).Any(Function(rs) rs.Key().Name = name) Then Exit Sub
            Dim soaSet = msg._sections(2).FirstOrDefault(Function(rs) rs.Key().RecType = DNSRecType.SOA)
            Dim nx = msg.ResponseCode = DnsConstants.DnsResponseCode.nx_domain
            If soaSet Is Nothing AndAlso Not nx Then Exit Sub
            Dim ttl = ServerHost.Settings.CacheMaxNegativeTtl
            Dim neg As New DnsMessage2 With {.ResponseCode = msg.ResponseCode}
            If soaSet IsNot Nothing Then
                Dim soa = DirectCast(soaSet.First(), SoaRecord)
                ttl = Math.Min(ttl, Math.Min(soa.CurrentTtl(), soa.MinimumTTL))
                neg.AddRecordSet(2, soaSet, False, False, False, Nothing)
            End If
            NegativeAnswers(New RecordKey(name, If(nx, DNSRecType.ANY, recType))) = New NegativeEntry With {.Reply = neg, .Expires = Timestamp.Now().AddSeconds(ttl)}
        End SyncLock
    End Sub

    ''' <summary>The live records of a set, Nothing when absent or expired.</summary>
    Private Function GetSet(ByVal key As RecordKey) As List(Of DnsRecord)
        Dim l As List(Of DnsRecord) = Nothing
        If Not Sets.TryGetValue(key, l) Then Return Nothing
        If l.Any(Function(r) r.CurrentTtl() = 0) Then
            Sets.Remove(key)
            RecordCount -= l.Count
            Return Nothing
        End If
        Return l
    End Function

    ''' <summary>The cached addresses of a name a record in msg points to, added as additional data.</summary>
    Friend Sub AddCachedAddresses(ByVal msg As DnsMessage2, ByVal target As DomName)
        SyncLock Sets
            For Each t In {DNSRecType.A, DNSRecType.AAAA}
                Dim l = GetSet(New RecordKey(target, t))
                If l IsNot Nothing Then msg.AddRecordSet(3, New RecordSet(l.ToList()), False, False, False, Nothing)
            Next
        End SyncLock
    End Sub

    ''' <summary>An answer from the cache: the set (or a CNAME to follow), or a cached negative answer.</summary>
    Friend Function Lookup(ByVal name As DomName, ByVal recType As DNSRecType) As DnsMessage2
        SyncLock Sets
            Dim l = GetSet(New RecordKey(name, recType))
            If l Is Nothing AndAlso recType <> DNSRecType.CNAME Then l = GetSet(New RecordKey(name, DNSRecType.CNAME))
            If l IsNot Nothing Then
                Dim msg As New DnsMessage2
                msg.AddRecordSet(1, New RecordSet(l.ToList()), False, False, False, Nothing)
                Return msg
            End If
            For Each key In {New RecordKey(name, recType), New RecordKey(name, DNSRecType.ANY)}
                Dim neg As NegativeEntry = Nothing
                If Not NegativeAnswers.TryGetValue(key, neg) Then Continue For
                If neg.Expires <= Timestamp.Now() Then
                    NegativeAnswers.Remove(key)
                    Continue For
                End If
                Dim c = neg.Reply.Clone()
                c.ResponseCode = neg.Reply.ResponseCode
                Return c
            Next
            Return Nothing
        End SyncLock
    End Function

    ''' <summary>The root name server records the cache holds, else those of the root hints.</summary>
    Friend Function GetRootServers() As IEnumerable(Of DnsRecord)
        SyncLock Sets
            Dim l = GetSet(New RecordKey(DomName.Root, DNSRecType.NS))
            If l IsNot Nothing Then Return l.ToList()
        End SyncLock
        Return GetRootHints().Where(Function(r) r.RecType = DNSRecType.NS).ToList()
    End Function

    ''' <summary>
    ''' The root hints, read on first use from the data folder's named.root (a zone file: the root
    ''' NS records and the A/AAAA records of their targets) or the built-in copy.
    ''' </summary>
    Friend Function GetRootHints() As List(Of DnsRecord)
        If RootHints IsNot Nothing Then Return RootHints
        Dim file = IO.Path.Combine(ServerHost.DataDirectory, RootHintsFile)
        Dim text As String = Nothing
        Try
            text = If(IO.File.Exists(file), IO.File.ReadAllText(file), StringResources.GetNamedRoot())
        Catch ex As Exception
            ServerHost.LogEvent(EventLogEntryType.Warning, 110, "No root hints: " & ex.Message, "")
        End Try
        Dim hints = If(text Is Nothing, New List(Of DnsRecord), RecordTools.ParseZoneText(text, DomName.Root, True).Records)
        SetRootHints(hints)
        Return RootHints
    End Function

    ''' <summary>Replaces the root hints (the root NS records and their addresses; others are left out).</summary>
    Friend Sub SetRootHints(ByVal records As IEnumerable(Of DnsRecord))
        RootHints = records.Where(Function(r) (r.RecType = DNSRecType.NS AndAlso r.Name.IsRoot()) OrElse r.RecType = DNSRecType.A OrElse r.RecType = DNSRecType.AAAA).ToList()
    End Sub

    ''' <summary>The addresses the cache or the root hints hold for a name (IPv4 and/or IPv6 as outbound queries use).</summary>
    Friend Function GetAddresses(ByVal name As DomName) As List(Of SdnsIP)
        Dim result As New List(Of SdnsIP)
        Dim types As New List(Of DNSRecType)
        If ServerHost.Settings.OutboundViaIPv4 Then types.Add(DNSRecType.A)
        If ServerHost.Settings.OutboundViaIPv6 Then types.Add(DNSRecType.AAAA)
        For Each t In types
            Dim l As List(Of DnsRecord)
            SyncLock Sets
                l = GetSet(New RecordKey(name, t))
            End SyncLock
            If l Is Nothing Then l = GetRootHints().Where(Function(r) r.RecType = t AndAlso r.Name = name).ToList()
            result.AddRange(l.Select(Function(r) If(t = DNSRecType.A, CType(DirectCast(r, ARecord).Address, SdnsIP), DirectCast(r, AaaaRecord).Address)))
        Next
        Return result
    End Function

    ''' <summary>
    ''' The closest zone above or at name whose name servers the cache knows (else the root and its
    ''' hints), with the servers' addresses; a server without a known address gives an entry
    ''' without one.
    ''' </summary>
    Friend Function FindServers(ByVal name As DomName) As (Zone As DomName, Servers As List(Of AddressEntry))
        Dim zone = name
        Dim ns As IEnumerable(Of DnsRecord)
        Do
            SyncLock Sets
                ns = GetSet(New RecordKey(zone, DNSRecType.NS))
            End SyncLock
            If ns IsNot Nothing OrElse zone.IsRoot() Then Exit Do
            zone = zone.Parent()
        Loop
        If ns Is Nothing Then ns = GetRootServers()
        Dim servers As New List(Of AddressEntry)
        For Each r In ns
            Dim target = DirectCast(r, DomainRecord).Target
            Dim addresses = GetAddresses(target)
            If addresses.Count = 0 Then servers.Add(New AddressEntry(target, False))
            servers.AddRange(addresses.Select(Function(a) New AddressEntry(target, a)))
        Next
        Return (zone, servers)
    End Function

    ''' <summary>
    ''' Writes the cache in the cache viewer's snapshot format: per name (wire form, lower case) a
    ''' VZInt count of entries, each: VZInt type, Int32 TTL left, NX flag, VZInt data length and the
    ''' RDATA (names uncompressed). A negative entry has NX set and no data; type ANY (255) for a
    ''' name that does not exist.
    ''' </summary>
    Friend Sub WriteSnapshot(ByVal fileName As String)
        Dim byName As New Dictionary(Of DomName, List(Of (Type As DNSRecType, Ttl As Integer, NX As Boolean, Data As Byte())))
        Dim add = Sub(name As DomName, entry As (DNSRecType, Integer, Boolean, Byte()))
                      Dim l As List(Of (Type As DNSRecType, Ttl As Integer, NX As Boolean, Data As Byte())) = Nothing
                      If Not byName.TryGetValue(name.ToLower(), l) Then
                          l = New List(Of (Type As DNSRecType, Ttl As Integer, NX As Boolean, Data As Byte()))
                          byName.Add(name.ToLower(), l)
                      End If
                      l.Add(entry)
                  End Sub
        SyncLock Sets
            For Each kv In Sets
                For Each r In kv.Value
                    If r.CurrentTtl() > 0 Then add(kv.Key.Name, (r.RecType, r.CurrentTtl(), False, r.GetDataBytes()))
                Next
            Next
            For Each kv In NegativeAnswers
                Dim left = CInt(kv.Value.Expires.Subtract(Timestamp.Now()).TotalSeconds)
                If left > 0 Then add(kv.Key.Name, (kv.Key.RecType, left, True, New Byte() {}))
            Next
        End SyncLock
        Dim b As New BABuilder
        For Each kv In byName
            b.AppendDomName(kv.Key)
            b.AppendVZInt(kv.Value.Count)
            For Each e In kv.Value
                b.AppendVZInt(e.Type)
                b.AppendNum(e.Ttl)
                b.AppendBool(e.NX)
                b.AppendVZInt(e.Data.Length)
                b.Append(e.Data)
            Next
        Next
        IO.File.WriteAllBytes(fileName, b.ToBytes())
    End Sub

End Module
