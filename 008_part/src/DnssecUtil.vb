' Handles DNSSEC keys and their records: it turns algorithm names or numbers into the algorithm
' enum, wraps an RSA or DSA provider as a DNS key, and builds DS records from DNSKEY data. A
' DnsKey gets its provider either by generating a new pair or by importing a CSP blob, and only
' then computes its key tag from its own DNSKEY record data. ToJson without forConfig writes that
' blob as KeyData, which FromJson imports again through the blob constructor. ComputeKeyTag serves
' both DnsKey and CreateDs, so a DS record and its key report the same tag.
Imports System.Security.Cryptography
Imports WelviLix.SimpleDNS

Friend NotInheritable Class DnssecUtil

    Friend Enum DnssecAlgorithm As Byte
        RSAMD5 = 1
        DiffieHellman = 2
        Dsa = 3
        EllipticCurve = 4
        Rsa = 5
        DSA_NSEC3 = 6
        RSA_NSEC3 = 7
        RSASHA256 = 8
        RSASHA512 = 10
        INDIRECT = 252 'The generic indirection (one level only).
        PRIVATEDNS = 253 'A generic type for private algorithms supported by DNS-specific software.
        PRIVATEOID = 254 'The generic private algorithm type.
    End Enum
    ''' <summary>
    ''' Mnemonics match without regard to case; any other text is tried as a decimal byte, so "8"
    ''' gives RSASHA256 and "200" gives 200 even though no member has that value, while "300" or ""
    ''' fails. On failure algo is left as it was.
    ''' </summary>
    Friend Shared Function TryParseAlgorithm(ByVal name As String, ByRef algo As DnssecAlgorithm) As Boolean
        Dim ups As String = name.ToUpperInvariant()
        Dim ok As Boolean
        Select Case ups
            Case "RSAMD5" : algo = DnssecAlgorithm.RSAMD5 : ok = True
            Case "DH" : algo = DnssecAlgorithm.DiffieHellman : ok = True
            Case "DSA" : algo = DnssecAlgorithm.Dsa : ok = True
            Case "ECC" : algo = DnssecAlgorithm.EllipticCurve : ok = True
            Case "RSASHA1" : algo = DnssecAlgorithm.Rsa : ok = True
            Case "DSA-NSEC3-SHA1" : algo = DnssecAlgorithm.DSA_NSEC3 : ok = True
            Case "RSASHA1-NSEC3-SHA1" : algo = DnssecAlgorithm.RSA_NSEC3 : ok = True
            Case "RSASHA256" : algo = DnssecAlgorithm.RSASHA256 : ok = True
            Case "RSASHA512" : algo = DnssecAlgorithm.RSASHA512 : ok = True
            Case "INDIRECT" : algo = DnssecAlgorithm.INDIRECT : ok = True
            Case "PRIVATEDNS" : algo = DnssecAlgorithm.PRIVATEDNS : ok = True
            Case "PRIVATEOID" : algo = DnssecAlgorithm.PRIVATEOID : ok = True
            Case Else
                Dim b As Byte
                If Not Byte.TryParse(name, b) Then
                    ok = False
                Else
                    algo = CType(b, DnssecAlgorithm)
                    ok = True
                End If
        End Select
        Return ok
    End Function
    ''' <summary>
    ''' Throws an ArgumentException with no message when neither a mnemonic nor a byte value
    ''' matches.
    ''' </summary>
    Friend Shared Function ParseAlgorithm(ByVal name As String) As DnssecAlgorithm
        Dim a As DnssecAlgorithm
        If Not TryParseAlgorithm(name, a) Then Throw New ArgumentException
        Return a
    End Function

    Friend NotInheritable Class DnsKey
        ''' <summary>
        ''' Shared by ToJson and FromJson to turn Role into "KSK", "ZSK" or "Simple" and back.
        ''' </summary>
        Friend Shared KeyRoleNames As JsonMapX.EnumMap(Of KeyRole)

        Enum KeyRole
            KSK = 2
            ZSK = 1
            Simple = 3
        End Enum

        Shared Sub New()
            Dim names As New JsonMapX.EnumMap(Of KeyRole)
            names.Add(KeyRole.KSK, "KSK")
            names.Add(KeyRole.ZSK, "ZSK")
            names.Add(KeyRole.Simple, "Simple")
            KeyRoleNames = names
        End Sub

        ''' <summary>
        ''' keyBlob must be a CSP blob of the type AlgorithmHelper.IsDsa selects, as ExportKeyBlob
        ''' produces; KeySize is left at zero here and is filled in by FromJson.
        ''' </summary>
        Public Sub New(ByVal iRole As KeyRole, ByVal iAlgorithm As DnssecAlgorithm, ByVal keyBlob As Byte())
            Role = iRole
            Algorithm = iAlgorithm
            ImportKeyBlob(keyBlob)
            ' The tag is derived from the public key, so it can only be computed once the blob has
            ' been imported.
            KeyTag = GetKeyTag()
        End Sub
        ''' <summary>
        ''' Generates a new key pair of size bits: DSA where AlgorithmHelper.IsDsa is true, otherwise
        ''' RSA.
        ''' </summary>
        Public Sub New(ByVal iRole As KeyRole, ByVal iAlgorithm As DnssecAlgorithm, ByVal size As Integer)
            Role = iRole
            Algorithm = iAlgorithm
            KeySize = size
            If AlgorithmHelper.IsDsa(iAlgorithm) Then
                pv = New DSACryptoServiceProvider(size)
            Else
                pv = New RSACryptoServiceProvider(size)
            End If
            ' Computed last because GetKeyTag reads the provider created just above.
            KeyTag = GetKeyTag()
        End Sub

        ''' <summary>
        ''' With forConfig set, the key material is left out. NoSign, Delete and Notes are written
        ''' only when they differ from the defaults that FromJson falls back to.
        ''' </summary>
        Friend Function ToJson(ByVal forConfig As Boolean) As Json.[Object]
            Dim jo As New Json.[Object]
            jo.Add("ID", Id)
            jo.Add("Type", KeyRoleNames.GetString(Role))
            jo.Add("Created", Created)
            jo.Add("Algorithm", AlgorithmHelper.GetName(Algorithm))
            jo.Add("KeySize", CLng(KeySize))
            jo.Add("KeyTag", CLng(KeyTag))
            If NoSign Then jo.Add("NoSign", NoSign)
            ' A DeleteDate on or before 1/1/1970 means no deletion date; only the date part is
            ' stored.
            If DeleteDate > #1/1/1970# Then jo.Add("Delete", DeleteDate.Date)
            If Not String.IsNullOrEmpty(Notes) Then jo.Add("Notes", Notes)
            If Not forConfig Then jo.Add("KeyData", ExportKeyBlob())
            Return jo
        End Function
        ''' <summary>
        ''' Needs KeyData, so it reads only JSON written with forConfig False, and it throws when
        ''' Type or Algorithm cannot be parsed.
        ''' </summary>
        Friend Shared Function FromJson(ByVal jo As Json.[Object]) As DnsKey
            Dim role As KeyRole
            If Not KeyRoleNames.TryParse(jo.GetString("Type"), role) Then Throw New Exception("Could not parse key type")
            Dim alg As DnssecAlgorithm
            If Not TryParseAlgorithm(jo.GetString("Algorithm"), alg) Then Throw New Exception("Could not parse algorithm")
            Return New DnsKey(role, alg, jo.GetBinary("KeyData")) With {
                .Id = jo.GetString("ID"),
                .Created = jo.GetDateTime("Created"),
                .KeySize = jo.GetInt("KeySize"),
                .NoSign = jo.GetBool("NoSign", False),
                .DeleteDate = jo.GetDateTime("Delete", #1/1/1970#),
                .Notes = jo.GetString("Notes", "")
            }
        End Function

#Region "Properties"
        ''' <summary>Gets the key role: KSK, ZSK or Simple</summary>
        Friend ReadOnly Role As KeyRole
        ''' <summary>Gets the <see cref="DnssecAlgorithm"/> used by this key.</summary>
        Friend ReadOnly Algorithm As DnssecAlgorithm
        ''' <summary>Gets the calculated key tag.</summary>
        Friend ReadOnly KeyTag As UShort
        ''' <summary>Gets and sets the key ID.</summary>
        Friend Id As String
        ''' <summary>Gets and sets the creation date and time.</summary>
        Friend Created As Date
        ''' <summary>Returns key size (if known)</summary>
        Friend KeySize As Integer
        ''' <summary>Should be set to true if this key should not be used for signing.</summary>
        Friend NoSign As Boolean
        ''' <summary>Gets and sets when this key should be deleted.</summary>
        Friend DeleteDate As Date = #1/1/1970#
        ''' <summary>Gets and sets the notes for this key.</summary>
        Friend Notes As String = ""
#End Region

        ''' <summary>
        ''' Holds a DSACryptoServiceProvider or an RSACryptoServiceProvider. Every method except
        ''' SignData picks the cast with the same AlgorithmHelper.IsDsa(Algorithm) test that chose
        ''' the type.
        ''' </summary>
        Private pv As Object
        Friend Function ExportPublicKey() As Byte()
            Dim pk As Byte()
            If AlgorithmHelper.IsDsa(Algorithm) Then
                Dim d As DSAParameters = CType(pv, DSACryptoServiceProvider).ExportParameters(True)
                ' The DSA layout is T, Q (20 bytes), P, G, Y. New Byte(n) holds n+1 elements, so
                ' the array is 21 bytes plus the lengths of P, G and Y. For a 128-byte (1024-bit)
                ' P, T is (128-64)\8 = 8.
                pk = New Byte(20 + d.P.Length + d.G.Length + d.Y.Length) {}
                pk(0) = CByte((d.P.Length - 64) \ 8)
                Array.Copy(d.Q, 0, pk, 1, 20)
                Array.Copy(d.P, 0, pk, 21, d.P.Length)
                Array.Copy(d.G, 0, pk, 21 + d.P.Length, d.G.Length)
                Array.Copy(d.Y, 0, pk, 21 + d.P.Length + d.G.Length, d.Y.Length)
            Else
                Dim ep As RSAParameters = CType(pv, RSACryptoServiceProvider).ExportParameters(True)
                ' An exponent up to 255 bytes has a one-byte length prefix; a longer one has a
                ' zero byte and then a two-byte length. For exponent 65537 (3 bytes) and a
                ' 256-byte modulus, pk is 1+3+256 = 260 bytes: 03, 01 00 01, then the modulus.
                Dim e As Integer = If(ep.Exponent.Length > 255, 3, 1)
                pk = New Byte(e + ep.Exponent.Length + ep.Modulus.Length - 1) {}
                If e = 1 Then
                    pk(0) = CByte(ep.Exponent.Length)
                Else
                    pk(0) = 0
                    pk(1) = CByte(ep.Exponent.Length \ 256)
                    pk(2) = CByte(ep.Exponent.Length)
                End If
                Array.Copy(ep.Exponent, 0, pk, e, ep.Exponent.Length)
                Array.Copy(ep.Modulus, 0, pk, e + ep.Exponent.Length, ep.Modulus.Length)
            End If
            Return pk
        End Function

        ''' <summary>
        ''' Includes the private key; this is the KeyData that ToJson writes and ImportKeyBlob
        ''' reads.
        ''' </summary>
        Friend Function ExportKeyBlob() As Byte()
            If AlgorithmHelper.IsDsa(Algorithm) Then
                Return CType(pv, DSACryptoServiceProvider).ExportCspBlob(True)
            Else
                Return CType(pv, RSACryptoServiceProvider).ExportCspBlob(True)
            End If
        End Function

        Friend Sub ImportKeyBlob(ByVal keyBlob As Byte())
            If AlgorithmHelper.IsDsa(Algorithm) Then
                Dim dsa As New DSACryptoServiceProvider
                dsa.ImportCspBlob(keyBlob)
                pv = dsa
            Else
                Dim rsa As New RSACryptoServiceProvider
                rsa.ImportCspBlob(keyBlob)
                pv = rsa
            End If
        End Sub

        ''' <summary>
        ''' DNSKEY record data is two flag bytes, protocol 3, the algorithm, then the public key;
        ''' d(pk.Length+3) holds pk.Length+4 bytes. Flags come out as 256 for a ZSK and 257 for KSK
        ''' or Simple.
        ''' </summary>
        Public Function ToRecordData() As IWireWritable
            Dim pk As Byte() = ExportPublicKey()
            Dim d(pk.Length + 3) As Byte
            d(0) = CByte(1)
            d(1) = CByte(If(Role = KeyRole.ZSK, 0, 1))
            d(2) = CByte(3)
            d(3) = CByte(Algorithm)
            Array.Copy(pk, 0, d, 4, pk.Length)
            Return New IWireWritable(d)
        End Function

        Private Function GetKeyTag() As UShort
            Return DnssecUtil.ComputeKeyTag(ToRecordData())
        End Function

        Friend Function SignData(ByVal data As Byte()) As Byte()
            Select Case Algorithm
                Case DnssecAlgorithm.Dsa, DnssecAlgorithm.DSA_NSEC3
                    ' The signature field is T, R and S (RFC 2536 3); the provider gives R and S.
                    Return New Byte() {ExportPublicKey()(0)}.Concat(CType(pv, DSACryptoServiceProvider).SignData(data))
                ' RSA signatures use the hash named for each algorithm; any other algorithm,
                ' including the DSA-free ones the constructor accepts such as RSAMD5, reaches the
                ' throwing Case Else.
                Case DnssecAlgorithm.Rsa, DnssecAlgorithm.RSA_NSEC3
                    Return CType(pv, RSACryptoServiceProvider).SignData(data, "SHA1")
                Case DnssecAlgorithm.RSASHA256
                    Return CType(pv, RSACryptoServiceProvider).SignData(data, "SHA256")
                Case DnssecAlgorithm.RSASHA512
                    Return CType(pv, RSACryptoServiceProvider).SignData(data, "SHA512")
                Case Else : Throw New Exception("Unknown algorithm")
            End Select
        End Function
    End Class

    ''' <summary>
    ''' The DS record of a key: the digest of the owner name (canonical wire form) followed by the
    ''' DNSKEY record data (RFC 4034 5.1.4).
    ''' </summary>
    Friend Shared Function CreateDs(ByVal owner As DomName, ByVal ttl As Integer, ByVal dnskey As IWireWritable, ByVal digest As DnsSec.DsDigest) As DSrec
        ' Only SHA1, SHA256 and SHA384 digests are handled; any other value throws.
        Dim hasher As HashAlgorithm
        Select Case digest
            Case DnsSec.DsDigest.SHA1 : hasher = SHA1.Create()
            Case DnsSec.DsDigest.SHA256 : hasher = SHA256.Create()
            Case DnsSec.DsDigest.SHA384 : hasher = SHA384.Create()
            Case Else : Throw New ArgumentException("Digest type not supported")
        End Select
        ' The digest covers the lowercased owner name in wire form followed by the complete DNSKEY
        ' record data.
        Dim hash = hasher.ComputeHash(owner.ToLower().GetBytes().Concat(dnskey.ToArray()))
        ' Layout: key tag at offset 0, then the algorithm copied from DNSKEY byte 3, the digest
        ' type and the digest; with SHA256 that is 4+32 = 36 bytes.
        Dim d(3 + hash.Length) As Byte
        d.SetInt(0, ComputeKeyTag(dnskey))
        d(2) = dnskey(3)
        d(3) = CByte(digest)
        hash.CopyTo(d, 4)
        Return New DSrec(owner, ttl, New IWireWritable(d))
    End Function

    ''' <summary>
    ''' Sums the record data as 16-bit big-endian words: even positions are high bytes, odd
    ''' positions low bytes. For data 01 01 03 08 the sum is 256+1+768+8 = 1033, with no carry.
    ''' </summary>
    Public Shared Function ComputeKeyTag(ByVal key As IWireWritable) As UShort
        Dim a As UInteger = 0
        For i As Integer = 0 To key.Length - 1
            a += If((i And 1) = 1, CUInt(key(i)), CUInt(key(i)) << 8)
        Next
        ' And binds more loosely than >>, so this adds back the carry above bit 16 into the low
        ' half.
        a += a >> 16 And &HFFFFUI
        Return CUShort(a)
    End Function

End Class
