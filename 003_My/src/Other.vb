' Parses and formats the record data of several DNS resource record types, each class reading its
' bytes from a DNSPacketReader in TryParseMsgData. LOC and DNSKEY keep all fields in one byte
' buffer and expose them as properties that read fixed offsets, so their getters expect a buffer
' of the right size. SIG, NXT and PX read embedded domain names through the reader and flatten
' them into one byte array after any fixed bytes. RRSIG and NSEC keep names and trailing bytes in
' separate fields, and their length, packing, equality and canonical-byte methods all rebuild the
' same order: fixed bytes, then name, then the rest.
Imports WelviLix.SimpleDNS
Imports System
Imports System.Globalization
Imports System.Text

''' <summary>
''' Location record: with version byte zero, Data is 16 bytes holding the version, three
''' size/precision bytes, then latitude, longitude and altitude as unsigned 32-bit values at offsets
''' 4, 8 and 12.
''' </summary>
Friend Class DNSRec_LOC
    Inherits DNSRec_BinData
    Friend Sub New()
        MyBase.New(DNSRecType.LOC)
    End Sub
    ''' <summary>
    ''' The list view reuses the master-file text, so it shows the same hex form for nonzero
    ''' versions.
    ''' </summary>
    Friend Overrides Function DataToListFormat(ByVal IDNAware As Boolean) As String
        Dim sb As New StringBuilder
        DataToMF2(sb)
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Only version zero is decoded; TryParseMsgData and DataToMF2 both treat any other version as
    ''' opaque bytes.
    ''' </summary>
    Public ReadOnly Property Data_Version() As Byte
        Get
            Return Data(0)
        End Get
    End Property
    ''' <summary>
    ''' Stored unsigned with an offset of 2147483648, in the thousandths of an arc second that
    ''' TryParseDegree and MFDegree use; a stored 2147483648 reads as 0, and 2147483648 + 3600000
    ''' reads as 3600000, one degree north.
    ''' </summary>
    Public Property Data_Latitude() As Integer
        Get
            Return CInt(CLng(Data.GetUInt32(4)) - 2147483648L)
        End Get
        Set(ByVal value As Integer)
            ' ReDim without Preserve replaces the whole buffer, so setting one field on a short
            ' buffer zeroes every other field, including the version.
            If Data Is Nothing OrElse Data.Length < 16 Then ReDim Data(15)
            Data.SetInt(4, CUInt(2147483648L + value))
        End Set
    End Property
    Public Property Data_Longitude() As Integer
        Get
            Return CInt(CLng(Data.GetUInt32(8)) - 2147483648L)
        End Get
        Set(ByVal value As Integer)
            If Data Is Nothing OrElse Data.Length < 16 Then ReDim Data(15)
            Data.SetInt(8, CUInt(2147483648L + value))
        End Set
    End Property
    ''' <summary>
    ''' Centimetres above an offset of 10000000: a stored 10000000 reads as 0, and a stored 9999500
    ''' reads as -500, shown as -5.00m.
    ''' </summary>
    Public Property Data_Altitude() As Long
        Get
            Return CLng(Data.GetUInt32(12)) - 10000000
        End Get
        Set(ByVal value As Long)
            If Data Is Nothing OrElse Data.Length < 16 Then ReDim Data(15)
            Data.SetInt(12, CUInt(value + 10000000))
        End Set
    End Property
    ''' <summary>
    ''' High nibble is a mantissa and low nibble a power of ten, in centimetres; &amp;H12 gives 1 *
    ''' 10^2 = 100, shown as 1.00m.
    ''' </summary>
    Public Property Data_Size() As Long
        Get
            Return CLng((Data(1) >> 4) * (10 ^ (Data(1) And &HF)))
        End Get
        Set(ByVal value As Long)
            If Data Is Nothing OrElse Data.Length < 16 Then ReDim Data(15)
            Data(1) = ByteSize(value)
        End Set
    End Property
    Public Property Data_HorPrec() As Long
        Get
            Return CLng((Data(2) >> 4) * (10 ^ (Data(2) And &HF)))
        End Get
        Set(ByVal value As Long)
            If Data Is Nothing OrElse Data.Length < 16 Then ReDim Data(15)
            Data(2) = ByteSize(value)
        End Set
    End Property
    Public Property Data_VerPrec() As Long
        Get
            Return CLng((Data(3) >> 4) * (10 ^ (Data(3) And &HF)))
        End Get
        Set(ByVal value As Long)
            If Data Is Nothing OrElse Data.Length < 16 Then ReDim Data(15)
            Data(3) = ByteSize(value)
        End Set
    End Property

    ''' <summary>
    ''' Accepts "deg [min [sec]] hemisphere" and returns thousandths of an arc second, negative for
    ''' S or W; "52 22 23.5 N" gives 23500 + 22*60000 + 52*3600000 = 188543500.
    ''' </summary>
    Private Shared Function TryParseDegree(ByVal s As String, ByVal Latitude As Boolean, ByRef ToVal As Integer) As Boolean
        Dim deg, min As Integer, sec As Double
        Dim valid As String, max As Integer

        min = 0 : sec = 0
        If Latitude Then
            valid = "NS"
            max = 90
        Else
            valid = "EW"
            max = 180
        End If
        s = s.Trim
        Dim p As String = GetStrPart(s)
        If Not Integer.TryParse(p, deg) Then Return False
        If deg < 0 Or deg > max Then Return False

        p = GetStrPart(s)
        If p.Length = 0 Then Return False
        ' A one-character token that is a hemisphere letter ends the numeric part early; any other
        ' token must parse as minutes.
        If p.Length <> 1 OrElse valid.IndexOf(p) < 0 Then
            If Not Integer.TryParse(p, min) Then Return False
            If min < 0 Or min > 59 Then Return False
            p = GetStrPart(s)
            If p.Length = 0 Then Return False
            If p.Length <> 1 OrElse valid.IndexOf(p) < 0 Then
                ' Seconds are read with the invariant culture, so the decimal separator is always
                ' a point.
                If Not Double.TryParse(p, NumberStyles.Float, NumberFormatInfo.InvariantInfo, sec) Then Return False
                If sec < 0 Or sec > 59.999 Then Return False
                p = GetStrPart(s)
                ' A hemisphere token is still required after the seconds.
                If p.Length = 0 Then Return False
            End If
        End If

        Select Case p
            Case valid.Chars(0)
                ToVal = CInt(sec * 1000) + (min * 60 * 1000) + (deg * 3600 * 1000)
                Return True
            Case valid.Chars(1)
                ToVal = -(CInt(sec * 1000) + (min * 60 * 1000) + (deg * 3600 * 1000))
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Returns the text up to the first space and leaves the trimmed rest in s; "52  22 N" returns
    ''' "52" and leaves "22 N", and an empty s returns an empty string.
    ''' </summary>
    Private Shared Function GetStrPart(ByRef s As String) As String
        Dim p As Integer
        Dim ret As String
        p = s.IndexOf(" "c)
        If p < 0 Then p = s.Length
        ret = s.Substring(0, p)
        s = s.Substring(p).Trim
        Return ret
    End Function

    Friend Overrides Function DataToMF() As String
        Dim sb As New StringBuilder
        DataToMF2(sb)
        Return sb.ToString
    End Function
    ''' <summary>
    ''' Nonzero versions use the generic "\# length hex" form. Otherwise the trailing size and
    ''' precision fields are written only as far as the last one that differs from 100, 1000000 and
    ''' 1000; a vertical precision of 2000 forces all three out.
    ''' </summary>
    Private Sub DataToMF2(ByVal ToSB As StringBuilder)
        If Data(0) > 0 Then
            ToSB.Append("\# ")
            ToSB.Append(Data.Length)
            ToSB.Append(" ")
            ToSB.Append(Data.ToHex)
        Else
            ToSB.Append(MFDegree(Data_Latitude, True))
            ToSB.Append(" ")
            ToSB.Append(MFDegree(Data_Longitude, False))
            ToSB.Append(" ")
            ' The format gives at least one integer digit, two decimals and a literal m, with a
            ' point as separator; 12345 cm becomes "123.45m".
            ToSB.Append((Data_Altitude / 100).ToString("##############0.00'm'", System.Globalization.CultureInfo.InvariantCulture))
            If Data_Size <> 100 OrElse Data_HorPrec <> 1000000 OrElse Data_VerPrec <> 1000 Then
                ToSB.Append(" ")
                ToSB.Append((Data_Size / 100).ToString("##############0.00'm'", System.Globalization.CultureInfo.InvariantCulture))
                If Data_HorPrec <> 1000000 OrElse Data_VerPrec <> 1000 Then
                    ToSB.Append(" ")
                    ToSB.Append((Data_HorPrec / 100).ToString("##############0.00'm'", System.Globalization.CultureInfo.InvariantCulture))
                    If Data_VerPrec <> 1000 Then
                        ToSB.Append(" ")
                        ToSB.Append((Data_VerPrec / 100).ToString("##############0.00'm'", System.Globalization.CultureInfo.InvariantCulture))
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Splits the absolute value into degrees (m), minutes (d) and seconds, and drops minutes and
    ''' seconds when the remainder is zero; 188543500 gives 52, then 22, then 23.500, so "52 22
    ''' 23.500 N".
    ''' </summary>
    Friend Shared Function MFDegree(ByVal Degree As Integer, ByVal Latitude As Boolean) As String
        Dim sb As New StringBuilder
        Dim d As Integer
        Dim l As Integer = Degree
        If l < 0 Then l = -l
        Dim m As Integer = l \ (3600 * 1000)
        Dim c As String
        If Latitude Then c = "NS" Else c = "EW"
        sb.Append(m)
        sb.Append(" ")
        l -= (m * 3600 * 1000)
        If l <> 0 Then
            d = l \ (60 * 1000)
            ' Pads minutes to two digits and appends the separating space itself.
            sb.Append(d.ToString("00 ", System.Globalization.CultureInfo.InvariantCulture))
            l -= (d * 60 * 1000)
            ' Seconds keep three decimals, matching the thousandths kept by TryParseDegree.
            If l <> 0 Then sb.Append((l / 1000).ToString("00.000 ", System.Globalization.CultureInfo.InvariantCulture))
        End If
        If Degree >= 0 Then sb.Append(c.Chars(0)) Else sb.Append(c.Chars(1))
        Return sb.ToString
    End Function
    ''' <summary>
    ''' Keeps the largest power of ten not above value and its leading digit, dropping lower digits;
    ''' 1500 gives &amp;H13, which reads back as 1000, and 25 gives &amp;H21, read as 20. Values
    ''' from 10000000000 up and negatives give 0.
    ''' </summary>
    Private Shared Function ByteSize(ByVal value As Long) As Byte
        If value >= 10000000000 Then Return &H0
        If value >= 1000000000 Then Return CByte((value \ 1000000000) * &H10 + &H9)
        If value >= 100000000 Then Return CByte((value \ 100000000) * &H10 + &H8)
        If value >= 10000000 Then Return CByte((value \ 10000000) * &H10 + &H7)
        If value >= 1000000 Then Return CByte((value \ 1000000) * &H10 + &H6)
        If value >= 100000 Then Return CByte((value \ 100000) * &H10 + &H5)
        If value >= 10000 Then Return CByte((value \ 10000) * &H10 + &H4)
        If value >= 1000 Then Return CByte((value \ 1000) * &H10 + &H3)
        If value >= 100 Then Return CByte((value \ 100) * &H10 + &H2)
        If value >= 10 Then Return CByte((value \ 10) * &H10 + &H1)
        If value >= 0 Then Return CByte(value * &H10)
        Return &H0
    End Function
    ''' <summary>
    ''' Six fields, matching indices 0 to 5 of DataToString.
    ''' </summary>
    Friend Overrides Function DataFieldCount() As Integer
        Return 6
    End Function
    ''' <summary>
    ''' Latitude, longitude, then altitude, size, horizontal and vertical precision in metres.
    ''' </summary>
    Friend Overrides Function DataToString(ByVal Index As Integer, Optional ByVal IDNAware As Boolean = True) As String
        ' Fields 2 to 5 are centimetres shown as metres with two decimals, without the m suffix
        ' used by DataToMF.
        Dim cm As Long
        Select Case Index
            Case 0 : Return MFDegree(Data_Latitude, True)
            Case 1 : Return MFDegree(Data_Longitude, False)
            Case 2 : cm = Data_Altitude
            Case 3 : cm = Data_Size
            Case 4 : cm = Data_HorPrec
            Case 5 : cm = Data_VerPrec
            Case Else : Throw New ArgumentException("Invalid data field index")
        End Select
        Return (cm / 100).ToString("0.00", System.Globalization.CultureInfo.InvariantCulture)
    End Function
    ''' <summary>
    ''' The version byte is peeked, not consumed, so it stays in Data. A nonzero version takes the
    ''' whole remainder; version zero takes exactly 16 bytes, and any further bytes stay in the
    ''' reader.
    ''' </summary>
    Friend Overrides Function TryParseMsgData(ByVal rdr As DNSPacketReader) As Boolean
        If rdr.Remaining < 1 Then Return False
        If rdr.PeekByte(0) > 0 Then
            Data = rdr.ReadBytes(rdr.Remaining)
        Else
            If rdr.Remaining < 16 Then Return False
            Data = rdr.ReadBytes(16)
        End If
        Return True
    End Function
End Class
Friend Class DNSRec_SIG
    Inherits DNSRec_Unknown
    Friend Sub New()
        MyBase.New(DNSRecType.SIG)
    End Sub
    Friend Overrides Function TryParseMsgData(ByVal rdr As DNSPacketReader) As Boolean
        Dim temp() As Byte
        Dim sig_name As DomName
        Dim rest As Integer

        ' The 18 fixed bytes (as in RRSIG) plus at least one byte of name.
        If rdr.Remaining < 19 Then Return False
        temp = rdr.ReadBytes(18)
        If Not rdr.TryReadDomain(sig_name, False) Then Return False
        rest = rdr.Remaining
        If rest < 0 Then Return False
        ' Data holds the 18 bytes, the parsed name and the remainder, with the name written from
        ' the DomName rather than copied raw.
        ReDim Data(18 + sig_name.Length + rest - 1)
        Array.Copy(temp, Data, 18)
        sig_name.CopyBytesTo(Data, 18)
        ' The remaining bytes go straight into Data after the name, so Data ends up 18 + name
        ' length + rest bytes long.
        rdr.ReadBytesTo(Data, 18 + sig_name.Length, rest)
        Return True
    End Function
End Class
''' <summary>
''' Stores the next domain name, written from the parsed DomName, followed by all remaining bytes
''' unparsed.
''' </summary>
Friend Class DNSRec_NXT
    Inherits DNSRec_Unknown
    Friend Sub New()
        MyBase.New(DNSRecType.NXT)
    End Sub
    Friend Overrides Function TryParseMsgData(ByVal rdr As DNSPacketReader) As Boolean
        Dim next_name As DomName

        If rdr.Remaining < 1 Then Return False
        If Not rdr.TryReadDomain(next_name, False) Then Return False
        If rdr.Remaining < 0 Then Return False
        ' The buffer is sized from Remaining before the final read, which then fills it exactly.
        ReDim Data(next_name.Length + rdr.Remaining - 1)

        next_name.CopyBytesTo(Data, 0)
        rdr.ReadBytesTo(Data, next_name.Length, rdr.Remaining)
        Return True
    End Function
End Class
Friend Class DNSRec_PX
    Inherits DNSRec_Unknown
    Friend Sub New()
        MyBase.New(DNSRecType.PX)
    End Sub
    ''' <summary>
    ''' Two-byte preference followed by two domain names; the minimum of 4 allows two bytes of
    ''' preference and at least one byte per name.
    ''' </summary>
    Friend Overrides Function TryParseMsgData(ByVal rdr As DNSPacketReader) As Boolean
        Dim pref() As Byte
        Dim map822, mapx400 As DomName

        If rdr.Remaining < 4 Then Return False
        pref = rdr.ReadBytes(2)

        If Not rdr.TryReadDomain(map822, False) Then Return False
        If Not rdr.TryReadDomain(mapx400, False) Then Return False

        ' ReDim takes an upper bound, so the array is 2 + both name lengths; names of 5 and 7
        ' bytes give 14 bytes.
        ReDim Data(1 + map822.Length + mapx400.Length)
        pref.CopyTo(Data, 0)
        map822.CopyBytesTo(Data, 2)
        mapx400.CopyBytesTo(Data, 2 + map822.Length)
        Return True
    End Function
End Class

''' <summary>
''' Data is two flag bytes, protocol, algorithm, then the public key. The constructor sets protocol
''' 3, and TryParseMsgData rejects any other protocol value.
''' </summary>
Friend Class DNSRec_DNSKEY
    Inherits DNSRec_BinData
    Public Sub New()
        MyBase.New(DNSRecType.DNSKEY)
        ReDim Data(3)
        Me.Data(2) = 3
    End Sub

    Friend Overrides Function DataToListFormat(ByVal IDNAware As Boolean) As String
        ' The list view shows only the algorithm name, not the key.
        Return CType(Data(3), DnsSec.Algo).ToDisplay & " public key"
    End Function

    Friend ReadOnly Property SEP() As Boolean
        Get
            ' The lowest bit of the second flag byte.
            Return (Data(1) And 1) = 1
        End Get
    End Property
    Friend Property Data_Flags() As UInt16
        Get
            ' Flags are built big-endian from bytes 0 and 1; bytes 1 and 1 give 257.
            Return (CType(Data(0), UInt16) << 8) Or CType(Data(1), UInt16)
        End Get
        Set(ByVal Value As UInt16)
            Data(0) = CByte(Value >> 8)
            Data(1) = CByte(Value And &HFF)
        End Set
    End Property
    Friend Property Data_Protocol() As Byte
        Get
            Return Data(2)
        End Get
        Set(ByVal Value As Byte)
            Data(2) = Value
        End Set
    End Property
    Friend Property Data_Algorithm() As DnsSec.Algo
        Get
            Return CType(Data(3), DnsSec.Algo)
        End Get
        Set(ByVal Value As DnsSec.Algo)
            Data(3) = CByte(Value)
        End Set
    End Property
    Friend Property Data_PublicKey() As Byte()
        Get
            Dim pk() As Byte
            ' The key array has Data.Length - 4 elements, so the constructor's 4-byte buffer
            ' yields an empty key.
            ReDim pk(Data.Length - 5)
            Array.Copy(Data, 4, pk, 0, Data.Length - 4)
            Return pk
        End Get
        Set(ByVal Value As Byte())
            ' ReDim Preserve keeps the first four bytes and resizes to fit the new key, growing or
            ' shrinking Data as needed.
            ReDim Preserve Data(Value.Length + 3)
            Array.Copy(Value, 0, Data, 4, Value.Length)
        End Set
    End Property
    Friend Overrides Function DataToMF() As String
        ' Presentation form: decimal flags, protocol and algorithm numbers, then the key in
        ' base64.
        Return Data_Flags.ToString & " " & _
                Data(2).ToString & " " & _
                Data(3).ToString & " " & _
                Convert.ToBase64String(Data, 4, Data.Length - 4)
    End Function
    Friend Overrides Function TryParseMsgData(ByVal rdr As DNSPacketReader) As Boolean
        Dim temp() As Byte
        ' Five bytes ensure temp(2) exists and the key has at least one byte.
        If rdr.Remaining < 5 Then Return False

        ' The whole remainder is consumed before the protocol check, so a rejected record still
        ' advances the reader.
        temp = rdr.ReadBytes(rdr.Remaining)
        If temp(2) <> 3 Then Return False

        Data = temp
        Return True
    End Function
End Class
''' <summary>
''' Keeps the 18 fixed bytes private and the signer name and signature as separate fields. Length,
''' packing, equality and canonical output all combine them in that order.
''' </summary>
Friend Class DNSRec_RRSIG
    Inherits DNSRecord
    Private Data() As Byte
    Friend Data_SignName As DomName
    Friend Data_Signature() As Byte
    Public Sub New()
        Type = DNSRecType.RRSIG
        ' 18 fixed bytes: type covered 0-1, algorithm 2, labels 3, original TTL 4-7, expiration
        ' 8-11, inception 12-15, key tag 16-17.
        ReDim Data(17)
    End Sub
    Friend Property Data_TypeCovered() As DNSRecType
        Get
            Return CType(Data.GetUInt16(0), DNSRecType)
        End Get
        Set(ByVal Value As DNSRecType)
            Data.SetInt(0, CType(Value, UInt16))
        End Set
    End Property
    Friend Property Data_Algorithm() As DnsSec.Algo
        Get
            Return CType(Data(2), DnsSec.Algo)
        End Get
        Set(ByVal Value As DnsSec.Algo)
            Data(2) = CByte(Value)
        End Set
    End Property
    Friend Property Data_Labels() As Byte
        Get
            Return Data(3)
        End Get
        Set(ByVal Value As Byte)
            Data(3) = Value
        End Set
    End Property
    Friend Property Data_OriginalTTL() As Integer
        Get
            Return Data.GetInt32(4)
        End Get
        Set(ByVal Value As Integer)
            Data.SetInt(4, Value)
        End Set
    End Property
    Friend Property Data_SignExpiration() As Date
        Get
            ' Unsigned 32-bit seconds added to the fixed reference date built from the tick
            ' constant.
            Return New Date(621355968000000000L).AddSeconds(CType(Data.GetUInt32(8), Double))
        End Get
        Set(ByVal Value As Date)
            ' CType from Double to UInt32 rounds the seconds and throws OverflowException for
            ' dates before the reference date or too far after it.
            Data.SetInt(8, CType(Value.Subtract(New Date(621355968000000000L)).TotalSeconds, UInt32))
        End Set
    End Property
    Friend Property Data_SignInception() As Date
        Get
            Return New Date(621355968000000000L).AddSeconds(CType(Data.GetUInt32(12), Double))
        End Get
        Set(ByVal Value As Date)
            Data.SetInt(12, CType(Value.Subtract(New Date(621355968000000000L)).TotalSeconds, UInt32))
        End Set
    End Property
    Friend Property Data_KeyTag() As UInt16
        Get
            Return Data.GetUInt16(16)
        End Get
        Set(ByVal Value As UInt16)
            Data.SetInt(16, Value)
        End Set
    End Property
    Friend Overrides Function DataToListFormat(ByVal IDNAware As Boolean) As String
        Return ModuleDNSRecTypes.Name(Data_TypeCovered) & ", " & Data_KeyTag & ", " & Data_SignExpiration
    End Function
    ''' <summary>
    ''' A 14-character string is read as yyyyMMddHHmmss; any other length must be plain decimal
    ''' seconds from the reference date, so "1000000000" adds that many seconds.
    ''' </summary>
    Private Function TryParseSignTime(ByVal s As String, ByRef v As Date) As Boolean
        Dim vv As UInt32
        If s.Length <> 14 Then
            If Not UInt32.TryParse(s, vv) Then Return False
            v = New Date(621355968000000000L).AddSeconds(vv)
            Return True
        Else
            Dim d As Date
            Try
                ' Bad digits or an impossible date such as month 13 throw here, and the catch
                ' turns them into False.
                d = New Date(Integer.Parse(s.Substring(0, 4)), Integer.Parse(s.Substring(4, 2)), _
                    Integer.Parse(s.Substring(6, 2)), Integer.Parse(s.Substring(8, 2)), Integer.Parse(s.Substring(10, 2)), _
                    Integer.Parse(s.Substring(12, 2)))
            Catch
                Return False
            End Try
            ' Dates outside the range the 32-bit field can represent are rejected.
            If d < New Date(621355968000000000L) Or d > #1/1/2105# Then Return False
            v = d
            Return True
        End If
    End Function

    Friend Overrides Function DataToMF() As String
        ' Expiration is written before inception, matching their byte order in the fixed part.
        Return ModuleDNSRecTypes.Name(Data_TypeCovered) & " " & CByte(Data_Algorithm).ToString & " " & Data_Labels.ToString & " " & _
            Data_OriginalTTL.ToString & " " & Data_SignExpiration.ToString("yyyyMMddHHmmss") & " " & _
            Data_SignInception.ToString("yyyyMMddHHmmss") & " " & Data_KeyTag.ToString & " " & _
            Data_SignName.ToMFRecData & " " & Convert.ToBase64String(Data_Signature)
    End Function
    Friend Overrides Function TryParseMsgData(ByVal rdr As DNSPacketReader) As Boolean

        ' 19 is the 18 fixed bytes plus at least one byte for the signer name.
        If rdr.Remaining < 19 Then Return False
        Data = rdr.ReadBytes(18)
        If Not rdr.TryReadDomain(Data_SignName, False) Then Return False
        ' An empty signature is rejected.
        If rdr.Remaining <= 0 Then Return False
        Data_Signature = rdr.ReadBytes(rdr.Remaining)
        Return True
    End Function
    ''' <summary>
    ''' The sum of the three parts that PackData and GetDataCanonical write.
    ''' </summary>
    Friend Overrides Function DataLength() As Integer
        Return 18 + Data_SignName.Length + Data_Signature.Length
    End Function
    Friend Overrides Function PackData(ByVal packer As IDNSDataPacker) As Boolean
        If Not packer.AppendBytes(Data) Then Return False
        If Not packer.AppendDomain(Data_SignName, False) Then Return False
        Return packer.AppendBytes(Data_Signature)
    End Function
    ''' <summary>
    ''' Other must be an RRSIG, or CType throws; fixed bytes, name and signature must all match.
    ''' </summary>
    Protected Overrides Function DataEquals(ByVal other As DNSRecord) As Boolean
        With CType(other, DNSRec_RRSIG)
            If Not BufferExtensions.DataEquals(Me.Data, .Data) Then Return False
            If Not Me.Data_SignName.Equals1(.Data_SignName) Then Return False
            Return BufferExtensions.DataEquals(Me.Data_Signature, .Data_Signature)
        End With
    End Function
    Friend Overrides Function GetDataCanonical() As Byte()
        Dim ret() As Byte
        ReDim ret(18 + Data_SignName.Length + Data_Signature.Length - 1)
        Data.CopyTo(ret, 0)
        Data_SignName.CopyBytesTo(ret, 18)
        Data_Signature.CopyTo(ret, 18 + Data_SignName.Length)
        Return ret
    End Function
    ''' <summary>
    ''' Same layout as GetDataCanonical but stops after the signer name.
    ''' </summary>
    Friend Function GetDataExceptSig() As Byte()
        Dim ret() As Byte
        ReDim ret(18 + Data_SignName.Length - 1)
        Data.CopyTo(ret, 0)
        Data_SignName.CopyBytesTo(ret, 18)
        Return ret
    End Function
End Class
''' <summary>
''' Next owner name followed by the type bitmap bytes held in an NSECTypeBitMaps.
''' </summary>
Friend Class DNSRec_NSEC
    Inherits DNSRecord
    Friend Data_NextName As DomName
    Friend Data_TypeBitMaps As NSECTypeBitMaps

    Public Sub New()
        Type = DNSRecType.NSEC
    End Sub
    Friend Overrides Function DataToListFormat(ByVal IDNAware As Boolean) As String
        Return Data_NextName.ToString(IDNAware) & ", " & Data_TypeBitMaps.ToMFData
    End Function
    Friend Overrides Function DataToMF() As String
        Return Data_NextName.ToMFRecData & " " & Data_TypeBitMaps.ToMFData
    End Function
    Friend Overrides Function TryParseMsgData(ByVal rdr As DNSPacketReader) As Boolean
        If Not rdr.TryReadDomain(Data_NextName, False) Then Return False
        ' Reading the bitmap is left to NSECTypeBitMaps, which reads from the reader's current
        ' position after the name.
        Return NSECTypeBitMaps.TryParseMsgData(rdr, Data_TypeBitMaps)
    End Function

    Friend Overrides Function DataLength() As Integer
        Return Data_NextName.Length + Data_TypeBitMaps.Data.Length
    End Function
    Friend Overrides Function PackData(ByVal packer As IDNSDataPacker) As Boolean
        If Not packer.AppendDomain(Data_NextName, False) Then Return False
        Return packer.AppendBytes(Data_TypeBitMaps.Data)
    End Function
    ''' <summary>
    ''' DirectCast needs other to be exactly an NSEC instance.
    ''' </summary>
    Protected Overrides Function DataEquals(ByVal other As DNSRecord) As Boolean
        With DirectCast(other, DNSRec_NSEC)
            If Not Me.Data_NextName.Equals1(.Data_NextName) Then Return False
            Return BufferExtensions.DataEquals(Me.Data_TypeBitMaps.Data, .Data_TypeBitMaps.Data)
        End With
    End Function
    Friend Overrides Function GetDataCanonical() As Byte()
        Dim ret() As Byte
        ' Sized from DataLength, so the name and bitmap bytes fill it exactly.
        ReDim ret(DataLength - 1)
        Data_NextName.CopyBytesTo(ret, 0)
        Me.Data_TypeBitMaps.Data.CopyTo(ret, Data_NextName.Length)
        Return ret
    End Function
End Class
