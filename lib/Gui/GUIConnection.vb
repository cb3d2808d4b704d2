Imports System.Net, System.Net.Sockets
Imports WelviLix.SimpleDNS.Plus.ZoneTypes
Imports WelviLix.SimpleDNS.RootCertsLib
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports WelviLix.SimpleDNS.DNSSEC
Imports WelviLix.Captcha

Partial Friend Class GUIConnection
    ''' <summary>
    ''' Codes of the frames the server sends. HostServices.ReadFrames reads the first byte of each
    ''' frame as one of these codes. It queues Response payloads as replies to the pending request
    ''' and raises every other code as MessageReceived.
    ''' </summary>
    Friend Enum ToClient As Byte
        TrayState = 1
        LogLine = 2
        GraphData = 3
        StatusData = 4
        ReloadTray = 5
        ErrorDump = 6
        LicenseChanged = 7
        LogLineMulti = 12
        MsgBox = 20
        Response = 22
        ALogSize = 130
        PlugInViewMsg = &H87
    End Enum

    ''' <summary>
    ''' Codes of the frames sent to the server, which HostServices.Send writes as the first byte of
    ''' each frame. PlugInViewMsg has the same value as its ToClient counterpart.
    ''' </summary>
    Friend Enum ToServ As Byte
        ConnTray = 1
        DiscTray = 2
        ConnLog = 3
        DiscLog = 4
        ConnGraph = 5
        DiscGraph = 6
        ConnStatus = 7
        DiscStatus = 8
        ConnPlugInView = 9
        DiscPlugInView = 10
        Disconnect = 11
        GetAboutLicKey = 15
        GetExeName = 31
        GetExeHash = 32
        GetPlugInTypes = 33
        GetFile = 35
        UploadFile = 36
        GetLocalIpInfo = 37
        EnableRemoteMan = 38
        GetZone = 39
        GetTLSCerts = 40
        BindSSLCert = 41
        StartServer = 100
        PauseServer = 101
        StopServer = 102
        ClearCache = 103
        CacheSnapshot = &H69
        Activate = &H6D
        ClearALog = &H72
        BackupDB = &H7C
        GetLicenseSysKey = &H7D
        VerifyTrialSign = 126
        RequestCaptchaPng = 127
        CaptchaAnswer = 128
        PlugInViewMsg = &H87
        GetGuiZonesList = 140
        AddNewZone = 143
        DeleteZone = 147
        MoveZoneToGroup = 148
        GetZoneExists = 149
        RoomInLicense = 150
        ReverseZoneNameForIP = 151
        UpdateReverse4 = 152
        UpdateReverse6 = 153
        GetZoneCount = 155
        SetZoneSuspended = 156
        CmdLineUpdateZoneEx = 161
        GetZoneGroups = 165
        AddZoneGroup = 166
        DeleteZoneGroup = 167
        RenameZoneGroup = 168
        GetServerName = 170
        GetTemplateList = 171
        GetRootServers = 173
        UpdateZoneRecords = 175
        UpdateZoneSettings = 176
        GetZoneList = 177
        BulkUpdate = 178
        GetZoneDefaults = 179
        UpdateZoneDefaults = 180
        GetZoneVersions = 181
        GetVersionRecords = 182
        GetDnsSecKeys = 190
        UpdateDnsSecKeys = 191
    End Enum

    ''' <summary>
    ''' Scrambles a byte stream with separate state for each direction, so one instance can scramble
    ''' outgoing frames and descramble incoming ones. Both ends must feed every byte in the same
    ''' order, because a skipped or repeated byte shifts the key position and running sum for all
    ''' later bytes.
    ''' </summary>
    Public Class JHScrambler
        Dim key() As Byte
        Dim keyPos As Integer = 0
        Dim keyPosDe As Integer = 0
        Dim runner As Integer = 17
        Dim runnerDe As Integer = 17

        Public Sub New(ByVal key() As Byte)
            Me.key = key
        End Sub

        Public Sub Scramble(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer)
            For i = offset To offset + count - 1
                ' Keeps a running sum of the plain bytes modulo 256 and emits it XORed with the
                ' cycling key. For example, with runner 17, plain byte 5 and key byte 3, runner
                ' becomes 22 and the output is 21.
                runner = (runner + buffer(i)) And 255
                buffer(i) = CType(runner Xor key(keyPos), Byte)
                keyPos += 1
                If keyPos >= key.Length Then keyPos = 0
            Next
        End Sub

        Public Sub DeScramble(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer)
            For i = offset To offset + count - 1
                ' Undoes Scramble: XOR with the same key byte recovers the running sum, and the
                ' plain byte is its difference from the previous sum. For input 21 and key byte 3,
                ' n is 22 and the result is (256 + 22 - 17) And 255 = 5.
                Dim n As Integer = buffer(i) Xor key(keyPosDe)
                buffer(i) = CType((((256 + n) - runnerDe) And 255), Byte)
                runnerDe = n
                keyPosDe += 1
                If keyPosDe >= key.Length Then keyPosDe = 0
            Next
        End Sub
    End Class

    ''' <summary>The kind byte before the text of a MsgBox message.</summary>
    Friend Enum TxtMsgFmt As Byte
        Information = 0
        Warning = 1
        [Error] = 2
    End Enum

    ''' <summary>
    ''' Selects the text that GetFile returns and UploadFile replaces; HostServices sends it as the
    ''' first payload byte.
    ''' </summary>
    Friend Enum FileType As Byte
        MainOptions = 1
        IPBlocks = 2
        SupportFile = 3
        QuickZoneTemplate = 6
        PlugInsSettings = 8
    End Enum

    ''' <summary>
    ''' Reads GuiPort under the program's key, appending a backslash and InstanceID to the path when
    ''' an instance name is set. Returns 53053 when the key or the value is missing; DirectCast
    ''' throws if the value is not stored as an integer.
    ''' </summary>
    Friend Shared Function GetPortFromRegistry() As Integer
        Dim reg As Microsoft.Win32.RegistryKey
        reg = My.Computer.Registry.LocalMachine.OpenSubKey(
            "SOFTWARE\WelviLix\Simple DNS Plus" & If(String.IsNullOrEmpty(InstanceID), "",
                                     "\" & InstanceID))
        If reg Is Nothing Then Return 53053
        Dim o As Object = reg.GetValue("GuiPort")
        reg.Close()
        If o Is Nothing Then Return 53053
        Return DirectCast(o, Integer)
    End Function

End Class

