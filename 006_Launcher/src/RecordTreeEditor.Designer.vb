<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RecordTreeEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RecordTreeEditor))
        Me.RecordTree = New System.Windows.Forms.TreeView()
        Me.IconList = New System.Windows.Forms.ImageList(Me.components)
        Me.MoveDownButton = New System.Windows.Forms.Button()
        Me.MoveUpButton = New System.Windows.Forms.Button()
        Me.RemoveButton = New System.Windows.Forms.Button()
        Me.EditButton = New System.Windows.Forms.Button()
        Me.AddMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddButton = New System.Windows.Forms.Button()
        Me.HintLabel = New System.Windows.Forms.Label()
        Me.ToggleButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'RecordTree
        '
        Me.RecordTree.AllowDrop = True
        Me.RecordTree.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RecordTree.HideSelection = False
        Me.RecordTree.ImageIndex = 0
        Me.RecordTree.ImageList = Me.IconList
        Me.RecordTree.Location = New System.Drawing.Point(0, 0)
        Me.RecordTree.Name = "m_ResponseTree"
        Me.RecordTree.SelectedImageIndex = 0
        Me.RecordTree.ShowRootLines = False
        Me.RecordTree.Size = New System.Drawing.Size(372, 272)
        Me.RecordTree.TabIndex = 0
        '
        'IconList
        '
        Me.IconList.Images.AddRange(New System.Drawing.Image() {CType(resources.GetObject("table.bmp"), System.Drawing.Image), CType(resources.GetObject("text-x-log.bmp"), System.Drawing.Image)})
        Me.IconList.TransparentColor = System.Drawing.Color.Fuchsia
        Me.IconList.Images.SetKeyName(0, "table.bmp")
        Me.IconList.Images.SetKeyName(1, "text-x-log.bmp")
        '
        'MoveDownButton
        '
        Me.MoveDownButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MoveDownButton.Enabled = False
        Me.MoveDownButton.Location = New System.Drawing.Point(378, 145)
        Me.MoveDownButton.Name = "m_ButtonDown"
        Me.MoveDownButton.Size = New System.Drawing.Size(65, 21)
        Me.MoveDownButton.TabIndex = 6
        Me.MoveDownButton.Text = "Down"
        Me.MoveDownButton.UseVisualStyleBackColor = True
        '
        'MoveUpButton
        '
        Me.MoveUpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MoveUpButton.Enabled = False
        Me.MoveUpButton.Location = New System.Drawing.Point(378, 118)
        Me.MoveUpButton.Name = "m_ButtonUp"
        Me.MoveUpButton.Size = New System.Drawing.Size(65, 21)
        Me.MoveUpButton.TabIndex = 5
        Me.MoveUpButton.Text = "Up"
        Me.MoveUpButton.UseVisualStyleBackColor = True
        '
        'RemoveButton
        '
        Me.RemoveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RemoveButton.Enabled = False
        Me.RemoveButton.Location = New System.Drawing.Point(378, 83)
        Me.RemoveButton.Name = "m_ButtonDelete"
        Me.RemoveButton.Size = New System.Drawing.Size(65, 21)
        Me.RemoveButton.TabIndex = 4
        Me.RemoveButton.Text = "Delete"
        Me.RemoveButton.UseVisualStyleBackColor = True
        '
        'EditButton
        '
        Me.EditButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EditButton.Enabled = False
        Me.EditButton.Location = New System.Drawing.Point(378, 56)
        Me.EditButton.Name = "m_ButtonEdit"
        Me.EditButton.Size = New System.Drawing.Size(65, 21)
        Me.EditButton.TabIndex = 3
        Me.EditButton.Text = "Edit"
        Me.EditButton.UseVisualStyleBackColor = True
        '
        'AddMenu
        '
        Me.AddMenu.Name = "m_TreeContextMenu"
        Me.AddMenu.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.AddMenu.ShowImageMargin = False
        Me.AddMenu.Size = New System.Drawing.Size(36, 4)
        '
        'AddButton
        '
        Me.AddButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AddButton.Enabled = False
        Me.AddButton.Image = CType(resources.GetObject("m_ButtonAdd.Image"), System.Drawing.Image)
        Me.AddButton.Location = New System.Drawing.Point(378, 0)
        Me.AddButton.Name = "m_ButtonAdd"
        Me.AddButton.Size = New System.Drawing.Size(65, 23)
        Me.AddButton.TabIndex = 1
        Me.AddButton.Text = "Add"
        Me.AddButton.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.AddButton.UseVisualStyleBackColor = True
        '
        'HintLabel
        '
        Me.HintLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.HintLabel.AutoSize = True
        Me.HintLabel.Location = New System.Drawing.Point(-3, 275)
        Me.HintLabel.Name = "Label1"
        Me.HintLabel.Size = New System.Drawing.Size(318, 13)
        Me.HintLabel.TabIndex = 7
        Me.HintLabel.Text = "Add the possible questions, sub-queries, actions, etc. for this response."
        '
        'ToggleButton
        '
        Me.ToggleButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ToggleButton.Enabled = False
        Me.ToggleButton.Location = New System.Drawing.Point(378, 29)
        Me.ToggleButton.Name = "m_ButtonToggle"
        Me.ToggleButton.Size = New System.Drawing.Size(65, 21)
        Me.ToggleButton.TabIndex = 2
        Me.ToggleButton.Text = "Disable"
        Me.ToggleButton.UseVisualStyleBackColor = True
        '
        'RecordTreeEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ToggleButton)
        Me.Controls.Add(Me.HintLabel)
        Me.Controls.Add(Me.MoveDownButton)
        Me.Controls.Add(Me.MoveUpButton)
        Me.Controls.Add(Me.AddButton)
        Me.Controls.Add(Me.RemoveButton)
        Me.Controls.Add(Me.EditButton)
        Me.Controls.Add(Me.RecordTree)
        Me.Name = "RecordTreeEditor"
        Me.Size = New System.Drawing.Size(443, 288)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RecordTree As System.Windows.Forms.TreeView
    Friend WithEvents MoveDownButton As System.Windows.Forms.Button
    Friend WithEvents MoveUpButton As System.Windows.Forms.Button
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents RemoveButton As System.Windows.Forms.Button
    Friend WithEvents EditButton As System.Windows.Forms.Button
    Friend WithEvents IconList As System.Windows.Forms.ImageList
    Friend WithEvents AddMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents HintLabel As System.Windows.Forms.Label
    Friend WithEvents ToggleButton As System.Windows.Forms.Button
End Class
