''' <summary>What the zone list's changes tell the log, the event log and the secondary servers (ZoneList).</summary>
Friend Module ZoneEvents

    Friend Sub ZoneAdded(ByVal zone As ManagedZone)
        ServerHost.LogEvent(EventLogEntryType.Information, 201, "Zone " & zone.Name.ToString(ServerHost.Settings.LogIdnNative) & " added", "")
        ' Additions, removals and changes all go to ZoneList.OnZoneChanged. That method ignores
        ' secondary zones and otherwise moves the list serial on and may send a NOTIFY.
        ZoneList.OnZoneChanged(zone)
    End Sub

    Friend Sub ZoneRemoved(ByVal zone As ManagedZone)
        ServerHost.LogEvent(EventLogEntryType.Information, 202, "Zone " & zone.Name.ToString(ServerHost.Settings.LogIdnNative) & " removed", "")
        ZoneList.OnZoneChanged(zone)
    End Sub

    Friend Sub ZoneChanged(ByVal zone As ManagedZone)
        ' The serial is read inside the If, so the record set is consulted only while the
        ' diagnostic log is on.
        If DiagnosticLog.Enabled Then DiagnosticLog.Write(0, "Zone " & zone.Name.ToString(ServerHost.Settings.LogIdnNative) & " updated (serial " &
                                                          zone.GetRecordSet().GetSerial().ToString() & ")", False)
        ZoneList.OnZoneChanged(zone)
    End Sub

    Friend Sub ZonesLoaded()
        ' Only logs the count. Unlike the other events, it does not touch ZoneList.
        ServerHost.LogEvent(EventLogEntryType.Information, 200, ZoneManager.Zones.Count & " zone(s) loaded", "")
    End Sub

End Module
