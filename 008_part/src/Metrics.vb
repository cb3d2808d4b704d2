''' <summary>The GUI connections, the server's activity count and why it stopped serving.</summary>
Friend Module Metrics

    ''' <summary>The open GUI/command connections; lock it to enumerate.</summary>
    Friend ReadOnly Connections As New List(Of Connection)
    ''' <summary>Shown to the GUIs while the server is not serving.</summary>
    Friend StopReason As String = ""
    Private Activity As Long

    Friend Sub RecordActivity(ByVal n As Integer)
        Threading.Interlocked.Add(Activity, n)
    End Sub

End Module
