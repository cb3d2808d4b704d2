Imports System.Net.Sockets
Imports System.Text
Imports WelviLix.SimpleDNS

Partial Friend NotInheritable Class Connection
    Friend UseCipher As Boolean
    Friend ConnectionId As Integer
    Friend Socket As Socket

    ''' <summary>
    ''' Receive buffer. SRd counts the valid bytes at its start. Each message is consumed from index
    ''' 0 and the leftover bytes are shifted down, so the buffer holds at most one partial header or
    ''' payload plus whatever follows it.
    ''' </summary>
    Private Buf() As Byte = New Byte(0 To 1023) {}
    Private SRd As Integer
    Public Flag1 As Boolean
    Public Flag2 As Boolean
    Public Flag3 As Boolean
    Public Flag4 As Boolean
    Public Tags As New Dictionary(Of Guid, Object)
    Friend Cipher As GUIConnection.JHScrambler
    ''' <summary>
    ''' readMT and readSize hold the header of the message being assembled. readFull is True once
    ''' those five header bytes have been consumed and only the payload is still awaited.
    ''' </summary>
    Private readMT As InMsgType
    Private readSize As Integer
    Private readFull As Boolean = False
    ''' <summary>
    ''' The values last reported by SendStatus, kept so that a call can be skipped when nothing has
    ''' changed.
    ''' </summary>
    Private SLastUD As Integer
    Private SLastUT As Long
    Private SLastCQ As Integer
    Private SLastComp As Boolean
    Private PendingText As String = Nothing
    Private PendingCount As Integer

    Private Shared nextID As Integer = 100

    ''' <summary>
    ''' The id comes from the shared counter, so the first connection gets 100 and each later one
    ''' gets the next integer.
    ''' </summary>
    Friend Sub New(ByVal BinWriter As Boolean)
        UseCipher = BinWriter
        ConnectionId = nextID
        nextID += 1
    End Sub

    ''' <summary>
    ''' When an instance name is set, the registry path gets an extra subkey named after it. A
    ''' missing key and a missing value both fall back to port 53053. A stored value must be a DWORD
    ''' for the cast to succeed.
    ''' </summary>
    Friend Shared Function ReadGuiPort() As Integer
        Dim rk As Microsoft.Win32.RegistryKey
        rk = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\WelviLix\Simple DNS Plus" & If(String.IsNullOrEmpty(ServerHost.InstanceName), "", "\" & ServerHost.InstanceName))
        If rk Is Nothing Then Return 53053
        Dim vlu = rk.GetValue("GuiPort")
        rk.Close()
        If vlu Is Nothing Then Return 53053
        Return DirectCast(vlu, Integer)
    End Function

    ''' <summary>
    ''' Writes to the same path that ReadGuiPort reads, creating the key if it is absent.
    ''' </summary>
    Friend Shared Sub WriteGuiPort(ByVal v As Integer)
        Dim k = My.Computer.Registry.LocalMachine.CreateSubKey( _
                       "SOFTWARE\WelviLix\Simple DNS Plus" & If(String.IsNullOrEmpty(ServerHost.InstanceName), "", "\" & ServerHost.InstanceName))
        k.SetValue("GuiPort", v, Microsoft.Win32.RegistryValueKind.DWord)
        k.Close()
    End Sub

    ''' <summary>
    ''' Called from the receive loop and from the send paths on any socket failure. Errors from
    ''' closing the socket are ignored.
    ''' </summary>
    Friend Sub Disconnect()
        SyncLock Metrics.Connections
            Metrics.Connections.Remove(Me)
        End SyncLock
        Try
            Socket.Close()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The greeting is ten bytes: five fixed header bytes, the major, minor and build numbers of
    ''' the running version, a zero byte and the license state. The read loop starts only after the
    ''' send was queued. If queuing fails, the connection is dropped and no reading begins.
    ''' </summary>
    Friend Sub SendHello()
        Dim hdr() As Byte = {56, 252, 137, 86, 198}
        Dim msg(0 To 9) As Byte
        hdr.CopyTo(msg, 0)
        msg(5) = CByte(My.Application.Info.Version.Major)
        msg(6) = CByte(My.Application.Info.Version.Minor)
        msg(7) = CByte(My.Application.Info.Version.Build)
        msg(8) = 0
        msg(9) = CByte(LicenseManager._licenseState)
        Try
            Socket.BeginSend(msg, 0, msg.Length, SocketFlags.None, Nothing, Nothing)
        Catch
            Disconnect()
            Exit Sub
        End Try
        ReadFWData()
    End Sub

    ''' <summary>
    ''' Loops until the peer closes or a receive fails. Each message is a 5-byte header followed by
    ''' its payload. Example: 12 bytes arrive and the header gives a length of 4. The header is
    ''' stripped, leaving 7 bytes. The 4-byte payload is handled, and the last 3 bytes move to the
    ''' front to start the next header.
    ''' </summary>
    Private Async Sub ReadFWData()
        While True
            'read more data from the socket
            If SRd >= Buf.Length Then
                ' Grows the full buffer, at most doubling it and capped at the announced message
                ' size, so that payloads larger than 1024 bytes can be collected.
                ReDim Preserve Buf(0 To CInt(Math.Min(CLng(Buf.Length) * 2, readSize)) - 1)
            End If
            Dim y As Integer
            Try
                y = Await NotifyIterator.ReceiveAsync(Socket, Buf, SRd, Buf.Length - SRd)
            Catch
                Disconnect()
                Exit Sub
            End Try
            ' A zero-byte receive means the remote end closed the connection.
            If y = 0 Then
                Disconnect()
                Exit Sub
            End If
            SRd += y

            Do
                If Not readFull Then
                    If SRd < 5 Then Exit Do
                    ' Only the five header bytes are descrambled here. The payload is descrambled
                    ' separately once all of it has arrived.
                    If UseCipher Then Cipher.DeScramble(Buf, 0, 5)
                    readMT = CType(Buf(0), InMsgType)
                    readSize = ArrayUtility.GetInt32(Buf, 1)
                    ' A negative length cannot be framed, so the connection is dropped.
                    If readSize < 0 Then
                        Disconnect()
                        Exit Sub
                    End If
                    readFull = True
                    SRd -= 5
                    If SRd > 0 Then Array.Copy(Buf, 5, Buf, 0, SRd)
                End If

                If SRd < readSize Then Exit Do

                If UseCipher Then Cipher.DeScramble(Buf, 0, readSize)
                ' Awaited before the buffer is shifted, so the payload is still at the start of
                ' Buf and readMT and readSize still describe it.
                Await FWReadMsgData()
                SRd -= readSize
                If SRd > 0 Then
                    Array.Copy(Buf, readSize, Buf, 0, SRd)
                End If
                ' The inner loop continues, so every complete message from one receive is handled
                ' before the next read.
                readFull = False
            Loop
        End While
    End Sub

    ''' <summary>
    ''' The length field counts the payload plus the one format byte that comes before the UTF-8
    ''' text. For example, "Hi" gives a 2-byte body, an 8-byte frame and a length of 3.
    ''' </summary>
    Friend Sub SendTextWithKind(ByVal Data As String, ByVal mt As TxtMsgFmt)
        Dim s = Encoding.UTF8.GetBytes(Data)
        Dim msg(s.Length + 5) As Byte
        msg(0) = CByte(MsgType.MsgBox)
        ArrayUtility.SetInt(msg, 1, s.Length + 1)
        msg(5) = CByte(mt)
        Array.Copy(s, 0, msg, 6, s.Length)
        SendBytes(msg)
    End Sub

    Friend Sub SendText(ByVal s As String)
        SendMessage(MsgType.Response, System.Text.Encoding.UTF8.GetBytes(s))
    End Sub
    Friend Sub SendText(ByVal s() As Byte)
        SendMessage(MsgType.Response, s)
    End Sub
    Friend Sub SendMessage(ByVal typ As MsgType, ByVal s As String)
        SendMessage(typ, System.Text.Encoding.UTF8.GetBytes(s))
    End Sub
    ''' <summary>
    ''' Sends a frame with a zero length and no payload.
    ''' </summary>
    Friend Sub SendEmptyMessage(ByVal typ As MsgType)
        Dim Data1 As Byte() = New Byte(0 To 4) {}
        Data1(0) = CByte(typ)
        Array.Clear(Data1, 1, 4)
        SendBytes(Data1)
    End Sub
    Friend Sub SendByteMessage(ByVal typ As MsgType, ByVal b As Byte)
        Dim Data2 As Byte() = New Byte(0 To 5) {}
        Data2(0) = CByte(typ)
        ' The length field is filled by hand as the bytes 0, 0, 0, 1, announcing a single payload
        ' byte.
        Array.Clear(Data2, 1, 3)
        Data2(4) = 1
        Data2(5) = b
        SendBytes(Data2)
    End Sub
    ''' <summary>
    ''' Outgoing frames use the same layout as incoming ones: a type byte, a 32-bit payload length
    ''' at offset 1, then the payload from offset 5.
    ''' </summary>
    Friend Sub SendMessage(ByVal typ As MsgType, ByVal s() As Byte)
        Dim data(0 To s.Length + 4) As Byte

        data(0) = CByte(typ)
        ArrayUtility.SetInt(data, 1, s.Length)
        Array.Copy(s, 0, data, 5, s.Length)

        SendBytes(data)
    End Sub
    ''' <summary>
    ''' Copies Len bytes of s starting at ofs. With Len zero, only the 5-byte header is sent.
    ''' </summary>
    Friend Sub SendMessageRange(ByVal typ As MsgType, ByVal s() As Byte, ByVal ofs As Integer, ByVal Len As Integer)
        Dim data(0 To Len + 4) As Byte

        data(0) = CByte(typ)
        ArrayUtility.SetInt(data, 1, Len)
        If Len > 0 Then Array.Copy(s, ofs, data, 5, Len)

        SendBytes(data)
    End Sub

    ''' <summary>
    ''' The send completion is never observed, and only a failure to start the send causes a
    ''' disconnect. With the cipher on, msg itself is scrambled before it is sent, so callers should
    ''' not reuse the array afterwards.
    ''' </summary>
    Friend Sub SendBytes(ByVal msg() As Byte)
        If UseCipher Then Cipher.Scramble(msg, 0, msg.Length)
        Try
            Socket.BeginSend(msg, 0, msg.Length, SocketFlags.None, Nothing, Socket)
        Catch
            Disconnect()
        End Try
    End Sub

    Friend Sub SendStatus()
        'make sure every time this function is called it checks if anything has been changed
        Dim ud As Integer = If(ServerHost.IsServing, DnsStatistics.GetUptimeSeconds() \ 60, 0)
        Dim ut = DnsStatistics.TotalRequests()
        Dim cq = CacheManager.RecordsCachedCount()

        ' Uptime changes only once a minute, so repeated calls usually send nothing until a count
        ' or the serving state changes.
        If ServerHost.IsServing = SLastComp AndAlso ud = SLastUD AndAlso ut = SLastUT AndAlso cq = SLastCQ Then Exit Sub
        SLastUD = ud
        SLastUT = ut
        SLastCQ = cq
        SLastComp = ServerHost.IsServing

        ' The stop reason is appended only while not serving. Otherwise the payload is just the
        ' fixed 16 bytes.
        Dim sn() As Byte = New Byte(0 To -1) {}
        If Not ServerHost.IsServing Then
            sn = Encoding.UTF8.GetBytes(Metrics.StopReason)
        End If

        ' Payload layout after the header: uptime minutes at offset 5, the Long request total at
        ' offsets 9 to 16, the cached record count at 17, and any stop reason from 21.
        Dim msg(0 To 20 + sn.Length) As Byte
        msg(0) = CByte(MsgType.StatusData)
        ArrayUtility.SetInt(msg, 1, 16 + sn.Length)
        ArrayUtility.SetInt(msg, 5, ud)
        ArrayUtility.SetInt(msg, 9, ut)
        ArrayUtility.SetInt(msg, 17, cq)
        If sn.Length > 0 Then
            Array.Copy(sn, 0, msg, 21, sn.Length)
        End If

        SendBytes(msg)
    End Sub

    ''' <summary>
    ''' The options section and the plug-in section each have their own Try. A failure in one
    ''' becomes an error line in the text, and the rest of the report is still built.
    ''' </summary>
    Private Function BuildSupportFileText() As String
        Dim sb As New StringBuilder("Simple DNS Plus support file - Please e-mail to support@vendor.example")
        sb.AppendLine()
        sb.AppendLine("----------------------------------------------------------------------")
        ' The timestamp uses UTC and the invariant culture, so its format does not depend on
        ' regional settings.
        sb.AppendLine("Date/Time: " & DateTime.UtcNow.ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & " UTC")
        sb.AppendLine("Version: " & My.Application.Info.Version.ToString)
        sb.AppendLine("Platform bits: " & IntPtr.Size * 8)
        sb.AppendLine("OS name: " & My.Computer.Info.OSFullName)
        sb.AppendLine("OS version: " & Environment.OSVersion.ToString)
        sb.AppendLine("Culture: " & System.Threading.Thread.CurrentThread.CurrentCulture.Name)
        sb.AppendLine("CLR version: " & Environment.Version.ToString)

        sb.Append("Local IPs:")
        For Each i In ServerConfig.GetLocalAddresses(False)
            sb.Append(" " & i.Address.ToString & "/" & i.PrefixLength)
        Next
        sb.AppendLine()

        Try
            Dim x = ServerHost.Settings.ToJson().EncodeJson(True, 0)
            sb.AppendLine()
            sb.AppendLine("Options:")
            sb.AppendLine("--------")
            sb.AppendLine(x)
        Catch ex As Exception
            sb.AppendLine(vbCrLf & "*** Error getting app options: " & ex.Message)
        End Try
        Try
            Dim x As New Json.Object
            x.Add("LocalZones", ServerHost.Plugins.LocalZoneCount)
            Dim y As New Json.Array
            x.Add("Instances", y)
            For Each i In ServerHost.Plugins.Instances
                y.Add(i.ToJson())
            Next
            sb.AppendLine()
            sb.AppendLine("Plug-ins:")
            sb.AppendLine("---------")
            sb.AppendLine(x.EncodeJson(True, 0))
        Catch ex As Exception
            sb.AppendLine(vbCrLf & "*** Error getting plug-in settings: " & ex.Message)
        End Try

        sb.AppendLine()
        Dim st As New DnsStatistics.JsonStatusWriter
        sb.AppendLine("Status:" & vbCrLf & "-------" & vbCrLf & st.GetOutput())
        ' Log entries are stored as UTF-8 byte arrays and written one per line. The section is
        ' left out when buffering is off or the buffer is empty.
        If ServerHost.Settings.ActiveLogBuffer AndAlso DiagnosticLog.LogBuffer.Count > 0 Then
            sb.AppendLine(vbCrLf & "Latest log entries:" & vbCrLf & "-------------------")
            For Each x In DiagnosticLog.LogBuffer
                sb.AppendLine(System.Text.Encoding.UTF8.GetString(x))
            Next
        End If
        Return sb.ToString
    End Function

End Class
