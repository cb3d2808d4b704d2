Partial Public NotInheritable Class MainForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("As Reported", 3, 3)
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("As Currently Adjusted", 3, 3)
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("As Currently Adjusted", 3, 3)
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Sorting", 3, 3, New System.Windows.Forms.TreeNode() {TreeNode2, TreeNode3})
        Dim TreeNode5 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Group Break Breaks", 3, 3)
        Dim TreeNode6 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Detailed Adjustment Data", 2, 2)
        Dim TreeNode7 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Report Settings", 2, 2, New System.Windows.Forms.TreeNode() {TreeNode6})
        resources = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.TreeContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MainSplitContainer = New System.Windows.Forms.SplitContainer
        Me.TaskTableLayout = New System.Windows.Forms.TableLayoutPanel
        Me.TaskHeaderLabel = New System.Windows.Forms.Label
        Me.TaskSplitContainer = New System.Windows.Forms.SplitContainer
        Me.TaskTreeView = New System.Windows.Forms.TreeView
        Me.TaskImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.CaseListView = New System.Windows.Forms.ListView
        Me.CaseListColumn = New System.Windows.Forms.ColumnHeader
        Me.CaseListContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DetailTableLayout = New System.Windows.Forms.TableLayoutPanel
        Me.HeaderLabel = New System.Windows.Forms.Label
        Me.VersionLabel = New System.Windows.Forms.Label
        Me.StatusLabel = New System.Windows.Forms.Label
        Me.LegacyVersionLabel = New System.Windows.Forms.Label
        Me.ProgramListView = New System.Windows.Forms.ListView
        Me.ProgramColumn = New System.Windows.Forms.ColumnHeader
        Me.VersionColumn = New System.Windows.Forms.ColumnHeader
        Me.SetColumn = New System.Windows.Forms.ColumnHeader
        Me.DescriptionColumn = New System.Windows.Forms.ColumnHeader
        Me.ReleasedColumn = New System.Windows.Forms.ColumnHeader
        Me.ProgramContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ContentPanel = New System.Windows.Forms.Panel
        Me.FooterLabel = New System.Windows.Forms.Label
        Me.TitleLabel = New System.Windows.Forms.Label
        Me.ActionButton = New System.Windows.Forms.Button
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.StatusTextLabel = New System.Windows.Forms.ToolStripStatusLabel
        Me.MainTableLayout = New System.Windows.Forms.TableLayoutPanel
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.SwitchUserMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextCopyItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextPasteItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AbandonMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ReloadMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextCutItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextDeleteItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextSelectAllItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextRenameItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CaseOptionsMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AsReportedMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AsAdjustedMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SortingMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CaseOptionsSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.GroupBreaksMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DetailedDataMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ApplyChangesMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SavePrintMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextPropertiesItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BoldMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.UnderlineMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ViewMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OptionsMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FileCommandItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.FileEndSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.FileCommandItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.EditMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.EditCutItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EditCopyItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OpenMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ReplaceMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CopyMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveAsMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolsMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FindMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ReportMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.FindPanelMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PanelField1Item = New System.Windows.Forms.ToolStripMenuItem
        Me.PanelField2Item = New System.Windows.Forms.ToolStripMenuItem
        Me.PanelField3Item = New System.Windows.Forms.ToolStripMenuItem
        Me.PrintMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SortProgramItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RedoMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CutMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomInMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomOutMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.ExitMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomResetMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AboutMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.InvertSelectionItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DetectChangesItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RefreshQueryItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RefreshDiscardItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ViewMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.AlignLeftMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AlignRightMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SelectFrameItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PreviewPanelItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RecalcItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LanguageMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.ContentsMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AboutProgramItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip
        Me.ExportSplitButton = New System.Windows.Forms.ToolStripSplitButton
        Me.SortSplitButton = New System.Windows.Forms.ToolStripSplitButton
        Me.FindButton = New System.Windows.Forms.ToolStripButton
        Me.OptionsSplitButton = New System.Windows.Forms.ToolStripSplitButton
        Me.OptionsAsReportedItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OptionsAsAdjustedItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OptionsSortingItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OptionsSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.OptionsGroupBreaksItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OptionsDetailedItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ReportButton = New System.Windows.Forms.ToolStripButton
        Me.PasteButton = New System.Windows.Forms.ToolStripButton
        Me.PrintFormButton = New System.Windows.Forms.ToolStripButton
        Me.PrintButton = New System.Windows.Forms.ToolStripButton
        Me.EditButton = New System.Windows.Forms.ToolStripButton
        Me.AdvancedButton = New System.Windows.Forms.ToolStripButton
        Me.HelpToolButton = New System.Windows.Forms.ToolStripButton
        Me.ToolbarSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.MoreButton = New System.Windows.Forms.ToolStripButton
        Me.TrayMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RecentMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RefreshTimer = New System.Windows.Forms.Timer(Me.components)
        Dim TreeMenuItem As System.Windows.Forms.ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Dim CaseListMenuItem As System.Windows.Forms.ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Dim ProgramListMenuItem As System.Windows.Forms.ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Dim SaveCaseListItem As System.Windows.Forms.ToolStripMenuItem
        Dim FileSeparator1 As System.Windows.Forms.ToolStripSeparator = New System.Windows.Forms.ToolStripSeparator
        Dim FileSeparator2 As System.Windows.Forms.ToolStripSeparator = New System.Windows.Forms.ToolStripSeparator
        Dim EditSeparator1 As System.Windows.Forms.ToolStripSeparator = New System.Windows.Forms.ToolStripSeparator
        Dim EditSeparator2 As System.Windows.Forms.ToolStripSeparator = New System.Windows.Forms.ToolStripSeparator
        Dim ReportSeparator1 As System.Windows.Forms.ToolStripSeparator = New System.Windows.Forms.ToolStripSeparator
        Dim ReportSeparator2 As System.Windows.Forms.ToolStripSeparator = New System.Windows.Forms.ToolStripSeparator
        Dim ReportSeparator3 As System.Windows.Forms.ToolStripSeparator = New System.Windows.Forms.ToolStripSeparator
        Dim ReportSeparator4 As System.Windows.Forms.ToolStripSeparator = New System.Windows.Forms.ToolStripSeparator
        Dim ToolbarSeparator1 As System.Windows.Forms.ToolStripSeparator = New System.Windows.Forms.ToolStripSeparator
        Dim ToolbarSeparator2 As System.Windows.Forms.ToolStripSeparator = New System.Windows.Forms.ToolStripSeparator
        Dim ToolbarSeparator3 As System.Windows.Forms.ToolStripSeparator = New System.Windows.Forms.ToolStripSeparator
        Dim FileSeparator3 As System.Windows.Forms.ToolStripSeparator = New System.Windows.Forms.ToolStripSeparator
        Dim ViewSeparator1 As System.Windows.Forms.ToolStripSeparator = New System.Windows.Forms.ToolStripSeparator
        Dim ViewSeparator2 As System.Windows.Forms.ToolStripSeparator = New System.Windows.Forms.ToolStripSeparator
        SaveCaseListItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TreeContextMenu.SuspendLayout()
        Me.MainSplitContainer.Panel1.SuspendLayout()
        Me.MainSplitContainer.Panel2.SuspendLayout()
        Me.MainSplitContainer.SuspendLayout()
        Me.TaskTableLayout.SuspendLayout()
        Me.TaskSplitContainer.Panel1.SuspendLayout()
        Me.TaskSplitContainer.Panel2.SuspendLayout()
        Me.TaskSplitContainer.SuspendLayout()
        Me.CaseListContextMenu.SuspendLayout()
        Me.DetailTableLayout.SuspendLayout()
        Me.ProgramContextMenu.SuspendLayout()
        Me.ContentPanel.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.MainTableLayout.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.MainToolStrip.SuspendLayout()
        Me.TrayMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'TreeMenuItem
        '
        TreeMenuItem.Name = "TreeMenuItem"
        TreeMenuItem.Size = New System.Drawing.Size(116, 22)
        TreeMenuItem.Text = " "
        '
        'CaseListMenuItem
        '
        CaseListMenuItem.Name = "CaseListMenuItem"
        CaseListMenuItem.Size = New System.Drawing.Size(116, 22)
        CaseListMenuItem.Text = " "
        '
        'ProgramListMenuItem
        '
        ProgramListMenuItem.Name = "ProgramListMenuItem"
        ProgramListMenuItem.Size = New System.Drawing.Size(116, 22)
        ProgramListMenuItem.Text = " "
        '
        'FileSeparator1
        '
        FileSeparator1.Name = "FileSeparator1"
        FileSeparator1.Size = New System.Drawing.Size(183, 6)
        '
        'FileSeparator2
        '
        FileSeparator2.Name = "FileSeparator2"
        FileSeparator2.Size = New System.Drawing.Size(183, 6)
        '
        'EditSeparator1
        '
        EditSeparator1.Name = "EditSeparator1"
        EditSeparator1.Size = New System.Drawing.Size(161, 6)
        '
        'EditSeparator2
        '
        EditSeparator2.Name = "EditSeparator2"
        EditSeparator2.Size = New System.Drawing.Size(161, 6)
        '
        'ReportSeparator1
        '
        ReportSeparator1.Name = "ReportSeparator1"
        ReportSeparator1.Size = New System.Drawing.Size(183, 6)
        '
        'ReportSeparator2
        '
        ReportSeparator2.Name = "ReportSeparator2"
        ReportSeparator2.Size = New System.Drawing.Size(183, 6)
        '
        'ReportSeparator3
        '
        ReportSeparator3.Name = "ReportSeparator3"
        ReportSeparator3.Size = New System.Drawing.Size(183, 6)
        '
        'ReportSeparator4
        '
        ReportSeparator4.Name = "ReportSeparator4"
        ReportSeparator4.Size = New System.Drawing.Size(183, 6)
        '
        'ToolbarSeparator1
        '
        ToolbarSeparator1.Name = "ToolbarSeparator1"
        ToolbarSeparator1.Size = New System.Drawing.Size(6, 56)
        '
        'ToolbarSeparator2
        '
        ToolbarSeparator2.Name = "ToolbarSeparator2"
        ToolbarSeparator2.Size = New System.Drawing.Size(6, 56)
        '
        'ToolbarSeparator3
        '
        ToolbarSeparator3.Name = "ToolbarSeparator3"
        ToolbarSeparator3.Size = New System.Drawing.Size(6, 56)
        '
        'FileSeparator3
        '
        FileSeparator3.Name = "FileSeparator3"
        FileSeparator3.Size = New System.Drawing.Size(183, 6)
        '
        'ViewSeparator1
        '
        ViewSeparator1.Name = "ViewSeparator1"
        ViewSeparator1.Size = New System.Drawing.Size(223, 6)
        '
        'ViewSeparator2
        '
        ViewSeparator2.Name = "ViewSeparator2"
        ViewSeparator2.Size = New System.Drawing.Size(223, 6)
        '
        'SaveCaseListItem
        '
        SaveCaseListItem.Name = "SaveCaseListItem"
        SaveCaseListItem.Size = New System.Drawing.Size(117, 22)
        SaveCaseListItem.Text = "Save as &Case List"
        '
        'TreeContextMenu
        '
        Me.TreeContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {TreeMenuItem})
        Me.TreeContextMenu.Name = "TreeContextMenu"
        Me.TreeContextMenu.Size = New System.Drawing.Size(117, 26)
        '
        'MainSplitContainer
        '
        Me.MainSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSplitContainer.Location = New System.Drawing.Point(0, 81)
        Me.MainSplitContainer.Margin = New System.Windows.Forms.Padding(0)
        Me.MainSplitContainer.Name = "MainSplitContainer"
        '
        'MainSplitContainer.Panel1
        '
        Me.MainSplitContainer.Panel1.Controls.Add(Me.TaskTableLayout)
        '
        'MainSplitContainer.Panel2
        '
        Me.MainSplitContainer.Panel2.Controls.Add(Me.DetailTableLayout)
        Me.MainSplitContainer.Size = New System.Drawing.Size(855, 489)
        Me.MainSplitContainer.SplitterDistance = 236
        Me.MainSplitContainer.TabIndex = 0
        Me.MainSplitContainer.TabStop = False
        '
        'TaskTableLayout
        '
        Me.TaskTableLayout.ColumnCount = 1
        Me.TaskTableLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TaskTableLayout.Controls.Add(Me.TaskHeaderLabel, 0, 0)
        Me.TaskTableLayout.Controls.Add(Me.TaskSplitContainer, 0, 1)
        Me.TaskTableLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TaskTableLayout.Location = New System.Drawing.Point(0, 0)
        Me.TaskTableLayout.Name = "TaskTableLayout"
        Me.TaskTableLayout.RowCount = 2
        Me.TaskTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TaskTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TaskTableLayout.Size = New System.Drawing.Size(236, 489)
        Me.TaskTableLayout.TabIndex = 2
        '
        'TaskHeaderLabel
        '
        Me.TaskHeaderLabel.BackColor = System.Drawing.Color.Transparent
        Me.TaskHeaderLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TaskHeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.TaskHeaderLabel.Location = New System.Drawing.Point(0, 0)
        Me.TaskHeaderLabel.Margin = New System.Windows.Forms.Padding(0, 0, 0, 3)
        Me.TaskHeaderLabel.Name = "TaskHeaderLabel"
        Me.TaskHeaderLabel.Size = New System.Drawing.Size(236, 18)
        Me.TaskHeaderLabel.TabIndex = 1
        Me.TaskHeaderLabel.Text = "  User-Defined Report Tasks"
        Me.TaskHeaderLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TaskSplitContainer
        '
        Me.TaskSplitContainer.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TaskSplitContainer.Location = New System.Drawing.Point(0, 21)
        Me.TaskSplitContainer.Margin = New System.Windows.Forms.Padding(0)
        Me.TaskSplitContainer.Name = "TaskSplitContainer"
        Me.TaskSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'TaskSplitContainer.Panel1
        '
        Me.TaskSplitContainer.Panel1.Controls.Add(Me.TaskTreeView)
        '
        'TaskSplitContainer.Panel2
        '
        Me.TaskSplitContainer.Panel2.Controls.Add(Me.CaseListView)
        Me.TaskSplitContainer.Size = New System.Drawing.Size(236, 468)
        Me.TaskSplitContainer.SplitterDistance = 153
        Me.TaskSplitContainer.TabIndex = 4
        Me.TaskSplitContainer.TabStop = False
        '
        'TaskTreeView
        '
        Me.TaskTreeView.AllowDrop = True
        Me.TaskTreeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TaskTreeView.HideSelection = False
        Me.TaskTreeView.ImageIndex = 0
        Me.TaskTreeView.ImageList = Me.TaskImageList
        Me.TaskTreeView.Location = New System.Drawing.Point(0, 0)
        Me.TaskTreeView.Margin = New System.Windows.Forms.Padding(0)
        Me.TaskTreeView.Name = "TaskTreeView"
        TreeNode1.ContextMenuStrip = Me.TreeContextMenu
        TreeNode1.ImageIndex = 3
        TreeNode1.Name = "asNode"
        TreeNode1.SelectedImageIndex = 3
        TreeNode1.Tag = "system"
        TreeNode1.Text = "As Reported"
        TreeNode2.ContextMenuStrip = Me.TreeContextMenu
        TreeNode2.ImageIndex = 3
        TreeNode2.Name = "asAdj"
        TreeNode2.SelectedImageIndex = 3
        TreeNode2.Tag = "current"
        TreeNode2.Text = "As Currently Adjusted"
        TreeNode3.ContextMenuStrip = Me.TreeContextMenu
        TreeNode3.ImageIndex = 3
        TreeNode3.Name = "asAdj"
        TreeNode3.SelectedImageIndex = 3
        TreeNode3.Tag = "current"
        TreeNode3.Text = "As Currently Adjusted"
        TreeNode4.ContextMenuStrip = Me.TreeContextMenu
        TreeNode4.ImageIndex = 3
        TreeNode4.Name = "asAdj"
        TreeNode4.SelectedImageIndex = 3
        TreeNode4.Tag = "current"
        TreeNode4.Text = "Sorting"
        TreeNode5.ContextMenuStrip = Me.TreeContextMenu
        TreeNode5.ImageIndex = 3
        TreeNode5.Name = "asAdj"
        TreeNode5.SelectedImageIndex = 3
        TreeNode5.Tag = "current"
        TreeNode5.Text = "Group Break Breaks"
        TreeNode6.ContextMenuStrip = Me.TreeContextMenu
        TreeNode6.ImageIndex = 2
        TreeNode6.Name = "asDetail"
        TreeNode6.SelectedImageIndex = 2
        TreeNode6.Tag = "detail"
        TreeNode6.Text = "Detailed Adjustment Data"
        TreeNode7.ContextMenuStrip = Me.TreeContextMenu
        TreeNode7.ImageIndex = 2
        TreeNode7.Name = "asDetail"
        TreeNode7.SelectedImageIndex = 2
        TreeNode7.Tag = "detail"
        TreeNode7.Text = "Report Settings"
        Me.TaskTreeView.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode4, TreeNode5, TreeNode7})
        Me.TaskTreeView.SelectedImageIndex = 0
        Me.TaskTreeView.Size = New System.Drawing.Size(236, 153)
        Me.TaskTreeView.TabIndex = 2
        '
        'TaskImageList
        '
        Me.TaskImageList.ImageStream = CType(resources.GetObject("ett.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.TaskImageList.TransparentColor = System.Drawing.Color.Fuchsia
        Me.TaskImageList.Images.SetKeyName(0, "shape_align_center.png")
        Me.TaskImageList.Images.SetKeyName(1, "shape_square.png")
        Me.TaskImageList.Images.SetKeyName(2, "arrow_turn_right.png")
        Me.TaskImageList.Images.SetKeyName(3, "page.png")
        Me.TaskImageList.Images.SetKeyName(4, "shape_align_center.png")
        Me.TaskImageList.Images.SetKeyName(5, "shadow.png")
        '
        'CaseListView
        '
        Me.CaseListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CaseListColumn})
        Me.CaseListView.ContextMenuStrip = Me.CaseListContextMenu
        Me.CaseListView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CaseListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.CaseListView.HideSelection = False
        Me.CaseListView.LabelWrap = False
        Me.CaseListView.Location = New System.Drawing.Point(0, 0)
        Me.CaseListView.Margin = New System.Windows.Forms.Padding(0)
        Me.CaseListView.Name = "CaseListView"
        Me.CaseListView.ShowGroups = False
        Me.CaseListView.Size = New System.Drawing.Size(236, 311)
        Me.CaseListView.SmallImageList = Me.TaskImageList
        Me.CaseListView.TabIndex = 3
        Me.CaseListView.UseCompatibleStateImageBehavior = False
        Me.CaseListView.View = System.Windows.Forms.View.Details
        Me.CaseListView.VirtualMode = True
        '
        'CaseListColumn
        '
        Me.CaseListColumn.Text = "Available Case Lists"
        '
        'CaseListContextMenu
        '
        Me.CaseListContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {CaseListMenuItem})
        Me.CaseListContextMenu.Name = "CaseListContextMenu"
        Me.CaseListContextMenu.Size = New System.Drawing.Size(117, 26)
        '
        'DetailTableLayout
        '
        Me.DetailTableLayout.ColumnCount = 1
        Me.DetailTableLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.DetailTableLayout.Controls.Add(Me.HeaderLabel, 0, 0)
        Me.DetailTableLayout.Controls.Add(Me.VersionLabel, 0, 1)
        Me.DetailTableLayout.Controls.Add(Me.StatusLabel, 0, 2)
        Me.DetailTableLayout.Controls.Add(Me.LegacyVersionLabel, 0, 3)
        Me.DetailTableLayout.Controls.Add(Me.ProgramListView, 0, 4)
        Me.DetailTableLayout.Controls.Add(Me.ContentPanel, 0, 5)
        Me.DetailTableLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailTableLayout.Location = New System.Drawing.Point(0, 0)
        Me.DetailTableLayout.Name = "DetailTableLayout"
        Me.DetailTableLayout.RowCount = 6
        Me.DetailTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.DetailTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.DetailTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.DetailTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.DetailTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.DetailTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.DetailTableLayout.Size = New System.Drawing.Size(615, 489)
        Me.DetailTableLayout.TabIndex = 2
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HeaderLabel.AutoEllipsis = True
        Me.HeaderLabel.BackColor = System.Drawing.SystemColors.Highlight
        Me.HeaderLabel.Font = New System.Drawing.Font("Trebuchet MS", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HeaderLabel.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.HeaderLabel.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.HeaderLabel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderLabel.Margin = New System.Windows.Forms.Padding(0, 0, 0, 3)
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Size = New System.Drawing.Size(615, 18)
        Me.HeaderLabel.TabIndex = 1
        Me.HeaderLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'VersionLabel
        '
        Me.VersionLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.VersionLabel.AutoEllipsis = True
        Me.VersionLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.VersionLabel.ForeColor = System.Drawing.Color.Black
        Me.VersionLabel.Image = CType(resources.GetObject("erz.Image"), System.Drawing.Image)
        Me.VersionLabel.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.VersionLabel.Location = New System.Drawing.Point(0, 21)
        Me.VersionLabel.Margin = New System.Windows.Forms.Padding(0)
        Me.VersionLabel.Name = "VersionLabel"
        Me.VersionLabel.Padding = New System.Windows.Forms.Padding(3, 4, 0, 0)
        Me.VersionLabel.Size = New System.Drawing.Size(615, 23)
        Me.VersionLabel.TabIndex = 5
        Me.VersionLabel.Text = "Version 6-3"
        Me.VersionLabel.Visible = False
        '
        'StatusLabel
        '
        Me.StatusLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StatusLabel.AutoEllipsis = True
        Me.StatusLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(231, Byte), Integer))
        Me.StatusLabel.ForeColor = System.Drawing.Color.Black
        Me.StatusLabel.Image = CType(resources.GetObject("erv.Image"), System.Drawing.Image)
        Me.StatusLabel.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.StatusLabel.Location = New System.Drawing.Point(0, 44)
        Me.StatusLabel.Margin = New System.Windows.Forms.Padding(0)
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(3, 4, 0, 0)
        Me.StatusLabel.Size = New System.Drawing.Size(615, 23)
        Me.StatusLabel.TabIndex = 2
        Me.StatusLabel.Text = "v6-2"
        Me.StatusLabel.Visible = False
        '
        'LegacyVersionLabel
        '
        Me.LegacyVersionLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LegacyVersionLabel.AutoEllipsis = True
        Me.LegacyVersionLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(208, Byte), Integer), CType(CType(208, Byte), Integer))
        Me.LegacyVersionLabel.ForeColor = System.Drawing.Color.Black
        Me.LegacyVersionLabel.Image = CType(resources.GetObject("ess.Image"), System.Drawing.Image)
        Me.LegacyVersionLabel.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.LegacyVersionLabel.Location = New System.Drawing.Point(0, 67)
        Me.LegacyVersionLabel.Margin = New System.Windows.Forms.Padding(0)
        Me.LegacyVersionLabel.Name = "LegacyVersionLabel"
        Me.LegacyVersionLabel.Padding = New System.Windows.Forms.Padding(3, 4, 0, 0)
        Me.LegacyVersionLabel.Size = New System.Drawing.Size(615, 23)
        Me.LegacyVersionLabel.TabIndex = 4
        Me.LegacyVersionLabel.Text = "v5-4 and Earlier"
        Me.LegacyVersionLabel.Visible = False
        '
        'ProgramListView
        '
        Me.ProgramListView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgramListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ProgramColumn, Me.VersionColumn, Me.SetColumn, Me.DescriptionColumn, Me.ReleasedColumn})
        Me.ProgramListView.ContextMenuStrip = Me.ProgramContextMenu
        Me.ProgramListView.FullRowSelect = True
        Me.ProgramListView.HideSelection = False
        Me.ProgramListView.Location = New System.Drawing.Point(0, 90)
        Me.ProgramListView.Margin = New System.Windows.Forms.Padding(0)
        Me.ProgramListView.Name = "ProgramListView"
        Me.ProgramListView.Size = New System.Drawing.Size(615, 340)
        Me.ProgramListView.TabIndex = 0
        Me.ProgramListView.UseCompatibleStateImageBehavior = False
        Me.ProgramListView.View = System.Windows.Forms.View.Details
        '
        'ProgramColumn
        '
        Me.ProgramColumn.Text = "Program"
        Me.ProgramColumn.Width = 150
        '
        'VersionColumn
        '
        Me.VersionColumn.Text = "Version"
        Me.VersionColumn.Width = 59
        '
        'SetColumn
        '
        Me.SetColumn.Text = "Set"
        Me.SetColumn.Width = 50
        '
        'DescriptionColumn
        '
        Me.DescriptionColumn.Text = "Description"
        Me.DescriptionColumn.Width = 150
        '
        'ReleasedColumn
        '
        Me.ReleasedColumn.Text = "Date Released"
        Me.ReleasedColumn.Width = 150
        '
        'ProgramContextMenu
        '
        Me.ProgramContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {ProgramListMenuItem})
        Me.ProgramContextMenu.Name = "ProgramContextMenu"
        Me.ProgramContextMenu.Size = New System.Drawing.Size(117, 26)
        '
        'ContentPanel
        '
        Me.ContentPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ContentPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ContentPanel.Controls.Add(Me.FooterLabel)
        Me.ContentPanel.Controls.Add(Me.TitleLabel)
        Me.ContentPanel.Controls.Add(Me.ActionButton)
        Me.ContentPanel.Location = New System.Drawing.Point(0, 430)
        Me.ContentPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.ContentPanel.Name = "ContentPanel"
        Me.ContentPanel.Size = New System.Drawing.Size(615, 59)
        Me.ContentPanel.TabIndex = 3
        Me.ContentPanel.Visible = False
        '
        'FooterLabel
        '
        Me.FooterLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FooterLabel.Location = New System.Drawing.Point(3, 22)
        Me.FooterLabel.Name = "FooterLabel"
        Me.FooterLabel.Size = New System.Drawing.Size(472, 31)
        Me.FooterLabel.TabIndex = 4
        Me.FooterLabel.Text = "This routine will ask many questions using a walkthough. Answer each question and " & _
            "you will be taken to the next step. "
        '
        'TitleLabel
        '
        Me.TitleLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TitleLabel.AutoEllipsis = True
        Me.TitleLabel.Location = New System.Drawing.Point(3, 6)
        Me.TitleLabel.Name = "TitleLabel"
        Me.TitleLabel.Size = New System.Drawing.Size(472, 16)
        Me.TitleLabel.TabIndex = 3
        Me.TitleLabel.Text = "There are no changes to report. Return to the editing grid...."
        '
        'ActionButton
        '
        Me.ActionButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ActionButton.Image = CType(resources.GetObject("erw.Image"), System.Drawing.Image)
        Me.ActionButton.Location = New System.Drawing.Point(481, 3)
        Me.ActionButton.Name = "ActionButton"
        Me.ActionButton.Size = New System.Drawing.Size(129, 50)
        Me.ActionButton.TabIndex = 2
        Me.ActionButton.Text = "Export to CSV File..."
        Me.ActionButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ActionButton.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusTextLabel})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 570)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.StatusStrip1.Size = New System.Drawing.Size(855, 22)
        Me.StatusStrip1.TabIndex = 1
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'StatusTextLabel
        '
        Me.StatusTextLabel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.StatusTextLabel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.StatusTextLabel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.StatusTextLabel.ImageTransparentColor = System.Drawing.Color.Fuchsia
        Me.StatusTextLabel.Name = "StatusTextLabel"
        Me.StatusTextLabel.Size = New System.Drawing.Size(840, 17)
        Me.StatusTextLabel.Spring = True
        Me.StatusTextLabel.Text = "Select a remedy type from the category pane on the left...."
        Me.StatusTextLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'MainTableLayout
        '
        Me.MainTableLayout.ColumnCount = 1
        Me.MainTableLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainTableLayout.Controls.Add(Me.MenuStrip1, 0, 0)
        Me.MainTableLayout.Controls.Add(Me.MainToolStrip, 0, 1)
        Me.MainTableLayout.Controls.Add(Me.MainSplitContainer, 0, 2)
        Me.MainTableLayout.Controls.Add(Me.StatusStrip1, 0, 3)
        Me.MainTableLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainTableLayout.Location = New System.Drawing.Point(0, 0)
        Me.MainTableLayout.Name = "MainTableLayout"
        Me.MainTableLayout.RowCount = 3
        Me.MainTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.MainTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.MainTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.MainTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.MainTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.MainTableLayout.Size = New System.Drawing.Size(855, 592)
        Me.MainTableLayout.TabIndex = 2
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MenuStrip1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.MenuStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileMenu, Me.EditMenu, Me.ReportMenu, Me.ViewMenu, Me.HelpMenu})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Padding = New System.Windows.Forms.Padding(6, 2, 0, 4)
        Me.MenuStrip1.Size = New System.Drawing.Size(855, 25)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileMenu
        '
        Me.FileMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SwitchUserMenuItem, FileSeparator1, Me.ContextCopyItem, Me.ContextPropertiesItem, FileSeparator3, Me.ViewMenuItem, Me.OptionsMenuItem, FileSeparator2, Me.FileCommandItem1, Me.FileEndSeparator, Me.FileCommandItem2})
        Me.FileMenu.Name = "FileMenu"
        Me.FileMenu.Size = New System.Drawing.Size(37, 19)
        Me.FileMenu.Text = "&File"
        '
        'SwitchUserMenuItem
        '
        Me.SwitchUserMenuItem.Name = "SwitchUserMenuItem"
        Me.SwitchUserMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.SwitchUserMenuItem.Text = "Switch &User"
        '
        'ContextCopyItem
        '
        Me.ContextCopyItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContextPasteItem, Me.AbandonMenuItem, Me.CaseOptionsMenuItem, Me.ReloadMenuItem, Me.ContextCutItem, Me.ContextDeleteItem, Me.ContextSelectAllItem, Me.ContextRenameItem, Me.ApplyChangesMenuItem, Me.SavePrintMenuItem})
        Me.ContextCopyItem.Name = "ContextCopyItem"
        Me.ContextCopyItem.Size = New System.Drawing.Size(186, 22)
        Me.ContextCopyItem.Text = "Accept Changes"
        '
        'ContextPasteItem
        '
        Me.ContextPasteItem.Name = "ContextPasteItem"
        Me.ContextPasteItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.ContextPasteItem.Size = New System.Drawing.Size(247, 22)
        Me.ContextPasteItem.Text = "&Save Changes"
        '
        'AbandonMenuItem
        '
        Me.AbandonMenuItem.Name = "AbandonMenuItem"
        Me.AbandonMenuItem.Size = New System.Drawing.Size(247, 22)
        Me.AbandonMenuItem.Text = "Abandon Changes and &Exit"
        '
        'ReloadMenuItem
        '
        Me.ReloadMenuItem.Name = "ReloadMenuItem"
        Me.ReloadMenuItem.Size = New System.Drawing.Size(247, 22)
        Me.ReloadMenuItem.Text = "&Reload Data from Database"
        '
        'ContextCutItem
        '
        Me.ContextCutItem.Name = "ContextCutItem"
        Me.ContextCutItem.Size = New System.Drawing.Size(247, 22)
        Me.ContextCutItem.Text = "Reload/Overwrite Data from R3"
        '
        'ContextDeleteItem
        '
        Me.ContextDeleteItem.Name = "ContextDeleteItem"
        Me.ContextDeleteItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.ContextDeleteItem.Size = New System.Drawing.Size(247, 22)
        Me.ContextDeleteItem.Text = "Load &Case List File..."
        '
        'ContextSelectAllItem
        '
        Me.ContextSelectAllItem.Name = "ContextSelectAllItem"
        Me.ContextSelectAllItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.M), System.Windows.Forms.Keys)
        Me.ContextSelectAllItem.Size = New System.Drawing.Size(247, 22)
        Me.ContextSelectAllItem.Text = "Merge Case List File..."
        '
        'ContextRenameItem
        '
        Me.ContextRenameItem.Name = "ContextRenameItem"
        Me.ContextRenameItem.Size = New System.Drawing.Size(247, 22)
        Me.ContextRenameItem.Text = "Edit"
        '
        'CaseOptionsMenuItem
        '
        Me.CaseOptionsMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AsReportedMenuItem, Me.AsAdjustedMenuItem, Me.SortingMenuItem, Me.CaseOptionsSeparator, Me.GroupBreaksMenuItem, Me.DetailedDataMenuItem})
        Me.CaseOptionsMenuItem.Name = "CaseOptionsMenuItem"
        Me.CaseOptionsMenuItem.Size = New System.Drawing.Size(247, 22)
        Me.CaseOptionsMenuItem.Text = "&Options"
        '
        'AsReportedMenuItem
        '
        Me.AsReportedMenuItem.Name = "AsReportedMenuItem"
        Me.AsReportedMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.AsReportedMenuItem.Text = "As Reported"
        '
        'AsAdjustedMenuItem
        '
        Me.AsAdjustedMenuItem.Name = "AsAdjustedMenuItem"
        Me.AsAdjustedMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.AsAdjustedMenuItem.Text = "As Currently Adjusted"
        '
        'SortingMenuItem
        '
        Me.SortingMenuItem.Name = "SortingMenuItem"
        Me.SortingMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.SortingMenuItem.Text = "Sorting"
        '
        'CaseOptionsSeparator
        '
        Me.CaseOptionsSeparator.Name = "CaseOptionsSeparator"
        Me.CaseOptionsSeparator.Size = New System.Drawing.Size(188, 6)
        '
        'GroupBreaksMenuItem
        '
        Me.GroupBreaksMenuItem.Name = "GroupBreaksMenuItem"
        Me.GroupBreaksMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.GroupBreaksMenuItem.Text = "Group Break Breaks"
        '
        'DetailedDataMenuItem
        '
        Me.DetailedDataMenuItem.Name = "DetailedDataMenuItem"
        Me.DetailedDataMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.DetailedDataMenuItem.Text = "Detailed Adjustment Data"
        '
        'ApplyChangesMenuItem
        '
        Me.ApplyChangesMenuItem.Name = "ApplyChangesMenuItem"
        Me.ApplyChangesMenuItem.Size = New System.Drawing.Size(247, 22)
        Me.ApplyChangesMenuItem.Text = "&Apply Changes to R3"
        '
        'SavePrintMenuItem
        '
        Me.SavePrintMenuItem.Name = "SavePrintMenuItem"
        Me.SavePrintMenuItem.Size = New System.Drawing.Size(247, 22)
        Me.SavePrintMenuItem.Text = "Save and Print"
        '
        'ContextPropertiesItem
        '
        Me.ContextPropertiesItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BoldMenuItem, Me.UnderlineMenuItem})
        Me.ContextPropertiesItem.Name = "ContextPropertiesItem"
        Me.ContextPropertiesItem.Size = New System.Drawing.Size(186, 22)
        Me.ContextPropertiesItem.Text = "Save as Report Case"
        '
        'BoldMenuItem
        '
        Me.BoldMenuItem.Name = "BoldMenuItem"
        Me.BoldMenuItem.Size = New System.Drawing.Size(117, 22)
        Me.BoldMenuItem.Text = "Save as Crystal"
        '
        'UnderlineMenuItem
        '
        Me.UnderlineMenuItem.Name = "UnderlineMenuItem"
        Me.UnderlineMenuItem.Size = New System.Drawing.Size(117, 22)
        Me.UnderlineMenuItem.Text = "Edit"
        '
        'ViewMenuItem
        '
        Me.ViewMenuItem.Name = "ViewMenuItem"
        Me.ViewMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.ViewMenuItem.Text = "Print Report Case"
        '
        'OptionsMenuItem
        '
        Me.OptionsMenuItem.Name = "OptionsMenuItem"
        Me.OptionsMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.OptionsMenuItem.Text = ""
        '
        'FileCommandItem1
        '
        Me.FileCommandItem1.Name = "FileCommandItem1"
        Me.FileCommandItem1.Size = New System.Drawing.Size(186, 22)
        Me.FileCommandItem1.Text = ""
        '
        'FileEndSeparator
        '
        Me.FileEndSeparator.Name = "FileEndSeparator"
        Me.FileEndSeparator.Size = New System.Drawing.Size(183, 6)
        '
        'FileCommandItem2
        '
        Me.FileCommandItem2.Name = "FileCommandItem2"
        Me.FileCommandItem2.Size = New System.Drawing.Size(186, 22)
        Me.FileCommandItem2.Text = ""
        '
        'EditMenu
        '
        Me.EditMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditCutItem, Me.EditCopyItem, Me.OpenMenuItem, Me.ReplaceMenuItem, Me.CopyMenuItem, EditSeparator1, Me.SaveMenuItem, Me.SaveAsMenuItem, EditSeparator2, Me.ToolsMenuItem, Me.FindMenuItem})
        Me.EditMenu.Name = "EditMenu"
        Me.EditMenu.Size = New System.Drawing.Size(39, 19)
        Me.EditMenu.Text = ""
        '
        'EditCutItem
        '
        Me.EditCutItem.Name = "EditCutItem"
        Me.EditCutItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
        Me.EditCutItem.Size = New System.Drawing.Size(164, 22)
        Me.EditCutItem.Text = "Send"
        '
        'EditCopyItem
        '
        Me.EditCopyItem.Name = "EditCopyItem"
        Me.EditCopyItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.EditCopyItem.Size = New System.Drawing.Size(164, 22)
        Me.EditCopyItem.Text = "Print"
        '
        'OpenMenuItem
        '
        Me.OpenMenuItem.Name = "OpenMenuItem"
        Me.OpenMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.OpenMenuItem.Size = New System.Drawing.Size(164, 22)
        Me.OpenMenuItem.Text = "Print"
        '
        'ReplaceMenuItem
        '
        Me.ReplaceMenuItem.Name = "ReplaceMenuItem"
        Me.ReplaceMenuItem.Size = New System.Drawing.Size(164, 22)
        Me.ReplaceMenuItem.Text = ""
        '
        'CopyMenuItem
        '
        Me.CopyMenuItem.Name = "CopyMenuItem"
        Me.CopyMenuItem.Size = New System.Drawing.Size(164, 22)
        Me.CopyMenuItem.Text = "Edit"
        '
        'SaveMenuItem
        '
        Me.SaveMenuItem.Name = "SaveMenuItem"
        Me.SaveMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.SaveMenuItem.Size = New System.Drawing.Size(164, 22)
        Me.SaveMenuItem.Text = ""
        '
        'SaveAsMenuItem
        '
        Me.SaveAsMenuItem.Name = "SaveAsMenuItem"
        Me.SaveAsMenuItem.Size = New System.Drawing.Size(164, 22)
        Me.SaveAsMenuItem.Text = ""
        '
        'ToolsMenuItem
        '
        Me.ToolsMenuItem.Name = "ToolsMenuItem"
        Me.ToolsMenuItem.Size = New System.Drawing.Size(164, 22)
        Me.ToolsMenuItem.Text = "Save and Print"
        '
        'FindMenuItem
        '
        Me.FindMenuItem.Name = "FindMenuItem"
        Me.FindMenuItem.Size = New System.Drawing.Size(164, 22)
        Me.FindMenuItem.Text = ""
        '
        'ReportMenu
        '
        Me.ReportMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FindPanelMenuItem, ReportSeparator1, Me.PrintMenuItem, ReportSeparator2, Me.AboutMenuItem, Me.InvertSelectionItem, ReportSeparator3, Me.DetectChangesItem, Me.RefreshQueryItem, ReportSeparator4, Me.RefreshDiscardItem})
        Me.ReportMenu.Name = "ReportMenu"
        Me.ReportMenu.Size = New System.Drawing.Size(44, 19)
        Me.ReportMenu.Text = "&Edit"
        '
        'FindPanelMenuItem
        '
        Me.FindPanelMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PanelField1Item, Me.PanelField2Item, Me.PanelField3Item})
        Me.FindPanelMenuItem.Name = "FindPanelMenuItem"
        Me.FindPanelMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.FindPanelMenuItem.Text = "Find"
        '
        'PanelField1Item
        '
        Me.PanelField1Item.Checked = True
        Me.PanelField1Item.CheckState = System.Windows.Forms.CheckState.Checked
        Me.PanelField1Item.Name = "PanelField1Item"
        Me.PanelField1Item.Size = New System.Drawing.Size(94, 22)
        Me.PanelField1Item.Tag = "DefaultPanel"
        Me.PanelField1Item.Text = "Field &1"
        '
        'PanelField2Item
        '
        Me.PanelField2Item.Name = "PanelField2Item"
        Me.PanelField2Item.Size = New System.Drawing.Size(94, 22)
        Me.PanelField2Item.Tag = "OptionsPanel"
        Me.PanelField2Item.Text = "Field &2"
        '
        'PanelField3Item
        '
        Me.PanelField3Item.Name = "PanelField3Item"
        Me.PanelField3Item.Size = New System.Drawing.Size(94, 22)
        Me.PanelField3Item.Tag = "DetailsPanel"
        Me.PanelField3Item.Text = "Field &3"
        '
        'PrintMenuItem
        '
        Me.PrintMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SortProgramItem, Me.RedoMenuItem, Me.CutMenuItem, Me.ZoomInMenuItem, Me.ZoomOutMenuItem, Me.MenuSeparator, Me.ExitMenuItem, Me.ZoomResetMenuItem})
        Me.PrintMenuItem.Name = "PrintMenuItem"
        Me.PrintMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.PrintMenuItem.Text = "Print Setup Form"
        '
        'SortProgramItem
        '
        Me.SortProgramItem.Checked = True
        Me.SortProgramItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.SortProgramItem.Name = "SortProgramItem"
        Me.SortProgramItem.Size = New System.Drawing.Size(136, 22)
        Me.SortProgramItem.Tag = "DetailsPanel"
        Me.SortProgramItem.Text = "Program"
        '
        'RedoMenuItem
        '
        Me.RedoMenuItem.Name = "RedoMenuItem"
        Me.RedoMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.RedoMenuItem.Tag = "DefaultPanel"
        Me.RedoMenuItem.Text = "Version"
        '
        'CutMenuItem
        '
        Me.CutMenuItem.Name = "CutMenuItem"
        Me.CutMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.CutMenuItem.Tag = "OptionsPanel"
        Me.CutMenuItem.Text = "Set"
        '
        'ZoomInMenuItem
        '
        Me.ZoomInMenuItem.Name = "ZoomInMenuItem"
        Me.ZoomInMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.ZoomInMenuItem.Tag = ""
        Me.ZoomInMenuItem.Text = "Description"
        '
        'ZoomOutMenuItem
        '
        Me.ZoomOutMenuItem.Name = "ZoomOutMenuItem"
        Me.ZoomOutMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.ZoomOutMenuItem.Tag = ""
        Me.ZoomOutMenuItem.Text = "Date Released"
        '
        'MenuSeparator
        '
        Me.MenuSeparator.Name = "MenuSeparator"
        Me.MenuSeparator.Size = New System.Drawing.Size(133, 6)
        '
        'ExitMenuItem
        '
        Me.ExitMenuItem.Checked = True
        Me.ExitMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ExitMenuItem.Name = "ExitMenuItem"
        Me.ExitMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.ExitMenuItem.Text = ""
        '
        'ZoomResetMenuItem
        '
        Me.ZoomResetMenuItem.Name = "ZoomResetMenuItem"
        Me.ZoomResetMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.ZoomResetMenuItem.Text = ""
        '
        'AboutMenuItem
        '
        Me.AboutMenuItem.Checked = True
        Me.AboutMenuItem.CheckOnClick = True
        Me.AboutMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.AboutMenuItem.Name = "AboutMenuItem"
        Me.AboutMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.AboutMenuItem.Text = "Select All"
        '
        'InvertSelectionItem
        '
        Me.InvertSelectionItem.CheckOnClick = True
        Me.InvertSelectionItem.Name = "InvertSelectionItem"
        Me.InvertSelectionItem.Size = New System.Drawing.Size(186, 22)
        Me.InvertSelectionItem.Text = "Invert Selection"
        '
        'DetectChangesItem
        '
        Me.DetectChangesItem.Checked = True
        Me.DetectChangesItem.CheckOnClick = True
        Me.DetectChangesItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.DetectChangesItem.Name = "DetectChangesItem"
        Me.DetectChangesItem.Size = New System.Drawing.Size(186, 22)
        Me.DetectChangesItem.Text = "Detect Grid Changes"
        '
        'RefreshQueryItem
        '
        Me.RefreshQueryItem.Checked = True
        Me.RefreshQueryItem.CheckOnClick = True
        Me.RefreshQueryItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.RefreshQueryItem.Name = "RefreshQueryItem"
        Me.RefreshQueryItem.Size = New System.Drawing.Size(186, 22)
        Me.RefreshQueryItem.Text = "Refresh Query Data"
        '
        'RefreshDiscardItem
        '
        Me.RefreshDiscardItem.Name = "RefreshDiscardItem"
        Me.RefreshDiscardItem.ShortcutKeys = System.Windows.Forms.Keys.F5
        Me.RefreshDiscardItem.Size = New System.Drawing.Size(186, 22)
        Me.RefreshDiscardItem.Text = "Refresh (Discard Edits)"
        '
        'ViewMenu
        '
        Me.ViewMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AlignLeftMenuItem, Me.AlignRightMenuItem, ViewSeparator2, Me.SelectFrameItem, Me.PreviewPanelItem, Me.RecalcItem, Me.LanguageMenuItem, ViewSeparator1, Me.HelpMenuItem})
        Me.ViewMenu.Name = "ViewMenu"
        Me.ViewMenu.Size = New System.Drawing.Size(47, 19)
        Me.ViewMenu.Text = "&View"
        '
        'AlignLeftMenuItem
        '
        Me.AlignLeftMenuItem.Name = "AlignLeftMenuItem"
        Me.AlignLeftMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F), System.Windows.Forms.Keys)
        Me.AlignLeftMenuItem.Size = New System.Drawing.Size(226, 22)
        Me.AlignLeftMenuItem.Text = "Find Text..."
        '
        'AlignRightMenuItem
        '
        Me.AlignRightMenuItem.Name = "AlignRightMenuItem"
        Me.AlignRightMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F3
        Me.AlignRightMenuItem.Size = New System.Drawing.Size(226, 22)
        Me.AlignRightMenuItem.Text = "Find Next"
        '
        'SelectFrameItem
        '
        Me.SelectFrameItem.Name = "SelectFrameItem"
        Me.SelectFrameItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Q), System.Windows.Forms.Keys)
        Me.SelectFrameItem.Size = New System.Drawing.Size(226, 22)
        Me.SelectFrameItem.Text = "Select and <Frame> Selections"
        '
        'PreviewPanelItem
        '
        Me.PreviewPanelItem.Name = "PreviewPanelItem"
        Me.PreviewPanelItem.Size = New System.Drawing.Size(226, 22)
        Me.PreviewPanelItem.Text = "Show/Hide Preview Panel"
        '
        'RecalcItem
        '
        Me.RecalcItem.Name = "RecalcItem"
        Me.RecalcItem.Size = New System.Drawing.Size(226, 22)
        Me.RecalcItem.Text = "Recalc Current Field and Row"
        '
        'LanguageMenuItem
        '
        Me.LanguageMenuItem.Name = "LanguageMenuItem"
        Me.LanguageMenuItem.Size = New System.Drawing.Size(226, 22)
        Me.LanguageMenuItem.Text = ""
        '
        'HelpMenuItem
        '
        Me.HelpMenuItem.Name = "HelpMenuItem"
        Me.HelpMenuItem.Size = New System.Drawing.Size(226, 22)
        Me.HelpMenuItem.Text = ""
        '
        'HelpMenu
        '
        Me.HelpMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContentsMenuItem, Me.AboutProgramItem})
        Me.HelpMenu.Name = "HelpMenu"
        Me.HelpMenu.Size = New System.Drawing.Size(44, 19)
        Me.HelpMenu.Text = "&Help"
        '
        'ContentsMenuItem
        '
        Me.ContentsMenuItem.Name = "ContentsMenuItem"
        Me.ContentsMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F1
        Me.ContentsMenuItem.Size = New System.Drawing.Size(194, 22)
        Me.ContentsMenuItem.Text = "Table of Contents..."
        '
        'AboutProgramItem
        '
        Me.AboutProgramItem.Name = "AboutProgramItem"
        Me.AboutProgramItem.Size = New System.Drawing.Size(194, 22)
        Me.AboutProgramItem.Text = "About this Program..."
        '
        'MainToolStrip
        '
        Me.MainToolStrip.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MainToolStrip.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.MainToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.MainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MainToolStrip.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExportSplitButton, Me.SortSplitButton, Me.FindButton, Me.ReportButton, Me.OptionsSplitButton, ToolbarSeparator1, Me.PasteButton, Me.PrintFormButton, Me.PrintButton, Me.EditButton, ToolbarSeparator2, Me.AdvancedButton, ToolbarSeparator3, Me.HelpToolButton, Me.ToolbarSeparator, Me.MoreButton})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 25)
        Me.MainToolStrip.Name = "MainToolStrip"
        Me.MainToolStrip.Size = New System.Drawing.Size(855, 56)
        Me.MainToolStrip.Stretch = True
        Me.MainToolStrip.TabIndex = 1
        Me.MainToolStrip.Text = "ToolStrip1"
        '
        'ExportSplitButton
        '
        Me.ExportSplitButton.AutoToolTip = False
        Me.ExportSplitButton.Image = CType(resources.GetObject("enr.Image"), System.Drawing.Image)
        Me.ExportSplitButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ExportSplitButton.Margin = New System.Windows.Forms.Padding(10, 1, 0, 2)
        Me.ExportSplitButton.Name = "ExportSplitButton"
        Me.ExportSplitButton.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.ExportSplitButton.Size = New System.Drawing.Size(47, 53)
        Me.ExportSplitButton.Text = "Save"
        Me.ExportSplitButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ExportSplitButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'SortSplitButton
        '
        Me.SortSplitButton.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {SaveCaseListItem})
        Me.SortSplitButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SortSplitButton.Image = CType(resources.GetObject("eni.Image"), System.Drawing.Image)
        Me.SortSplitButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SortSplitButton.Name = "SortSplitButton"
        Me.SortSplitButton.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.SortSplitButton.Size = New System.Drawing.Size(63, 53)
        Me.SortSplitButton.Text = "Send"
        Me.SortSplitButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.SortSplitButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.SortSplitButton.ToolTipText = "Save as Case, Change Submission, Run Report Extract or Read Changes to R3"
        '
        'FindButton
        '
        Me.FindButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FindButton.Image = CType(resources.GetObject("enj.Image"), System.Drawing.Image)
        Me.FindButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FindButton.Name = "FindButton"
        Me.FindButton.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.FindButton.Size = New System.Drawing.Size(35, 53)
        Me.FindButton.Text = "Find"
        Me.FindButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.FindButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.FindButton.ToolTipText = "&Save Changes"
        '
        'OptionsSplitButton
        '
        Me.OptionsSplitButton.AutoToolTip = False
        Me.OptionsSplitButton.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OptionsAsReportedItem, Me.OptionsAsAdjustedItem, Me.OptionsSortingItem, Me.OptionsSeparator, Me.OptionsGroupBreaksItem, Me.OptionsDetailedItem})
        Me.OptionsSplitButton.Image = CType(resources.GetObject("enk.Image"), System.Drawing.Image)
        Me.OptionsSplitButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.OptionsSplitButton.Name = "OptionsSplitButton"
        Me.OptionsSplitButton.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.OptionsSplitButton.Size = New System.Drawing.Size(66, 53)
        Me.OptionsSplitButton.Text = "&Options"
        Me.OptionsSplitButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.OptionsSplitButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'OptionsAsReportedItem
        '
        Me.OptionsAsReportedItem.Name = "OptionsAsReportedItem"
        Me.OptionsAsReportedItem.Size = New System.Drawing.Size(191, 22)
        Me.OptionsAsReportedItem.Text = "As Reported"
        '
        'OptionsAsAdjustedItem
        '
        Me.OptionsAsAdjustedItem.Name = "OptionsAsAdjustedItem"
        Me.OptionsAsAdjustedItem.Size = New System.Drawing.Size(191, 22)
        Me.OptionsAsAdjustedItem.Text = "As Currently Adjusted"
        '
        'OptionsSortingItem
        '
        Me.OptionsSortingItem.Name = "OptionsSortingItem"
        Me.OptionsSortingItem.Size = New System.Drawing.Size(191, 22)
        Me.OptionsSortingItem.Text = "Sorting"
        '
        'OptionsSeparator
        '
        Me.OptionsSeparator.Name = "OptionsSeparator"
        Me.OptionsSeparator.Size = New System.Drawing.Size(188, 6)
        '
        'OptionsGroupBreaksItem
        '
        Me.OptionsGroupBreaksItem.Name = "OptionsGroupBreaksItem"
        Me.OptionsGroupBreaksItem.Size = New System.Drawing.Size(191, 22)
        Me.OptionsGroupBreaksItem.Text = "Group Break Breaks"
        '
        'OptionsDetailedItem
        '
        Me.OptionsDetailedItem.Name = "OptionsDetailedItem"
        Me.OptionsDetailedItem.Size = New System.Drawing.Size(191, 22)
        Me.OptionsDetailedItem.Text = "Detailed Adjustment Data"
        '
        'ReportButton
        '
        Me.ReportButton.AutoToolTip = False
        Me.ReportButton.Image = CType(resources.GetObject(""), System.Drawing.Image)
        Me.ReportButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ReportButton.Name = "ReportButton"
        Me.ReportButton.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.ReportButton.Size = New System.Drawing.Size(54, 53)
        Me.ReportButton.Text = ""
        Me.ReportButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ReportButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'PasteButton
        '
        Me.PasteButton.AutoToolTip = False
        Me.PasteButton.Image = CType(resources.GetObject("enm.Image"), System.Drawing.Image)
        Me.PasteButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PasteButton.Name = "PasteButton"
        Me.PasteButton.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.PasteButton.Size = New System.Drawing.Size(30, 53)
        Me.PasteButton.Text = "Send"
        Me.PasteButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.PasteButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'PrintFormButton
        '
        Me.PrintFormButton.AutoToolTip = False
        Me.PrintFormButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PrintFormButton.Image = CType(resources.GetObject("enn.Image"), System.Drawing.Image)
        Me.PrintFormButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PrintFormButton.Name = "PrintFormButton"
        Me.PrintFormButton.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.PrintFormButton.Size = New System.Drawing.Size(39, 53)
        Me.PrintFormButton.Text = "Print"
        Me.PrintFormButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.PrintFormButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'PrintButton
        '
        Me.PrintButton.AutoToolTip = False
        Me.PrintButton.Image = CType(resources.GetObject("eno.Image"), System.Drawing.Image)
        Me.PrintButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PrintButton.Name = "PrintButton"
        Me.PrintButton.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.PrintButton.Size = New System.Drawing.Size(39, 53)
        Me.PrintButton.Text = "Print"
        Me.PrintButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.PrintButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'EditButton
        '
        Me.EditButton.AutoToolTip = False
        Me.EditButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.EditButton.Image = CType(resources.GetObject("enp.Image"), System.Drawing.Image)
        Me.EditButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.EditButton.Name = "EditButton"
        Me.EditButton.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.EditButton.Size = New System.Drawing.Size(44, 53)
        Me.EditButton.Text = "Edit"
        Me.EditButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.EditButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'AdvancedButton
        '
        Me.AdvancedButton.AutoToolTip = False
        Me.AdvancedButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.AdvancedButton.Image = CType(resources.GetObject("enq.Image"), System.Drawing.Image)
        Me.AdvancedButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AdvancedButton.Name = "AdvancedButton"
        Me.AdvancedButton.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.AdvancedButton.Size = New System.Drawing.Size(64, 53)
        Me.AdvancedButton.Text = "Advanced"
        Me.AdvancedButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.AdvancedButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'HelpToolButton
        '
        Me.HelpToolButton.Image = CType(resources.GetObject("eoo.Image"), System.Drawing.Image)
        Me.HelpToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.HelpToolButton.Name = "HelpToolButton"
        Me.HelpToolButton.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.HelpToolButton.Size = New System.Drawing.Size(43, 53)
        Me.HelpToolButton.Text = "&Help"
        Me.HelpToolButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.HelpToolButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.HelpToolButton.ToolTipText = "Help Topics"
        '
        'ToolbarSeparator
        '
        Me.ToolbarSeparator.Name = "ToolbarSeparator"
        Me.ToolbarSeparator.Size = New System.Drawing.Size(6, 56)
        '
        'MoreButton
        '
        Me.MoreButton.AutoToolTip = False
        Me.MoreButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MoreButton.Image = CType(resources.GetObject("eug.Image"), System.Drawing.Image)
        Me.MoreButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MoreButton.Name = "MoreButton"
        Me.MoreButton.Padding = New System.Windows.Forms.Padding(0, 5, 0, 5)
        Me.MoreButton.Size = New System.Drawing.Size(36, 53)
        Me.MoreButton.Text = "&More"
        Me.MoreButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.MoreButton.TextDirection = System.Windows.Forms.ToolStripTextDirection.Horizontal
        Me.MoreButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'TrayMenu
        '
        Me.TrayMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RecentMenuItem})
        Me.TrayMenu.Name = "TrayMenu"
        Me.TrayMenu.Size = New System.Drawing.Size(141, 26)
        '
        'RecentMenuItem
        '
        Me.RecentMenuItem.Name = "RecentMenuItem"
        Me.RecentMenuItem.Size = New System.Drawing.Size(140, 22)
        Me.RecentMenuItem.Text = "&Save Changes"
        '
        'RefreshTimer
        '
        Me.RefreshTimer.Enabled = True
        Me.RefreshTimer.Interval = 250
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(855, 592)
        Me.Controls.Add(Me.MainTableLayout)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(400, 300)
        Me.Name = "Form5"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "R3 Report Editor"
        Me.TreeContextMenu.ResumeLayout(False)
        Me.MainSplitContainer.Panel1.ResumeLayout(False)
        Me.MainSplitContainer.Panel2.ResumeLayout(False)
        Me.MainSplitContainer.ResumeLayout(False)
        Me.TaskTableLayout.ResumeLayout(False)
        Me.TaskSplitContainer.Panel1.ResumeLayout(False)
        Me.TaskSplitContainer.Panel2.ResumeLayout(False)
        Me.TaskSplitContainer.ResumeLayout(False)
        Me.CaseListContextMenu.ResumeLayout(False)
        Me.DetailTableLayout.ResumeLayout(False)
        Me.ProgramContextMenu.ResumeLayout(False)
        Me.ContentPanel.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.MainTableLayout.ResumeLayout(False)
        Me.MainTableLayout.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.TrayMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
