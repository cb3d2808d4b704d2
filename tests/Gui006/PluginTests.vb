Imports System.Net
Imports System.Net.Sockets
Imports System.Windows.Forms
Imports WelviLix.SimpleDNS
Imports Xunit

''' <summary>The plug-in list against the server run as a program (bin/sdnsmain.exe), which loads plug-ins from bin/plugins.</summary>
Public Class PluginTests
    Implements IDisposable

    Private ReadOnly dataDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "sdns-gui-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly binDir As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "bin"))
    Private ReadOnly savedGuiPort As Object
    Private ReadOnly server As Process

    Public Sub New()
        Dim port = FreePort(), dnsPort = FreePort()
        Using key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\WelviLix\Simple DNS Plus")
            savedGuiPort = key.GetValue("GuiPort")
            key.SetValue("GuiPort", port, Microsoft.Win32.RegistryValueKind.DWord)
        End Using
        IO.Directory.CreateDirectory(dataDir)
        Database.Open(IO.Path.Combine(dataDir, Database.FileName))
        Database.SetJson("options", CType(Json.Parse("{""DNS_In_EndPoints"":[{""type"":""DNS"",""port"":" & dnsPort & ",""ip"":""127.0.0.1""}]}", 0), Json.Object))
        Database.Close()
        server = Process.Start(New ProcessStartInfo("mono", """" & IO.Path.Combine(binDir, "sdnsmain.exe") & """ -data """ & dataDir & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim err As String = Nothing
        GuiSupport.Listen()
        Assert.True(GuiSupport.WaitFor(Function() HostServices.Connect(IPAddress.Loopback, port, err)), err)
        Launcher.AppStartup.ServerConnection = JsonMapX.DeSerialize(Of ServerConfig)(HostServices.Request(HostMessageType.RequestKind.GetOptions, ""))
        Launcher.AppStartup.PluginCatalogInstance = JsonMapX.DeSerialize(Of PlugInCollection)(HostServices.Request(HostMessageType.RequestKind.GetPluginCatalog, ""))
        Launcher.AppStartup.PluginsPath = IO.Path.Combine(binDir, "plugins")
        Launcher.AppStartup.LoadAllowedSubnets()
        Launcher.AppStartup.MainWindow = New Launcher.MainForm
    End Sub

    <Fact>
    Public Sub APlugInAddedInTheListIsLoadedByTheServer()
        Dim log As New Launcher.LogViewForm
        Launcher.AppStartup.TrayHost = log
        Using f As New Form, list As New Launcher.PluginListForm
            f.Controls.Add(log)
            f.Show()
            list.Show()
            Dim info = list.Plugins.Single(Function(p) p.Key.Suffix = "DHCPPlugIn")
            list.IsAdding = True
            Using dlg As New Launcher.PluginEditDialog With {._catalog = list}
                dlg.LoadNewPlugin(info)
                AddHandler dlg.FormClosing, AddressOf list.OnEditorClosing
                dlg.Show()
                dlg.tabpageMain.Controls.OfType(Of Plugin.OptionsUI).Single.LoadData("<Config Server=""127.0.0.1"" Mask=""8"" DNSSuffix=""lan.example"" From=""127.0.0.100"" To=""127.0.0.200"" Port=""" & FreePort() & """ />")
                Assert.Empty(GuiSupport.Answering(Sub()
                                                      dlg.btnOK.PerformClick()
                                                      dlg.Close()
                                                  End Sub))
            End Using
            Assert.Empty(GuiSupport.Answering(Sub() list.OkButton.PerformClick()))
            Assert.True(GuiSupport.WaitFor(Function() log.LogList.Items.Cast(Of String).Any(Function(l) l.Contains("Loaded plug-in """ & info.LoadedName & "1"""))))
            Assert.Equal(info.LoadedName & "1", JsonMapX.DeSerialize(Of PlugInCollection)(HostServices.Request(HostMessageType.RequestKind.GetPluginCatalog, "")).Instances.Single.DisplayName)
            log.ResetSession()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        HostServices.Send(GUIConnection.ToServ.StopServer, Nothing)
        If Not server.WaitForExit(10000) Then server.Kill()
        HostServices.Close()
        Using key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\WelviLix\Simple DNS Plus")
            If savedGuiPort Is Nothing Then key.DeleteValue("GuiPort", False) Else key.SetValue("GuiPort", savedGuiPort)
        End Using
        Try
            IO.Directory.Delete(dataDir, True)
        Catch ex As IO.IOException
        End Try
    End Sub

    Private Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim p = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return p
    End Function

End Class
