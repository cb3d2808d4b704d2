' Keeps the license state in shared fields that LoadLicense fills from the license file and that
' GetEditionLimit and PauseJobs read. Keys are 25-character strings over a 32-symbol alphabet.
' FormatLicenseKey packs 15 bytes into one with chained XOR and a checksum character, and
' TryDecodeKey reverses this. A trial is accepted only if an RSA signature over its bytes plus the
' decoded machine ID verifies and the current UTC time lies within its window. Encryption, key
' fetching, activation checks and logging go through RemoteBridge.gey() calls whose results are
' cast.
Imports System.Security.Cryptography
Imports System.Text

NotInheritable Class LicenseManager

    Friend Shared _expiryDate As DateTime
    Friend Shared _lastCheckTime As DateTime
    Friend Shared _slaveSerialTime As DateTime
    Friend Shared _lastRunTime As DateTime
    Friend Shared _lastSeenTime As DateTime
    ''' <summary>
    ''' Empty means not yet known. ComputeMachineId fetches the key lazily, and LoadLicense clears
    ''' it again when the stored key is not activated.
    ''' </summary>
    Friend Shared _licenseKey As String = ""
    Friend Shared _licenseState As LicenseState = LicenseState.None
    Friend Shared _licensePrefix As String = ""

    ''' <summary>
    ''' Maps the edition states to numeric limits; any state not listed, such as None or Invalid,
    ''' gives 0.
    ''' </summary>
    Friend Shared Function GetEditionLimit() As Integer
        Select Case _licenseState
            Case LicenseState.Limited_V5 : Return 5
            Case LicenseState.HTTP_V25 : Return 25
            Case LicenseState.Professional_V100 : Return 100
            Case LicenseState.Enterprise_V1000
                Return 1000

            Case LicenseState.TrialHTTP_V25
                Return 25
            Case Else : Return 0
        End Select
    End Function

    Friend Shared Function IsWellFormedKey(ByVal cleanSerial As String) As Boolean
        Dim b(14) As Byte
        If Not TryDecodeKey(cleanSerial, b, 0) Then Return False
        Return SerialNumberCheck(b(0), b(1), b(2))
    End Function

    ''' <summary>
    ''' The first byte must be 1, the second 5 and the third within 1..6. LoadLicense later casts
    ''' that third byte to LicenseState.
    ''' </summary>
    Private Shared Function SerialNumberCheck(ByVal mnum1 As Byte, ByVal mnum2 As Byte, ByVal enc As Byte) As Boolean
        If mnum1 <> 1 Then Return False
        If mnum2 <> 5 Then Return False
        If enc < 1 Or enc > 6 Then Return False
        Return True
    End Function

    Public Shared Sub LogEvent(ByVal conn As Connection, ByVal encn As String, ByVal requiredby As String)
        Dim args(2) As Object
        args(0) = conn
        args(1) = encn
        args(2) = requiredby
        RemoteBridge.gey().aym(RemoteBridge.gfa(), "", args)
    End Sub

    Private Shared Function MachinePasswordsSet(ByVal licensestring As String, ByVal signature As String) As Boolean
        Dim args(1) As Object
        args(0) = licensestring
        args(1) = signature
        Return CType(RemoteBridge.gey().bdv(RemoteBridge.gfa(), "", args), Boolean)
    End Function

    ''' <summary>
    ''' Decrypts the license key, hashes its UTF-8 bytes with MD5, and XORs the 16th hash byte into
    ''' each of the first 15 before FormatLicenseKey encodes them. For example, if that byte is
    ''' &amp;HFF, every byte is inverted.
    ''' </summary>
    Friend Shared Function ComputeMachineId() As String
        If _licenseKey.Length = 0 Then _licenseKey = FetchLicenseKey()
        Dim enc As Byte()
        enc = System.Text.Encoding.UTF8.GetBytes(DecryptValue(_licenseKey))

        Dim md5 As New MD5CryptoServiceProvider
        Dim furtherhash As Byte()
        furtherhash = md5.ComputeHash(enc)
        For i = 0 To 14
            furtherhash(i) = furtherhash(i) Xor furtherhash(15)
        Next
        Return FormatLicenseKey(furtherhash)
    End Function

    Friend Shared Function IsKeyActivated(ByVal nnumstring As String) As Boolean
        Dim args(0) As Object
        args(0) = nnumstring
        Return CType(RemoteBridge.gey().bdv(RemoteBridge.gfa(), "", args), Boolean)
    End Function

    Friend Shared Function FetchLicenseKey() As String
        Return CType(RemoteBridge.gey().bdv(RemoteBridge.gfa(), "", Nothing), String)
    End Function

    Friend Shared Function EncryptValue(ByVal no As String) As String
        Dim args(0) As Object
        args(0) = no
        Return CType(RemoteBridge.gey().bdv(RemoteBridge.gfa(), "", args), String)
    End Function

    Friend Shared Function DecryptValue(ByVal no As String) As String
        Dim args(0) As Object
        args(0) = no
        Return CType(RemoteBridge.gey().bdv(RemoteBridge.gfa(), "", args), String)
    End Function

    ''' <summary>
    ''' Writes the low bb bits of no as binary, most significant first; getbyte(5, 5) gives "00101",
    ''' and higher bits are dropped.
    ''' </summary>
    Private Shared Function getbyte(ByVal no As Integer, ByVal bb As Integer) As String
        Dim temp As String = ""
        For i = 0 To bb - 1
            If (no And 1) = 1 Then
                temp = "1" & temp
            Else
                temp = "0" & temp
            End If
            no >>= 1
        Next
        Return temp
    End Function

    ''' <summary>
    ''' Inverse of getbyte: "00101" gives 5, and any character other than '1' counts as 0.
    ''' </summary>
    Private Shared Function setbyte(ByVal no As String) As Integer
        Dim temp As Integer = 0
        For i = 0 To no.Length - 1
            temp <<= 1
            If no(i) = "1"C Then temp += 1
        Next
        Return temp
    End Function

    ''' <summary>
    ''' Prefers the first Ethernet-family adapter with a non-empty physical address, then falls back
    ''' to any non-loopback adapter. Returns an empty string when no adapter qualifies.
    ''' </summary>
    Private Shared Function GetMacAddress() As String
        Dim niarray As NetworkInformation.NetworkInterface() = _
            NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
        If niarray.Length = 0 Then Return ""
        For Each ni As NetworkInformation.NetworkInterface In niarray
            If ni.NetworkInterfaceType = NetworkInformation.NetworkInterfaceType.Ethernet Or _
                ni.NetworkInterfaceType = NetworkInformation.NetworkInterfaceType.FastEthernetT Or _
                ni.NetworkInterfaceType = NetworkInformation.NetworkInterfaceType.FastEthernetFx Or _
                ni.NetworkInterfaceType = NetworkInformation.NetworkInterfaceType.GigabitEthernet Or _
                ni.NetworkInterfaceType = NetworkInformation.NetworkInterfaceType.Ethernet3Megabit Then
                If ni.GetPhysicalAddress.ToString.Length > 0 Then
                    Return ni.GetPhysicalAddress.ToString
                End If
            End If
        Next

        For Each ni As NetworkInformation.NetworkInterface In niarray
            If ni.NetworkInterfaceType <> NetworkInformation.NetworkInterfaceType.Loopback Then
                If ni.GetPhysicalAddress.ToString.Length > 0 Then
                    Return ni.GetPhysicalAddress.ToString
                End If
            End If
        Next
        Return ""
    End Function

    Private Shared Function VerifyMacAddress(ByVal macstring As String) As Boolean
        Dim niarray As NetworkInformation.NetworkInterface() = NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
        For Each ni As NetworkInformation.NetworkInterface In niarray
            ' This is an exact comparison with PhysicalAddress.ToString, so the argument must be
            ' in that unseparated uppercase hex form to match.
            If ni.GetPhysicalAddress.ToString = macstring Then Return True
        Next
        Return False
    End Function

    Protected Shared Function FormatLicenseKey(ByRef ff() As Byte) As String
        Dim b As Integer = &H86     'can be anything, but must match the value in TryDecodeKey
        Dim shortstring As New StringBuilder
        Dim c As Integer
        ' Bytes are taken from last to first, each output byte being the input XORed with the
        ' previous output, starting from &H86. The 15 bytes become a 120-bit string.
        For c = 0 To 14
            b = ff(14 - c) Xor b
            shortstring.Append(getbyte(b, 8))
        Next
        Dim result As New StringBuilder
        Dim chk As Integer
        ' The 120 bits are cut into 24 five-bit groups, each picking one of 32 symbols, with I, O,
        ' 0 and 1 left out. chk keeps the running sum modulo 32 (values 31 and 3 give 2) and
        ' becomes the 25th character.
        For c = 0 To 23
            Dim x As Integer = setbyte(shortstring.ToString.Substring(c * 5, 5))
            chk += x
            chk = chk And &H1F
            result.Append("ABCDEFGHJKLMNPQRSTUVWXYZ23456789"(x))
        Next
        result.Append("ABCDEFGHJKLMNPQRSTUVWXYZ23456789"(chk))

        Return result.ToString
    End Function

    ''' <summary>
    ''' Undoes FormatLicenseKey into bin(offset) through bin(offset + 14). Dashes and spaces are
    ''' ignored and case is folded, and bin is written only after the length, alphabet and checksum
    ''' checks all pass.
    ''' </summary>
    Friend Shared Function TryDecodeKey(ByRef cleanSerial As String, ByVal bin() As Byte, ByVal offset As Integer) As Boolean
        If bin.Length - offset < 15 Then Return False

        Dim serial As String = cleanSerial.Replace("-", "").Replace(" ", "").ToUpperInvariant
        If serial.Length <> 25 Then Return False

        Dim b As Integer
        Dim sb As New StringBuilder
        For i = 0 To 24
            Dim c As Integer = "ABCDEFGHJKLMNPQRSTUVWXYZ23456789".IndexOf(serial(i))
            If c < 0 Then Return False
            b += c
            b = b And &H1F
            sb.Append(getbyte(c, 5))
            If i = 23 Then Exit For
        Next
        If "ABCDEFGHJKLMNPQRSTUVWXYZ23456789".IndexOf(serial(24)) <> b Then Return False
        serial = sb.ToString

        b = &H86    'can be anything, but must match the value in FormatLicenseKey
        ' Each stored byte is the current 8-bit group XORed with the previous group, starting from
        ' &H86, which reverses the chaining in FormatLicenseKey.
        For i = 0 To 14
            Dim x As Integer = setbyte(serial.Substring(i * 8, 8))
            bin(offset + 14 - i) = (x Xor b) And &HFF
            b = x
        Next

        Return True
    End Function


    Private Shared Function MacAddressEncode(ByVal s As String) As String
        Return s.Substring(0, 5) & "-" & s.Substring(5, 5) & "-" & s.Substring(10, 5) & "-" _
            & s.Substring(15, 5) & "-" & s.Substring(20, 5)
    End Function

    Friend Shared Sub LogDetailedEvent(ByVal conn As Connection, ByVal encn As String, ByVal val As String, ByVal requiredby As String)
        Dim args(3) As Object
        args(0) = conn
        args(1) = encn
        args(2) = val
        args(3) = requiredby
        RemoteBridge.gey().aym(RemoteBridge.gfa(), "", args)
    End Sub

    Private Shared Function ByteStrHex(ByVal b() As Byte) As String
        Dim s As New System.Text.StringBuilder(b.Length * 2)
        For c = 0 To b.Length - 1
            s.Append(b(c).ToString("X2"))
        Next
        Return s.ToString
    End Function

    ''' <summary>
    ''' Sets _licenseState from the license file: None when there is no file or the key is not
    ''' activated; Trial or Invalid from a signed trial block; otherwise the edition from a
    ''' well-formed license key. Every path that does not return early ends in None.
    ''' </summary>
    Friend Shared Sub LoadLicense()
        Dim i As LicenseData = LicenseData.LoadLicenseFile()
        If i IsNot Nothing Then
            _licenseKey = i.SysData
            If Not IsKeyActivated(_licenseKey) Then
                _licenseKey = ""
            ElseIf i.IsTrial Then
                Dim trialdata() As Byte = i.TrialDataBytes
                ' A trial block must be exactly 11 bytes with a leading 9. Bytes 1-4 hold the
                ' start in seconds, and bytes 9-10 hold the length in hours.
                If trialdata.Length = 11 AndAlso trialdata(0) = 9 Then
                    Dim dec2 As Byte()
                    Try
                        dec2 = Convert.FromBase64String(i.Signature)
                    Catch
                        _licenseState = LicenseState.None
                        Return
                    End Try
                    If dec2.Length = 64 Then
                        ' The 26 bytes verified together are the 11 trial bytes followed by the 15
                        ' bytes decoded from the machine ID at offset 11. A trial block therefore
                        ' verifies only with the matching machine ID.
                        Dim t(25) As Byte
                        trialdata.CopyTo(t, 0)
                        TryDecodeKey(ComputeMachineId(), t, 11)
                        Dim r As New RSACryptoServiceProvider
                        r.ImportCspBlob(Convert.FromBase64String("BgIAAACkAABSU0ExAAIAAAEAAQCn1qsYha9BWPQW/Fzkcje1Xdxfn3mUdzer4UfwGEDUj8uUZ1eEY8rfgVk6WuUYpGKLAw7BkSvKJI1cSF2eFF/P"))
                        If r.VerifyData(t, "MD5", dec2) Then
                            ' Seconds are counted from the DateTime given by that tick constant.
                            ' The window is inclusive, so a time equal to the start or expiry
                            ' still counts as Trial.
                            Dim trialStart As DateTime = New DateTime(621355968000000000L).AddSeconds(ArrayUtility.GetInt32(trialdata, 1))
                            _expiryDate = trialStart.AddHours(ArrayUtility.GetUInt16(trialdata, 9))
                            If DateTime.UtcNow < trialStart Or DateTime.UtcNow > _expiryDate Then
                                _licenseState = LicenseState.Invalid
                                Return
                            End If
                            _licenseState = LicenseState.Trial
                            Return
                        End If
                    End If
                End If
            ElseIf IsWellFormedKey(i.LicenseText) AndAlso MachinePasswordsSet(i.LicenseText, i.Signature) Then
                ' This array has 16 bytes, one more than TryDecodeKey fills. Byte 2 is the edition
                ' that SerialNumberCheck limited to 1..6.
                Dim m(15) As Byte
                If TryDecodeKey(i.LicenseText, m, 0) Then
                    _licenseState = CType(m(2), LicenseState)
                    _licensePrefix = i.LicenseText.Substring(0, 10)
                    Return
                End If
            End If
        End If
        _licenseState = LicenseState.None
    End Sub

    ''' <summary>
    ''' Marks the license Invalid and stops the server if it is serving. Then sends the new state as
    ''' one byte to each connection with any of Flag1 to Flag4 set.
    ''' </summary>
    Friend Shared Sub PauseJobs()
        _licenseState = LicenseState.Invalid
        If ServerHost.IsServing Then ServerHost.StopServer("Paused", False)

        ' Walking backwards keeps the remaining indexes valid if a connection leaves the list
        ' while being messaged.
        For idx = Metrics.Connections.Count - 1 To 0 Step -1
            With Metrics.Connections(idx)
                If .Flag1 Or .Flag4 Or .Flag3 Or .Flag2 Then
                    .SendByteMessage(MsgType.LicenseChanged, CByte(_licenseState))
                End If
            End With
        Next
    End Sub

    Public Shared Sub NotifyShutdown()
        RemoteBridge.gey().aym(RemoteBridge.gfa(), "", Nothing)
    End Sub

    ''' <summary> returns the index of the start of the first instance of needle in haystack, or -1 if not found</summary>
    Private Shared Function indexofbinarray(ByVal needle As Byte(), ByVal haystack As Byte()) As Integer
        ' Tries each start offset where the needle still fits. An empty needle matches at 0, and a
        ' needle longer than the haystack gives -1 without any comparison.
        For x = 0 To haystack.Length - needle.Length
            For y = 0 To needle.Length - 1
                If Not needle(y) = haystack(x + y) Then GoTo no
            Next
            Return x
no:
        Next
        Return -1
    End Function

    Friend Shared Function ComputeRemoteBytes(ByVal RTFText As Byte()) As Byte()
        Return CType(RemoteBridge.gey().bdv(RemoteBridge.gfa(), "", New Object() {RTFText}), Byte())
    End Function

    Friend Shared Sub SaveSlaveSerial()
        If _slaveSerialTime < DateTime.UtcNow Then _slaveSerialTime = DateTime.UtcNow
        ' Whole minutes since the tick-constant epoch. CInt rounds half to even, so 2.5 minutes is
        ' stored as 2.
        Dim mincode As Integer = CInt(_slaveSerialTime.Subtract(New DateTime(621355968000000000L)).TotalMinutes)
        Database.Modify("UPDATE settings SET data='" & mincode & "' WHERE id='slaveserial'")
    End Sub
End Class
