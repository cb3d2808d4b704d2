' Stand-in for Windows service control (System.ServiceProcess.ServiceController), which Mono lacks on Linux.
' The service "sdnsplus[_instance]" is the DNS server process sdnsmain.exe beside the program: its state is read from
' the server's GUI port (HKLM SOFTWARE\WelviLix\Simple DNS Plus[\instance] GuiPort, default 53053; it answers =
' Running), and Start runs sdnsmain.exe.
Imports System.Net
Imports System.Net.Sockets

Namespace Global.System.ServiceProcess

    Public Enum ServiceControllerStatus
        Stopped = 1
        StartPending = 2
        StopPending = 3
        Running = 4
    End Enum

    Public Class TimeoutException
        Inherits Exception
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class ServiceController
        Private ReadOnly instance As String
        Private started As Process

        Public Sub New(ByVal name As String)
            Dim i = name.IndexOf("_"c)
            instance = If(i < 0, "", name.Substring(i + 1))
        End Sub

        Public ReadOnly Property Status As ServiceControllerStatus
            Get
                Try
                    Using c As New TcpClient
                        c.Connect(IPAddress.Loopback, GuiPort())
                    End Using
                    Return ServiceControllerStatus.Running
                Catch ex As SocketException
                    If started IsNot Nothing AndAlso Not started.HasExited Then Return ServiceControllerStatus.StartPending
                    Return ServiceControllerStatus.Stopped
                End Try
            End Get
        End Property

        Public Sub Start()
            Dim exe = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sdnsmain.exe")
            started = Process.Start(New ProcessStartInfo(exe) With {.UseShellExecute = False, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory})
        End Sub

        Public Sub WaitForStatus(ByVal desired As ServiceControllerStatus, ByVal timeout As TimeSpan)
            Dim until = Date.UtcNow + timeout
            While Status <> desired
                If Date.UtcNow > until Then Throw New TimeoutException("Time out has expired and the operation has not been completed.")
                Threading.Thread.Sleep(250)
            End While
        End Sub

        Private Function GuiPort() As Integer
            Using k = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\WelviLix\Simple DNS Plus" & If(instance.Length = 0, "", "\" & instance))
                Dim v = If(k Is Nothing, Nothing, k.GetValue("GuiPort"))
                Return If(v Is Nothing, 53053, CInt(v))
            End Using
        End Function
    End Class

End Namespace
