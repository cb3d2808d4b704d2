<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainTrayControl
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainTrayControl))
        Me.TrayMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ShowMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FirstSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.OpenFolderItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SecondSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.mnContExit = New System.Windows.Forms.ToolStripMenuItem
        Me.TrayIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.TrayMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'TrayMenu
        '
        Me.TrayMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowMenuItem, Me.FirstSeparator, Me.OpenFolderItem, Me.HelpMenuItem, Me.SecondSeparator, Me.mnContExit})
        Me.TrayMenu.Name = "CondextTray"
        Me.TrayMenu.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.TrayMenu.ShowImageMargin = False
        Me.TrayMenu.ShowItemToolTips = False
        Me.TrayMenu.Size = New System.Drawing.Size(194, 104)
        '
        'ShowMenuItem
        '
        Me.ShowMenuItem.Name = "mnContOpen"
        Me.ShowMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.ShowMenuItem.Text = "Open Simple DNS Manager"
        '
        'FirstSeparator
        '
        Me.FirstSeparator.Name = "ToolStripSeparator1"
        Me.FirstSeparator.Size = New System.Drawing.Size(190, 6)
        '
        'OpenFolderItem
        '
        Me.OpenFolderItem.Name = "mnContStart"
        Me.OpenFolderItem.Size = New System.Drawing.Size(193, 22)
        Me.OpenFolderItem.Text = "Start Simple DNS Service"
        '
        'HelpMenuItem
        '
        Me.HelpMenuItem.Name = "mnContStop"
        Me.HelpMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.HelpMenuItem.Text = "Stop Simple DNS Service"
        '
        'SecondSeparator
        '
        Me.SecondSeparator.Name = "ToolStripSeparator2"
        Me.SecondSeparator.Size = New System.Drawing.Size(190, 6)
        '
        'mnContExit
        '
        Me.mnContExit.Name = "mnContExit"
        Me.mnContExit.Size = New System.Drawing.Size(193, 22)
        Me.mnContExit.Text = "Exit this Tray Icon"
        '
        'TrayIcon
        '
        Me.TrayIcon.ContextMenuStrip = Me.TrayMenu
        Me.TrayIcon.Icon = CType(resources.GetObject("ntfIcon.Icon"), System.Drawing.Icon)
        Me.TrayIcon.Text = "Simple DNS Server (running)"
        Me.TrayIcon.Visible = True
        '
        'MainTrayControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "MainTrayControl"
        Me.TrayMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TrayMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ShowMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FirstSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents OpenFolderItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SecondSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnContExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TrayIcon As System.Windows.Forms.NotifyIcon

End Class
