Imports System.Text
Imports WelviLix.SimpleDNS

' The commands of the zone records editor (005, editrecs.exe). A zone name comes first, as
' BABuilder.AppendString writes it; records go as the database keeps them (ZoneDataCodec). Each
' command is answered with a Response: the data asked for, or to a change an empty text on success
' and else the reason. The editor names zone options and DNSSEC key fields by its own hidden
' strings, so those go under StringTable keys here, field for field.
Partial Friend NotInheritable Class Connection

    ''' <summary>
    ''' Reads a VZInt length, then that many bytes as UTF-8 text, and parses the text as a domain
    ''' name. pos is moved past the name so callers read the rest of the request from there.
    ''' </summary>
    Private Shared Function ReadZoneName(ByVal data As Byte(), ByRef pos As Integer) As DomName
        Dim r As New RecordReader(data, data.Length, pos)
        Dim name = DomName.Parse(Encoding.UTF8.GetString(r.ReadBytes(r.ReadVZInt())), True)
        pos = r.CurPos
        Return name
    End Function

    ''' <summary>The zone named at the start of data; Nothing (and a reply) when there is none.</summary>
    Private Function EditorZone(ByVal data As Byte(), ByRef pos As Integer) As ManagedZone
        ' On a miss this method already sends "No such zone", so callers only return on Nothing
        ' and must not reply again. pos is advanced past the name even when the zone is not found.
        Dim zone As ManagedZone = Nothing
        If ZoneManager.Zones.TryGetValue(ReadZoneName(data, pos), zone) Then Return zone
        SendMessage(MsgType.Response, "No such zone")
        Return Nothing
    End Function

    ''' <summary>
    ''' Puts a string, framed as AppendString writes it, in front of the raw bytes. The editor reads
    ''' the string first and takes every remaining byte as the second part.
    ''' </summary>
    Private Shared Function WithString(ByVal s As String, ByVal rest As Byte()) As Byte()
        Dim b As New BABuilder
        b.AppendString(s)
        b.Append(rest)
        Return b.ToBytes()
    End Function

    <GuiCommand(InMsgType.GetZoneList)>
    Private Sub OnGetZoneList(ByVal data As Byte())
        ' No request data is read; the reply is the JSON text of ZoneManager's zone list.
        SendMessage(MsgType.Response, ZoneManager.ListZones(Nothing, Nothing, -1, Nothing).EncodeJson(False, 0))
    End Sub

    ''' <summary>The zone groups (none are named here) and the records a new zone gets.</summary>
    <GuiCommand(InMsgType.GetZoneDefaults)>
    Private Sub OnGetZoneDefaults(ByVal data As Byte())
        ' "[]" is an empty JSON array standing for the group list. The records follow, made for
        ' the root name and encoded as the database stores them.
        SendMessage(MsgType.Response, WithString("[]", ZoneDataCodec.DbEncode(ServerHost.Status.DefaultZoneRecords(DomName.Root))))
    End Sub

    ''' <summary>The zone's options (as the editor reads them) and its records; nothing for an unknown zone.</summary>
    <GuiCommand(InMsgType.GetZone)>
    Private Sub OnGetZone(ByVal data As Byte())
        Dim zone As ManagedZone = Nothing
        ' The name is read from offset 0 without EditorZone, so an unknown zone gets an empty byte
        ' reply rather than the "No such zone" text.
        If Not ZoneManager.Zones.TryGetValue(ReadZoneName(data, 0), zone) Then
            SendMessage(MsgType.Response, New Byte() {})
            Return
        End If
        ' With DeSerialize False, MapEditorOptions writes the settings into m.obj. The same method
        ' reads them back in OnUpdateZoneSettings, so the keys match in both directions.
        Dim m As New JsonMapX.Mapper With {.DeSerialize = False}
        MapEditorOptions(m, zone.ZoneSettings)
        SendMessage(MsgType.Response, WithString(m.obj.EncodeJson(False, 0), ZoneDataCodec.DbEncode(zone.GetRecordSet())))
    End Sub

    <GuiCommand(InMsgType.UpdateZoneRecords)>
    Private Async Function OnUpdateZoneRecords(ByVal data As Byte()) As Task
        Dim pos = 0
        Dim zone = EditorZone(data, pos)
        If zone Is Nothing Then Return
        If zone.ZoneSettings.IsSecondary() Then
            SendMessage(MsgType.Response, "Zone " & zone.Name.ToString(False) & " is not a primary zone")
            Return
        End If
        ' Everything after the zone name is the record set.
        Dim records = ZoneDataCodec.DbDecode(data.SubBuf(pos))
        If records.OfType(Of SoaRecord)().Count() <> 1 OrElse records.Any(Function(r) Not r.Name.EndsWith(zone.Name)) Then
            SendMessage(MsgType.Response, "The records need one SOA record and names in zone " & zone.Name.ToString(False))
            Return
        End If
        ' The callback ignores ctx and returns the decoded list, so the zone's whole record set is
        ' replaced. The empty success reply is sent only after this await completes.
        Await zone.UpdateRecordsAsync("Records saved by the zone records editor", Function(ctx) records)
        ServerHost.LogEvent(EventLogEntryType.Information, 11, "Zone " & zone.Name.ToString(False) & " updated by the zone records editor", "")
        SendMessage(MsgType.Response, "")
    End Function

    <GuiCommand(InMsgType.UpdateZoneSettings)>
    Private Sub OnUpdateZoneSettings(ByVal data As Byte())
        Dim pos = 0
        Dim zone = EditorZone(data, pos)
        If zone Is Nothing Then Return
        ' The new settings start from a new ZoneConfig, not a copy of the current one. The result
        ' holds only what the new object and the mapped JSON give it.
        Dim cfg As New ZoneConfig(zone.Name)
        ' The JSON follows the zone name. The CType cast fails with an exception when the
        ' top-level value is not an object.
        Dim m As New JsonMapX.Mapper With {.DeSerialize = True, .obj = CType(Json.Parse(Encoding.UTF8.GetString(data, pos, data.Length - pos), 0), Json.Object)}
        MapEditorOptions(m, cfg)
        ' The settings are swapped in and saved before the signing job runs, so the job sees the
        ' new options.
        zone.ZoneSettings = cfg
        zone.SaveZoneSettings()
        zone.RunSigningJob()
        SendMessage(MsgType.Response, "")
    End Sub

    ''' <summary>The zone options under the editor's keys (its ZoneOptions), both ways.</summary>
    Private Shared Sub MapEditorOptions(ByVal f As JsonMapX.Mapper, ByVal cfg As ZoneConfig)
        ' Every editor key is a StringTable entry looked up through k.
        Dim k = Function(id As Integer) StringTable.GetString(id)
        Dim isSec = cfg.IsSecondary()
        ' The zone type is mapped to isSec and is always written. It is read back by a
        ' case-insensitive text match. When the key is absent, the presence of the primary IP key
        ' decides, so the branch below follows the JSON when reading.
        f.MapString(k(-1683176628), isSec, Function(v) k(If(v, -1683168307, -1683168291)),
                    Function(s) s.ToLower() = k(-1683168323).ToLower(), Function(v) False, Function() f.obj.Members.ContainsKey(k(-1683176870)))
        ' A secondary zone carries only its primary IP and transfer key.
        If isSec Then
            f.Map(k(-1683176870), cfg.PrimaryIP)
            f.MapDefNull(k(-1683168268), cfg.ZTKey)
        Else
            ' A primary zone gets no primary IP in either direction, matching what PROMOTE does in
            ' OnBulkUpdate.
            cfg.PrimaryIP = Nothing
            f.MapDef(k(-1683168358), cfg.DefaultTTL, 3600)
            f.Map(k(-1683168504), cfg.AllowUpdate, Function(a) a.None, Function() New AccessList)
            f.MapDef(k(-1683170182), cfg.NotifyNS, True)
            f.MapStringArray(k(-1683168371), cfg.AlsoNotify, Function(l) l, Function(l) l.Select(AddressOf SdnsIP.Parse).ToList(), Function(l) l.Count = 0, Function() New List(Of SdnsIP))
            ' The reverse subnet goes through a local and is written back with SetReverseSn
            ' afterwards, so a value read from JSON reaches cfg.
            Dim rev = cfg.GetReverseSn()
            f.MapStringDefNull(k(-1683168490), rev, Function(v) v.ToString(), AddressOf IpRange.Parse)
            cfg.SetReverseSn(rev)
            f.MapDef(k(-1683168474), cfg.AutoSign, False)
            ' The nested signing keys are mapped only while AutoSign is set. When reading, they
            ' are ignored once the just-read flag is False; GenZSK and NSEC3 below work the same
            ' way.
            If cfg.AutoSign Then
                f.Map(k(-1683168455), cfg.AutoSignRepeatDays)
                f.Map(k(-1683168418), cfg.AutoSignValidDays)
                f.MapDef(k(-1683168410), cfg.GenZSK, False)
                If cfg.GenZSK Then
                    f.Map(k(-1683168389), cfg.GenZSKDays)
                    ' The algorithm travels as its byte value in decimal text and is read back
                    ' through ParseAlgorithm.
                    f.MapString(k(-1683168632), cfg.GenZSKAlgo, Function(a) CByte(a).ToString(), AddressOf DnssecUtil.ParseAlgorithm)
                    f.Map(k(-1683168615), cfg.GenZSKKeySize)
                    f.Map(k(-1683168603), cfg.GenZSKRemoveDays)
                End If
            End If
            f.MapDef(k(-1683173542), cfg.NSEC3, False)
            If cfg.NSEC3 Then
                f.Map(k(-1683173522), cfg.NSEC3SaltLength)
                f.Map(k(-1683173512), cfg.NSEC3Iterations)
            End If
            ' The key file is left out when it is null or empty, and comes back as Nothing when it
            ' is missing.
            f.Map(k(-1683168564), cfg.DNSSECKeyFile, Function(s) String.IsNullOrEmpty(s), Function() Nothing)
            f.MapDef(k(-1683168552), cfg.DefaultKSKDays, 180)
            f.MapDef(k(-1683168539), cfg.DefaultZSKDays, 45)
        End If
        ' These keys apply to primary and secondary zones alike.
        f.MapDef(k(-1683168754), cfg.Group, 0)
        f.MapDef(k(-1683168766), cfg.Suspended, False)
        f.Map(k(-1683170200), cfg.AllowZT, Function(a) a.None, Function() New AccessList)
        ' Transfer keys travel by key name; a Nothing or empty collection is left out.
        f.Map(Of DomName, MasterKeyInfo)(k(-1683168750), cfg.AllowZTKeys, Function(v) v.KeyName, Function(d) d Is Nothing OrElse d.Count = 0, Function() Nothing)
        f.MapDef(k(-1683168736), cfg.Comments, "")
        f.MapDef(k(-1683168717), cfg.Account, "")
    End Sub

    ''' <summary>The zone's DNSSEC keys with their private parts, as the editor's key JSON.</summary>
    <GuiCommand(InMsgType.GetDnsSecKeys)>
    Private Sub OnGetDnsSecKeys(ByVal data As Byte())
        ' Literal offset 0: the updated position is not needed, because nothing follows the name.
        Dim zone = EditorZone(data, 0)
        If zone Is Nothing Then Return
        Dim arr As New Json.Array
        For Each key In zone.DnsSecKeys
            Dim jo As New Json.Object
            jo.Add(StringTable.GetString(-1683174880), key.Id)
            ' KSK and ZSK have their own strings; every other role shares a third one.
            jo.Add(StringTable.GetString(-1683176628), StringTable.GetString(If(key.Role = DnssecUtil.DnsKey.KeyRole.KSK, -1683174909, If(key.Role = DnssecUtil.DnsKey.KeyRole.ZSK, -1683174887, -1683174865))))
            jo.Add(StringTable.GetString(-1683174855), key.Created)
            jo.Add(StringTable.GetString(-1683174837), CByte(key.Algorithm).ToString())
            jo.Add(StringTable.GetString(-1683174821), CLng(key.KeySize))
            jo.Add(StringTable.GetString(-1683174803), CLng(key.KeyTag))
            If key.NoSign Then jo.Add(StringTable.GetString(-1683174786), True)
            ' A delete date no later than the epoch start means none. OnUpdateDnsSecKeys uses that
            ' same value as its default, so the two directions agree.
            If key.DeleteDate > #1/1/1970# Then jo.Add(StringTable.GetString(-1683177069), key.DeleteDate.Date)
            If key.Notes.Length > 0 Then jo.Add(StringTable.GetString(-1683174797), key.Notes)
            ' The key blob carries the private key material. It is the only field passed to the
            ' DnsKey constructor when reading back.
            jo.Add(StringTable.GetString(-1683175033), key.ExportKeyBlob())
            arr.Add(jo)
        Next
        SendMessage(MsgType.Response, arr.EncodeJson(False, 0))
    End Sub

    <GuiCommand(InMsgType.UpdateDnsSecKeys)>
    Private Sub OnUpdateDnsSecKeys(ByVal data As Byte())
        Dim pos = 0
        Dim zone = EditorZone(data, pos)
        If zone Is Nothing Then Return
        Dim keys As New List(Of DnssecUtil.DnsKey)
        ' The JSON array follows the zone name, and each element must be an object.
        For Each jo As Json.Object In CType(Json.Parse(Encoding.UTF8.GetString(data, pos, data.Length - pos), 0), Json.Array)
            Dim kind = jo.GetString(StringTable.GetString(-1683176628))
            ' Any role text other than the KSK and ZSK strings becomes Simple.
            Dim role = If(kind = StringTable.GetString(-1683174909), DnssecUtil.DnsKey.KeyRole.KSK, If(kind = StringTable.GetString(-1683174887), DnssecUtil.DnsKey.KeyRole.ZSK, DnssecUtil.DnsKey.KeyRole.Simple))
            keys.Add(New DnssecUtil.DnsKey(role, DnssecUtil.ParseAlgorithm(jo.GetString(StringTable.GetString(-1683174837))), jo.GetBinary(StringTable.GetString(-1683175033))) With {
                .Id = jo.GetString(StringTable.GetString(-1683174880)),
                .Created = jo.GetDateTime(StringTable.GetString(-1683174855)),
                .KeySize = jo.GetInt(StringTable.GetString(-1683174821)),
                .NoSign = jo.GetBool(StringTable.GetString(-1683174786), False),
                .DeleteDate = jo.GetDateTime(StringTable.GetString(-1683177069), #1/1/1970#),
                .Notes = jo.GetString(StringTable.GetString(-1683174797), "")})
        Next
        ' The list replaces the zone's keys wholesale, so a key missing from the array is dropped.
        zone.SetDnsSecKeys(keys)
        SendMessage(MsgType.Response, "")
    End Sub

    ''' <summary>A bulk update (the editor's BulkUpdate JSON) on every zone of the groups named, or on all zones.</summary>
    <GuiCommand(InMsgType.BulkUpdate)>
    Private Async Function OnBulkUpdate(ByVal data As Byte()) As Task
        ' This request has no zone name prefix; the whole body is the job JSON.
        Dim job = CType(Json.Parse(Encoding.UTF8.GetString(data), 0), Json.Object)
        ' Upper-casing makes the Type match case-insensitive.
        Dim kind = job.GetString("Type").ToUpperInvariant()
        ' Without ZoneGroups, groups stays Nothing and every zone is eligible.
        Dim groups = If(job.HasMember("ZoneGroups"), job.GetArrayIntegers("ZoneGroups").Select(Function(g) CInt(g)).ToList(), Nothing)
        Dim count = 0
        ' The loop walks a copy of the zones while the awaits below run.
        For Each zone In ZoneManager.Zones.Values.ToList()
            If groups IsNot Nothing AndAlso Not groups.Contains(zone.ZoneSettings.Group) Then Continue For
            ' PROMOTE and PRIMARYIP change only non-primary zones, and they touch settings, not
            ' records.
            If kind = "PROMOTE" OrElse kind = "PRIMARYIP" Then
                If zone.ZoneSettings.IsPrimary() Then Continue For
                If kind = "PRIMARYIP" Then
                    ' PRIMARYIP moves only zones whose primary IP equals OldIP.
                    If zone.ZoneSettings.PrimaryIP <> SdnsIP.Parse(job.GetString("OldIP")) Then Continue For
                    zone.ZoneSettings.PrimaryIP = SdnsIP.Parse(job.GetString("NewIP"))
                Else
                    zone.ZoneSettings.PrimaryIP = Nothing
                End If
                zone.SaveZoneSettings()
                count += 1
            ElseIf zone.ZoneSettings.IsPrimary() AndAlso zone.ZoneData IsNot Nothing Then
                Dim changed = False
                ' changed is set inside the callback, so a zone counts only when BulkChange
                ' returned a new list.
                Await zone.UpdateRecordsAsync("Bulk update (" & kind & ") by the zone records editor",
                    Function(ctx)
                        Dim list = BulkChange(job, kind, ctx.Zone.Name, ctx.Records.ToList())
                        changed = list IsNot Nothing
                        Return list
                    End Function)
                If changed Then count += 1
            End If
        Next
        ' For example, "3 zone(s) updated"; zones left unchanged are not counted.
        SendMessage(MsgType.Response, count & " zone(s) updated")
    End Function

    ''' <summary>The records after one bulk change; Nothing when the change leaves them as they are.</summary>
    Private Shared Function BulkChange(ByVal job As Json.Object, ByVal kind As String, ByVal apex As DomName, ByVal records As List(Of DnsRecord)) As List(Of DnsRecord)
        ' Without RecordTypes the list is empty. For TTL that means every type; for HOSTNAME it
        ' means no record matches.
        Dim types = If(job.HasMember("RecordTypes"), job.GetArrayStrings("RecordTypes").ToList(), New List(Of String))
        ' The SOA's TTL is the TTL for new MX or NS records when the apex had none.
        Dim ttl = records.First(Function(r) r.RecType = DNSRecType.SOA).TTL
        Dim result As New List(Of DnsRecord)
        Select Case kind
            Case "IP"
                ' Matching compares the raw data bytes of A and AAAA records with OldIP's bytes. A
                ' match is rebuilt with NewIP's bytes and keeps its name, TTL and comment.
                Dim oldIp = SdnsIP.Parse(job.GetString("OldIP")).GetBytes(), newIp = SdnsIP.Parse(job.GetString("NewIP")).GetBytes()
                result = records.Select(Function(r) If((r.RecType = DNSRecType.A OrElse r.RecType = DNSRecType.AAAA) AndAlso r.GetDataBytes().DataEquals(oldIp),
                                                       DnsRecord.Create(r.Name, r.RecType, r.TTL, newIp, r.Comment), r)).ToList()
            Case "TTL"
                ' Each matching record is cloned even when its TTL is already the target, and the
                ' clone counts as a change at the end.
                result = records.Select(Function(r) If(types.Count = 0 OrElse types.Contains(ModuleDNSRecTypes.Name(r.RecType)), r.CloneWith(r.Name, job.GetInt("TTL"), r.Comment), r)).ToList()
            Case "HOSTNAME"
                Dim oldName = DomName.Parse(job.GetString("OldName"), False), newName = DomName.Parse(job.GetString("NewName"), False)
                For Each r In records
                    Dim d = r.GetDataBytes()
                    ' Where the host name starts in the record data of the types that hold one.
                    Dim at = -1
                    Select Case r.RecType
                        ' This is the host name's offset in the data. MX, RT and AFSDB have a
                        ' 2-byte value before it, and SRV has priority, weight and port (6 bytes).
                        ' For SOA the offset 0 name is the first one.
                        Case DNSRecType.NS, DNSRecType.CNAME, DNSRecType.PTR, DNSRecType.DNAME, DNSRecType.ALIAS, DNSRecType.SOA : at = 0
                        Case DNSRecType.MX, DNSRecType.RT, DNSRecType.AFSDB : at = 2
                        Case DNSRecType.SRV : at = 6
                    End Select
                    ' p is a copy because FromBytes moves it past the name. d.SubBuf(p) then keeps
                    ' whatever follows, such as the rest of the SOA data.
                    Dim p = at
                    If at >= 0 AndAlso types.Contains(ModuleDNSRecTypes.Name(r.RecType)) AndAlso DomName.FromBytes(d, p) = oldName Then
                        ' For an MX record with data [2 preference bytes][old name], the new data
                        ' is those 2 bytes, then newName, then any remainder.
                        r = DnsRecord.Create(r.Name, r.RecType, r.TTL, d.SubBuf(0, at).Concat(newName.GetBytes()).Concat(d.SubBuf(p)), r.Comment)
                    End If
                    result.Add(r)
                Next
            Case "MX", "DNS"
                Dim recType = If(kind = "MX", DNSRecType.MX, DNSRecType.NS)
                ' Only apex records of the type are replaced; the first old one lends its TTL.
                Dim old = records.Where(Function(r) r.RecType = recType AndAlso r.Name = apex).ToList()
                If old.Count > 0 Then ttl = old(0).TTL
                ' The old records are removed and the new ones appended at the end.
                result = records.Except(old).ToList()
                If kind = "MX" Then
                    For Each o As Json.Object In job.GetArray("MX")
                        result.Add(New NameRecord(apex, DNSRecType.MX, ttl, CUShort(o.GetInt("Preference")), DomName.Parse(o.GetString("Host"), False)))
                    Next
                Else
                    For Each n In job.GetArrayStrings("NameServers")
                        result.Add(New DomainRecord(apex, DNSRecType.NS, ttl, DomName.Parse(n, False)))
                    Next
                End If
            Case "SOA"
                For Each r In records
                    Dim s = TryCast(r, SoaRecord)
                    If s IsNot Nothing Then
                        ' Fields absent from the job keep the SOA's current values, and the serial
                        ' is always kept.
                        r = New SoaRecord(s.Name, s.TTL, If(job.HasMember("MName"), DomName.Parse(job.GetString("MName"), False), s.PrimaryServer),
                                          If(job.HasMember("RName"), DomName.Parse(job.GetString("RName"), False), s.ResponsiblePerson), s.Serial,
                                          job.GetInt("Refresh", s.Refresh), job.GetInt("Retry", s.Retry), job.GetInt("Expire", s.Expire), job.GetInt("Minimum", s.MinimumTTL), s.Comment)
                    End If
                    result.Add(r)
                Next
            Case Else
                ' An unknown Type changes nothing, so the zone is not counted.
                Return Nothing
        End Select
        ' Comparison is by reference, not content: any rebuilt record counts as a change. The SOA
        ' case always rebuilds the SOA, so it always reports a change.
        If result.Count = records.Count AndAlso result.Zip(records, Function(a, b) a Is b).All(Function(same) same) Then Return Nothing
        Return result
    End Function

End Class
