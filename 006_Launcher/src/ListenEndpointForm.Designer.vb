<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ListenEndpointForm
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
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.grpDNS = New System.Windows.Forms.GroupBox()
        Me.FieldsTable = New System.Windows.Forms.TableLayoutPanel()
        Me.HostNameBox = New WelviLix.SimpleDNS.TextBoxDomain()
        Me.KindLabel = New System.Windows.Forms.Label()
        Me.KindCombo = New System.Windows.Forms.ComboBox()
        Me.AddressLabel = New System.Windows.Forms.Label()
        Me.AddressCombo = New System.Windows.Forms.ComboBox()
        Me.PortLabel = New System.Windows.Forms.Label()
        Me.PortPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.PortModeCombo = New System.Windows.Forms.ComboBox()
        Me.PortBox = New System.Windows.Forms.TextBox()
        Me.HostNameLabel = New System.Windows.Forms.Label()
        Me.SslCheck = New System.Windows.Forms.CheckBox()
        Me.BehindProxyCheck = New System.Windows.Forms.CheckBox()
        Me.SslLabel = New System.Windows.Forms.Label()
        Me.PreviewBox = New System.Windows.Forms.TextBox()
        Me.BehindProxyLabel = New System.Windows.Forms.Label()
        Me.CertificateCombo = New System.Windows.Forms.ComboBox()
        Me.PreviewLabel = New System.Windows.Forms.Label()
        Me.CertificateLabel = New System.Windows.Forms.Label()
        Me.BindCertificateButton = New System.Windows.Forms.Button()
        Me.grpDNS.SuspendLayout()
        Me.FieldsTable.SuspendLayout()
        Me.PortPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(500, 476)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(419, 476)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        '
        'grpDNS
        '
        Me.grpDNS.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grpDNS.Controls.Add(Me.FieldsTable)
        Me.grpDNS.Location = New System.Drawing.Point(12, 12)
        Me.grpDNS.Name = "grpDNS"
        Me.grpDNS.Size = New System.Drawing.Size(563, 458)
        Me.grpDNS.TabIndex = 0
        Me.grpDNS.TabStop = False
        Me.grpDNS.Text = "DNS"
        '
        'FieldsTable
        '
        Me.FieldsTable.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FieldsTable.ColumnCount = 2
        Me.FieldsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.FieldsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FieldsTable.Controls.Add(Me.HostNameBox, 1, 3)
        Me.FieldsTable.Controls.Add(Me.KindLabel, 0, 0)
        Me.FieldsTable.Controls.Add(Me.KindCombo, 1, 0)
        Me.FieldsTable.Controls.Add(Me.AddressLabel, 0, 1)
        Me.FieldsTable.Controls.Add(Me.AddressCombo, 1, 1)
        Me.FieldsTable.Controls.Add(Me.PortLabel, 0, 2)
        Me.FieldsTable.Controls.Add(Me.PortPanel, 1, 2)
        Me.FieldsTable.Controls.Add(Me.HostNameLabel, 0, 3)
        Me.FieldsTable.Controls.Add(Me.SslCheck, 1, 5)
        Me.FieldsTable.Controls.Add(Me.BehindProxyCheck, 1, 4)
        Me.FieldsTable.Controls.Add(Me.SslLabel, 0, 5)
        Me.FieldsTable.Controls.Add(Me.PreviewBox, 1, 6)
        Me.FieldsTable.Controls.Add(Me.BehindProxyLabel, 0, 4)
        Me.FieldsTable.Controls.Add(Me.CertificateCombo, 1, 7)
        Me.FieldsTable.Controls.Add(Me.PreviewLabel, 0, 6)
        Me.FieldsTable.Controls.Add(Me.CertificateLabel, 0, 7)
        Me.FieldsTable.Location = New System.Drawing.Point(6, 24)
        Me.FieldsTable.Name = "FieldsTable"
        Me.FieldsTable.RowCount = 8
        Me.FieldsTable.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FieldsTable.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FieldsTable.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FieldsTable.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FieldsTable.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FieldsTable.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FieldsTable.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FieldsTable.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FieldsTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.FieldsTable.Size = New System.Drawing.Size(551, 428)
        Me.FieldsTable.TabIndex = 2
        '
        'HostNameBox
        '
        Me.HostNameBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.HostNameBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.HostNameBox.Location = New System.Drawing.Point(123, 111)
        Me.HostNameBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.HostNameBox.MaxLength = 255
        Me.HostNameBox.Name = "HostNameBox"
        Me.HostNameBox.Size = New System.Drawing.Size(425, 20)
        Me.HostNameBox.TabIndex = 8
        '
        'KindLabel
        '
        Me.KindLabel.AutoSize = True
        Me.KindLabel.Location = New System.Drawing.Point(3, 5)
        Me.KindLabel.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.KindLabel.Name = "KindLabel"
        Me.KindLabel.Size = New System.Drawing.Size(49, 13)
        Me.KindLabel.TabIndex = 0
        Me.KindLabel.Text = "contains"
        '
        'KindCombo
        '
        Me.KindCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.KindCombo.FormattingEnabled = True
        Me.KindCombo.Items.AddRange(New Object() {"any", "A/AAAA records", "other records"})
        Me.KindCombo.Location = New System.Drawing.Point(123, 3)
        Me.KindCombo.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.KindCombo.Name = "KindCombo"
        Me.KindCombo.Size = New System.Drawing.Size(161, 21)
        Me.KindCombo.TabIndex = 1
        '
        'AddressLabel
        '
        Me.AddressLabel.AutoSize = True
        Me.AddressLabel.Location = New System.Drawing.Point(3, 42)
        Me.AddressLabel.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.AddressLabel.Name = "AddressLabel"
        Me.AddressLabel.Size = New System.Drawing.Size(89, 13)
        Me.AddressLabel.TabIndex = 2
        Me.AddressLabel.Text = "Question type:"
        '
        'AddressCombo
        '
        Me.AddressCombo.Dock = System.Windows.Forms.DockStyle.Top
        Me.AddressCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.AddressCombo.FormattingEnabled = True
        Me.AddressCombo.Location = New System.Drawing.Point(123, 40)
        Me.AddressCombo.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.AddressCombo.Name = "AddressCombo"
        Me.AddressCombo.Size = New System.Drawing.Size(425, 21)
        Me.AddressCombo.TabIndex = 3
        '
        'PortLabel
        '
        Me.PortLabel.AutoSize = True
        Me.PortLabel.Location = New System.Drawing.Point(3, 79)
        Me.PortLabel.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.PortLabel.Name = "PortLabel"
        Me.PortLabel.Size = New System.Drawing.Size(67, 13)
        Me.PortLabel.TabIndex = 4
        Me.PortLabel.Text = "Question to:"
        '
        'PortPanel
        '
        Me.PortPanel.Controls.Add(Me.PortModeCombo)
        Me.PortPanel.Controls.Add(Me.PortBox)
        Me.PortPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.PortPanel.Location = New System.Drawing.Point(120, 74)
        Me.PortPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.PortPanel.Name = "PortPanel"
        Me.PortPanel.Size = New System.Drawing.Size(431, 34)
        Me.PortPanel.TabIndex = 5
        '
        'PortModeCombo
        '
        Me.PortModeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PortModeCombo.FormattingEnabled = True
        Me.PortModeCombo.Items.AddRange(New Object() {"default port(s)", "specific:"})
        Me.PortModeCombo.Location = New System.Drawing.Point(3, 3)
        Me.PortModeCombo.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.PortModeCombo.Name = "PortModeCombo"
        Me.PortModeCombo.Size = New System.Drawing.Size(67, 21)
        Me.PortModeCombo.TabIndex = 5
        '
        'PortBox
        '
        Me.PortBox.Enabled = False
        Me.PortBox.Location = New System.Drawing.Point(76, 3)
        Me.PortBox.MaxLength = 5
        Me.PortBox.Name = "PortBox"
        Me.PortBox.Size = New System.Drawing.Size(50, 20)
        Me.PortBox.TabIndex = 6
        '
        'HostNameLabel
        '
        Me.HostNameLabel.AutoSize = True
        Me.HostNameLabel.Location = New System.Drawing.Point(3, 113)
        Me.HostNameLabel.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.HostNameLabel.Name = "HostNameLabel"
        Me.HostNameLabel.Size = New System.Drawing.Size(61, 13)
        Me.HostNameLabel.TabIndex = 7
        Me.HostNameLabel.Text = "to domain:"
        '
        'SslCheck
        '
        Me.SslCheck.AutoSize = True
        Me.SslCheck.Checked = True
        Me.SslCheck.CheckState = System.Windows.Forms.CheckState.Checked
        Me.SslCheck.Location = New System.Drawing.Point(123, 180)
        Me.SslCheck.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.SslCheck.Name = "SslCheck"
        Me.SslCheck.Size = New System.Drawing.Size(15, 14)
        Me.SslCheck.TabIndex = 12
        Me.SslCheck.UseVisualStyleBackColor = True
        '
        'BehindProxyCheck
        '
        Me.BehindProxyCheck.AutoSize = True
        Me.BehindProxyCheck.Location = New System.Drawing.Point(123, 147)
        Me.BehindProxyCheck.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.BehindProxyCheck.Name = "BehindProxyCheck"
        Me.BehindProxyCheck.Size = New System.Drawing.Size(239, 17)
        Me.BehindProxyCheck.TabIndex = 10
        Me.BehindProxyCheck.Text = "any other records/requests, but only if:  over:  UDP"
        Me.BehindProxyCheck.UseVisualStyleBackColor = True
        '
        'SslLabel
        '
        Me.SslLabel.AutoSize = True
        Me.SslLabel.Location = New System.Drawing.Point(3, 180)
        Me.SslLabel.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.SslLabel.Name = "SslLabel"
        Me.SslLabel.Size = New System.Drawing.Size(77, 13)
        Me.SslLabel.TabIndex = 11
        Me.SslLabel.Text = "Dest. address:"
        '
        'PreviewBox
        '
        Me.PreviewBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.PreviewBox.Location = New System.Drawing.Point(123, 210)
        Me.PreviewBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.PreviewBox.Name = "PreviewBox"
        Me.PreviewBox.ReadOnly = True
        Me.PreviewBox.Size = New System.Drawing.Size(425, 13)
        Me.PreviewBox.TabIndex = 14
        Me.PreviewBox.Text = "(the port the client listens on isn't looked at)"
        '
        'BehindProxyLabel
        '
        Me.BehindProxyLabel.AutoSize = True
        Me.BehindProxyLabel.Location = New System.Drawing.Point(3, 147)
        Me.BehindProxyLabel.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.BehindProxyLabel.Name = "BehindProxyLabel"
        Me.BehindProxyLabel.Size = New System.Drawing.Size(109, 13)
        Me.BehindProxyLabel.TabIndex = 9
        Me.BehindProxyLabel.Text = "Source IP address:"
        '
        'CertificateCombo
        '
        Me.CertificateCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CertificateCombo.FormattingEnabled = True
        Me.CertificateCombo.Location = New System.Drawing.Point(123, 239)
        Me.CertificateCombo.Name = "CertificateCombo"
        Me.CertificateCombo.Size = New System.Drawing.Size(425, 21)
        Me.CertificateCombo.TabIndex = 16
        '
        'PreviewLabel
        '
        Me.PreviewLabel.AutoSize = True
        Me.PreviewLabel.Location = New System.Drawing.Point(3, 212)
        Me.PreviewLabel.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.PreviewLabel.Name = "PreviewLabel"
        Me.PreviewLabel.Size = New System.Drawing.Size(63, 13)
        Me.PreviewLabel.TabIndex = 13
        Me.PreviewLabel.Text = "Using port:"
        '
        'CertificateLabel
        '
        Me.CertificateLabel.AutoSize = True
        Me.CertificateLabel.Location = New System.Drawing.Point(3, 241)
        Me.CertificateLabel.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.CertificateLabel.Name = "CertificateLabel"
        Me.CertificateLabel.Size = New System.Drawing.Size(104, 13)
        Me.CertificateLabel.TabIndex = 15
        Me.CertificateLabel.Text = "Source address list:"
        '
        'BindCertificateButton
        '
        Me.BindCertificateButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BindCertificateButton.Location = New System.Drawing.Point(12, 476)
        Me.BindCertificateButton.Name = "BindCertificateButton"
        Me.BindCertificateButton.Size = New System.Drawing.Size(129, 23)
        Me.BindCertificateButton.TabIndex = 1
        Me.BindCertificateButton.Text = "View full match (HEX)"
        Me.BindCertificateButton.UseVisualStyleBackColor = True
        '
        'ListenEndpointForm
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(587, 511)
        Me.Controls.Add(Me.BindCertificateButton)
        Me.Controls.Add(Me.grpDNS)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LabelMatchUI"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "DNS"
        Me.grpDNS.ResumeLayout(False)
        Me.FieldsTable.ResumeLayout(False)
        Me.FieldsTable.PerformLayout()
        Me.PortPanel.ResumeLayout(False)
        Me.PortPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents grpDNS As System.Windows.Forms.GroupBox
    Friend WithEvents KindCombo As System.Windows.Forms.ComboBox
    Friend WithEvents HostNameLabel As System.Windows.Forms.Label
    Friend WithEvents FieldsTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents HostNameBox As WelviLix.SimpleDNS.TextBoxDomain
    Friend WithEvents KindLabel As System.Windows.Forms.Label
    Friend WithEvents AddressLabel As System.Windows.Forms.Label
    Friend WithEvents AddressCombo As System.Windows.Forms.ComboBox
    Friend WithEvents PortLabel As System.Windows.Forms.Label
    Friend WithEvents PortPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents PortModeCombo As System.Windows.Forms.ComboBox
    Friend WithEvents PortBox As System.Windows.Forms.TextBox
    Friend WithEvents BehindProxyLabel As System.Windows.Forms.Label
    Friend WithEvents SslCheck As System.Windows.Forms.CheckBox
    Friend WithEvents BehindProxyCheck As System.Windows.Forms.CheckBox
    Friend WithEvents SslLabel As System.Windows.Forms.Label
    Friend WithEvents PreviewBox As System.Windows.Forms.TextBox
    Friend WithEvents CertificateCombo As System.Windows.Forms.ComboBox
    Friend WithEvents PreviewLabel As System.Windows.Forms.Label
    Friend WithEvents CertificateLabel As System.Windows.Forms.Label
    Friend WithEvents BindCertificateButton As System.Windows.Forms.Button
End Class
