Imports System.Text

' The cache commands of the GUI port.
Partial Friend NotInheritable Class Connection

    ''' <summary>
    ''' Writes the cache to the file named (UTF-8, the message data) in the cache viewer's format;
    ''' replies "1", or "0" and the error, as for a database backup.
    ''' </summary>
    <GuiCommand(InMsgType.CacheSnapshot)>
    Private Sub OnCacheSnapshot(ByVal data As Byte())
        Dim file = Encoding.UTF8.GetString(data)
        Dim err = ""
        Try
            CacheManager.WriteSnapshot(file)
            ServerHost.LogEvent(EventLogEntryType.Information, 12, "Cache snapshot written to " & file, "")
        Catch ex As Exception
            err = ex.Message
        End Try
        SendMessage(MsgType.Response, If(err.Length = 0, "1", "0" & err))
    End Sub

End Class
