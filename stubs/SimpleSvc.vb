' Stand-in for the Windows service helpers SimpleSvcRun.exe and SimpleSvcStop.exe that the tray icon runs: this one
' program is built under both names. Run starts the server (the service stand-in runs sdnsmain.exe); Stop connects to
' the server's GUI port, checks its greeting and sends StopServer (code 102), as sdnsplus -x does.
Imports System.Net.Sockets
Imports System.ServiceProcess

Module SimpleSvc
    Function Main() As Integer
        Dim instance = ""
        Try
            instance = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "instance.txt")).Trim
        Catch
        End Try
        Dim svc As New ServiceController("sdnsplus" & If(instance.Length > 0, "_" & instance, ""))
        Try
            If IO.Path.GetFileNameWithoutExtension(Reflection.Assembly.GetEntryAssembly().Location) = "SimpleSvcRun" Then
                If svc.Status = ServiceControllerStatus.Running Then Return 0
                svc.Start()
                svc.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(30))
            Else
                Using c As New TcpClient("127.0.0.1", svc.GuiPort()), s = c.GetStream
                    Dim hello(9) As Byte
                    If s.Read(hello, 0, 10) <> 10 OrElse hello(0) <> 56 OrElse hello(1) <> 252 Then Return 1
                    s.Write({102, 0, 0, 0, 0}, 0, 5)
                End Using
                svc.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(30))
            End If
        Catch ex As Exception
            Console.WriteLine("Error: " & ex.Message)
            Return 1
        End Try
        Return 0
    End Function
End Module
