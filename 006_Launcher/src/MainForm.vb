Imports WelviLix.SimpleDNS

''' <summary>
''' The manager's main window: the server in a tree, a docking area for the active log, and the menus to the server
''' options, the plug-ins and the log view.
''' </summary>
Public NotInheritable Class MainForm

    ''' <summary>The state the window returns to from Minimized.</summary>
    Friend RestoreWindowState As FormWindowState = FormWindowState.Normal
    Friend DockManager As New TD.SandDock.SandDockManager

    Public Sub New()
        InitializeComponent()
        DockManager.DockSystemContainer = DockPanel
        Text = My.Application.Info.Title & If(HostServices.IsRemote, " (remote)", "")
        RefreshTree()
    End Sub

    ''' <summary>Shows the server under its name from the options.</summary>
    Friend Sub RefreshTree()
        ServerTree.Nodes.Clear()
        ServerTree.Nodes.Add(ServerOptions.ServerName.ToString(ModuleCommon.ShowNativeIDNs))
    End Sub

    Private Sub MainForm_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        If WindowState <> FormWindowState.Minimized Then RestoreWindowState = WindowState
    End Sub

    Private Sub MainForm_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        If LogView IsNot Nothing Then LogView.ResetSession()
        MainWindow = Nothing
        If TrayControllerInstance Is Nothing Then ShutdownApp()
    End Sub

    Private Sub OptionsMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OptionsMenuItem.Click
        If AllowedSubnets Is Nothing Then LoadAllowedSubnets()
        Using dlg As New OptionsDialog
            dlg.ShowDialog(Me)
        End Using
    End Sub

    Private Sub PluginsMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PluginsMenuItem.Click
        If AllowedSubnets Is Nothing Then LoadAllowedSubnets()
        Using dlg As New PluginListForm
            dlg.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>Docks the active log; closing its window ends the log session.</summary>
    Private Sub LogMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LogMenuItem.Click
        If LogView IsNot Nothing Then Exit Sub
        LogView = New LogViewForm
        DockManager.Open(New TD.SandDock.DockControl(LogViewForm.ComponentGuid, LogView, LogMenuItem.Text))
        CloseLogMenuItem.Enabled = True
    End Sub

    Private Sub CloseLogMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CloseLogMenuItem.Click
        Dim w = DockManager.FindWindow(LogViewForm.ComponentGuid)
        If w Is Nothing Then Exit Sub
        LogView.ResetSession()
        w.Close()
        CloseLogMenuItem.Enabled = False
    End Sub

    Private Sub ExitMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExitMenuItem.Click
        Close()
    End Sub

End Class
