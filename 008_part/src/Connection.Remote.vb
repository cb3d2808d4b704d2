Imports System.Net
Imports System.Net.Sockets

' Remote management: the GUI port's commands from other machines, on the port and address of the
' Remote_* options, scrambled with the password hash as the GUIs' remote sessions send them.
Partial Friend NotInheritable Class Connection

    Private Shared RemoteListener As TcpListener

    ''' <summary>Opens the remote management port as the options say (unless open is False), closing the one open before.</summary>
    Friend Shared Sub ApplyRemoteManagement(Optional ByVal open As Boolean = True)
        If RemoteListener IsNot Nothing Then RemoteListener.Stop()
        RemoteListener = Nothing
        Dim cfg = ServerHost.Settings
        If Not open OrElse Not cfg.RemoteManEnabled OrElse cfg.RemoteManPassword Is Nothing Then Return
        Dim l As New TcpListener(If(cfg.RemoteManIP Is Nothing, IPAddress.Any, cfg.RemoteManIP.ToIPAddress()), cfg.RemoteManPort)
        Try
            l.Start()
        Catch ex As SocketException
            ServerHost.LogEvent(EventLogEntryType.Error, 106, "Could not open the remote management port " & cfg.RemoteManPort & ": " & ex.Message, "")
            Return
        End Try
        RemoteListener = l
        AcceptLoop(l, cfg.RemoteManPassword)
    End Sub

End Class
