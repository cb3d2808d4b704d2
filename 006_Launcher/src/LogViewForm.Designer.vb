<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LogViewForm
  Inherits LogFormBase

  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso components IsNot Nothing Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'Windows Form Designer generated code

  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container

    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LogViewForm))
    Me.LogList = New System.Windows.Forms.ListBox
    Me.ContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
    Me.PauseItem = New System.Windows.Forms.ToolStripMenuItem
    Me.Separator = New System.Windows.Forms.ToolStripSeparator
    Me.SaveItem = New System.Windows.Forms.ToolStripMenuItem
    Me.ClearItem = New System.Windows.Forms.ToolStripMenuItem
    Me.BlinkTimer = New System.Windows.Forms.Timer(Me.components)
    Me.LayoutPanel = New System.Windows.Forms.TableLayoutPanel
    Me.PauseLabel = New System.Windows.Forms.Label
    Me.ContextMenu.SuspendLayout()
    Me.LayoutPanel.SuspendLayout()
    Me.SuspendLayout()
    '
    'LogList
    '
    Me.LogList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
    Me.LogList.BackColor = System.Drawing.SystemColors.Window
    Me.LogList.ContextMenuStrip = Me.ContextMenu
    Me.LogList.ForeColor = System.Drawing.SystemColors.ControlText
    Me.LogList.FormattingEnabled = True
    Me.LogList.IntegralHeight = False
    Me.LogList.Location = New System.Drawing.Point(3, 26)
    Me.LogList.Name = "LogList"
    Me.LogList.SelectionMode = System.Windows.Forms.SelectionMode.None
    Me.LogList.Size = New System.Drawing.Size(470, 305)
    Me.LogList.TabIndex = 1
    '
    'ContextMenu
    '
    Me.ContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PauseItem, Me.Separator, Me.SaveItem, Me.ClearItem})
    Me.ContextMenu.Name = "contextMenuStrip1"
    Me.ContextMenu.Size = New System.Drawing.Size(187, 76)
    '
    'PauseItem
    '
    Me.PauseItem.Name = "PauseItem"
    Me.PauseItem.ShortcutKeys = System.Windows.Forms.Keys.F9
    Me.PauseItem.Size = New System.Drawing.Size(186, 22)
    Me.PauseItem.Text = ""
    '
    'Separator
    '
    Me.Separator.Name = "toolStripSeparator1"
    Me.Separator.Size = New System.Drawing.Size(183, 6)
    '
    'SaveItem
    '
    Me.SaveItem.Name = "SaveItem"
    Me.SaveItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F9), System.Windows.Forms.Keys)
    Me.SaveItem.Size = New System.Drawing.Size(186, 22)
    Me.SaveItem.Text = ""
    '
    'ClearItem
    '
    Me.ClearItem.Name = "ClearItem"
    Me.ClearItem.Size = New System.Drawing.Size(186, 22)
    Me.ClearItem.Text = ""
    '
    'BlinkTimer
    '
    Me.BlinkTimer.Interval = 750
    '
    'LayoutPanel
    '
    Me.LayoutPanel.ColumnCount = 1
    Me.LayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.LayoutPanel.Controls.Add(Me.PauseLabel, 0, 0)
    Me.LayoutPanel.Controls.Add(Me.LogList, 0, 1)
    Me.LayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
    Me.LayoutPanel.Location = New System.Drawing.Point(0, 0)
    Me.LayoutPanel.Name = "LayoutPanel"
    Me.LayoutPanel.RowCount = 2
    Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.LayoutPanel.Size = New System.Drawing.Size(476, 334)
    Me.LayoutPanel.TabIndex = 3
    '
    'PauseLabel
    '
    Me.PauseLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.PauseLabel.AutoEllipsis = True
    Me.PauseLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(231, Byte), Integer))
    Me.PauseLabel.ForeColor = System.Drawing.Color.Black
    Me.PauseLabel.Image = CType(resources.GetObject("PauseLabel.Image"), System.Drawing.Image)
    Me.PauseLabel.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
    Me.PauseLabel.Location = New System.Drawing.Point(0, 0)
    Me.PauseLabel.Margin = New System.Windows.Forms.Padding(0)
    Me.PauseLabel.Name = "PauseLabel"
    Me.PauseLabel.Padding = New System.Windows.Forms.Padding(3, 4, 0, 0)
    Me.PauseLabel.Size = New System.Drawing.Size(476, 23)
    Me.PauseLabel.TabIndex = 3
    Me.PauseLabel.Text = "." & Global.Microsoft.VisualBasic.ChrW(9)
    Me.PauseLabel.Visible = False
    '
    'LogViewForm
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.Controls.Add(Me.LayoutPanel)
    Me.Name = "EventLogPanels"
    Me.Size = New System.Drawing.Size(476, 334)
    Me.ContextMenu.ResumeLayout(False)
    Me.LayoutPanel.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents LogList As System.Windows.Forms.ListBox
  Friend WithEvents ContextMenu As System.Windows.Forms.ContextMenuStrip
  Friend WithEvents PauseItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents SaveItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ClearItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents BlinkTimer As System.Windows.Forms.Timer
  Friend WithEvents Separator As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents LayoutPanel As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents PauseLabel As System.Windows.Forms.Label
End Class
