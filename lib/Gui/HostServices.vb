Imports System.Net
Imports System.Net.Sockets

Partial Friend Class GUIConnection
    ''' <summary>The instance name (instance.txt beside the program) that selects the registry key GetPortFromRegistry reads.</summary>
    Friend Shared ReadOnly InstanceID As String = ReadInstanceID()

    Private Shared Function ReadInstanceID() As String
        Try
            Return IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "instance.txt")).Trim
        Catch
            Return ""
        End Try
    End Function
End Class

''' <summary>The codes the GUIs send under their own names: GUIConnection.ToServ and its FileType for GetFile/UploadFile.</summary>
Friend NotInheritable Class HostMessageType

    ''' <summary>The server's GUI port: registry value GuiPort, default 53053.</summary>
    Friend Shared Function GetDefaultPort() As Integer
        Return GUIConnection.GetPortFromRegistry()
    End Function

    ''' <summary>Texts fetched with ToServ.GetFile (payload: the file type); sent back with ToServ.UploadFile.</summary>
    Friend Enum RequestKind As Byte
        GetOptions = GUIConnection.FileType.MainOptions
        GetPluginCatalog = GUIConnection.FileType.PlugInsSettings
    End Enum

    ''' <summary>Requests without payload whose reply is read as bytes, and commands.</summary>
    Friend Enum DataKind As Byte
        ServerExePath = GUIConnection.ToServ.GetExeName
        ServerExeHash = GUIConnection.ToServ.GetExeHash
        AllowedSubnets = GUIConnection.ToServ.GetLocalIpInfo
        PluginTypes = GUIConnection.ToServ.GetPlugInTypes
        Disconnect = GUIConnection.ToServ.Disconnect
    End Enum
End Class

''' <summary>The server's licence state, byte 9 of its greeting; these need the licence dialog: None and Invalid (8, also an expired trial).</summary>
Friend Enum ConnectionMode As Byte
    None = 0
    LoginRequired = 8
    PasswordChangeRequired = 8
End Enum

''' <summary>
''' The GUIs' connection to the server's GUI port: TCP to 127.0.0.1 (or a remote host), the server's 10-byte greeting
''' {56,252,137,86,198,major,minor,build,0,licence state}, then frames of one code byte, a 4-byte big-endian length and the
''' payload both ways. A remote session scrambles every frame after the greeting with GUIConnection.JHScrambler keyed by
''' SHA1(password &amp; "Tordenskjold"). Replies to requests come as ToClient.Response; the frames the server sends on its
''' own (log lines, tray state ...) are raised as MessageReceived on the reading thread.
''' </summary>
Friend NotInheritable Class HostServices
    Friend Shared IsRemote As Boolean
    Friend Shared Mode As ConnectionMode
    Friend Shared ServerVersion As Version
    Friend Shared Event MessageReceived(ByVal code As GUIConnection.ToClient, ByVal data As Byte())
    Friend Shared Event Disconnected()

    Private Shared sock As Socket
    Private Shared cipher As GUIConnection.JHScrambler
    Private Shared ReadOnly sendLock As New Object, requestLock As New Object
    Private Shared replies As Concurrent.BlockingCollection(Of Byte())

    ''' <summary>Connects and checks the greeting as sdnsplus does; password is given for a remote session, which must answer a request.</summary>
    Friend Shared Function Connect(ByVal ip As IPAddress, ByVal port As Integer, ByRef err As String, Optional ByVal password As String = Nothing) As Boolean
        Close()
        Dim s As New Socket(ip.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
        Try
            s.Connect(New IPEndPoint(ip, port))
        Catch ex As Exception
            err = "Failed to connect to service module: " & ex.Message
            Return False
        End Try
        s.ReceiveTimeout = 3000
        Dim hello(9) As Byte, gotAll As Boolean
        Try
            gotAll = ReadFull(s, hello, 10)
        Catch ex As Exception
            s.Close()
            err = "Could not connect to service module: " & ex.Message
            Return False
        End Try
        If Not gotAll OrElse hello(0) <> 56 OrElse hello(1) <> 252 OrElse hello(2) <> 137 OrElse hello(3) <> 86 OrElse hello(4) <> 198 Then
            s.Close()
            err = "Invalid data received when trying to connect to the service module"
            Return False
        End If
        Dim own = GetType(HostServices).Assembly.GetName().Version
        If hello(5) <> own.Major OrElse hello(6) <> own.Minor Then
            s.Close()
            err = "Incompatible server (sdnsmain.exe) version number!"
            Return False
        End If
        s.ReceiveTimeout = 0
        ServerVersion = New Version(hello(5), hello(6), hello(7))
        Mode = CType(hello(9), ConnectionMode)
        cipher = If(password Is Nothing, Nothing, New GUIConnection.JHScrambler(HashPassword(password)))
        replies = New Concurrent.BlockingCollection(Of Byte())
        sock = s
        Dim reader As New Threading.Thread(AddressOf ReadFrames) With {.IsBackground = True}
        reader.Start(s)
        If cipher Is Nothing Then Return True
        ' The server cannot read frames scrambled with a wrong password and answers none: a first request tells.
        Dim rv As Byte() = Nothing
        If Send(GUIConnection.ToServ.GetLocalIpInfo, Nothing) AndAlso replies.TryTake(rv, 5000) AndAlso rv IsNot Nothing Then Return True
        Close()
        err = "The password was not accepted, or the server did not answer"
        Return False
    End Function

    ''' <summary>The remote password as the server keeps it: SHA1 of its UTF-8 bytes and a fixed suffix.</summary>
    Friend Shared Function HashPassword(ByVal password As String) As Byte()
        Using sha As New System.Security.Cryptography.SHA1Managed
            Return sha.ComputeHash(Text.Encoding.UTF8.GetBytes(password & "Tordenskjold"))
        End Using
    End Function

    ''' <summary>Fetches a text (JSON) with ToServ.GetFile.</summary>
    Friend Shared Function Request(ByVal kind As HostMessageType.RequestKind, ByVal data As String) As String
        Dim rv = SendAndReceive(GUIConnection.ToServ.GetFile, ConcatPayload(CByte(kind), data))
        Return If(rv Is Nothing, Nothing, Text.Encoding.UTF8.GetString(rv))
    End Function

    ''' <summary>Sends a text (JSON) of the given kind back with ToServ.UploadFile.</summary>
    Friend Shared Sub Upload(ByVal kind As GUIConnection.FileType, ByVal data As String)
        Send(GUIConnection.ToServ.UploadFile, ConcatPayload(CByte(kind), data))
    End Sub

    Friend Shared Function GetBytes(ByVal kind As HostMessageType.DataKind) As Byte()
        Return SendAndReceive(CType(kind, GUIConnection.ToServ), Nothing)
    End Function

    Friend Shared Sub SendCommand(ByVal kind As HostMessageType.DataKind)
        Send(CType(kind, GUIConnection.ToServ), Nothing)
    End Sub

    Private Shared Function ConcatPayload(ByVal kind As Byte, ByVal data As String) As Byte()
        Dim b As New BABuilder
        b.Append(kind)
        If Not String.IsNullOrEmpty(data) Then b.Append(Text.Encoding.UTF8.GetBytes(data))
        Return b.ToBytes
    End Function

    ''' <summary>Sends a frame and waits for the server's Response frame; Nothing when the connection ends first.</summary>
    Friend Shared Function SendAndReceive(ByVal code As GUIConnection.ToServ, ByVal data As Byte()) As Byte()
        SyncLock requestLock
            Dim q = replies
            If q Is Nothing Then Return Nothing
            Dim old As Byte() = Nothing
            While q.TryTake(old)
            End While
            If Not Send(code, data) Then Return Nothing
            Dim rv As Byte() = Nothing
            If Not q.TryTake(rv, 5 * 60000) Then Return Nothing
            Return rv
        End SyncLock
    End Function

    ''' <summary>Sends one frame: the code, the payload length (4 bytes, big-endian) and the payload.</summary>
    Friend Shared Function Send(ByVal code As GUIConnection.ToServ, ByVal data As Byte()) As Boolean
        Dim len = If(data Is Nothing, 0, data.Length)
        Dim frame(4 + len) As Byte
        frame(0) = code
        frame.SetInt(1, len)
        If len > 0 Then Array.Copy(data, 0, frame, 5, len)
        SyncLock sendLock
            Dim s = sock
            If s Is Nothing Then Return False
            If cipher IsNot Nothing Then cipher.Scramble(frame, 0, frame.Length)
            Try
                s.Send(frame, frame.Length, SocketFlags.None)
            Catch
                Return False
            End Try
        End SyncLock
        Return True
    End Function

    Private Shared Sub ReadFrames(ByVal state As Object)
        Dim s = CType(state, Socket)
        Dim q = replies
        Dim hdr(4) As Byte
        Try
            Do
                If Not ReadFull(s, hdr, 5) Then Exit Do
                Dim c = cipher
                If c IsNot Nothing Then c.DeScramble(hdr, 0, 5)
                Dim len = hdr.GetInt32(1) And &H7FFFFFFF
                Dim data(len - 1) As Byte
                If Not ReadFull(s, data, len) Then Exit Do
                If c IsNot Nothing Then c.DeScramble(data, 0, len)
                If hdr(0) = GUIConnection.ToClient.Response Then
                    q.Add(data)
                Else
                    RaiseEvent MessageReceived(CType(hdr(0), GUIConnection.ToClient), data)
                End If
            Loop
        Catch
        End Try
        If s Is sock Then
            sock = Nothing
            RaiseEvent Disconnected()
        End If
        q.Add(Nothing)
        Try
            s.Close()
        Catch
        End Try
    End Sub

    Private Shared Function ReadFull(ByVal s As Socket, ByVal buf As Byte(), ByVal count As Integer) As Boolean
        Dim got = 0
        While got < count
            Dim n = s.Receive(buf, got, count - got, SocketFlags.None)
            If n = 0 Then Return False
            got += n
        End While
        Return True
    End Function

    Friend Shared Sub Close()
        Dim s = sock
        sock = Nothing
        If s Is Nothing Then Exit Sub
        Try
            s.Shutdown(SocketShutdown.Both)
            s.Close()
        Catch
        End Try
    End Sub

End Class
