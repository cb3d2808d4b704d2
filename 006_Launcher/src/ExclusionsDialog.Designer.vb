<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExclusionsDialog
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
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.SettingsGroup = New System.Windows.Forms.GroupBox()
        Me.NoteLabel = New System.Windows.Forms.Label()
        Me.WarningLabel = New System.Windows.Forms.Label()
        Me.CommandPanel = New ActionBar()
        Me.ExcludeList = New System.Windows.Forms.ListBox()
        Me.KindSelector = New RecordSelector()
        Me.FirstOptionBox = New System.Windows.Forms.CheckBox()
        Me.SecondOptionBox = New System.Windows.Forms.CheckBox()
        Me.ThirdOptionBox = New System.Windows.Forms.CheckBox()
        Me.SettingsGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Location = New System.Drawing.Point(256, 371)
        Me.OkButton.Name = StringTable.GetString(-1842909741)
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 1
        Me.OkButton.Text = StringTable.GetString(-1842909753)
        '
        'CancelBtn
        '
        Me.CancelBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelBtn.Location = New System.Drawing.Point(337, 371)
        Me.CancelBtn.Name = StringTable.GetString(-1842908408)
        Me.CancelBtn.Size = New System.Drawing.Size(75, 23)
        Me.CancelBtn.TabIndex = 2
        Me.CancelBtn.Text = StringTable.GetString(-1842908296)
        '
        'SettingsGroup
        '
        Me.SettingsGroup.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SettingsGroup.Controls.Add(Me.ThirdOptionBox)
        Me.SettingsGroup.Controls.Add(Me.NoteLabel)
        Me.SettingsGroup.Controls.Add(Me.WarningLabel)
        Me.SettingsGroup.Controls.Add(Me.CommandPanel)
        Me.SettingsGroup.Controls.Add(Me.ExcludeList)
        Me.SettingsGroup.Controls.Add(Me.KindSelector)
        Me.SettingsGroup.Controls.Add(Me.FirstOptionBox)
        Me.SettingsGroup.Controls.Add(Me.SecondOptionBox)
        Me.SettingsGroup.Location = New System.Drawing.Point(12, 12)
        Me.SettingsGroup.Name = StringTable.GetString(-1842908307)
        Me.SettingsGroup.Padding = New System.Windows.Forms.Padding(15)
        Me.SettingsGroup.Size = New System.Drawing.Size(400, 353)
        Me.SettingsGroup.TabIndex = 0
        Me.SettingsGroup.TabStop = False
        Me.SettingsGroup.Text = StringTable.GetString(-1842895338)
        '
        'NoteLabel
        '
        Me.NoteLabel.AutoSize = True
        Me.NoteLabel.Location = New System.Drawing.Point(15, 136)
        Me.NoteLabel.Name = StringTable.GetString(-1842931599)
        Me.NoteLabel.Size = New System.Drawing.Size(278, 13)
        Me.NoteLabel.TabIndex = 3
        Me.NoteLabel.Text = StringTable.GetString(-1842895356)
        '
        'WarningLabel
        '
        Me.WarningLabel.AutoSize = True
        Me.WarningLabel.Location = New System.Drawing.Point(15, 242)
        Me.WarningLabel.Name = StringTable.GetString(-1842937199)
        Me.WarningLabel.Size = New System.Drawing.Size(266, 13)
        Me.WarningLabel.TabIndex = 6
        Me.WarningLabel.Text = StringTable.GetString(-1842895290)
        '
        'CommandPanel
        '
        Me.CommandPanel.AutoSize = True
        Me.CommandPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CommandPanel.BtnEnabled = False
        Me.CommandPanel.Location = New System.Drawing.Point(316, 152)
        Me.CommandPanel.Name = StringTable.GetString(-1842932950)
        Me.CommandPanel.Size = New System.Drawing.Size(65, 75)
        Me.CommandPanel.TabIndex = 5
        '
        'ExcludeList
        '
        Me.ExcludeList.FormattingEnabled = True
        Me.ExcludeList.IntegralHeight = False
        Me.ExcludeList.Location = New System.Drawing.Point(18, 152)
        Me.ExcludeList.Margin = New System.Windows.Forms.Padding(3, 3, 3, 15)
        Me.ExcludeList.Name = StringTable.GetString(-1842908973)
        Me.ExcludeList.Size = New System.Drawing.Size(292, 75)
        Me.ExcludeList.Sorted = True
        Me.ExcludeList.TabIndex = 4
        '
        'KindSelector
        '
        Me.KindSelector.GroupStyle = RecordSelector.GroupBoxStyle.Bordered
        Me.KindSelector.Location = New System.Drawing.Point(18, 258)
        Me.KindSelector.Name = StringTable.GetString(-1842895479)
        Me.KindSelector.Size = New System.Drawing.Size(363, 78)
        Me.KindSelector.TabIndex = 7
        Me.KindSelector.OkText = StringTable.GetString(-1842932852)
        Me.KindSelector.ResolveText = StringTable.GetString(-1842932824)
        Me.KindSelector.HelpText = StringTable.GetString(-1842932766)
        '
        'FirstOptionBox
        '
        Me.FirstOptionBox.AutoSize = True
        Me.FirstOptionBox.Location = New System.Drawing.Point(18, 31)
        Me.FirstOptionBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 10)
        Me.FirstOptionBox.Name = StringTable.GetString(-1842895366)
        Me.FirstOptionBox.Size = New System.Drawing.Size(255, 17)
        Me.FirstOptionBox.TabIndex = 0
        Me.FirstOptionBox.Text = StringTable.GetString(-1842895377)
        Me.FirstOptionBox.UseVisualStyleBackColor = True
        '
        'SecondOptionBox
        '
        Me.SecondOptionBox.AutoSize = True
        Me.SecondOptionBox.Location = New System.Drawing.Point(18, 61)
        Me.SecondOptionBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 10)
        Me.SecondOptionBox.Name = StringTable.GetString(-1842895559)
        Me.SecondOptionBox.Size = New System.Drawing.Size(358, 17)
        Me.SecondOptionBox.TabIndex = 1
        Me.SecondOptionBox.Text = StringTable.GetString(-1842895571)
        Me.SecondOptionBox.UseVisualStyleBackColor = True
        '
        'ThirdOptionBox
        '
        Me.ThirdOptionBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ThirdOptionBox.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.ThirdOptionBox.Location = New System.Drawing.Point(18, 91)
        Me.ThirdOptionBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 15)
        Me.ThirdOptionBox.Name = StringTable.GetString(-1842895521)
        Me.ThirdOptionBox.Size = New System.Drawing.Size(364, 30)
        Me.ThirdOptionBox.TabIndex = 2
        Me.ThirdOptionBox.Text = StringTable.GetString(-1842895538)
        Me.ThirdOptionBox.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.ThirdOptionBox.UseVisualStyleBackColor = True
        '
        'ExclusionsDialog
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelBtn
        Me.ClientSize = New System.Drawing.Size(424, 406)
        Me.Controls.Add(Me.SettingsGroup)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.OkButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = StringTable.GetString(-1842895641)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = StringTable.GetString(-1842895660)
        Me.SettingsGroup.ResumeLayout(False)
        Me.SettingsGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Friend WithEvents SettingsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents CommandPanel As ActionBar
    Friend WithEvents ExcludeList As System.Windows.Forms.ListBox
    Friend WithEvents KindSelector As RecordSelector
    Friend WithEvents FirstOptionBox As System.Windows.Forms.CheckBox
    Friend WithEvents SecondOptionBox As System.Windows.Forms.CheckBox
    Friend WithEvents NoteLabel As System.Windows.Forms.Label
    Friend WithEvents WarningLabel As System.Windows.Forms.Label
    Friend WithEvents ThirdOptionBox As System.Windows.Forms.CheckBox
End Class
