Partial Class TtlSettingsPage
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
        Me.OptionsPanel = New System.Windows.Forms.Panel()
        Me.MaxTtlLabel = New System.Windows.Forms.Label()
        Me.MinTtlControl = New WelviLix.SimpleDNS.ctlTTL()
        Me.MinTtlLabel = New System.Windows.Forms.Label()
        Me.NegativeTtlLabel = New System.Windows.Forms.Label()
        Me.MaxTtlControl = New WelviLix.SimpleDNS.ctlTTL()
        Me.NegativeTtlControl = New WelviLix.SimpleDNS.ctlTTL()
        Me.NegativeTtlCheckBox = New System.Windows.Forms.CheckBox()
        Me.MinValueBox = New WelviLix.SimpleDNS.TextBoxInt()
        Me.ExtraOptionCheckBox = New System.Windows.Forms.CheckBox()
        Me.EnableCheckBox = New System.Windows.Forms.CheckBox()
        Dim Label2 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim Label24 As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Me.OptionsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Label2.AutoSize = True
        Label2.Location = New System.Drawing.Point(-3, 86)
        Label2.Name = StringTable.kn(-1842931599)
        Label2.Size = New System.Drawing.Size(157, 13)
        Label2.TabIndex = 5
        Label2.Text = StringTable.kn(-1842931614)
        '
        'Label24
        '
        Label24.AutoSize = True
        Label24.Location = New System.Drawing.Point(-3, 19)
        Label24.Name = StringTable.kn(-1842937199)
        Label24.Size = New System.Drawing.Size(115, 13)
        Label24.TabIndex = 1
        Label24.Text = StringTable.kn(-1842931648)
        '
        'OptionsPanel
        '
        Me.OptionsPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OptionsPanel.Controls.Add(Me.MaxTtlLabel)
        Me.OptionsPanel.Controls.Add(Me.MinTtlControl)
        Me.OptionsPanel.Controls.Add(Me.MinTtlLabel)
        Me.OptionsPanel.Controls.Add(Me.NegativeTtlLabel)
        Me.OptionsPanel.Controls.Add(Me.MaxTtlControl)
        Me.OptionsPanel.Controls.Add(Me.NegativeTtlControl)
        Me.OptionsPanel.Controls.Add(Label24)
        Me.OptionsPanel.Controls.Add(Me.NegativeTtlCheckBox)
        Me.OptionsPanel.Controls.Add(Me.MinValueBox)
        Me.OptionsPanel.Controls.Add(Label2)
        Me.OptionsPanel.Controls.Add(Me.ExtraOptionCheckBox)
        Me.OptionsPanel.Enabled = False
        Me.OptionsPanel.Location = New System.Drawing.Point(20, 38)
        Me.OptionsPanel.Name = StringTable.kn(-1842929758)
        Me.OptionsPanel.Size = New System.Drawing.Size(362, 208)
        Me.OptionsPanel.TabIndex = 1
        '
        'MaxTtlLabel
        '
        Me.MaxTtlLabel.AutoSize = True
        Me.MaxTtlLabel.Location = New System.Drawing.Point(-3, 0)
        Me.MaxTtlLabel.Name = StringTable.kn(-1842929769)
        Me.MaxTtlLabel.Size = New System.Drawing.Size(109, 13)
        Me.MaxTtlLabel.TabIndex = 0
        Me.MaxTtlLabel.Text = StringTable.kn(-1842929784)
        '
        'MinTtlControl
        '
        Me.MinTtlControl.AutoSize = True
        Me.MinTtlControl.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.MinTtlControl.BackColor = System.Drawing.Color.Transparent
        Me.MinTtlControl.Location = New System.Drawing.Point(123, 44)
        Me.MinTtlControl.Name = StringTable.kn(-1842929682)
        Me.MinTtlControl.ReadOnly = False
        Me.MinTtlControl.Size = New System.Drawing.Size(156, 21)
        Me.MinTtlControl.TabIndex = 4
        Me.MinTtlControl.Value = CType(1800, UInt32)
        '
        'MinTtlLabel
        '
        Me.MinTtlLabel.AutoSize = True
        Me.MinTtlLabel.Location = New System.Drawing.Point(-3, 46)
        Me.MinTtlLabel.Name = StringTable.kn(-1842929700)
        Me.MinTtlLabel.Size = New System.Drawing.Size(120, 13)
        Me.MinTtlLabel.TabIndex = 3
        Me.MinTtlLabel.Text = StringTable.kn(-1842929711)
        '
        'NegativeTtlLabel
        '
        Me.NegativeTtlLabel.AutoSize = True
        Me.NegativeTtlLabel.Enabled = False
        Me.NegativeTtlLabel.Location = New System.Drawing.Point(17, 147)
        Me.NegativeTtlLabel.Name = StringTable.kn(-1842929869)
        Me.NegativeTtlLabel.Size = New System.Drawing.Size(137, 13)
        Me.NegativeTtlLabel.TabIndex = 8
        Me.NegativeTtlLabel.Text = StringTable.kn(-1842929885)
        '
        'MaxTtlControl
        '
        Me.MaxTtlControl.AutoSize = True
        Me.MaxTtlControl.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.MaxTtlControl.BackColor = System.Drawing.Color.Transparent
        Me.MaxTtlControl.Location = New System.Drawing.Point(123, 17)
        Me.MaxTtlControl.Name = StringTable.kn(-1842929917)
        Me.MaxTtlControl.ReadOnly = False
        Me.MaxTtlControl.Size = New System.Drawing.Size(156, 21)
        Me.MaxTtlControl.TabIndex = 2
        Me.MaxTtlControl.Value = CType(604800, UInt32)
        '
        'NegativeTtlControl
        '
        Me.NegativeTtlControl.AutoSize = True
        Me.NegativeTtlControl.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.NegativeTtlControl.BackColor = System.Drawing.Color.Transparent
        Me.NegativeTtlControl.Enabled = False
        Me.NegativeTtlControl.Location = New System.Drawing.Point(160, 144)
        Me.NegativeTtlControl.Margin = New System.Windows.Forms.Padding(3, 3, 3, 15)
        Me.NegativeTtlControl.Name = StringTable.kn(-1842929808)
        Me.NegativeTtlControl.ReadOnly = False
        Me.NegativeTtlControl.Size = New System.Drawing.Size(156, 21)
        Me.NegativeTtlControl.TabIndex = 9
        Me.NegativeTtlControl.Value = CType(500, UInt32)
        '
        'NegativeTtlCheckBox
        '
        Me.NegativeTtlCheckBox.AutoSize = True
        Me.NegativeTtlCheckBox.Location = New System.Drawing.Point(0, 121)
        Me.NegativeTtlCheckBox.Name = StringTable.kn(-1842929819)
        Me.NegativeTtlCheckBox.Size = New System.Drawing.Size(247, 17)
        Me.NegativeTtlCheckBox.TabIndex = 7
        Me.NegativeTtlCheckBox.Text = StringTable.kn(-1842929835)
        Me.NegativeTtlCheckBox.UseVisualStyleBackColor = True
        '
        'MinValueBox
        '
        Me.MinValueBox.Location = New System.Drawing.Point(160, 83)
        Me.MinValueBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 15)
        Me.MinValueBox.Maximum = 999999999
        Me.MinValueBox.MaxLength = 9
        Me.MinValueBox.Minimum = 500
        Me.MinValueBox.Name = StringTable.kn(-1842930014)
        Me.MinValueBox.Size = New System.Drawing.Size(79, 20)
        Me.MinValueBox.TabIndex = 6
        Me.MinValueBox.Text = StringTable.kn(-1842930029)
        Me.MinValueBox.Value = CType(500, UInt32)
        '
        'ExtraOptionCheckBox
        '
        Me.ExtraOptionCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExtraOptionCheckBox.AutoSize = True
        Me.ExtraOptionCheckBox.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.ExtraOptionCheckBox.Location = New System.Drawing.Point(0, 183)
        Me.ExtraOptionCheckBox.Name = StringTable.kn(-1842930039)
        Me.ExtraOptionCheckBox.Size = New System.Drawing.Size(321, 17)
        Me.ExtraOptionCheckBox.TabIndex = 10
        Me.ExtraOptionCheckBox.Text = StringTable.kn(-1842929927)
        Me.ExtraOptionCheckBox.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.ExtraOptionCheckBox.UseVisualStyleBackColor = True
        '
        'EnableCheckBox
        '
        Me.EnableCheckBox.AutoSize = True
        Me.EnableCheckBox.Location = New System.Drawing.Point(3, 3)
        Me.EnableCheckBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 15)
        Me.EnableCheckBox.Name = StringTable.kn(-1842932808)
        Me.EnableCheckBox.Size = New System.Drawing.Size(300, 17)
        Me.EnableCheckBox.TabIndex = 0
        Me.EnableCheckBox.Text = StringTable.kn(-1842930119)
        Me.EnableCheckBox.UseVisualStyleBackColor = True
        '
        'TtlSettingsPage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.OptionsPanel)
        Me.Controls.Add(Me.EnableCheckBox)
        Me.Name = StringTable.kn(-1842930053)
        Me.Size = New System.Drawing.Size(385, 310)
        Me.Tag = StringTable.kn(-1842930076)
        Me.OptionsPanel.ResumeLayout(False)
        Me.OptionsPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ExtraOptionCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents EnableCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents MinValueBox As WelviLix.SimpleDNS.TextBoxInt
    Friend WithEvents MaxTtlControl As WelviLix.SimpleDNS.ctlTTL
    Friend WithEvents OptionsPanel As System.Windows.Forms.Panel
    Friend WithEvents NegativeTtlCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents NegativeTtlLabel As System.Windows.Forms.Label
    Friend WithEvents NegativeTtlControl As WelviLix.SimpleDNS.ctlTTL
    Friend WithEvents MinTtlControl As WelviLix.SimpleDNS.ctlTTL
    Friend WithEvents MinTtlLabel As System.Windows.Forms.Label
    Friend WithEvents MaxTtlLabel As System.Windows.Forms.Label

End Class
