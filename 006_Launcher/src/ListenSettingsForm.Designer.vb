Option Strict On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public NotInheritable Class ListenSettingsForm
    Inherits OptionsPanelBase

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim Label3 As System.Windows.Forms.Label
        Me.HeaderLabel = New System.Windows.Forms.Label()
        Me.CustomRadio = New System.Windows.Forms.RadioButton()
        Me.DefaultRadio = New System.Windows.Forms.RadioButton()
        Me.Ipv6Enable = New System.Windows.Forms.CheckBox()
        Me.Ipv4Enable = New System.Windows.Forms.CheckBox()
        Me.Ipv6Combo = New System.Windows.Forms.ComboBox()
        Me.Ipv4Combo = New System.Windows.Forms.ComboBox()
        Me.PortBox = New WelviLix.SimpleDNS.TextBoxInt()
        Me.ExtraCheck = New System.Windows.Forms.CheckBox()
        Me.NoteLabel = New System.Windows.Forms.Label()
        Label3 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label3
        '
        Label3.AutoSize = True
        Label3.Location = New System.Drawing.Point(-3, 0)
        Label3.Name = "Label3"
        Label3.Size = New System.Drawing.Size(206, 13)
        Label3.TabIndex = 0
        Label3.Text = "Default IP to use for outgoing requests:"
        '
        'HeaderLabel
        '
        Me.HeaderLabel.AutoSize = True
        Me.HeaderLabel.Location = New System.Drawing.Point(-3, 85)
        Me.HeaderLabel.Margin = New System.Windows.Forms.Padding(3, 15, 3, 3)
        Me.HeaderLabel.Name = "Label1"
        Me.HeaderLabel.Size = New System.Drawing.Size(186, 13)
        Me.HeaderLabel.TabIndex = 6
        Me.HeaderLabel.Text = "Transmission protocols for diag tools:"
        '
        'CustomRadio
        '
        Me.CustomRadio.AutoSize = True
        Me.CustomRadio.Location = New System.Drawing.Point(0, 132)
        Me.CustomRadio.Name = "RadioIPv41"
        Me.CustomRadio.Size = New System.Drawing.Size(140, 17)
        Me.CustomRadio.TabIndex = 9
        Me.CustomRadio.Text = "Custom &TCP port number:"
        Me.CustomRadio.UseVisualStyleBackColor = True
        '
        'DefaultRadio
        '
        Me.DefaultRadio.AutoSize = True
        Me.DefaultRadio.Checked = True
        Me.DefaultRadio.Location = New System.Drawing.Point(0, 104)
        Me.DefaultRadio.Name = "RadioIPv61"
        Me.DefaultRadio.Size = New System.Drawing.Size(330, 17)
        Me.DefaultRadio.TabIndex = 7
        Me.DefaultRadio.TabStop = True
        Me.DefaultRadio.Text = "&DNS-over-HTTPS (recommended, secure with SDNS servers including SimpleDNS)"
        Me.DefaultRadio.UseVisualStyleBackColor = True
        '
        'Ipv6Enable
        '
        Me.Ipv6Enable.AutoSize = True
        Me.Ipv6Enable.Location = New System.Drawing.Point(0, 48)
        Me.Ipv6Enable.Margin = New System.Windows.Forms.Padding(3, 3, 15, 3)
        Me.Ipv6Enable.Name = "cbPrefIPv6"
        Me.Ipv6Enable.Size = New System.Drawing.Size(80, 17)
        Me.Ipv6Enable.TabIndex = 3
        Me.Ipv6Enable.Text = "I&Pv6 only:"
        Me.Ipv6Enable.UseVisualStyleBackColor = True
        '
        'Ipv4Enable
        '
        Me.Ipv4Enable.AutoSize = True
        Me.Ipv4Enable.Checked = True
        Me.Ipv4Enable.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Ipv4Enable.Location = New System.Drawing.Point(0, 21)
        Me.Ipv4Enable.Name = "cbPrefIPv4"
        Me.Ipv4Enable.Size = New System.Drawing.Size(80, 17)
        Me.Ipv4Enable.TabIndex = 1
        Me.Ipv4Enable.Text = "&IPv4 only:"
        Me.Ipv4Enable.UseVisualStyleBackColor = True
        '
        'Ipv6Combo
        '
        Me.Ipv6Combo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Ipv6Combo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Ipv6Combo.Enabled = False
        Me.Ipv6Combo.FormattingEnabled = True
        Me.Ipv6Combo.Location = New System.Drawing.Point(86, 46)
        Me.Ipv6Combo.Name = "ComboIPv61"
        Me.Ipv6Combo.Size = New System.Drawing.Size(296, 21)
        Me.Ipv6Combo.TabIndex = 4
        '
        'Ipv4Combo
        '
        Me.Ipv4Combo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Ipv4Combo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Ipv4Combo.Enabled = False
        Me.Ipv4Combo.FormattingEnabled = True
        Me.Ipv4Combo.Location = New System.Drawing.Point(86, 19)
        Me.Ipv4Combo.Name = "ComboIPv41"
        Me.Ipv4Combo.Size = New System.Drawing.Size(296, 21)
        Me.Ipv4Combo.TabIndex = 2
        '
        'PortBox
        '
        Me.PortBox.Enabled = False
        Me.PortBox.Location = New System.Drawing.Point(146, 131)
        Me.PortBox.MaxLength = 5
        Me.PortBox.Minimum = 1
        Me.PortBox.Name = "NumericUpDown11"
        Me.PortBox.Size = New System.Drawing.Size(50, 20)
        Me.PortBox.TabIndex = 10
        Me.PortBox.Text = "53"
        Me.PortBox.Value = 35053
        '
        'ExtraCheck
        '
        Me.ExtraCheck.AutoSize = True
        Me.ExtraCheck.Location = New System.Drawing.Point(0, 171)
        Me.ExtraCheck.Name = "rbHTTPS"
        Me.ExtraCheck.Size = New System.Drawing.Size(154, 17)
        Me.ExtraCheck.TabIndex = 11
        Me.ExtraCheck.Text = "Use DNS-over-HTTPS for:"
        Me.ExtraCheck.UseVisualStyleBackColor = True
        '
        'NoteLabel
        '
        Me.NoteLabel.AutoSize = True
        Me.NoteLabel.Location = New System.Drawing.Point(-3, 193)
        Me.NoteLabel.Name = "cbLocalBinding"
        Me.NoteLabel.Size = New System.Drawing.Size(358, 13)
        Me.NoteLabel.TabIndex = 12
        Me.NoteLabel.Text = "Perform local binding of requests to an IP address listed in Network Connections"
        '
        'ListenSettingsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.NoteLabel)
        Me.Controls.Add(Me.ExtraCheck)
        Me.Controls.Add(Me.HeaderLabel)
        Me.Controls.Add(Me.CustomRadio)
        Me.Controls.Add(Label3)
        Me.Controls.Add(Me.DefaultRadio)
        Me.Controls.Add(Me.PortBox)
        Me.Controls.Add(Me.Ipv6Enable)
        Me.Controls.Add(Me.Ipv4Combo)
        Me.Controls.Add(Me.Ipv4Enable)
        Me.Controls.Add(Me.Ipv6Combo)
        Me.Name = "DiagTools"
        Me.Tag = StringTable.kn(-1842919242)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Ipv6Enable As System.Windows.Forms.CheckBox
    Friend WithEvents Ipv4Enable As System.Windows.Forms.CheckBox
    Friend WithEvents Ipv6Combo As System.Windows.Forms.ComboBox
    Friend WithEvents Ipv4Combo As System.Windows.Forms.ComboBox
    Friend WithEvents PortBox As WelviLix.SimpleDNS.TextBoxInt
    Friend WithEvents CustomRadio As System.Windows.Forms.RadioButton
    Friend WithEvents DefaultRadio As System.Windows.Forms.RadioButton
    Friend WithEvents HeaderLabel As System.Windows.Forms.Label
    Friend WithEvents ExtraCheck As System.Windows.Forms.CheckBox
    Friend WithEvents NoteLabel As System.Windows.Forms.Label
End Class
