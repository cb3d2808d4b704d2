<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DnsRecordDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelDialogButton = New System.Windows.Forms.Button()
        Me.RangeRadio = New System.Windows.Forms.RadioButton()
        Me.SubnetRadio = New System.Windows.Forms.RadioButton()
        Me.IpVersionPanel = New System.Windows.Forms.Panel()
        Me.IPv4Radio = New System.Windows.Forms.RadioButton()
        Me.IPv6Radio = New System.Windows.Forms.RadioButton()
        Me.SingleRadio = New System.Windows.Forms.RadioButton()
        Me.AddressLabel = New System.Windows.Forms.Label()
        Me.HintLabel = New System.Windows.Forms.Label()
        Me.CommentBox = New System.Windows.Forms.TextBox()
        Me.FirstAddressBox = New WelviLix.SimpleDNS.ctlIP()
        Me.SecondAddressBox = New WelviLix.SimpleDNS.ctlIP()
        Me.NeverExpiresRadio = New System.Windows.Forms.RadioButton()
        Me.ExpiresAtRadio = New System.Windows.Forms.RadioButton()
        Me.ExpiresAfterRadio = New System.Windows.Forms.RadioButton()
        Me.TtlBox = New WelviLix.SimpleDNS.ctlTTL()
        Me.ExpiryPicker = New System.Windows.Forms.DateTimePicker()
        Me.SubnetMaskCombo = New System.Windows.Forms.ComboBox()
        Me.MaskLengthUpDown = New System.Windows.Forms.NumericUpDown()
        Me.AddressGroup = New System.Windows.Forms.GroupBox()
        Me.ExpiryGroup = New System.Windows.Forms.GroupBox()
        Me.CommentGroup = New System.Windows.Forms.GroupBox()
        Me.IpVersionPanel.SuspendLayout()
        CType(Me.MaskLengthUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.AddressGroup.SuspendLayout()
        Me.ExpiryGroup.SuspendLayout()
        Me.CommentGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Location = New System.Drawing.Point(242, 364)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 3
        Me.OkButton.Text = "ok"
        '
        'CancelDialogButton
        '
        Me.CancelDialogButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelDialogButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelDialogButton.Location = New System.Drawing.Point(323, 364)
        Me.CancelDialogButton.Name = "CancelDialogButton"
        Me.CancelDialogButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelDialogButton.TabIndex = 4
        Me.CancelDialogButton.Text = "Cancel"
        '
        'RangeRadio
        '
        Me.RangeRadio.AutoSize = True
        Me.RangeRadio.Location = New System.Drawing.Point(18, 49)
        Me.RangeRadio.Name = "RangeRadio"
        Me.RangeRadio.Size = New System.Drawing.Size(133, 17)
        Me.RangeRadio.TabIndex = 1
        Me.RangeRadio.TabStop = True
        Me.RangeRadio.Text = "Enter IP address range"
        Me.RangeRadio.UseVisualStyleBackColor = True
        '
        'SubnetRadio
        '
        Me.SubnetRadio.AutoSize = True
        Me.SubnetRadio.Location = New System.Drawing.Point(18, 72)
        Me.SubnetRadio.Margin = New System.Windows.Forms.Padding(3, 3, 3, 10)
        Me.SubnetRadio.Name = "SubnetRadio"
        Me.SubnetRadio.Size = New System.Drawing.Size(110, 17)
        Me.SubnetRadio.TabIndex = 2
        Me.SubnetRadio.TabStop = True
        Me.SubnetRadio.Text = "Enter IP address/mask"
        Me.SubnetRadio.UseVisualStyleBackColor = True
        '
        'IpVersionPanel
        '
        Me.IpVersionPanel.Controls.Add(Me.IPv4Radio)
        Me.IpVersionPanel.Controls.Add(Me.IPv6Radio)
        Me.IpVersionPanel.Location = New System.Drawing.Point(166, 26)
        Me.IpVersionPanel.Name = "IpVersionPanel"
        Me.IpVersionPanel.Size = New System.Drawing.Size(47, 63)
        Me.IpVersionPanel.TabIndex = 3
        '
        'IPv4Radio
        '
        Me.IPv4Radio.AutoSize = True
        Me.IPv4Radio.Checked = True
        Me.IPv4Radio.Location = New System.Drawing.Point(0, 0)
        Me.IPv4Radio.Name = "IPv4Radio"
        Me.IPv4Radio.Size = New System.Drawing.Size(47, 17)
        Me.IPv4Radio.TabIndex = 0
        Me.IPv4Radio.TabStop = True
        Me.IPv4Radio.Text = "IPv4"
        Me.IPv4Radio.UseVisualStyleBackColor = True
        '
        'IPv6Radio
        '
        Me.IPv6Radio.AutoSize = True
        Me.IPv6Radio.Location = New System.Drawing.Point(0, 23)
        Me.IPv6Radio.Name = "IPv6Radio"
        Me.IPv6Radio.Size = New System.Drawing.Size(47, 17)
        Me.IPv6Radio.TabIndex = 1
        Me.IPv6Radio.TabStop = True
        Me.IPv6Radio.Text = "IPv6"
        Me.IPv6Radio.UseVisualStyleBackColor = True
        '
        'SingleRadio
        '
        Me.SingleRadio.AutoSize = True
        Me.SingleRadio.Checked = True
        Me.SingleRadio.Location = New System.Drawing.Point(18, 26)
        Me.SingleRadio.Name = "SingleRadio"
        Me.SingleRadio.Size = New System.Drawing.Size(107, 17)
        Me.SingleRadio.TabIndex = 0
        Me.SingleRadio.TabStop = True
        Me.SingleRadio.Text = "Enter single IP address"
        Me.SingleRadio.UseVisualStyleBackColor = True
        '
        'AddressLabel
        '
        Me.AddressLabel.AutoSize = True
        Me.AddressLabel.Location = New System.Drawing.Point(15, 103)
        Me.AddressLabel.Name = "AddressLabel"
        Me.AddressLabel.Size = New System.Drawing.Size(60, 13)
        Me.AddressLabel.TabIndex = 4
        Me.AddressLabel.Text = "IP address:"
        '
        'HintLabel
        '
        Me.HintLabel.AutoSize = True
        Me.HintLabel.Location = New System.Drawing.Point(15, 131)
        Me.HintLabel.Margin = New System.Windows.Forms.Padding(3, 0, 3, 15)
        Me.HintLabel.Name = "HintLabel"
        Me.HintLabel.Size = New System.Drawing.Size(63, 13)
        Me.HintLabel.TabIndex = 6
        Me.HintLabel.Text = "Ipv4 Mask:"
        Me.HintLabel.Visible = False
        '
        'CommentBox
        '
        Me.CommentBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CommentBox.Location = New System.Drawing.Point(18, 26)
        Me.CommentBox.Name = "CommentBox"
        Me.CommentBox.Size = New System.Drawing.Size(350, 20)
        Me.CommentBox.TabIndex = 0
        '
        'FirstAddressBox
        '
        Me.FirstAddressBox.AutoSize = True
        Me.FirstAddressBox.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FirstAddressBox.IPVersion = WelviLix.SimpleDNS.IPVersionEnum.UseV4Only
        Me.FirstAddressBox.Location = New System.Drawing.Point(89, 99)
        Me.FirstAddressBox.Name = "FirstAddressBox"
        Me.FirstAddressBox.Size = New System.Drawing.Size(174, 22)
        Me.FirstAddressBox.TabIndex = 5
        '
        'SecondAddressBox
        '
        Me.SecondAddressBox.AutoSize = True
        Me.SecondAddressBox.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.SecondAddressBox.IPVersion = WelviLix.SimpleDNS.IPVersionEnum.UseV6
        Me.SecondAddressBox.Location = New System.Drawing.Point(89, 127)
        Me.SecondAddressBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 20)
        Me.SecondAddressBox.Name = "SecondAddressBox"
        Me.SecondAddressBox.Size = New System.Drawing.Size(281, 22)
        Me.SecondAddressBox.TabIndex = 7
        Me.SecondAddressBox.Visible = False
        '
        'NeverExpiresRadio
        '
        Me.NeverExpiresRadio.AutoSize = True
        Me.NeverExpiresRadio.Checked = True
        Me.NeverExpiresRadio.Location = New System.Drawing.Point(18, 26)
        Me.NeverExpiresRadio.Margin = New System.Windows.Forms.Padding(3, 3, 3, 5)
        Me.NeverExpiresRadio.Name = "NeverExpiresRadio"
        Me.NeverExpiresRadio.Size = New System.Drawing.Size(54, 17)
        Me.NeverExpiresRadio.TabIndex = 0
        Me.NeverExpiresRadio.TabStop = True
        Me.NeverExpiresRadio.Text = "Infinite"
        Me.NeverExpiresRadio.UseVisualStyleBackColor = True
        '
        'ExpiresAtRadio
        '
        Me.ExpiresAtRadio.AutoSize = True
        Me.ExpiresAtRadio.Location = New System.Drawing.Point(18, 51)
        Me.ExpiresAtRadio.Margin = New System.Windows.Forms.Padding(3, 3, 3, 5)
        Me.ExpiresAtRadio.Name = "ExpiresAtRadio"
        Me.ExpiresAtRadio.Size = New System.Drawing.Size(42, 17)
        Me.ExpiresAtRadio.TabIndex = 1
        Me.ExpiresAtRadio.Text = "Until"
        Me.ExpiresAtRadio.UseVisualStyleBackColor = True
        '
        'ExpiresAfterRadio
        '
        Me.ExpiresAfterRadio.AutoSize = True
        Me.ExpiresAfterRadio.Location = New System.Drawing.Point(18, 76)
        Me.ExpiresAfterRadio.Name = "ExpiresAfterRadio"
        Me.ExpiresAfterRadio.Size = New System.Drawing.Size(37, 17)
        Me.ExpiresAfterRadio.TabIndex = 3
        Me.ExpiresAfterRadio.Text = "For"
        Me.ExpiresAfterRadio.UseVisualStyleBackColor = True
        '
        'TtlBox
        '
        Me.TtlBox.AutoSize = True
        Me.TtlBox.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TtlBox.BackColor = System.Drawing.Color.Transparent
        Me.TtlBox.Enabled = False
        Me.TtlBox.Location = New System.Drawing.Point(61, 76)
        Me.TtlBox.Name = "TtlBox"
        Me.TtlBox.ReadOnly = False
        Me.TtlBox.Size = New System.Drawing.Size(156, 21)
        Me.TtlBox.TabIndex = 4
        Me.TtlBox.Value = 86400
        '
        'ExpiryPicker
        '
        Me.ExpiryPicker.CustomFormat = "dddd, dd/MM/yyyy"
        Me.ExpiryPicker.Enabled = False
        Me.ExpiryPicker.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.ExpiryPicker.Location = New System.Drawing.Point(61, 50)
        Me.ExpiryPicker.Name = "ExpiryPicker"
        Me.ExpiryPicker.Size = New System.Drawing.Size(156, 20)
        Me.ExpiryPicker.TabIndex = 2
        '
        'SubnetMaskCombo
        '
        Me.SubnetMaskCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SubnetMaskCombo.FormattingEnabled = True
        Me.SubnetMaskCombo.Location = New System.Drawing.Point(238, 40)
        Me.SubnetMaskCombo.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.SubnetMaskCombo.Name = "SubnetMaskCombo"
        Me.SubnetMaskCombo.Size = New System.Drawing.Size(148, 21)
        Me.SubnetMaskCombo.TabIndex = 8
        Me.SubnetMaskCombo.Visible = False
        '
        'MaskLengthUpDown
        '
        Me.MaskLengthUpDown.Location = New System.Drawing.Point(295, 69)
        Me.MaskLengthUpDown.Maximum = New Decimal(New Integer() {127, 0, 0, 0})
        Me.MaskLengthUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.MaskLengthUpDown.Name = "MaskLengthUpDown"
        Me.MaskLengthUpDown.Size = New System.Drawing.Size(47, 20)
        Me.MaskLengthUpDown.TabIndex = 9
        Me.MaskLengthUpDown.Value = New Decimal(New Integer() {120, 0, 0, 0})
        Me.MaskLengthUpDown.Visible = False
        '
        'AddressGroup
        '
        Me.AddressGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AddressGroup.Controls.Add(Me.MaskLengthUpDown)
        Me.AddressGroup.Controls.Add(Me.SubnetMaskCombo)
        Me.AddressGroup.Controls.Add(Me.SecondAddressBox)
        Me.AddressGroup.Controls.Add(Me.FirstAddressBox)
        Me.AddressGroup.Controls.Add(Me.HintLabel)
        Me.AddressGroup.Controls.Add(Me.AddressLabel)
        Me.AddressGroup.Controls.Add(Me.SingleRadio)
        Me.AddressGroup.Controls.Add(Me.IpVersionPanel)
        Me.AddressGroup.Controls.Add(Me.SubnetRadio)
        Me.AddressGroup.Controls.Add(Me.RangeRadio)
        Me.AddressGroup.Location = New System.Drawing.Point(12, 12)
        Me.AddressGroup.Name = "AddressGroup"
        Me.AddressGroup.Padding = New System.Windows.Forms.Padding(15, 10, 15, 10)
        Me.AddressGroup.Size = New System.Drawing.Size(386, 160)
        Me.AddressGroup.TabIndex = 0
        Me.AddressGroup.TabStop = False
        Me.AddressGroup.Text = "Entry"
        '
        'ExpiryGroup
        '
        Me.ExpiryGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExpiryGroup.Controls.Add(Me.NeverExpiresRadio)
        Me.ExpiryGroup.Controls.Add(Me.ExpiresAtRadio)
        Me.ExpiryGroup.Controls.Add(Me.ExpiryPicker)
        Me.ExpiryGroup.Controls.Add(Me.ExpiresAfterRadio)
        Me.ExpiryGroup.Controls.Add(Me.TtlBox)
        Me.ExpiryGroup.Location = New System.Drawing.Point(12, 178)
        Me.ExpiryGroup.Name = "ExpiryGroup"
        Me.ExpiryGroup.Padding = New System.Windows.Forms.Padding(15, 10, 15, 10)
        Me.ExpiryGroup.Size = New System.Drawing.Size(386, 111)
        Me.ExpiryGroup.TabIndex = 1
        Me.ExpiryGroup.TabStop = False
        Me.ExpiryGroup.Text = "Expiry"
        '
        'CommentGroup
        '
        Me.CommentGroup.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CommentGroup.Controls.Add(Me.CommentBox)
        Me.CommentGroup.Location = New System.Drawing.Point(12, 295)
        Me.CommentGroup.Name = "CommentGroup"
        Me.CommentGroup.Padding = New System.Windows.Forms.Padding(15, 10, 15, 10)
        Me.CommentGroup.Size = New System.Drawing.Size(386, 63)
        Me.CommentGroup.TabIndex = 2
        Me.CommentGroup.TabStop = False
        Me.CommentGroup.Text = "Description"
        '
        'DnsRecordDialog
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelDialogButton
        Me.ClientSize = New System.Drawing.Size(410, 399)
        Me.Controls.Add(Me.CommentGroup)
        Me.Controls.Add(Me.ExpiryGroup)
        Me.Controls.Add(Me.AddressGroup)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.CancelDialogButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DnsRecordDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Add/Edit Modification"
        Me.IpVersionPanel.ResumeLayout(False)
        Me.IpVersionPanel.PerformLayout()
        CType(Me.MaskLengthUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.AddressGroup.ResumeLayout(False)
        Me.AddressGroup.PerformLayout()
        Me.ExpiryGroup.ResumeLayout(False)
        Me.ExpiryGroup.PerformLayout()
        Me.CommentGroup.ResumeLayout(False)
        Me.CommentGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelDialogButton As System.Windows.Forms.Button
    Friend WithEvents RangeRadio As System.Windows.Forms.RadioButton
    Friend WithEvents SubnetRadio As System.Windows.Forms.RadioButton
    Friend WithEvents IpVersionPanel As System.Windows.Forms.Panel
    Friend WithEvents IPv4Radio As System.Windows.Forms.RadioButton
    Friend WithEvents IPv6Radio As System.Windows.Forms.RadioButton
    Friend WithEvents SingleRadio As System.Windows.Forms.RadioButton
    Friend WithEvents AddressLabel As System.Windows.Forms.Label
    Friend WithEvents HintLabel As System.Windows.Forms.Label
    Friend WithEvents CommentBox As System.Windows.Forms.TextBox
    Friend WithEvents FirstAddressBox As WelviLix.SimpleDNS.ctlIP
    Friend WithEvents SecondAddressBox As WelviLix.SimpleDNS.ctlIP
    Friend WithEvents NeverExpiresRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ExpiresAtRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ExpiresAfterRadio As System.Windows.Forms.RadioButton
    Friend WithEvents TtlBox As WelviLix.SimpleDNS.ctlTTL
    Friend WithEvents ExpiryPicker As System.Windows.Forms.DateTimePicker
    Private WithEvents SubnetMaskCombo As System.Windows.Forms.ComboBox
    Friend WithEvents MaskLengthUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents AddressGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ExpiryGroup As System.Windows.Forms.GroupBox
    Friend WithEvents CommentGroup As System.Windows.Forms.GroupBox
End Class
