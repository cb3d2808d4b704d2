' Stand-in for Windows service control (System.ServiceProcess.ServiceController), which Mono on
' Linux lacks: there is no service manager to ask. Starting the service "sdnsplus[_instance]"
' starts the server program sdnsmain.exe beside the calling program as a background process of
' its own (under Mono, with its output discarded), as the service manager would run it. The
' instance comes from instance.txt beside the programs, as both programs read it. A service that already runs
' (ServiceController.Status.vb) is not started again.

''' <summary>Starts the DNS server service (stand-in: the server program in the background).</summary>
Friend NotInheritable Class ServiceController

    Private ReadOnly ServiceName As String

    Friend Sub New(ByVal name As String)
        ServiceName = name
    End Sub

    Friend Sub Start()
        Dim exe = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(ServiceController).Assembly.Location), "sdnsmain.exe")
        If Not IO.File.Exists(exe) Then Throw New InvalidOperationException("Service " & ServiceName & " is not installed (" & exe & " not found)")
        If Status = ServiceProcess.ServiceControllerStatus.Running Then Throw New InvalidOperationException("Service " & ServiceName & " is already running")
        Process.Start("/bin/sh", "-c ""exec mono '" & exe & "' > /dev/null 2>&1 &""").WaitForExit()
    End Sub

End Class
