Imports WelviLix.SimpleDNS.Plugin

Public NotInheritable Class PluginEditDialog
    Friend _pluginInstance As IPlugInBase
    Private _optionsUI As OptionsUI
    Friend _catalog As PluginListForm
    Private _record As New SessionRecord
    Private _presenter As New EditDialogPresenter(Me, "")

    Friend Sub LoadNewPlugin(ByVal info As PluginInfo)
        Me.Text = "New Output - " & info.Name & " Output Configuration"

        _record.Appearance = info.ID
        _record.Id = Guid.NewGuid
        _record.Label = info.Name
        Dim num As Integer = 1
        ' Find the first free numbered name: if "X1" and "X2" exist, the new one is "X3".
        ' Numbering starts at 1, so a new name always ends in a digit.
        Do While _catalog.ContainsName(info.Name & num)
            num += 1
        Loop
        _record.Title = info.Name & num
        ' A new instance starts as "Always" (index 0).
        _record.Mode = TriState.True
        LoadPlugin(True)
    End Sub

    Friend Sub LoadExistingPlugin(ByVal record As SessionRecord)
        _record.Appearance = record.Appearance
        _record.Title = record.Title
        _record.Id = record.Id
        _record.Label = _catalog.FindPlugin(record.Appearance).Name
        _record.Description = record.Description
        _record.IsEnabled = record.IsEnabled
        _record.IsVisible = record.IsVisible
        _record.Mode = record.Mode
        _record.Items = record.Items

        LoadPlugin(False)
    End Sub


    Private Sub LoadPlugin(ByVal isNew As Boolean)
        Me.Text = _record.Label & " Output Configuration"
        Dim a As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(AppState.PluginsPath & "\" & _record.Appearance.File)
        Dim obj As Object = a.CreateInstance(_record.Appearance.ClassName)
        _pluginInstance = CType(obj, IPlugInBase)

        txtName.Text = _record.Title
        ' Only IListsIPAddress plug-ins keep the domain filter tab. Otherwise the two checkboxes
        ' are never shown and keep their unchecked state.
        If TypeOf _pluginInstance Is IListsIPAddress Then
            cbDefComboMatch.Checked = _record.IsEnabled
            cbDefComboNotMatch.Checked = _record.IsVisible
        Else
            TabControlOptions.TabPages.Remove(tabPageDomainFilter)
        End If
        Dim ti As TypeInfo = _pluginInstance.GetTypeInfo
        If Not String.IsNullOrEmpty(ti.InfoURL) Then
            lblMoreInfo.Tag = ti.InfoURL
            lblMoreInfo.Visible = True
        End If
        ti = Nothing

        'output GUI
        If TypeOf _pluginInstance IsNot IOptionsUI Then
            TabControlOptions.Controls.Remove(tabpageMain)
        Else
            _optionsUI = CType(_pluginInstance, IOptionsUI).GetOptionsUI(_record.Id, AppState.RemoteSession)
            _optionsUI.RemoteGUI = HostServices.IsRemote
            _optionsUI.GetServerIPs = AddressOf AppState.GetAllowedSubnets

            _optionsUI.Location = panelUI.Location
            tabpageMain.Controls.Add(_optionsUI)
            ' The plug-in's panel takes the placeholder's place. If it is larger, the tab control
            ' grows by the difference, e.g. 400 wide against 316 adds 84. If it is smaller, it is
            ' stretched to fill the placeholder.
            If _optionsUI.Width > panelUI.Width Then
                TabControlOptions.Width += _optionsUI.Width - panelUI.Width
            Else
                _optionsUI.Width = panelUI.Width
            End If
            If _optionsUI.Height > panelUI.Height Then
                TabControlOptions.Height += _optionsUI.Height - panelUI.Height
            Else
                _optionsUI.Height = panelUI.Height
            End If
            ' A new instance passes Nothing so the plug-in starts from its own defaults.
            _optionsUI.LoadData(If(isNew, Nothing, _record.Description))

            panelUI.Visible = False
        End If

        If _record.Appearance.Kind = PluginKind.Always Then
            TabControlOptions.TabPages.Remove(tabpageIPFilter)
        Else
            ' This mapping of Mode to index must match CollectEntry and the order of the combo
            ' items. Index 2 is the list rule that enables domainfilterDefault.
            Select Case _record.Mode
                Case TriState.True : cbActiveOnType.SelectedIndex = 0
                Case TriState.False : cbActiveOnType.SelectedIndex = 1
                Case TriState.UseDefault : cbActiveOnType.SelectedIndex = 2
            End Select
            domainfilterDefault.BindData(_record.Items, _catalog, _record.Id)
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If txtName.Text.Trim.Length = 0 Then
            AppState.ShowWarning("You must specify a name")
            txtName.Focus()
            Exit Sub
        End If
        If _optionsUI IsNot Nothing Then
            If Not _optionsUI.ValidateData Then
                TabControlOptions.SelectedTab = tabpageMain
                Exit Sub
            End If
        End If
        ' The list rule with an empty list would have nothing to match against, so it is refused.
        If cbActiveOnType.SelectedIndex = 2 Then
            If domainfilterDefault.ExtractRoot.List.Count = 0 Then
                TabControlOptions.SelectedTab = tabpageIPFilter
                AppState.ShowWarning("You must define at least one filter item before using the domain name filter.")
                Exit Sub
            End If
        End If
        ' The OK button has no DialogResult of its own, so the dialog closes only after every
        ' check above passes.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Friend Function CollectEntry() As SessionRecord

        _record.Title = txtName.Text.Trim
        _record.IsEnabled = cbDefComboMatch.Checked
        _record.IsVisible = cbDefComboNotMatch.Checked
        If _optionsUI Is Nothing Then _record.Description = String.Empty Else _record.Description = _optionsUI.SaveData

        ' For Always plug-ins, Mode and Items keep their loaded values.
        If _record.Appearance.Kind <> PluginKind.Always Then
            Select Case cbActiveOnType.SelectedIndex
                Case 0 : _record.Mode = TriState.True
                Case 1 : _record.Mode = TriState.False
                Case 2 : _record.Mode = TriState.UseDefault
            End Select
            _record.Items = domainfilterDefault.ExtractRoot
        End If
        Return _record
    End Function

    Private Sub lblMoreInfo_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblMoreInfo.LinkClicked
        AppState.OpenUrl(CStr(lblMoreInfo.Tag))
    End Sub

    Private Sub cbActiveOnType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbActiveOnType.SelectedIndexChanged
        domainfilterDefault.Enabled = cbActiveOnType.SelectedIndex = 2
    End Sub
End Class
