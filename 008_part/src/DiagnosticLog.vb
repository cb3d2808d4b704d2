Imports System.Text
Imports WelviLix.SimpleDNS

''' <summary>
''' The server's activity log: entries of one or more lines (a request and the reply to it) that go
''' to the console, to connected log viewers and, with the ActiveLogBuffer option, to a buffer of
''' the latest lines for the support file.
''' </summary>
Friend Module DiagnosticLog

    Friend Enum LogEventType
        Event_Information = 0
    End Enum

    ''' <summary>Write entries to the console (the server runs in the foreground).</summary>
    Friend ConsoleOutput As Boolean
    ''' <summary>The latest lines, UTF-8, oldest first.</summary>
    Friend ReadOnly LogBuffer As New List(Of Byte())
    <ThreadStatic()> Private Pending As List(Of String)

    ''' <summary>Whether anything takes the log; callers skip building lines when not.</summary>
    Friend ReadOnly Property Enabled As Boolean
        Get
            Return ConsoleOutput OrElse (ServerHost.Settings IsNot Nothing AndAlso ServerHost.Settings.ActiveLogBuffer) OrElse Viewers().Any()
        End Get
    End Property

    Private Function Viewers() As IEnumerable(Of Connection)
        SyncLock Metrics.Connections
            Return Metrics.Connections.Where(Function(c) c.Flag2).ToList()
        End SyncLock
    End Function

    ''' <summary>
    ''' Adds a line at an indent level to the current entry; continued keeps the entry open for
    ''' more lines (EndEntry closes it), otherwise it is written out now.
    ''' </summary>
    Friend Sub Write(ByVal level As Integer, ByVal text As String, ByVal continued As Boolean)
        If Pending Is Nothing Then Pending = New List(Of String)
        Pending.Add(DateTime.Now.ToString("HH:mm:ss ") & Space(Math.Max(0, level) * 2) & text)
        If Not continued Then EndEntry()
    End Sub

    ''' <summary>Writes out the lines of the current entry.</summary>
    Friend Sub EndEntry()
        If Pending Is Nothing OrElse Pending.Count = 0 Then Exit Sub
        Dim lines = Pending.ToArray()
        Pending.Clear()
        If ConsoleOutput Then
            SyncLock LogBuffer
                For Each l In lines
                    Console.WriteLine(l)
                Next
            End SyncLock
        End If
        If ServerHost.Settings IsNot Nothing AndAlso ServerHost.Settings.ActiveLogBuffer Then
            SyncLock LogBuffer
                For Each l In lines
                    LogBuffer.Add(Encoding.UTF8.GetBytes(l))
                Next
                If LogBuffer.Count > ServerHost.Settings.ActiveLogLines Then LogBuffer.RemoveRange(0, LogBuffer.Count - ServerHost.Settings.ActiveLogLines)
            End SyncLock
        End If
        Dim packed = PackLines(lines.Select(Function(l) Encoding.UTF8.GetBytes(l)))
        For Each c In Viewers()
            If lines.Length > 1 Then c.SendMessage(MsgType.LogLineMulti, packed) Else c.SendMessage(MsgType.LogLine, lines(0))
        Next
    End Sub

    ''' <summary>Several lines as one message: each line a 2-byte length and its UTF-8 bytes.</summary>
    Friend Function PackLines(ByVal lines As IEnumerable(Of Byte())) As Byte()
        Dim packed As New BABuilder
        For Each b In lines
            packed.AppendNum(CUShort(b.Length))
            packed.Append(b)
        Next
        Return packed.ToBytes()
    End Function

    ''' <summary>A request as it arrived, in hex (the raw-packet log option).</summary>
    Friend Sub WriteRaw(ByVal flags As Byte, ByVal data As Byte(), ByVal recType As DNSRecType, ByVal recClass As DnsConstants.QueryClass, ByVal name As DomName, ByVal ip As SdnsIP)
        Write(0, "Raw request from " & ip.ToString() & " for " & ModuleDNSRecTypes.Name(recType) & "/" & DnsConstants.ClassName(recClass) & " " &
              name.ToString(False) & " (flags " & flags.ToString("X2") & "): " & data.ToHex(), False)
    End Sub

End Module
