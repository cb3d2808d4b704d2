' Command-line front end that passes one administrative request, chosen by the first argument, to
' a locally running DNS service over a loopback TCP connection. Main resolves the instance ID,
' data directory and port, then builds a binary payload for the chosen option and hands it to
' SendCommand or SendCommandAndGetStringResponse. Both go through Connect, which opens the
' module-level socket and checks a handshake before any frame is sent. Only the backup option
' waits for a reply; the others send their frame and return.
Imports System.ServiceProcess
Imports System.Net.Sockets
Imports System.Net
Imports WelviLix.SimpleDNS

Module Module1
    ''' <summary>
    ''' Trimmed contents of instance.txt in the executable's folder, or empty if that file cannot be
    ''' read; a non-empty value suffixes both the data directory and the service name.
    ''' </summary>
    Friend InstanceID As String
    Friend AppDataDir As String
    ''' <summary>
    ''' Loopback TCP port of the service, read from the registry in Main before any call to Connect.
    ''' </summary>
    Dim GUIPort As Integer
    ''' <summary>
    ''' Socket shared by Connect and the send and receive routines; each Connect replaces it, so a
    ''' send always uses the connection opened just before it.
    ''' </summary>
    Private sock As Socket

    ''' <summary>
    ''' Returns the process exit code. Options that end without an explicit Return, such as -m, -z,
    ''' -r, -u, -c and -x, fall out of the Function and yield its default of 0.
    ''' </summary>
    Function Main(args As String()) As Integer
        If args.Length = 0 Then
            WriteHelp()
            Return 1
        End If

        If args(0).ToLower() = "-s" Then
            Try
                Process.Start(IO.Path.Combine(My.Application.Info.DirectoryPath, "sdnsgui.exe"), "-tray")
                Return 0
            Catch ex As Exception
                WriteError("Failed to start sdnsgui.exe: " & ex.Message)
                Return 1
            End Try
        Else
            InstanceID = ""
            Try
                InstanceID = My.Computer.FileSystem.ReadAllText(My.Application.Info.DirectoryPath & "\instance.txt").Trim
            Catch
            End Try
            AppDataDir = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\WelviLix\Simple DNS Plus"
            If InstanceID.Length > 0 Then AppDataDir &= "\" & InstanceID

            GUIPort = GUIConnection.GetPortFromRegistry()

            Dim zoneFileDir = AppDataDir & "\ZoneFiles"
            ' Ensures a bare file name given to -z or -r can be appended directly to form a path
            ' in the zone folder.
            If Not zoneFileDir.EndsWith("\") Then zoneFileDir &= "\"

            Select Case args(0).ToLower()
                Case "-b" 'backup
                    If args.Length < 2 Then
                        WriteError("<to-file> parameter is required")
                        Return 1
                    Else
                        ' The file path goes to the service as UTF-8. The reply is text whose
                        ' first character is a status: "0" followed by an error message, or "1"
                        ' for success.
                        Dim resp = SendCommandAndGetStringResponse(GUIConnection.ToServ.BackupDB, Text.Encoding.UTF8.GetBytes(args(1)))
                        If resp Is Nothing OrElse resp.Length = 0 Then
                            WriteError("Could not connect to service")
                            Return 1
                        End If
                        If resp.StartsWith("0") Then
                            WriteError("Error message received from service: " & resp.Substring(1))
                            Return 1
                        End If
                        If resp.StartsWith("1") Then
                            Return 0
                        Else
                            WriteError("Unrecognized response received from service: " & resp)
                            Return 1
                        End If
                    End If
                Case "-m" 'remotemanage
                    If args.Length < 2 Then
                        WriteError("Password parameter is required")
                        Return 1
                    Else
                        SendCommand(GUIConnection.ToServ.EnableRemoteMan, Text.Encoding.UTF8.GetBytes(args(1)))
                    End If
                Case "-z" 'updatezone
                    Dim p_zfname As String = ""
                    Dim p_zprimaryIP As SdnsIP = Nothing
                    Dim p_zgid As Integer = -1
                    Dim zname As DomName = Nothing
                    Dim gotname As Boolean = False, gotip As Boolean = False, gotgid As Boolean = False, gotfname As Boolean = False
                    ' Each argument is a two-character prefix followed by its value, so arguments
                    ' shorter than three characters are skipped. A repeated prefix overwrites the
                    ' earlier value, and unknown prefixes are ignored.
                    For i = 1 To args.Length - 1
                        Dim arg = args(i)
                        If arg.Length < 3 Then Continue For
                        Select Case arg.Substring(0, 2).ToLower()
                            Case "z:"
                                If DomName.TryParse(arg.Substring(2), zname, False) Then gotname = True
                            Case "f:"
                                p_zfname = arg.Substring(2).Trim
                                ' A name without any slash or backslash is taken as relative to
                                ' the zone folder, for example "a.zone" becomes "<data
                                ' dir>\ZoneFiles\a.zone". Any path containing a separator is used
                                ' unchanged.
                                If p_zfname.IndexOfAny({"/"c, "\"c}) < 0 Then p_zfname = zoneFileDir & p_zfname
                                gotfname = True
                            Case "p:"
                                If SdnsIP.TryParse(arg.Substring(2), p_zprimaryIP) Then gotip = True
                            Case "g:"
                                If Integer.TryParse(arg.Substring(2), p_zgid) Then gotgid = True
                        End Select
                    Next
                    If Not gotname Then WriteError("Missing argument z:<zone-name>") : Return 1
                    ' A zone needs either a file (primary) or a primary server IP (secondary), so
                    ' the command fails only when both are missing.
                    If Not gotip AndAlso Not gotfname Then WriteError("Missing argument f:<file-name>") : Return 1
                    ' Payload layout is the zone name, then a length byte of 4 followed by the
                    ' group number or 0 for none, then a length byte of 4 or 16 followed by the IP
                    ' bytes or 0 for none, then the UTF-8 file name filling the rest of the frame.
                    Dim buf As New BABuilder
                    buf.AppendDomName(zname)
                    If gotgid Then
                        buf.Append(4)
                        buf.AppendNum(p_zgid)
                    Else
                        buf.Append(0)
                    End If
                    If gotip Then
                        If p_zprimaryIP.IsIPv4 Then buf.Append(4) Else buf.Append(16)
                        buf.Append(p_zprimaryIP.GetBytes)
                    Else
                        buf.Append(0)
                    End If
                    buf.Append(Text.Encoding.UTF8.GetBytes(p_zfname))
                    SendCommand(GUIConnection.ToServ.CmdLineUpdateZoneEx, buf.ToBytes)
                Case "-r"
                    If args.Length <> 3 Then WriteError("Invalid number of arguments (SDNSPLUS -r <zone-name> <file-name>)") : Return 1
                    Dim p_zname As DomName = Nothing
                    If Not DomName.TryParse(args(1), p_zname, True) Then WriteError("Invalid argument <zone-name>") : Return 1
                    Dim p_zfname As String = args(2)
                    If p_zfname.IndexOfAny({"/"c, "\"c}) < 0 Then p_zfname = zoneFileDir & p_zfname
                    Dim buf As New BABuilder
                    buf.AppendDomName(p_zname)
                    ' The two zero bytes mark "no group" and "no primary IP", reusing the -z
                    ' payload format for a file-only zone.
                    buf.Append(0)
                    buf.Append(0)
                    buf.Append(Text.Encoding.UTF8.GetBytes(p_zfname))
                    SendCommand(GUIConnection.ToServ.CmdLineUpdateZoneEx, buf.ToBytes)
                Case "-u" 'unload zone
                    If args.Length < 2 Then WriteError("Missing argument <zone-name>") : Return 1
                    Dim p_zname As DomName = Nothing
                    If Not DomName.TryParse(args(1), p_zname, True) Then WriteError("Invalid argument <zone-name>") : Return 1
                    SendCommand(GUIConnection.ToServ.DeleteZone, p_zname.GetBytes)
                Case "-c" 'clear cache
                    SendCommand(GUIConnection.ToServ.ClearCache, Nothing)
                Case "-x" 'shutdown server
                    SendCommand(GUIConnection.ToServ.StopServer, Nothing)
                Case "-?"
                    WriteHelp()
                Case "-ss" 'start service
                    ' The service name includes the instance, for example "sdnsplus_2" when
                    ' instance.txt holds "2", or plain "sdnsplus" otherwise.
                    Dim serviceName = "sdnsplus" & If(InstanceID.Length > 0, "_" & InstanceID, "")
                    Try
                        Dim sc As New ServiceController(serviceName)
                        sc.Start()
                        Console.WriteLine("Simple DNS Plus Service started")
                        Return 0
                    Catch ex As Exception
                        Console.WriteLine("Error: " & ex.Message)
                        Return 1
                    End Try
                Case Else
                    ' The help text follows the error message so the user sees the valid options.
                    WriteError("Invalid option", True)
            End Select
        End If
    End Function

    Private Sub WriteError(msg As String, Optional showHelp As Boolean = False)
        Console.WriteLine("**** ERROR: " & msg)
        If showHelp Then
            Console.WriteLine()
            WriteHelp()
        End If
    End Sub
    Private Sub WriteHelp()
        Console.WriteLine("SDNSPLUS -c")
        Console.WriteLine("   Removes all records from the DNS cache.")
        Console.WriteLine("   Same as selecting ""Clear DNS Cache"" from the File menu.")
        Console.WriteLine()
        Console.WriteLine("SDNSPLUS -b <to-file>")
        Console.WriteLine("   Makes a backup of the live SQLite database used by Simple DNS Plus.")
        Console.WriteLine()
        Console.WriteLine("SDNSPLUS -m <password>")
        Console.WriteLine("   Enables remote management with the specified password.")
        Console.WriteLine()
        Console.WriteLine("SDNSPLUS -ss")
        Console.WriteLine("   Starts the Simple DNS Plus service (requires ""run as administrator"").")
        Console.WriteLine()
        Console.WriteLine("SDNSPLUS -x")
        Console.WriteLine("   Shutdown Simple DNS Plus.")
        Console.WriteLine()
        Console.WriteLine("SDNSPLUS -z z:<zone-name> [f:<file-name>] [p:<primary-ip>] [g:<group-id>]")
        Console.WriteLine("   Adds or updates a zone.")
        Console.WriteLine("   The f:file-name parameter is only required if this is a primary zone.")
        Console.WriteLine("   The p:primary-ip parameter is only required if this is a secondary zone.")
        Console.WriteLine("   The g:group-id is optional and refers to the numeric zone group ID.")
        Console.WriteLine()
        Console.WriteLine("SDNSPLUS -u <zone-name>")
        Console.WriteLine("   Unloads / removes a zone.")
    End Sub


    ''' <summary>
    ''' Discards TrySendCommand's result; on a connection failure, Connect has already written the
    ''' error to the console.
    ''' </summary>
    Public Sub SendCommand(cmd As GUIConnection.ToServ, data As Byte())
        TrySendCommand(cmd, data)
    End Sub

    ''' <summary>
    ''' A frame is one command byte, a four-byte payload length at offset 1, then the payload from
    ''' offset 5. For example, a 3-byte payload gives an 8-byte frame. With no payload the frame is
    ''' five bytes, and the length bytes stay zero.
    ''' </summary>
    Public Function TrySendCommand(cmd As GUIConnection.ToServ, data As Byte()) As Boolean
        If Not Connect() Then Return False

        Dim frame As Byte()
        If data Is Nothing Then
            ReDim frame(4)
            frame(0) = cmd
        Else
            ReDim frame(0 To 4 + data.Length)
            frame(0) = cmd
            Dim s = data.Length
            frame.SetInt(1, s)
            Array.Copy(data, 0, frame, 5, s)
        End If
        sock.Send(frame, frame.Length, SocketFlags.None)
        Return True
    End Function

    ''' <summary>
    ''' Sends the command, then reads one reply frame laid out like the request and decodes its
    ''' payload as UTF-8. It returns Nothing if the connection, a receive or the read fails, and it
    ''' closes the socket in every case.
    ''' </summary>
    Public Function SendCommandAndGetStringResponse(cmd As GUIConnection.ToServ, data As Byte()) As String
        If Not TrySendCommand(cmd, data) Then Return Nothing

        Dim bufIn(511) As Byte, inPos As Integer = 0, recd As Integer, datalen As Integer
        ' Allows up to five minutes for the reply, since a backup may take a while before the
        ' service answers.
        sock.ReceiveTimeout = 5 * 60000
        Do
            Try
                recd = sock.Receive(bufIn, inPos, bufIn.Length - inPos, SocketFlags.None)
            Catch
                GoTo NoResp
            End Try
            If recd = 0 Then GoTo NoResp
            inPos += recd
            ' The length field is not complete until five bytes have arrived.
            If inPos < 5 Then Continue Do
            datalen = bufIn.GetInt32(1)
            ' Grows the buffer so the whole frame fits. For example, a length of 1000 resizes the
            ' buffer to 1005 bytes.
            If bufIn.Length < datalen + 5 Then ReDim Preserve bufIn(0 To datalen + 5 - 1)
            ' For example, a length of 1 means the loop ends once 6 bytes have been received.
            If inPos >= datalen + 5 Then Exit Do
        Loop
        Dim resp = Text.Encoding.UTF8.GetString(bufIn, 5, inPos - 5)
        Try
            sock.Close()
        Catch
        End Try
        Return resp
NoResp:
        Try
            sock.Close()
        Catch
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' The service must send a 10-byte greeting in a single read within three seconds. Bytes 0 to 4
    ''' must match fixed identification bytes, and bytes 5 to 7 give a version whose major and minor
    ''' parts must equal this program's. Any mismatch closes the socket and returns False.
    ''' </summary>
    Function Connect() As Boolean
        Dim localhost As IPAddress = IPAddress.Loopback
        Try
            sock = New Socket(localhost.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
            sock.Connect(New IPEndPoint(localhost, GUIPort))
        Catch ex As Exception
            WriteError("Failed to connect to service module: " & ex.Message)
            Return False
        End Try
        sock.ReceiveTimeout = 3000
        Dim bufIn(1023) As Byte, recd As Integer
        Try
            recd = sock.Receive(bufIn, 1024, SocketFlags.None)
        Catch ex As Exception
            sock.Close()
            WriteError("Could not connect to service module: " & ex.Message)
            Return False
        End Try
        If recd <> 10 Then
            sock.Close()
            WriteError("Invalid data received when trying to connect to the service module")
            Return False
        End If
        Dim idBytes As Byte() = {56, 252, 137, 86, 198}
        If bufIn(0) <> idBytes(0) Or
            bufIn(1) <> idBytes(1) Or
            bufIn(2) <> idBytes(2) Or
            bufIn(3) <> idBytes(3) Or
            bufIn(4) <> idBytes(4) Then
            sock.Close()
            WriteError("Invalid data received when trying to connect to the service module")
            Return False
        End If
        Dim ver As New Version(bufIn(5), bufIn(6), bufIn(7))
        ' The third version byte is not compared, so builds that differ only in that part are
        ' accepted.
        If ver.Major <> My.Application.Info.Version.Major Or
            ver.Minor <> My.Application.Info.Version.Minor Then
            sock.Close()
            WriteError("Incompatible server (sdnsmain.exe) version number!")
            Return False
        End If
        ' A timeout of 0 makes later receives wait without a time limit unless a caller sets one
        ' again.
        sock.ReceiveTimeout = 0
        Return True
    End Function
End Module
