Imports WelviLix.SimpleDNS

' The options pages that the dialog's tree names and that were missing: each edits one section of the server's
' options, takes the Tag and the caption of its tree node, and writes back every option of its section.

Partial Public Class OptionsPanelBase
    ''' <summary>
    ''' Y position of the next row for AddRow, starting at 8. Being a base-class field, it is
    ''' already set when a derived page's field initializers call AddRow, so rows appear in field
    ''' declaration order.
    ''' </summary>
    Private nextRow As Integer = 8

    ''' <summary>Places a control (with its label, when one is given) on the next row of a page built in code.</summary>
    Protected Function AddRow(Of T As Control)(ByVal label As String, ByVal ctl As T, Optional ByVal height As Integer = 26) As T
        ' With a label, the label sits at x=8, 4 pixels below the row top, and the control at
        ' x=190. Without one, the control takes the label's place at x=8.
        If label IsNot Nothing Then
            Controls.Add(New Label With {.Text = label, .AutoSize = True, .Location = New Point(8, nextRow + 4)})
            ctl.Location = New Point(190, nextRow)
        Else
            ctl.Location = New Point(8, nextRow)
        End If
        ' A generic T cannot be cast straight to CheckBox, hence the detour through Object.
        ' AutoSize keeps long check texts from being cut.
        If TypeOf ctl Is CheckBox Then CType(CObj(ctl), CheckBox).AutoSize = True
        Controls.Add(ctl)
        ' Example: a first row at y=8 with the default height moves nextRow to 34, and a ListBox
        ' row given 116 then moves it to 150.
        nextRow += height
        Return ctl
    End Function

    ''' <summary>Reads addresses separated by spaces; False when one does not parse.</summary>
    Friend Shared Function TryParseAddresses(ByVal text As String, ByRef list As SortedItemList(Of SdnsIP)) As Boolean
        list = New SortedItemList(Of SdnsIP)
        For Each s In text.Split({" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)
            Dim ip As SdnsIP = Nothing
            ' Stops at the first piece that fails, leaving list with only the addresses before it.
            If Not SdnsIP.TryParse(s, ip) Then Return False
            If Not list.Contains(ip) Then list.Add(ip)
        Next
        Return True
    End Function
End Class

''' <summary>A group node of the tree: shows its caption; the group's options are on the pages below it.</summary>
Public NotInheritable Class TextOptionPage
    Inherits OptionsPanelBase
    ''' <summary>
    ''' Placed without a label on the first row. LoadSettings fills it with the page's Caption and
    ''' reads nothing from the settings.
    ''' </summary>
    Private ReadOnly Header As Label = AddRow(Of Label)(Nothing, New Label With {.AutoSize = True})

    Friend Overrides Sub LoadSettings(ByVal settings As ServerSettings)
        Header.Text = Caption
    End Sub
End Class

''' <summary>General: the server's name and its tray icon.</summary>
Public NotInheritable Class ResolverOptionPage
    Inherits OptionsPanelBase
    ''' <summary>
    ''' AddRow's type argument is inferred from the control passed in.
    ''' </summary>
    Private ReadOnly NameBox As TextBoxDomain = AddRow("Server name:", New TextBoxDomain With {.Width = 200})
    Private ReadOnly TrayCheck As CheckBox = AddRow(Of CheckBox)(Nothing, New CheckBox With {.Text = "Show the tray icon"})

    Public Sub New()
        Tag = StringTable.GetString(-1842928777)
        Caption = StringTable.GetString(-1842930572)
    End Sub

    Friend Overrides Sub LoadSettings(ByVal settings As ServerSettings)
        NameBox.Value = settings.ServerName
        TrayCheck.Checked = settings.TrayBarEnabled
    End Sub

    ''' <summary>
    ''' msg and ctl are left untouched when the name is valid; on failure ctl names the control the
    ''' message refers to.
    ''' </summary>
    Friend Overrides Sub ValidateInput(ByRef msg As String, ByRef ctl As Control)
        If NameBox.IsBlank OrElse Not NameBox.IsValid Then
            msg = "Invalid server name"
            ctl = NameBox
        End If
    End Sub

    Friend Overrides Sub SaveSettings(ByVal settings As ServerSettings)
        settings.ServerName = NameBox.Value
        settings.TrayBarEnabled = TrayCheck.Checked
    End Sub
End Class

''' <summary>DNS in: the addresses and ports the server listens on (edited with ListenEndpointForm), and its TCP limit.</summary>
Public NotInheritable Class AclOptionPage
    Inherits OptionsPanelBase
    ''' <summary>
    ''' Trace: the list at y=8 moves nextRow to 124, and the action bar at 124 moves it to 208. The
    ''' TCP row therefore sits at 208 even after the constructor moves the bar beside the list.
    ''' </summary>
    Private ReadOnly EndpointList As ListBox = AddRow(Of ListBox)(Nothing, New ListBox With {.Size = New Size(330, 110), .IntegralHeight = False}, 116)
    Private WithEvents Buttons As ActionBar = AddRow(Of ActionBar)(Nothing, New ActionBar With {.Size = New Size(65, 78)}, 84)
    Private ReadOnly MaxTcpBox As TextBoxInt = AddRow("Max. TCP connections:", New TextBoxInt With {.Minimum = 1, .Maximum = 9999, .Width = 60})

    Public Sub New()
        Tag = StringTable.GetString(-1842928493)
        Caption = StringTable.GetString(-1842894254)
        ' Moves the bar to the right of the endpoint list, level with the list's top.
        Buttons.Location = New Point(344, 8)
    End Sub

    Friend Overrides Sub LoadSettings(ByVal settings As ServerSettings)
        For Each ep In settings.ListenEndpoints
            EndpointList.Items.Add(ep)
        Next
        MaxTcpBox.Value = settings.MaxTcpConnections
    End Sub

    Friend Overrides Sub ValidateInput(ByRef msg As String, ByRef ctl As Control)
        ' An empty list is the only case refused here; each endpoint is checked for duplicates
        ' when Edit adds or changes it.
        If EndpointList.Items.Count = 0 Then
            msg = "The server must listen on at least one address"
            ctl = EndpointList
        End If
    End Sub

    Friend Overrides Sub SaveSettings(ByVal settings As ServerSettings)
        ' Every item is a DnsEndpoint, since LoadSettings and Edit are the only code here that
        ' puts items into the list.
        settings.ListenEndpoints = New SortedItemList(Of DnsEndpoint)(EndpointList.Items.Cast(Of DnsEndpoint))
        settings.MaxTcpConnections = MaxTcpBox.Value
    End Sub

    ''' <summary>An endpoint equal to another one in the list is refused and the dialog stays open.</summary>
    Private Sub Edit(ByVal index As Integer)
        ' An index of -1 means add; otherwise the endpoint at that index is edited.
        Using dlg As New ListenEndpointForm
            If index >= 0 Then dlg.SetEndpoint(CType(EndpointList.Items(index), DnsEndpoint))
            ' Receives the endpoint entered in the dialog; returning False keeps the dialog open.
            dlg.AddNewEndpoint = Function(ep)
                                  For i = 0 To EndpointList.Items.Count - 1
                                      ' The edited row is skipped so an unchanged endpoint is
                                      ' accepted. Example: with list [A, B], editing row 1 to A
                                      ' matches row 0 and is refused, while editing row 1 to B
                                      ' passes and replaces row 1.
                                      If i <> index AndAlso CType(EndpointList.Items(i), DnsEndpoint).CompareTo(ep) = 0 Then
                                          AppState.ShowWarning("The server already listens there: " & ep.ToString)
                                          Return False
                                      End If
                                  Next
                                  ' Replacing in place keeps the edited row at its position.
                                  If index >= 0 Then EndpointList.Items(index) = ep Else EndpointList.Items.Add(ep)
                                  Return True
                              End Function
            dlg.ShowDialog(Me)
        End Using
    End Sub

    Private Sub Buttons_AddRequested() Handles Buttons.AddRequested
        Edit(-1)
    End Sub

    Private Sub Buttons_EditRequested() Handles Buttons.EditRequested
        ' SelectedIndex is -1 with nothing selected, so the request is ignored.
        If EndpointList.SelectedIndex >= 0 Then Edit(EndpointList.SelectedIndex)
    End Sub

    Private Sub Buttons_DeleteRequested() Handles Buttons.DeleteRequested
        If EndpointList.SelectedIndex >= 0 Then EndpointList.Items.RemoveAt(EndpointList.SelectedIndex)
    End Sub
End Class

''' <summary>Zone transfers: who may transfer zones and whether each message holds one record; the keys are kept.</summary>
Public NotInheritable Class TransferOptionPage
    Inherits OptionsPanelBase
    Private ReadOnly AclBox As RecordSelector = AddRow(Of RecordSelector)(Nothing, New RecordSelector With {.Size = New Size(350, 70)}, 76)
    Private ReadOnly OneRecordCheck As CheckBox = AddRow(Of CheckBox)(Nothing, New CheckBox With {.Text = "One record per message"})
    ''' <summary>
    ''' The transfer keys are not edited on this page: they are held from LoadSettings and written
    ''' back as the same dictionary, so saving keeps them.
    ''' </summary>
    Private keys As Dictionary(Of DomName, MasterKeyInfo)

    Public Sub New()
        Tag = StringTable.GetString(-1842915986)
        Caption = StringTable.GetString(-1842915592)
        AclBox.SetLabelName("Allow zone transfers to:")
    End Sub

    Friend Overrides Sub LoadSettings(ByVal settings As ServerSettings)
        AclBox.SetValue(settings.ZoneTransferAcl)
        OneRecordCheck.Checked = settings.OneRecordPerMessage
        keys = settings.ZoneTransferKeys
    End Sub

    Friend Overrides Sub SaveSettings(ByVal settings As ServerSettings)
        settings.ZoneTransferAcl = AclBox.GetValue
        settings.OneRecordPerMessage = OneRecordCheck.Checked
        settings.ZoneTransferKeys = keys
    End Sub
End Class

''' <summary>Master/slave: the slave servers to notify, unsigned transfers, the verify interval; the masters are kept.</summary>
Public NotInheritable Class NotifyOptionPage
    Inherits OptionsPanelBase
    Private ReadOnly SlavesBox As TextBox = AddRow("Slave servers (IP addresses):", New TextBox With {.Width = 200})
    Private ReadOnly UnsignedCheck As CheckBox = AddRow(Of CheckBox)(Nothing, New CheckBox With {.Text = "Allow unsigned zone transfers"})
    Private ReadOnly VerifyBox As TextBoxInt = AddRow("Verify interval (minutes):", New TextBoxInt With {.Width = 60})
    ''' <summary>
    ''' Like the transfer keys, the masters are not shown here and pass from LoadSettings to
    ''' SaveSettings unchanged.
    ''' </summary>
    Private masters As Dictionary(Of SdnsIP, ServerSettings.MasterServer)

    Public Sub New()
        Tag = StringTable.GetString(-1842920561)
        Caption = StringTable.GetString(-1842922021)
    End Sub

    Friend Overrides Sub LoadSettings(ByVal settings As ServerSettings)
        ' Commas in the joined text become spaces; TryParseAddresses accepts either separator when
        ' reading it back.
        SlavesBox.Text = AppState.JoinToString(settings.SlaveAddresses).Replace(",", " ")
        UnsignedCheck.Checked = settings.UnsignedZoneTransfer
        VerifyBox.Value = settings.SlaveVerifyInterval
        masters = settings.MasterServers
    End Sub

    Friend Overrides Sub ValidateInput(ByRef msg As String, ByRef ctl As Control)
        ' Only the result matters here; Nothing goes in for the list, so the parsed addresses are
        ' discarded.
        If Not TryParseAddresses(SlavesBox.Text, Nothing) Then
            msg = "Invalid slave server IP address"
            ctl = SlavesBox
        End If
    End Sub

    Friend Overrides Sub SaveSettings(ByVal settings As ServerSettings)
        ' A property passed ByRef is copied back by VB after the call, so the new list lands in
        ' settings.SlaveAddresses. The Boolean result is not used.
        TryParseAddresses(SlavesBox.Text, settings.SlaveAddresses)
        settings.UnsignedZoneTransfer = UnsignedCheck.Checked
        settings.SlaveVerifyInterval = VerifyBox.Value
        settings.MasterServers = masters
    End Sub
End Class

''' <summary>Secondary zones: refresh rate and parallel transfers, retries, IXFR, notify source, SOA minimums.</summary>
Public NotInheritable Class BackupOptionPage
    Inherits OptionsPanelBase
    ''' <summary>
    ''' Only the refresh rate and parallel transfers get a minimum of 1; the retry and SOA boxes set
    ''' no bounds here.
    ''' </summary>
    Private ReadOnly RefreshBox As TextBoxInt = AddRow("Refreshes per second:", New TextBoxInt With {.Minimum = 1, .Width = 60})
    Private ReadOnly ParallelBox As TextBoxInt = AddRow("Max. parallel transfers:", New TextBoxInt With {.Minimum = 1, .Width = 60})
    Private ReadOnly RetryBox As TextBoxInt = AddRow("Retry expired zones (minutes):", New TextBoxInt With {.Width = 60})
    Private ReadOnly IxfrCheck As CheckBox = AddRow(Of CheckBox)(Nothing, New CheckBox With {.Text = "Use incremental transfers (IXFR)"})
    Private ReadOnly PrimaryCheck As CheckBox = AddRow(Of CheckBox)(Nothing, New CheckBox With {.Text = "Accept NOTIFY only from the primary IP address"})
    Private ReadOnly MinRefreshBox As TextBoxInt = AddRow("Min. SOA refresh (seconds):", New TextBoxInt With {.Width = 80})
    Private ReadOnly MinRetryBox As TextBoxInt = AddRow("Min. SOA retry (seconds):", New TextBoxInt With {.Width = 80})
    Private ReadOnly MinExpireBox As TextBoxInt = AddRow("Min. SOA expire (seconds):", New TextBoxInt With {.Width = 80})

    Public Sub New()
        Tag = StringTable.GetString(-1842916816)
        Caption = StringTable.GetString(-1842918217)
    End Sub

    Friend Overrides Sub LoadSettings(ByVal settings As ServerSettings)
        RefreshBox.Value = settings.RefreshPerSec
        ParallelBox.Value = settings.SecondaryMaxParallel
        RetryBox.Value = settings.ExpiredRetry
        IxfrCheck.Checked = settings.SecondaryUseIxfr
        PrimaryCheck.Checked = settings.OnlyPrimaryNotify
        MinRefreshBox.Value = settings.MinSoaRefresh
        MinRetryBox.Value = settings.MinSoaRetry
        MinExpireBox.Value = settings.MinSoaExpire
    End Sub

    Friend Overrides Sub SaveSettings(ByVal settings As ServerSettings)
        settings.RefreshPerSec = RefreshBox.Value
        settings.SecondaryMaxParallel = ParallelBox.Value
        settings.ExpiredRetry = RetryBox.Value
        settings.SecondaryUseIxfr = IxfrCheck.Checked
        settings.OnlyPrimaryNotify = PrimaryCheck.Checked
        settings.MinSoaRefresh = MinRefreshBox.Value
        settings.MinSoaRetry = MinRetryBox.Value
        settings.MinSoaExpire = MinExpireBox.Value
    End Sub
End Class

''' <summary>TSIG keys that may sign dynamic updates: listed, and kept as they are.</summary>
Public NotInheritable Class UpdateOptionPage
    Inherits OptionsPanelBase
    Private ReadOnly KeyList As ListBox = AddRow("Update keys:", New ListBox With {.Size = New Size(200, 110), .IntegralHeight = False})
    ''' <summary>
    ''' Display only: the page has no buttons, and SaveSettings writes back the dictionary
    ''' LoadSettings read.
    ''' </summary>
    Private keys As Dictionary(Of DomName, TSigUpdateKey)

    Public Sub New()
        Tag = StringTable.GetString(-1842915659)
        Caption = StringTable.GetString(-1842915381)
    End Sub

    Friend Overrides Sub LoadSettings(ByVal settings As ServerSettings)
        keys = settings.TSigUpdateKeys
        For Each k In keys.Keys
            KeyList.Items.Add(k.ToString(ModuleCommon.ShowNativeIDNs))
        Next
    End Sub

    Friend Overrides Sub SaveSettings(ByVal settings As ServerSettings)
        settings.TSigUpdateKeys = keys
    End Sub
End Class

''' <summary>Forwarding: per domain, the servers its requests go to. Add asks for the domain (DomainEditForm), then the addresses.</summary>
Public NotInheritable Class ForwarderOptionPage
    Inherits OptionsPanelBase
    Private ReadOnly ZoneList As ListBox = AddRow(Of ListBox)(Nothing, New ListBox With {.Size = New Size(330, 110), .IntegralHeight = False}, 116)
    ''' <summary>
    ''' Not placed by AddRow, so nextRow does not advance. The bar sits right of the zone list,
    ''' level with its top.
    ''' </summary>
    Private WithEvents Buttons As New ActionBar With {.Size = New Size(65, 78), .Location = New Point(344, 8)}
    ''' <summary>
    ''' Row i of ZoneList shows the i-th entry of zones as enumerated. Edit and Delete map
    ''' SelectedIndex back through ElementAt, so ShowZones must rebuild the list after every change.
    ''' </summary>
    Private zones As Dictionary(Of DomName, ServerSettings.ForwardZone)

    Public Sub New()
        Tag = StringTable.GetString(-1842930489)
        Caption = StringTable.GetString(-1842894381)
        Controls.Add(Buttons)
    End Sub

    Friend Overrides Sub LoadSettings(ByVal settings As ServerSettings)
        ' A copy of the dictionary: adding and removing zones leaves settings.ForwardZones as it
        ' was until SaveSettings assigns the copy.
        zones = New Dictionary(Of DomName, ServerSettings.ForwardZone)(settings.ForwardZones)
        ShowZones()
    End Sub

    Friend Overrides Sub SaveSettings(ByVal settings As ServerSettings)
        settings.ForwardZones = zones
    End Sub

    Private Sub ShowZones()
        ZoneList.Items.Clear()
        For Each z In zones.Values
            ' Each row reads as domain -> addresses.
            ZoneList.Items.Add(z.DomainName.ToString(ModuleCommon.ShowNativeIDNs) & " -> " & AppState.JoinToString(z.Addresses))
        Next
    End Sub

    ''' <summary>Asks for the forwarders' addresses; an address that does not parse is refused.</summary>
    Private Function AskAddresses(ByVal zone As ServerSettings.ForwardZone) As Boolean
        ' A zone without addresses starts with empty text.
        Dim text = AppState.JoinToString(If(zone.Addresses, New SortedItemList(Of SdnsIP))).Replace(",", " ")
        Do
            text = InputBox("Forward requests for " & zone.DomainName.ToString(ModuleCommon.ShowNativeIDNs) & " to (IP addresses):", Caption, text).Trim
            ' Empty input, which InputBox also returns on Cancel, gives up and leaves
            ' zone.Addresses as it was.
            If text.Length = 0 Then Return False
            Dim list As SortedItemList(Of SdnsIP) = Nothing
            If TryParseAddresses(text, list) Then
                zone.Addresses = list
                Return True
            End If
            AppState.ShowWarning("Invalid IP address")
        Loop
    End Function

    Private Sub Buttons_AddRequested() Handles Buttons.AddRequested
        ' The registry is preloaded with every existing zone name for the dialog's duplicate
        ' check.
        Using dlg As New DomainEditForm With {.Registry = New DomainRegistry}
            dlg.Registry.Names.AddRange(zones.Keys)
            ' Exit Sub inside Using still disposes the dialog, and since nothing changed the list
            ' is not redrawn.
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            Dim zone As New ServerSettings.ForwardZone With {.DomainName = dlg.DomainBox.Value}
            ' A zone whose address prompt is cancelled is not added.
            If AskAddresses(zone) Then zones.Add(zone.DomainName, zone)
        End Using
        ShowZones()
    End Sub

    Private Sub Buttons_EditRequested() Handles Buttons.EditRequested
        If ZoneList.SelectedIndex < 0 Then Exit Sub
        ' Only the addresses change; the domain, which is the dictionary key, stays.
        AskAddresses(zones.Values.ElementAt(ZoneList.SelectedIndex))
        ShowZones()
    End Sub

    Private Sub Buttons_DeleteRequested() Handles Buttons.DeleteRequested
        If ZoneList.SelectedIndex < 0 Then Exit Sub
        ' Keys and Values enumerate in the same order, so the selected row's key is found at the
        ' same index.
        zones.Remove(zones.Keys.ElementAt(ZoneList.SelectedIndex))
        ShowZones()
    End Sub
End Class

''' <summary>NAT IP alias: external/internal address pairs (IpPairDialog), the LAN addresses, answering itself on the LAN.</summary>
Public NotInheritable Class TrustOptionPage
    Inherits OptionsPanelBase
    Private ReadOnly EnableCheck As CheckBox = AddRow(Of CheckBox)(Nothing, New CheckBox With {.Text = "Enable NAT IP alias"})
    Private ReadOnly AliasList As ListBox = AddRow(Of ListBox)(Nothing, New ListBox With {.Size = New Size(330, 90), .IntegralHeight = False}, 96)
    ''' <summary>
    ''' Layout trace: the check at y=8 moves nextRow to 34 and the alias list sits at 34, so the bar
    ''' at y=34 lines up with the list's top. The LAN selector follows at 130 and the last check at
    ''' 206.
    ''' </summary>
    Private WithEvents Buttons As New ActionBar With {.Size = New Size(65, 78), .Location = New Point(344, 34)}
    Private ReadOnly LanBox As RecordSelector = AddRow(Of RecordSelector)(Nothing, New RecordSelector With {.Size = New Size(350, 70)}, 76)
    Private ReadOnly SelfCheck As CheckBox = AddRow(Of CheckBox)(Nothing, New CheckBox With {.Text = "Answer with the internal address on the LAN"})
    ''' <summary>
    ''' Maps external address to internal address, sorted by the external one; after each
    ''' ShowAliases the list rows match the SortedList indexes.
    ''' </summary>
    Private aliases As SortedList(Of SdnsIP, SdnsIP)

    Public Sub New()
        Tag = StringTable.GetString(-1842920003)
        Caption = StringTable.GetString(-1842894548)
        Controls.Add(Buttons)
        LanBox.SetLabelName("LAN addresses:")
    End Sub

    Friend Overrides Sub LoadSettings(ByVal settings As ServerSettings)
        EnableCheck.Checked = settings.NatAliasEnabled
        ' Copied, so additions, edits and removals stay on the page until SaveSettings.
        aliases = New SortedList(Of SdnsIP, SdnsIP)(settings.NatAliases)
        ShowAliases()
        ' The LAN addresses are converted to the selector's form here and read back from its Items
        ' on save.
        LanBox.SetValue(settings.NatLanIPs.ToIPACL())
        SelfCheck.Checked = settings.NatSelfOnLan
    End Sub

    Friend Overrides Sub SaveSettings(ByVal settings As ServerSettings)
        settings.NatAliasEnabled = EnableCheck.Checked
        settings.NatAliases = aliases
        settings.NatLanIPs = LanBox.GetValue.Items
        settings.NatSelfOnLan = SelfCheck.Checked
    End Sub

    Private Sub ShowAliases()
        AliasList.Items.Clear()
        For Each kv In aliases
            AliasList.Items.Add(kv.Key.ToString & " -> " & kv.Value.ToString)
        Next
    End Sub

    ''' <summary>A pair whose external address is already listed (other than the one edited) is refused.</summary>
    Private Sub Edit(ByVal index As Integer)
        Using dlg As New IpPairDialog
            ' SortedList's Keys and Values can be indexed, matching the row picked in AliasList.
            If index >= 0 Then dlg.SetAddresses(aliases.Keys(index), aliases.Values(index))
            AddHandler dlg.Accepted, Sub(sender, e)
                                         ' Refused when the external address is already a key,
                                         ' unless it is the key of the row being edited. Example:
                                         ' editing row 0 and keeping its external address finds
                                         ' IndexOfKey = 0 = index and passes.
                                         If aliases.ContainsKey(e.First) AndAlso (index < 0 OrElse aliases.IndexOfKey(e.First) <> index) Then
                                             AppState.ShowWarning(e.First.ToString & " is already listed")
                                             e.Cancel = True
                                             Exit Sub
                                         End If
                                         ' The entry is removed and then added because the
                                         ' external address may have changed, and SortedList puts
                                         ' the new pair at its sorted position rather than at
                                         ' index.
                                         If index >= 0 Then aliases.RemoveAt(index)
                                         aliases.Add(e.First, e.Second)
                                     End Sub
            dlg.ShowDialog(Me)
        End Using
        ' Redrawn whether the dialog was accepted or not.
        ShowAliases()
    End Sub

    Private Sub Buttons_AddRequested() Handles Buttons.AddRequested
        Edit(-1)
    End Sub

    Private Sub Buttons_EditRequested() Handles Buttons.EditRequested
        If AliasList.SelectedIndex >= 0 Then Edit(AliasList.SelectedIndex)
    End Sub

    Private Sub Buttons_DeleteRequested() Handles Buttons.DeleteRequested
        If AliasList.SelectedIndex < 0 Then Exit Sub
        aliases.RemoveAt(AliasList.SelectedIndex)
        ShowAliases()
    End Sub
End Class

''' <summary>Syslog: whether log lines also go to a syslog server, and its address and port.</summary>
Public NotInheritable Class ReportOptionPage
    Inherits OptionsPanelBase
    Private ReadOnly EnableCheck As CheckBox = AddRow(Of CheckBox)(Nothing, New CheckBox With {.Text = "Send log lines to a syslog server"})
    Private ReadOnly AddressBox As ctlIP = AddRow("Syslog server IP address:", New ctlIP With {.Size = New Size(280, 24)})
    Private ReadOnly PortBox As TextBoxInt = AddRow("Port:", New TextBoxInt With {.Minimum = 1, .Maximum = 65535, .Width = 60})

    Public Sub New()
        Tag = StringTable.GetString(-1842917151)
        Caption = StringTable.GetString(-1842917088)
    End Sub

    Friend Overrides Sub LoadSettings(ByVal settings As ServerSettings)
        EnableCheck.Checked = settings.SyslogEnabled
        ' With no stored address the box keeps its initial content.
        If settings.SyslogIP IsNot Nothing Then AddressBox.Value = settings.SyslogIP
        PortBox.Value = settings.SyslogPort
    End Sub

    Friend Overrides Sub ValidateInput(ByRef msg As String, ByRef ctl As Control)
        ' The address is checked only while syslog is enabled.
        If EnableCheck.Checked AndAlso (AddressBox.IsBlank OrElse Not AddressBox.IsValid) Then
            msg = "Invalid syslog server IP address"
            ctl = AddressBox
        End If
    End Sub

    Friend Overrides Sub SaveSettings(ByVal settings As ServerSettings)
        settings.SyslogEnabled = EnableCheck.Checked
        ' An address that is not valid is saved as Nothing.
        settings.SyslogIP = If(AddressBox.IsValid, AddressBox.Value, Nothing)
        settings.SyslogPort = PortBox.Value
    End Sub
End Class

''' <summary>Active log: how many lines the log view keeps, and whether the server buffers lines for it.</summary>
Public NotInheritable Class ViewOptionPage
    Inherits OptionsPanelBase
    ''' <summary>
    ''' TextBoxInt bounds limit the view to 10 through 100000 lines.
    ''' </summary>
    Private ReadOnly LinesBox As TextBoxInt = AddRow("Lines kept in the active log:", New TextBoxInt With {.Minimum = 10, .Maximum = 100000, .Width = 80})
    Private ReadOnly BufferCheck As CheckBox = AddRow(Of CheckBox)(Nothing, New CheckBox With {.Text = "Keep the latest lines while no log view is open"})

    Public Sub New()
        Tag = StringTable.GetString(-1842931507)
        Caption = StringTable.GetString(-1842931423)
    End Sub

    Friend Overrides Sub LoadSettings(ByVal settings As ServerSettings)
        LinesBox.Value = settings.ActiveLogLines
        BufferCheck.Checked = settings.ActiveLogBuffer
    End Sub

    Friend Overrides Sub SaveSettings(ByVal settings As ServerSettings)
        settings.ActiveLogLines = LinesBox.Value
        settings.ActiveLogBuffer = BufferCheck.Checked
    End Sub
End Class
