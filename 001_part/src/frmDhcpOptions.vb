' Edits one set of DHCP options (lease time, gateway, static routes, DNS servers, TFTP server and
' boot file) in a dialog. LoadData fills the controls from a DhcpOptionsSet, and SaveData builds a
' new set from them, carrying GroupID across unchanged. The caller must assign IPinSubNet before
' the user can confirm routes or the gateway. Address and route edits open modal child dialogs
' whose FormClosing events are handled here, and rejected input cancels the close so the child
' stays open. SaveData parses text boxes without checks, so it relies on btnOK_Click having
' validated them first.
Imports WelviLix.SimpleDNS

Public Class frmDhcpOptions

    ''' <summary>
    ''' Caller-supplied test for whether an address lies in the DHCP subnet; IsNewRouteOK and
    ''' btnOK_Click invoke it without a null check.
    ''' </summary>
    Friend IPinSubNet As OptionsUI.IPinSubNetDG
    ''' <summary>
    ''' ID of the loaded set, kept only so SaveData can copy it back.
    ''' </summary>
    Friend GroupID As Integer

    ''' <summary>
    ''' The route list gets its sorter after InitializeComponent, so rows stay ordered by
    ''' destination address.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        lstRoutes.ListViewItemSorter = New RoutesSorter
    End Sub

    ''' <summary>
    ''' Compares route rows by the destination address of the dhcpRoute in each item's Tag; every
    ''' row must carry one, which AddRoute ensures.
    ''' </summary>
    Private Class RoutesSorter
        Implements IComparer
        Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
            Dim x1 As dhcpRoute = CType(x, ListViewItem).Tag
            Dim y1 As dhcpRoute = CType(y, ListViewItem).Tag

            Return x1.DestFirstIP.CompareTo(y1.DestFirstIP)
        End Function
    End Class


    ''' <summary>
    ''' Raises the tab control by the gap between the name box and the tabs, and shrinks the form by
    ''' that gap. The tab height is saved and restored around the resize so the tabs keep their
    ''' size. With the name box hidden, SaveData leaves Name unset and btnOK_Click skips the name
    ''' check.
    ''' </summary>
    Friend Sub HideGroupName()
        Dim d As Integer = tabsOptions.Top - txtGName.Top
        lblGName.Visible = False
        txtGName.Visible = False
        tabsOptions.Top -= d
        Dim h As Integer = tabsOptions.Height
        Me.Size = New Size(Me.Width, Me.Height - d)
        tabsOptions.Height = h
    End Sub

    ''' <summary>
    ''' A lease time of zero or less selects the infinite option; a null gateway or TFTP server
    ''' becomes empty text. Routes go through AddRoute so each row gets its Tag. Lists are not
    ''' cleared first, so this suits a freshly created form.
    ''' </summary>
    Friend Sub LoadData(cfg As DhcpOptionsSet)
        If cfg.Name IsNot Nothing Then txtGName.Text = cfg.Name
        GroupID = cfg.ID
        If cfg.LeaseTime <= 0 Then
            radPerInf.Checked = True
        Else
            radPerNum.Checked = True
            txtLeaseTime.Value = cfg.LeaseTime
        End If
        txtGateway.Text = If(cfg.Gateway Is Nothing, "", cfg.Gateway.ToString())
        cfg.Routes.ForEach(AddressOf AddRoute)
        chkDnsSelf.Checked = cfg.DnsSelf
        cfg.DnsServers.ForEach(Sub(ip) lstDNS.Items.Add(ip))
        txtTFTP.Text = If(cfg.TFTPServer Is Nothing, "", cfg.TFTPServer.ToString())
        txtBootFile.Text = cfg.BootFile
    End Sub

    ''' <summary>
    ''' Builds a fresh set: an infinite lease is stored as 0, and empty gateway or TFTP text becomes
    ''' Nothing. Route and DNS order follows the on-screen lists.
    ''' </summary>
    Friend Function SaveData() As DhcpOptionsSet
        Dim cfg As New DhcpOptionsSet
        cfg.ID = GroupID
        If txtGName.Visible Then
            cfg.Name = txtGName.Text.Trim
        End If
        cfg.LeaseTime = If(radPerInf.Checked, 0, txtLeaseTime.Value)
        cfg.Gateway = If(txtGateway.Text.Trim.Length = 0, Nothing, SdnsIPv4.Parse(txtGateway.Text.Trim))
        For Each lvi As ListViewItem In lstRoutes.Items
            cfg.Routes.Add(DirectCast(lvi.Tag, dhcpRoute))
        Next
        cfg.DnsSelf = chkDnsSelf.Checked
        For Each ip As SdnsIPv4 In lstDNS.Items
            cfg.DnsServers.Add(ip)
        Next
        cfg.TFTPServer = If(txtTFTP.Text.Trim.Length = 0, Nothing, SdnsIPv4.Parse(txtTFTP.Text.Trim))
        cfg.BootFile = txtBootFile.Text.Trim
        Return cfg
    End Function

    ''' <summary>
    ''' The result is applied in FrmDnsIp_Closing while the child closes, not after ShowDialog
    ''' returns.
    ''' </summary>
    Private Sub btnsDNS_ClickedAdd() Handles btnsDNS.ClickedAdd
        Dim f As New frmDNSIP
        AddHandler f.FormClosing, AddressOf FrmDnsIp_Closing
        f.NewItem = True
        f.ShowDialog()
    End Sub

    ''' <summary>
    ''' NewItem False tells the closing handler to overwrite the selected row instead of appending.
    ''' </summary>
    Private Sub btnsDNS_ClickedEdit() Handles btnsDNS.ClickedEdit
        Dim f As frmDNSIP
        Dim i As Integer

        i = lstDNS.SelectedIndex
        If i >= 0 Then
            f = New frmDNSIP
            AddHandler f.FormClosing, AddressOf FrmDnsIp_Closing
            f.NewItem = False
            f.txtIP.Text = lstDNS.SelectedItem.ToString
            f.ShowDialog()
        End If
    End Sub

    Private Sub lstDNS_DoubleClick(sender As Object, e As EventArgs) Handles lstDNS.DoubleClick
        btnsDNS_ClickedEdit()
    End Sub

    Private Sub btnsDNS_ClickedRemove() Handles btnsDNS.ClickedRemove
        Dim i As Integer = lstDNS.SelectedIndex
        If i >= 0 Then lstDNS.Items.RemoveAt(i)
    End Sub

    ''' <summary>
    ''' With no selection the index is -1, which can still enable Down; btnDnsDown_Click exits on
    ''' that index itself.
    ''' </summary>
    Private Sub lstDNS_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstDNS.SelectedIndexChanged

        btnsDNS.EnableEditRemove = lstDNS.SelectedIndex >= 0
        btnDnsUp.Enabled = lstDNS.SelectedIndex > 0
        btnDnsDown.Enabled = lstDNS.SelectedIndex < lstDNS.Items.Count - 1
    End Sub

    ''' <summary>
    ''' On OK, scans for an equal address, skipping the selected row when editing so an unchanged
    ''' address is not reported as its own duplicate. Setting e.Cancel keeps the child dialog open
    ''' for correction. New addresses are appended and selected.
    ''' </summary>
    Private Sub FrmDnsIp_Closing(sender As Object, e As FormClosingEventArgs)

        Dim f As frmDNSIP = CType(sender, frmDNSIP)
        If f.DialogResult = DialogResult.OK Then
            Dim ip As SdnsIPv4 = SdnsIPv4.Parse(f.txtIP.Text.Trim)
            For i As Integer = 0 To lstDNS.Items.Count - 1
                If Not f.NewItem AndAlso i = lstDNS.SelectedIndex Then Continue For
                If CType(lstDNS.Items(i), SdnsIPv4) = ip Then
                    MessageBox.Show("IP address is already in the list", f.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    e.Cancel = True
                    Exit Sub
                End If
            Next
            If f.NewItem Then
                lstDNS.SelectedIndex = lstDNS.Items.Add(ip)
            Else
                lstDNS.Items(lstDNS.SelectedIndex) = ip
            End If
        End If
    End Sub

    ''' <summary>
    ''' SelectedItem is read before RemoveAt, since removing the row drops the selection. For
    ''' example, selected index 2 is reinserted at 1 and reselected, and that order is what SaveData
    ''' stores.
    ''' </summary>
    Private Sub btnDnsUp_Click(sender As Object, e As EventArgs) Handles btnDnsUp.Click
        Dim i As Integer = lstDNS.SelectedIndex
        If i < 1 Then Exit Sub

        Dim x = lstDNS.SelectedItem
        lstDNS.Items.RemoveAt(i)
        lstDNS.Items.Insert(i - 1, x)
        lstDNS.SelectedIndex = i - 1
    End Sub

    ''' <summary>
    ''' Exits with no selection or when the last row is selected, since there is nowhere lower to
    ''' go.
    ''' </summary>
    Private Sub btnDnsDown_Click(sender As Object, e As EventArgs) Handles btnDnsDown.Click
        Dim i As Integer = lstDNS.SelectedIndex
        If i < 0 Or i = lstDNS.Items.Count - 1 Then Exit Sub

        Dim x = lstDNS.SelectedItem
        lstDNS.Items.RemoveAt(i)
        lstDNS.Items.Insert(i + 1, x)
        lstDNS.SelectedIndex = i + 1
    End Sub

    ''' <summary>
    ''' Shows the mask as a dotted address followed by its prefix length, e.g. MaskSize 24 appends
    ''' "(/24)". The route object in Tag feeds sorting, editing, duplicate checks and SaveData. The
    ''' new item is returned so FrmRoute_Closing can select it.
    ''' </summary>
    Friend Function AddRoute(rt As dhcpRoute) As ListViewItem
        Dim lvi As New ListViewItem(rt.DestFirstIP.ToString)
        lvi.SubItems.Add(IPFromMaskSize(rt.MaskSize).ToString & " (/" & rt.MaskSize & ")")
        lvi.SubItems.Add(rt.Router.ToString)
        lvi.Tag = rt
        lstRoutes.Items.Add(lvi)
        Return lvi
    End Function

    Private Sub btnsRoutes_ClickedAdd() Handles btnsRoutes.ClickedAdd
        Dim f As New frmRoute
        AddHandler f.FormClosing, AddressOf FrmRoute_Closing
        f.ShowDialog()
    End Sub

    ''' <summary>
    ''' Only the first selected route is edited.
    ''' </summary>
    Private Sub btnsRoutes_ClickedEdit() Handles btnsRoutes.ClickedEdit
        If lstRoutes.SelectedIndices.Count = 0 Then Exit Sub
        Dim f As New frmRoute
        AddHandler f.FormClosing, AddressOf FrmRoute_Closing
        f.LoadData(CType(lstRoutes.SelectedItems(0).Tag, dhcpRoute))
        f.ShowDialog()
    End Sub

    Private Sub lstRoutes_DoubleClick(sender As Object, e As EventArgs) Handles lstRoutes.DoubleClick
        btnsRoutes_ClickedEdit()
    End Sub

    Private Sub btnsRoutes_ClickedRemove() Handles btnsRoutes.ClickedRemove
        If lstRoutes.SelectedIndices.Count = 0 Then Exit Sub
        lstRoutes.Items.RemoveAt(lstRoutes.SelectedIndices(0))
    End Sub

    ''' <summary>
    ''' On a rejected route the close is cancelled and the list is untouched. When editing, the old
    ''' row is removed before the new one is added, so the sorter places the edited route by its new
    ''' destination.
    ''' </summary>
    Private Sub FrmRoute_Closing(sender As Object, e As FormClosingEventArgs)

        Dim f As frmRoute = CType(sender, frmRoute)
        If f.DialogResult = DialogResult.OK Then
            Dim rt As dhcpRoute = f.SaveData
            If Not IsNewRouteOK(f.Adding, rt) Then
                e.Cancel = True
                Exit Sub
            End If
            If Not f.Adding Then
                lstRoutes.Items.RemoveAt(lstRoutes.SelectedIndices(0))
            End If
            AddRoute(rt).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Duplicates are found with the dhcpRoute = operator, skipping the row being edited; the
    ''' router must then pass IPinSubNet. Each failure shows its own message and returns False.
    ''' </summary>
    Private Function IsNewRouteOK(adding As Boolean, rt As dhcpRoute) As Boolean
        For i As Integer = 0 To lstRoutes.Items.Count - 1
            If Not adding AndAlso i = lstRoutes.SelectedIndices(0) Then Continue For
            If CType(lstRoutes.Items(i).Tag, dhcpRoute) = rt Then
                MessageBox.Show("Route is already in the list", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
        Next
        If Not Me.IPinSubNet(rt.Router) Then
            MessageBox.Show("Router IP address is not a valid address in DHCP subnet", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        Return True
    End Function

    Private Sub lstRoutes_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstRoutes.SelectedIndexChanged
        btnsRoutes.EnableEditRemove = lstRoutes.SelectedIndices.Count > 0
    End Sub

    ''' <summary>
    ''' Checks run in order and stop at the first failure, switching to the tab that holds the bad
    ''' field and focusing it.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        If txtGName.Visible AndAlso txtGName.Text.Trim.Length = 0 Then
            MessageBox.Show("Group name is required", "DHCP Plug-In", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtGName.Focus()
            Exit Sub
        End If

        ' A numbered lease below 30 seconds is refused; the infinite option skips this check.
        If radPerNum.Checked AndAlso txtLeaseTime.Value < 30 Then
            tabsOptions.SelectedTab = tabGeneral
            MessageBox.Show("Invalid lease time (minimum 30 seconds)", "DHCP Plug-In", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtLeaseTime.Focus()
            Exit Sub
        End If

        Dim tmp As Net.IPAddress
        Dim ip As SdnsIPv4
        ' The gateway must parse as an IPv4 address (InterNetwork family) and pass IPinSubNet. An
        ' IPv6 literal parses but is still rejected.
        If txtGateway.Text.Trim.Length > 0 Then
            If Not Net.IPAddress.TryParse(txtGateway.Text.Trim, tmp) _
                    OrElse tmp.AddressFamily <> Net.Sockets.AddressFamily.InterNetwork Then
                tabsOptions.SelectedTab = tabRoutes
                MessageBox.Show("Gateway IP address is invalid", "DHCP Plug-In", MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtGateway.Focus()
                Exit Sub
            End If
            ip = New SdnsIPv4(tmp.GetAddressBytes)
            If Not Me.IPinSubNet(ip) Then
                tabsOptions.SelectedTab = tabRoutes
                MessageBox.Show("Gateway IP address is not a valid client address in this subnet", "DHCP Plug-In", MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtGateway.Focus()
                Exit Sub
            End If
        End If

        ' The TFTP server is checked only for IPv4 syntax, not subnet membership.
        If txtTFTP.Text.Trim.Length > 0 Then
            If Not Net.IPAddress.TryParse(txtTFTP.Text.Trim, tmp) _
                    OrElse tmp.AddressFamily <> Net.Sockets.AddressFamily.InterNetwork Then
                tabsOptions.SelectedTab = tabTFTP
                MessageBox.Show("TFTP server IP address is invalid", "DHCP Plug-In", MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtTFTP.Focus()
                Exit Sub
            End If
        End If

        ' Each character must lie from space to tilde, the printable ASCII range; a tab or an
        ' accented letter is rejected.
        Dim bf As String = txtBootFile.Text.Trim
        If bf.Length > 0 Then
            For i As Integer = 0 To bf.Length - 1
                If bf(i) < " "c OrElse bf(i) > "~"c Then
                    tabsOptions.SelectedTab = tabTFTP
                    MessageBox.Show("Invalid characters in boot file name (ASCII only)", "DHCP Plug-In", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    txtBootFile.Focus()
                    Exit Sub
                End If
            Next
        End If

        ' DialogResult is set before Close so the caller's ShowDialog returns OK.
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub lnkDownload_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkDownload.LinkClicked
        modDHCP.OpenBrowser("https://plugins.example/kb/189/tftp-server-plug-in")
    End Sub

    ''' <summary>
    ''' Both radio buttons share this handler; the numeric box is usable only while a numbered lease
    ''' is chosen.
    ''' </summary>
    Private Sub radPerInf_CheckedChanged(sender As Object, e As EventArgs) Handles radPerNum.CheckedChanged, radPerInf.CheckedChanged
        txtLeaseTime.Enabled = radPerNum.Checked
    End Sub
End Class
