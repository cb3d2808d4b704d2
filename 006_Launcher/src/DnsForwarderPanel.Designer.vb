<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DnsForwarderPanel
    Inherits OptionsPanelBase

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Ipv6Input As WelviLix.SimpleDNS.ctlIP
    Friend WithEvents Ipv4Input As WelviLix.SimpleDNS.ctlIP
    Friend WithEvents EnableCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents DetailsPanel As System.Windows.Forms.Panel
    Friend WithEvents HintLabel As System.Windows.Forms.Label
    Friend WithEvents Ipv6Label As System.Windows.Forms.Label
    Friend WithEvents Ipv4Label As System.Windows.Forms.Label
    Friend WithEvents DomainTextBox As System.Windows.Forms.TextBox
    Friend WithEvents HeaderLabel As System.Windows.Forms.Label
    Friend WithEvents AdvancedButton As System.Windows.Forms.Button

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Control Designer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DetailsPanel = New System.Windows.Forms.Panel()
        Me.AdvancedButton = New System.Windows.Forms.Button()
        Me.HeaderLabel = New System.Windows.Forms.Label()
        Me.Ipv4Input = New WelviLix.SimpleDNS.ctlIP()
        Me.HintLabel = New System.Windows.Forms.Label()
        Me.Ipv6Label = New System.Windows.Forms.Label()
        Me.Ipv4Label = New System.Windows.Forms.Label()
        Me.Ipv6Input = New WelviLix.SimpleDNS.ctlIP()
        Me.DomainTextBox = New System.Windows.Forms.TextBox()
        Me.EnableCheckBox = New System.Windows.Forms.CheckBox()
        Me.DetailsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'DetailsPanel
        '
        Me.DetailsPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DetailsPanel.Controls.Add(Me.AdvancedButton)
        Me.DetailsPanel.Controls.Add(Me.HeaderLabel)
        Me.DetailsPanel.Controls.Add(Me.Ipv4Input)
        Me.DetailsPanel.Controls.Add(Me.HintLabel)
        Me.DetailsPanel.Controls.Add(Me.Ipv6Label)
        Me.DetailsPanel.Controls.Add(Me.Ipv4Label)
        Me.DetailsPanel.Controls.Add(Me.Ipv6Input)
        Me.DetailsPanel.Controls.Add(Me.DomainTextBox)
        Me.DetailsPanel.Enabled = False
        Me.DetailsPanel.Location = New System.Drawing.Point(18, 23)
        Me.DetailsPanel.Name = StringTable.kn(-1842929758)
        Me.DetailsPanel.Size = New System.Drawing.Size(364, 243)
        Me.DetailsPanel.TabIndex = 1
        '
        'AdvancedButton
        '
        Me.AdvancedButton.Location = New System.Drawing.Point(0, 207)
        Me.AdvancedButton.Name = StringTable.kn(-1842920100)
        Me.AdvancedButton.Size = New System.Drawing.Size(105, 23)
        Me.AdvancedButton.TabIndex = 9
        Me.AdvancedButton.Text = StringTable.kn(-1842920116)
        Me.AdvancedButton.UseVisualStyleBackColor = True
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HeaderLabel.Location = New System.Drawing.Point(-3, 0)
        Me.HeaderLabel.Name = StringTable.kn(-1842929769)
        Me.HeaderLabel.Size = New System.Drawing.Size(367, 46)
        Me.HeaderLabel.TabIndex = 0
        Me.HeaderLabel.Text = StringTable.kn(-1842920264)
        '
        'Ipv4Input
        '
        Me.Ipv4Input.AutoSize = True
        Me.Ipv4Input.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Ipv4Input.IPVersion = WelviLix.SimpleDNS.IPVersionEnum.IPv4
        Me.Ipv4Input.Location = New System.Drawing.Point(0, 68)
        Me.Ipv4Input.Margin = New System.Windows.Forms.Padding(3, 3, 3, 10)
        Me.Ipv4Input.Name = StringTable.kn(-1842927118)
        Me.Ipv4Input.Size = New System.Drawing.Size(174, 22)
        Me.Ipv4Input.TabIndex = 2
        '
        'HintLabel
        '
        Me.HintLabel.AutoSize = True
        Me.HintLabel.Location = New System.Drawing.Point(-3, 148)
        Me.HintLabel.Name = StringTable.kn(-1842929700)
        Me.HintLabel.Size = New System.Drawing.Size(267, 13)
        Me.HintLabel.TabIndex = 5
        Me.HintLabel.Text = StringTable.kn(-1842927139)
        '
        'Ipv6Label
        '
        Me.Ipv6Label.AutoSize = True
        Me.Ipv6Label.Location = New System.Drawing.Point(-3, 100)
        Me.Ipv6Label.Name = StringTable.kn(-1842931599)
        Me.Ipv6Label.Size = New System.Drawing.Size(170, 13)
        Me.Ipv6Label.TabIndex = 3
        Me.Ipv6Label.Text = StringTable.kn(-1842920327)
        '
        'Ipv4Label
        '
        Me.Ipv4Label.AutoSize = True
        Me.Ipv4Label.Location = New System.Drawing.Point(-3, 52)
        Me.Ipv4Label.Name = StringTable.kn(-1842937199)
        Me.Ipv4Label.Size = New System.Drawing.Size(149, 13)
        Me.Ipv4Label.TabIndex = 1
        Me.Ipv4Label.Text = StringTable.kn(-1842920367)
        '
        'Ipv6Input
        '
        Me.Ipv6Input.AutoSize = True
        Me.Ipv6Input.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Ipv6Input.IPVersion = WelviLix.SimpleDNS.IPVersionEnum.IPv6
        Me.Ipv6Input.Location = New System.Drawing.Point(0, 116)
        Me.Ipv6Input.Margin = New System.Windows.Forms.Padding(3, 3, 3, 10)
        Me.Ipv6Input.Name = StringTable.kn(-1842927330)
        Me.Ipv6Input.Size = New System.Drawing.Size(281, 22)
        Me.Ipv6Input.TabIndex = 4
        '
        'DomainTextBox
        '
        Me.DomainTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DomainTextBox.Location = New System.Drawing.Point(0, 164)
        Me.DomainTextBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 20)
        Me.DomainTextBox.MaxLength = 255
        Me.DomainTextBox.Name = StringTable.kn(-1842927231)
        Me.DomainTextBox.Size = New System.Drawing.Size(364, 20)
        Me.DomainTextBox.TabIndex = 6
        '
        'EnableCheckBox
        '
        Me.EnableCheckBox.AutoSize = True
        Me.EnableCheckBox.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.EnableCheckBox.Location = New System.Drawing.Point(0, 0)
        Me.EnableCheckBox.Name = StringTable.kn(-1842932808)
        Me.EnableCheckBox.Size = New System.Drawing.Size(254, 17)
        Me.EnableCheckBox.TabIndex = 0
        Me.EnableCheckBox.Text = StringTable.kn(-1842918486)
        Me.EnableCheckBox.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.EnableCheckBox.UseVisualStyleBackColor = True
        '
        'DnsForwarderPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.DetailsPanel)
        Me.Controls.Add(Me.EnableCheckBox)
        Me.Name = StringTable.kn(-1842918412)
        Me.Size = New System.Drawing.Size(385, 310)
        Me.Tag = StringTable.kn(-1842918429)
        Me.DetailsPanel.ResumeLayout(False)
        Me.DetailsPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
