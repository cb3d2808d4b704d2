Imports Mono.Data.Sqlite
Imports WelviLix.SimpleDNS

''' <summary>
''' The server's SQLite database: the zones with their saved record versions, the plug-ins' states
''' and the settings rows (options, plugins, slaveserial). One connection, used under a lock.
''' Statements name their values @p1, @p2, ... in the order given.
''' </summary>
Friend Module Database

    Friend Const FileName As String = "sdnsplus.db"
    Private Conn As SqliteConnection
    Private ReadOnly Lock As New Object

    Private Const Schema As String =
        "CREATE TABLE IF NOT EXISTS zone (id INTEGER PRIMARY KEY, name TEXT NOT NULL, settings TEXT NOT NULL, dnsseckeys TEXT NOT NULL DEFAULT '[]', lastrefresh DATETIME);" &
        "CREATE TABLE IF NOT EXISTS zonerecords (zoneid INTEGER NOT NULL, serial INTEGER, timestamp TEXT, savenote TEXT, recorddata BLOB, current INTEGER NOT NULL DEFAULT 0);" &
        "CREATE INDEX IF NOT EXISTS zonerecords_zone ON zonerecords (zoneid, current);" &
        "CREATE TABLE IF NOT EXISTS pluginstate (id TEXT PRIMARY KEY, state TEXT);" &
        "CREATE TABLE IF NOT EXISTS settings (id TEXT PRIMARY KEY, data TEXT);" &
        "INSERT OR IGNORE INTO settings (id,data) VALUES ('slaveserial','0');"

    ''' <summary>Opens (and on first use creates) the database file.</summary>
    Friend Sub Open(ByVal path As String)
        SyncLock Lock
            Conn = New SqliteConnection("Data Source=" & path)
            Conn.Open()
            Modify(Schema)
        End SyncLock
    End Sub

    Friend Sub Close()
        SyncLock Lock
            If Conn IsNot Nothing Then Conn.Close()
            Conn = Nothing
        End SyncLock
    End Sub

    Private Function Command(ByVal sql As String, ByVal params As Object()) As SqliteCommand
        Dim cmd = Conn.CreateCommand()
        cmd.CommandText = sql
        For i = 0 To If(params, {}).Length - 1
            cmd.Parameters.AddWithValue("@p" & (i + 1), params(i))
        Next
        Return cmd
    End Function

    ''' <summary>Runs a query and hands each row to rowAction.</summary>
    Friend Sub Read(ByVal sql As String, ByVal params As Object(), ByVal rowAction As Action(Of IDataRecord))
        SyncLock Lock
            Using cmd = Command(sql, params), rd = cmd.ExecuteReader()
                While rd.Read()
                    rowAction(rd)
                End While
            End Using
        End SyncLock
    End Sub

    ''' <summary>Runs statements that change data; the number of rows changed.</summary>
    Friend Function Modify(ByVal sql As String, ByVal ParamArray params As Object()) As Integer
        SyncLock Lock
            Using cmd = Command(sql, params)
                Return cmd.ExecuteNonQuery()
            End Using
        End SyncLock
    End Function

    ''' <summary>The text of a settings row, Nothing when there is none.</summary>
    Friend Function GetText(ByVal id As String) As String
        Dim result As String = Nothing
        Read("SELECT data FROM settings WHERE id=@p1", {id}, Sub(r) result = If(IsDBNull(r("data")), Nothing, CStr(r("data"))))
        Return result
    End Function

    Friend Sub SetJson(ByVal id As String, ByVal value As Json.Object)
        Modify("INSERT OR REPLACE INTO settings (id,data) VALUES (@p1,@p2)", id, value.EncodeJson(True, 0))
    End Sub

    ''' <summary>Writes a consistent copy of the live database to a file; "" or the error.</summary>
    Friend Function Backup(ByVal toFile As String) As String
        Try
            If IO.File.Exists(toFile) Then IO.File.Delete(toFile)
            Modify("VACUUM INTO @p1", toFile)
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

End Module
