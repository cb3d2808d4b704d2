Imports System.Net.Sockets

''' <summary>Socket reads and writes as tasks, and the DNS-over-TCP framing (a 2-byte length).</summary>
Friend Module NotifyIterator

    ''' <summary>
    ''' Wraps the socket's Begin/End receive pair in a task whose result is the byte count read; a
    ''' count of 0 means the peer closed the connection.
    ''' </summary>
    Friend Function ReceiveAsync(ByVal s As Socket, ByVal buf As Byte(), ByVal offset As Integer, ByVal count As Integer) As Task(Of Integer)
        Return Task.Factory.FromAsync(Function(cb, st) s.BeginReceive(buf, offset, count, SocketFlags.None, cb, st), AddressOf s.EndReceive, Nothing)
    End Function

    ''' <summary>
    ''' Like ReceiveAsync but for sending; a send may take fewer than count bytes, so callers loop
    ''' until all are sent.
    ''' </summary>
    Private Function SendAsync(ByVal s As Socket, ByVal buf As Byte(), ByVal offset As Integer, ByVal count As Integer) As Task(Of Integer)
        Return Task.Factory.FromAsync(Function(cb, st) s.BeginSend(buf, offset, count, SocketFlags.None, cb, st), AddressOf s.EndSend, Nothing)
    End Function

    ''' <summary>Fills buf or throws when the peer closes or timeoutMs passes first.</summary>
    Private Async Function ReadExactlyAsync(ByVal s As Socket, ByVal buf As Byte(), ByVal timeoutMs As Integer) As Task
        Dim pos = 0
        Do While pos < buf.Length
            Dim read = ReceiveAsync(s, buf, pos, buf.Length - pos)
            ' The timeout restarts for each read, so a reply arriving in small pieces can take
            ' longer than timeoutMs in total.
            If Await Task.WhenAny(read, Task.Delay(timeoutMs)) IsNot read Then Throw New TimeoutException("No data received in time")
            Dim n = Await read
            If n = 0 Then Throw New IO.EndOfStreamException("Connection closed")
            pos += n
        Loop
    End Function

    ''' <summary>The next message of a DNS-over-TCP connection (without its length prefix).</summary>
    Friend Async Function ReceiveMessageAsync(ByVal s As Socket, ByVal timeoutMs As Integer) As Task(Of Byte())
        Dim len(1) As Byte
        Await ReadExactlyAsync(s, len, timeoutMs)
        ' The prefix is big-endian: bytes 1 and 44 give 1*256+44 = 300, so the array has indices 0
        ' to 299; a zero length gives an empty array.
        Dim msg(((CInt(len(0)) << 8) Or len(1)) - 1) As Byte
        Await ReadExactlyAsync(s, msg, timeoutMs)
        Return msg
    End Function

    Friend Async Function SendMessageAsync(ByVal s As Socket, ByVal msg As ArraySegment(Of Byte)) As Task
        ' The buffer is two bytes longer than the message, for the prefix; a message longer than
        ' 65535 bytes makes CByte throw.
        Dim b(msg.Count + 1) As Byte
        b(0) = CByte(msg.Count >> 8)
        b(1) = CByte(msg.Count And 255)
        Array.Copy(msg.Array, msg.Offset, b, 2, msg.Count)
        Dim pos = 0
        Do While pos < b.Length
            ' Each send returns how many bytes it took, and pos moves past them before the next
            ' call.
            pos += Await SendAsync(s, b, pos, b.Length - pos)
        Loop
    End Function

    Friend Sub ForEach(Of T)(ByVal items As IEnumerable(Of T), ByVal action As Action(Of T))
        For Each item In items
            action(item)
        Next
    End Sub

End Module
