Imports WelviLix.SimpleDNS

''' <summary>
''' This server's list of primary zones, which its secondary servers (DNS_MasterSlave_Slaves) take
''' by a zone transfer of master._zonelist (MasterZoneSync on their side). AXFR gives the whole list:
''' a NULL record per zone holding the zone's serial, TTL bit 1 for a suspended zone. IXFR from a
''' list serial since which the changes are known gives those only: master_zone_header records for
''' the zones added or changed, an end record, master_zone_section records naming the zones
''' removed. The list's serial is the slave serial (LicenseManager: minutes since 1970, settings row
''' slaveserial); each change moves it on and sends the secondary servers a NOTIFY.
''' </summary>
Friend Module ZoneList

    ''' <summary>The zones changed, with the list serial each change gave.</summary>
    Private ReadOnly Changes As New List(Of (Serial As SerialNumber, Zone As DomName))
    ''' <summary>The list serial from which Changes knows every change.</summary>
    Private ChangesFrom As SerialNumber?
    Private ReadOnly Epoch As New DateTime(1970, 1, 1)

    Friend Function GetSerial() As SerialNumber
        If LicenseManager._slaveSerialTime = Nothing Then
            Dim minutes As Integer
            Integer.TryParse(Database.GetText("slaveserial"), minutes)
            LicenseManager._slaveSerialTime = Epoch.AddMinutes(minutes)
        End If
        Return New SerialNumber(CInt(LicenseManager._slaveSerialTime.Subtract(Epoch).TotalMinutes))
    End Function

    ''' <summary>A primary zone was added, removed, changed or suspended: the list has a new serial.</summary>
    Friend Sub OnZoneChanged(ByVal zone As ManagedZone)
        If zone.ZoneSettings.IsSecondary() Then Exit Sub
        SyncLock Changes
            Dim before = GetSerial()
            If Not ChangesFrom.HasValue OrElse Changes.Count >= 1000 Then
                Changes.Clear()
                ChangesFrom = before
            End If
            LicenseManager._slaveSerialTime = LicenseManager._slaveSerialTime.AddMinutes(1)
            LicenseManager.SaveSlaveSerial()
            Changes.Add((GetSerial(), zone.Name))
        End SyncLock
        If ServerHost.Settings.SendNotify Then ManagedZone.SendNotifyTo(DomName.master_zonelist, GetSoa(), ServerHost.Settings.SlaveAddresses)
    End Sub

    Private Function GetSoa() As SoaRecord
        Dim server = ServerHost.Settings.ServerName
        Return New SoaRecord(DomName.master_zonelist, 0, server, DomName.Parse("hostmaster", False) & server, GetSerial(), 3600, 600, 1209600, 0)
    End Function

    ''' <summary>The reply to a transfer request for the list (the caller checked that the client may have it).</summary>
    Friend Function GetTransferMessages(ByVal req As DnsRequest, ByVal tsig As TsigContext) As Byte()()
        Dim key As MasterKeyInfo = Nothing
        Dim refused = ManagedZone.CheckTransferKey(req, tsig, Nothing, key)
        If refused IsNot Nothing Then Return refused
        Dim soa As SoaRecord, changed As List(Of DomName) = Nothing
        SyncLock Changes
            soa = GetSoa()
            Dim held = If(req.QueryType = DNSRecType.IXFR, req.ClientSoa, Nothing)
            If held IsNot Nothing AndAlso ChangesFrom.HasValue AndAlso held.Serial >= ChangesFrom.Value AndAlso held.Serial <= soa.Serial Then
                changed = Changes.Where(Function(c) c.Serial > held.Serial).Select(Function(c) c.Zone).Distinct().ToList()
            End If
        End SyncLock
        Dim primaries = ZoneManager.Zones.Values.Where(Function(z) z.ZoneSettings.IsPrimary()).ToDictionary(Function(z) z.Name)
        Using w As New ZoneTransferWriter(req.RawQueryName, req.QueryId, tsig, key, req.QueryType)
            w.WriteRecord(soa)
            If changed Is Nothing Then
                For Each z In primaries.Values
                    w.WriteRecord(ZoneEntry(z, DNSRecType.NULL))
                Next
            ElseIf changed.Count > 0 Then
                For Each n As DomName In changed.Where(AddressOf primaries.ContainsKey)
                    w.WriteRecord(ZoneEntry(primaries(n), DNSRecType.master_zone_header))
                Next
                w.WriteRecord(New NullRecord(DomName.master_zonelist, DNSRecType.end, 0, New IWireWritable(New Byte() {})))
                For Each n As DomName In changed.Where(Function(c) Not primaries.ContainsKey(c))
                    w.WriteRecord(New DomainRecord(DomName.master_zonelist, DNSRecType.master_zone_section, 0, n))
                Next
            End If
            If changed Is Nothing OrElse changed.Count > 0 Then w.WriteRecord(soa)
            Return w.GetPackets()
        End Using
    End Function

    ''' <summary>A zone's entry: its name, its serial as data, TTL 1 when it is suspended.</summary>
    Private Function ZoneEntry(ByVal zone As ManagedZone, ByVal recType As DNSRecType) As DnsRecord
        Return New NullRecord(zone.Name, recType, If(zone.ZoneSettings.Suspended, 1, 0), New IWireWritable(zone.GetRecordSet().GetSerial().ToBytes()))
    End Function

End Module
