<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.RecordGrid = New System.Windows.Forms.DataGridView()
        Me.HostColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.StrictColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.TypeColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LastModifiedColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.VersionColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SerialColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RefreshColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RetryColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ExpirationColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MinTtlColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NameserverColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NameserverAddressColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MainMenu = New System.Windows.Forms.MenuStrip()
        Me.FileMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ZoneMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReloadMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusBar = New System.Windows.Forms.StatusStrip()
        Me.StatusMessage = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusDetail = New System.Windows.Forms.ToolStripStatusLabel()
        Me.OpenDialog = New System.Windows.Forms.OpenFileDialog()
        Me.SaveDialog = New System.Windows.Forms.SaveFileDialog()
        CType(Me.RecordGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainMenu.SuspendLayout()
        Me.StatusBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'dataGridView1
        '
        Me.RecordGrid.AllowUserToAddRows = False
        Me.RecordGrid.AllowUserToDeleteRows = False
        Me.RecordGrid.AllowUserToResizeRows = False
        Me.RecordGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.RecordGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.RecordGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.RecordGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.HostColumn, Me.StrictColumn, Me.TypeColumn, Me.LastModifiedColumn, Me.VersionColumn, Me.SerialColumn, Me.RefreshColumn, Me.RetryColumn, Me.ExpirationColumn, Me.MinTtlColumn, Me.NameserverColumn, Me.NameserverAddressColumn})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.RecordGrid.DefaultCellStyle = DataGridViewCellStyle2
        Me.RecordGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RecordGrid.Location = New System.Drawing.Point(0, 24)
        Me.RecordGrid.Name = "dataGridView1"
        Me.RecordGrid.ReadOnly = True
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.RecordGrid.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.RecordGrid.RowHeadersWidth = 21
        Me.RecordGrid.Size = New System.Drawing.Size(678, 455)
        Me.RecordGrid.TabIndex = 0
        Me.RecordGrid.VirtualMode = True
        '
        'hostCol
        '
        Me.HostColumn.HeaderText = "Host"
        Me.HostColumn.Name = "hostCol"
        Me.HostColumn.ReadOnly = True
        Me.HostColumn.Width = 50
        '
        'strictCol
        '
        Me.StrictColumn.HeaderText = "Strict"
        Me.StrictColumn.Name = "strictCol"
        Me.StrictColumn.ReadOnly = True
        Me.StrictColumn.Width = 75
        '
        'typeCol
        '
        Me.TypeColumn.HeaderText = "Type"
        Me.TypeColumn.Name = "typeCol"
        Me.TypeColumn.ReadOnly = True
        Me.TypeColumn.Width = 150
        '
        'lastModifyCol
        '
        Me.LastModifiedColumn.HeaderText = "Last modified"
        Me.LastModifiedColumn.Name = "lastModifyCol"
        Me.LastModifiedColumn.ReadOnly = True
        Me.LastModifiedColumn.Width = 140
        '
        'versionCol
        '
        Me.VersionColumn.HeaderText = "Version"
        Me.VersionColumn.Name = "versionCol"
        Me.VersionColumn.ReadOnly = True
        '
        'serialCol
        '
        Me.SerialColumn.HeaderText = "Serial"
        Me.SerialColumn.Name = "serialCol"
        Me.SerialColumn.ReadOnly = True
        '
        'refreshCol
        '
        Me.RefreshColumn.HeaderText = "Refresh"
        Me.RefreshColumn.Name = "refreshCol"
        Me.RefreshColumn.ReadOnly = True
        '
        'retryCol
        '
        Me.RetryColumn.HeaderText = "Retry"
        Me.RetryColumn.Name = "retryCol"
        Me.RetryColumn.ReadOnly = True
        '
        'expirationCol
        '
        Me.ExpirationColumn.HeaderText = "Expiration"
        Me.ExpirationColumn.Name = "expirationCol"
        Me.ExpirationColumn.ReadOnly = True
        '
        'minTTLCol
        '
        Me.MinTtlColumn.HeaderText = "Min-TTL"
        Me.MinTtlColumn.Name = "minTTLCol"
        Me.MinTtlColumn.ReadOnly = True
        '
        'nsNameCol
        '
        Me.NameserverColumn.HeaderText = "Nameserver"
        Me.NameserverColumn.Name = "nsNameCol"
        Me.NameserverColumn.ReadOnly = True
        Me.NameserverColumn.Width = 125
        '
        'nsAddrCol
        '
        Me.NameserverAddressColumn.HeaderText = "Nameserver address"
        Me.NameserverAddressColumn.Name = "nsAddrCol"
        Me.NameserverAddressColumn.ReadOnly = True
        Me.NameserverAddressColumn.Width = 200
        '
        'menuStrip1
        '
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileMenu, Me.ZoneMenu})
        Me.MainMenu.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu.Name = "menuStrip1"
        Me.MainMenu.Size = New System.Drawing.Size(678, 24)
        Me.MainMenu.TabIndex = 1
        Me.MainMenu.Text = "menuStrip1"
        '
        'fileToolStripMenuItem
        '
        Me.FileMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenMenuItem, Me.MenuSeparator, Me.ExitMenuItem})
        Me.FileMenu.Name = "fileToolStripMenuItem"
        Me.FileMenu.Size = New System.Drawing.Size(37, 20)
        Me.FileMenu.Text = "&File"
        '
        'openToolStripMenuItem
        '
        Me.OpenMenuItem.Name = "openToolStripMenuItem"
        Me.OpenMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.OpenMenuItem.Size = New System.Drawing.Size(155, 22)
        Me.OpenMenuItem.Text = "&Open..."
        '
        'toolStripSeparator2
        '
        Me.MenuSeparator.Name = "toolStripSeparator2"
        Me.MenuSeparator.Size = New System.Drawing.Size(152, 6)
        '
        'exitToolStripMenuItem
        '
        Me.ExitMenuItem.Name = "exitToolStripMenuItem"
        Me.ExitMenuItem.Size = New System.Drawing.Size(155, 22)
        Me.ExitMenuItem.Text = "E&xit"
        '
        'plToolStripMenuItem
        '
        Me.ZoneMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ReloadMenuItem})
        Me.ZoneMenu.Name = "plToolStripMenuItem"
        Me.ZoneMenu.Size = New System.Drawing.Size(44, 20)
        Me.ZoneMenu.Text = "&Zone"
        '
        'reloadToolStripMenuItem
        '
        Me.ReloadMenuItem.Name = "reloadToolStripMenuItem"
        Me.ReloadMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F5
        Me.ReloadMenuItem.Size = New System.Drawing.Size(132, 22)
        Me.ReloadMenuItem.Text = "&Reload"
        '
        'statusStrip1
        '
        Me.StatusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusMessage, Me.StatusDetail})
        Me.StatusBar.Location = New System.Drawing.Point(0, 479)
        Me.StatusBar.Name = "statusStrip1"
        Me.StatusBar.Size = New System.Drawing.Size(678, 22)
        Me.StatusBar.TabIndex = 2
        Me.StatusBar.Text = "statusStrip1"
        '
        'actionToolStripStatusLabel
        '
        Me.StatusMessage.Name = "actionToolStripStatusLabel"
        Me.StatusMessage.Size = New System.Drawing.Size(579, 17)
        Me.StatusMessage.Spring = True
        Me.StatusMessage.Text = "Current action"
        Me.StatusMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'rrCountToolStripStatusLabel
        '
        Me.StatusDetail.Name = "rrCountToolStripStatusLabel"
        Me.StatusDetail.Size = New System.Drawing.Size(84, 17)
        Me.StatusDetail.Text = "0 RR rows"
        '
        'openFileDialog1
        '
        Me.OpenDialog.FileName = "dump.bin"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(678, 501)
        Me.Controls.Add(Me.RecordGrid)
        Me.Controls.Add(Me.StatusBar)
        Me.Controls.Add(Me.MainMenu)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MainMenu
        Me.Name = "Form1"
        Me.Text = "Zone DB viewer"
        CType(Me.RecordGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainMenu.ResumeLayout(False)
        Me.MainMenu.PerformLayout()
        Me.StatusBar.ResumeLayout(False)
        Me.StatusBar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RecordGrid As System.Windows.Forms.DataGridView
    Friend WithEvents MainMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents FileMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusBar As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusMessage As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents OpenMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents MenuSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SaveDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ZoneMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReloadMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusDetail As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents HostColumn As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents StrictColumn As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents TypeColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LastModifiedColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VersionColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SerialColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RefreshColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RetryColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ExpirationColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents MinTtlColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NameserverColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NameserverAddressColumn As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
