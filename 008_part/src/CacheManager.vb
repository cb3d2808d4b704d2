Imports WelviLix.SimpleDNS

''' <summary>
''' The DNS cache: record sets from other servers' replies, each record with an absolute TTL (see
''' DnsRecord.CurrentTtl), kept until they expire or the cache is cleared.
''' </summary>
Friend Module CacheManager

    Private ReadOnly Sets As New Dictionary(Of RecordKey, List(Of DnsRecord))
    Private ReadOnly NegativeAnswers As New Dictionary(Of RecordKey, DnsMessage2)

    Friend Function RecordsCachedCount() As Integer
        SyncLock Sets
            Return Sets.Values.Sum(Function(l) l.Count)
        End SyncLock
    End Function

    Friend Sub Clear()
        SyncLock Sets
            Sets.Clear()
            NegativeAnswers.Clear()
        End SyncLock
    End Sub

    ''' <summary>Keeps the record sets of a reply (as ResolveAnswer filtered it) for name and type.</summary>
    Friend Sub CacheReply(ByVal msg As DnsMessage2, ByVal name As DomName, ByVal recType As DNSRecType)
        SyncLock Sets
            For sect = 1 To 3
                For Each rs In msg._sections(sect)
                    If Sets.Count < ServerHost.Settings.CacheMaxRecords Then Sets(rs.Key()) = rs.ToList()
                Next
            Next
            If msg._sections(1).GetCount() = 0 Then NegativeAnswers(New RecordKey(name, recType)) = CopyOf(msg)
        End SyncLock
    End Sub

    ''' <summary>The live records of a set, Nothing when absent or expired.</summary>
    Private Function GetSet(ByVal key As RecordKey) As List(Of DnsRecord)
        Dim l As List(Of DnsRecord) = Nothing
        If Not Sets.TryGetValue(key, l) Then Return Nothing
        If l.Any(Function(r) r.CurrentTtl() = 0) Then
            Sets.Remove(key)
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
            Dim neg As DnsMessage2 = Nothing
            If NegativeAnswers.TryGetValue(New RecordKey(name, recType), neg) Then
                Dim soaSet = neg._sections(2).FirstOrDefault()
                If soaSet Is Nothing OrElse soaSet.First().CurrentTtl() > 0 Then Return CopyOf(neg)
                NegativeAnswers.Remove(New RecordKey(name, recType))
            End If
            Return Nothing
        End SyncLock
    End Function

    Private Function CopyOf(ByVal msg As DnsMessage2) As DnsMessage2
        Dim c = msg.Clone()
        c.ResponseCode = msg.ResponseCode
        Return c
    End Function

    ''' <summary>The root name server records the cache holds.</summary>
    Friend Function GetRootServers() As IEnumerable(Of DnsRecord)
        SyncLock Sets
            Return If(GetSet(New RecordKey(DomName.Root, DNSRecType.NS)), New List(Of DnsRecord)).ToList()
        End SyncLock
    End Function

End Module
