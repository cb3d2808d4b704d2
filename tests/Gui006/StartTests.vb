Imports System.Windows.Forms
Imports System.Net
Imports WelviLix.SimpleDNS
Imports Xunit

''' <summary>The start against the real server: the connection and its licence gate, the active log and the tray icon.</summary>
<Collection("Server")>
Public Class StartTests
    Implements IDisposable
    Private ReadOnly server As ServerFixture

    Public Sub New(ByVal server As ServerFixture)
        Me.server = server
        GuiSupport.Connect(server)
    End Sub

    <Fact>
    Public Sub TheUnlicensedServerMeetsTheLicenceGate()
        Assert.Equal(ConnectionMode.None, HostServices.Mode)
        Using dlg As New Launcher.LoginDialog
            dlg.Show()
            dlg.KeyBox.Text = "AAAAA-BBBBB-CCCCC-DDDDD-EEEEE"
            Dim texts = GuiSupport.Answering(Sub() dlg.OkButton.PerformClick())
            Assert.Equal(DialogResult.None, dlg.DialogResult)
            Assert.Equal({"The licence key was not accepted: The licence key is not valid"}, texts)
        End Using
    End Sub

    ''' <summary>
    ''' The start's licence gate holds for exactly the server's states without a valid licence; the others reach the main
    ''' window. The greeting comes from the server here in each state, the start's requests go to the server program (the
    ''' server here cannot name its program file for the signature check; the program's setup took its database).
    ''' </summary>
    <Fact>
    Public Sub TheLicenceGateHoldsForTheStatesWithoutAValidLicence()
        Dim saved = LicenseManager._licenseState
        Dim err As String = Nothing
        Dim idle As EventHandler = Sub()
                                       If Launcher.AppStartup.LoginForm IsNot Nothing Then Launcher.AppStartup.LoginForm.Close()
                                       If Launcher.AppStartup.TrayControllerInstance IsNot Nothing Then Application.ExitThread()
                                   End Sub
        AddHandler Application.Idle, idle
        Launcher.AppStartup.MainWindow = Nothing
        Using program As New ServerProcess
            Database.Open(IO.Path.Combine(server.DataDir, Database.FileName))
            Try
                For Each state As LicenseState In [Enum].GetValues(GetType(LicenseState))
                    LicenseManager._licenseState = state
                    Assert.True(HostServices.Connect(IPAddress.Loopback, server.GuiPort, err), err)
                    Dim mode = HostServices.Mode
                    Assert.True(HostServices.Connect(IPAddress.Loopback, HostMessageType.GetDefaultPort(), err), err)
                    HostServices.Mode = mode
                    GuiSupport.Start()
                    Dim held = state = LicenseState.None OrElse state = LicenseState.Invalid
                    Assert.True(held = (Launcher.AppStartup.LoginForm IsNot Nothing), state.ToString)
                    Assert.True(held = (Launcher.AppStartup.MainWindow Is Nothing), state.ToString)
                    If Not held Then Launcher.AppStartup.TrayControllerInstance.Dispose()
                    Launcher.AppStartup.TrayControllerInstance = Nothing
                    Launcher.AppStartup.MainWindow = Nothing
                    Launcher.AppStartup.LoginForm = Nothing
                    GuiSupport.DropPosted()
                Next
            Finally
                RemoveHandler Application.Idle, idle
                LicenseManager._licenseState = saved
                HostServices.Connect(IPAddress.Loopback, HostMessageType.GetDefaultPort(), err) ' the program is stopped through it
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' The tray icon shows the server stopped, whose Exit then ends the program, and, reconnected, serving again; the active log
    ''' goes on after the restart.
    ''' </summary>
    <Fact>
    Public Sub TheActiveLogShowsTheServersQueriesAlsoAfterARestart()
        Dim log As New Launcher.LogViewForm
        Launcher.AppStartup.LogView = log
        Using f As New Form, tray As New Launcher.MainTrayControl
            Launcher.AppStartup.TrayControllerInstance = tray
            f.Controls.Add(log)
            f.Show()
            Assert.True(GuiSupport.WaitFor(Function() DiagnosticLog.Enabled))
            server.AskUdp(ServerFixture.BuildQuery("www.example.com", DNSRecType.A))
            Assert.True(GuiSupport.WaitFor(Function() log.LogList.Items.Cast(Of String).Any(Function(l) l.Contains("www.example.com"))))
            HostServices.Send(GUIConnection.ToServ.StopServer, Nothing)
            Assert.True(ServerHost.WaitForExit(10000))
            Assert.True(GuiSupport.WaitFor(Function() tray.GetIconState = 1))
            frmError.frmErrorShowing = True ' holds the program's last step (Application.Exit) until it is dropped
            Answering(Sub() tray.mnContExit.PerformClick(), Sub(d) d.DialogResult = DialogResult.Yes)
            Assert.True(Launcher.AppStartup.ShuttingDown) ' the tray's Exit ends the program also with the server stopped
            GuiSupport.UndoExit()
            server.Restart()
            Assert.True(GuiSupport.WaitFor(Function() tray.GetIconState = 0))
            Assert.True(GuiSupport.WaitFor(Function() DiagnosticLog.Enabled))
            server.AskUdp(ServerFixture.BuildQuery("ftp.example.com", DNSRecType.A))
            Assert.True(GuiSupport.WaitFor(Function() log.LogList.Items.Cast(Of String).Any(Function(l) l.Contains("ftp.example.com"))))
            log.ResetSession()
            Launcher.AppStartup.TrayControllerInstance = Nothing
        End Using
    End Sub

    ''' <summary>
    ''' The main window closed with the log docked and opened again from the tray opens the log again; the tray's Exit then
    ''' ends the program, the main window included.
    ''' </summary>
    <Fact>
    Public Sub TheTrayReopensTheWindowAndItsLogAndItsExitEndsTheProgram()
        Launcher.AppStartup.MainWindow = Nothing
        Using tray As New Launcher.MainTrayControl
            Launcher.AppStartup.TrayControllerInstance = tray
            tray.ShowMenuItem.PerformClick()
            Launcher.AppStartup.MainWindow.LogMenuItem.PerformClick()
            Launcher.AppStartup.MainWindow.Close()
            tray.ShowMenuItem.PerformClick()
            Dim main = Launcher.AppStartup.MainWindow
            main.LogMenuItem.PerformClick()
            Assert.NotNull(main.DockManager.FindWindow(Launcher.LogViewForm.ComponentGuid))
            frmError.frmErrorShowing = True ' holds the program's last step (Application.Exit) until it is dropped below
            Answering(Sub() tray.mnContExit.PerformClick(), Sub(d) d.DialogResult = DialogResult.Yes)
            Assert.True(GuiSupport.WaitFor(Function() main.IsDisposed))
            Assert.True(Launcher.AppStartup.ShuttingDown)
            GuiSupport.UndoExit()
            Launcher.AppStartup.TrayControllerInstance = Nothing
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        HostServices.Close()
    End Sub

End Class
