<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DnsUpstreamSettingsControl
    Inherits OptionsPanelBase

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ContentPanel = New System.Windows.Forms.Panel
        Me.TestButton = New System.Windows.Forms.Button
        Me.OptionCheckBox = New System.Windows.Forms.CheckBox
        Me.NoteLabel = New System.Windows.Forms.Label
        Me.HintLabel = New System.Windows.Forms.Label
        Me.BootstrapIpsBox = New System.Windows.Forms.TextBox
        Me.BootstrapIpsLabel = New System.Windows.Forms.Label
        Me.BootstrapIpsCheckBox = New System.Windows.Forms.CheckBox
        Me.CredentialsCheckBox = New System.Windows.Forms.CheckBox
        Me.UserNameBox = New System.Windows.Forms.TextBox
        Me.UserNameLabel = New System.Windows.Forms.Label
        Me.AuthModeBox = New System.Windows.Forms.ComboBox
        Me.AuthModeLabel = New System.Windows.Forms.Label
        Me.ServerBox = New System.Windows.Forms.TextBox
        Me.ServerLabel = New System.Windows.Forms.Label
        Me.PasswordBox = New System.Windows.Forms.TextBox
        Me.PasswordLabel = New System.Windows.Forms.Label
        Me.EnableCheckBox = New System.Windows.Forms.CheckBox
        Me.ContentPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContentPanel
        '
        Me.ContentPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ContentPanel.Controls.Add(Me.PasswordBox)
        Me.ContentPanel.Controls.Add(Me.TestButton)
        Me.ContentPanel.Controls.Add(Me.OptionCheckBox)
        Me.ContentPanel.Controls.Add(Me.NoteLabel)
        Me.ContentPanel.Controls.Add(Me.HintLabel)
        Me.ContentPanel.Controls.Add(Me.BootstrapIpsBox)
        Me.ContentPanel.Controls.Add(Me.BootstrapIpsLabel)
        Me.ContentPanel.Controls.Add(Me.BootstrapIpsCheckBox)
        Me.ContentPanel.Controls.Add(Me.CredentialsCheckBox)
        Me.ContentPanel.Controls.Add(Me.UserNameBox)
        Me.ContentPanel.Controls.Add(Me.UserNameLabel)
        Me.ContentPanel.Controls.Add(Me.AuthModeBox)
        Me.ContentPanel.Controls.Add(Me.AuthModeLabel)
        Me.ContentPanel.Controls.Add(Me.ServerBox)
        Me.ContentPanel.Controls.Add(Me.ServerLabel)
        Me.ContentPanel.Controls.Add(Me.PasswordLabel)
        Me.ContentPanel.Enabled = False
        Me.ContentPanel.Location = New System.Drawing.Point(19, 24)
        Me.ContentPanel.Name = "UsePanel1"
        Me.ContentPanel.Size = New System.Drawing.Size(372, 328)
        Me.ContentPanel.TabIndex = 9
        '
        'TestButton
        '
        Me.TestButton.Enabled = False
        Me.TestButton.Location = New System.Drawing.Point(78, 26)
        Me.TestButton.Margin = New System.Windows.Forms.Padding(3, 3, 3, 15)
        Me.TestButton.Name = "UseValidate"
        Me.TestButton.Size = New System.Drawing.Size(129, 23)
        Me.TestButton.TabIndex = 2
        Me.TestButton.Text = "Valid&ate / Details"
        Me.TestButton.UseVisualStyleBackColor = True
        '
        'OptionCheckBox
        '
        Me.OptionCheckBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OptionCheckBox.AutoSize = True
        Me.OptionCheckBox.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.OptionCheckBox.Location = New System.Drawing.Point(0, 256)
        Me.OptionCheckBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.OptionCheckBox.Name = "UseThisServer"
        Me.OptionCheckBox.Size = New System.Drawing.Size(283, 30)
        Me.OptionCheckBox.TabIndex = 15
        Me.OptionCheckBox.Text = "When using this profile, this will be added as an IP address that is always used" & _
            " for this server"
        Me.OptionCheckBox.UseVisualStyleBackColor = True
        '
        'NoteLabel
        '
        Me.NoteLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NoteLabel.Location = New System.Drawing.Point(-3, 299)
        Me.NoteLabel.Name = "Label1"
        Me.NoteLabel.Size = New System.Drawing.Size(375, 30)
        Me.NoteLabel.TabIndex = 16
        Me.NoteLabel.Text = "The FQDN will be used instead of a name with this profile. Enter multiple addresse" & _
            "s separated by commas."
        '
        'HintLabel
        '
        Me.HintLabel.AutoSize = True
        Me.HintLabel.Location = New System.Drawing.Point(78, 227)
        Me.HintLabel.Margin = New System.Windows.Forms.Padding(3, 0, 3, 13)
        Me.HintLabel.Name = "Label2"
        Me.HintLabel.Size = New System.Drawing.Size(242, 13)
        Me.HintLabel.TabIndex = 14
        Me.HintLabel.Text = "overriding the transient and resolve settings of an rule."
        '
        'BootstrapIpsBox
        '
        Me.BootstrapIpsBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BootstrapIpsBox.Enabled = False
        Me.BootstrapIpsBox.Location = New System.Drawing.Point(78, 206)
        Me.BootstrapIpsBox.Name = "Comment"
        Me.BootstrapIpsBox.Size = New System.Drawing.Size(294, 20)
        Me.BootstrapIpsBox.TabIndex = 13
        '
        'BootstrapIpsLabel
        '
        Me.BootstrapIpsLabel.AutoSize = True
        Me.BootstrapIpsLabel.Location = New System.Drawing.Point(33, 209)
        Me.BootstrapIpsLabel.Name = "Label3"
        Me.BootstrapIpsLabel.Size = New System.Drawing.Size(42, 13)
        Me.BootstrapIpsLabel.TabIndex = 12
        Me.BootstrapIpsLabel.Text = "&Comment"
        '
        'BootstrapIpsCheckBox
        '
        Me.BootstrapIpsCheckBox.AutoSize = True
        Me.BootstrapIpsCheckBox.Location = New System.Drawing.Point(0, 183)
        Me.BootstrapIpsCheckBox.Name = "ReqFQDN"
        Me.BootstrapIpsCheckBox.Size = New System.Drawing.Size(245, 17)
        Me.BootstrapIpsCheckBox.TabIndex = 11
        Me.BootstrapIpsCheckBox.Text = "Use an &alias of this server instead of a name"
        Me.BootstrapIpsCheckBox.UseVisualStyleBackColor = True
        '
        'CredentialsCheckBox
        '
        Me.CredentialsCheckBox.AutoSize = True
        Me.CredentialsCheckBox.Location = New System.Drawing.Point(78, 96)
        Me.CredentialsCheckBox.Name = "CacheResults"
        Me.CredentialsCheckBox.Size = New System.Drawing.Size(135, 17)
        Me.CredentialsCheckBox.TabIndex = 5
        Me.CredentialsCheckBox.Text = "Cache &resolve result"
        Me.CredentialsCheckBox.UseVisualStyleBackColor = True
        '
        'UserNameBox
        '
        Me.UserNameBox.Enabled = False
        Me.UserNameBox.Location = New System.Drawing.Point(137, 119)
        Me.UserNameBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 5)
        Me.UserNameBox.Name = "FQDN"
        Me.UserNameBox.Size = New System.Drawing.Size(125, 20)
        Me.UserNameBox.TabIndex = 7
        '
        'UserNameLabel
        '
        Me.UserNameLabel.AutoSize = True
        Me.UserNameLabel.Location = New System.Drawing.Point(75, 122)
        Me.UserNameLabel.Name = "Label4"
        Me.UserNameLabel.Size = New System.Drawing.Size(46, 13)
        Me.UserNameLabel.TabIndex = 6
        Me.UserNameLabel.Text = "&FQDN:"
        '
        'AuthModeBox
        '
        Me.AuthModeBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.AuthModeBox.FormattingEnabled = True
        Me.AuthModeBox.Items.AddRange(New Object() {"None - use itself", "URL returns IP as clear text", "Use Dynamic DNS (DynDNS.org compatible)", "Transient"})
        Me.AuthModeBox.Location = New System.Drawing.Point(78, 67)
        Me.AuthModeBox.Margin = New System.Windows.Forms.Padding(0, 3, 3, 5)
        Me.AuthModeBox.Name = "UseStatic"
        Me.AuthModeBox.Size = New System.Drawing.Size(184, 21)
        Me.AuthModeBox.TabIndex = 4
        '
        'AuthModeLabel
        '
        Me.AuthModeLabel.AutoSize = True
        Me.AuthModeLabel.Location = New System.Drawing.Point(-3, 70)
        Me.AuthModeLabel.Name = "Label5"
        Me.AuthModeLabel.Size = New System.Drawing.Size(78, 13)
        Me.AuthModeLabel.TabIndex = 3
        Me.AuthModeLabel.Text = "S&tatic IP though"
        '
        'ServerBox
        '
        Me.ServerBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ServerBox.Location = New System.Drawing.Point(78, 0)
        Me.ServerBox.Name = "UseUsername"
        Me.ServerBox.Size = New System.Drawing.Size(294, 20)
        Me.ServerBox.TabIndex = 1
        '
        'ServerLabel
        '
        Me.ServerLabel.AutoSize = True
        Me.ServerLabel.Location = New System.Drawing.Point(-3, 3)
        Me.ServerLabel.Name = "Label6"
        Me.ServerLabel.Size = New System.Drawing.Size(60, 13)
        Me.ServerLabel.TabIndex = 0
        Me.ServerLabel.Text = "&Username:"
        '
        'PasswordBox
        '
        Me.PasswordBox.Enabled = False
        Me.PasswordBox.Location = New System.Drawing.Point(137, 147)
        Me.PasswordBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.PasswordBox.Name = "UsePassword"
        Me.PasswordBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswordBox.Size = New System.Drawing.Size(125, 20)
        Me.PasswordBox.TabIndex = 10
        Me.PasswordBox.UseSystemPasswordChar = True
        '
        'PasswordLabel
        '
        Me.PasswordLabel.AutoSize = True
        Me.PasswordLabel.Location = New System.Drawing.Point(75, 150)
        Me.PasswordLabel.Name = "Label7"
        Me.PasswordLabel.Size = New System.Drawing.Size(56, 13)
        Me.PasswordLabel.TabIndex = 8
        Me.PasswordLabel.Text = "Pa&ssword:"
        '
        'EnableCheckBox
        '
        Me.EnableCheckBox.AutoSize = True
        Me.EnableCheckBox.Location = New System.Drawing.Point(0, 0)
        Me.EnableCheckBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 10)
        Me.EnableCheckBox.Name = "UseStaticIP"
        Me.EnableCheckBox.Size = New System.Drawing.Size(114, 17)
        Me.EnableCheckBox.TabIndex = 0
        Me.EnableCheckBox.Text = "Use &static IP serv."
        Me.EnableCheckBox.UseVisualStyleBackColor = True
        '
        'DnsUpstreamSettingsControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.ContentPanel)
        Me.Controls.Add(Me.EnableCheckBox)
        Me.Name = "UseThisServerProfileUserControl"
        Me.Size = New System.Drawing.Size(391, 354)
        Me.Tag = StringTable.kn(-1842927741)
        Me.ContentPanel.ResumeLayout(False)
        Me.ContentPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents EnableCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents PasswordBox As System.Windows.Forms.TextBox
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents ContentPanel As System.Windows.Forms.Panel
    Friend WithEvents UserNameBox As System.Windows.Forms.TextBox
    Friend WithEvents UserNameLabel As System.Windows.Forms.Label
    Friend WithEvents AuthModeBox As System.Windows.Forms.ComboBox
    Friend WithEvents AuthModeLabel As System.Windows.Forms.Label
    Friend WithEvents ServerBox As System.Windows.Forms.TextBox
    Friend WithEvents ServerLabel As System.Windows.Forms.Label
    Friend WithEvents CredentialsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents HintLabel As System.Windows.Forms.Label
    Friend WithEvents BootstrapIpsBox As System.Windows.Forms.TextBox
    Friend WithEvents BootstrapIpsLabel As System.Windows.Forms.Label
    Friend WithEvents BootstrapIpsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents NoteLabel As System.Windows.Forms.Label
    Friend WithEvents OptionCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents TestButton As System.Windows.Forms.Button

End Class
