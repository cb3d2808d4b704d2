<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public NotInheritable Class PluginListForm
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
        Me.PluginsGroup = New System.Windows.Forms.GroupBox
        Me.HintLabel = New System.Windows.Forms.Label
        Me.AddButton = New System.Windows.Forms.Button
        Me.CopyJsonButton = New System.Windows.Forms.Button
        Me.AboutButton = New System.Windows.Forms.Button
        Me.MoveDownButton = New System.Windows.Forms.Button
        Me.MoveUpButton = New System.Windows.Forms.Button
        Me.RemoveButton = New System.Windows.Forms.Button
        Me.EditButton = New System.Windows.Forms.Button
        Me.PluginList = New System.Windows.Forms.ListBox
        Me.OkButton = New System.Windows.Forms.Button
        Me.CancelBtn = New System.Windows.Forms.Button
        Me.PluginsGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'PluginsGroup
        '
        Me.PluginsGroup.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PluginsGroup.Controls.Add(Me.HintLabel)
        Me.PluginsGroup.Controls.Add(Me.AddButton)
        Me.PluginsGroup.Controls.Add(Me.CopyJsonButton)
        Me.PluginsGroup.Controls.Add(Me.AboutButton)
        Me.PluginsGroup.Controls.Add(Me.MoveDownButton)
        Me.PluginsGroup.Controls.Add(Me.MoveUpButton)
        Me.PluginsGroup.Controls.Add(Me.RemoveButton)
        Me.PluginsGroup.Controls.Add(Me.EditButton)
        Me.PluginsGroup.Controls.Add(Me.PluginList)
        Me.PluginsGroup.Location = New System.Drawing.Point(12, 12)
        Me.PluginsGroup.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.PluginsGroup.Name = "GroupBox1"
        Me.PluginsGroup.Padding = New System.Windows.Forms.Padding(15, 10, 15, 10)
        Me.PluginsGroup.Size = New System.Drawing.Size(518, 329)
        Me.PluginsGroup.TabIndex = 0
        Me.PluginsGroup.TabStop = False
        Me.PluginsGroup.Text = "Filters and sub-filters"
        '
        'HintLabel
        '
        Me.HintLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.HintLabel.AutoSize = True
        Me.HintLabel.Location = New System.Drawing.Point(18, 270)
        Me.HintLabel.Margin = New System.Windows.Forms.Padding(3, 0, 3, 10)
        Me.HintLabel.Name = "PriorityLabel"
        Me.HintLabel.Size = New System.Drawing.Size(492, 39)
        Me.HintLabel.TabIndex = 12
        Me.HintLabel.Text = "Select the filtering action to use when more than one of the selected filters app" & _
            "lies:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & """All"" inverts the default ""Any-Deny"" option." & _
            ""
        '
        'AddButton
        '
        Me.AddButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AddButton.Location = New System.Drawing.Point(425, 220)
        Me.AddButton.Name = "AddBtn"
        Me.AddButton.Size = New System.Drawing.Size(75, 23)
        Me.AddButton.TabIndex = 7
        Me.AddButton.Text = "&Add..."
        Me.AddButton.UseVisualStyleBackColor = True
        '
        'CopyJsonButton
        '
        Me.CopyJsonButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CopyJsonButton.Enabled = False
        Me.CopyJsonButton.Location = New System.Drawing.Point(425, 191)
        Me.CopyJsonButton.Margin = New System.Windows.Forms.Padding(3, 13, 3, 3)
        Me.CopyJsonButton.Name = "RemoveBtn"
        Me.CopyJsonButton.Size = New System.Drawing.Size(75, 23)
        Me.CopyJsonButton.TabIndex = 6
        Me.CopyJsonButton.Text = "&Remove"
        Me.CopyJsonButton.UseVisualStyleBackColor = True
        '
        'AboutButton
        '
        Me.AboutButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AboutButton.Location = New System.Drawing.Point(425, 26)
        Me.AboutButton.Name = "CopyBtn"
        Me.AboutButton.Size = New System.Drawing.Size(75, 23)
        Me.AboutButton.TabIndex = 1
        Me.AboutButton.Text = "&Copy"
        Me.AboutButton.UseVisualStyleBackColor = True
        '
        'MoveDownButton
        '
        Me.MoveDownButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MoveDownButton.Enabled = False
        Me.MoveDownButton.Location = New System.Drawing.Point(425, 152)
        Me.MoveDownButton.Name = "SettingsBtn"
        Me.MoveDownButton.Size = New System.Drawing.Size(75, 23)
        Me.MoveDownButton.TabIndex = 5
        Me.MoveDownButton.Text = "Se&ttings..."
        Me.MoveDownButton.UseVisualStyleBackColor = True
        '
        'MoveUpButton
        '
        Me.MoveUpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MoveUpButton.Enabled = False
        Me.MoveUpButton.Location = New System.Drawing.Point(425, 123)
        Me.MoveUpButton.Margin = New System.Windows.Forms.Padding(3, 13, 3, 3)
        Me.MoveUpButton.Name = "SubMoveDownBtn"
        Me.MoveUpButton.Size = New System.Drawing.Size(75, 23)
        Me.MoveUpButton.TabIndex = 4
        Me.MoveUpButton.Text = "Move &down"
        Me.MoveUpButton.UseVisualStyleBackColor = True
        '
        'RemoveButton
        '
        Me.RemoveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RemoveButton.Enabled = False
        Me.RemoveButton.Location = New System.Drawing.Point(425, 84)
        Me.RemoveButton.Name = "SubMoveUpBtn"
        Me.RemoveButton.Size = New System.Drawing.Size(75, 23)
        Me.RemoveButton.TabIndex = 3
        Me.RemoveButton.Text = "Move &up"
        Me.RemoveButton.UseVisualStyleBackColor = True
        '
        'EditButton
        '
        Me.EditButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EditButton.Enabled = False
        Me.EditButton.Location = New System.Drawing.Point(425, 55)
        Me.EditButton.Name = "RemoveSubBtn"
        Me.EditButton.Size = New System.Drawing.Size(75, 23)
        Me.EditButton.TabIndex = 2
        Me.EditButton.Text = "Move to &root"
        Me.EditButton.UseVisualStyleBackColor = True
        '
        'PluginList
        '
        Me.PluginList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PluginList.FormattingEnabled = True
        Me.PluginList.IntegralHeight = False
        Me.PluginList.Location = New System.Drawing.Point(18, 26)
        Me.PluginList.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.PluginList.Name = "ConfigLB"
        Me.PluginList.Size = New System.Drawing.Size(401, 231)
        Me.PluginList.TabIndex = 0
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Location = New System.Drawing.Point(374, 357)
        Me.OkButton.Name = "MoveDownBtn"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 1
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelBtn
        '
        Me.CancelBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelBtn.Location = New System.Drawing.Point(455, 357)
        Me.CancelBtn.Name = "MoveUpBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(75, 23)
        Me.CancelBtn.TabIndex = 2
        Me.CancelBtn.Text = "&Close"
        Me.CancelBtn.UseVisualStyleBackColor = True
        '
        'PluginListForm
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelBtn
        Me.ClientSize = New System.Drawing.Size(542, 392)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.PluginsGroup)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MainFilterList"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Configure Filters"
        Me.PluginsGroup.ResumeLayout(False)
        Me.PluginsGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PluginsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents AboutButton As System.Windows.Forms.Button
    Friend WithEvents MoveDownButton As System.Windows.Forms.Button
    Friend WithEvents MoveUpButton As System.Windows.Forms.Button
    Friend WithEvents RemoveButton As System.Windows.Forms.Button
    Friend WithEvents EditButton As System.Windows.Forms.Button
    Friend WithEvents PluginList As System.Windows.Forms.ListBox
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents CopyJsonButton As System.Windows.Forms.Button
    Friend WithEvents HintLabel As System.Windows.Forms.Label

End Class
