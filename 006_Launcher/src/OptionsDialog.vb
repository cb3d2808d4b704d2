' An options dialog that hosts a fixed array of settings pages in one panel and shows only the
' page whose Tag matches the selected navigation tree node. On load, every page is added to the
' panel, sized, and filled from the current server settings, and the last selected node is
' restored from a shared field. F1 or the title-bar help button opens the help topic of the page
' matching the selected node. On OK, the pages are validated and saved in array order into a copy
' of the settings, then DNS listen addresses are checked against forwarder, slave and master
' addresses, and only then are the settings replaced, sent to the service and the tray icon
' updated.
Imports WelviLix.SimpleDNS

Public NotInheritable Class OptionsDialog

    ''' <summary>
    ''' Array order is both the load order and the validation order on OK. Only the first four
    ''' entries get their Tag and Caption here. Page lookups compare a page's Tag with a node's Tag,
    ''' ignoring case.
    ''' </summary>
    Friend Pages() As OptionsPanelBase = New OptionsPanelBase() {
        New TextOptionPage() With {.Tag = StringTable.GetString(-1842895860), .Caption = StringTable.GetString(-1842934531)},
        New TextOptionPage() With {.Tag = StringTable.GetString(-1842895870), .Caption = StringTable.GetString(-1842895756)},
        New TextOptionPage() With {.Tag = StringTable.GetString(-1842895770), .Caption = StringTable.GetString(-1842895783)},
        New TextOptionPage() With {.Tag = StringTable.GetString(-1842895804), .Caption = StringTable.GetString(-1842893896)},
        New ResolverOptionPage(),
        New ForwarderOptionPage(),
        New ListenSettingsForm(),
        New NumericOptionsPage(),
        New DnsRecordPage(),
        New TtlSettingsPage(),
        New DnsForwarderPanel(),
        New TransferOptionPage(),
        New UpdateOptionPage(),
        New RecordOptionsPanel(),
        New ReportOptionPage(),
        New NotifyOptionPage(),
        New ViewOptionPage(),
        New AclOptionPage(),
        New DnsUpstreamSettingsControl(),
        New OptionsPanel(),
        New EventLogFilterPanel(),
        New CachePathOptionsPage(),
        New ResourceRecordPanel(),
        New TrustOptionPage(),
        New ToggleSectionPage(),
        New BackupOptionPage(),
        New ServerSettingsPanel(),
        New QueryLimitPanel()}
    ''' <summary>
    ''' Shared, so the chosen node survives closing and reopening the dialog within the same
    ''' process.
    ''' </summary>
    Private Shared LastNodeSelected As String = StringTable.GetString(-1842928777)

    Private Sub Form_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        ' Only a bare F1 opens help; F1 with Shift, Ctrl or Alt is ignored.
        If (e.KeyCode = Keys.F1) AndAlso (e.Modifiers = Keys.None) Then
            e.Handled = True
            ViewHelp()
        End If
    End Sub

    Private Sub Form_HelpButtonClicked(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.HelpButtonClicked
        ' Cancelling stops the form's default help-cursor mode, so the button opens the page's
        ' help topic directly.
        e.Cancel = True
        ViewHelp()
    End Sub

    Private Sub ViewHelp()
        Dim NodeKey As String = CStr(NavigationTree.SelectedNode.Tag)
        For I As Integer = 0 To Pages.Length - 1
            ' The first page whose Tag matches the selected node decides the topic; when none
            ' matches, the loop ends and a general topic is shown instead.
            If CStr(Pages(I).Tag).Equals(NodeKey, StringComparison.OrdinalIgnoreCase) Then
                AppState.ShowHelpTopic(Pages(I).Identifier)
                Exit Sub
            End If
        Next
        AppState.ShowHelpTopic(StringTable.GetString(-1842931652))
    End Sub

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim I As Integer

        NavigationTree.ExpandAll()

        For I = 0 To Pages.Length - 1
            PagePanel.Controls.Add(Pages(I))
            ' A page no taller than the panel fills it. A taller page keeps its height and is
            ' anchored top, left and right, so it stretches only horizontally.
            If Pages(I).Height <= PagePanel.Height Then
                Pages(I).Dock = DockStyle.Fill
            Else
                Pages(I).Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
            End If
            ' Pages read the live settings here, and OK later replaces those live settings
            ' wholesale.
            Pages(I).LoadSettings(AppState.ServerOptions)
        Next
        ' Selecting the node raises AfterSelect, which is what makes the matching page visible and
        ' sets the group caption.
        SelectNode(LastNodeSelected, Nothing)

        ' The high tab indexes put OK and Cancel after every page control in the tab order.
        OkButton.TabIndex = 998
        CancelDialogButton.TabIndex = 999
    End Sub

    Private Sub NavigationTree_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles NavigationTree.AfterSelect
        LastNodeSelected = CStr(NavigationTree.SelectedNode.Tag)
        For I As Integer = 0 To Pages.Length - 1
            If CStr(Pages(I).Tag).Equals(LastNodeSelected, StringComparison.OrdinalIgnoreCase) Then
                DetailsGroup.Text = Pages(I).Caption
                Pages(I).Visible = True
            Else
                Pages(I).Visible = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' This is a depth-first search of every tree level, starting at the root when Nothing is
    ''' passed. It does not stop at a match, so if several nodes share the key, the last one visited
    ''' ends up selected.
    ''' </summary>
    Private Sub SelectNode(ByVal strNode As String, _
                       ByVal ndcNodes As TreeNodeCollection)
        If ndcNodes Is Nothing Then
            ndcNodes = NavigationTree.Nodes
        End If
        For Each ndnChild As TreeNode In ndcNodes
            If DirectCast(ndnChild.Tag, String) = strNode Then
                NavigationTree.SelectedNode = ndnChild
            End If
            SelectNode(strNode, ndnChild.Nodes)
        Next
    End Sub

    Private Sub OkButton_Click(sender As Object, e As EventArgs) Handles OkButton.Click

        Dim I As Integer
        Dim Err As String = String.Empty
        ' This object starts as a copy of the current settings, so options that no page edits keep
        ' their values, and the pages' SaveSettings fill in the rest. The current settings are
        ' replaced only after every check below passes.
        Dim Obj = JsonMapX.DeSerialize(Of ServerSettings)(JsonMapX.Serialize(Of ServerSettings)(AppState.ServerOptions))
        Dim CtrlField As Control = Nothing

        '   CHECK FOR ERRORS. SAVE IF NO ERROR
        For I = 0 To Pages.Length - 1
            ' Err and CtrlField come back filled by the page. On the first error, the failing page
            ' is shown, its field is focused, and the copy is dropped, even though earlier pages
            ' already saved into it.
            Pages(I).ValidateInput(Err, CtrlField)
            If Err.Length > 0 Then
                SelectNode(DirectCast(Pages(I).Tag, String), Nothing)

                If CtrlField IsNot Nothing Then
                    CtrlField.Focus()
                End If

                AppState.ShowError(Err)
                Exit Sub
            Else
                Pages(I).SaveSettings(Obj)

            End If
        Next
        Dim IPList As New SortedItemList(Of SdnsIP)
        Dim Endpoint As DnsEndpoint
        For Each Endpoint In Obj.ListenEndpoints

            If Endpoint.Kind = DnsEndpoint.EndpointType.DNS AndAlso Endpoint.Port = 53 Then
                If Endpoint.IsAnyAddress Then
                    For Each IPEx As ServerSettings.LocalAddress In AppState.AllowedSubnets
                        If Not IPList.Contains(IPEx.Address) Then IPList.Add(IPEx.Address)
                    Next

                    If Not IPList.Contains(SdnsIPv4.Loopback) Then IPList.Add(SdnsIPv4.Loopback)
                    If Not IPList.Contains(SdnsIPv6.Loopback) Then IPList.Add(SdnsIPv6.Loopback)

                ElseIf Endpoint.Address = SdnsIPv4.Any Then
                    For Each IPEx As ServerSettings.LocalAddress In AppState.AllowedSubnets
                        If (IPEx.Address.IsIPv4()) AndAlso (Not IPList.Contains(IPEx.Address)) Then IPList.Add(IPEx.Address)
                    Next

                    If Not IPList.Contains(SdnsIPv4.Loopback) Then IPList.Add(SdnsIPv4.Loopback)

                ElseIf Endpoint.Address = SdnsIPv6.Any Then
                    For Each IPEx As ServerSettings.LocalAddress In AppState.AllowedSubnets
                        If (IPEx.Address.IsIPv6()) AndAlso (Not IPList.Contains(IPEx.Address)) Then IPList.Add(IPEx.Address)
                    Next

                    If Not IPList.Contains(SdnsIPv6.Loopback) Then IPList.Add(SdnsIPv6.Loopback)

                ElseIf Not IPList.Contains(Endpoint.Address) Then
                    IPList.Add(Endpoint.Address)

                End If
            End If
        Next

        ' Each listen address is compared with every forward zone address, slave address and
        ' master server address. The first match selects the page holding the conflicting entry,
        ' shows the address in the error, and aborts with nothing applied.
        For Each IP As SdnsIP In IPList

            For Each zoneEntry As ServerSettings.ForwardZone In Obj.ForwardZones.Values
                For Each IPEx As SdnsIP In zoneEntry.Addresses
                    If IP = IPEx Then
                        SelectNode(StringTable.GetString(-1842930489), Nothing)
                        AppState.ShowError(StringTable.GetString(-1842893918) & IP.ToString() & StringTable.GetString(-1842893848))
                        Exit Sub
                    End If
                Next
            Next
            For Each IPEx As SdnsIP In Obj.SlaveAddresses
                If IP = IPEx Then
                    SelectNode(StringTable.GetString(-1842920561), Nothing)
                    AppState.ShowError(StringTable.GetString(-1842893918) & IP.ToString() & StringTable.GetString(-1842894044))
                    Exit Sub
                End If
            Next
            For Each addressMapping As ServerSettings.MasterServer In Obj.MasterServers.Values
                If IP = addressMapping.Address Then
                    SelectNode(StringTable.GetString(-1842920561), Nothing)
                    AppState.ShowError(StringTable.GetString(-1842893918) & IP.ToString() & StringTable.GetString(-1842893986))
                    Exit Sub
                End If
            Next
        Next

        ' These two options are refused together; the related page is selected before the error is
        ' shown.
        If Obj.LogIdnNative AndAlso Obj.SyslogEnabled Then
            SelectNode(StringTable.GetString(-1842926477), Nothing)
            AppState.ShowError(StringTable.GetString(-1842894183))
            Exit Sub
        End If

        'Overwrite the current config with the new settings and send it to the service
        AppState.ServerOptions = Obj
        AppInfo.SendCommand(Commands.LogCategory.MainOptions, JsonMapX.Serialize(Of ServerSettings)(AppState.ServerOptions).EncodeJson(False, 0), String.Empty)

        ' The tray icon is managed only when this process runs on the server machine. Enabling
        ' creates the controller if missing. Disabling hides and disposes it, and tells the
        ' service the tray is gone.
        If Not HostServices.IsRemote Then
            If AppState.ServerOptions.TrayBarEnabled AndAlso AppState.TrayControllerInstance Is Nothing Then
                AppState.TrayControllerInstance = New MainTrayControl()
            ElseIf Not AppState.ServerOptions.TrayBarEnabled AndAlso AppState.TrayControllerInstance IsNot Nothing Then
                AppState.TrayControllerInstance.HideTrayIcon()
                AppState.TrayControllerInstance.Dispose()
                AppState.TrayControllerInstance = Nothing
                AppInfo.SendCommand(Commands.CommandId.TrayRemoved)
            End If
            ' When the tray is enabled, the branch above guarantees a controller exists here, so
            ' setting its text cannot meet Nothing.
            If AppState.ServerOptions.TrayBarEnabled Then
                AppState.TrayControllerInstance.SetTrayText(AppState.ServerOptions.ServerName.ToString(ShowNativeIDNs))
            End If
        End If

        AppState.MainWindow.RefreshTree()

        ' Setting DialogResult closes the modal dialog and reports OK to the caller; every early
        ' Exit Sub above leaves the dialog open.
        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

End Class
