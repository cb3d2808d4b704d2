''' <summary>
''' Edits one reservation: its IP address, the client it is for (hardware address or host name),
''' the host name to supply, and its DHCP options: the default set, its own set, or a group. Groups
''' are created, edited and deleted here on a copy that the caller takes with SaveGroups once the
''' reservation is accepted.
''' </summary>
Public Class frmReservation
    Inherits Form

    ''' <summary>
    ''' Passed to every frmDhcpOptions this form opens, so their address checks use the caller's
    ''' subnet.
    ''' </summary>
    Friend IPinSubNet As OptionsUI.IPinSubNetDG
    ''' <summary>Whether a reservation in the caller's list uses group grpID, the one being edited skipped when skipCurSel.</summary>
    Friend GroupInUse As Func(Of Boolean, Integer, Boolean)
    ''' <summary>
    ''' Stays True until LoadData runs. btnDelGroup_Click passes Not Adding as skipCurSel, so when
    ''' an existing reservation is edited its own use of a group does not block deleting that group.
    ''' </summary>
    Friend Adding As Boolean = True
    ''' <summary>
    ''' The copy LoadGroups makes. Adds, edits and deletes stay here until the caller takes the list
    ''' with SaveGroups. Groups(k) is shown as cmbOptions item k + 2.
    ''' </summary>
    Private Groups As List(Of DhcpOptionsSet)
    ''' <summary>
    ''' The reservation's own option set, either loaded or edited here. SaveData stores it only
    ''' while item 1 is selected.
    ''' </summary>
    Private OwnOptions As DhcpOptionsSet

    Friend txtIP As New TextBox With {.Bounds = New Rectangle(190, 12, 110, 20), .MaxLength = 15}
    ''' <summary>
    ''' A new reservation starts matched by hardware address. Only radMAC handles its change, and
    ''' checking radName unchecks radMAC, so one handler covers both ways.
    ''' </summary>
    Friend WithEvents radMAC As New RadioButton With {.Text = "Hardware (MAC) address:", .AutoSize = True, .Location = New Point(12, 41), .Checked = True}
    Friend txtMAC As New TextBox With {.Bounds = New Rectangle(190, 40, 150, 20)}
    Friend radName As New RadioButton With {.Text = "Client host name:", .AutoSize = True, .Location = New Point(12, 67)}
    Friend txtName As New TextBox With {.Bounds = New Rectangle(190, 66, 150, 20), .Enabled = False}
    Friend txtSupplyHN As New TextBox With {.Bounds = New Rectangle(190, 92, 150, 20)}
    Friend WithEvents cmbOptions As New ComboBox With {.Bounds = New Rectangle(190, 124, 150, 21), .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents btnEditOptions As New Button With {.Text = "Edit...", .Bounds = New Rectangle(346, 123, 80, 23), .Enabled = False}
    Friend WithEvents btnNewGroup As New Button With {.Text = "New group...", .Bounds = New Rectangle(190, 151, 95, 23)}
    Friend WithEvents btnDelGroup As New Button With {.Text = "Delete group", .Bounds = New Rectangle(291, 151, 95, 23), .Enabled = False}
    Friend WithEvents btnOK As New Button With {.Text = "OK", .Bounds = New Rectangle(270, 190, 75, 23)}
    Friend btnCancel As New Button With {.Text = "Cancel", .Bounds = New Rectangle(351, 190, 75, 23), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Controls.AddRange({New Label With {.Text = "IP address:", .AutoSize = True, .Location = New Point(12, 15)}, txtIP,
                           radMAC, txtMAC, radName, txtName,
                           New Label With {.Text = "Supply host name:", .AutoSize = True, .Location = New Point(12, 95)}, txtSupplyHN,
                           New Label With {.Text = "DHCP options:", .AutoSize = True, .Location = New Point(12, 127)}, cmbOptions,
                           btnEditOptions, btnNewGroup, btnDelGroup, btnOK, btnCancel})
        Text = "DHCP Reservation"
        ClientSize = New Size(438, 225)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        AcceptButton = btnOK
        CancelButton = btnCancel
    End Sub

    ''' <summary>Items: "&lt;Default&gt;", "&lt;Reservation&gt;", then one per group, as the reservations list names them.</summary>
    Friend Sub LoadGroups(groups As List(Of DhcpOptionsSet))
        ' The new list lets groups be added and removed without touching the caller's list.
        ' LoadGroups must run before LoadData, which indexes Groups and the combo items.
        Me.Groups = New List(Of DhcpOptionsSet)(groups)
        cmbOptions.Items.Clear()
        cmbOptions.Items.AddRange({"<Default>", "<Reservation>"})
        ' Group items show as their ToString text, as the combo has no DisplayMember.
        cmbOptions.Items.AddRange(Me.Groups.ToArray)
        ' Selecting item 0 raises cmbOptions_SelectedIndexChanged, which disables Edit and Delete
        ' group.
        cmbOptions.SelectedIndex = 0
    End Sub

    Friend Function SaveGroups() As List(Of DhcpOptionsSet)
        Return Groups
    End Function

    Friend Sub LoadData(res As dhcpReservation)
        Adding = False
        txtIP.Text = res.IPAddr.ToString
        ' Checking radName unchecks radMAC, and its handler swaps which boxes are enabled.
        radName.Checked = res.ByName
        If res.ByName Then txtName.Text = res.Name Else txtMAC.Text = modDHCP.HWToString(res.HWAddr)
        txtSupplyHN.Text = res.SupplyHN
        OwnOptions = res.Options
        ' An OptionSetID of 0 maps to item 0 and a negative one to item 1. A positive ID maps to 2
        ' plus its group's index. For example, with groups whose IDs are 3 and 7, an ID of 7
        ' selects item 3.
        cmbOptions.SelectedIndex = If(res.OptionSetID <= 0, If(res.OptionSetID = 0, 0, 1), 2 + Groups.FindIndex(Function(g) g.ID = res.OptionSetID))
    End Sub

    Friend Function SaveData() As dhcpReservation
        ' Parse without Try relies on btnOK_Click having accepted the address before the form
        ' closed.
        Dim res As New dhcpReservation With {.IPAddr = SdnsIPv4.Parse(txtIP.Text.Trim), .ByName = radName.Checked}
        If res.ByName Then
            res.Name = txtName.Text.Trim
        Else
            ' btnOK_Click has already checked that this parses. A supply host name is stored only
            ' for hardware-address reservations, and an empty box leaves it unset.
            res.HWAddr = ParseHW(txtMAC.Text)
            If txtSupplyHN.Text.Trim.Length > 0 Then res.SupplyHN = txtSupplyHN.Text.Trim
        End If
        ' This reverses LoadData's mapping: item 0 saves ID 0, item 1 saves -1 along with the set,
        ' and item k saves group k - 2's ID.
        Select Case cmbOptions.SelectedIndex
            Case 0 : res.OptionSetID = 0
            Case 1
                res.OptionSetID = -1
                ' If the own set was never edited, an empty set is stored.
                res.Options = If(OwnOptions, New DhcpOptionsSet)
            Case Else : res.OptionSetID = Groups(cmbOptions.SelectedIndex - 2).ID
        End Select
        Return res
    End Function

    ''' <summary>Hex digits, with or without ":" or "-" between the bytes; Nothing when not a hardware address.</summary>
    Private Shared Function ParseHW(s As String) As ByteLabel
        ' For example, "00-15-5D-0A-0B-0C" becomes "00155D0A0B0C". An empty result is refused here
        ' because FromHex accepts an empty string. The limit of 32 hex digits allows at most 16
        ' bytes.
        s = s.Trim.Replace(":", "").Replace("-", "")
        If s.Length = 0 OrElse s.Length > 32 Then Return Nothing
        Try
            Return ByteLabel.FromHex(s)
        Catch ex As FormatException
            Return Nothing
        End Try
    End Function

    Private Sub radMAC_CheckedChanged(sender As Object, e As EventArgs) Handles radMAC.CheckedChanged
        ' The supply host name box is enabled only with the hardware address, which matches
        ' SaveData using it only in that case.
        txtMAC.Enabled = radMAC.Checked
        txtSupplyHN.Enabled = radMAC.Checked
        txtName.Enabled = Not radMAC.Checked
    End Sub

    Private Sub cmbOptions_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbOptions.SelectedIndexChanged
        ' Item 0, the defaults, cannot be edited here. The own set and groups can be edited, but
        ' only groups can be deleted.
        btnEditOptions.Enabled = cmbOptions.SelectedIndex >= 1
        btnDelGroup.Enabled = cmbOptions.SelectedIndex >= 2
    End Sub

    Private Sub btnEditOptions_Click(sender As Object, e As EventArgs) Handles btnEditOptions.Click
        Dim i As Integer = cmbOptions.SelectedIndex
        ' Item 1 opens the own set, or a new empty one, with the group name hidden because it is
        ' not a group.
        Dim edited = EditOptions(If(i = 1, If(OwnOptions, New DhcpOptionsSet), Groups(i - 2)), i = 1)
        If edited Is Nothing Then Exit Sub
        If i = 1 Then
            OwnOptions = edited
        Else
            ' The combo item is replaced too, so the list shows the edited group's text.
            Groups(i - 2) = edited
            cmbOptions.Items(i) = edited
        End If
    End Sub

    Private Sub btnNewGroup_Click(sender As Object, e As EventArgs) Handles btnNewGroup.Click
        ' The new ID is one more than the highest: IDs 2 and 5 give 6, and no groups give 1. IDs
        ' therefore stay above 0, apart from the 0 and -1 that SaveData uses.
        Dim grp = EditOptions(New DhcpOptionsSet With {.ID = 1 + Groups.Select(Function(g) g.ID).DefaultIfEmpty(0).Max}, False)
        If grp Is Nothing Then Exit Sub
        Groups.Add(grp)
        ' Items.Add returns the new item's index, so the new group becomes the selection.
        cmbOptions.SelectedIndex = cmbOptions.Items.Add(grp)
    End Sub

    Private Sub btnDelGroup_Click(sender As Object, e As EventArgs) Handles btnDelGroup.Click
        Dim i As Integer = cmbOptions.SelectedIndex
        If GroupInUse(Not Adding, Groups(i - 2).ID) Then
            MessageBox.Show("This group is used by another reservation", Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        Groups.RemoveAt(i - 2)
        ' Selecting the defaults before removing item i means the combo is never left without a
        ' selection. This reservation then falls back to the default options.
        cmbOptions.SelectedIndex = 0
        cmbOptions.Items.RemoveAt(i)
    End Sub

    ''' <summary>
    ''' Opens the options dialog on os; the edited set, or Nothing on Cancel. The set is read while
    ''' the dialog closes, because the group name is only saved while its box is visible.
    ''' </summary>
    Private Function EditOptions(os As DhcpOptionsSet, hideName As Boolean) As DhcpOptionsSet
        ' Stays Nothing when the dialog is cancelled or closed in any way other than OK.
        Dim result As DhcpOptionsSet = Nothing
        ' IPinSubNet is already a delegate, so it is passed on as it is.
        Using f As New frmDhcpOptions With {.IPinSubNet = IPinSubNet}
            If hideName Then f.HideGroupName()
            f.LoadData(os)
            ' The lambda writes the captured result, which is returned after the Using block
            ' disposes f.
            AddHandler f.FormClosing, Sub(s, ev) If f.DialogResult = DialogResult.OK Then result = f.SaveData()
            f.ShowDialog(Me)
        End Using
        Return result
    End Function

    ''' <summary>
    ''' These checks cover what SaveData parses without Try: the address, and the hardware address
    ''' or the name, whichever is chosen. The supply host name is not checked.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim ip As SdnsIPv4 = Nothing
        If Not SdnsIPv4.TryParse(txtIP.Text.Trim, ip) Then
            MessageBox.Show("IP address is invalid", Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtIP.Focus()
            Exit Sub
        End If
        If radMAC.Checked AndAlso ParseHW(txtMAC.Text) Is Nothing Then
            MessageBox.Show("Hardware address is invalid", Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtMAC.Focus()
            Exit Sub
        End If
        ' Only an empty name is refused. ChooseIP compares the reserved name to the client's name
        ' ignoring case.
        If radName.Checked AndAlso txtName.Text.Trim.Length = 0 Then
            MessageBox.Show("Host name is required", Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtName.Focus()
            Exit Sub
        End If
        DialogResult = DialogResult.OK
    End Sub
End Class
