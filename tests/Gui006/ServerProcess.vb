Imports System.Net
Imports System.Net.Sockets
Imports WelviLix.SimpleDNS
Imports Xunit

''' <summary>
''' The server program (bin/sdnsmain.exe) in a process of its own, as the GUI finds it beside itself: a fresh data folder,
''' DNS on a free port of 127.0.0.1, the GUI port (registry value GuiPort) on another; the GUI's client connected to it.
''' </summary>
Friend NotInheritable Class ServerProcess
    Implements IDisposable

    Friend ReadOnly BinDir As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "bin"))
    Private ReadOnly dataDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "sdns-gui-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly savedGuiPort As Integer
    Private ReadOnly server As Process

    Friend Sub New()
        Dim port = ServerFixture.FreePort(), dnsPort = ServerFixture.FreePort()
        savedGuiPort = Connection.ReadGuiPort()
        Connection.WriteGuiPort(port)
        IO.Directory.CreateDirectory(dataDir)
        Database.Open(IO.Path.Combine(dataDir, Database.FileName))
        Database.SetJson("options", CType(Json.Parse("{""DNS_In_EndPoints"":[{""type"":""DNS"",""port"":" & dnsPort & ",""ip"":""127.0.0.1""}]}", 0), Json.Object))
        Database.Close()
        server = Process.Start(New ProcessStartInfo("mono", """" & IO.Path.Combine(BinDir, "sdnsmain.exe") & """ -data """ & dataDir & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim err As String = Nothing
        GuiSupport.Listen()
        Assert.True(GuiSupport.WaitFor(Function() HostServices.Connect(IPAddress.Loopback, port, err)), err)
        Launcher.AppStartup.ServerOptions = JsonMapX.DeSerialize(Of ServerConfig)(HostServices.Request(HostMessageType.RequestKind.GetOptions, ""))
        Launcher.AppStartup.PluginCatalogInstance = JsonMapX.DeSerialize(Of PlugInCollection)(HostServices.Request(HostMessageType.RequestKind.GetPluginCatalog, ""))
    End Sub

    ''' <summary>Stops the server as the tray's Stop (SimpleSvcStop) does: the StopServer command.</summary>
    Friend Function StopServer() As Boolean
        HostServices.Send(GUIConnection.ToServ.StopServer, Nothing)
        Return server.WaitForExit(10000)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not server.HasExited AndAlso Not StopServer() Then server.Kill()
        HostServices.Close()
        Connection.WriteGuiPort(savedGuiPort)
        Try
            IO.Directory.Delete(dataDir, True)
        Catch ex As IO.IOException
        End Try
    End Sub

End Class
