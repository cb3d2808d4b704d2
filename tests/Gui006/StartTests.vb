Imports System.Windows.Forms
Imports System.Net
Imports WelviLix.SimpleDNS
Imports Xunit

''' <summary>The start against the real server: the connection and its licence gate, and the active log.</summary>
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

    <Fact>
    Public Sub TheActiveLogShowsTheServersQueries()
        Dim log As New Launcher.LogViewForm
        Launcher.AppStartup.TrayHost = log
        Using f As New Form
            f.Controls.Add(log)
            f.Show()
            Assert.True(GuiSupport.WaitFor(Function() DiagnosticLog.Enabled))
            server.AskUdp(ServerFixture.BuildQuery("www.example.com", DNSRecType.A))
            Assert.True(GuiSupport.WaitFor(Function() log.LogList.Items.Cast(Of String).Any(Function(l) l.Contains("www.example.com"))))
            log.ResetSession()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        HostServices.Close()
    End Sub

End Class
