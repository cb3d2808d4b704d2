Namespace DnsRecords
''' <summary>DNSKEY record: flags, protocol, algorithm, public key.</summary>
Friend NotInheritable Class DnskeyRecord
    Inherits DnsRecord

    ''' <summary>
    ''' Starts with flags 256 (bytes 1 and 0 in big-endian order, so the SEP bit is clear), protocol
    ''' 3, algorithm 8 and no key bytes. Every method below expects at least these four bytes.
    ''' </summary>
    Friend Sub New()
        MyBase.New(DNSRecType.DNSKEY)
        _bytes = New Byte() {1, 0, 3, 8}
    End Sub

    ''' <summary>The SEP bit (bit 15) of the flags.</summary>
    Friend Function IsSecureEntryPoint() As Boolean
        ' The flags are big-endian, so bit 15 in the RFC's numbering is the lowest bit of the
        ' second byte. Flags 257 (bytes 1, 1) gives True, and the default 256 (bytes 1, 0) gives
        ' False.
        Return (_bytes(1) And 1) = 1
    End Function

    Friend Overrides Function ToString2(ByVal idnAware As Boolean) As String
        ' The key is the Base64 of everything after the four fixed bytes, so the default record
        ' shows an empty key. The key tag is computed over the whole data, flags included.
        Return _bytes.GetUInt16(0) & " " & _bytes(2) & " " & _bytes(3) & " " & Convert.ToBase64String(_bytes, 4, _bytes.Length - 4) & " ; key tag " & DnsSec.CalcKeyTag(_bytes)
    End Function
End Class

''' <summary>RRSIG record; the data is built from the fields.</summary>
Friend NotInheritable Class RrsigRecord
    Inherits DnsRecord

    ''' <summary>
    ''' The fields hold the record. RawData is rebuilt from them on each read, so code that edits an
    ''' RRSIG sets these fields rather than the bytes.
    ''' </summary>
    Friend TypeCovered As DNSRecType
    Friend Algorithm As Byte
    Friend Labels As Byte
    Friend OriginalTtl As Integer
    Friend Expiration As Date
    Friend Inception As Date
    Friend KeyTag As UShort
    Friend SignerName As DomName = DomName.Root
    Friend Signature As Byte() = New Byte() {}

    ''' <summary>
    ''' Expiration and inception go on the wire as unsigned 32-bit counts of seconds from this UTC
    ''' instant.
    ''' </summary>
    Private Shared ReadOnly Epoch As New Date(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)

    Friend Sub New()
        MyBase.New(DNSRecType.RRSIG)
    End Sub

    ''' <summary>The data up to the signature: what the signature covers ahead of the record set.</summary>
    Friend ReadOnly Property HeaderBytes As Byte()
        Get
            ' Lays out type covered (offset 0), algorithm (2), labels (3), original TTL (4),
            ' expiration (8), inception (12), key tag (16) and signer name (18). These are the
            ' same offsets that the RawData setter reads.
            Dim w As New RecordWriter
            w.AppendNum(CUShort(TypeCovered))
            w.Append(Algorithm)
            w.Append(Labels)
            w.AppendNum(OriginalTtl)
            Dim t(7) As Byte
            ' For example, an expiration of 1970-01-02 00:00 UTC gives 86400. A date before the
            ' epoch, or past the 32-bit range, makes CUInt throw an OverflowException.
            t.SetInt(0, CUInt((Expiration - Epoch).TotalSeconds))
            t.SetInt(4, CUInt((Inception - Epoch).TotalSeconds))
            w.Append(t)
            w.AppendNum(KeyTag)
            ' The signer name is always written in lower case, both in RawData and in the bytes a
            ' signature covers, whatever case SignerName holds.
            w.AppendDomName(SignerName.ToLower())
            Return w.ToBytes()
        End Get
    End Property

    Friend Overrides Property RawData As Byte()
        Get
            ' The data is the header followed by the raw signature bytes. Reading RawData after
            ' setting it gives a re-encoded form with a lower-case signer name, not necessarily
            ' the bytes that were set.
            Return HeaderBytes.Concat(Signature)
        End Get
        Set(ByVal value As Byte())
            TypeCovered = CType(value.GetUInt16(0), DNSRecType)
            Algorithm = value(2)
            Labels = value(3)
            OriginalTtl = value.GetInt32(4)
            Expiration = Epoch.AddSeconds(value.GetUInt32(8))
            Inception = Epoch.AddSeconds(value.GetUInt32(12))
            KeyTag = value.GetUInt16(16)
            Dim p As Integer = 18
            ' FromBytes moves p past the name, so the signature is everything after the name. Data
            ' shorter than 18 bytes fails on the indexing above.
            SignerName = DomName.FromBytes(value, p)
            Signature = value.SubBuf(p)
        End Set
    End Property

    Friend Overrides Function ToString2(ByVal idnAware As Boolean) As String
        ' Times use the 14-digit yyyyMMddHHmmss presentation form, taken from the UTC dates that
        ' the setter produced.
        Return ModuleDNSRecTypes.Name(TypeCovered) & " " & Algorithm & " " & Labels & " " & OriginalTtl & " " & Expiration.ToString("yyyyMMddHHmmss") & " " & Inception.ToString("yyyyMMddHHmmss") & " " & KeyTag & " " & SignerName.ToString(idnAware) & " " & Convert.ToBase64String(Signature)
    End Function
End Class

''' <summary>NSEC record: next owner name and type bitmap.</summary>
Friend NotInheritable Class NsecRecord
    Inherits DnsRecord

    Friend NextName As DomName = DomName.Root
    Friend Types As Byte() = New Byte() {}

    Friend Sub New()
        MyBase.New(DNSRecType.NSEC)
    End Sub

    Friend Overrides Property RawData As Byte()
        Get
            ' The wire form is the next owner name followed by the bitmap exactly as built by
            ' TypeBitmap.Combine.
            Return NextName.GetBytes().Concat(Types)
        End Get
        Set(ByVal value As Byte())
            Dim p As Integer = 0
            NextName = DomName.FromBytes(value, p)
            ' After the name, FromBytes leaves p on the first bitmap byte. Everything from there
            ' to the end is taken as the bitmap.
            Types = value.SubBuf(p)
        End Set
    End Property

    Friend Overrides Function ToString2(ByVal idnAware As Boolean) As String
        Return NextName.ToString(idnAware) & " " & TypeBitmap.ToText(Types)
    End Function
End Class

''' <summary>NSEC3 record; the owner is the base32hex hash under the zone.</summary>
Friend NotInheritable Class Nsec3Record
    Inherits DnsRecord

    ''' <summary>
    ''' Iterations is a Byte although the wire field is 16 bits wide. The setter clamps it, and the
    ''' getter writes it back as a 16-bit number.
    ''' </summary>
    Friend HashAlgorithm As Byte = 1
    Friend Flags As Byte
    Friend Iterations As Byte
    Friend Salt As Byte() = New Byte() {}
    Friend NextHash As Byte() = New Byte() {}
    Friend Types As Byte() = New Byte() {}

    Friend Sub New()
        MyBase.New(DNSRecType.NSEC3)
    End Sub

    ''' <summary>
    ''' Reads the bytes as one bit stream, 5 bits per digit, in lower case and without padding. For
    ''' example, {&amp;HFF} gives 11111 ('v') and then 111 padded to 11100 (28, 's'), so "vs". A
    ''' 20-byte hash is 160 bits, which gives exactly 32 digits and no padded tail.
    ''' </summary>
    Friend Shared Function ToBase32Hex(ByVal hash As Byte()) As String
        Const digits As String = "0123456789abcdefghijklmnopqrstuv"
        Dim sb As New Text.StringBuilder
        Dim acc As Integer = 0, bits As Integer = 0
        For Each b In hash
            ' acc is never masked. The shift drops high bits without an overflow check, and only
            ' the low 12 bits at most are ever read.
            acc = (acc << 8) Or b
            bits += 8
            While bits >= 5
                sb.Append(digits((acc >> (bits - 5)) And 31))
                bits -= 5
            End While
        Next
        If bits > 0 Then sb.Append(digits((acc << (5 - bits)) And 31))
        Return sb.ToString()
    End Function

    Friend Overrides Property RawData As Byte()
        Get
            ' Wire order is: algorithm, flags, 16-bit iterations, salt length, salt, hash length,
            ' hash, type bitmap. A salt or hash longer than 255 bytes makes CByte throw an
            ' OverflowException.
            Dim w As New RecordWriter
            w.Append(HashAlgorithm)
            w.Append(Flags)
            w.AppendNum(CUShort(Iterations))
            w.Append(CByte(Salt.Length))
            w.Append(Salt)
            w.Append(CByte(NextHash.Length))
            w.Append(NextHash)
            w.Append(Types)
            Return w.ToBytes()
        End Get
        Set(ByVal value As Byte())
            HashAlgorithm = value(0)
            Flags = value(1)
            ' An iteration count above 255 is clamped, so 300 reads as 255 and is written back as
            ' 255.
            Iterations = CByte(Math.Min(value.GetUInt16(2), 255))
            ' The salt starts at offset 5, with its length in byte 4. With a 4-byte salt, the salt
            ' is bytes 5 to 8, p becomes 9 (the hash length), and the hash starts at 10.
            Salt = value.SubBuf(5, value(4))
            Dim p As Integer = 5 + value(4)
            NextHash = value.SubBuf(p + 1, value(p))
            Types = value.SubBuf(p + 1 + value(p))
        End Set
    End Property

    Friend Overrides Function ToString2(ByVal idnAware As Boolean) As String
        ' An empty salt is shown as "-", and the next hash is shown in base32hex.
        Return HashAlgorithm & " " & Flags & " " & Iterations & " " & If(Salt.Length = 0, "-", Salt.ToHexL()) & " " & ToBase32Hex(NextHash) & " " & TypeBitmap.ToText(Types)
    End Function
End Class

''' <summary>NSEC3PARAM record.</summary>
Friend NotInheritable Class Nsec3ParamRecord
    Inherits DnsRecord

    Friend HashAlgorithm As Byte = 1
    Friend Flags As Byte
    Friend Iterations As Byte
    Friend Salt As Byte() = New Byte() {}

    Friend Sub New()
        MyBase.New(DNSRecType.NSEC3PARAM)
    End Sub

    Friend Overrides Property RawData As Byte()
        Get
            ' This is the same five-byte head as NSEC3: the iteration count goes out as a high
            ' byte of 0 and a low byte of Iterations, followed by the salt without a hash or
            ' bitmap.
            Return New Byte() {HashAlgorithm, Flags, 0, Iterations, CByte(Salt.Length)}.Concat(Salt)
        End Get
        Set(ByVal value As Byte())
            HashAlgorithm = value(0)
            Flags = value(1)
            ' As in NSEC3, counts above 255 are clamped to 255.
            Iterations = CByte(Math.Min(value.GetUInt16(2), 255))
            Salt = value.SubBuf(5, value(4))
        End Set
    End Property

    Friend Overrides Function ToString2(ByVal idnAware As Boolean) As String
        Return HashAlgorithm & " " & Flags & " " & Iterations & " " & If(Salt.Length = 0, "-", Salt.ToHexL())
    End Function
End Class

''' <summary>The type bitmap of NSEC and NSEC3 records (RFC 4034 section 4.1.2).</summary>
Friend Module TypeBitmap

    ''' <summary>Items are record types, collections of record types, or Nothing.</summary>
    Friend Function Combine(ByVal items As Object()) As Byte()
        ' The SortedSet drops duplicate types and yields them in ascending order, so blocks and
        ' bits come out in rising order. No items, or only Nothing, gives an empty bitmap.
        Dim types As New SortedSet(Of Integer)
        For Each itm In items
            If TypeOf itm Is DNSRecType Then
                types.Add(CInt(CType(itm, DNSRecType)))
            ElseIf itm IsNot Nothing Then
                ' Any item that is neither a DNSRecType nor Nothing must be an enumerable of
                ' DNSRecType, or the cast throws.
                For Each t As DNSRecType In CType(itm, IEnumerable)
                    types.Add(CInt(t))
                Next
            End If
        Next
        Dim w As New RecordWriter
        ' A type's window is its high byte. Types 1 to 255 fall in window 0, and 256 to 511 fall
        ' in window 1.
        For Each win In types.Select(Function(t) t >> 8).Distinct()
            Dim bits(31) As Byte, used As Integer = 0
            For Each t In types.Where(Function(x) x >> 8 = win)
                ' Type t sets bit 128 >> (t And 7) in byte (t And 255) >> 3. For A (1), MX (15)
                ' and RRSIG (46), that means byte 0 gets &H40, byte 1 gets &H01 and byte 5 gets
                ' &H02.
                bits((t And 255) >> 3) = CByte(bits((t And 255) >> 3) Or (128 >> (t And 7)))
                ' The types arrive in ascending order, so the last one decides the length. In the
                ' example above, used is 6, and the block is 00 06 40 01 00 00 00 02.
                used = ((t And 255) >> 3) + 1
            Next
            w.Append(CByte(win))
            w.Append(CByte(used))
            ' Only the bytes up to the last set bit are written, so each block is 1 to 32 bytes
            ' long.
            w.Append(bits, 0, used)
        Next
        Return w.ToBytes()
    End Function

    Friend Function ToText(ByVal bitmap As Byte()) As String
        Dim names As New List(Of String)
        Dim p As Integer = 0
        ' Each block needs a window byte and a length byte. A single trailing byte is ignored, and
        ' a length byte that runs past the data makes the indexing throw.
        While p + 2 <= bitmap.Length
            For i = 0 To bitmap(p + 1) * 8 - 1
                ' Bit i of block p stands for type window × 256 + i. Reading the block 00 06 40 01
                ' 00 00 00 02 gives the names of types 1, 15 and 46.
                If (bitmap(p + 2 + (i >> 3)) And (128 >> (i And 7))) <> 0 Then names.Add(ModuleDNSRecTypes.Name(CType(bitmap(p) * 256 + i, DNSRecType)))
            Next
            p += 2 + bitmap(p + 1)
        End While
        Return String.Join(" ", names)
    End Function
End Module
End Namespace
