<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial NotInheritable Class SettingsForm2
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
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.TtlPanel = New System.Windows.Forms.Panel()
        Me.TtlDescriptionLabel = New System.Windows.Forms.Label()
        Me.CustomTtlOption = New System.Windows.Forms.RadioButton()
        Me.CustomTtlLabel = New System.Windows.Forms.Label()
        Me.MinimumTtlOption = New System.Windows.Forms.RadioButton()
        Me.DefaultTtl = New WelviLix.SimpleDNS.ctlTTL()
        Me.MinTtlBox = New WelviLix.SimpleDNS.TextBoxInt()
        Me.OverrideTtlCheck = New System.Windows.Forms.CheckBox()
        Me.SettingsTabs = New System.Windows.Forms.TabControl()
        Me.OverrideTab = New System.Windows.Forms.TabPage()
        Me.TtlRecordsTab = New System.Windows.Forms.TabPage()
        Me.TtlRecordsLabel = New System.Windows.Forms.Label()
        Me.TtlRecordsList = New EntryListControl()
        Me.ResponseTab = New System.Windows.Forms.TabPage()
        Me.ResponseLabel = New System.Windows.Forms.Label()
        Me.ResponseList = New EntryListControl()
        Me.RecordTtlOption = New System.Windows.Forms.RadioButton()
        Me.MinTtlLabel = New System.Windows.Forms.Label()
        Me.MaxTtlLabel = New System.Windows.Forms.Label()
        Me.MaxTtlBox = New WelviLix.SimpleDNS.TextBoxInt()
        Me.TtlPanel.SuspendLayout()
        Me.SettingsTabs.SuspendLayout()
        Me.OverrideTab.SuspendLayout()
        Me.TtlRecordsTab.SuspendLayout()
        Me.ResponseTab.SuspendLayout()
        Me.SuspendLayout()
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Location = New System.Drawing.Point(434, 350)
        Me.OkButton.Name = "btnOK"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 2
        Me.OkButton.Text = "OK"
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(515, 350)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 0
        Me.CancelButton.Text = "Cancel"
        '
        'TtlPanel
        '
        Me.TtlPanel.AutoSize = True
        Me.TtlPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TtlPanel.Controls.Add(Me.MaxTtlBox)
        Me.TtlPanel.Controls.Add(Me.MaxTtlLabel)
        Me.TtlPanel.Controls.Add(Me.MinTtlLabel)
        Me.TtlPanel.Controls.Add(Me.RecordTtlOption)
        Me.TtlPanel.Controls.Add(Me.TtlDescriptionLabel)
        Me.TtlPanel.Controls.Add(Me.CustomTtlOption)
        Me.TtlPanel.Controls.Add(Me.CustomTtlLabel)
        Me.TtlPanel.Controls.Add(Me.MinimumTtlOption)
        Me.TtlPanel.Controls.Add(Me.DefaultTtl)
        Me.TtlPanel.Controls.Add(Me.MinTtlBox)
        Me.TtlPanel.Enabled = False
        Me.TtlPanel.Location = New System.Drawing.Point(40, 41)
        Me.TtlPanel.Name = "panRedirectToIP"
        Me.TtlPanel.Size = New System.Drawing.Size(334, 95)
        Me.TtlPanel.TabIndex = 1
        '
        'TtlDescriptionLabel
        '
        Me.TtlDescriptionLabel.AutoSize = True
        Me.TtlDescriptionLabel.Location = New System.Drawing.Point(-3, 3)
        Me.TtlDescriptionLabel.Margin = New System.Windows.Forms.Padding(3, 0, 3, 15)
        Me.TtlDescriptionLabel.Name = "Label4"
        Me.TtlDescriptionLabel.Size = New System.Drawing.Size(152, 13)
        Me.TtlDescriptionLabel.TabIndex = 0
        Me.TtlDescriptionLabel.Text = "IP address to send response:"
        '
        'CustomTtlOption
        '
        Me.CustomTtlOption.AutoSize = True
        Me.CustomTtlOption.Location = New System.Drawing.Point(40, 52)
        Me.CustomTtlOption.Name = "redirectNosuchIP"
        Me.CustomTtlOption.Size = New System.Drawing.Size(43, 17)
        Me.CustomTtlOption.TabIndex = 8
        Me.CustomTtlOption.Text = "IPv4"
        Me.CustomTtlOption.UseVisualStyleBackColor = True
        '
        'CustomTtlLabel
        '
        Me.CustomTtlLabel.AutoSize = True
        Me.CustomTtlLabel.Location = New System.Drawing.Point(-3, 31)
        Me.CustomTtlLabel.Name = "Label6"
        Me.CustomTtlLabel.Size = New System.Drawing.Size(37, 13)
        Me.CustomTtlLabel.TabIndex = 5
        Me.CustomTtlLabel.Text = "TTL:"
        '
        'MinimumTtlOption
        '
        Me.MinimumTtlOption.AutoSize = True
        Me.MinimumTtlOption.Location = New System.Drawing.Point(40, 75)
        Me.MinimumTtlOption.Name = "redirectNosuchNone"
        Me.MinimumTtlOption.Size = New System.Drawing.Size(61, 17)
        Me.MinimumTtlOption.TabIndex = 10
        Me.MinimumTtlOption.Text = "Random"
        Me.MinimumTtlOption.UseVisualStyleBackColor = True
        '
        'DefaultTtl
        '
        Me.DefaultTtl.AutoSize = True
        Me.DefaultTtl.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.DefaultTtl.BackColor = System.Drawing.Color.Transparent
        Me.DefaultTtl.Location = New System.Drawing.Point(89, 51)
        Me.DefaultTtl.Name = "ctlTTL1"
        Me.DefaultTtl.ReadOnly = False
        Me.DefaultTtl.Size = New System.Drawing.Size(156, 21)
        Me.DefaultTtl.TabIndex = 9
        Me.DefaultTtl.Value = 3600
        '
        'MinTtlBox
        '
        Me.MinTtlBox.Location = New System.Drawing.Point(155, 0)
        Me.MinTtlBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 15)
        Me.MinTtlBox.Maximum = 9999
        Me.MinTtlBox.MaxLength = 4
        Me.MinTtlBox.Minimum = 5
        Me.MinTtlBox.Name = "intPumpRate"
        Me.MinTtlBox.Size = New System.Drawing.Size(43, 20)
        Me.MinTtlBox.TabIndex = 1
        Me.MinTtlBox.Text = "250"
        Me.MinTtlBox.Value = 250
        '
        'OverrideTtlCheck
        '
        Me.OverrideTtlCheck.AutoSize = True
        Me.OverrideTtlCheck.Location = New System.Drawing.Point(18, 18)
        Me.OverrideTtlCheck.Name = "checkEnableNXD"
        Me.OverrideTtlCheck.Size = New System.Drawing.Size(473, 17)
        Me.OverrideTtlCheck.TabIndex = 0
        Me.OverrideTtlCheck.Text = "If the domain name in a query does not exist, send a no-such-name response (NXDom" &
    "ain)"
        Me.OverrideTtlCheck.UseVisualStyleBackColor = True
        '
        'SettingsTabs
        '
        Me.SettingsTabs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SettingsTabs.Controls.Add(Me.OverrideTab)
        Me.SettingsTabs.Controls.Add(Me.TtlRecordsTab)
        Me.SettingsTabs.Controls.Add(Me.ResponseTab)
        Me.SettingsTabs.Location = New System.Drawing.Point(12, 12)
        Me.SettingsTabs.Name = "TabControl1"
        Me.SettingsTabs.SelectedIndex = 0
        Me.SettingsTabs.Size = New System.Drawing.Size(578, 332)
        Me.SettingsTabs.TabIndex = 1
        '
        'OverrideTab
        '
        Me.OverrideTab.Controls.Add(Me.TtlPanel)
        Me.OverrideTab.Controls.Add(Me.OverrideTtlCheck)
        Me.OverrideTab.Location = New System.Drawing.Point(4, 22)
        Me.OverrideTab.Name = "tabGeneral"
        Me.OverrideTab.Padding = New System.Windows.Forms.Padding(15)
        Me.OverrideTab.Size = New System.Drawing.Size(570, 306)
        Me.OverrideTab.TabIndex = 1
        Me.OverrideTab.Text = "General"
        Me.OverrideTab.UseVisualStyleBackColor = True
        '
        'TtlRecordsTab
        '
        Me.TtlRecordsTab.Controls.Add(Me.TtlRecordsLabel)
        Me.TtlRecordsTab.Controls.Add(Me.TtlRecordsList)
        Me.TtlRecordsTab.Location = New System.Drawing.Point(4, 22)
        Me.TtlRecordsTab.Name = "tabServerStatus"
        Me.TtlRecordsTab.Padding = New System.Windows.Forms.Padding(15)
        Me.TtlRecordsTab.Size = New System.Drawing.Size(570, 306)
        Me.TtlRecordsTab.TabIndex = 0
        Me.TtlRecordsTab.Text = "Allowed"
        Me.TtlRecordsTab.UseVisualStyleBackColor = True
        '
        'TtlRecordsLabel
        '
        Me.TtlRecordsLabel.AutoSize = True
        Me.TtlRecordsLabel.Location = New System.Drawing.Point(18, 15)
        Me.TtlRecordsLabel.Name = "Label14"
        Me.TtlRecordsLabel.Size = New System.Drawing.Size(262, 13)
        Me.TtlRecordsLabel.TabIndex = 1
        Me.TtlRecordsLabel.Text = "IP Addresses that will not result in a no-such-name"
        '
        'TtlRecordsList
        '
        Me.TtlRecordsList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TtlRecordsList.Location = New System.Drawing.Point(18, 31)
        Me.TtlRecordsList.Name = "lbIP"
        Me.TtlRecordsList.Size = New System.Drawing.Size(534, 257)
        Me.TtlRecordsList.TabIndex = 0
        Me.TtlRecordsList.SetDialogText("Edit entry")
        '
        'ResponseTab
        '
        Me.ResponseTab.Controls.Add(Me.ResponseLabel)
        Me.ResponseTab.Controls.Add(Me.ResponseList)
        Me.ResponseTab.Location = New System.Drawing.Point(4, 22)
        Me.ResponseTab.Name = "tabClientStatus"
        Me.ResponseTab.Padding = New System.Windows.Forms.Padding(15)
        Me.ResponseTab.Size = New System.Drawing.Size(570, 306)
        Me.ResponseTab.TabIndex = 2
        Me.ResponseTab.Text = "Originator"
        Me.ResponseTab.UseVisualStyleBackColor = True
        '
        'ResponseLabel
        '
        Me.ResponseLabel.AutoSize = True
        Me.ResponseLabel.Location = New System.Drawing.Point(18, 15)
        Me.ResponseLabel.Name = "Label7"
        Me.ResponseLabel.Size = New System.Drawing.Size(267, 13)
        Me.ResponseLabel.TabIndex = 1
        Me.ResponseLabel.Text = "IP Addresses of a client that will be answered with a no-such-name"
        '
        'ResponseList
        '
        Me.ResponseList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ResponseList.Location = New System.Drawing.Point(18, 31)
        Me.ResponseList.Name = "lbIPClient"
        Me.ResponseList.Size = New System.Drawing.Size(534, 257)
        Me.ResponseList.TabIndex = 0
        Me.ResponseList.SetDialogText("Edit entry")
        '
        'RecordTtlOption
        '
        Me.RecordTtlOption.AutoSize = True
        Me.RecordTtlOption.Checked = True
        Me.RecordTtlOption.Location = New System.Drawing.Point(40, 29)
        Me.RecordTtlOption.Name = "redirectNosuchIPv6"
        Me.RecordTtlOption.Size = New System.Drawing.Size(238, 17)
        Me.RecordTtlOption.TabIndex = 6
        Me.RecordTtlOption.TabStop = True
        Me.RecordTtlOption.Text = "0.0.0.0 (IPv4) or :: (IPv6) (depending on client)"
        Me.RecordTtlOption.UseVisualStyleBackColor = True
        '
        'MinTtlLabel
        '
        Me.MinTtlLabel.AutoSize = True
        Me.MinTtlLabel.Location = New System.Drawing.Point(201, 3)
        Me.MinTtlLabel.Margin = New System.Windows.Forms.Padding(0)
        Me.MinTtlLabel.Name = "Label15"
        Me.MinTtlLabel.Size = New System.Drawing.Size(37, 13)
        Me.MinTtlLabel.TabIndex = 2
        Me.MinTtlLabel.Text = "mins:"
        '
        'MaxTtlLabel
        '
        Me.MaxTtlLabel.AutoSize = True
        Me.MaxTtlLabel.Location = New System.Drawing.Point(284, 3)
        Me.MaxTtlLabel.Name = "Label13"
        Me.MaxTtlLabel.Size = New System.Drawing.Size(47, 13)
        Me.MaxTtlLabel.TabIndex = 4
        Me.MaxTtlLabel.Text = "seconds"
        '
        'MaxTtlBox
        '
        Me.MaxTtlBox.Location = New System.Drawing.Point(241, 0)
        Me.MaxTtlBox.Maximum = 3600
        Me.MaxTtlBox.MaxLength = 4
        Me.MaxTtlBox.Minimum = 1
        Me.MaxTtlBox.Name = "intNeg"
        Me.MaxTtlBox.Size = New System.Drawing.Size(37, 20)
        Me.MaxTtlBox.TabIndex = 3
        Me.MaxTtlBox.Text = "5"
        Me.MaxTtlBox.Value = 5
        '
        'SettingsForm2
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(602, 385)
        Me.Controls.Add(Me.SettingsTabs)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.CancelButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SettingsForm2"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Configure No-Such-Domain Response"
        Me.TtlPanel.ResumeLayout(False)
        Me.TtlPanel.PerformLayout()
        Me.SettingsTabs.ResumeLayout(False)
        Me.OverrideTab.ResumeLayout(False)
        Me.OverrideTab.PerformLayout()
        Me.TtlRecordsTab.ResumeLayout(False)
        Me.TtlRecordsTab.PerformLayout()
        Me.ResponseTab.ResumeLayout(False)
        Me.ResponseTab.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents TtlPanel As System.Windows.Forms.Panel
    Friend WithEvents TtlDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents DefaultTtl As WelviLix.SimpleDNS.ctlTTL
    Friend WithEvents MinTtlBox As WelviLix.SimpleDNS.TextBoxInt
    Friend WithEvents CustomTtlOption As System.Windows.Forms.RadioButton
    Friend WithEvents CustomTtlLabel As System.Windows.Forms.Label
    Friend WithEvents MinimumTtlOption As System.Windows.Forms.RadioButton
    Friend WithEvents OverrideTtlCheck As System.Windows.Forms.CheckBox
    Friend WithEvents SettingsTabs As System.Windows.Forms.TabControl
    Friend WithEvents TtlRecordsTab As System.Windows.Forms.TabPage
    Friend WithEvents OverrideTab As System.Windows.Forms.TabPage
    Friend WithEvents TtlRecordsList As EntryListControl
    Friend WithEvents ResponseTab As System.Windows.Forms.TabPage
    Friend WithEvents TtlRecordsLabel As System.Windows.Forms.Label
    Friend WithEvents ResponseLabel As System.Windows.Forms.Label
    Friend WithEvents ResponseList As EntryListControl
    Friend WithEvents MaxTtlBox As WelviLix.SimpleDNS.TextBoxInt
    Friend WithEvents MaxTtlLabel As System.Windows.Forms.Label
    Friend WithEvents MinTtlLabel As System.Windows.Forms.Label
    Friend WithEvents RecordTtlOption As System.Windows.Forms.RadioButton
End Class
