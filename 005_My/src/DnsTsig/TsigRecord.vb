' Holds a named shared-secret key together with the HMAC algorithm it uses, and converts it
' between a one-line text form, JSON and algorithm domain names. ToMfString writes the name,
' algorithm text and Base64 secret in the field order TryParseMfString reads back, while JsonMap
' carries the same three fields. GetRecordLength and ComputeMac both branch on the stored
' algorithm, so their hash lengths (16, 20, 32, 48, 64) match the HMAC outputs actually produced.
' The parsers return an Algorithm of 0 when nothing matches, and callers check for that value to
' detect failure.
Namespace DnsTsig
Partial Class TsigRecord
    Inherits WelviLix.SimpleDNS.JhJsonMappable

    Friend _keyName As WelviLix.SimpleDNS.DomName
    Friend _algorithm As Algorithm
    Friend _secret() As Byte

    ''' <summary>
    ''' Only the MD5 wire name uses the long dotted form; the others are single labels, so text
    ''' names and wire names differ in shape.
    ''' </summary>
    Friend Shared HmacMd5Name As WelviLix.SimpleDNS.DomName = WelviLix.SimpleDNS.DomName.Parse("HMAC-MD5.SIG-ALG.REG.INT", True)
    Friend Shared HmacSha1Name As WelviLix.SimpleDNS.DomName = WelviLix.SimpleDNS.DomName.Parse("hmac-sha1", True)
    Friend Shared HmacSha256Name As WelviLix.SimpleDNS.DomName = WelviLix.SimpleDNS.DomName.Parse("hmac-sha256", True)
    Friend Shared HmacSha384Name As WelviLix.SimpleDNS.DomName = WelviLix.SimpleDNS.DomName.Parse("hmac-sha384", True)
    Friend Shared HmacSha512Name As WelviLix.SimpleDNS.DomName = WelviLix.SimpleDNS.DomName.Parse("hmac-sha512", True)

    ''' <summary>
    ''' Only the algorithm gets a default here; _keyName and _secret stay Nothing until JsonMap,
    ''' TryParseMfString or SetSecretBase64 fills them.
    ''' </summary>
    Public Sub New()
        _algorithm = Algorithm.HMAC_MD5
    End Sub

    Public Overrides Sub JsonMap(ByVal pc As WelviLix.SimpleDNS.JsonMapX.Mapper)
        pc.Map("Name", _keyName)
        ' The algorithm is stored as its text name, so an unrecognised string maps back to 0.
        pc.MapString("Algorithm", _algorithm,
                Function(v As Algorithm) AlgorithmToString(v),
                Function(s As String) AlgorithmFromString(s))
        pc.MapString("Secret", _secret,
                                   Function(v As Byte()) Convert.ToBase64String(v),
                                   Function(s As String) Convert.FromBase64String(s))
    End Sub

    Public Function GetSecretBase64() As String
        Return Convert.ToBase64String(_secret)
    End Function

    Public Sub SetSecretBase64(ByVal value As String)
        _secret = Convert.FromBase64String(value)
    End Sub

    Public Function ToMfString() As String
        Return _keyName.ToMFRecData + " " + AlgorithmToString(_algorithm) + " " + GetSecretBase64()
    End Function

    ''' <summary>
    ''' The tsig argument is assigned only on success, so on any False return it keeps whatever the
    ''' caller passed in. For example, "key.example. hmac-sha256 abc= extra" gives name
    ''' "key.example.", HMAC_SHA256 and secret "abc=", and the trailing text is ignored.
    ''' </summary>
    Public Shared Function TryParseMfString(ByVal str As String, ByRef tsig As TsigRecord) As Boolean
        str = str.Trim
        Dim i As Integer = str.IndexOf(" "c)
        If i < 0 Then Return False

        Dim tmp As New TsigRecord
        ' The name is parsed relative to the root, and the fields are split on the first space
        ' each time.
        If Not WelviLix.SimpleDNS.DomName.TryParseMFString(str.Substring(0, i), WelviLix.SimpleDNS.DomName.Root, tmp._keyName) Then Return False
        str = str.Substring(i + 1).Trim

        i = str.IndexOf(" "c)
        ' A space must follow the algorithm, so a line without a secret fails here.
        If i < 0 Then Return False

        tmp._algorithm = AlgorithmFromString(str.Substring(0, i))
        ' 0 is the no-match result of AlgorithmFromString, which compares case-insensitively.
        If tmp._algorithm = 0 Then Return False
        str = str.Substring(i + 1).Trim

        If str.Length = 0 Then Return False

        i = str.IndexOf(" "c)
        ' With no further space, the whole remainder is taken as the secret.
        If i < 0 Then i = str.Length
        Try
            tmp.SetSecretBase64(str.Substring(0, i))
        Catch ex As Exception
            Return False
        End Try

        tsig = tmp
        Return True
    End Function

    ''' <summary>
    ''' Adds the MAC length, both name lengths and a fixed 26. For HMAC-SHA256 that is 58 plus the
    ''' two name lengths. An unknown algorithm yields 0.
    ''' </summary>
    Friend Function GetRecordLength() As Integer
        Dim hashLen As Integer
        Select Case _algorithm
            Case Algorithm.HMAC_MD5
                hashLen = 16
            Case Algorithm.HMAC_SHA1
                hashLen = 20
            Case Algorithm.HMAC_SHA256
                hashLen = 32
            Case Algorithm.HMAC_SHA384
                hashLen = 48
            Case Algorithm.HMAC_SHA512
                hashLen = 64
            Case Else
                Return 0
        End Select

        Return hashLen + _keyName.Length + GetAlgorithmName.Length + 26
    End Function

    ''' <summary>
    ''' Returns Nothing for an unknown algorithm. The Using block disposes the HMAC object after the
    ''' hash is computed.
    ''' </summary>
    Friend Function ComputeMac(ByVal data() As Byte) As Byte()
        Dim hmac As System.Security.Cryptography.HMAC
        Select Case _algorithm
            Case Algorithm.HMAC_MD5
                hmac = New System.Security.Cryptography.HMACMD5
            Case Algorithm.HMAC_SHA1
                hmac = New System.Security.Cryptography.HMACSHA1
            Case Algorithm.HMAC_SHA256
                hmac = New System.Security.Cryptography.HMACSHA256
            Case Algorithm.HMAC_SHA384
                hmac = New System.Security.Cryptography.HMACSHA384
            Case Algorithm.HMAC_SHA512
                hmac = New System.Security.Cryptography.HMACSHA512
            Case Else
                Return Nothing
        End Select

        Using hmac
            hmac.Key = _secret

            Return hmac.ComputeHash(data)
        End Using
    End Function

    ''' <summary>
    ''' Unknown algorithms fall back to the root name rather than failing.
    ''' </summary>
    Friend Function GetAlgorithmName() As WelviLix.SimpleDNS.DomName
        Select Case _algorithm
            Case Algorithm.HMAC_MD5
                Return HmacMd5Name
            Case Algorithm.HMAC_SHA1
                Return HmacSha1Name
            Case Algorithm.HMAC_SHA256
                Return HmacSha256Name
            Case Algorithm.HMAC_SHA384
                Return HmacSha384Name
            Case Algorithm.HMAC_SHA512
                Return HmacSha512Name
            Case Else
                Return WelviLix.SimpleDNS.DomName.Root
        End Select
    End Function

    Friend Shared Function AlgorithmFromName(ByVal name As WelviLix.SimpleDNS.DomName) As Algorithm
        ' Matching relies on DomName's equality operator against the shared name fields.
        Select Case name
            Case HmacMd5Name
                Return Algorithm.HMAC_MD5
            Case HmacSha1Name
                Return Algorithm.HMAC_SHA1
            Case HmacSha256Name
                Return Algorithm.HMAC_SHA256
            Case HmacSha384Name
                Return Algorithm.HMAC_SHA384
            Case HmacSha512Name
                Return Algorithm.HMAC_SHA512
            Case Else
                Return 0
        End Select
    End Function

    Friend Shared Function AlgorithmToString(ByVal a As Algorithm) As String
        Select Case a
            Case Algorithm.HMAC_MD5
                Return "HMAC-MD5"
            Case Algorithm.HMAC_SHA1
                Return "HMAC-SHA1"
            Case Algorithm.HMAC_SHA256
                Return "HMAC-SHA256"
            Case Algorithm.HMAC_SHA384
                Return "HMAC-SHA384"
            Case Algorithm.HMAC_SHA512
                Return "HMAC-SHA512"
            Case Else
                Return "?"
        End Select
    End Function

    Friend Shared Function AlgorithmFromString(ByVal str As String) As Algorithm
        Select Case str.ToUpper
            Case "HMAC-MD5"
                Return Algorithm.HMAC_MD5
            Case "HMAC-SHA1"
                Return Algorithm.HMAC_SHA1
            Case "HMAC-SHA256"
                Return Algorithm.HMAC_SHA256
            Case "HMAC-SHA384"
                Return Algorithm.HMAC_SHA384
            Case "HMAC-SHA512"
                Return Algorithm.HMAC_SHA512
            Case Else
                Return 0
        End Select
    End Function


    ''' <summary>
    ''' Shows only the key name, not the algorithm or secret.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return _keyName.ToString(WelviLix.SimpleDNS.ModuleCommon.ShowNativeIDNs)
    End Function
End Class
End Namespace
