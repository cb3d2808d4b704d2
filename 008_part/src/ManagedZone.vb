Imports WelviLix.SimpleDNS

''' <summary>
''' A zone hosted here: primary (its records are edited here) or secondary (PrimaryIP set; the
''' records come from the master). Answers queries from its records and keeps them in the
''' database, one row per saved version.
''' </summary>
Partial Friend NotInheritable Class ManagedZone
    Inherits QueryItem

    Friend DBIndex As Integer
    Friend ZoneSettings As ZoneConfig
    ''' <summary>The current records; Nothing for a secondary that has none yet.</summary>
    Friend ZoneData As ZoneRecords
    Friend DnsSecKeys As New List(Of DnssecUtil.DnsKey)
    Private ReadOnly ChangeLock As New Object

    Friend Sub New(ByVal name As DomName, ByVal primaryIP As SdnsIP, ByVal group As Integer)
        MyBase.New(name)
        ZoneSettings = New ZoneConfig(name) With {.PrimaryIP = primaryIP, .Group = group}
    End Sub

    Friend ReadOnly Property Name As DomName
        Get
            Return ZoneName
        End Get
    End Property

    Friend Function GetRecordSet() As ZoneRecords
        Return If(ZoneData, New ZoneRecords(Enumerable.Empty(Of DnsRecord)()))
    End Function

    Friend Sub LoadFromDB(ByVal data As Byte())
        LoadNewRecords(ZoneDataCodec.DbDecode(data))
    End Sub

    ''' <summary>Takes records as the zone's data without saving them; Nothing leaves it empty.</summary>
    Friend Sub LoadNewRecords(ByVal records As IEnumerable(Of DnsRecord))
        ZoneData = If(records Is Nothing, Nothing, New ZoneRecords(records))
        Soa = If(ZoneData Is Nothing, Nothing, ZoneData.Soa)
    End Sub

    Friend Overrides Function IsSuspended() As Boolean
        Return ZoneSettings.Suspended
    End Function

    Friend Sub SetSuspended(ByVal value As Boolean)
        ZoneSettings.Suspended = value
        SaveZoneSettings()
        ZoneList.OnZoneChanged(Me)
    End Sub

    Friend Sub SaveZoneSettings()
        Database.Modify("UPDATE zone SET settings=@p2 WHERE id=@p1", DBIndex, JsonMapX.Serialize(Of ZoneConfig)(ZoneSettings).EncodeJson(True, 0))
    End Sub

    ''' <summary>The hourly pass: a secondary's last refresh is kept for the next start.</summary>
    Friend Sub UpdateLastQueue()
        If ZoneSettings.IsSecondary() AndAlso LastRefresh > #1/1/1970# Then
            Database.Modify("UPDATE zone SET lastrefresh=@p2 WHERE id=@p1", DBIndex, LastRefresh)
        End If
    End Sub

#Region "Changes"

    ''' <summary>
    ''' Replaces the records with those producer returns for the current ones (Nothing: no change),
    ''' saves them as a new version with note and tells the secondaries.
    ''' </summary>
    Friend Function UpdateRecordsAsync(ByVal note As String, ByVal producer As Func(Of ZoneChangeContext, IEnumerable(Of DnsRecord))) As Task
        SyncLock ChangeLock
            Dim records = producer(New ZoneChangeContext(Me, GetRecordSet()))
            If records IsNot Nothing Then
                SetRecords(records, note)
                OnRecordsChanged(True)
            End If
        End SyncLock
        Return Task.CompletedTask
    End Function

    ''' <summary>Adds a record to a primary zone; an empty value on success, else the reason.</summary>
    Friend Async Function AddRecordAsync(ByVal rec As DnsRecord, ByVal changedBy As String) As Task(Of TextValue)
        If ZoneSettings.IsSecondary() OrElse ZoneData Is Nothing Then Return TextValue.FromText("Zone " & Name.ToString(False) & " is not a primary zone")
        If Not rec.Name.EndsWith(Name) Then Return TextValue.FromText("Record not in zone " & Name.ToString(False))
        Await UpdateRecordsAsync("Record added by " & changedBy,
            Function(ctx)
                If ctx.Records.Any(Function(r) r.Name = rec.Name AndAlso r.DataEquals(rec)) Then Return Nothing
                Return ctx.Records.Concat({rec})
            End Function)
        Return TextValue.GetEmpty()
    End Function

    ''' <summary>Removes the records of a primary zone that match; an empty value on success.</summary>
    Friend Async Function RemoveRecordsAsync(ByVal match As Func(Of DnsRecord, Boolean), ByVal changedBy As String) As Task(Of TextValue)
        If ZoneSettings.IsSecondary() OrElse ZoneData Is Nothing Then Return TextValue.FromText("Zone " & Name.ToString(False) & " is not a primary zone")
        Await UpdateRecordsAsync("Records removed by " & changedBy,
            Function(ctx)
                If Not ctx.Records.Any(match) Then Return Nothing
                Return ctx.Records.Where(Function(r) r.RecType = DNSRecType.SOA OrElse Not match(r)).ToList()
            End Function)
        Return TextValue.GetEmpty()
    End Function

    ''' <summary>
    ''' Takes records as the new version and saves it. In a primary zone the serial moves on when
    ''' the new SOA does not raise it.
    ''' </summary>
    Friend Sub SetRecords(ByVal records As IEnumerable(Of DnsRecord), ByVal note As String)
        Dim list = records.ToList()
        Dim newSoa = list.OfType(Of SoaRecord)().FirstOrDefault()
        If ZoneSettings.IsPrimary() AndAlso newSoa IsNot Nothing AndAlso Soa IsNot Nothing AndAlso newSoa.Serial <= Soa.Serial Then
            list(list.IndexOf(newSoa)) = newSoa.WithSerial(Soa.Serial.NextDateSerial())
        End If
        list = SignIfEnabled(list)
        LoadNewRecords(list)
        Database.Modify("UPDATE zonerecords SET current=0 WHERE zoneid=@p1;" & vbCrLf &
                        "INSERT INTO zonerecords (zoneid,serial,timestamp,savenote,recorddata,current) VALUES (@p1,@p2,@p3,@p4,@p5,1)",
                        DBIndex, ZoneData.GetSerial().Value, DbDate.ToDbString(DateTime.UtcNow), note, ZoneDataCodec.DbEncode(ZoneData))
        ' Older versions beyond the number kept are dropped.
        Database.Modify("DELETE FROM zonerecords WHERE zoneid=@p1 AND current=0 AND rowid NOT IN " &
                        "(SELECT rowid FROM zonerecords WHERE zoneid=@p1 AND current=0 ORDER BY rowid DESC LIMIT @p2)",
                        DBIndex, Math.Max(0, ServerHost.Settings.ZoneVersionsRetain - 1))
    End Sub

    ''' <summary>After the records changed: the GUIs hear of it and, with notify, the secondaries.</summary>
    Friend Sub OnRecordsChanged(ByVal notify As Boolean)
        ZoneEvents.ZoneChanged(Me)
        If notify AndAlso ZoneSettings.IsPrimary() Then SendNotify()
    End Sub

#End Region

#Region "Answers"

    ''' <summary>
    ''' The authoritative answer for a query at or below this zone: the records, a CNAME, a
    ''' referral to a delegated child, NODATA or NXDOMAIN with the SOA, or Nothing when this zone
    ''' does not answer (suspended with NotHere).
    ''' </summary>
    Friend Function GetAnswer(ByVal q As Query) As DnsMessage2
        If ZoneSettings.Suspended Then Return GetSuspendedAnswer(q)
        Dim data = ZoneData
        If data Is Nothing OrElse data.Soa Is Nothing OrElse IsExpired() Then
            Return New DnsMessage2 With {.ResponseCode = DnsConstants.DnsResponseCode.ServerFailure}
        End If
        Dim msg As New DnsMessage2 With {.IsAuthoritative = True}
        Dim qname = q.QName

        ' A delegation between the apex and the name sends the query on (a DS query at the cut is
        ' answered by this, the parent, zone).
        Dim labels = qname.SegmentCount() - Name.SegmentCount()
        For i = labels - 1 To 1 Step -1
            Dim cut = qname.GetSegments(i, qname.SegmentCount() - i)
            If AddReferral(msg, data, cut) Then Return msg
        Next
        If labels > 0 AndAlso Not (q.QType = DNSRecType.DS) AndAlso AddReferral(msg, data, qname) Then Return msg

        Dim node = data.GetNode(qname)
        Dim owner = qname
        If node Is Nothing AndAlso Not data.HasNamesBelow(qname) Then
            ' A wildcard at the closest existing ancestor answers in place of the name.
            Dim wildcard = DomName.Parse("*", False) & ClosestEncloser(data, qname)
            node = data.GetNode(wildcard)
            If node Is Nothing Then
                msg.ResponseCode = DnsConstants.DnsResponseCode.NameError
                AddSoa(msg, data)
                AddNameDenial(msg, data, qname)
                Return msg
            End If
            owner = wildcard
        End If

        Dim sets As New List(Of List(Of DnsRecord))
        If node IsNot Nothing Then
            Dim lst As List(Of DnsRecord) = Nothing
            If q.QType = DNSRecType.ANY Then
                sets.AddRange(node.Values)
            ElseIf node.TryGetValue(q.QType, lst) Then
                sets.Add(lst)
            ElseIf node.TryGetValue(DNSRecType.CNAME, lst) Then
                sets.Add(lst)
            ElseIf (q.QType = DNSRecType.A OrElse q.QType = DNSRecType.AAAA) AndAlso node.TryGetValue(DNSRecType.ALIAS, lst) Then
                sets.Add(lst)
            End If
        End If
        If sets.Count = 0 Then
            AddSoa(msg, data)
            AddAnswerProof(msg, data, qname, owner)
            Return msg
        End If
        For Each lst In sets
            Dim recs As IEnumerable(Of DnsRecord) = lst
            If owner <> qname Then recs = lst.Select(Function(r) r.CloneWith(qname))
            If lst(0).RecType = DNSRecType.ALIAS Then
                msg.AddRecordToSection(1, recs.First(), False, False, Nothing)
            Else
                msg.AddRecordSet(1, New RecordSet(recs.ToList()), True, False, True, Me)
            End If
        Next
        If owner <> qname Then AddAnswerProof(msg, data, qname, owner)
        Dim first = sets(0)(0)
        If first.RecType = DNSRecType.CNAME AndAlso q.QType <> DNSRecType.CNAME AndAlso q.QType <> DNSRecType.ANY Then
            FollowCname(msg, q, DirectCast(first, DomainRecord).Target)
        End If
        Return msg
    End Function

    ''' <summary>A delegation at cut (NS records below the apex): the NS set and their addresses.</summary>
    Private Function AddReferral(ByVal msg As DnsMessage2, ByVal data As ZoneRecords, ByVal cut As DomName) As Boolean
        Dim ns As RecordSet = Nothing
        If cut = Name OrElse Not data.TryGetSet(cut, DNSRecType.NS, ns) Then Return False
        msg.IsAuthoritative = False
        msg.AddRecordSet(2, ns, True, False, True, Me)
        AddDelegationProof(msg, data, cut)
        Return True
    End Function

    ''' <summary>The SOA for a negative answer, its TTL limited to the zone's minimum.</summary>
    Private Sub AddSoa(ByVal msg As DnsMessage2, ByVal data As ZoneRecords)
        Dim soaRec = data.Soa
        msg.AddRecordToSection(2, soaRec.CloneWith(soaRec.Name, Math.Min(soaRec.TTL, soaRec.MinimumTTL), ""), False, False, Nothing)
    End Sub

    ''' <summary>Adds what the CNAME target has, when a zone here holds it (a few steps at most).</summary>
    Private Sub FollowCname(ByVal msg As DnsMessage2, ByVal q As Query, ByVal target As DomName)
        For hop = 1 To 8
            If q.WasVisited(target) Then Exit Sub
            Dim sub1 As New Query(Query.ResolutionKind.Internal, q.FromIP, target, q.QType, q.RD, q.RA, False, False, q)
            Dim answer = ZoneManager.FindAnswer(sub1)
            If answer Is Nothing Then Exit Sub
            msg.CopyFrom(answer)
            Dim nextTarget = answer.ResolveCname(target)
            If nextTarget = target Then Exit Sub
            target = nextTarget
        Next
    End Sub

    ''' <summary>The addresses of a name this zone holds, added to the additional section.</summary>
    Friend Sub AddAddressRecords(ByVal msg As DnsMessage2, ByVal target As DomName, ByVal lookupZones As Boolean)
        If Not lookupZones OrElse ZoneData Is Nothing Then Exit Sub
        For Each t In {DNSRecType.A, DNSRecType.AAAA}
            Dim rs As RecordSet = Nothing
            If ZoneData.TryGetSet(target, t, rs) Then msg.AddRecordSet(3, rs, False, False, False, Nothing)
        Next
    End Sub

    ''' <summary>What a suspended zone answers, by the server's SuspendedAction.</summary>
    Private Function GetSuspendedAnswer(ByVal q As Query) As DnsMessage2
        Dim s = ServerHost.Settings
        Select Case s.SuspendedAction
            Case ServerConfig.SuspendedAction2.NotHere
                Return Nothing
            Case ServerConfig.SuspendedAction2.Synth
                Return Query.SynthAnswer(q.QName, q.QType, s.SuspendedSynthA, s.SuspendedSynthAaaa, s.SuspendedSynthMx, s.SuspendedSynthTxt)
            Case Else
                Return New DnsMessage2 With {.ResponseCode = DnsConstants.DnsResponseCode.Refused}
        End Select
    End Function

#End Region

#Region "QueryItem"

    Public Overrides Function IsManagedZone() As Boolean
        Return True
    End Function

    Public Overrides Function GetMasterAddress() As SdnsIP
        Return ZoneSettings.PrimaryIP
    End Function

    ''' <summary>The zone's own key (;$ZTKey), else the TSigKey of the configured master whose list it came from.</summary>
    Public Overrides Function GetMasterKey() As MasterKeyInfo
        Dim master As ServerConfig.MasterServer = Nothing
        If ZoneSettings.ZTKey Is Nothing AndAlso ServerHost.Settings.MasterServers.TryGetValue(ZoneSettings.PrimaryIP, master) Then Return master.TSigKey
        Return ZoneSettings.ZTKey
    End Function

    ''' <summary>A secondary whose data is older than the SOA expire time (a primary never).</summary>
    Public Overrides Function IsExpired() As Boolean
        If ZoneSettings.IsPrimary() Then Return False
        If Soa Is Nothing Then Return True
        Return LastRefresh.AddSeconds(Math.Max(Soa.Expire, ServerHost.Settings.MinSoaExpire)) <= DateTime.UtcNow
    End Function

    Public Overrides Sub Tick()
        LastRefresh = DateTime.UtcNow
        NextCheck = LastRefresh.AddSeconds(Math.Max(If(Soa Is Nothing, 0, Soa.Refresh), ServerHost.Settings.MinSoaRefresh))
    End Sub

#End Region

End Class
