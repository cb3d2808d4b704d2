' Serves the HTTP API's zone and plug-in lookups. FindPlugin resolves plug-in settings from query
' parameters. UpsertZoneAsync creates or updates a zone: a primary zone from zone text when no IP
' is given, and a secondary zone fetched from the given primary IP otherwise.
Imports System.Collections.Specialized
Imports WelviLix.SimpleDNS

Friend NotInheritable Class ZoneApi

    ''' <summary>
    ''' A name parameter takes precedence over an id parameter. An exact case-sensitive match is
    ''' tried before a case-insensitive one. A malformed Guid or a missing parameter gives Nothing.
    ''' </summary>
    Private Shared Function FindPlugin(ByVal query As NameValueCollection) As PluginSettings
        If Not String.IsNullOrEmpty(query("name")) Then
            Dim name = query("name").Trim()
            Dim result = ServerHost.Plugins.Instances.Find(Function(p) p.DisplayName = name)
            If result IsNot Nothing Then Return result
            Return ServerHost.Plugins.Instances.Find(Function(p) String.Compare(p.DisplayName, name, True) = 0)
        ElseIf Not String.IsNullOrEmpty(query("id")) Then
            Dim id As Guid
            Try
                id = New Guid(query("id"))
            Catch ex As Exception
                Return Nothing
            End Try
            Return ServerHost.Plugins.Instances.Find(Function(p) p.Id = id)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' An interval of -1 keeps the existing group, or uses 0 for a new zone.
    ''' </summary>
    Friend Shared Async Function UpsertZoneAsync(ByVal domain As DomName, ByVal zoneText As String, ByVal ip As SdnsIP, ByVal interval As Integer) As Task(Of Boolean)
        Dim records As DnsMessage = Nothing
        Dim zone As ManagedZone = Nothing
        If ip Is Nothing Then
            If String.IsNullOrEmpty(zoneText) Then Return False
            records = RecordTools.ParseZoneText(zoneText, domain, False)
            If records.HasErrors() Then Return False
        End If
        If ZoneManager.Zones.TryGetValue(domain, zone) Then
            ' Switching between primary and secondary, or changing the primary IP, removes the
            ' zone so it is recreated below.
            If zone.ZoneSettings.PrimaryIP Is Nothing And ip IsNot Nothing OrElse zone.ZoneSettings.PrimaryIP IsNot Nothing And ip Is Nothing OrElse zone.ZoneSettings.PrimaryIP IsNot Nothing And ip IsNot Nothing AndAlso zone.ZoneSettings.PrimaryIP <> ip Then
                ZoneManager.RemoveZone(zone)
            Else
                If interval <> -1 Then
                    zone.ZoneSettings.Group = interval
                End If
                ' Secondary zones return after their settings are saved, since their records come
                ' from transfers.
                zone.ZoneSettings.ParseFile(zoneText)
                zone.SaveZoneSettings()
                If zone.ZoneSettings.PrimaryIP IsNot Nothing Then Return True
                Await zone.UpdateRecordsAsync("Zone updated through HTTP API (v. 1)",
                               Function(ctx As ZoneChangeContext) As IEnumerable(Of DnsRecord)
                                   Dim selection = RecordSelection.Compare(ctx, records, True)
                                   ' Returns Nothing when the comparison finds nothing added or
                                   ' removed.
                                   If selection.Added.Count = 0 AndAlso selection.Removed.Count = 0 Then Return Nothing
                                   Return records
                               End Function)
                Return True
            End If
        End If
        ' This limit is checked after any removal above, so a replaced zone can end up removed but
        ' not recreated.
        If LicenseManager.GetEditionLimit() > 0 And ZoneManager.Zones.Count >= LicenseManager.GetEditionLimit() Then Return False
        zone = New ManagedZone(domain, ip, If(interval = -1, 0, interval))
        zone.ZoneSettings.ParseFile(zoneText)
        ' Only primary zones get parsed records and a signing job. Secondary zones start a
        ' transfer instead.
        zone.LoadNewRecords(If(ip Is Nothing, records, Nothing))
        ZoneManager.AddZone(zone, True, "Zone added through HTTP API (v. 1)")
        If ip Is Nothing Then zone.RunSigningJob()
        zone.OnRecordsChanged(True)
        If ip IsNot Nothing Then
            ZoneManager.DispatchTransfer(zone)
        End If
        Return True
    End Function

End Class
