<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ServerSettingsPanel
    Inherits OptionsPanelBase

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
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
        Me.OptionsPanel = New System.Windows.Forms.Panel
        Me.PortSuffixLabel = New System.Windows.Forms.Label
        Me.ServerLabel = New System.Windows.Forms.Label
        Me.ServerList = New System.Windows.Forms.ComboBox
        Me.PortLabel = New System.Windows.Forms.Label
        Me.PasswordBox = New System.Windows.Forms.TextBox
        Me.PortBox = New WelviLix.SimpleDNS.TextBoxInt
        Me.PasswordLabel = New System.Windows.Forms.Label
        Me.EnableCheckBox = New System.Windows.Forms.CheckBox
        Me.OptionsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'OptionsPanel
        '
        Me.OptionsPanel.Controls.Add(Me.PortSuffixLabel)
        Me.OptionsPanel.Controls.Add(Me.ServerLabel)
        Me.OptionsPanel.Controls.Add(Me.ServerList)
        Me.OptionsPanel.Controls.Add(Me.PortLabel)
        Me.OptionsPanel.Controls.Add(Me.PasswordBox)
        Me.OptionsPanel.Controls.Add(Me.PortBox)
        Me.OptionsPanel.Controls.Add(Me.PasswordLabel)
        Me.OptionsPanel.Enabled = False
        Me.OptionsPanel.Location = New System.Drawing.Point(19, 30)
        Me.OptionsPanel.Name = StringTable.kn(-1842929758)
        Me.OptionsPanel.Size = New System.Drawing.Size(348, 96)
        Me.OptionsPanel.TabIndex = 1
        '
        'PortSuffixLabel
        '
        Me.PortSuffixLabel.AutoSize = True
        Me.PortSuffixLabel.Location = New System.Drawing.Point(137, 37)
        Me.PortSuffixLabel.Name = StringTable.kn(-1842929769)
        Me.PortSuffixLabel.Size = New System.Drawing.Size(81, 13)
        Me.PortSuffixLabel.TabIndex = 4
        Me.PortSuffixLabel.Text = StringTable.kn(-1842917773)
        '
        'ServerLabel
        '
        Me.ServerLabel.AutoSize = True
        Me.ServerLabel.Location = New System.Drawing.Point(-3, 3)
        Me.ServerLabel.Name = StringTable.kn(-1842937199)
        Me.ServerLabel.Size = New System.Drawing.Size(77, 13)
        Me.ServerLabel.TabIndex = 0
        Me.ServerLabel.Text = StringTable.kn(-1842917798)
        '
        'ServerList
        '
        Me.ServerList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ServerList.FormattingEnabled = True
        Me.ServerList.Location = New System.Drawing.Point(76, 0)
        Me.ServerList.Margin = New System.Windows.Forms.Padding(3, 3, 3, 10)
        Me.ServerList.Name = StringTable.kn(-1842917817)
        Me.ServerList.Size = New System.Drawing.Size(245, 21)
        Me.ServerList.TabIndex = 1
        '
        'PortLabel
        '
        Me.PortLabel.AutoSize = True
        Me.PortLabel.Location = New System.Drawing.Point(-3, 37)
        Me.PortLabel.Name = StringTable.kn(-1842931599)
        Me.PortLabel.Size = New System.Drawing.Size(52, 13)
        Me.PortLabel.TabIndex = 2
        Me.PortLabel.Text = StringTable.kn(-1842917958)
        '
        'PasswordBox
        '
        Me.PasswordBox.Location = New System.Drawing.Point(76, 67)
        Me.PasswordBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 10)
        Me.PasswordBox.Name = StringTable.kn(-1842929589)
        Me.PasswordBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswordBox.Size = New System.Drawing.Size(155, 20)
        Me.PasswordBox.TabIndex = 6
        Me.PasswordBox.UseSystemPasswordChar = True
        '
        'PortBox
        '
        Me.PortBox.Location = New System.Drawing.Point(76, 34)
        Me.PortBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 10)
        Me.PortBox.MaxLength = 5
        Me.PortBox.Minimum = 1
        Me.PortBox.Name = StringTable.kn(-1842917974)
        Me.PortBox.Size = New System.Drawing.Size(55, 20)
        Me.PortBox.TabIndex = 3
        Me.PortBox.Text = StringTable.kn(-1842917988)
        Me.PortBox.Value = 9053
        '
        'PasswordLabel
        '
        Me.PasswordLabel.AutoSize = True
        Me.PasswordLabel.Location = New System.Drawing.Point(-3, 70)
        Me.PasswordLabel.Name = StringTable.kn(-1842929700)
        Me.PasswordLabel.Size = New System.Drawing.Size(56, 13)
        Me.PasswordLabel.TabIndex = 5
        Me.PasswordLabel.Text = StringTable.kn(-1842927681)
        '
        'EnableCheckBox
        '
        Me.EnableCheckBox.AutoSize = True
        Me.EnableCheckBox.Location = New System.Drawing.Point(0, 0)
        Me.EnableCheckBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 10)
        Me.EnableCheckBox.Name = StringTable.kn(-1842932808)
        Me.EnableCheckBox.Size = New System.Drawing.Size(167, 17)
        Me.EnableCheckBox.TabIndex = 0
        Me.EnableCheckBox.Text = StringTable.kn(-1842917997)
        Me.EnableCheckBox.UseVisualStyleBackColor = True
        '
        'ServerSettingsPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.OptionsPanel)
        Me.Controls.Add(Me.EnableCheckBox)
        Me.Name = StringTable.kn(-1842917901)
        Me.Size = New System.Drawing.Size(385, 310)
        Me.Tag = StringTable.kn(-1842917926)
        Me.OptionsPanel.ResumeLayout(False)
        Me.OptionsPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PortBox As WelviLix.SimpleDNS.TextBoxInt
    Friend WithEvents PortLabel As System.Windows.Forms.Label
    Friend WithEvents ServerList As System.Windows.Forms.ComboBox
    Friend WithEvents ServerLabel As System.Windows.Forms.Label
    Friend WithEvents EnableCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents PasswordBox As System.Windows.Forms.TextBox
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents OptionsPanel As System.Windows.Forms.Panel
    Friend WithEvents PortSuffixLabel As System.Windows.Forms.Label
End Class
