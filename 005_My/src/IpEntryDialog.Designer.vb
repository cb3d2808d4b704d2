Imports WelviLix.SimpleDNS

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IpEntryDialog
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
    Me.MaskCombo = New System.Windows.Forms.ComboBox()
    Me.btnOK = New System.Windows.Forms.Button()
    Me.btnCancel = New System.Windows.Forms.Button()
    Me.SingleRadio = New System.Windows.Forms.RadioButton()
    Me.RangeRadio = New System.Windows.Forms.RadioButton()
    Me.PrefixRadio = New System.Windows.Forms.RadioButton()
    Me.Ipv4Radio = New System.Windows.Forms.RadioButton()
    Me.Ipv6Radio = New System.Windows.Forms.RadioButton()
    Me.AddressModeGroup = New System.Windows.Forms.GroupBox()
    Me.IpVersionGroup = New System.Windows.Forms.GroupBox()
    Me.AddressGroup = New System.Windows.Forms.GroupBox()
    Me.PrefixUpDown = New System.Windows.Forms.NumericUpDown()
    Me.EndAddress = New WelviLix.SimpleDNS.ctlIP()
    Me.StartAddress = New WelviLix.SimpleDNS.ctlIP()
    Me.SecondaryLabel = New System.Windows.Forms.Label()
    Me.PrimaryLabel = New System.Windows.Forms.Label()
    Me.AddressModeGroup.SuspendLayout()
    Me.IpVersionGroup.SuspendLayout()
    Me.AddressGroup.SuspendLayout()
    CType(Me.PrefixUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'MaskCombo
    '
    Me.MaskCombo.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.MaskCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.MaskCombo.FormattingEnabled = True
    Me.MaskCombo.Location = New System.Drawing.Point(209, 62)
    Me.MaskCombo.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
    Me.MaskCombo.Name = "__cmbIPVer"
    Me.MaskCombo.Size = New System.Drawing.Size(143, 21)
    Me.MaskCombo.TabIndex = 5
    Me.MaskCombo.Visible = False
    '
    'btnOK
    '
    Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnOK.Location = New System.Drawing.Point(245, 215)
    Me.btnOK.Name = "__btnOK"
    Me.btnOK.Size = New System.Drawing.Size(75, 23)
    Me.btnOK.TabIndex = 3
    Me.btnOK.Text = "OK"
    Me.btnOK.UseVisualStyleBackColor = True
    '
    'btnCancel
    '
    Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.btnCancel.Location = New System.Drawing.Point(326, 215)
    Me.btnCancel.Name = "__btnCancel"
    Me.btnCancel.Size = New System.Drawing.Size(75, 23)
    Me.btnCancel.TabIndex = 4
    Me.btnCancel.Text = "Cancel"
    Me.btnCancel.UseVisualStyleBackColor = True
    '
    'SingleRadio
    '
    Me.SingleRadio.AutoSize = True
    Me.SingleRadio.Checked = True
    Me.SingleRadio.Location = New System.Drawing.Point(18, 21)
    Me.SingleRadio.Name = "__rdAnyZone"
    Me.SingleRadio.Size = New System.Drawing.Size(107, 17)
    Me.SingleRadio.TabIndex = 0
    Me.SingleRadio.TabStop = True
    Me.SingleRadio.Text = "Records of any type"
    Me.SingleRadio.UseVisualStyleBackColor = True
    '
    'RangeRadio
    '
    Me.RangeRadio.AutoSize = True
    Me.RangeRadio.Location = New System.Drawing.Point(18, 44)
    Me.RangeRadio.Name = "__rdType3"
    Me.RangeRadio.Size = New System.Drawing.Size(133, 17)
    Me.RangeRadio.TabIndex = 1
    Me.RangeRadio.Text = "Only records of this type"
    Me.RangeRadio.UseVisualStyleBackColor = True
    '
    'PrefixRadio
    '
    Me.PrefixRadio.AutoSize = True
    Me.PrefixRadio.Location = New System.Drawing.Point(18, 67)
    Me.PrefixRadio.Name = "__rdType2"
    Me.PrefixRadio.Size = New System.Drawing.Size(110, 17)
    Me.PrefixRadio.TabIndex = 2
    Me.PrefixRadio.Text = "Only selected types"
    Me.PrefixRadio.UseVisualStyleBackColor = True
    '
    'Ipv4Radio
    '
    Me.Ipv4Radio.AutoSize = True
    Me.Ipv4Radio.Checked = True
    Me.Ipv4Radio.Location = New System.Drawing.Point(18, 21)
    Me.Ipv4Radio.Name = "__rdCurrType"
    Me.Ipv4Radio.Size = New System.Drawing.Size(47, 17)
    Me.Ipv4Radio.TabIndex = 0
    Me.Ipv4Radio.TabStop = True
    Me.Ipv4Radio.Text = "IPv4"
    Me.Ipv4Radio.UseVisualStyleBackColor = True
    '
    'Ipv6Radio
    '
    Me.Ipv6Radio.AutoSize = True
    Me.Ipv6Radio.Location = New System.Drawing.Point(18, 44)
    Me.Ipv6Radio.Name = "__rdType1"
    Me.Ipv6Radio.Size = New System.Drawing.Size(47, 17)
    Me.Ipv6Radio.TabIndex = 1
    Me.Ipv6Radio.Text = "IPv6"
    Me.Ipv6Radio.UseVisualStyleBackColor = True
    '
    'AddressModeGroup
    '
    Me.AddressModeGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.AddressModeGroup.Controls.Add(Me.RangeRadio)
    Me.AddressModeGroup.Controls.Add(Me.SingleRadio)
    Me.AddressModeGroup.Controls.Add(Me.PrefixRadio)
    Me.AddressModeGroup.Location = New System.Drawing.Point(12, 12)
    Me.AddressModeGroup.Name = "__gbFromZone"
    Me.AddressModeGroup.Padding = New System.Windows.Forms.Padding(15, 5, 15, 10)
    Me.AddressModeGroup.Size = New System.Drawing.Size(227, 98)
    Me.AddressModeGroup.TabIndex = 0
    Me.AddressModeGroup.TabStop = False
    Me.AddressModeGroup.Text = "Limit to zone"
    '
    'IpVersionGroup
    '
    Me.IpVersionGroup.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.IpVersionGroup.Controls.Add(Me.Ipv6Radio)
    Me.IpVersionGroup.Controls.Add(Me.Ipv4Radio)
    Me.IpVersionGroup.Location = New System.Drawing.Point(245, 12)
    Me.IpVersionGroup.Name = "__gbToZone"
    Me.IpVersionGroup.Padding = New System.Windows.Forms.Padding(15, 5, 15, 10)
    Me.IpVersionGroup.Size = New System.Drawing.Size(156, 98)
    Me.IpVersionGroup.TabIndex = 1
    Me.IpVersionGroup.TabStop = False
    Me.IpVersionGroup.Text = "Convert to"
    '
    'AddressGroup
    '
    Me.AddressGroup.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.AddressGroup.Controls.Add(Me.PrefixUpDown)
    Me.AddressGroup.Controls.Add(Me.EndAddress)
    Me.AddressGroup.Controls.Add(Me.StartAddress)
    Me.AddressGroup.Controls.Add(Me.SecondaryLabel)
    Me.AddressGroup.Controls.Add(Me.MaskCombo)
    Me.AddressGroup.Controls.Add(Me.PrimaryLabel)
    Me.AddressGroup.Location = New System.Drawing.Point(12, 116)
    Me.AddressGroup.Name = "__gbMode"
    Me.AddressGroup.Padding = New System.Windows.Forms.Padding(15, 5, 15, 3)
    Me.AddressGroup.Size = New System.Drawing.Size(389, 90)
    Me.AddressGroup.TabIndex = 2
    Me.AddressGroup.TabStop = False
    Me.AddressGroup.Text = "Convert to"
    '
    'PrefixUpDown
    '
    Me.PrefixUpDown.Location = New System.Drawing.Point(156, 63)
    Me.PrefixUpDown.Maximum = New Decimal(New Integer() {127, 0, 0, 0})
    Me.PrefixUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
    Me.PrefixUpDown.Name = "__nudNoChars"
    Me.PrefixUpDown.Size = New System.Drawing.Size(47, 20)
    Me.PrefixUpDown.TabIndex = 4
    Me.PrefixUpDown.Value = New Decimal(New Integer() {120, 0, 0, 0})
    Me.PrefixUpDown.Visible = False
    '
    'EndAddress
    '
    Me.EndAddress.AutoSize = True
    Me.EndAddress.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
    Me.EndAddress.IPVersion = WelviLix.SimpleDNS.IPVersionEnum.V4
    Me.EndAddress.Location = New System.Drawing.Point(87, 54)
    Me.EndAddress.Name = "__ipToVal"
    Me.EndAddress.Size = New System.Drawing.Size(174, 22)
    Me.EndAddress.TabIndex = 3
    Me.EndAddress.Visible = False
    '
    'StartAddress
    '
    Me.StartAddress.AutoSize = True
    Me.StartAddress.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
    Me.StartAddress.IPVersion = WelviLix.SimpleDNS.IPVersionEnum.V4
    Me.StartAddress.Location = New System.Drawing.Point(87, 21)
    Me.StartAddress.Name = "__ipFromVal"
    Me.StartAddress.Size = New System.Drawing.Size(174, 22)
    Me.StartAddress.TabIndex = 1
    '
    'SecondaryLabel
    '
    Me.SecondaryLabel.AutoSize = True
    Me.SecondaryLabel.Location = New System.Drawing.Point(15, 58)
    Me.SecondaryLabel.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
    Me.SecondaryLabel.Name = "__lblPrefixLength"
    Me.SecondaryLabel.Size = New System.Drawing.Size(72, 13)
    Me.SecondaryLabel.TabIndex = 2
    Me.SecondaryLabel.Text = "Prefix Length"
    Me.SecondaryLabel.Visible = False
    '
    'PrimaryLabel
    '
    Me.PrimaryLabel.AutoSize = True
    Me.PrimaryLabel.Location = New System.Drawing.Point(15, 25)
    Me.PrimaryLabel.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
    Me.PrimaryLabel.Name = "__lblFromVal"
    Me.PrimaryLabel.Size = New System.Drawing.Size(60, 13)
    Me.PrimaryLabel.TabIndex = 0
    Me.PrimaryLabel.Text = "IP Address"
    '
    'IpEntryDialog
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(413, 250)
    Me.Controls.Add(Me.AddressGroup)
    Me.Controls.Add(Me.IpVersionGroup)
    Me.Controls.Add(Me.AddressModeGroup)
    Me.Controls.Add(Me.btnCancel)
    Me.Controls.Add(Me.btnOK)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "ev_substdlg"
    Me.ShowIcon = False
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Convert to"
    Me.AddressModeGroup.ResumeLayout(False)
    Me.AddressModeGroup.PerformLayout()
    Me.IpVersionGroup.ResumeLayout(False)
    Me.IpVersionGroup.PerformLayout()
    Me.AddressGroup.ResumeLayout(False)
    Me.AddressGroup.PerformLayout()
    CType(Me.PrefixUpDown, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
  Private WithEvents MaskCombo As System.Windows.Forms.ComboBox
  Private WithEvents btnOK As System.Windows.Forms.Button
  Private WithEvents btnCancel As System.Windows.Forms.Button
  Friend WithEvents SingleRadio As System.Windows.Forms.RadioButton
  Friend WithEvents RangeRadio As System.Windows.Forms.RadioButton
  Friend WithEvents PrefixRadio As System.Windows.Forms.RadioButton
  Friend WithEvents Ipv4Radio As System.Windows.Forms.RadioButton
  Friend WithEvents Ipv6Radio As System.Windows.Forms.RadioButton
  Friend WithEvents AddressModeGroup As System.Windows.Forms.GroupBox
  Friend WithEvents IpVersionGroup As System.Windows.Forms.GroupBox
  Friend WithEvents AddressGroup As System.Windows.Forms.GroupBox
  Friend WithEvents SecondaryLabel As System.Windows.Forms.Label
  Friend WithEvents PrimaryLabel As System.Windows.Forms.Label
  Friend WithEvents StartAddress As WelviLix.SimpleDNS.ctlIP
  Friend WithEvents EndAddress As WelviLix.SimpleDNS.ctlIP
  Friend WithEvents PrefixUpDown As System.Windows.Forms.NumericUpDown
End Class
