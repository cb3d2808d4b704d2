<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EventLogFilterPanel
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EventLogFilterPanel))
        Me.ClearButton = New System.Windows.Forms.Button()
        Me.MenuButton = New System.Windows.Forms.Button()
        Me.EntryListView = New System.Windows.Forms.ListView()
        Me.MessageColumn = New System.Windows.Forms.ColumnHeader()
        Me.IconImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.EnableCheckBox = New System.Windows.Forms.CheckBox()
        Me.SelectionMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SelectAllMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeparatorMenuItem = New System.Windows.Forms.ToolStripSeparator()
        Me.SelectErrorMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectWarningMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectInformationMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectionMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'ClearButton
        '
        Me.ClearButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ClearButton.Enabled = False
        Me.ClearButton.Location = New System.Drawing.Point(320, 273)
        Me.ClearButton.Name = "ck"
        Me.ClearButton.Size = New System.Drawing.Size(65, 23)
        Me.ClearButton.TabIndex = 4
        Me.ClearButton.Text = "Clear"
        Me.ClearButton.UseVisualStyleBackColor = True
        '
        'MenuButton
        '
        Me.MenuButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MenuButton.Enabled = False
        Me.MenuButton.Image = CType(resources.GetObject("cj.Image"), System.Drawing.Image)
        Me.MenuButton.Location = New System.Drawing.Point(249, 273)
        Me.MenuButton.Name = "cj"
        Me.MenuButton.Size = New System.Drawing.Size(65, 23)
        Me.MenuButton.TabIndex = 3
        Me.MenuButton.Text = "Select"
        Me.MenuButton.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.MenuButton.UseVisualStyleBackColor = True
        '
        'EntryListView
        '
        Me.EntryListView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EntryListView.CheckBoxes = True
        Me.EntryListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.MessageColumn})
        Me.EntryListView.Enabled = False
        Me.EntryListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.EntryListView.HideSelection = False
        Me.EntryListView.Location = New System.Drawing.Point(20, 23)
        Me.EntryListView.MultiSelect = False
        Me.EntryListView.Name = "ComboBox1"
        Me.EntryListView.Size = New System.Drawing.Size(365, 244)
        Me.EntryListView.SmallImageList = Me.IconImageList
        Me.EntryListView.TabIndex = 2
        Me.EntryListView.UseCompatibleStateImageBehavior = False
        Me.EntryListView.View = System.Windows.Forms.View.Details
        '
        'MessageColumn
        '
        Me.MessageColumn.Width = 700
        '
        'IconImageList
        '
        Me.IconImageList.Images.AddRange(New System.Drawing.Image() {CType(resources.GetObject("error"), System.Drawing.Image), CType(resources.GetObject("info"), System.Drawing.Image), CType(resources.GetObject("warning"), System.Drawing.Image)})
        Me.IconImageList.TransparentColor = System.Drawing.Color.Fuchsia
        Me.IconImageList.Images.SetKeyName(0, "error")
        Me.IconImageList.Images.SetKeyName(1, "info")
        Me.IconImageList.Images.SetKeyName(2, "warning")
        '
        'InfoLabel
        '
        Me.InfoLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InfoLabel.Location = New System.Drawing.Point(0, 299)
        Me.InfoLabel.Name = "ay"
        Me.InfoLabel.Size = New System.Drawing.Size(385, 51)
        Me.InfoLabel.TabIndex = 1
        Me.InfoLabel.Text = resources.GetString("ay.Text")
        Me.InfoLabel.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'EnableCheckBox
        '
        Me.EnableCheckBox.AutoSize = True
        Me.EnableCheckBox.Location = New System.Drawing.Point(0, 0)
        Me.EnableCheckBox.Name = "ax"
        Me.EnableCheckBox.Size = New System.Drawing.Size(271, 17)
        Me.EnableCheckBox.TabIndex = 0
        Me.EnableCheckBox.Text = "Suppress event log messages based on message level"
        Me.EnableCheckBox.UseVisualStyleBackColor = True
        '
        'SelectionMenu
        '
        Me.SelectionMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SelectAllMenuItem, Me.SeparatorMenuItem, Me.SelectErrorMenuItem, Me.SelectWarningMenuItem, Me.SelectInformationMenuItem})
        Me.SelectionMenu.Name = "OpsViewContextMenu"
        Me.SelectionMenu.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.SelectionMenu.ShowImageMargin = False
        Me.SelectionMenu.Size = New System.Drawing.Size(143, 98)
        '
        'SelectAllMenuItem
        '
        Me.SelectAllMenuItem.Name = "SelectAllToolStripMenuItem"
        Me.SelectAllMenuItem.ShowShortcutKeys = False
        Me.SelectAllMenuItem.Size = New System.Drawing.Size(142, 22)
        Me.SelectAllMenuItem.Text = "Select &All"
        '
        'SeparatorMenuItem
        '
        Me.SeparatorMenuItem.Name = "ToolStripSeparator2"
        Me.SeparatorMenuItem.Size = New System.Drawing.Size(139, 6)
        '
        'SelectErrorMenuItem
        '
        Me.SelectErrorMenuItem.Name = "SelectErrorsToolStripMenuItem"
        Me.SelectErrorMenuItem.ShowShortcutKeys = False
        Me.SelectErrorMenuItem.Size = New System.Drawing.Size(142, 22)
        Me.SelectErrorMenuItem.Text = "Select &Errors"
        '
        'SelectWarningMenuItem
        '
        Me.SelectWarningMenuItem.Name = "SelectWarningsToolStripMenuItem"
        Me.SelectWarningMenuItem.ShowShortcutKeys = False
        Me.SelectWarningMenuItem.Size = New System.Drawing.Size(142, 22)
        Me.SelectWarningMenuItem.Text = "Select &Warnings"
        '
        'SelectInformationMenuItem
        '
        Me.SelectInformationMenuItem.Name = "SelectInformationsToolStripMenuItem"
        Me.SelectInformationMenuItem.ShowShortcutKeys = False
        Me.SelectInformationMenuItem.Size = New System.Drawing.Size(142, 22)
        Me.SelectInformationMenuItem.Text = "Select &Informations"
        '
        'EventLogsControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.ClearButton)
        Me.Controls.Add(Me.MenuButton)
        Me.Controls.Add(Me.EntryListView)
        Me.Controls.Add(Me.EnableCheckBox)
        Me.Controls.Add(Me.InfoLabel)
        Me.Name = "EventLogsControl"
        Me.Size = New System.Drawing.Size(385, 350)
        Me.Tag = StringTable.kn(-1842923948)
        Me.SelectionMenu.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents EnableCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents IconImageList As System.Windows.Forms.ImageList
    Friend WithEvents ClearButton As System.Windows.Forms.Button
    Friend WithEvents MenuButton As System.Windows.Forms.Button
    Friend WithEvents EntryListView As System.Windows.Forms.ListView
    Friend WithEvents MessageColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents SelectionMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents SelectAllMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SeparatorMenuItem As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SelectInformationMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelectWarningMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelectErrorMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
