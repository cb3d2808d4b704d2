''' <summary>
''' The record dialog the editor pages fill in: owner name and TTL on top, the page's own fields in
''' GroupBox1, OK and Cancel below. A page overrides the five steps ApplyReadOnlyState, ClearFields,
''' LoadFromRecord, ValidateInput and SaveToRecord; EditRecord runs them.
''' </summary>
Friend Class RecordEditorBase
    Inherits Form

    ''' <summary>
    ''' EditRecord sets this from the record's type before it calls any page step, so a page's
    ''' ApplyReadOnlyState, ClearFields and LoadFromRecord can read it.
    ''' </summary>
    Friend EditRecsType As DNSRecType
    Friend tableTop As New TableLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True, .ColumnCount = 2, .Padding = New Padding(10, 10, 10, 0)}
    Friend txtName As New TextBoxDomain With {.Width = 280, .WildcardIsValid = True}
    Friend _tbTTL As New ctlTTL With {.Height = 24, .Width = 200}
    Friend cbSub As New CheckBox With {.AutoSize = True, .Visible = False}
    Friend lblSub As New Label With {.AutoSize = True}
    Friend CaptionLabel As New Label With {.Dock = DockStyle.Top, .AutoSize = True, .Padding = New Padding(10, 6, 10, 0)}
    Friend GroupBox1 As New GroupBox With {.Dock = DockStyle.Fill}
    ''' <summary>
    ''' The panel starts hidden with three rows (title, spinner, hint); EditRecord shows it only
    ''' when a page has added more than these three controls.
    ''' </summary>
    Friend PriorityLayoutPanel As New TableLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .ColumnCount = 1, .RowCount = 3, .Padding = New Padding(10, 0, 10, 0)}
    Friend LabelTitle As New Label With {.AutoSize = True, .Text = "Priority:"}
    Friend NumericUpDownPriority As New NumericUpDown With {.Maximum = 65535, .Width = 359}
    Friend LabelPriority As New Label With {.AutoSize = True}
    ''' <summary>
    ''' With right-to-left flow, the first control added sits at the right edge, so Cancel ends up
    ''' rightmost and OK to its left.
    ''' </summary>
    Private ReadOnly buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True, .Padding = New Padding(8)}
    Friend WithEvents btnOK As New Button With {.Text = "OK"}
    Friend btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        tableTop.Controls.Add(New Label With {.Text = "Name:", .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, 0)
        tableTop.Controls.Add(txtName, 1, 0)
        tableTop.Controls.Add(New Label With {.Text = "TTL:", .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, 1)
        tableTop.Controls.Add(_tbTTL, 1, 1)
        Dim subRow As New FlowLayoutPanel With {.AutoSize = True, .Margin = New Padding(0)}
        subRow.Controls.Add(cbSub)
        subRow.Controls.Add(lblSub)
        tableTop.Controls.Add(subRow, 1, 2)
        For i = 0 To 2
            PriorityLayoutPanel.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Next
        PriorityLayoutPanel.Controls.Add(LabelTitle, 0, 0)
        PriorityLayoutPanel.Controls.Add(NumericUpDownPriority, 0, 1)
        PriorityLayoutPanel.Controls.Add(LabelPriority, 0, 2)
        PriorityLayoutPanel.Visible = False
        buttons.Controls.Add(btnCancel)
        buttons.Controls.Add(btnOK)
        ' Docking is laid out from the last control added to the first: buttons take the bottom
        ' edge, the priority panel sits above them, tableTop takes the top, the caption goes under
        ' it, and GroupBox1, added first, fills what is left.
        Controls.Add(GroupBox1)
        Controls.Add(CaptionLabel)
        Controls.Add(tableTop)
        Controls.Add(PriorityLayoutPanel)
        Controls.Add(buttons)
        ' Enter runs btnOK's checks, while Esc closes through btnCancel's Cancel result without
        ' any checks.
        AcceptButton = btnOK
        CancelButton = btnCancel
    End Sub

    ''' <summary>
    ''' The base steps do nothing and ValidateInput accepts, so a page needs to override only the
    ''' steps it uses.
    ''' </summary>
    Protected Overridable Sub ApplyReadOnlyState(ByVal [readOnly] As Boolean)
    End Sub

    Protected Overridable Sub ClearFields()
    End Sub

    Protected Overridable Sub LoadFromRecord(ByVal record As DnsRecord)
    End Sub

    Protected Overridable Function ValidateInput() As Boolean
        Return True
    End Function

    Protected Overridable Sub SaveToRecord(ByVal record As DnsRecord)
    End Sub

    ''' <summary>
    ''' Shows the record in the dialog; a new record starts from the page's defaults. On OK the name,
    ''' TTL and the page's fields are written back into record and True is returned.
    ''' </summary>
    Friend Function EditRecord(ByVal owner As IWin32Window, ByVal record As DnsRecord, ByVal isNew As Boolean, ByVal [readOnly] As Boolean) As Boolean
        EditRecsType = record.RecType
        ' The title is replaced only while it is empty or still equal to the form's Name, so a
        ' page that set its own caption keeps it; if Name gives "MX", the title becomes "MX
        ' record".
        If Text.Length = 0 OrElse Text = Name Then Text = ModuleDNSRecTypes.Name(record.RecType) & " record"
        ' Read-only state is applied before any field is filled.
        ApplyReadOnlyState([readOnly])
        txtName.ReadOnly = [readOnly]
        _tbTTL.ReadOnly = [readOnly]
        btnOK.Enabled = Not [readOnly]
        txtName.Value = record.Name
        _tbTTL.Value = record.TTL
        ' Name and TTL are loaded even for a new record, and the page step runs after them, so it
        ' could still change those boxes.
        If isNew Then ClearFields() Else LoadFromRecord(record)
        ' A page that adds its own rows to the priority panel shows it.
        PriorityLayoutPanel.Visible = PriorityLayoutPanel.Controls.Count > 3
        ' Any result other than OK, including closing the window, returns False, and nothing has
        ' been written to the record by then.
        If ShowDialog(owner) <> DialogResult.OK Then Return False
        record.Name = txtName.Value
        record.TTL = _tbTTL.Value
        ' The page writes its fields after name and TTL have been stored, so it sees and may
        ' adjust those values.
        SaveToRecord(record)
        Return True
    End Function

    ''' <summary>
    ''' btnOK has no DialogResult, so the dialog closes only when every check below passes; the
    ''' first failing check returns and leaves it open.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        If Not txtName.Validate("Name", False, False) Then Return
        ' A TTL of zero or less is refused, and focus goes to the TTL box.
        If _tbTTL.Value <= 0 Then
            DnsApplication.Program.ShowError("TTL is not valid")
            _tbTTL.Focus()
            Return
        End If
        If Not ValidateInput() Then Return
        DialogResult = DialogResult.OK
    End Sub
End Class
