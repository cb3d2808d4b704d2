Imports WelviLix.SimpleDNS

' Dynamic updates (RFC 2136) of a primary zone.
Partial Friend NotInheritable Class ManagedZone

    ''' <summary>
    ''' Checks the prerequisites of an update request and applies its changes. The request was
    ''' checked by DnsRequest.CheckUpdateRequest; keyInfo is the server's key it was signed with.
    ''' </summary>
    Friend Function HandleUpdateAsync(ByVal req As DnsRequest, ByVal reader As RecordReader, ByVal keyInfo As TSigUpdateKey) As Task(Of DnsConstants.DnsResponseCode)
        ' Runs the update synchronously and wraps its response code in an already completed task.
        Return Task.FromResult(ApplyUpdate(req, reader, keyInfo))
    End Function

    Private Function ApplyUpdate(ByVal req As DnsRequest, ByVal reader As RecordReader, ByVal keyInfo As TSigUpdateKey) As DnsConstants.DnsResponseCode
        ' Only a primary zone that holds data takes updates; otherwise the reply is NotAuth.
        If ZoneSettings.IsSecondary() OrElse ZoneData Is Nothing Then Return DnsConstants.DnsResponseCode.NotAuth
        ' A signed request is judged by its key's MayUpdate for this zone, and an unsigned one by
        ' the client address being in AllowUpdate.
        If keyInfo IsNot Nothing Then
            If Not keyInfo.MayUpdate(Name) Then Return DnsConstants.DnsResponseCode.Refused
        ElseIf Not ZoneSettings.AllowUpdate.Contains(req.ClientIp) Then
            Return DnsConstants.DnsResponseCode.Refused
        End If
        ' ChangeLock keeps other changes out between reading the records and saving the result.
        SyncLock ChangeLock
            ' The updates work on a copy, so a prerequisite that fails returns before anything in
            ' the zone changes.
            Dim records = ZoneData.ToList()
            ' Offset 12 passes the header, then the zone name and its type and class (4 bytes),
            ' which leaves the reader at the prerequisite section.
            reader.CurPos = 12
            reader.TrySkipDomain()
            reader.Skip(4)
            Dim required As New List(Of DnsRecord)
            For n = 1 To reader.SecCt(1)
                Dim name As DomName = Nothing
                reader.TryReadDomain(name)
                ' The TTL of a prerequisite is skipped because only name, type, class and data
                ' count.
                Dim recType = CType(reader.ReadUInt16(), DNSRecType), recClass = reader.ReadUInt16()
                reader.Skip(4)
                Dim rdata = reader.ReadBytes(reader.ReadUInt16())
                Dim atName = records.Where(Function(r) r.Name = name)
                Dim ofType = atName.Where(Function(r) recType = DNSRecType.ANY OrElse r.RecType = recType)
                ' Class 255 (ANY) requires the name or set to exist (NameError or NXRRSet when
                ' absent), class 254 (NONE) requires it to be absent, and any other class is a
                ' record whose exact value is required.
                Select Case recClass
                    Case 255
                        If Not ofType.Any() Then Return If(recType = DNSRecType.ANY, DnsConstants.DnsResponseCode.NameError, DnsConstants.DnsResponseCode.NXRRSet)
                    Case 254
                        If ofType.Any() Then Return If(recType = DNSRecType.ANY, DnsConstants.DnsResponseCode.YXDomain, DnsConstants.DnsResponseCode.YXRRSet)
                    Case Else
                        required.Add(DnsRecord.Create(name, recType, 0, rdata, ""))
                End Select
            Next
            ' Value-dependent prerequisites: each named set must hold exactly the records given.
            For Each g In required.GroupBy(Function(r) r.GetKey())
                Dim have = records.Where(Function(r) r.GetKey() = g.Key).ToList()
                ' Each set must match in count and data: requiring two A records where the zone
                ' holds three gives NXRRSet.
                If have.Count <> g.Count() OrElse Not g.All(Function(r) have.Any(Function(h) h.DataEquals(r))) Then Return DnsConstants.DnsResponseCode.NXRRSet
            Next
            Dim changed = False
            ' The update section follows, and here each record's TTL is read because added records
            ' keep it.
            For n = 1 To reader.SecCt(2)
                Dim name As DomName = Nothing
                reader.TryReadDomain(name)
                Dim recType = CType(reader.ReadUInt16(), DNSRecType), recClass = reader.ReadUInt16()
                Dim ttl = reader.ReadInt32()
                Dim rdata = reader.ReadBytes(reader.ReadUInt16())
                Dim isApex = (name = Name)
                Select Case recClass
                    ' Class 1 adds a record. An SOA is taken only with a higher serial and goes
                    ' first in the list.
                    Case 1
                        Dim rec = DnsRecord.Create(name, recType, ttl, rdata, "")
                        If recType = DNSRecType.SOA Then
                            If isApex AndAlso DirectCast(rec, SoaRecord).Serial > ZoneData.GetSerial() Then
                                records.RemoveAll(Function(r) r.RecType = DNSRecType.SOA)
                                records.Insert(0, rec)
                                changed = True
                            End If
                        ElseIf records.Any(Function(r) r.Name = name AndAlso r.RecType <> DNSRecType.RRSIG AndAlso r.RecType <> DNSRecType.NSEC AndAlso
                                               (r.RecType = DNSRecType.CNAME) <> (recType = DNSRecType.CNAME)) Then
                            ' A CNAME beside other data at a name: the update record is ignored (RFC 2136 3.4.2.2).
                        ElseIf Not records.Any(Function(r) r.Name = name AndAlso r.DataEquals(rec) AndAlso r.TTL = ttl) Then
                            ' The same data (or a CNAME) is replaced.
                            records.RemoveAll(Function(r) r.Name = name AndAlso (r.DataEquals(rec) OrElse recType = DNSRecType.CNAME AndAlso r.RecType = DNSRecType.CNAME))
                            ' A record with the same data but another TTL was removed just above,
                            ' so it is replaced rather than doubled.
                            records.Add(rec)
                            changed = True
                        End If
                    Case 255
                        ' Class 255 deletes a whole set, or every set at the name for type ANY.
                        ' The OrElse keeps an earlier change recorded.
                        changed = records.RemoveAll(Function(r) r.Name = name AndAlso (recType = DNSRecType.ANY OrElse r.RecType = recType) AndAlso
                                                        Not (isApex AndAlso (r.RecType = DNSRecType.SOA OrElse r.RecType = DNSRecType.NS))) > 0 OrElse changed
                    Case 254
                        ' Class 254 deletes the single record whose data matches. An SOA is never
                        ' deleted this way.
                        Dim rec = DnsRecord.Create(name, recType, 0, rdata, "")
                        changed = records.RemoveAll(Function(r) r.Name = name AndAlso r.DataEquals(rec) AndAlso r.RecType <> DNSRecType.SOA) > 0 OrElse changed
                End Select
            Next
            ' A version is saved and NOTIFY is sent only when something changed. SetRecords
            ' advances the serial if the SOA did not.
            If changed Then
                SetRecords(records, "Dynamic update from " & req.ClientIp.ToString())
                OnRecordsChanged(True)
            End If
        End SyncLock
        ' NoError is also the reply when the update changed nothing.
        Return DnsConstants.DnsResponseCode.NoError
    End Function

End Class
