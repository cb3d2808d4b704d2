Imports System.Security.Cryptography
Imports WelviLix.SimpleDNS

' Transaction signatures (TSIG, RFC 8945): the keys, the check of a signed request and the signing
' of replies and of the server's own requests.

''' <summary>A named TSIG key: its algorithm and secret.</summary>
Friend Class MasterKeyInfo
    Inherits JsonSerializableBase

    Friend Enum TsigStatus
        Unsupported = 0
        HmacMD5 = 1
        HmacSHA1 = 2
        HmacSHA256 = 3
        HmacSHA512 = 4
    End Enum

    Private Shared ReadOnly AlgorithmNames As String() = {"", "hmac-md5.sig-alg.reg.int", "hmac-sha1", "hmac-sha256", "hmac-sha512"}

    Friend KeyName As DomName = DomName.Root
    Friend Algorithm As TsigStatus
    Friend Secret As Byte() = New Byte() {}

    Friend Shared Function GetAlgorithmName(ByVal a As TsigStatus) As String
        Return AlgorithmNames(a)
    End Function

    ''' <summary>The algorithm of a TSIG record's algorithm name; Unsupported for others.</summary>
    Friend Shared Function GetStatus(ByVal algorithm As DomName) As TsigStatus
        Return ParseAlgorithm(algorithm.ToString(False))
    End Function

    ''' <summary>"hmac-md5", "HMAC-SHA256" or the full algorithm name; Unsupported for others.</summary>
    Friend Shared Function ParseAlgorithm(ByVal s As String) As TsigStatus
        s = s.Trim().TrimEnd("."c).ToLowerInvariant()
        If s = "hmac-md5" Then Return TsigStatus.HmacMD5
        Dim i = Array.IndexOf(AlgorithmNames, s)
        Return If(i > 0, CType(i, TsigStatus), TsigStatus.Unsupported)
    End Function

    Friend Sub SetSecretBase64(ByVal s As String)
        Secret = Convert.FromBase64String(s.Trim())
    End Sub

    ''' <summary>Bytes a TSIG record with this key adds to a message.</summary>
    Friend ReadOnly Property TsigSize As Integer
        Get
            Return KeyName.Length() + 10 + DomName.Parse(GetAlgorithmName(Algorithm), False).Length() + 16 + CreateHmac().HashSize \ 8
        End Get
    End Property

    Friend Function CreateHmac() As HMAC
        Select Case Algorithm
            Case TsigStatus.HmacMD5 : Return New HMACMD5(Secret)
            Case TsigStatus.HmacSHA1 : Return New HMACSHA1(Secret)
            Case TsigStatus.HmacSHA512 : Return New HMACSHA512(Secret)
            Case Else : Return New HMACSHA256(Secret)
        End Select
    End Function

    ''' <summary>The key as a zone file directive argument: name, algorithm, secret.</summary>
    Friend Function ToFileText() As String
        Return KeyName.ToString(False) & " " & GetAlgorithmName(Algorithm) & " " & Convert.ToBase64String(Secret)
    End Function

    Friend Shared Function TryParseFileText(ByVal s As String, ByRef key As MasterKeyInfo) As Boolean
        Dim parts = s.Split({" "c, ChrW(9)}, StringSplitOptions.RemoveEmptyEntries)
        If parts.Length <> 3 Then Return False
        Dim k As New MasterKeyInfo With {.Algorithm = ParseAlgorithm(parts(1))}
        If k.Algorithm = TsigStatus.Unsupported OrElse Not DomName.TryParse(parts(0), k.KeyName, True) Then Return False
        Try
            k.SetSecretBase64(parts(2))
        Catch ex As FormatException
            Return False
        End Try
        key = k
        Return True
    End Function

    Public Overrides Sub SerializeState(ByVal opts As JsonMapX.Mapper)
        opts.Map("Name", KeyName)
        opts.MapString("Algorithm", Algorithm, Function(a) GetAlgorithmName(a), Function(s) ParseAlgorithm(s))
        opts.MapString("Secret", Secret, Function(b) Convert.ToBase64String(b), Function(s) Convert.FromBase64String(s))
    End Sub

End Class

''' <summary>A key that may sign dynamic updates: to every zone, or only to the listed ones.</summary>
Friend NotInheritable Class TSigUpdateKey
    Inherits MasterKeyInfo

    Friend Enum UpdateScope
        All = 0
        Listed = 1
    End Enum

    Friend AllowUpdate As UpdateScope = UpdateScope.All
    Friend Domains As New List(Of DomName)

    Friend Function MayUpdate(ByVal zone As DomName) As Boolean
        Return AllowUpdate = UpdateScope.All OrElse Domains.Contains(zone)
    End Function

    Public Overrides Sub SerializeState(ByVal opts As JsonMapX.Mapper)
        MyBase.SerializeState(opts)
        opts.MapInt("AllowUpdate", AllowUpdate, Function(v) CInt(v), Function(i) CType(i, UpdateScope))
        opts.MapStringArray("Domains", Domains, Function(l) l.Select(Function(d) d.ToString(False)),
                            Function(l) l.Select(Function(s) DomName.Parse(s, True)).ToList())
    End Sub

End Class

''' <summary>The TSIG record of a received message, with what its check and the signed reply need.</summary>
Friend NotInheritable Class TsigContext
    Friend KeyName As DomName
    Friend Algorithm As DomName
    Friend IsRequest As Boolean
    Friend TimeSigned As Long
    Friend Fudge As UShort
    Friend RequestMac As Byte()
    Friend OriginalId As UShort
    Friend [Error] As UShort
    Friend OtherData As Byte()
    ''' <summary>The message as it was before its TSIG record was added.</summary>
    Friend SignedMessage As Byte()

    ''' <summary>NoError when key signed this message within the time allowed, else the TSIG error.</summary>
    Friend Function Verify(ByVal key As MasterKeyInfo) As DnsConstants.DnsResponseCode
        If key Is Nothing OrElse key.KeyName.ToLower() <> KeyName.ToLower() OrElse MasterKeyInfo.GetStatus(Algorithm) <> key.Algorithm Then Return DnsConstants.DnsResponseCode.BadKey
        Dim mac = TsigResponseWriter.ComputeMac(key, Nothing, SignedMessage, TimeSigned, Fudge, [Error], OtherData)
        If Not mac.DataEquals(RequestMac) Then Return DnsConstants.DnsResponseCode.BadSig
        If Math.Abs(TsigResponseWriter.UnixNow() - TimeSigned) > Fudge Then Return DnsConstants.DnsResponseCode.BadTime
        Return DnsConstants.DnsResponseCode.NoError
    End Function
End Class

''' <summary>Adds TSIG records: to a reply (to Context's request) or to a request of this server.</summary>
Friend NotInheritable Class TsigResponseWriter
    Friend Key As MasterKeyInfo
    Friend Context As TsigContext
    ''' <summary>The MAC of the last message signed, which the reply to it is checked against.</summary>
    Friend Mac As Byte() = New Byte() {}
    ''' <summary>Replies checked so far by VerifyReply.</summary>
    Private Verified As Integer

    ''' <summary>
    ''' The reply with a TSIG record added. Without a key (the request's key was not known) the
    ''' record carries no MAC, only the error. The messages after the first of a zone transfer are
    ''' signed over the MAC before them and the timers only (RFC 8945 5.3.1).
    ''' </summary>
    Friend Function Sign(ByVal reply As Byte(), ByVal rcode As DnsConstants.DnsResponseCode) As Byte()
        Dim tsigError As UShort = If(rcode >= 16, CUShort(rcode), CUShort(0))
        Dim time = UnixNow()
        If Key IsNot Nothing AndAlso tsigError = 0 AndAlso Mac.Length > 0 Then
            Mac = ComputeTimersMac(Key, Mac, reply, time, 300)
        ElseIf Key IsNot Nothing AndAlso tsigError = 0 Then
            Mac = ComputeMac(Key, Context.RequestMac, reply, time, 300, tsigError, New Byte() {})
        Else
            Mac = New Byte() {}
        End If
        Return Append(reply, Context.KeyName, Context.Algorithm, time, Context.OriginalId, tsigError)
    End Function

    ''' <summary>A request of this server (a zone transfer or SOA check) signed with Key.</summary>
    Friend Function SignRequest(ByVal request As Byte()) As Byte()
        Dim time = UnixNow()
        Mac = ComputeMac(Key, Nothing, request, time, 300, 0, New Byte() {})
        Return Append(request, Key.KeyName, DomName.Parse(MasterKeyInfo.GetAlgorithmName(Key.Algorithm), False), time, request.GetUInt16(0), 0)
    End Function

    ''' <summary>
    ''' Checks the TSIG record of a reply to the request SignRequest signed (each later message of
    ''' a transfer over the MAC of the one before): the reply without its TSIG record, or Nothing
    ''' when it is unsigned or its MAC does not match.
    ''' </summary>
    Friend Function VerifyReply(ByVal reply As Byte()) As Byte()
        Dim r As New RecordReader(reply)
        If r.SecCt(3) = 0 OrElse Not r.TrySkipQuestions(r.SecCt(0)) OrElse Not r.TrySkipRecs(r.SecCt(1) + r.SecCt(2) + r.SecCt(3) - 1) Then Return Nothing
        Dim t = r.ReadTsig(False)
        If t Is Nothing OrElse t.KeyName.ToLower() <> Key.KeyName.ToLower() OrElse t.Error <> 0 Then Return Nothing
        Dim expected = If(Verified > 0, ComputeTimersMac(Key, Mac, t.SignedMessage, t.TimeSigned, t.Fudge),
                          ComputeMac(Key, Mac, t.SignedMessage, t.TimeSigned, t.Fudge, t.Error, t.OtherData))
        If Not expected.DataEquals(t.RequestMac) Then Return Nothing
        Mac = t.RequestMac
        Verified += 1
        Return t.SignedMessage
    End Function

    Private Function Append(ByVal msg As Byte(), ByVal keyName As DomName, ByVal algorithm As DomName, ByVal time As Long, ByVal originalId As UShort, ByVal tsigError As UShort) As Byte()
        Dim b As New BABuilder
        b.Append(msg)
        b.AppendDomName(keyName)
        b.AppendNum(CUShort(DNSRecType.TSIG))
        b.AppendNum(CUShort(255))
        b.AppendNum(0)
        Dim rdata As New BABuilder
        rdata.AppendDomName(algorithm)
        rdata.AppendNum(CUShort(time >> 32))
        rdata.Append(BitConverter.GetBytes(CUInt(time And UInteger.MaxValue)).Reverse().ToArray())
        rdata.AppendNum(CUShort(300))
        rdata.AppendNum(CUShort(Mac.Length))
        rdata.Append(Mac)
        rdata.AppendNum(originalId)
        rdata.AppendNum(tsigError)
        rdata.AppendNum(CUShort(0))
        b.AppendNum(CUShort(rdata.Length))
        b.Append(rdata)
        Dim r = b.ToBytes()
        r.SetInt(10, CUShort(r.GetUInt16(10) + 1))
        Return r
    End Function

    ''' <summary>
    ''' The HMAC over (the request's MAC,) the message and the TSIG variables. The key name and
    ''' algorithm are hashed in lower case, class ANY and TTL 0.
    ''' </summary>
    Friend Shared Function ComputeMac(ByVal key As MasterKeyInfo, ByVal requestMac As Byte(), ByVal msg As Byte(), ByVal time As Long, ByVal fudge As UShort,
                                      ByVal tsigError As UShort, ByVal other As Byte()) As Byte()
        Dim b As New BABuilder
        If requestMac IsNot Nothing Then
            b.AppendNum(CUShort(requestMac.Length))
            b.Append(requestMac)
        End If
        b.Append(msg)
        b.AppendDomName(key.KeyName.ToLower())
        b.AppendNum(CUShort(255))
        b.AppendNum(0)
        b.AppendDomName(DomName.Parse(MasterKeyInfo.GetAlgorithmName(key.Algorithm), False))
        b.AppendNum(CUShort(time >> 32))
        b.Append(BitConverter.GetBytes(CUInt(time And UInteger.MaxValue)).Reverse().ToArray())
        b.AppendNum(fudge)
        b.AppendNum(tsigError)
        b.AppendNum(CUShort(other.Length))
        b.Append(other)
        Using h = key.CreateHmac()
            Return h.ComputeHash(b.ToBytes())
        End Using
    End Function

    ''' <summary>The MAC of a later message of a transfer: the prior MAC, the message and the timers.</summary>
    Friend Shared Function ComputeTimersMac(ByVal key As MasterKeyInfo, ByVal priorMac As Byte(), ByVal msg As Byte(), ByVal time As Long, ByVal fudge As UShort) As Byte()
        Dim b As New BABuilder
        b.AppendNum(CUShort(priorMac.Length))
        b.Append(priorMac)
        b.Append(msg)
        b.AppendNum(CUShort(time >> 32))
        b.Append(BitConverter.GetBytes(CUInt(time And UInteger.MaxValue)).Reverse().ToArray())
        b.AppendNum(fudge)
        Using h = key.CreateHmac()
            Return h.ComputeHash(b.ToBytes())
        End Using
    End Function

    Friend Shared Function UnixNow() As Long
        Return CLng(Date.UtcNow.Subtract(New Date(1970, 1, 1)).TotalSeconds)
    End Function
End Class
