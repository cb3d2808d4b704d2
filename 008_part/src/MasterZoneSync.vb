' Keeps this server's zone list in step with a primary's catalog of zones, using a query item that
' is itself not a managed zone. A reply or transfer result is walked record by record. Header and
' section records add zones that are missing, refresh the serial and suspension of zones already
' held, or remove zones owned by this primary, and each end record toggles between these modes.
' After each pass the SOA sets when the next check happens. A failed transfer frees this primary's
' waiting zones.
Option Strict Off
Option Explicit On

Imports WelviLix.SimpleDNS

Friend NotInheritable Class MasterZoneSync
    Inherits QueryItem

    ''' <summary>
    ''' Its address is given to each new zone as its primary, and only zones with that primary are
    ''' removed; its key is returned as the transfer key.
    ''' </summary>
    Friend _master As ServerConfig.MasterServer

    Sub New()
        MyBase.New(DomName.master_zonelist)
    End Sub

    Overrides Sub HandleReply(
                                            ByVal rslt As DnsMessage)
        If State = ZoneState.Transferring Then
            State = ZoneState.Idle
            Soa = rslt.GetSoa()
            LastRefresh = DateTime.UtcNow
            ' Waits Refresh seconds but never less than MinSoaRefresh; for example, Refresh 300
            ' with a minimum of 900 gives 900 seconds.
            NextCheck = LastRefresh.AddSeconds(Math.Max(Soa.Refresh(), ServerHost.Settings.MinSoaRefresh))
            ZoneManager.ApplyServerRecords(_master.Address, rslt)
        End If
    End Sub

    Overrides Sub ApplyRecords(
                                                    ByVal rslt As List(Of DnsRecord))
        Dim fin As Boolean = True

        ' Skips the first and last records; the first one is cast to the SOA afterwards, so the
        ' list needs at least that record.
        For i = 1 To rslt.Count - 2
            Dim rec = rslt(i)
            If rec.RecType = DNSRecType.end Then
                ' Records before the first end record add or update zones, records after it remove
                ' them, and a second end record switches back.
                fin = Not fin
            ElseIf rec.RecType = DNSRecType.master_zone_header Or
                rec.RecType = DNSRecType.master_zone_section Then

                Dim zn As DomName
                If rec.RecType = DNSRecType.master_zone_header Then
                    zn = rec.Name
                Else
                    zn = CType(rec, DomainRecord).Target
                End If

                If fin Then
                    If Not ZoneManager.Zones.ContainsKey(zn) Then
                        ' An edition limit of 0 means no cap; with limit 10 and 10 zones held,
                        ' further zones are skipped without notice.
                        If LicenseManager.GetEditionLimit() = 0 OrElse ZoneManager.Zones.Count < LicenseManager.GetEditionLimit() Then
                            Dim zone As New ManagedZone(
                                zn, _master.Address, 0)
                            ' The lowest TTL bit carries the suspended flag: TTL 3 suspends the
                            ' zone and TTL 2 does not.
                            zone.ZoneSettings.Suspended = (rec.TTL And 1) = 1
                            ZoneManager.AddZone(zone, True, Nothing)
                            ZoneManager.DispatchTransfer(zone)
                        End If
                    ElseIf rec.RecType = DNSRecType.master_zone_header Then
                        With CType(rec, NullRecord)
                            ' The serial is read from the first four data bytes; shorter data
                            ' leaves the zone untouched, including its suspension.
                            If .Data.Length() >= 4 Then
                                With ZoneManager.Zones(zn)
                                    ' A newer serial on the primary makes the zone check it now.
                                    If .ZoneSettings.IsSecondary() AndAlso SerialNumber.FromPosition(CType(rec, NullRecord).Data, 0) > .GetRecordSet().GetSerial() Then .HandleNotify(Nothing)
                                    .SetSuspended((rec.TTL And 1) = 1)
                                End With
                            End If
                        End With
                    End If
                Else
                    Dim zone As ManagedZone
                    If ZoneManager.Zones.TryGetValue(zn, zone) Then
                        ' Zones from another primary, or with no primary, are kept even when they
                        ' are listed for removal.
                        If (Not zone.ZoneSettings.PrimaryIP Is Nothing) AndAlso
                                zone.ZoneSettings.PrimaryIP = _master.Address Then
                            ZoneManager.RemoveZone(zone)
                        End If
                    End If
                End If
            End If
        Next
        Soa = CType(rslt(0), SoaRecord)
        LastRefresh = DateTime.UtcNow
        NextCheck = LastRefresh.AddSeconds(Math.Max(Soa.Refresh(), ServerHost.Settings.MinSoaRefresh))
    End Sub

    Overrides Sub Tick()
        'ignore
    End Sub

    Overrides Sub OnTransferComplete(
                                            ByVal addr As SdnsIP,
                                            ByVal reason As String,
                                            ByVal isfinal As Boolean)

        ' Acts only while a transfer is running, so a repeat call after going idle changes
        ' nothing.
        If State = ZoneState.Transferring Then
            State = ZoneState.Idle
            If _master.Address = addr Then
                ' Only a final failure is logged, but the retry time below is set either way.
                If isfinal Then
                    ServerHost.LogEvent(EventLogEntryType.Warning, 503, "Failed To zone transfer " & ZoneName.ToString(ServerHost.Settings.LogIdnNative) & " from " & _master.Address.ToString &
                        " (" & reason & ")", "")
                End If
                NextCheck = DateTime.UtcNow.AddSeconds(ServerHost.Settings.ExpiredRetry)
                ' Frees this primary's zones left waiting in PendingCheck so they can be scheduled
                ' again.
                For Each zone In ZoneManager.Zones.Values
                    With zone
                        If Not .ZoneSettings.PrimaryIP Is Nothing AndAlso
                                .ZoneSettings.PrimaryIP = _master.Address AndAlso
                                .State = ZoneState.PendingCheck Then
                            .State = ZoneState.Idle
                        End If
                    End With
                Next
            End If
        End If

    End Sub

    Overrides Function IsExpired() As Boolean
        If Soa Is Nothing Then
            IsExpired = True
        Else
            ' The item is expired once LastRefresh plus the larger of Expire and MinSoaExpire is
            ' reached; before any SOA exists it always counts as expired.
            IsExpired = DateTime.Compare(LastRefresh.AddSeconds(
                Math.Max(Soa.Expire(), ServerHost.Settings.MinSoaExpire)),
               DateTime.UtcNow) <= 0
        End If
    End Function

    Overrides Function GetMasterAddress() As SdnsIP
        GetMasterAddress = _master.Address
    End Function

    Overrides Function GetMasterKey() As MasterKeyInfo
        GetMasterKey = _master.TSigKey
    End Function

    Overrides Function IsManagedZone() As Boolean
        IsManagedZone = False
    End Function
End Class
