' Parses, serialises, compares and formats the record data of NSEC3, NSEC3PARAM, DS-style digest,
' DHCID and CAA records by overriding DNSRecord hooks. TryParseMsgData reads the fields from a
' DNSPacketReader positioned at the record data. PackData writes the same field order to a packer,
' and GetDataCanonical writes it to a byte array. DataToMF and DataToListFormat render text. The
' DS-style and DHCID classes keep the raw bytes in the inherited Data array, so their fields are
' views over that one buffer. NSEC3 adds a base32 codec with the alphabet 0-9, a-v for the next
' hashed owner name.
Imports WelviLix.SimpleDNS

Friend Class DNSRec_NSEC3
    Inherits DNSRecord

    Public Sub New()
        Type = DNSRecType.NSEC3
    End Sub

    Friend Data_HashAlgo, Data_Flags As Byte
    Friend Data_Iterations As UInt16
    Friend Data_Salt(), Data_Next() As Byte
    Friend Data_TypeBitMaps As NSECTypeBitMaps

    Friend Overrides Function DataToListFormat(IDNAware As Boolean) As String
        Return Data_TypeBitMaps.ToMFData
    End Function
    Friend Overrides Function DataToMF() As String
        Return Data_HashAlgo.ToString & " " & Data_Flags.ToString & " " & Data_Iterations.ToString & " " &
        If(Data_Salt.Length = 0, "-", Data_Salt.ToHex) & " " & ToBase32(Data_Next) & " " & Data_TypeBitMaps.ToMFData
    End Function

    ''' <summary>
    ''' Base32 alphabet indexed by 5-bit value: 0-9 for 0..9, then a-v for 10..31.
    ''' </summary>
    Private Shared Base32Chars As String = "0123456789abcdefghijklmnopqrstuv"
    ''' <summary>
    ''' Emits one character per 5 bits, most significant first, with no padding; a trailing partial
    ''' group is zero-filled. A 20-byte hash (160 bits) gives 32 characters, and an empty array
    ''' gives an empty string.
    ''' </summary>
    Friend Shared Function ToBase32(buf As Byte()) As String
        Dim sb As New Text.StringBuilder
        Dim v, i, p As Integer
        For bitn = 0 To (buf.Length * 8) - 1 Step 5
            ' i is the byte holding the group's first bit, and p is that bit's offset from the top
            ' of the byte (0..7).
            i = bitn >> 3
            p = bitn And 7
            ' With p<4 the 5 bits fit in one byte: p=0 takes the top 5 bits (>>3), and p=3 takes
            ' the low 5 (>>0).
            If p < 4 Then
                v = (buf(i) >> (3 - p)) And 31
            Else
                ' The group straddles two bytes. At bitn=5 (p=5), the low 3 bits of byte 0 are
                ' shifted up by 2, and the top 2 bits of byte 1 come from >>6. On the last byte no
                ' follow-on byte exists, so the missing bits stay zero.
                v = (buf(i) << (p - 3)) And 31
                i += 1
                If i < buf.Length Then v += buf(i) >> (11 - p) And 31
            End If
            sb.Append(Base32Chars.Chars(v))
        Next
        Return sb.ToString
    End Function
    ''' <summary>
    ''' Inverse of ToBase32 that accepts upper- or lowercase. The output is s.Length*5\8 bytes, so
    ''' leftover bits are dropped: 32 characters give 20 bytes. An empty string gives an empty array
    ''' and True. A single character gives an empty array and then False at the bounds check.
    ''' </summary>
    Friend Shared Function TryParseBase32(s As String, ByRef rv As Byte()) As Boolean
        ReDim rv(s.Length * 5 \ 8 - 1)
        Dim v, i, p, j As Integer
        Dim bitn = 0
        For n = 0 To s.Length - 1
            i = bitn >> 3
            p = bitn And 7
            j = AscW(s(n))
            Select Case j
                ' Maps '0'-'9' to 0..9 and 'a'-'v' or 'A'-'V' to 10..31; any other character fails
                ' the whole parse, leaving rv partly filled.
                Case 48 To 57 : v = j - 48
                Case 97 To 118 : v = j - 97 + 10
                Case 65 To 86 : v = j - 65 + 10
                Case Else : Return False
            End Select
            If p < 4 Then
                If i >= rv.Length Then Return False
                ' Bits are ORed in, which relies on rv starting zeroed from the ReDim.
                rv(i) = rv(i) Or (v << (3 - p))
            Else
                rv(i) = rv(i) Or (v >> (p - 3))
                i += 1
                ' The value's low bits spill into the next byte when it exists; the And 255 keeps
                ' the shifted value within a byte.
                If i < rv.Length Then rv(i) = rv(i) Or ((v << (11 - p)) And 255)
            End If
            bitn += 5
        Next
        Return True
    End Function

    ''' <summary>
    ''' The wire order is hash algorithm, flags, 16-bit iterations, salt length and salt, hash
    ''' length and next hash, then the type bitmaps taking what remains.
    ''' </summary>
    Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
        ' Five bytes are required: the two single-byte fields, two iteration bytes, and the salt
        ' length.
        If rdr.Remaining < 5 Then Return False
        Data_HashAlgo = rdr.ReadByte
        Data_Flags = rdr.ReadByte
        Data_Iterations = rdr.ReadUInt16
        Dim l = rdr.ReadByte
        ' The extra 1 makes sure the next-hash length byte still follows the salt.
        If rdr.Remaining < l + 1 Then Return False
        Data_Salt = rdr.ReadBytes(l)
        l = rdr.ReadByte
        If rdr.Remaining < l Then Return False
        Data_Next = rdr.ReadBytes(l)
        Return NSECTypeBitMaps.TryParseMsgData(rdr, Data_TypeBitMaps)
    End Function

    ''' <summary>
    ''' The 6 fixed bytes are algorithm, flags, two iteration bytes and the two length bytes. This
    ''' must match what PackData and GetDataCanonical write.
    ''' </summary>
    Friend Overrides Function DataLength() As Integer
        Return 6 + Data_Salt.Length + Data_Next.Length + Data_TypeBitMaps.Data.Length
    End Function
    Friend Overrides Function PackData(packer As IDNSDataPacker) As Boolean
        If Not packer.AppendByte(Data_HashAlgo) Then Return False
        If Not packer.AppendByte(Data_Flags) Then Return False
        If Not packer.AppendUInt16(Data_Iterations) Then Return False
        If Not packer.AppendByte(CByte(Data_Salt.Length)) Then Return False
        If Not packer.AppendBytes(Data_Salt) Then Return False
        If Not packer.AppendByte(CByte(Data_Next.Length)) Then Return False
        If Not packer.AppendBytes(Data_Next) Then Return False
        Return packer.AppendBytes(Data_TypeBitMaps.Data)
    End Function

    Protected Overrides Function DataEquals(other As DNSRecord) As Boolean
        ' The direct cast means other must be an NSEC3 record, otherwise an InvalidCastException
        ' is thrown.
        Dim o = CType(other, DNSRec_NSEC3)
        If Data_HashAlgo <> o.Data_HashAlgo Then Return False
        If Data_Flags <> o.Data_Flags Then Return False
        If Data_Iterations <> o.Data_Iterations Then Return False
        If Not Data_Salt.DataEquals(o.Data_Salt) Then Return False
        If Not Data_Next.DataEquals(o.Data_Next) Then Return False
        Return Data_TypeBitMaps.Data.DataEquals(o.Data_TypeBitMaps.Data)
    End Function

    ''' <summary>
    ''' Same byte layout as PackData, built into one array: salt length at index 4, salt from 5,
    ''' then the hash length, hash and bitmaps at running offsets.
    ''' </summary>
    Friend Overrides Function GetDataCanonical() As Byte()
        Dim rv(6 + Data_Salt.Length + Data_Next.Length + Data_TypeBitMaps.Data.Length - 1) As Byte
        rv(0) = Data_HashAlgo
        rv(1) = Data_Flags
        rv.SetInt(2, Data_Iterations)
        rv(4) = CByte(Data_Salt.Length)
        Data_Salt.CopyTo(rv, 5)
        Dim offs = 5 + Data_Salt.Length
        rv(offs) = CByte(Data_Next.Length)
        offs += 1
        Data_Next.CopyTo(rv, offs)
        offs += Data_Next.Length
        Data_TypeBitMaps.Data.CopyTo(rv, offs)
        Return rv
    End Function

End Class

Friend Class DNSRec_NSEC3PARAM
    Inherits DNSRecord

    Public Sub New()
        Type = DNSRecType.NSEC3PARAM
    End Sub

    Friend Data_HashAlgo, Data_Flags As Byte
    Friend Data_Iterations As UInt16
    Friend Data_Salt() As Byte

    ''' <summary>
    ''' The list view shows the same four fields as the master-file form, and an empty salt is
    ''' written as "-".
    ''' </summary>
    Friend Overrides Function DataToListFormat(IDNAware As Boolean) As String
        Return Data_HashAlgo.ToString & " " & Data_Flags.ToString & " " & Data_Iterations &
        " " & If(Data_Salt.Length = 0, "-", Data_Salt.ToHex)
    End Function
    Friend Overrides Function DataToMF() As String
        Return Data_HashAlgo.ToString & " " & Data_Flags.ToString & " " & Data_Iterations.ToString & " " &
        If(Data_Salt.Length = 0, "-", Data_Salt.ToHex)
    End Function

    Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
        ' Five bytes cover algorithm, flags, iterations and the salt-length byte; the salt then
        ' must fit in what is left.
        If rdr.Remaining < 5 Then Return False
        Data_HashAlgo = rdr.ReadByte
        Data_Flags = rdr.ReadByte
        Data_Iterations = rdr.ReadUInt16
        Dim l = rdr.ReadByte
        If rdr.Remaining < l Then Return False
        Data_Salt = rdr.ReadBytes(l)
        Return True
    End Function

    Friend Overrides Function DataLength() As Integer
        Return 5 + Data_Salt.Length
    End Function
    Friend Overrides Function PackData(packer As IDNSDataPacker) As Boolean
        If Not packer.AppendByte(Data_HashAlgo) Then Return False
        If Not packer.AppendByte(Data_Flags) Then Return False
        If Not packer.AppendUInt16(Data_Iterations) Then Return False
        If Not packer.AppendByte(CByte(Data_Salt.Length)) Then Return False
        Return packer.AppendBytes(Data_Salt)
    End Function

    Protected Overrides Function DataEquals(other As DNSRecord) As Boolean
        Dim o = CType(other, DNSRec_NSEC3PARAM)
        If Data_HashAlgo <> o.Data_HashAlgo Then Return False
        If Data_Flags <> o.Data_Flags Then Return False
        If Data_Iterations <> o.Data_Iterations Then Return False
        Return Data_Salt.DataEquals(o.Data_Salt)
    End Function

    Friend Overrides Function GetDataCanonical() As Byte()
        Dim rv(5 + Data_Salt.Length - 1) As Byte
        rv(0) = Data_HashAlgo
        rv(1) = Data_Flags
        rv.SetInt(2, Data_Iterations)
        rv(4) = CByte(Data_Salt.Length)
        Data_Salt.CopyTo(rv, 5)
        Return rv
    End Function
End Class

''' <summary>
''' Shared by record types with the key tag, algorithm, digest type, digest layout; tp picks the
''' type. Data holds the key tag at bytes 0-1, the algorithm at 2, the digest type at 3 and the
''' digest from 4.
''' </summary>
Friend Class DNSRec_like_DS
    Inherits DNSRec_BinData

    Sub New(tp As DNSRecType)
        MyBase.New(tp)
        ' Starts with the 4 header bytes and an empty digest, so the header properties can be set
        ' before Data_Digest.
        ReDim Me.Data(3)
    End Sub

    Friend Property Data_KeyTag() As UShort
        Get
            Return Me.Data.GetUInt16(0)
        End Get
        Set(ByVal Value As UShort)
            Me.Data.SetInt(0, Value)
        End Set
    End Property

    Friend Property Data_Algorithm() As DnsSec.Algo
        Get
            Return CType(Me.Data(2), DnsSec.Algo)
        End Get
        Set(ByVal Value As DnsSec.Algo)
            Me.Data(2) = CByte(Value)
        End Set
    End Property

    Friend Property Data_DigestType() As DnsSec.DsDigest
        Get
            Return CType(Me.Data(3), DnsSec.DsDigest)
        End Get
        Set(ByVal Value As DnsSec.DsDigest)
            Me.Data(3) = CByte(Value)
        End Set
    End Property

    Friend Property Data_Digest() As Byte()
        Get
            ' Returns a fresh copy of bytes 4 onward, so changing the result does not change Data.
            Dim rv(Me.Data.Length - 5) As Byte
            Array.Copy(Me.Data, 4, rv, 0, Me.Data.Length - 4)
            Return rv
        End Get
        Set(ByVal Value As Byte())
            ' Preserve keeps the 4 header bytes while the array is resized to exactly 4 plus the
            ' new digest length.
            ReDim Preserve Me.Data(Value.Length + 3)
            Value.CopyTo(Me.Data, 4)
        End Set
    End Property

    Friend Overrides Function DataToListFormat(IDNAware As Boolean) As String
        Return Data_Algorithm.ToDisplay() & " (" & CByte(Data_Algorithm).ToString & ") / " & Data_DigestType.ToDisplay()
    End Function
    Friend Overrides Function DataToMF() As String
        ' The digest is hex-encoded straight from offset 4 of Data, without going through the
        ' Data_Digest copy.
        Return Data_KeyTag.ToString & " " & CByte(Data_Algorithm).ToString & " " & CByte(Data_DigestType).ToString & " " & Data.ToHex(4, Data.Length - 4)
    End Function

    Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
        ' Needs the 4 header bytes plus at least one digest byte, then takes all remaining bytes
        ' as the new Data.
        If rdr.Remaining < 5 Then Return False
        Me.Data = rdr.ReadBytes(rdr.Remaining)
        Return True
    End Function

End Class

Friend Class DNSRec_DHCID
    Inherits DNSRec_BinData

    Public Sub New()
        MyBase.New(DNSRecType.DHCID)
    End Sub

    ''' <summary>
    ''' Both the list form and the master-file form are the Base64 of the raw data.
    ''' </summary>
    Friend Overrides Function DataToListFormat(IDNAware As Boolean) As String
        Return Convert.ToBase64String(Data)
    End Function
    Friend Overrides Function DataToMF() As String
        Return Convert.ToBase64String(Data)
    End Function


    Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
        If rdr.Remaining < 0 Then Return False
        ' All remaining record bytes become the data, and zero bytes are accepted.
        Me.Data = rdr.ReadBytes(rdr.Remaining)
        Return True
    End Function

End Class

Friend Class DNSRec_CAA
    Inherits DNSRecord

    Public Sub New()
        Type = DNSRecType.CAA
    End Sub

    ''' <summary>
    ''' Flags byte written first on the wire.
    ''' </summary>
    Friend Flags As Byte
    ''' <summary>
    ''' Property tag kept lowercase by the parser. DataLength counts its characters as bytes, which
    ''' matches the ASCII encoding only because parsing admits just a-z and 0-9.
    ''' </summary>
    Friend Tag As String
    ''' <summary>
    ''' Value occupies the rest of the record data with no length prefix of its own.
    ''' </summary>
    Friend Value As DNSCharStr

    Protected Overrides Function DataEquals(other As DNSRecord) As Boolean
        Dim o = CType(other, DNSRec_CAA)
        If Flags <> o.Flags Then Return False
        If Tag <> o.Tag Then Return False
        Return Value = o.Value
    End Function

    Friend Overrides Function DataLength() As Integer
        Return 2 + Me.Tag.Length + Me.Value.Length
    End Function
    Friend Overrides Function DataToListFormat(IDNAware As Boolean) As String
        Return DataToMF()
    End Function
    Friend Overrides Function DataToMF() As String
        Return Me.Flags & " " & Tag & " " & Me.Value.ToMFString
    End Function


    ''' <summary>
    ''' Layout is flags, tag length, tag bytes, then the value bytes up to the end. PackData sends
    ''' this same array, so the wire and canonical forms are identical.
    ''' </summary>
    Friend Overrides Function GetDataCanonical() As Byte()
        Dim b(DataLength() - 1) As Byte
        b(0) = Flags
        Dim l = Text.Encoding.ASCII.GetBytes(Tag)
        b(1) = CByte(l.Length)
        Array.Copy(l, 0, b, 2, l.Length)
        Dim v = Me.Value.GetBytes
        Array.Copy(v, 0, b, 2 + l.Length, v.Length)
        Return b
    End Function
    Friend Overrides Function PackData(packer As IDNSDataPacker) As Boolean
        Return packer.AppendBytes(GetDataCanonical)
    End Function

    Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
        If rdr.Remaining < 2 Then Return False
        Flags = rdr.ReadByte
        Dim taglen = rdr.ReadByte
        ' A tag must be 1 byte or longer and fit in the remaining data; a zero length or an
        ' overrun rejects the record.
        If taglen < 1 OrElse taglen > rdr.Remaining Then Return False
        ' Lowercasing happens before the character check, so "Issue" is accepted and stored as
        ' "issue".
        Tag = Text.Encoding.ASCII.GetString(rdr.ReadBytes(taglen)).ToLower
        For n = 0 To Tag.Length - 1
            If (Tag.Chars(n) < "a"c OrElse Tag.Chars(n) > "z"c) AndAlso (Tag.Chars(n) < "0"c OrElse Tag.Chars(n) > "9"c) Then Return False
        Next
        ' Everything after the tag is taken as the value, including an empty remainder.
        Me.Value = DNSCharStr.FromBytes(rdr.ReadBytes(rdr.Remaining))
        Return True
    End Function
End Class
