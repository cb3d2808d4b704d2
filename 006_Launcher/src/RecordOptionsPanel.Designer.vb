<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RecordOptionsPanel
    Inherits OptionsPanelBase

    'Control overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.RecordTypeLabel = New System.Windows.Forms.Label
        Me.ClassLabel = New System.Windows.Forms.Label
        Me.PrimaryModeCombo = New System.Windows.Forms.ComboBox
        Me.SecondaryModeCombo = New System.Windows.Forms.ComboBox
        Me.ReverseOptionCheck = New System.Windows.Forms.CheckBox
        Me.SecondaryOptionCheck = New System.Windows.Forms.CheckBox
        Me.EnabledCheck = New System.Windows.Forms.CheckBox
        Me.TtlControl = New WelviLix.SimpleDNS.ctlTTL
        Me.ExtendedTimeLabel = New System.Windows.Forms.Label
        Me.ExtendedTimeCheck = New System.Windows.Forms.CheckBox
        Me.UdpSizeBox = New WelviLix.SimpleDNS.TextBoxInt
        Me.CompressFlagCheck = New System.Windows.Forms.CheckBox
        Me.TtlTextBox = New System.Windows.Forms.TextBox
        Me.TtlLabel = New System.Windows.Forms.Label
        Me.TtlEnableCheck = New System.Windows.Forms.CheckBox
        Me.CachedFlagCheck = New System.Windows.Forms.CheckBox
        Me.StaticFlagCheck = New System.Windows.Forms.CheckBox
        Me.ValueLabel = New System.Windows.Forms.Label
        Me.UnitLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'RecordTypeLabel
        '
        Me.RecordTypeLabel.AutoSize = True
        Me.RecordTypeLabel.Location = New System.Drawing.Point(-3, 275)
        Me.RecordTypeLabel.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.RecordTypeLabel.Name = StringTable.kn(-1842931599)
        Me.RecordTypeLabel.Size = New System.Drawing.Size(105, 13)
        Me.RecordTypeLabel.TabIndex = 16
        Me.RecordTypeLabel.Text = StringTable.kn(-1842920673)
        '
        'ClassLabel
        '
        Me.ClassLabel.AutoSize = True
        Me.ClassLabel.Location = New System.Drawing.Point(-3, 249)
        Me.ClassLabel.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.ClassLabel.Name = StringTable.kn(-1842937199)
        Me.ClassLabel.Size = New System.Drawing.Size(124, 13)
        Me.ClassLabel.TabIndex = 13
        Me.ClassLabel.Text = StringTable.kn(-1842920699)
        '
        'PrimaryModeCombo
        '
        Me.PrimaryModeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PrimaryModeCombo.FormattingEnabled = True
        Me.PrimaryModeCombo.Items.AddRange(New Object() {StringTable.kn(-1842920604), StringTable.kn(-1842920628), StringTable.kn(-1842920781)})
        Me.PrimaryModeCombo.Location = New System.Drawing.Point(102, 272)
        Me.PrimaryModeCombo.Margin = New System.Windows.Forms.Padding(0, 3, 3, 8)
        Me.PrimaryModeCombo.Name = StringTable.kn(-1842920817)
        Me.PrimaryModeCombo.Size = New System.Drawing.Size(180, 21)
        Me.PrimaryModeCombo.TabIndex = 17
        '
        'SecondaryModeCombo
        '
        Me.SecondaryModeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SecondaryModeCombo.FormattingEnabled = True
        Me.SecondaryModeCombo.Items.AddRange(New Object() {StringTable.kn(-1842920604), StringTable.kn(-1842920628), StringTable.kn(-1842920781)})
        Me.SecondaryModeCombo.Location = New System.Drawing.Point(121, 246)
        Me.SecondaryModeCombo.Margin = New System.Windows.Forms.Padding(0, 3, 3, 8)
        Me.SecondaryModeCombo.Name = StringTable.kn(-1842920706)
        Me.SecondaryModeCombo.Size = New System.Drawing.Size(180, 21)
        Me.SecondaryModeCombo.TabIndex = 14
        '
        'ReverseOptionCheck
        '
        Me.ReverseOptionCheck.AutoSize = True
        Me.ReverseOptionCheck.CheckAlign = System.Drawing.ContentAlignment.BottomRight
        Me.ReverseOptionCheck.Enabled = False
        Me.ReverseOptionCheck.Location = New System.Drawing.Point(285, 274)
        Me.ReverseOptionCheck.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.ReverseOptionCheck.Name = StringTable.kn(-1842920722)
        Me.ReverseOptionCheck.Size = New System.Drawing.Size(53, 17)
        Me.ReverseOptionCheck.TabIndex = 18
        Me.ReverseOptionCheck.Text = StringTable.kn(-1842920739)
        Me.ReverseOptionCheck.UseVisualStyleBackColor = True
        '
        'SecondaryOptionCheck
        '
        Me.SecondaryOptionCheck.AutoSize = True
        Me.SecondaryOptionCheck.CheckAlign = System.Drawing.ContentAlignment.BottomRight
        Me.SecondaryOptionCheck.Enabled = False
        Me.SecondaryOptionCheck.Location = New System.Drawing.Point(304, 248)
        Me.SecondaryOptionCheck.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.SecondaryOptionCheck.Name = StringTable.kn(-1842920754)
        Me.SecondaryOptionCheck.Size = New System.Drawing.Size(53, 17)
        Me.SecondaryOptionCheck.TabIndex = 15
        Me.SecondaryOptionCheck.Text = StringTable.kn(-1842920739)
        Me.SecondaryOptionCheck.UseVisualStyleBackColor = True
        '
        'EnabledCheck
        '
        Me.EnabledCheck.AutoSize = True
        Me.EnabledCheck.Location = New System.Drawing.Point(0, 0)
        Me.EnabledCheck.Margin = New System.Windows.Forms.Padding(3, 3, 3, 8)
        Me.EnabledCheck.Name = StringTable.kn(-1842920902)
        Me.EnabledCheck.Size = New System.Drawing.Size(287, 17)
        Me.EnabledCheck.TabIndex = 0
        Me.EnabledCheck.Text = StringTable.kn(-1842920914)
        Me.EnabledCheck.UseVisualStyleBackColor = True
        '
        'TtlControl
        '
        Me.TtlControl.AutoSize = True
        Me.TtlControl.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TtlControl.BackColor = System.Drawing.Color.Transparent
        Me.TtlControl.Enabled = False
        Me.TtlControl.Location = New System.Drawing.Point(201, 183)
        Me.TtlControl.Margin = New System.Windows.Forms.Padding(3, 0, 3, 8)
        Me.TtlControl.Name = StringTable.kn(-1842920843)
        Me.TtlControl.ReadOnly = False
        Me.TtlControl.Size = New System.Drawing.Size(156, 21)
        Me.TtlControl.TabIndex = 9
        Me.TtlControl.Value = 500
        '
        'ExtendedTimeLabel
        '
        Me.ExtendedTimeLabel.AutoSize = True
        Me.ExtendedTimeLabel.Enabled = False
        Me.ExtendedTimeLabel.Location = New System.Drawing.Point(18, 186)
        Me.ExtendedTimeLabel.Name = StringTable.kn(-1842920861)
        Me.ExtendedTimeLabel.Size = New System.Drawing.Size(177, 13)
        Me.ExtendedTimeLabel.TabIndex = 8
        Me.ExtendedTimeLabel.Text = StringTable.kn(-1842920879)
        '
        'ExtendedTimeCheck
        '
        Me.ExtendedTimeCheck.AutoSize = True
        Me.ExtendedTimeCheck.Location = New System.Drawing.Point(0, 163)
        Me.ExtendedTimeCheck.Name = StringTable.kn(-1842921047)
        Me.ExtendedTimeCheck.Size = New System.Drawing.Size(366, 17)
        Me.ExtendedTimeCheck.TabIndex = 7
        Me.ExtendedTimeCheck.Text = StringTable.kn(-1842921065)
        Me.ExtendedTimeCheck.UseVisualStyleBackColor = True
        '
        'UdpSizeBox
        '
        Me.UdpSizeBox.Location = New System.Drawing.Point(176, 215)
        Me.UdpSizeBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 8)
        Me.UdpSizeBox.MaxLength = 5
        Me.UdpSizeBox.Minimum = 513
        Me.UdpSizeBox.Name = StringTable.kn(-1842921020)
        Me.UdpSizeBox.Size = New System.Drawing.Size(51, 20)
        Me.UdpSizeBox.TabIndex = 11
        Me.UdpSizeBox.Text = StringTable.kn(-1842921162)
        Me.UdpSizeBox.Value = 1280
        '
        'CompressFlagCheck
        '
        Me.CompressFlagCheck.AutoSize = True
        Me.CompressFlagCheck.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.CompressFlagCheck.Location = New System.Drawing.Point(0, 28)
        Me.CompressFlagCheck.Margin = New System.Windows.Forms.Padding(3, 3, 3, 8)
        Me.CompressFlagCheck.Name = StringTable.kn(-1842921171)
        Me.CompressFlagCheck.Size = New System.Drawing.Size(359, 17)
        Me.CompressFlagCheck.TabIndex = 1
        Me.CompressFlagCheck.Text = StringTable.kn(-1842921188)
        Me.CompressFlagCheck.UseVisualStyleBackColor = True
        '
        'TtlTextBox
        '
        Me.TtlTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TtlTextBox.Enabled = False
        Me.TtlTextBox.Location = New System.Drawing.Point(102, 132)
        Me.TtlTextBox.Margin = New System.Windows.Forms.Padding(3, 0, 3, 8)
        Me.TtlTextBox.Name = StringTable.kn(-1842921136)
        Me.TtlTextBox.Size = New System.Drawing.Size(283, 20)
        Me.TtlTextBox.TabIndex = 6
        '
        'TtlLabel
        '
        Me.TtlLabel.AutoSize = True
        Me.TtlLabel.Enabled = False
        Me.TtlLabel.Location = New System.Drawing.Point(18, 135)
        Me.TtlLabel.Name = StringTable.kn(-1842921150)
        Me.TtlLabel.Size = New System.Drawing.Size(78, 13)
        Me.TtlLabel.TabIndex = 5
        Me.TtlLabel.Text = StringTable.kn(-1842921292)
        '
        'TtlEnableCheck
        '
        Me.TtlEnableCheck.AutoSize = True
        Me.TtlEnableCheck.Location = New System.Drawing.Point(0, 112)
        Me.TtlEnableCheck.Name = StringTable.kn(-1842921311)
        Me.TtlEnableCheck.Size = New System.Drawing.Size(190, 17)
        Me.TtlEnableCheck.TabIndex = 4
        Me.TtlEnableCheck.Text = StringTable.kn(-1842921325)
        Me.TtlEnableCheck.UseVisualStyleBackColor = True
        '
        'CachedFlagCheck
        '
        Me.CachedFlagCheck.AutoSize = True
        Me.CachedFlagCheck.Location = New System.Drawing.Point(0, 84)
        Me.CachedFlagCheck.Margin = New System.Windows.Forms.Padding(3, 3, 3, 8)
        Me.CachedFlagCheck.Name = StringTable.kn(-1842921238)
        Me.CachedFlagCheck.Size = New System.Drawing.Size(330, 17)
        Me.CachedFlagCheck.TabIndex = 3
        Me.CachedFlagCheck.Text = StringTable.kn(-1842921256)
        Me.CachedFlagCheck.UseVisualStyleBackColor = True
        '
        'StaticFlagCheck
        '
        Me.StaticFlagCheck.AutoSize = True
        Me.StaticFlagCheck.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.StaticFlagCheck.Location = New System.Drawing.Point(0, 56)
        Me.StaticFlagCheck.Margin = New System.Windows.Forms.Padding(3, 3, 3, 8)
        Me.StaticFlagCheck.Name = StringTable.kn(-1842921460)
        Me.StaticFlagCheck.Size = New System.Drawing.Size(389, 17)
        Me.StaticFlagCheck.TabIndex = 2
        Me.StaticFlagCheck.Text = StringTable.kn(-1842921348)
        Me.StaticFlagCheck.UseVisualStyleBackColor = True
        '
        'ValueLabel
        '
        Me.ValueLabel.AutoSize = True
        Me.ValueLabel.Location = New System.Drawing.Point(-3, 218)
        Me.ValueLabel.Margin = New System.Windows.Forms.Padding(3, 0, 3, 8)
        Me.ValueLabel.Name = StringTable.kn(-1842929700)
        Me.ValueLabel.Size = New System.Drawing.Size(173, 13)
        Me.ValueLabel.TabIndex = 10
        Me.ValueLabel.Text = StringTable.kn(-1842919505)
        '
        'UnitLabel
        '
        Me.UnitLabel.AutoSize = True
        Me.UnitLabel.Location = New System.Drawing.Point(233, 218)
        Me.UnitLabel.Name = StringTable.kn(-1842929769)
        Me.UnitLabel.Size = New System.Drawing.Size(32, 13)
        Me.UnitLabel.TabIndex = 12
        Me.UnitLabel.Text = StringTable.kn(-1842919544)
        '
        'RecordOptionsPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.UnitLabel)
        Me.Controls.Add(Me.ValueLabel)
        Me.Controls.Add(Me.RecordTypeLabel)
        Me.Controls.Add(Me.ClassLabel)
        Me.Controls.Add(Me.EnabledCheck)
        Me.Controls.Add(Me.PrimaryModeCombo)
        Me.Controls.Add(Me.StaticFlagCheck)
        Me.Controls.Add(Me.SecondaryModeCombo)
        Me.Controls.Add(Me.CachedFlagCheck)
        Me.Controls.Add(Me.ReverseOptionCheck)
        Me.Controls.Add(Me.SecondaryOptionCheck)
        Me.Controls.Add(Me.TtlEnableCheck)
        Me.Controls.Add(Me.TtlLabel)
        Me.Controls.Add(Me.TtlControl)
        Me.Controls.Add(Me.TtlTextBox)
        Me.Controls.Add(Me.ExtendedTimeLabel)
        Me.Controls.Add(Me.CompressFlagCheck)
        Me.Controls.Add(Me.ExtendedTimeCheck)
        Me.Controls.Add(Me.UdpSizeBox)
        Me.Name = StringTable.kn(-1842919428)
        Me.Tag = StringTable.kn(-1842919446)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StaticFlagCheck As System.Windows.Forms.CheckBox
    Friend WithEvents CachedFlagCheck As System.Windows.Forms.CheckBox
    Friend WithEvents TtlTextBox As System.Windows.Forms.TextBox
    Friend WithEvents TtlLabel As System.Windows.Forms.Label
    Friend WithEvents TtlEnableCheck As System.Windows.Forms.CheckBox
    Friend WithEvents CompressFlagCheck As System.Windows.Forms.CheckBox
    Friend WithEvents UdpSizeBox As WelviLix.SimpleDNS.TextBoxInt
    Friend WithEvents ExtendedTimeCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ExtendedTimeLabel As System.Windows.Forms.Label
    Friend WithEvents TtlControl As WelviLix.SimpleDNS.ctlTTL
    Friend WithEvents EnabledCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ReverseOptionCheck As System.Windows.Forms.CheckBox
    Friend WithEvents SecondaryOptionCheck As System.Windows.Forms.CheckBox
    Friend WithEvents RecordTypeLabel As System.Windows.Forms.Label
    Friend WithEvents ClassLabel As System.Windows.Forms.Label
    Friend WithEvents PrimaryModeCombo As System.Windows.Forms.ComboBox
    Friend WithEvents SecondaryModeCombo As System.Windows.Forms.ComboBox
    Friend WithEvents ValueLabel As System.Windows.Forms.Label
    Friend WithEvents UnitLabel As System.Windows.Forms.Label

End Class
