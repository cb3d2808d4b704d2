' Serves one TCP client connection by reading a DNS message, passing it to the request handler and
' writing back each reply message, then reading the next. Close sets the closed flag and closes
' the socket only once. The loop checks that flag and the shared server stop token after each
' await, so a close or a shutdown ends further reads and sends.
Imports System.Threading
Imports System.Net.Sockets
Imports WelviLix.SimpleDNS

Friend NotInheritable Class TcpDnsConnection

    Friend _closed As Boolean
    Friend _socket As Socket
    Friend _remoteAddress As SdnsIP

    Friend Async Function ReceiveMessagesAsync() As Task
        If _closed Then Return
        Dim ct As CancellationToken = ServerHost.StopSource.Token
        Do
            Dim rs As Byte()
            Try
                rs = Await NotifyIterator.ReceiveMessageAsync(_socket, 120000)
                If _closed Then Exit Do
            Catch
                Close()
                Exit Do
            End Try
            Metrics.RecordActivity(1)
            ' Bit 128 of byte 2 is the DNS header QR bit, which is set on responses, so a response
            ' arriving from the client ends the connection.
            If (rs(2) And 128) > 0 Then
                Close()
                Exit Do
            End If
            DnsStatistics.TcpRequests += 1
            Dim ms As Byte()() = Await DnsRequest.HandleRequestAsync(DnsRequest.Transport2.Tcp, _remoteAddress, New RecordReader(rs), ct)
            If _closed OrElse ct.IsCancellationRequested Then Exit Do
            ' An empty result from the handler means there is nothing to send, so the connection
            ' is dropped rather than left waiting.
            If ms.Length = 0 Then
                Close()
                Exit Do
            End If
            For Each m In ms
                Dim mb = New ArraySegment(Of Byte)(m)
                DnsStatistics.RecordPacket(mb)
                Metrics.RecordActivity(1)
                Try
                    Await NotifyIterator.SendMessageAsync(_socket, mb)
                Catch
                    Close()
                    Return
                End Try
                If _closed OrElse ct.IsCancellationRequested Then Return
            Next
        Loop
    End Function

    ''' <summary>
    ''' Close can be called more than once and from the loop's error paths, and any exception from
    ''' closing the socket is swallowed.
    ''' </summary>
    Friend Sub Close()
        If Not _closed Then
            _closed = True
            Try : _socket.Close() : Catch : End Try
        End If
    End Sub

End Class
