<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DnsRecordPage
    Inherits OptionsPanelBase

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.RadioSpecific = New System.Windows.Forms.RadioButton
        Me.LinkHelp = New System.Windows.Forms.LinkLabel
        Me.PanelCustom = New System.Windows.Forms.Panel
        Me.LabelIPv6Caption = New System.Windows.Forms.Label
        Me.TextBoxValue = New System.Windows.Forms.TextBox
        Me.IPv4Box = New WelviLix.SimpleDNS.ctlIP
        Me.LabelTextCaption = New System.Windows.Forms.Label
        Me.IPv6Box = New WelviLix.SimpleDNS.ctlIP
        Me.LabelDomainCaption = New System.Windows.Forms.Label
        Me.DomainBox = New WelviLix.SimpleDNS.TextBoxDomain
        Me.LabelDescription = New System.Windows.Forms.Label
        Me.RadioCustom = New System.Windows.Forms.RadioButton
        Me.RadioDefault = New System.Windows.Forms.RadioButton
        Me.RadioNone = New System.Windows.Forms.RadioButton
        Me.PanelCustom.SuspendLayout()
        Me.SuspendLayout()
        '
        'RadioSpecific
        '
        Me.RadioSpecific.AutoSize = True
        Me.RadioSpecific.Location = New System.Drawing.Point(3, 43)
        Me.RadioSpecific.Name = "rdoehNone"
        Me.RadioSpecific.Size = New System.Drawing.Size(166, 17)
        Me.RadioSpecific.TabIndex = 2
        Me.RadioSpecific.Text = "Don't use an EDNS0 Option"
        Me.RadioSpecific.UseVisualStyleBackColor = True
        '
        'LinkHelp
        '
        Me.LinkHelp.AutoSize = True
        Me.LinkHelp.LinkArea = New System.Windows.Forms.LinkArea(15, 17)
        Me.LinkHelp.Location = New System.Drawing.Point(3, 0)
        Me.LinkHelp.Name = "LinkLabel1"
        Me.LinkHelp.Size = New System.Drawing.Size(186, 17)
        Me.LinkHelp.TabIndex = 0
        Me.LinkHelp.TabStop = True
        Me.LinkHelp.Text = "Use an EDNS0 Option (RFC 2671)"
        Me.LinkHelp.UseCompatibleTextRendering = True
        '
        'PanelCustom
        '
        Me.PanelCustom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelCustom.Controls.Add(Me.LabelIPv6Caption)
        Me.PanelCustom.Controls.Add(Me.TextBoxValue)
        Me.PanelCustom.Controls.Add(Me.IPv4Box)
        Me.PanelCustom.Controls.Add(Me.LabelTextCaption)
        Me.PanelCustom.Controls.Add(Me.IPv6Box)
        Me.PanelCustom.Controls.Add(Me.LabelDomainCaption)
        Me.PanelCustom.Controls.Add(Me.DomainBox)
        Me.PanelCustom.Controls.Add(Me.LabelDescription)
        Me.PanelCustom.Enabled = False
        Me.PanelCustom.Location = New System.Drawing.Point(22, 112)
        Me.PanelCustom.Name = "pnl2"
        Me.PanelCustom.Size = New System.Drawing.Size(360, 184)
        Me.PanelCustom.TabIndex = 5
        '
        'LabelIPv6Caption
        '
        Me.LabelIPv6Caption.AutoSize = True
        Me.LabelIPv6Caption.Location = New System.Drawing.Point(-3, 48)
        Me.LabelIPv6Caption.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelIPv6Caption.Name = "Label3"
        Me.LabelIPv6Caption.Size = New System.Drawing.Size(283, 13)
        Me.LabelIPv6Caption.TabIndex = 2
        Me.LabelIPv6Caption.Text = "Default IPv4 Address"
        '
        'TextBoxValue
        '
        Me.TextBoxValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxValue.Location = New System.Drawing.Point(0, 158)
        Me.TextBoxValue.Margin = New System.Windows.Forms.Padding(0, 3, 0, 10)
        Me.TextBoxValue.MaxLength = 255
        Me.TextBoxValue.Name = "TextBox2"
        Me.TextBoxValue.Size = New System.Drawing.Size(360, 20)
        Me.TextBoxValue.TabIndex = 7
        '
        'IPv4Box
        '
        Me.IPv4Box.AutoSize = True
        Me.IPv4Box.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.IPv4Box.IPVersion = WelviLix.SimpleDNS.IPVersionEnum.IPv4
        Me.IPv4Box.Location = New System.Drawing.Point(0, 16)
        Me.IPv4Box.Margin = New System.Windows.Forms.Padding(0, 3, 0, 10)
        Me.IPv4Box.Name = "ctlIP1"
        Me.IPv4Box.Size = New System.Drawing.Size(174, 22)
        Me.IPv4Box.TabIndex = 1
        '
        'LabelTextCaption
        '
        Me.LabelTextCaption.AutoSize = True
        Me.LabelTextCaption.Location = New System.Drawing.Point(-3, 142)
        Me.LabelTextCaption.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelTextCaption.Name = "Label1"
        Me.LabelTextCaption.Size = New System.Drawing.Size(267, 13)
        Me.LabelTextCaption.TabIndex = 6
        Me.LabelTextCaption.Text = "Arbitrary data (text or hex)"
        '
        'IPv6Box
        '
        Me.IPv6Box.AutoSize = True
        Me.IPv6Box.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.IPv6Box.IPVersion = WelviLix.SimpleDNS.IPVersionEnum.IPv6
        Me.IPv6Box.Location = New System.Drawing.Point(0, 64)
        Me.IPv6Box.Margin = New System.Windows.Forms.Padding(0, 3, 0, 10)
        Me.IPv6Box.Name = "ctlIP2"
        Me.IPv6Box.Size = New System.Drawing.Size(281, 22)
        Me.IPv6Box.TabIndex = 3
        '
        'LabelDomainCaption
        '
        Me.LabelDomainCaption.AutoSize = True
        Me.LabelDomainCaption.Location = New System.Drawing.Point(-3, 96)
        Me.LabelDomainCaption.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelDomainCaption.Name = "Label2"
        Me.LabelDomainCaption.Size = New System.Drawing.Size(311, 13)
        Me.LabelDomainCaption.TabIndex = 4
        Me.LabelDomainCaption.Text = "Default IPv6 Address"
        '
        'DomainBox
        '
        Me.DomainBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DomainBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.DomainBox.Location = New System.Drawing.Point(0, 112)
        Me.DomainBox.Margin = New System.Windows.Forms.Padding(0, 3, 0, 10)
        Me.DomainBox.MaxLength = 255
        Me.DomainBox.Name = "TextBoxDomain1"
        Me.DomainBox.Size = New System.Drawing.Size(360, 20)
        Me.DomainBox.TabIndex = 5
        '
        'LabelDescription
        '
        Me.LabelDescription.AutoSize = True
        Me.LabelDescription.Location = New System.Drawing.Point(-3, 0)
        Me.LabelDescription.Margin = New System.Windows.Forms.Padding(0)
        Me.LabelDescription.Name = "Label4"
        Me.LabelDescription.Size = New System.Drawing.Size(250, 13)
        Me.LabelDescription.TabIndex = 0
        Me.LabelDescription.Text = "EDNS0 Option Code (65535 = experimental):"
        '
        'RadioCustom
        '
        Me.RadioCustom.AutoSize = True
        Me.RadioCustom.Location = New System.Drawing.Point(3, 89)
        Me.RadioCustom.Name = "rdoEDNS2"
        Me.RadioCustom.Size = New System.Drawing.Size(215, 17)
        Me.RadioCustom.TabIndex = 4
        Me.RadioCustom.Text = "Use an EDNS0 extension (lookup only)"
        Me.RadioCustom.UseVisualStyleBackColor = True
        '
        'RadioDefault
        '
        Me.RadioDefault.AutoSize = True
        Me.RadioDefault.Checked = True
        Me.RadioDefault.Location = New System.Drawing.Point(3, 20)
        Me.RadioDefault.Name = "rdoEDNS1"
        Me.RadioDefault.Size = New System.Drawing.Size(262, 17)
        Me.RadioDefault.TabIndex = 1
        Me.RadioDefault.TabStop = True
        Me.RadioDefault.Text = "Use an equivalent EDNS0 extension (recommended)"
        Me.RadioDefault.UseVisualStyleBackColor = True
        '
        'RadioNone
        '
        Me.RadioNone.AutoSize = True
        Me.RadioNone.Location = New System.Drawing.Point(3, 66)
        Me.RadioNone.Name = "rdoDO"
        Me.RadioNone.Size = New System.Drawing.Size(269, 17)
        Me.RadioNone.TabIndex = 3
        Me.RadioNone.Text = "DO - Request that DNSSEC RRs be returned (RFC 3225)"
        Me.RadioNone.UseVisualStyleBackColor = True
        '
        'DnsRecordPage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.RadioSpecific)
        Me.Controls.Add(Me.LinkHelp)
        Me.Controls.Add(Me.PanelCustom)
        Me.Controls.Add(Me.RadioNone)
        Me.Controls.Add(Me.RadioCustom)
        Me.Controls.Add(Me.RadioDefault)
        Me.Name = "ctlRootHints"
        Me.Size = New System.Drawing.Size(385, 310)
        Me.Tag = StringTable.GetString(-1842926852)
        Me.PanelCustom.ResumeLayout(False)
        Me.PanelCustom.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelIPv6Caption As System.Windows.Forms.Label
    Friend WithEvents LabelDescription As System.Windows.Forms.Label
    Friend WithEvents DomainBox As WelviLix.SimpleDNS.TextBoxDomain
    Friend WithEvents IPv6Box As WelviLix.SimpleDNS.ctlIP
    Friend WithEvents IPv4Box As WelviLix.SimpleDNS.ctlIP
    Friend WithEvents RadioCustom As System.Windows.Forms.RadioButton
    Friend WithEvents RadioDefault As System.Windows.Forms.RadioButton
    Friend WithEvents RadioNone As System.Windows.Forms.RadioButton
    Friend WithEvents TextBoxValue As System.Windows.Forms.TextBox
    Friend WithEvents LabelTextCaption As System.Windows.Forms.Label
    Friend WithEvents LabelDomainCaption As System.Windows.Forms.Label
    Friend WithEvents PanelCustom As System.Windows.Forms.Panel
    Friend WithEvents LinkHelp As System.Windows.Forms.LinkLabel
    Friend WithEvents RadioSpecific As System.Windows.Forms.RadioButton

End Class
