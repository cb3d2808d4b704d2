''' <summary>
''' The DHCP server plug-in. The server loads it from its plugins folder (DHCPPlugIn.dll, type
''' DHCPPlugIn) and the GUI shows its options page. It answers DHCP requests on the configured
''' server address and port, keeps the lease table as its state, and sends each lease to the
''' GUI's view.
''' </summary>
Public Class DHCPPlugIn
    Implements IPlugInBase, IOptionsUI, IViewUI, IState, INoDNS

    Public Property Host As IHost Implements IPlugInBase.Host
    Public Event MsgToViewUI(clientID As Integer, data As Byte()) Implements IViewUI.MsgToViewUI

    Friend Config As dhcpConfig
    Friend Leases As New dhcpLeaseCol
    ' Packets, view requests and stopping run one at a time here, so the lease table needs no lock.
    Private ReadOnly Sync As New OneAtATimeSyncContext
    Private Udp As Net.Sockets.UdpClient

    Public Sub LoadConfig(config As String, instanceID As Guid, dataPath As String) Implements IPlugInBase.LoadConfig
        Me.Config = dhcpConfig.Load(config)
    End Sub

    Public Function StartService() As Task Implements IPlugInBase.StartService
        Udp = New Net.Sockets.UdpClient(New Net.IPEndPoint(Config.ServerIP.ToIPAddress, Config.Port)) With {.EnableBroadcast = True}
        Udp.BeginReceive(Sync.WrapAsyncCB(AddressOf Received), Udp)
        Return Task.CompletedTask
    End Function

    Public Sub StopService() Implements IPlugInBase.StopService
        Sync.Send(Sub(s)
                      If Udp IsNot Nothing Then Udp.Close()
                      Udp = Nothing
                  End Sub, Nothing)
    End Sub

    Public Function GetTypeInfo() As TypeInfo Implements IPlugInBase.GetTypeInfo
        Return New TypeInfo With {.Name = "DHCP Server", .InfoURL = ""}
    End Function

    ''' <summary>Two instances cannot listen on the same address and port.</summary>
    Public Function InstanceConflict(config1 As String, config2 As String, ByRef errorMsg As String) As Boolean Implements IPlugInBase.InstanceConflict
        Dim c1 = dhcpConfig.Load(config1), c2 = dhcpConfig.Load(config2)
        If c1.ServerIP <> c2.ServerIP OrElse c1.Port <> c2.Port Then Return False
        errorMsg = "Another DHCP Server instance already uses IP address " & c1.ServerIP.ToString
        Return True
    End Function

    Public Function GetOptionsUI(instanceID As Guid, server As Object) As OptionsUI Implements IOptionsUI.GetOptionsUI
        Return New DhcpOptionsUI
    End Function

    ''' <summary>A view that opens sends the byte 1 and gets every lease back, one message each.</summary>
    Public Sub MsgFromViewUI(clientID As Integer, data As Byte()) Implements IViewUI.MsgFromViewUI
        If data.Length = 0 OrElse data(0) <> 1 Then Exit Sub
        Sync.Post(Sub(s)
                      For Each l As dhcpLease In Leases
                          RaiseEvent MsgToViewUI(clientID, l.GetViewMsg)
                      Next
                  End Sub, Nothing)
    End Sub

    Public Sub LoadState(state As String) Implements IState.LoadState
        Dim doc As New Xml.XmlDocument
        doc.LoadXml(state)
        Leases = New dhcpLeaseCol
        For Each e As Xml.XmlElement In doc.DocumentElement.GetElementsByTagName("Lease")
            Leases.Add(New dhcpLease With {
                .IPAddr = SdnsIPv4.Parse(e.GetAttribute("IP")),
                .Expires = New DateTime(Long.Parse(e.GetAttribute("Expires")), DateTimeKind.Utc),
                .ClientName = e.GetAttribute("Name"),
                .HWAddr = ByteLabel.FromHex(e.GetAttribute("MAC")),
                .ClientID = If(e.HasAttribute("ClientID"), ByteLabel.FromHex(e.GetAttribute("ClientID")), Nothing),
                .IsAlias = e.GetAttribute("Alias") = "true",
                .Declined = e.GetAttribute("Declined") = "true"})
        Next
    End Sub

    ''' <summary>The leases as XML, "Expires" in ticks (UTC); empty for none.</summary>
    Public Function SaveState() As String Implements IState.SaveState
        If Leases.Count = 0 Then Return ""
        Dim doc As New Xml.XmlDocument
        Dim root = doc.AppendChild(doc.CreateElement("Leases"))
        For Each l As dhcpLease In Leases
            Dim e = doc.CreateElement("Lease")
            e.SetAttribute("IP", l.IPAddr.ToString)
            e.SetAttribute("Expires", l.Expires.Ticks.ToString)
            e.SetAttribute("Name", l.ClientName)
            e.SetAttribute("MAC", l.HWAddr.ToHex)
            If l.ClientID IsNot Nothing Then e.SetAttribute("ClientID", l.ClientID.ToHex)
            If l.IsAlias Then e.SetAttribute("Alias", "true")
            If l.Declined Then e.SetAttribute("Declined", "true")
            root.AppendChild(e)
        Next
        Return doc.OuterXml
    End Function

    Private Sub Received(ar As IAsyncResult)
        Dim u = DirectCast(ar.AsyncState, Net.Sockets.UdpClient)
        ' A socket closed by StopService is no longer Udp; its last callback ends here.
        If u IsNot Udp Then Exit Sub
        Try
            Dim from As Net.IPEndPoint = Nothing, sendTo As Net.IPEndPoint = Nothing
            Dim pkt = u.EndReceive(ar, from)
            Dim reply = Answer(pkt, from, sendTo)
            If reply IsNot Nothing Then u.Send(reply, reply.Length, sendTo)
        Catch ex As Exception
            Host.AsyncError(ex)
        End Try
        u.BeginReceive(Sync.WrapAsyncCB(AddressOf Received), u)
    End Sub

    ''' <summary>The reply to one packet and where it goes; Nothing when the packet gets none.</summary>
    Friend Function Answer(pkt As Byte(), from As Net.IPEndPoint, ByRef sendTo As Net.IPEndPoint) As Byte()
        Dim msgType As Byte, serverID As SdnsIPv4 = Nothing
        Dim rq = ParseRequest(pkt, SdnsIPv4.FromIPAddress(from.Address), msgType, serverID)
        If rq Is Nothing Then Return Nothing
        If Config.LogParams Then Host.LogLine("DHCP message " & msgType & " from " & HWToString(rq.HWAddr) & ", parameters requested: " & String.Join(",", rq.ParamsWanted))
        ' A request that names another server answers that server's offer.
        If serverID IsNot Nothing AndAlso serverID <> Config.ServerIP Then Return Nothing
        ' Replies go back where the request came from; a client that has no address yet gets a broadcast.
        sendTo = If(rq.FromIP = SdnsIPv4.Any, New Net.IPEndPoint(Net.IPAddress.Broadcast, Config.Port + 1), from)
        Dim res As dhcpReservation = Nothing, ip As SdnsIPv4, l As dhcpLease = Nothing
        Select Case msgType
            Case MsgDiscover
                ip = ChooseIP(rq, res)
                If ip IsNot Nothing Then Return BuildReply(pkt, MsgOffer, ip, Config, OptionsFor(res), res?.SupplyHN, rq)
            Case MsgRequest
                ' Option 50 while selecting or rebooting, ciaddr while renewing.
                If rq.WantsIP Is Nothing Then rq.WantsIP = rq.ClientIP
                If rq.WantsIP = SdnsIPv4.Any Then Return Nothing
                ip = ChooseIP(rq, res)
                If ip Is Nothing Then Return Nothing
                If ip <> rq.WantsIP Then Return BuildReply(pkt, MsgNak, Nothing, Config, Nothing, Nothing, rq)
                Grant(rq, ip, res)
                Return BuildReply(pkt, MsgAck, ip, Config, OptionsFor(res), res?.SupplyHN, rq)
            Case MsgDecline
                ' The address is in use by another device: it is held back for a lease period.
                If rq.WantsIP Is Nothing Then Return Nothing
                Leases.Remove(rq.WantsIP)
                Leases.Add(New dhcpLease With {.IPAddr = rq.WantsIP, .Expires = ExpiryFor(Config.DefOptions), .ClientName = "",
                                               .HWAddr = rq.HWAddr, .ClientID = rq.ClientID, .Declined = True})
            Case MsgRelease
                If Leases.TryGetValue(rq.ClientIP, l) AndAlso Not l.Declined AndAlso IsSameClient(l, rq) Then
                    l.Expires = DateTime.UtcNow
                    RaiseEvent MsgToViewUI(-1, l.GetViewMsg)
                    If Not rq.NoName Then UpdateDns(l, True)
                End If
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The address for this client: its reservation's, else its current lease's, else the one it
    ''' asks for when free, else the first free one of the scope. Nothing when it gets none.
    ''' </summary>
    Friend Function ChooseIP(rq As dhcpRequest, ByRef res As dhcpReservation) As SdnsIPv4
        res = Config.Reservations.Find(Function(r) If(r.ByName, rq.ClientName IsNot Nothing AndAlso
                                                      String.Equals(r.Name, rq.ClientName, StringComparison.OrdinalIgnoreCase), r.HWAddr = rq.HWAddr))
        If res IsNot Nothing Then Return res.IPAddr
        If Not Config.DynAssign Then Return Nothing
        Dim own = Leases.FirstOrDefault(Function(x) Not x.Declined AndAlso IsSameClient(x, rq) AndAlso IsFree(x.IPAddr, rq))
        If own IsNot Nothing Then Return own.IPAddr
        If rq.WantsIP IsNot Nothing AndAlso IsFree(rq.WantsIP, rq) Then Return rq.WantsIP
        For a As UInt32 = Config.ScopeFrom.Data To Config.ScopeTo.Data
            If IsFree(New SdnsIPv4(a), rq) Then Return New SdnsIPv4(a)
        Next
        Return Nothing
    End Function

    ''' <summary>In the scope, not reserved, and not leased to another client unless that lease has expired.</summary>
    Private Function IsFree(ip As SdnsIPv4, rq As dhcpRequest) As Boolean
        If ip.Data < Config.ScopeFrom.Data OrElse ip.Data > Config.ScopeTo.Data Then Return False
        If Config.Reservations.Exists(Function(r) r.IPAddr = ip) Then Return False
        Dim l As dhcpLease = Nothing
        Return Not Leases.TryGetValue(ip, l) OrElse l.HasExpired OrElse (Not l.Declined AndAlso IsSameClient(l, rq))
    End Function

    Private Shared Function IsSameClient(l As dhcpLease, rq As dhcpRequest) As Boolean
        If l.ClientID IsNot Nothing AndAlso rq.ClientID IsNot Nothing Then Return l.ClientID = rq.ClientID
        Return l.HWAddr = rq.HWAddr
    End Function

    ''' <summary>Records the lease in place of the address's and the client's earlier ones, and sends it to the GUI's views.</summary>
    Private Sub Grant(rq As dhcpRequest, ip As SdnsIPv4, res As dhcpReservation)
        Dim lease As New dhcpLease With {.IPAddr = ip, .Expires = ExpiryFor(OptionsFor(res)), .ClientName = If(res?.SupplyHN, If(rq.ClientName, "")),
                                         .ClientID = rq.ClientID, .HWAddr = rq.HWAddr}
        For Each old In Leases.Where(Function(x) x.IPAddr = ip OrElse (Not x.Declined AndAlso IsSameClient(x, rq))).ToList
            Leases.Remove(old.IPAddr)
            If Not rq.NoName AndAlso (old.IPAddr <> ip OrElse old.ClientName <> lease.ClientName) Then UpdateDns(old, True)
        Next
        Leases.Add(lease)
        RaiseEvent MsgToViewUI(-1, lease.GetViewMsg)
        If Not rq.NoName Then UpdateDns(lease, False)
    End Sub

    ''' <summary>
    ''' The lease's name under the DNS suffix and its address, in the server's zones as UpdateForward
    ''' and UpdateReverse ask; a released lease's records are removed. The server logs what fails.
    ''' </summary>
    Private Sub UpdateDns(l As dhcpLease, released As Boolean)
        Dim name As DomName = Nothing
        If String.IsNullOrEmpty(l.ClientName) OrElse Not DomName.TryParse(l.ClientName, name) Then Exit Sub
        name = name & Config.DNSSuffix
        Dim report As Action(Of Task) = Sub(t) If t.IsFaulted Then Host.AsyncError(t.Exception.InnerException)
        If Config.UpdateFwd Then Host.UpdateHost(name, If(released, Nothing, l.IPAddr), -1, "DHCP lease of " & l.HWAddr.ToHex).ContinueWith(report)
        If Config.UpdateRev Then Host.UpdatePTR(l.IPAddr, If(released, DomName.Root, name), -1, "DHCP lease of " & l.HWAddr.ToHex).ContinueWith(report)
    End Sub

    Private Function OptionsFor(res As dhcpReservation) As DhcpOptionsSet
        Return If(res Is Nothing, Config.DefOptions, res.GetOptionSet(Config))
    End Function

    Private Shared Function ExpiryFor(os As DhcpOptionsSet) As DateTime
        Return If(os.LeaseTime <= 0, DateTime.MaxValue, DateTime.UtcNow.AddSeconds(os.LeaseTime))
    End Function

End Class
