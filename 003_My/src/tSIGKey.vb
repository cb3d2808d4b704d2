' Holds a TSIG key: a domain name, an HMAC algorithm and the raw secret bytes. It converts the key
' to and from a one-line text form with three space-separated fields: name, algorithm token and
' Base64 secret. ComputeHash signs data with the chosen HMAC, and AlgoName and AlgoFromId map the
' algorithm to and from its domain-name identifier. SigRecLength gives a size estimate for the
' signature record that depends on both the name and the algorithm. Algo.Unknown flows through
' every method as a soft failure: it yields 0, Nothing, the root name or "?" rather than an
' exception.
Imports WelviLix.SimpleDNS

Class TSIGKey
    Friend Name As DomName
    Friend Enum Algo
        Unknown
        MD5
        SHA1
        SHA256
        SHA384
        SHA512
    End Enum
    ''' <summary>
    ''' A key built with New has MD5 until TryParseMF or a caller sets Algorithm.
    ''' </summary>
    Friend Algorithm As Algo = Algo.MD5
    ''' <summary>
    ''' The identifiers are parsed once and shared. MD5 uses the long HMAC-MD5.SIG-ALG.REG.INT form,
    ''' while the SHA variants use short names. AlgoFromId depends on these exact values.
    ''' </summary>
    Friend Shared AlgoIdMD5 As DomName = DomName.Parse("HMAC-MD5.SIG-ALG.REG.INT", True)
    Friend Shared AlgoIdSha1 As DomName = DomName.Parse("hmac-sha1", True)
    Friend Shared AlgoIdSha256 As DomName = DomName.Parse("hmac-sha256", True)
    Friend Shared AlgoIdSha384 As DomName = DomName.Parse("hmac-sha384", True)
    Friend Shared AlgoIdSha512 As DomName = DomName.Parse("hmac-sha512", True)

    ''' <summary>
    ''' The setter of SecretBase64 throws on input that isn't valid Base64, and TryParseMF turns
    ''' that exception into a False result.
    ''' </summary>
    Friend Secret() As Byte
    Public Property SecretBase64 As String
        Get
            Return Convert.ToBase64String(Secret)
        End Get
        Set(ByVal value As String)
            Secret = Convert.FromBase64String(value)
        End Set
    End Property

    ''' <summary>
    ''' Writes the fields in the order TryParseMF reads them, so a key with a known algorithm
    ''' round-trips. An Unknown algorithm writes "?", which TryParseMF rejects.
    ''' </summary>
    Function ToMFHeader() As String
        Return Name.ToMFRecData() & " " & AlgoToFile(Algorithm) & " " & SecretBase64
    End Function

    ''' <summary>
    ''' Fails on a missing field, a bad name, an unrecognised algorithm token or invalid Base64. In
    ''' each of these cases k is left untouched, and k is assigned only after every field has
    ''' parsed. The name is parsed relative to DomName.Root. Any text after the third field is
    ''' ignored.
    ''' </summary>
    Shared Function TryParseMF(ByVal s As String, ByRef k As TSIGKey) As Boolean
        s = s.Trim
        Dim i As Integer = s.IndexOf(" "c)
        If i < 0 Then Return False

        Dim ak As New TSIGKey

        If Not DomName.TryParseMFString(s.Substring(0, i), DomName.Root, ak.Name) Then Return False

        s = s.Substring(i + 1).Trim
        i = s.IndexOf(" "c)
        If i < 0 Then Return False

        ak.Algorithm = AlgoFromFile(s.Substring(0, i))
        If ak.Algorithm = TSIGKey.Algo.Unknown Then Return False

        s = s.Substring(i + 1).Trim
        If s.Length = 0 Then Return False
        i = s.IndexOf(" "c)
        ' If nothing follows the secret, the secret runs to the end of the line.
        If i < 0 Then i = s.Length

        Try
            ak.SecretBase64 = s.Substring(0, i)
        Catch ex As Exception
            Return False
        End Try

        k = ak
        Return True
    End Function

    ''' <summary>
    ''' Returns 0 for Unknown. Otherwise the result is the MAC size plus the key name length plus
    ''' the algorithm name length plus 26 fixed bytes. For example, MD5 with Name.Length 12 and
    ''' AlgoName().Length 26 gives 16 + 12 + 26 + 26 = 80.
    ''' </summary>
    Friend Function SigRecLength() As Integer
        Dim macLen As Integer
        Select Case Algorithm
            Case Algo.MD5
                macLen = 16
            Case Algo.SHA1
                macLen = 20
            Case Algo.SHA256
                macLen = 32
            Case Algo.SHA384
                macLen = 48
            Case Algo.SHA512
                macLen = 64
            Case Else
                Return 0
        End Select
        Return macLen + Name.Length + AlgoName().Length + 26
    End Function

    ''' <summary>
    ''' Creates a fresh HMAC keyed with Secret on each call. Returns Nothing for Unknown, so callers
    ''' must check the result before using it.
    ''' </summary>
    Friend Function ComputeHash(ByVal data() As Byte) As Byte()
        Dim hmac As Security.Cryptography.HMAC
        Select Case Algorithm
            Case Algo.MD5
                hmac = New Security.Cryptography.HMACMD5
            Case Algo.SHA1
                hmac = New Security.Cryptography.HMACSHA1
            Case Algo.SHA256
                hmac = New Security.Cryptography.HMACSHA256
            Case Algo.SHA384
                hmac = New Security.Cryptography.HMACSHA384
            Case Algo.SHA512
                hmac = New Security.Cryptography.HMACSHA512
            Case Else
                Return Nothing
        End Select
        hmac.Key = Secret
        Return hmac.ComputeHash(data)
    End Function

    Friend Function AlgoName() As DomName
        Select Case Algorithm
            Case Algo.MD5
                Return AlgoIdMD5
            Case Algo.SHA1
                Return AlgoIdSha1
            Case Algo.SHA256
                Return AlgoIdSha256
            Case Algo.SHA384
                Return AlgoIdSha384
            Case Algo.SHA512
                Return AlgoIdSha512
            Case Else
                Return DomName.Root
        End Select
    End Function

    ''' <summary>
    ''' Select Case compares through DomName's equality operator. Any identifier that matches none
    ''' of the shared names maps to Unknown.
    ''' </summary>
    Friend Shared Function AlgoFromId(ByVal id As DomName) As Algo
        Select Case id
            Case AlgoIdMD5
                Return Algo.MD5
            Case AlgoIdSha1
                Return Algo.SHA1
            Case AlgoIdSha256
                Return Algo.SHA256
            Case AlgoIdSha384
                Return Algo.SHA384
            Case AlgoIdSha512
                Return Algo.SHA512
            Case Else
                Return Algo.Unknown
        End Select
    End Function

    Friend Shared Function AlgoToFile(ByVal ag As Algo) As String
        Select Case ag
            Case Algo.MD5
                Return "HMAC-MD5"
            Case Algo.SHA1
                Return "HMAC-SHA1"
            Case Algo.SHA256
                Return "HMAC-SHA256"
            Case Algo.SHA384
                Return "HMAC-SHA384"
            Case Algo.SHA512
                Return "HMAC-SHA512"
            Case Else
                Return "?"
        End Select
    End Function

    ''' <summary>
    ''' Matching is case-insensitive because the input is upper-cased first, so "hmac-sha1" and
    ''' "HMAC-SHA1" both map to SHA1.
    ''' </summary>
    Friend Shared Function AlgoFromFile(ByVal s As String) As Algo
        Select Case s.ToUpper
            Case "HMAC-MD5"
                Return Algo.MD5
            Case "HMAC-SHA1"
                Return Algo.SHA1
            Case "HMAC-SHA256"
                Return Algo.SHA256
            Case "HMAC-SHA384"
                Return Algo.SHA384
            Case "HMAC-SHA512"
                Return Algo.SHA512
            Case Else
                Return Algo.Unknown
        End Select
    End Function

End Class
