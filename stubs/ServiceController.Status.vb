' Stand-in for the state of the Windows service (System.ServiceProcess.ServiceController.Status and WaitForStatus), with
' ServiceController.vb: the service "sdnsplus[_instance]" runs while the server's GUI port (registry value GuiPort,
' as HostMessageType.GetDefaultPort reads it, default 53053) takes connections.
Imports System.Net
Imports System.Net.Sockets
Imports System.ServiceProcess

Partial Friend NotInheritable Class ServiceController

    ''' <summary>The GUI port of the service's instance (the name's part after "_").</summary>
    Friend Function GuiPort() As Integer
        Dim i = ServiceName.IndexOf("_"c)
        Using k = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\WelviLix\Simple DNS Plus" & If(i < 0, "", "\" & ServiceName.Substring(i + 1)))
            Return If(k Is Nothing OrElse k.GetValue("GuiPort") Is Nothing, 53053, CInt(k.GetValue("GuiPort")))
        End Using
    End Function

    Friend ReadOnly Property Status As ServiceControllerStatus
        Get
            Try
                Using c As New TcpClient
                    c.Connect(IPAddress.Loopback, GuiPort())
                End Using
                Return ServiceControllerStatus.Running
            Catch ex As SocketException
                Return ServiceControllerStatus.Stopped
            End Try
        End Get
    End Property

    Friend Sub WaitForStatus(ByVal desired As ServiceControllerStatus, ByVal timeout As TimeSpan)
        Dim until = Date.UtcNow + timeout
        While Status <> desired
            If Date.UtcNow > until Then Throw New System.ServiceProcess.TimeoutException("Time out has expired and the operation has not been completed.")
            Threading.Thread.Sleep(250)
        End While
    End Sub

End Class
