<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public NotInheritable Class ResourceRecordPanel
    Inherits OptionsPanelBase

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents DomainBox As WelviLix.SimpleDNS.TextBoxDomain
    Friend WithEvents Ipv6Box As WelviLix.SimpleDNS.ctlIP
    Friend WithEvents Ipv4Box As WelviLix.SimpleDNS.ctlIP
    Friend WithEvents CustomRadio As System.Windows.Forms.RadioButton
    Friend WithEvents SecondRadio As System.Windows.Forms.RadioButton
    Friend WithEvents DefaultRadio As System.Windows.Forms.RadioButton
    Friend WithEvents CommentBox As System.Windows.Forms.TextBox
    Friend WithEvents DetailsPanel As System.Windows.Forms.Panel

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DetailsPanel = New System.Windows.Forms.Panel
        Me.CommentBox = New System.Windows.Forms.TextBox
        Me.Ipv4Box = New WelviLix.SimpleDNS.ctlIP
        Me.Ipv6Box = New WelviLix.SimpleDNS.ctlIP
        Me.DomainBox = New WelviLix.SimpleDNS.TextBoxDomain
        Me.CustomRadio = New System.Windows.Forms.RadioButton
        Me.SecondRadio = New System.Windows.Forms.RadioButton
        Me.DefaultRadio = New System.Windows.Forms.RadioButton
        Dim Label5 As System.Windows.Forms.Label
        Dim Label8 As System.Windows.Forms.Label
        Dim Label2 As System.Windows.Forms.Label
        Dim Label4 As System.Windows.Forms.Label
        Dim Label1 As System.Windows.Forms.Label
        Label5 = New System.Windows.Forms.Label
        Label8 = New System.Windows.Forms.Label
        Label2 = New System.Windows.Forms.Label
        Label4 = New System.Windows.Forms.Label
        Label1 = New System.Windows.Forms.Label
        Me.DetailsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label5
        '
        Label5.AutoSize = True
        Label5.Location = New System.Drawing.Point(-3, 0)
        Label5.Name = "Label5"
        Label5.Size = New System.Drawing.Size(367, 13)
        Label5.TabIndex = 0
        Label5.Text = "Local zone (or zones) that are trusted, or the DNS root, or the DNS root from pr" & _
            "oxy:"
        '
        'Label8
        '
        Label8.AutoSize = True
        Label8.Location = New System.Drawing.Point(-3, 48)
        Label8.Margin = New System.Windows.Forms.Padding(0)
        Label8.Name = "Label8"
        Label8.Size = New System.Drawing.Size(283, 13)
        Label8.TabIndex = 2
        Label8.Text = "Public Key (must have one or more ""DNSKEY"" records):"
        '
        'Label2
        '
        Label2.AutoSize = True
        Label2.Location = New System.Drawing.Point(-3, 142)
        Label2.Margin = New System.Windows.Forms.Padding(0)
        Label2.Name = "Label2"
        Label2.Size = New System.Drawing.Size(267, 13)
        Label2.TabIndex = 6
        Label2.Text = "Pre-existing local zone with public keys (DNSKEY records):"
        '
        'Label4
        '
        Label4.AutoSize = True
        Label4.Location = New System.Drawing.Point(-3, 96)
        Label4.Margin = New System.Windows.Forms.Padding(0)
        Label4.Name = "Label4"
        Label4.Size = New System.Drawing.Size(311, 13)
        Label4.TabIndex = 4
        Label4.Text = "Public Key Exchange server (must have ""DNSKEY"" records for Trust Anchor):"
        '
        'Label1
        '
        Label1.AutoSize = True
        Label1.Location = New System.Drawing.Point(-3, 0)
        Label1.Margin = New System.Windows.Forms.Padding(0)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(250, 13)
        Label1.TabIndex = 0
        Label1.Text = "Public Key Exchange server (the public DNS server):"
        '
        'DetailsPanel
        '
        Me.DetailsPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DetailsPanel.Controls.Add(Label8)
        Me.DetailsPanel.Controls.Add(Me.CommentBox)
        Me.DetailsPanel.Controls.Add(Me.Ipv4Box)
        Me.DetailsPanel.Controls.Add(Label2)
        Me.DetailsPanel.Controls.Add(Me.Ipv6Box)
        Me.DetailsPanel.Controls.Add(Label4)
        Me.DetailsPanel.Controls.Add(Me.DomainBox)
        Me.DetailsPanel.Controls.Add(Label1)
        Me.DetailsPanel.Enabled = False
        Me.DetailsPanel.Location = New System.Drawing.Point(19, 88)
        Me.DetailsPanel.Name = "spWhich"
        Me.DetailsPanel.Size = New System.Drawing.Size(363, 188)
        Me.DetailsPanel.TabIndex = 4
        '
        'CommentBox
        '
        Me.CommentBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CommentBox.Location = New System.Drawing.Point(0, 158)
        Me.CommentBox.Margin = New System.Windows.Forms.Padding(0, 3, 0, 10)
        Me.CommentBox.MaxLength = 255
        Me.CommentBox.Name = "tbLocalMine"
        Me.CommentBox.Size = New System.Drawing.Size(363, 20)
        Me.CommentBox.TabIndex = 7
        '
        'Ipv4Box
        '
        Me.Ipv4Box.AutoSize = True
        Me.Ipv4Box.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Ipv4Box.IPVersion = WelviLix.SimpleDNS.IPVersionEnum.IPv4
        Me.Ipv4Box.Location = New System.Drawing.Point(0, 16)
        Me.Ipv4Box.Margin = New System.Windows.Forms.Padding(0, 3, 0, 10)
        Me.Ipv4Box.Name = "tbIPv4"
        Me.Ipv4Box.Size = New System.Drawing.Size(174, 22)
        Me.Ipv4Box.TabIndex = 1
        '
        'Ipv6Box
        '
        Me.Ipv6Box.AutoSize = True
        Me.Ipv6Box.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Ipv6Box.IPVersion = WelviLix.SimpleDNS.IPVersionEnum.IPv6
        Me.Ipv6Box.Location = New System.Drawing.Point(0, 64)
        Me.Ipv6Box.Margin = New System.Windows.Forms.Padding(0, 3, 0, 10)
        Me.Ipv6Box.Name = "tbIPv6"
        Me.Ipv6Box.Size = New System.Drawing.Size(281, 22)
        Me.Ipv6Box.TabIndex = 3
        '
        'DomainBox
        '
        Me.DomainBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DomainBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.DomainBox.Location = New System.Drawing.Point(0, 112)
        Me.DomainBox.Margin = New System.Windows.Forms.Padding(0, 3, 0, 10)
        Me.DomainBox.MaxLength = 255
        Me.DomainBox.Name = "tbTrustAnchor"
        Me.DomainBox.Size = New System.Drawing.Size(363, 20)
        Me.DomainBox.TabIndex = 5
        '
        'CustomRadio
        '
        Me.CustomRadio.AutoSize = True
        Me.CustomRadio.Location = New System.Drawing.Point(0, 65)
        Me.CustomRadio.Name = "rbIPv6"
        Me.CustomRadio.Size = New System.Drawing.Size(215, 17)
        Me.CustomRadio.TabIndex = 3
        Me.CustomRadio.Text = "Public Key Exchange server (through IPv6):"
        Me.CustomRadio.UseVisualStyleBackColor = True
        '
        'SecondRadio
        '
        Me.SecondRadio.AutoSize = True
        Me.SecondRadio.Location = New System.Drawing.Point(0, 42)
        Me.SecondRadio.Name = "rbIPv4"
        Me.SecondRadio.Size = New System.Drawing.Size(293, 17)
        Me.SecondRadio.TabIndex = 2
        Me.SecondRadio.Text = "DNS root from public key exchange server through IPv4 (RFC 5011):"
        Me.SecondRadio.UseVisualStyleBackColor = True
        '
        'DefaultRadio
        '
        Me.DefaultRadio.AutoSize = True
        Me.DefaultRadio.Checked = True
        Me.DefaultRadio.Location = New System.Drawing.Point(0, 19)
        Me.DefaultRadio.Name = "rbNone"
        Me.DefaultRadio.Size = New System.Drawing.Size(262, 17)
        Me.DefaultRadio.TabIndex = 1
        Me.DefaultRadio.TabStop = True
        Me.DefaultRadio.Text = "None (DNSSEC validation is desabled for this protocol)"
        Me.DefaultRadio.UseVisualStyleBackColor = True
        '
        'ResourceRecordPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Label5)
        Me.Controls.Add(Me.DetailsPanel)
        Me.Controls.Add(Me.CustomRadio)
        Me.Controls.Add(Me.DefaultRadio)
        Me.Controls.Add(Me.SecondRadio)
        Me.Name = "ResourceRecordPanel"
        Me.Size = New System.Drawing.Size(385, 310)
        Me.Tag = StringTable.kn(-1842917072)
        Me.DetailsPanel.ResumeLayout(False)
        Me.DetailsPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
