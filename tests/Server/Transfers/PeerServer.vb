Imports Mono.Data.Sqlite
Imports Xunit

''' <summary>
''' A second server: the tests' sdnsmain.exe in a process of its own, DNS on 127.0.0.1 at port, its
''' own data folder with the options given (JSON members beside the listen endpoint) and zones
''' (name and settings JSON; a primary without records gets an SOA and an NS record). Its log is kept.
''' </summary>
Friend NotInheritable Class PeerServer
    Implements IDisposable

    ''' <summary>
    ''' The folder is passed to the process by -data and deleted in Dispose.
    ''' </summary>
    Friend ReadOnly DataDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "sdns-peer-" & Guid.NewGuid().ToString("N"))
    Friend ReadOnly Port As Integer = ServerFixture.FreePort()
    Private ReadOnly Proc As Process
    Private ReadOnly Output As New Text.StringBuilder

    Friend Sub New(ByVal options As String, ByVal ParamArray zones As (Name As String, Settings As String)())
        IO.Directory.CreateDirectory(DataDir)
        Using c As New SqliteConnection("Data Source=" & IO.Path.Combine(DataDir, "sdnsplus.db")), cmd = c.CreateCommand()
            c.Open()
            cmd.CommandText = "CREATE TABLE settings (id TEXT PRIMARY KEY, data TEXT);" &
                "CREATE TABLE zone (id INTEGER PRIMARY KEY, name TEXT NOT NULL, settings TEXT NOT NULL, dnsseckeys TEXT NOT NULL DEFAULT '[]', lastrefresh DATETIME);" &
                "INSERT INTO settings VALUES ('options', @p0);" & String.Concat(zones.Select(Function(z, i) "INSERT INTO zone (name,settings) VALUES (@n" & i & ",@s" & i & ");"))
            ' options is spliced after the endpoint member, so it must be bare JSON members. With
            ' port 5300 and options "A":1 the row becomes
            ' {"DNS_In_EndPoints":[{…"port":5300…}],"A":1}.
            cmd.Parameters.AddWithValue("@p0", "{""DNS_In_EndPoints"":[{""type"":""DNS"",""port"":" & Port & ",""ip"":""127.0.0.1""}]," & options & "}")
            For i = 0 To zones.Length - 1
                cmd.Parameters.AddWithValue("@n" & i, zones(i).Name)
                cmd.Parameters.AddWithValue("@s" & i, zones(i).Settings)
            Next
            cmd.ExecuteNonQuery()
        End Using
        ' sdnsmain.exe is looked for beside the test assembly and run under mono.
        Dim exe = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(PeerServer).Assembly.Location), "sdnsmain.exe")
        Proc = Process.Start(New ProcessStartInfo("mono", """" & exe & """ -data """ & DataDir & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Output lines arrive on another thread, so appends and Log reads share the lock on
        ' Output.
        AddHandler Proc.OutputDataReceived, Sub(s, e)
                                                SyncLock Output
                                                    Output.AppendLine(e.Data)
                                                End SyncLock
                                            End Sub
        Proc.BeginOutputReadLine()
        ' The constructor returns only once the log shows the DNS listener. Otherwise WaitFor
        ' throws a TimeoutException after 15 seconds.
        WaitFor(Function() Log.Contains("Listening for DNS requests"))
    End Sub

    Friend ReadOnly Property Log As String
        Get
            SyncLock Output
                Return Output.ToString()
            End SyncLock
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The process gets up to 5 seconds to exit before its folder is deleted. An IOException
        ' from the delete is ignored.
        Proc.Kill()
        Proc.WaitForExit(5000)
        Try
            IO.Directory.Delete(DataDir, True)
        Catch ex As IO.IOException
        End Try
    End Sub

End Class
