Imports WelviLix.SimpleDNS

''' <summary>
''' Something this server refreshes from a master server: a zone (ManagedZone) or a master's zone
''' list (MasterZoneSync). The transfer workers (QueryWorker) check and fetch it; ZoneManager
''' schedules it by NextCheck.
''' </summary>
Friend MustInherit Class QueryItem

    Friend Enum ZoneState
        Idle
        Queued
        Transferring
        PendingCheck
        fzoneinfo_idle = Idle
        fzoneinfo_wait_resp = Transferring
        fzoneinfo_got_resp = PendingCheck
    End Enum

    Friend ReadOnly ZoneName As DomName
    Friend State As ZoneState = ZoneState.Idle
    ''' <summary>The SOA of the data held, Nothing before the first transfer.</summary>
    Friend Soa As SoaRecord
    Friend LastRefresh As DateTime
    Friend NextCheck As DateTime
    ''' <summary>Fetch the whole zone at the next transfer, without comparing serials first.</summary>
    Friend ForceTransfer As Boolean

    Protected Sub New(ByVal name As DomName)
        ZoneName = name
    End Sub

    ''' <summary>A complete answer from the master (a zone transfer of a zone list).</summary>
    Public MustOverride Sub HandleReply(ByVal rslt As DnsMessage)
    ''' <summary>The records of a transfer, first and last being the SOA.</summary>
    Public MustOverride Sub ApplyRecords(ByVal rslt As List(Of DnsRecord))
    ''' <summary>The master's serial was checked and nothing changed.</summary>
    Public MustOverride Sub Tick()
    Public MustOverride Sub OnTransferComplete(ByVal addr As SdnsIP, ByVal reason As String, ByVal isfinal As Boolean)
    Public MustOverride Function IsExpired() As Boolean
    Public MustOverride Function GetMasterAddress() As SdnsIP
    Public MustOverride Function GetMasterKey() As MasterKeyInfo
    Public MustOverride Function IsManagedZone() As Boolean

    Friend Overridable Function IsSuspended() As Boolean
        Return False
    End Function

    ''' <summary>Fetches the whole data now.</summary>
    Friend Sub Refresh()
        ForceTransfer = True
        ZoneManager.DispatchTransfer(Me)
    End Sub

    ''' <summary>Checks the master's serial and fetches the data when it changed.</summary>
    Friend Sub RefreshFromQueue()
        ZoneManager.DispatchTransfer(Me)
    End Sub

    ''' <summary>
    ''' A NOTIFY from the master: a check is due now unless the announced serial is not newer than
    ''' the one held; during a transfer, another check follows it.
    ''' </summary>
    Friend Sub HandleNotify(ByVal announced As SoaRecord)
        If announced IsNot Nothing AndAlso Soa IsNot Nothing AndAlso announced.Serial <= Soa.Serial Then Return
        ' The check runs on the server's UI context, where the zone manager schedules transfers.
        ServerHost.UiContext.Post(Sub(s)
                                      NextCheck = DateTime.UtcNow
                                      If (State = ZoneState.Idle OrElse State = ZoneState.Transferring) AndAlso Not IsSuspended() Then RefreshFromQueue()
                                  End Sub, Nothing)
    End Sub

End Class
