' Holds the shared in-memory set of zones keyed by name and schedules the refreshes and transfers
' of secondary zones. LoadZones builds Zones from the database, and Initialize builds one
' MasterZoneSync per configured master server; both must run before RunMaintenance, which reads
' these collections. On each call, RunMaintenance marks zones for a check, queues due items into
' RefreshQueue and drains that queue at RefreshPerSec. DispatchTransfer gives a transfer to a
' QueryWorker in TransferSessions. ApplyServerRecords reconciles one master's secondary zones with
' a zone list received from that master.
Imports WelviLix.SimpleDNS

Friend NotInheritable Class ZoneManager

#Region "Zone Management"
    ''' <summary>
    ''' Keyed by master address. ApplyServerRecords also uses it to tell whether a zone's current
    ''' primary is another configured master.
    ''' </summary>
    Friend Shared MasterSyncs As SortedDictionary(Of SdnsIP, MasterZoneSync)
    ''' <summary>
    ''' When this time passes, RunMaintenance marks zones PendingCheck and dispatches every
    ''' MasterSyncs entry, then moves it forward by SlaveVerifyInterval seconds.
    ''' </summary>
    Friend Shared NextPeerCheck As Timestamp
    Friend Shared Zones As Dictionary(Of DomName, ManagedZone)
    Friend Shared NextQueueScan As Timestamp

    Friend Shared TransferSessions As New List(Of QueryWorker)
    Friend Shared RefreshQueue As New Queue(Of QueryItem)
    ''' <summary>
    ''' LoadZones raises this past the largest stored id, so ids assigned by AddZone do not collide
    ''' with existing rows.
    ''' </summary>
    Friend Shared NextZoneId As Integer = 1

    ''' <summary>
    ''' Starts 24 hours in the past, so the first RunMaintenance call runs the hourly pass at once.
    ''' </summary>
    Private Shared LastHourlyUpdate As Timestamp = Timestamp.Now.Add(New TimeSpan(-24, 0, 0))

    ''' <summary>
    ''' Zones.Add throws on a duplicate name before anything is written. With writeToDB, the zone
    ''' takes the next id, its settings row is inserted, and a current record-set row is added only
    ''' if the zone has records. ZoneAdded fires only for primary zones, that is, zones with no
    ''' PrimaryIP.
    ''' </summary>
    Friend Shared Sub AddZone(ByVal zone As ManagedZone, ByVal writeToDB As Boolean, ByVal saveNote As String)
        Zones.Add(zone.Name, zone)
        If writeToDB Then
            zone.DBIndex = NextZoneId
            NextZoneId += 1
            Database.Modify("INSERT INTO zone (id,name,settings) VALUES (@p1,@p2,@p3);",
                      New Object() {zone.DBIndex, zone.Name.ToString(False), JsonMapX.Serialize(Of ZoneConfig)(zone.ZoneSettings).EncodeJson(True, 0)})
            ' With no zonerecords row, LoadZones later sees NULL recorddata through its LEFT JOIN
            ' and gives the zone default or empty records.
            If zone.GetRecordSet().RecordCount > 0 Then
                Database.Modify("INSERT INTO zonerecords (zoneid,serial,timestamp,savenote,recorddata,current) VALUES (@p1,@p2,@p3,@p4,@p5,1)",
                          New Object() {zone.DBIndex, zone.ZoneData.GetSerial().Value, DbDate.ToDbString(DateTime.UtcNow), saveNote, ZoneDataCodec.DbEncode(zone.GetRecordSet())})
            End If
            If zone.ZoneSettings.PrimaryIP Is Nothing Then ZoneEvents.ZoneAdded(zone)
        End If
    End Sub

    Friend Shared Sub RemoveZone(ByVal zone As ManagedZone)
        zone.State = QueryItem.ZoneState.Idle
        Zones.Remove(zone.Name)
        ' Both deletes run in one batch keyed by DBIndex, so the records go along with the
        ' settings row.
        Database.Modify("DELETE FROM zonerecords WHERE zoneid=@p1;" & vbCrLf _
                  & "DELETE FROM zone WHERE id=@p1;", New Object() {zone.DBIndex})
        If zone.ZoneSettings.PrimaryIP Is Nothing Then ZoneEvents.ZoneRemoved(zone)
    End Sub

    ''' <summary>
    ''' Returns the first non-null answer from a zone found among the names UpToRoot yields. For a
    ''' DS query, the zone whose apex equals QName is skipped in the loop, because DS records belong
    ''' to the parent zone. Only if no enclosing zone answers is the apex zone asked afterward.
    ''' </summary>
    Friend Shared Function FindAnswer(ByVal msg As Query) As DnsMessage2
        For Each n In msg.QName.UpToRoot()
            Dim zone As ManagedZone
            If Zones.TryGetValue(n, zone) Then
                If msg.QType = DNSRecType.DS AndAlso n = msg.QName Then Continue For
                Dim L As DnsMessage2 = zone.GetAnswer(msg)
                If L IsNot Nothing Then Return L
            End If
        Next
        If msg.QType = DNSRecType.DS Then
            Dim zone As ManagedZone
            If Zones.TryGetValue(msg.QName, zone) Then
                Return zone.GetAnswer(msg)
            End If
        End If
        Return Nothing
    End Function

    Friend Shared Sub RunMaintenance()
        ' Static, so it keeps its value between calls.
        Static lastQueueRun As Timestamp
        Dim item As QueryItem
        Dim qtNow = Timestamp.Now
        Dim ts = qtNow.Subtract(LastHourlyUpdate)
        If ts.TotalHours > 1 Then
            LastHourlyUpdate = Timestamp.Now
            For Each zone In Zones.Values
                zone.UpdateLastQueue()
                zone.RunSigningJob()
            Next
        End If

        For Each c In TransferSessions
            ' A worker that is neither Idle nor Waiting and whose NoTaskBefore time has passed is
            ' treated as stalled and closed.
            If Not (c.State = QueryWorker.WorkerState.Idle Or c.State = QueryWorker.WorkerState.Waiting) AndAlso c.NoTaskBefore <= Timestamp.Now Then
                c.CloseConnection(True, "No data received in time-out interval")
            End If
        Next
        If NextPeerCheck <= Timestamp.Now Then
            For Each item In Zones.Values
                If item.GetMasterAddress() IsNot Nothing Then
                    ' Only zones whose master is a configured master server are marked;
                    ' ApplyServerRecords returns that master's PendingCheck zones to Idle when its
                    ' list arrives.
                    If item.State = QueryItem.ZoneState.Idle AndAlso ServerHost.Settings.MasterServers.ContainsKey(item.GetMasterAddress()) Then
                        item.State = QueryItem.ZoneState.PendingCheck
                    End If
                End If
            Next
            For Each sync In MasterSyncs.Values
                If sync.State <> QueryItem.ZoneState.Transferring Then
                    DispatchTransfer(sync)
                End If
            Next
            NextPeerCheck = Timestamp.Now.AddSeconds(ServerHost.Settings.SlaveVerifyInterval)
        End If
        If NextQueueScan <= Timestamp.Now Then
            ' The full scan runs at most once a day unless Initialize or ApplyServerRecords sets
            ' NextQueueScan back to now, or a transfer worker moves it to an item's next check.
            NextQueueScan = Timestamp.Now.AddDays(1)
            ' Due items that have expired refresh at once, while the rest wait in RefreshQueue so
            ' that the rate limit below spreads them out.
            For Each item In MasterSyncs.Values
                If item.State = QueryItem.ZoneState.Idle Then
                    If item.NextCheck <= DateTime.UtcNow Then
                        If item.IsExpired() Then
                            item.Refresh()
                        Else
                            item.State = QueryItem.ZoneState.Queued
                            RefreshQueue.Enqueue(item)
                        End If
                    End If
                End If
            Next
            For Each item In Zones.Values
                ' Zones without a master address are primaries, and suspended zones are never
                ' scheduled here.
                If item.GetMasterAddress() IsNot Nothing AndAlso Not item.IsSuspended() Then
                    If item.State = QueryItem.ZoneState.Idle Then
                        If item.NextCheck <= DateTime.UtcNow Then
                            If item.IsExpired() Then
                                item.Refresh()
                            Else
                                item.State = QueryItem.ZoneState.Queued
                                RefreshQueue.Enqueue(item)
                            End If
                        End If
                    End If
                End If
            Next
        End If

        ' Elapsed time is capped at one second so that a long pause releases no burst. At
        ' RefreshPerSec 10, 0.3 s gives 3 items, and a 5 s gap still gives only 10.
        Dim ts2 = Timestamp.Now.Subtract(lastQueueRun)
        If ts2.TotalSeconds > 1 Then
            ts2 = TimeSpan.FromSeconds(1)
        End If

        Dim i As Integer = CInt(ServerHost.Settings.RefreshPerSec * ts2.TotalSeconds)
        ' lastQueueRun is left unchanged on a zero quota, so time builds up. At 2 per second, 0.2
        ' s gives CInt(0.4)=0, and a later call at 0.3 s gives CInt(0.6)=1.
        If i = 0 Then Return

        lastQueueRun = Timestamp.Now
        For c1 = 1 To i
            If RefreshQueue.Count = 0 Then Exit For
            item = RefreshQueue.Dequeue()
            ' A suspended item is dropped from the queue and still uses up one slot of this call's
            ' quota.
            If item.IsSuspended() Then Continue For
            item.State = QueryItem.ZoneState.Idle
            item.RefreshFromQueue()
        Next
    End Sub
#End Region

#Region "Loader Management"
    ''' <summary>
    ''' Marks the item Transferring, then tries, in order of the scan, a busy worker already talking
    ''' to the same master (the item joins its queue without starting it). Next come the first idle
    ''' worker, which is started, and a new worker while the count is below SecondaryMaxParallel.
    ''' Otherwise, or when the server is not serving, the item goes to QueryQueue. A same-master
    ''' busy worker wins even when an idle worker appears earlier in the list.
    ''' </summary>
    Friend Shared Sub DispatchTransfer(ByVal item As QueryItem)
        item.State = QueryItem.ZoneState.Transferring
        Dim empty As QueryWorker = Nothing
        If ServerHost.IsServing Then
            For Each x In TransferSessions
                If x.State = QueryWorker.WorkerState.Idle Then
                    If empty Is Nothing Then empty = x
                ElseIf x.MasterAddress = item.GetMasterAddress() Then
                    x.Queue.Enqueue(item)
                    Return
                End If
            Next
            If empty IsNot Nothing Then
                empty.Queue.Enqueue(item)
                empty.QueueDoWork()
                Return
            End If
            If TransferSessions.Count < ServerHost.Settings.SecondaryMaxParallel Then
                Dim L2 As New QueryWorker
                TransferSessions.Add(L2)
                L2.Queue.Enqueue(item)
                L2.QueueDoWork()
                Return
            End If
        End If
        QueryQueue.Enqueue(item)
    End Sub

    Friend Shared Sub Initialize()
        MasterSyncs = New SortedDictionary(Of SdnsIP, MasterZoneSync)
        For Each master In ServerHost.Settings.MasterServers.Values
            MasterSyncs.Add(master.Address, New MasterZoneSync With {._master = master})
        Next
        ' Setting this to now makes the next RunMaintenance call do a full queue scan.
        NextQueueScan = Timestamp.Now
    End Sub
#End Region

#Region "DB Functions"
    Friend Shared Function LoadZones() As Boolean
        Dim zone As ManagedZone
        Zones = New Dictionary(Of DomName, ManagedZone)
        ' The LEFT JOIN on current=1 keeps zones that have no current records, with NULL
        ' recorddata; rows arrive ordered by name.
        Database.Read("SELECT zone.id,zone.name,zone.settings,zone.dnsseckeys,zone.lastrefresh,zonerecords.recorddata FROM zone LEFT JOIN zonerecords ON zone.id=zonerecords.zoneid AND zonerecords.current=1 ORDER BY zone.name", New Object() {},
            Sub(rd As IDataRecord)
                zone = New ManagedZone(DomName.Parse(CStr(rd("name")), False), Nothing, 0)
                With zone
                    .DBIndex = CInt(rd("id"))
                    ' Raised before the edition check, so the ids of skipped rows are still
                    ' reserved; ids 1 to 5 leave NextZoneId at 6.
                    If zone.DBIndex >= NextZoneId Then NextZoneId = zone.DBIndex + 1
                    ' Return leaves only this row's lambda, so once the limit is reached each
                    ' later row is skipped. A limit of 0 or less means no limit.
                    If LicenseManager.GetEditionLimit() > 0 AndAlso Zones.Count >= LicenseManager.GetEditionLimit() Then Return
                    .ZoneSettings = ZoneConfig.FromText(zone.Name, CStr(rd("settings")))
                    .DnsSecKeys = CType(Json.Parse(CStr(rd("dnsseckeys")), 0), Json.Array).Select(
                        Function(jo As Json.BaseValue) DnssecUtil.DnsKey.FromJson(CType(jo, Json.[Object]))).ToList()
                    ' With no stored refresh time the zone gets 1970, so its NextCheck is already
                    ' past and it is due at once.
                    .LastRefresh = If(IsDBNull(rd("lastrefresh")), New DateTime(1970, 1, 1), CDate(rd("lastrefresh")))
                    If Not IsDBNull(rd("recorddata")) Then
                        .LoadFromDB(CType(rd("recorddata"), Byte()))
                        ' Last refresh plus the larger of the SOA refresh and MinSoaRefresh: at
                        ' 12:00 with SOA refresh 300 and minimum 900, the next check is 12:15.
                        .NextCheck = .LastRefresh.AddSeconds(Math.Max(.ZoneData.GetRefresh(), ServerHost.Settings.MinSoaRefresh))
                    Else
                        ' Without stored records, primaries get default records, secondaries start
                        ' empty, and the check is retried after ExpiredRetry.
                        If .ZoneSettings.IsPrimary() Then
                            .LoadNewRecords(ServerHost.Status.DefaultZoneRecords(zone.Name))
                        Else
                            .LoadNewRecords(Nothing)
                        End If
                        .NextCheck = .LastRefresh.AddSeconds(ServerHost.Settings.ExpiredRetry)
                    End If
                    If .ZoneSettings.PrimaryIP IsNot Nothing AndAlso Not .ZoneSettings.Suspended AndAlso .NextCheck < DateTime.UtcNow Then
                        ' An overdue, unsuspended secondary is dispatched now unless its master is
                        ' configured and a peer check is already due, in which case
                        ' RunMaintenance's peer check covers it.
                        If NextPeerCheck > Timestamp.Now OrElse Not ServerHost.Settings.MasterServers.ContainsKey(.ZoneSettings.PrimaryIP) Then
                            DispatchTransfer(zone)
                        End If
                    End If
                End With
                ' Passing False skips the database writes, because the row was just read from
                ' there.
                AddZone(zone, False, Nothing)
            End Sub)
        ZoneEvents.ZonesLoaded()
        Return True
    End Function

    ''' <summary>
    ''' NULL records give a zone name, an optional 4-byte serial and, in the TTL's low bit, a
    ''' suspended flag. PTR records give the name in their target and leave suspension unchanged.
    ''' Zones of this master that are missing from the list are removed, and unknown names become
    ''' new secondary zones.
    ''' </summary>
    Friend Shared Sub ApplyServerRecords(ByVal ip As SdnsIP, ByRef msg As DnsMessage)
        Dim serial As SerialNumber
        Dim zone As ManagedZone
        Dim isAA As TriState
        Dim newZones As New List(Of ManagedZone)
        Dim oldSecZones As New Dictionary(Of DomName, ManagedZone)
        For Each zone In Zones.Values
            ' Every secondary zone of this master starts as a removal candidate, and each listed
            ' name takes itself off. This reply answers the peer check, so PendingCheck goes back
            ' to Idle.
            If zone.ZoneSettings.PrimaryIP IsNot Nothing AndAlso zone.ZoneSettings.PrimaryIP = ip Then
                oldSecZones.Add(zone.Name, zone)
                If zone.State = QueryItem.ZoneState.PendingCheck Then zone.State = QueryItem.ZoneState.Idle
            End If
        Next
        For Each r As DnsRecord In msg
            Dim hasSerial As Boolean = False
            Dim name As DomName
            Select Case r.RecType
                Case DNSRecType.[NULL]
                    name = r.Name
                    Dim data As IWireWritable = CType(r, NullRecord).Data
                    ' A serial is read only when the data is exactly 4 bytes; any other length
                    ' leaves hasSerial False.
                    If data.Length = 4 Then
                        hasSerial = True
                        serial = SerialNumber.FromPosition(data, 0)
                    End If
                    ' The low TTL bit carries the suspended flag: TTL 3 suspends a zone, and TTL 2
                    ' makes it active.
                    If (r.TTL And 1) = 1 Then
                        isAA = TriState.True
                    Else
                        isAA = TriState.False
                    End If
                Case DNSRecType.PTR
                    name = CType(r, DomainRecord).Target
                    isAA = TriState.UseDefault
                Case Else
                    Continue For
            End Select
            If Zones.TryGetValue(name, zone) Then
                If zone.ZoneSettings.PrimaryIP IsNot Nothing Then
                    ' A zone listed under another primary stays there if that primary is a
                    ' configured master. Otherwise this master takes it over and the change is
                    ' saved.
                    If zone.ZoneSettings.PrimaryIP <> ip Then
                        Dim otherMaster As Boolean = False
                        For Each sync In MasterSyncs.Values
                            If sync._master.Address = zone.ZoneSettings.PrimaryIP Then
                                otherMaster = True
                                Exit For
                            End If
                        Next
                        If otherMaster Then Continue For
                        zone.ZoneSettings.PrimaryIP = ip
                        zone.SaveZoneSettings()
                    Else
                        oldSecZones.Remove(name)
                    End If
                    ' Suspension changes only when the record carries the flag and it differs from
                    ' the current setting.
                    If isAA <> TriState.UseDefault AndAlso (isAA = TriState.True) <> zone.ZoneSettings.Suspended Then
                        zone.SetSuspended(isAA = TriState.True)
                    End If
                    If hasSerial AndAlso zone.ZoneData IsNot Nothing Then
                        ' A serial that is not newer counts as a successful check and reschedules
                        ' the zone. A newer serial queues an immediate IXFR-capable refresh, or
                        ' else a full Refresh.
                        If serial <= zone.ZoneData.GetSerial() Then
                            zone.LastRefresh = DateTime.UtcNow
                            zone.NextCheck = zone.LastRefresh.AddSeconds(Math.Max(zone.ZoneData.GetRefresh(), ServerHost.Settings.MinSoaRefresh))
                            zone.Tick()
                        ElseIf ServerHost.Settings.SecondaryUseIxfr Then
                            zone.NextCheck = DateTime.UtcNow
                            zone.State = QueryItem.ZoneState.Queued
                            RefreshQueue.Enqueue(zone)
                        Else
                            zone.Refresh()
                        End If
                    End If
                End If
            Else
                ' New zones are collected and added after the loop; the ContainsKey check below
                ' stops a name listed twice from being added twice.
                zone = New ManagedZone(name, ip, 0)
                zone.ZoneSettings.Suspended = (isAA = TriState.True)
                newZones.Add(zone)
            End If
        Next
        ' Removals run before additions, so slots freed under the edition limit can be reused.
        For Each zone In oldSecZones.Values
            RemoveZone(zone)
        Next
        For Each zone In newZones
            If LicenseManager.GetEditionLimit() > 0 And Zones.Count >= LicenseManager.GetEditionLimit() Then Exit For
            If Not Zones.ContainsKey(zone.Name) Then
                AddZone(zone, True, Nothing)
                DispatchTransfer(zone)
            End If
        Next
        ' Forces a full queue scan on the next RunMaintenance call.
        NextQueueScan = Timestamp.Now
    End Sub

    ''' <summary>
    ''' Mode 0 lists all zones, 1 only primaries, 2 only secondaries, and any other mode gives an
    ''' empty string. Mode 3 writes one line per zone, so a primary in group 2 gives P, its name, a
    ''' dash and 2. A negative group matches every group.
    ''' </summary>
    Friend Shared Function DescribeZones(ByVal mode As Integer, ByVal group As Long) As String
        Dim sb As New Text.StringBuilder
        ' Copying into a SortedList orders the output by the DomName comparer.
        Dim sorted As New SortedList(Of DomName, ManagedZone)(Zones)
        For Each zone In sorted.Values
            If group < 0 OrElse zone.ZoneSettings.Group = group Then
                Select Case mode
                    Case 0
                        sb.AppendLine(zone.Name.ToString(False))
                    Case 1
                        If zone.ZoneSettings.PrimaryIP Is Nothing Then
                            sb.AppendLine(zone.Name.ToString(False))
                        End If
                    Case 2
                        If zone.ZoneSettings.PrimaryIP IsNot Nothing Then
                            sb.AppendLine(zone.Name.ToString(False))
                        End If
                    Case 3
                        sb.Append(If(zone.ZoneSettings.PrimaryIP Is Nothing, "P ", "S "))
                        sb.Append(zone.Name.ToString(False))
                        sb.Append(" "c)
                        sb.Append(If(zone.ZoneSettings.PrimaryIP Is Nothing, "-", zone.ZoneSettings.PrimaryIP.ToString()))
                        sb.Append(" "c)
                        sb.AppendLine(zone.ZoneSettings.Group.ToString())
                End Select
            End If
        Next
        Return sb.ToString()
    End Function

    Friend Shared Function ZonesToXml(ByVal group As Long) As String
        Dim doc As New Xml.XmlDocument
        Dim root As Xml.XmlElement = XmlAttributeHelper.CreateDocumentWithRoot(doc, "zones")
        Dim sorted As New SortedList(Of DomName, ManagedZone)(Zones)
        For Each zone In sorted.Values
            If group < 0 OrElse zone.ZoneSettings.Group = group Then
                Dim el As Xml.XmlElement = XmlAttributeHelper.AppendChildElement(root, "zone")
                el.SetAttribute("name", zone.Name.ToString(False))
                If zone.ZoneSettings.Suspended Then
                    XmlAttributeHelper.SetBoolAttribute(el, "suspended", True)
                End If
                el.SetAttribute("type", If(zone.ZoneSettings.PrimaryIP Is Nothing, "primary", "secondary"))
                If zone.ZoneSettings.PrimaryIP IsNot Nothing Then
                    el.SetAttribute("primaryIP", zone.ZoneSettings.PrimaryIP.ToString())
                End If
                ' The group attribute is written only for exactly -1; other negative values still
                ' list every group but leave it out.
                If group = -1 Then
                    el.SetAttribute("group", zone.ZoneSettings.Group.ToString())
                End If
            End If
        Next
        Return doc.OuterXml
    End Function

    ''' <summary>
    ''' A null nullable filter or a negative group means no filtering. The account is upper-cased
    ''' before it is compared with the stored Account as it stands.
    ''' </summary>
    Friend Shared Function ListZones(ByVal secondary As Boolean?, ByVal account As String, ByVal group As Integer, ByVal suspended As Boolean?) As Json.Array
        Dim result As New Json.Array
        Dim sorted As New SortedList(Of DomName, ManagedZone)(Zones)
        If account IsNot Nothing Then
            account = account.ToUpper()
        End If
        For Each zone In sorted.Values
            If Not secondary.HasValue OrElse secondary.Value = zone.ZoneSettings.IsSecondary() Then
                If String.IsNullOrEmpty(account) OrElse account = zone.ZoneSettings.Account Then
                    If group < 0 OrElse zone.ZoneSettings.Group = group Then
                        If Not suspended.HasValue OrElse suspended.Value = zone.ZoneSettings.Suspended Then
                            Dim item As New Json.[Object]
                            Dim name As String = zone.Name.ToString(False)
                            item.Add("Name", name)
                            Dim idn As String = zone.Name.ToString(True)
                            ' IDN is added only when the Unicode form differs from the plain name.
                            If name <> idn Then
                                item.Add("IDN", idn)
                            End If
                            item.Add("Type", If(zone.ZoneSettings.IsPrimary(), "primary", "secondary"))
                            If zone.ZoneSettings.Suspended Then
                                item.Add("Suspended", True)
                            End If
                            result.Add(item)
                        End If
                    End If
                End If
            End If
        Next
        Return result
    End Function
#End Region

End Class
