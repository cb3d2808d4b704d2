Imports System.Text
Imports WelviLix.SimpleDNS

' The commands of the command-line tool (sdnsplus.exe).
Partial Friend NotInheritable Class Connection

    <GuiCommand(InMsgType.ClearCache)>
    Private Sub OnClearCache(ByVal data As Byte())
        CacheManager.Clear()
        ServerHost.LogEvent(EventLogEntryType.Information, 5, "DNS cache cleared", "")
    End Sub

    <GuiCommand(InMsgType.StopServer)>
    Private Sub OnStopServer(ByVal data As Byte())
        ServerHost.StopServer("Stopped by command", True)
    End Sub

    ''' <summary>Copies the live database to the file named; replies "1", or "0" and the error.</summary>
    <GuiCommand(InMsgType.BackupDB)>
    Private Sub OnBackupDB(ByVal data As Byte())
        Dim err = Database.Backup(Encoding.UTF8.GetString(data))
        If err.Length = 0 Then ServerHost.LogEvent(EventLogEntryType.Information, 6, "Database backed up to " & Encoding.UTF8.GetString(data), "")
        SendMessage(MsgType.Response, If(err.Length = 0, "1", "0" & err))
    End Sub

    <GuiCommand(InMsgType.EnableRemoteMan)>
    Private Sub OnEnableRemoteMan(ByVal data As Byte())
        ServerHost.Settings.RemoteManEnabled = True
        ServerHost.Settings.RemoteManPassword = ServerConfig.HashPassword(Encoding.UTF8.GetString(data))
        ServerHost.Settings.Save()
        ApplyRemoteManagement()
        ServerHost.LogEvent(EventLogEntryType.Information, 7, "Remote management enabled", "")
    End Sub

    ''' <summary>The zone named (wire form) is removed.</summary>
    <GuiCommand(InMsgType.DeleteZone)>
    Private Sub OnDeleteZone(ByVal data As Byte())
        Dim name = DomName.FromBytes(data, 0)
        Dim zone As ManagedZone = Nothing
        If ZoneManager.Zones.TryGetValue(name, zone) Then
            ZoneManager.RemoveZone(zone)
        Else
            ServerHost.LogEvent(EventLogEntryType.Warning, 8, "Zone " & name.ToString(ServerHost.Settings.LogIdnNative) & " to remove is not here", "")
        End If
    End Sub

    ''' <summary>
    ''' Adds or updates a zone: name (wire form), group (length 0 or 4), primary IP (length 0, 4 or
    ''' 16; a secondary zone) and the zone file name (UTF-8, the rest). The file is read from the
    ''' path given or, when that does not exist, from the ZoneFiles folder.
    ''' </summary>
    <GuiCommand(InMsgType.CmdLineUpdateZoneEx)>
    Private Async Function OnCmdLineUpdateZone(ByVal data As Byte()) As Task
        Dim pos = 0
        Dim name = DomName.FromBytes(data, pos)
        Dim len As Integer = data(pos)
        Dim group = If(len = 4, data.GetInt32(pos + 1), -1)
        pos += 1 + len
        len = data(pos)
        Dim ip = If(len > 0, SdnsIP.FromBytes(data, pos + 1, len), Nothing)
        pos += 1 + len
        Dim file = Encoding.UTF8.GetString(data, pos, data.Length - pos)
        Dim text = ""
        If file.Length > 0 Then
            If Not IO.File.Exists(file) Then file = IO.Path.Combine(ServerHost.DataDirectory, "ZoneFiles", file.Substring(file.LastIndexOfAny({"/"c, "\"c}) + 1))
            Try
                text = IO.File.ReadAllText(file)
            Catch ex As Exception
                ServerHost.LogEvent(EventLogEntryType.Error, 9, "Zone " & name.ToString(False) & " not updated: " & ex.Message, "")
                Return
            End Try
        End If
        If Await ZoneApi.UpsertZoneAsync(name, text, ip, group) Then
            ServerHost.LogEvent(EventLogEntryType.Information, 10, "Zone " & name.ToString(False) & " updated from the command line", "")
        Else
            ServerHost.LogEvent(EventLogEntryType.Error, 9, "Zone " & name.ToString(False) & " not updated: " & If(file.Length = 0, "no zone file", "the zone file " & file & " has errors"), "")
        End If
    End Function

End Class
