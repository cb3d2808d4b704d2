Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports WelviLix.SimpleDNS

''' <summary>
''' DNS over TLS (DoT endpoints): each connection is a TLS stream carrying DNS messages with the
''' 2-byte length prefix of DNS over TCP, answered through DnsRequest. The endpoint's
''' CertificateName is a PKCS#12 file without password (a name without a path is read from the
''' data folder), as Mono has no certificate store that the name could select from.
''' </summary>
Friend NotInheritable Class DotListener
    Friend Options As DnsEndpoint

    Private Shared ReadOnly Running As New List(Of DotListener)
    Private _listener As TcpListener
    Private _certificate As X509Certificate2
    Private _stopped As Boolean

    ''' <summary>Starts one listener per address of the endpoint (IPv4 and IPv6 for any address).</summary>
    Friend Shared Sub Start(ByVal ep As DnsEndpoint)
        Dim addresses = If(ep.IsAnyAddress, New SdnsIP() {SdnsIPv4.Any, SdnsIPv6.Any}, New SdnsIP() {ep.Address})
        For Each a In addresses
            Dim dot As New DotListener With {.Options = ep}
            Dim err As String = Nothing
            If dot.TryStart(a, err) Then
                SyncLock Running
                    Running.Add(dot)
                End SyncLock
                ServerHost.LogEvent(EventLogEntryType.Information, 1, "Listening for DNS requests via TLS (DoT) on " & a.ToString() & " port " & ep.Port, "")
            Else
                ServerHost.LogEvent(EventLogEntryType.Error, 103, "Could not start DoT listener " & ep.ToString() & ": " & err, "")
            End If
        Next
    End Sub

    Friend Shared Sub StopAll()
        SyncLock Running
            For Each d In Running
                d._stopped = True
                d._listener.Stop()
            Next
            Running.Clear()
        End SyncLock
    End Sub

    Private Function TryStart(ByVal address As SdnsIP, ByRef errorMessage As String) As Boolean
        Try
            _certificate = New X509Certificate2(IO.Path.Combine(ServerHost.DataDirectory, Options.CertificateName))
            If Not _certificate.HasPrivateKey Then Throw New Exception("The certificate file " & Options.CertificateName & " holds no private key")
            _listener = New TcpListener(address.ToIPAddress(), Options.Port)
            If address.IsIPv6() Then _listener.Server.SetSocketOption(SocketOptionLevel.IPv6, SocketOptionName.IPv6Only, True)
            _listener.Start()
        Catch ex As Exception
            errorMessage = ex.Message
            Return False
        End Try
        AcceptLoop()
        Return True
    End Function

    Private Async Sub AcceptLoop()
        Do
            Dim client As TcpClient
            Try
                client = Await _listener.AcceptTcpClientAsync()
            Catch ex As Exception
                If Not _stopped Then DiagnosticLog.Write(0, "DoT listener - error accepting a connection: " & ex.Message, False)
                Exit Sub
            End Try
            Serve(client)
        Loop
    End Sub

    ''' <summary>
    ''' Answers the requests of one connection until the client closes it, is idle for 120 seconds,
    ''' sends a response instead of a request, or gets no reply.
    ''' </summary>
    Private Async Sub Serve(ByVal client As TcpClient)
        Dim ip = SdnsIP.FromIPAddress(DirectCast(client.Client.RemoteEndPoint, IPEndPoint).Address)
        Dim ct = ServerHost.StopSource.Token
        Try
            Using ssl As New SslStream(client.GetStream(), False)
                Await ssl.AuthenticateAsServerAsync(_certificate)
                Do
                    Dim msg = Await ReadMessageAsync(ssl)
                    If msg Is Nothing OrElse msg.Length < 12 OrElse (msg(2) And 128) <> 0 Then Exit Do
                    Metrics.RecordActivity(1)
                    DnsStatistics.DotRequests += 1
                    Dim replies = Await DnsRequest.HandleRequestAsync(DnsRequest.Transport2.DoT, ip, New RecordReader(msg), ct)
                    If replies.Length = 0 OrElse _stopped OrElse ct.IsCancellationRequested Then Exit Do
                    For Each r In replies
                        DnsStatistics.RecordPacket(New ArraySegment(Of Byte)(r))
                        Dim b(r.Length + 1) As Byte
                        b(0) = CByte(r.Length >> 8)
                        b(1) = CByte(r.Length And 255)
                        Array.Copy(r, 0, b, 2, r.Length)
                        Await ssl.WriteAsync(b, 0, b.Length)
                    Next
                Loop
            End Using
        Catch ex As Exception
            DiagnosticLog.Write(0, "DoT connection from " & ip.ToString() & " ended: " & ex.Message, False)
        Finally
            client.Close()
        End Try
    End Sub

    ''' <summary>The next message without its length prefix; Nothing when the stream ends or stays idle.</summary>
    Private Shared Async Function ReadMessageAsync(ByVal s As IO.Stream) As Task(Of Byte())
        Dim len(1) As Byte
        If Not Await ReadExactlyAsync(s, len) Then Return Nothing
        Dim msg(((CInt(len(0)) << 8) Or len(1)) - 1) As Byte
        If Not Await ReadExactlyAsync(s, msg) Then Return Nothing
        Return msg
    End Function

    Private Shared Async Function ReadExactlyAsync(ByVal s As IO.Stream, ByVal buf As Byte()) As Task(Of Boolean)
        Dim pos = 0
        Do While pos < buf.Length
            Dim read = s.ReadAsync(buf, pos, buf.Length - pos)
            If Await Task.WhenAny(read, Task.Delay(120000)) IsNot read Then Return False
            Dim n = Await read
            If n = 0 Then Return False
            pos += n
        Loop
        Return True
    End Function

End Class
