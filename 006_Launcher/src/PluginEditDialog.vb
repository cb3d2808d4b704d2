' Edits one plug-in output entry, held in a single PluginSettings record. LoadNewPlugin or
' LoadExistingPlugin fills the record, then LoadPlugin loads the plug-in's assembly and creates
' its type. LoadPlugin removes or fills tabs according to the interfaces the instance implements.
' btnOK_Click validates before setting DialogResult, and the caller then reads the edited record
' through CollectEntry. _catalog must be assigned before either load method runs, since both write
' its Labels and query it.
Imports WelviLix.SimpleDNS.Plugin

Public NotInheritable Class PluginEditDialog
    Friend _pluginInstance As IPlugInBase
    Private _optionsUI As OptionsUI
    Friend _catalog As PluginListForm
    ''' <summary>
    ''' Both loaders fill this one instance, and CollectEntry returns this same object rather than a
    ''' copy.
    ''' </summary>
    Private _record As New PluginSettings
    Private _presenter As New EditDialogPresenter(Me, "")

    Friend Sub LoadNewPlugin(ByVal info As PluginInfo)
        Me.Text = "New Output - " & info.LoadedName & " Output Configuration"

        _record.Info = info.Key
        _record.Id = Guid.NewGuid
        ' The label is keyed by the new Id so the title lookup in LoadPlugin finds it.
        _catalog.Labels(_record.Id) = info.LoadedName
        ' Picks the first free numbered name. If "Foo1" and "Foo2" exist, num reaches 3 and the
        ' name becomes "Foo3", so a new name always ends in a digit.
        Dim num As Integer = 1
        Do While _catalog.ContainsName(info.LoadedName & num)
            num += 1
        Loop
        _record.DisplayName = info.LoadedName & num
        _record.AskDNS = TriState.True
        LoadPlugin(True)
    End Sub

    Friend Sub LoadExistingPlugin(ByVal record As PluginSettings)
        _record.Info = record.Info
        _record.DisplayName = record.DisplayName
        _record.Id = record.Id
        ' The label comes from the catalog's entry for the stored Info, registered under the kept
        ' Id.
        _catalog.Labels(_record.Id) = _catalog.FindPlugin(record.Info).LoadedName
        _record.Config = record.Config
        _record.IPListAllowRecursion = record.IPListAllowRecursion
        _record.DNSBLWhiteList = record.DNSBLWhiteList
        _record.AskDNS = record.AskDNS
        _record.AskDNSWhen = record.AskDNSWhen

        LoadPlugin(False)
    End Sub


    Private Sub LoadPlugin(ByVal isNew As Boolean)
        Me.Text = _catalog.Labels(_record.Id) & " Output Configuration"
        ' The type is created by name from the file in the plugins folder. CType throws if the
        ' object does not implement IPlugInBase.
        Dim a As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(AppState.PluginsPath & "\" & _record.Info.FileName)
        Dim obj As Object = a.CreateInstance(_record.Info.TypeName)
        _pluginInstance = CType(obj, IPlugInBase)

        txtName.Text = _record.DisplayName
        ' The domain filter tab survives only for plug-ins implementing IListsIPAddress.
        If TypeOf _pluginInstance Is IListsIPAddress Then
            cbDefComboMatch.Checked = _record.IPListAllowRecursion
            cbDefComboNotMatch.Checked = _record.DNSBLWhiteList
        Else
            TabControlOptions.TabPages.Remove(tabPageDomainFilter)
        End If
        Dim ti As TypeInfo = _pluginInstance.GetTypeInfo
        ' The URL rides in the link's Tag for lblMoreInfo_LinkClicked, and the link stays hidden
        ' without one.
        If Not String.IsNullOrEmpty(ti.InfoURL) Then
            lblMoreInfo.Tag = ti.InfoURL
            lblMoreInfo.Visible = True
        End If
        ti = Nothing

        'output GUI
        If TypeOf _pluginInstance IsNot IOptionsUI Then
            TabControlOptions.Controls.Remove(tabpageMain)
        Else
            ' The panel is tied to this entry's Id and the current remote session.
            _optionsUI = CType(_pluginInstance, IOptionsUI).GetOptionsUI(_record.Id, AppState.RemoteSession)
            _optionsUI.RemoteGUI = HostServices.IsRemote
            _optionsUI.GetServerIPs = AddressOf AppState.GetAllowedSubnets

            _optionsUI.Location = panelUI.Location
            tabpageMain.Controls.Add(_optionsUI)
            ' The plug-in's panel takes the placeholder's place. If it is larger, the tab control
            ' grows by the difference, e.g. 400 wide against 316 adds 84, and so does the table's
            ' width (Mono sizes the table's columns without the tab control, which spans them all).
            ' If it is smaller, it is stretched to fill the placeholder.
            If _optionsUI.Width > panelUI.Width Then
                TableLayoutPanel1.Width += _optionsUI.Width - panelUI.Width
                TabControlOptions.Width += _optionsUI.Width - panelUI.Width
            Else
                _optionsUI.Width = panelUI.Width
            End If
            If _optionsUI.Height > panelUI.Height Then
                TabControlOptions.Height += _optionsUI.Height - panelUI.Height
            Else
                _optionsUI.Height = panelUI.Height
            End If
            ' New entries pass Nothing instead of a stored config string.
            _optionsUI.LoadData(If(isNew, Nothing, _record.Config))

            ' The placeholder only served for position and size, so it is hidden once the
            ' plug-in's panel replaces it.
            panelUI.Visible = False
        End If

        ' For Base plug-ins the activation combo and filter are never bound, which is why
        ' CollectEntry skips them.
        If _record.Info.Kind = DomainName.Base Then
            TabControlOptions.TabPages.Remove(tabpageIPFilter)
        Else
            ' This mapping of AskDNS to index must match CollectEntry and the order of the combo
            ' items. Index 2 is the list rule that enables domainfilterDefault.
            Select Case _record.AskDNS
                Case TriState.True : cbActiveOnType.SelectedIndex = 0
                Case TriState.False : cbActiveOnType.SelectedIndex = 1
                Case TriState.UseDefault : cbActiveOnType.SelectedIndex = 2
            End Select
            domainfilterDefault.BindData(_record.AskDNSWhen, _catalog, _record.Id)
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' A name of only spaces counts as empty.
        If txtName.Text.Trim.Length = 0 Then
            AppState.ShowWarning("You must specify a name")
            txtName.Focus()
            Exit Sub
        End If
        ' When the plug-in's own validation fails, its tab is brought forward and the dialog stays
        ' open.
        If _optionsUI IsNot Nothing Then
            If Not _optionsUI.ValidateData Then
                TabControlOptions.SelectedTab = tabpageMain
                Exit Sub
            End If
        End If
        ' Index 2 needs at least one sub-rule under the filter root.
        If cbActiveOnType.SelectedIndex = 2 Then
            If domainfilterDefault.ExtractRoot.SubRules.Count = 0 Then
                TabControlOptions.SelectedTab = tabpageIPFilter
                AppState.ShowWarning("You must define at least one filter item before using the domain name filter.")
                Exit Sub
            End If
        End If
        ' Setting DialogResult closes the modal dialog. Every early Exit Sub above leaves it open.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Friend Function CollectEntry() As PluginSettings

        _record.DisplayName = txtName.Text.Trim
        _record.IPListAllowRecursion = cbDefComboMatch.Checked
        _record.DNSBLWhiteList = cbDefComboNotMatch.Checked
        ' Without an options panel the stored Config becomes an empty string.
        If _optionsUI Is Nothing Then _record.Config = String.Empty Else _record.Config = _optionsUI.SaveData

        ' For Base plug-ins, AskDNS and AskDNSWhen keep their loaded values.
        If _record.Info.Kind <> DomainName.Base Then
            Select Case cbActiveOnType.SelectedIndex
                Case 0 : _record.AskDNS = TriState.True
                Case 1 : _record.AskDNS = TriState.False
                Case 2 : _record.AskDNS = TriState.UseDefault
            End Select
            _record.AskDNSWhen = domainfilterDefault.ExtractRoot
        End If
        Return _record
    End Function

    Private Sub lblMoreInfo_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblMoreInfo.LinkClicked
        AppState.OpenUrl(CStr(lblMoreInfo.Tag))
    End Sub

    Private Sub cbActiveOnType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbActiveOnType.SelectedIndexChanged
        ' Setting SelectedIndex in LoadPlugin also raises this event when the index changes, so
        ' the filter's initial enabled state follows the loaded AskDNS.
        domainfilterDefault.Enabled = cbActiveOnType.SelectedIndex = 2
    End Sub
End Class
