Imports WelviLix.SimpleDNS

' The DNSSEC records (RFC 4034, 5155), kept as their RDATA with the fields the signer reads.

Friend NotInheritable Class DNSKEYrec
    Inherits RawDataRecord

    Friend Sub New(ByVal name As DomName, ByVal ttl As Integer, ByVal data As IWireWritable, Optional ByVal comment As String = "")
        MyBase.New(name, DNSRecType.DNSKEY, ttl, data, comment)
    End Sub

    ''' <summary>The SEP flag (bit 15 of the flags): a key signing key.</summary>
    Friend ReadOnly Property IsSecureEntryPoint As Boolean
        Get
            ' Flags are stored big-endian in bytes 0 and 1, so the flag the summary names is the
            ' lowest bit of byte 1. For example, flags 257 (bytes 01 01) give True and flags 256
            ' give False.
            Return (Data(1) And 1) = 1
        End Get
    End Property

    ''' <summary>Flags, protocol, algorithm and the public key in Base64.</summary>
    Friend Overrides Function ToMasterFileData() As String
        ' Bytes 0 and 1 are joined big-endian into the flags; for example, 01 01 gives 257. Byte 2
        ' is the protocol, byte 3 the algorithm, and everything from offset 4 on is the key. The
        ' data must hold at least 4 bytes, or the indexing fails.
        Return (CInt(Data(0)) << 8 Or Data(1)) & " " & Data(2) & " " & Data(3) & " " & Convert.ToBase64String(Data.ToArray(), 4, Data.Length - 4)
    End Function
    Friend Overrides Function ToDisplayString(ByVal idn As Boolean) As String
        Return ToMasterFileData()
    End Function
End Class

''' <summary>Delegation signer: the digest of a child zone's key signing key (RFC 4034 5).</summary>
Friend NotInheritable Class DSrec
    Inherits RawDataRecord

    Friend Sub New(ByVal name As DomName, ByVal ttl As Integer, ByVal data As IWireWritable, Optional ByVal comment As String = "")
        MyBase.New(name, DNSRecType.DS, ttl, data, comment)
    End Sub

    ''' <summary>Key tag, algorithm, digest type and the digest in hex.</summary>
    Friend Overrides Function ToMasterFileData() As String
        ' This follows the same layout as DNSKEY: a 16-bit key tag, then the algorithm and digest
        ' type bytes, then the digest from offset 4 to the end.
        Return (CInt(Data(0)) << 8 Or Data(1)) & " " & Data(2) & " " & Data(3) & " " & Data.ToArray().ToHex(4, Data.Length - 4)
    End Function
    Friend Overrides Function ToDisplayString(ByVal idn As Boolean) As String
        Return ToMasterFileData()
    End Function
End Class

''' <summary>
''' The RDATA layout that CreateHeader writes is: covered type at bytes 0-1, algorithm at 2, labels
''' at 3, original TTL at 4-7, expiration at 8-11, inception at 12-15, key tag at 16-17, the signer
''' name from 18, and then the signature. The readers below rely on these offsets.
''' </summary>
Friend NotInheritable Class RRSIGrec
    Inherits RawDataRecord

    Friend Sub New(ByVal name As DomName, ByVal ttl As Integer, ByVal data As IWireWritable, Optional ByVal comment As String = "")
        MyBase.New(name, DNSRecType.RRSIG, ttl, data, comment)
    End Sub

    ''' <summary>A signature from the header CreateHeader made and the signature bytes.</summary>
    Friend Sub New(ByVal name As DomName, ByVal ttl As Integer, ByVal header As IWireWritable, ByVal signature As IWireWritable, ByVal comment As String)
        ' The header comes first and the signature second, so the signature starts right after the
        ' signer name; ToText depends on that order.
        Me.New(name, ttl, Join(header, signature), comment)
    End Sub

    Private Shared Function Join(ByVal a As IWireWritable, ByVal b As IWireWritable) As IWireWritable
        ' The buffer is sized to hold both parts back to back. For example, a 30-byte header and a
        ' 64-byte signature give 94 bytes, with the signature starting at index 30.
        Dim d(a.Length + b.Length - 1) As Byte
        a.WriteTo(d, 0)
        b.WriteTo(d, a.Length)
        Return New IWireWritable(d)
    End Function

    Friend ReadOnly Property TypeCovered As DNSRecType
        Get
            ' The covered type is read big-endian from bytes 0 and 1.
            Return CType(CInt(Data(0)) << 8 Or Data(1), DNSRecType)
        End Get
    End Property

    Friend ReadOnly Property Expiration As Date
        Get
            ' This is an unsigned 32-bit count of seconds since 1970 UTC, read from offset 8, so
            ' the resulting Date is always UTC.
            Return New Date(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddSeconds(Data.GetUInt32(8))
        End Get
    End Property

    Friend Overrides Function GetKey() As RecordKey
        ' The covered type goes into the key, so signatures over different types at the same owner
        ' name get different keys instead of merging into one set.
        Return New RecordKey(Name, RecType, TypeCovered)
    End Function

    ''' <summary>The RDATA up to the signer's name: what is signed ahead of the record set.</summary>
    Friend Shared Function CreateHeader(ByVal covered As DNSRecType, ByVal algorithm As DnssecUtil.DnssecAlgorithm, ByVal labels As Byte, ByVal originalTtl As Integer,
                                        ByVal expiration As Date, ByVal inception As Date, ByVal keyTag As UShort, ByVal signer As DomName) As IWireWritable
        ' The array holds 18 fixed bytes (indices 0 to 17) plus the signer name's length. The name
        ' is copied from offset 18, which is exactly where ToText later reads it.
        Dim d(17 + signer.Length()) As Byte
        d.SetInt(0, CUShort(covered))
        d(2) = CByte(algorithm)
        d(3) = labels
        ' CUInt throws an OverflowException for a negative TTL.
        d.SetInt(4, CUInt(originalTtl))
        d.SetInt(8, UnixTime(expiration))
        d.SetInt(12, UnixTime(inception))
        d.SetInt(16, keyTag)
        ' The name is lowercased so that the header, which gets signed, uses the canonical
        ' lower-case form of the signer.
        signer.ToLower().CopyBytesTo(d, 18)
        Return New IWireWritable(d)
    End Function

    Private Shared Function UnixTime(ByVal t As Date) As UInteger
        ' The value is converted to UTC first, so a local Date and its UTC equivalent give the
        ' same count. CUInt rounds fractional seconds and throws for times before 1970 or beyond
        ' the 32-bit range.
        Return CUInt(t.ToUniversalTime().Subtract(New Date(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds)
    End Function

    ''' <summary>When the signature starts to be valid.</summary>
    Friend ReadOnly Property Inception As Date
        Get
            ' Inception is read from offset 12, in the same format as Expiration.
            Return New Date(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddSeconds(Data.GetUInt32(12))
        End Get
    End Property

    ''' <summary>Type covered, algorithm, labels, original TTL, expiration, inception, key tag, signer, signature.</summary>
    Private Function ToText(ByVal signer As Func(Of DomName, String)) As String
        Dim d = Data.ToArray()
        ' The signer name starts at offset 18. The Base64 signature is taken from pos once
        ' FromBytes has read the name, so the name is not included in the signature text.
        Dim pos = 18
        Dim name = DomName.FromBytes(d, pos)
        ' Both times use the invariant culture and the 14-digit form, and they print as UTC
        ' because the properties build UTC dates.
        Return ModuleDNSRecTypes.Name(TypeCovered) & " " & d(2) & " " & d(3) & " " & d.GetUInt32(4) & " " & Expiration.ToString("yyyyMMddHHmmss", Globalization.CultureInfo.InvariantCulture) & " " &
            Inception.ToString("yyyyMMddHHmmss", Globalization.CultureInfo.InvariantCulture) & " " & d.GetUInt16(16) & " " & signer(name) & " " & Convert.ToBase64String(d, pos, d.Length - pos)
    End Function
    Friend Overrides Function ToMasterFileData() As String
        Return ToText(Function(n) n.ToMFRecData())
    End Function
    Friend Overrides Function ToDisplayString(ByVal idn As Boolean) As String
        Return ToText(Function(n) n.ToString(idn))
    End Function
End Class

''' <summary>
''' The RDATA is the next owner name in wire form, followed directly by the type bitmap.
''' </summary>
Friend NotInheritable Class NSECrec
    Inherits RawDataRecord

    Friend Sub New(ByVal name As DomName, ByVal ttl As Integer, ByVal data As IWireWritable, Optional ByVal comment As String = "")
        MyBase.New(name, DNSRecType.NSEC, ttl, data, comment)
    End Sub

    Friend Sub New(ByVal name As DomName, ByVal ttl As Integer, ByVal nextName As DomName, ByVal types As TypeBitmap, ByVal comment As String)
        ' The name bytes are concatenated with the bitmap bytes; the ToText below reads them back
        ' in that same order.
        Me.New(name, ttl, New IWireWritable(nextName.GetBytes().Concat(types.ToBytes())), comment)
    End Sub

    ''' <summary>The next owner name and the types at this name.</summary>
    Private Function ToText(ByVal nextName As Func(Of DomName, String)) As String
        Dim d = Data.ToArray()
        Dim pos = 0
        ' pos starts at 0 for the name, and the bitmap is read from pos once the name has been
        ' read.
        Dim name = DomName.FromBytes(d, pos)
        Return nextName(name) & " " & TypeBitmap.FromBytes(d, pos).ToText()
    End Function
    Friend Overrides Function ToMasterFileData() As String
        Return ToText(Function(n) n.ToMFRecData())
    End Function
    Friend Overrides Function ToDisplayString(ByVal idn As Boolean) As String
        Return ToText(Function(n) n.ToString(idn))
    End Function
End Class

''' <summary>
''' The RDATA layout is: hash algorithm at byte 0, flags at 1, iterations big-endian at 2-3, salt
''' length at 4, the salt, the hash length, the next hashed owner, and then the type bitmap.
''' </summary>
Friend NotInheritable Class NSEC3rec
    Inherits RawDataRecord

    Friend Sub New(ByVal name As DomName, ByVal ttl As Integer, ByVal data As IWireWritable, Optional ByVal comment As String = "")
        MyBase.New(name, DNSRecType.NSEC3, ttl, data, comment)
    End Sub

    Friend Sub New(ByVal name As DomName, ByVal ttl As Integer, ByVal hashAlgorithm As Byte, ByVal flags As Byte, ByVal iterations As Byte,
                   ByVal salt As IWireWritable, ByVal nextHashedOwner As IWireWritable, ByVal types As TypeBitmap, ByVal comment As String)
        Me.New(name, ttl, Build(hashAlgorithm, flags, iterations, salt, nextHashedOwner, types), comment)
    End Sub

    Private Shared Function Build(ByVal alg As Byte, ByVal flags As Byte, ByVal iterations As Byte, ByVal salt As IWireWritable, ByVal nextHash As IWireWritable, ByVal types As TypeBitmap) As IWireWritable
        Dim b As New BABuilder
        b.Append(alg)
        b.Append(flags)
        ' Iterations arrive as a Byte, so only 0 to 255 can be written into the 16-bit field.
        b.AppendNum(CUShort(iterations))
        b.Append(CByte(salt.Length))
        b.Append(salt.ToArray())
        b.Append(CByte(nextHash.Length))
        b.Append(nextHash.ToArray())
        b.Append(types.ToBytes())
        Return New IWireWritable(b.ToBytes())
    End Function

    Friend ReadOnly Property HashAlgorithm As Byte
        Get
            Return Data(0)
        End Get
    End Property
    Friend ReadOnly Property Flags As Byte
        Get
            Return Data(1)
        End Get
    End Property
    Friend ReadOnly Property Iterations As Byte
        Get
            ' The stored 16-bit value is capped to fit this Byte property. For example, bytes 01
            ' 2C (300) read as 255.
            Return CByte(Math.Min(255, CInt(Data(2)) << 8 Or Data(3)))
        End Get
    End Property
    Friend ReadOnly Property Salt As IWireWritable
        Get
            Return Part(4)
        End Get
    End Property
    Friend ReadOnly Property NextHashedOwner As IWireWritable
        Get
            ' The hash's length byte follows the salt. For example, with an 8-byte salt the length
            ' byte is at 13 and the hash starts at 14.
            Return Part(5 + Data(4))
        End Get
    End Property
    Friend ReadOnly Property Types As TypeBitmap
        Get
            ' The bitmap starts after both length-prefixed fields. For example, an 8-byte salt and
            ' a 20-byte hash give 6 + 8 + 20 = 34.
            Dim p = 6 + Data(4) + Data(5 + Data(4))
            Return TypeBitmap.FromBytes(Data.ToArray(), p)
        End Get
    End Property

    ''' <summary>The length-prefixed field at pos.</summary>
    Private Function Part(ByVal pos As Integer) As IWireWritable
        ' A length byte of 0 produces an empty array, so an empty salt reads as zero bytes.
        Dim b(Data(pos) - 1) As Byte
        Data.CopyTo(pos + 1, b, 0, b.Length)
        Return New IWireWritable(b)
    End Function

    ''' <summary>Hash algorithm, flags, iterations, salt, next hashed owner and the types.</summary>
    Friend Overrides Function ToMasterFileData() As String
        ' The shared HashParams formats the first four fields; this method adds the next owner and
        ' the types.
        Return DnssecText.HashParams(Data) & " " & ToBase32Hex(NextHashedOwner) & " " & Types.ToText()
    End Function
    Friend Overrides Function ToDisplayString(ByVal idn As Boolean) As String
        Return ToMasterFileData()
    End Function

    ''' <summary>Base32 with the extended hex alphabet (RFC 4648), lower case and unpadded.</summary>
    Friend Shared Function ToBase32Hex(ByVal hash As IWireWritable) As String
        ' Each input byte is shifted into the buffer, and 5 bits are emitted whenever at least 5
        ' are waiting. Bits shifted above the top of the buffer are lost harmlessly, because only
        ' the low `bits` bits are ever read.
        Const alphabet As String = "0123456789abcdefghijklmnopqrstuv"
        Dim sb As New Text.StringBuilder
        Dim buffer As Integer = 0, bits As Integer = 0
        For i = 0 To hash.Length - 1
            buffer = (buffer << 8) Or hash(i)
            bits += 8
            While bits >= 5
                sb.Append(alphabet((buffer >> (bits - 5)) And 31))
                bits -= 5
            End While
        Next
        ' Leftover bits are padded with zeros on the right. For example, byte FF gives 'v'
        ' (11111), then the remaining 111 becomes 11100, which is 's'; the result is "vs". A
        ' 20-byte hash (160 bits) gives exactly 32 characters with nothing left over.
        If bits > 0 Then sb.Append(alphabet((buffer << (5 - bits)) And 31))
        Return sb.ToString()
    End Function
End Class

''' <summary>
''' The RDATA layout is: hash algorithm, flags, 16-bit iterations, salt length, then the salt.
''' </summary>
Friend NotInheritable Class NSEC3PARAMrec
    Inherits RawDataRecord

    Friend Sub New(ByVal name As DomName, ByVal ttl As Integer, ByVal data As IWireWritable, Optional ByVal comment As String = "")
        MyBase.New(name, DNSRecType.NSEC3PARAM, ttl, data, comment)
    End Sub

    Friend Sub New(ByVal name As DomName, ByVal ttl As Integer, ByVal hashAlgorithm As Byte, ByVal flags As Byte, ByVal iterations As Byte, ByVal salt As IWireWritable, ByVal comment As String)
        ' The high byte of iterations is written as 0, so only 0 to 255 can be created here.
        Me.New(name, ttl, New IWireWritable(New Byte() {hashAlgorithm, flags, 0, iterations, CByte(salt.Length)}.Concat(salt.ToArray())), comment)
    End Sub

    Friend ReadOnly Property Iterations As Integer
        Get
            ' The full 16-bit value is returned, unlike NSEC3rec.Iterations, which caps at 255.
            Return CInt(Data(2)) << 8 Or Data(3)
        End Get
    End Property
    Friend ReadOnly Property Salt As IWireWritable
        Get
            ' The salt starts at offset 5, and the length byte at offset 4 gives how many bytes to
            ' take.
            Return New IWireWritable(Data.ToArray().SubBuf(5, Data(4)))
        End Get
    End Property

    ''' <summary>Hash algorithm, flags, iterations and salt.</summary>
    Friend Overrides Function ToMasterFileData() As String
        Return DnssecText.HashParams(Data)
    End Function
    Friend Overrides Function ToDisplayString(ByVal idn As Boolean) As String
        Return ToMasterFileData()
    End Function
End Class

''' <summary>The type bitmap of NSEC and NSEC3 records (windows of 256 types).</summary>
Friend NotInheritable Class TypeBitmap

    ''' <summary>
    ''' A sorted set keeps the types unique and in ascending order. ToBytes depends on that order to
    ''' write the windows in ascending order, and ToText to list the types in numeric order.
    ''' </summary>
    Private ReadOnly Types As New SortedSet(Of Integer)

    Friend Shared Function Combine(ByVal a As DNSRecType, ByVal types As IEnumerable(Of DNSRecType)) As TypeBitmap
        Return Combine(New DNSRecType() {a}, types)
    End Function

    Friend Shared Function Combine(ByVal a As DNSRecType, ByVal b As DNSRecType, ByVal types As IEnumerable(Of DNSRecType)) As TypeBitmap
        Return Combine(New DNSRecType() {a, b}, types)
    End Function

    Friend Shared Function Combine(ByVal fixed As DNSRecType(), ByVal types As IEnumerable(Of DNSRecType)) As TypeBitmap
        Dim r As New TypeBitmap
        ' Passing Nothing for types leaves only the fixed types, and duplicates collapse into one
        ' entry.
        For Each t In fixed.Concat(If(types, Enumerable.Empty(Of DNSRecType)()))
            r.Types.Add(CInt(t))
        Next
        Return r
    End Function

    Friend Shared Function FromBytes(ByVal data As Byte(), ByVal pos As Integer) As TypeBitmap
        Dim r As New TypeBitmap
        ' The loop runs while a window header (number and length) still fits. It reads to the end
        ' of the array, so the bitmap must be the last thing in the data.
        While pos + 2 <= data.Length
            Dim window = data(pos), len = data(pos + 1)
            For i = 0 To len - 1
                For bit = 0 To 7
                    ' The high bit of each byte is the lowest type. Type = window × 256 + byte
                    ' index × 8 + bit; for example, window 0 with first byte 40 (hex) yields type
                    ' 1. Bytes past the end of the array are skipped, not read.
                    If pos + 2 + i < data.Length AndAlso (data(pos + 2 + i) And (128 >> bit)) <> 0 Then r.Types.Add(window * 256 + i * 8 + bit)
                Next
            Next
            pos += 2 + len
        End While
        Return r
    End Function

    ''' <summary>The type mnemonics, as NSEC and NSEC3 records list them.</summary>
    Friend Function ToText() As String
        Return String.Join(" ", Types.Select(Function(t) ModuleDNSRecTypes.Name(CType(t, DNSRecType))))
    End Function

    ''' <summary>The types named by the remaining fields; Nothing when one is not a type.</summary>
    Friend Shared Function FromText(ByVal data As RecordTools.LookupResult2) As TypeBitmap
        Dim r As New TypeBitmap
        Do While data.HasMore()
            Dim t As DNSRecType
            If Not ModuleDNSRecTypes.TryParseDNSRecType(data.NextField(), t) Then Return Nothing
            r.Types.Add(CInt(t))
        Loop
        Return r
    End Function

    Friend Function ToBytes() As Byte()
        Dim b As New BABuilder
        ' t >> 8 is the window number. GroupBy keeps the order in which keys first appear, so the
        ' windows come out ascending.
        For Each w In Types.GroupBy(Function(t) t >> 8)
            ' Only as many bytes are used as the highest type in the window needs. For example,
            ' types 1, 15 and 46 give 46 \ 8 = 5, so six bytes.
            Dim bits((w.Max() And 255) \ 8) As Byte
            For Each t In w
                ' Each type sets one bit at (t mod 256) \ 8 and 128 >> (t mod 8). For example,
                ' type 46 sets value 2 in byte 5.
                bits((t And 255) \ 8) = bits((t And 255) \ 8) Or CByte(128 >> (t And 7))
            Next
            b.Append(CByte(w.Key))
            b.Append(CByte(bits.Length))
            b.Append(bits)
        Next
        Return b.ToBytes()
    End Function

End Class

''' <summary>
''' The presentation (master file) form of the DNSSEC records (RFC 4034, 5155); the generic form of
''' RFC 3597 (\# length hex) is read too.
''' </summary>
Friend Module DnssecText

    ''' <summary>The record from the fields after its type; Nothing when they do not parse.</summary>
    Friend Function FromText(ByVal name As DomName, ByVal recType As DNSRecType, ByVal ttl As Integer, ByVal data As RecordTools.LookupResult2, ByVal origin As DomName) As DnsRecord
        ' The generic "\#" form is handed over whole, before any type-specific parsing is tried.
        If data.PeekField() = "\#" Then Return RawDataRecord.FromText(name, recType, ttl, data)
        Dim b As New BABuilder
        ' FormatException, whether thrown by Number, Algorithm, Time or the Base64 decoding, turns
        ' into a Nothing result.
        Try
            Select Case recType
                Case DNSRecType.DNSKEY
                    ' DNSKEY fields are: a 16-bit flags value, a protocol byte, the algorithm, and
                    ' then a Base64 key that may be split over several fields.
                    b.AppendNum(CUShort(Number(data, UShort.MaxValue)))
                    b.Append(CByte(Number(data, 255)))
                    b.Append(Algorithm(data))
                    b.Append(Convert.FromBase64String(Rest(data)))
                Case DNSRecType.DS
                    ' DS fields are: a 16-bit key tag, the algorithm, the digest type, and then
                    ' the hex digest, joined across fields.
                    b.AppendNum(CUShort(Number(data, UShort.MaxValue)))
                    b.Append(Algorithm(data))
                    b.Append(CByte(Number(data, 255)))
                    Dim digest As Byte() = Nothing
                    If Not DNSUtil.TryParseHex(Rest(data), digest) Then Return Nothing
                    b.Append(digest)
                Case DNSRecType.RRSIG
                    Dim covered As DNSRecType
                    ' RRSIG fields are read in the same order as the RDATA layout: covered type,
                    ' algorithm, labels, original TTL, expiration, inception, key tag, signer, and
                    ' signature.
                    If Not ModuleDNSRecTypes.TryParseDNSRecType(data.NextField(), covered) Then Return Nothing
                    b.AppendNum(CUShort(covered))
                    b.Append(Algorithm(data))
                    b.Append(CByte(Number(data, 255)))
                    b.AppendNum(CInt(Number(data, UInteger.MaxValue)))
                    b.AppendNum(CInt(Time(data.NextField())))
                    b.AppendNum(CInt(Time(data.NextField())))
                    b.AppendNum(CUShort(Number(data, UShort.MaxValue)))
                    Dim signer As DomName
                    ' A relative signer name is completed with origin.
                    If Not data.NextDomName(origin, signer) Then Return Nothing
                    b.AppendDomName(signer)
                    b.Append(Convert.FromBase64String(Rest(data)))
                Case DNSRecType.NSEC
                    Dim nextName As DomName
                    ' A relative next name is completed with origin, and every remaining field
                    ' must name a type.
                    If Not data.NextDomName(origin, nextName) Then Return Nothing
                    b.AppendDomName(nextName)
                    Dim types = TypeBitmap.FromText(data)
                    If types Is Nothing Then Return Nothing
                    b.Append(types.ToBytes())
                Case Else 'NSEC3, NSEC3PARAM
                    ' NSEC3 and NSEC3PARAM share the fields hash algorithm, flags, 16-bit
                    ' iterations and salt; any other type that reaches this branch is read the
                    ' same way.
                    b.Append(CByte(Number(data, 255)))
                    b.Append(CByte(Number(data, 255)))
                    b.AppendNum(CUShort(Number(data, UShort.MaxValue)))
                    Dim salt As Byte() = Nothing
                    Dim s = data.NextField()
                    ' "-" stands for an empty salt. A missing field is replaced with "x", so
                    ' TryParseHex receives a non-hex string instead of Nothing.
                    If s <> "-" AndAlso Not DNSUtil.TryParseHex(If(s, "x"), salt) Then Return Nothing
                    ' After "-", salt is still Nothing, so it becomes zero bytes and is written
                    ' with a length of 0.
                    salt = If(salt, New Byte() {})
                    b.Append(CByte(salt.Length))
                    b.Append(salt)
                    If recType = DNSRecType.NSEC3 Then
                        ' The next hashed owner is read from its base32hex text and written with
                        ' its own length byte.
                        Dim hash = FromBase32Hex(data.NextField())
                        If hash Is Nothing Then Return Nothing
                        b.Append(CByte(hash.Length))
                        b.Append(hash)
                        Dim types = TypeBitmap.FromText(data)
                        If types Is Nothing Then Return Nothing
                        b.Append(types.ToBytes())
                    End If
            End Select
        Catch ex As FormatException
            Return Nothing
        End Try
        ' DNSKEY, DS, RRSIG, NSEC and NSEC3 all end by consuming every remaining field, so only
        ' extra fields after an NSEC3PARAM salt can fail here.
        If data.HasMore() Then Return Nothing
        Return RawDataRecord.Create(name, recType, ttl, b.ToBytes(), data.Comment())
    End Function

    ''' <summary>The next field as a number from 0 to max; FormatException otherwise.</summary>
    Private Function Number(ByVal data As RecordTools.LookupResult2, ByVal max As Long) As Long
        Dim v As Long
        ' NumberStyles.None rejects signs, spaces and separators, so negative values and a missing
        ' field both throw, just like a value above max.
        If Not Long.TryParse(data.NextField(), Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, v) OrElse v > max Then Throw New FormatException()
        Return v
    End Function

    ''' <summary>An algorithm by number or mnemonic (DNSSecAlgo).</summary>
    Private Function Algorithm(ByVal data As RecordTools.LookupResult2) As Byte
        Dim a As DNSSecAlgo
        ' A missing field is passed as an empty string instead of Nothing.
        If Not DNSSecAlgo.TryParse(If(data.NextField(), ""), a) Then Throw New FormatException()
        Return a
    End Function

    ''' <summary>A signature time: YYYYMMDDHHmmSS (UTC) or seconds since 1970.</summary>
    Private Function Time(ByVal s As String) As UInteger
        Dim t As Date
        ' A 14-character field is first tried as a UTC date; any other field, or one that is not a
        ' valid date, is read as whole seconds.
        If s IsNot Nothing AndAlso s.Length = 14 AndAlso Date.TryParseExact(s, "yyyyMMddHHmmss", Globalization.CultureInfo.InvariantCulture,
                Globalization.DateTimeStyles.AdjustToUniversal Or Globalization.DateTimeStyles.AssumeUniversal, t) Then
            ' AdjustToUniversal leaves t in UTC, so subtracting the 1970 epoch gives the seconds
            ' directly.
            Return CUInt(t.Subtract(New Date(1970, 1, 1)).TotalSeconds)
        End If
        Dim v As UInteger
        If Not UInteger.TryParse(s, v) Then Throw New FormatException()
        Return v
    End Function

    ''' <summary>The remaining fields joined (Base64 and hex may be split by spaces).</summary>
    Private Function Rest(ByVal data As RecordTools.LookupResult2) As String
        Dim sb As New Text.StringBuilder
        ' The fields are joined with nothing between them, so Base64 or hex that was broken up by
        ' spaces joins back into one string; with no fields left the result is an empty string.
        Do While data.HasMore()
            sb.Append(data.NextField())
        Loop
        Return sb.ToString()
    End Function

    ''' <summary>Base32 with the extended hex alphabet, either case; Nothing when it is not.</summary>
    Friend Function FromBase32Hex(ByVal s As String) As Byte()
        Const alphabet As String = "0123456789abcdefghijklmnopqrstuv"
        If s Is Nothing Then Return Nothing
        Dim b As New BABuilder
        Dim buffer As Integer = 0, bits As Integer = 0
        For Each c In s.ToLowerInvariant()
            Dim v = alphabet.IndexOf(c)
            If v < 0 Then Return Nothing
            ' The buffer is masked to 12 bits, which is enough because at most 12 unread bits are
            ' ever waiting.
            buffer = (buffer << 5 Or v) And &HFFF
            bits += 5
            ' A byte is emitted each time 8 bits are available. Fewer than 8 leftover bits at the
            ' end are padding and are dropped. For example, "vs" gives 1020 after 10 bits,
            ' emitting FF. An empty string gives an empty array, not Nothing.
            If bits >= 8 Then
                bits -= 8
                b.Append(CByte(buffer >> bits And 255))
            End If
        Next
        Return b.ToBytes()
    End Function

    ''' <summary>Hash algorithm, flags, iterations and salt (hex, or "-" when empty) of NSEC3 and NSEC3PARAM data.</summary>
    Friend Function HashParams(ByVal data As IWireWritable) As String
        Dim d = data.ToArray()
        ' Iterations are read as the full 16-bit value, and the salt is written in hex from offset
        ' 5, with Data(4) giving its length.
        Return d(0) & " " & d(1) & " " & d.GetUInt16(2) & " " & If(d(4) = 0, "-", d.ToHex(5, d(4)))
    End Function

End Module

Partial Friend MustInherit Class DnsRecord

    ''' <summary>The RDATA in the canonical form signatures cover (RFC 4034 6.2): names in lower case.</summary>
    Friend Function GetCanonicalRData() As Byte()
        ' For the types listed, the RDATA is rebuilt with its embedded names lowercased. The SOA,
        ' MX-like and SRV cases copy every other field unchanged into a new record and take that
        ' record's data bytes.
        Select Case RecType
            Case DNSRecType.NS, DNSRecType.CNAME, DNSRecType.PTR, DNSRecType.MD, DNSRecType.MF, DNSRecType.MB, DNSRecType.MG, DNSRecType.MR, DNSRecType.DNAME
                Return DirectCast(Me, DomainRecord).Target.ToLower().GetBytes()
            Case DNSRecType.SOA
                With DirectCast(Me, SoaRecord)
                    Return New SoaRecord(Name, TTL, .PrimaryServer.ToLower(), .ResponsiblePerson.ToLower(), .Serial, .Refresh, .Retry, .Expire, .MinimumTTL).GetDataBytes()
                End With
            Case DNSRecType.MX, DNSRecType.AFSDB, DNSRecType.RT
                With DirectCast(Me, NameRecord)
                    Return New NameRecord(Name, RecType, TTL, .Preference, .HostName.ToLower()).GetDataBytes()
                End With
            Case DNSRecType.SRV
                With DirectCast(Me, SrvRecord)
                    Return New SrvRecord(Name, TTL, .Priority, .Weight, .Port, .Target.ToLower()).GetDataBytes()
                End With
            Case Else
                ' Any other type returns its stored data bytes as they are, including any names it
                ' holds.
                Return GetDataBytes()
        End Select
    End Function

End Class
