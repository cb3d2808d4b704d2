' Record data classes for DNS: SVCB-style records keep their raw rdata bytes and decode priority,
' target name and key/value parameters when asked, converting parameter values between wire bytes
' and text in both directions. Unknown-type records keep raw bytes and print a byte count or a hex
' dump. A non-existent-record marker carries an SOA record whose name and data it reads and
' writes. NSEC type bitmaps encode and decode window/bitmap blocks of record types. DNSRRSetID
' identifies a record set by type, covered type and name, with hashing, ordering and equality.
Imports System.Text
Imports WelviLix.SimpleDNS

Friend Class DNSRec_Like_SVCB
    Inherits DNSRec_BinData
    ''' <summary>
    ''' Priority is read from the first two bytes of the raw rdata.
    ''' </summary>
    ReadOnly Property Data_Priority As UInt16
        Get
            Return Data.GetUInt16(0)
        End Get
    End Property
    ReadOnly Property Data_DomainName As DomName
        Get
            ' The target name starts right after the 2-byte priority; ix is a fresh local on each
            ' call, so repeated reads always start at offset 2.
            Dim ix As Integer = 2
            Return DomName.FromBytes(Data, ix)
        End Get
    End Property

    Friend Sub New(tp As DNSRecType)
        MyBase.New(tp)
    End Sub

    ''' <summary>
    ''' Priority 0 is the alias form: a root target means no service, otherwise the target is shown
    ''' as an alias. For nonzero priority a root target is displayed as the record's own owner Name,
    ''' and each parameter is printed as key=value, or as a bare key when its value is empty.
    ''' </summary>
    Friend Overrides Function DataToListFormat(IDNAware As Boolean) As String
        If Data_Priority = 0 Then
            If Data_DomainName.IsRoot() Then
                Return "Service not available / does not exist"
            End If
            Return "Alias for " & Data_DomainName.ToString(IDNAware)
        Else
            Dim v As String = CStr(Data_Priority) & " " & If(Data_DomainName.IsRoot, Name, Data_DomainName).ToString(IDNAware)
            For Each p In Data_Parameters()
                v &= " " & ParamKeyName(p.Key) & If(p.Value.Length > 0, "=" & ParamValueToString(p.Key, p.Value), "")
            Next
            Return v
        End If
    End Function

    Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
        'check basic format of record
        Dim st As Integer = rdr.CurPos
        Data = rdr.ReadBytes(rdr.Remaining)
        rdr.CurPos = st
        ' Fewer than 3 bytes cannot hold the 2-byte priority plus at least one byte of target
        ' name.
        If rdr.Remaining() < 3 Then Return False
        rdr.Skip(2)
        If Not rdr.TrySkipDomain() Then Return False
        Dim ky As UInt16
        Dim vlen As Integer
        ' Starting at -1 lets key 0 pass, and the strict check below rejects both repeated and
        ' descending keys, e.g. keys 1,3 pass but 3,1 fail at the second key.
        Dim prevKey As Integer = -1
        Do While rdr.Remaining() > 0
            ' Each parameter needs a 4-byte header (key, value length) followed by exactly vlen
            ' value bytes.
            If rdr.Remaining() < 4 Then Return False
            ky = rdr.ReadUInt16
            If ky <= prevKey Then Return False
            prevKey = ky
            vlen = rdr.ReadUInt16
            If rdr.Remaining() < vlen Then Return False
            rdr.Skip(vlen)
        Loop
        Return True
    End Function

    ''' <summary>
    ''' In master-file form the alias form stops after the target, so any parameters are omitted;
    ''' values are wrapped in double quotes with embedded quotes escaped as \".
    ''' </summary>
    Friend Overrides Function DataToMF() As String
        Dim rv = CStr(Data_Priority) & " " & Data_DomainName.ToMFRecData
        If Data_Priority = 0 Then Return rv
        For Each p In Data_Parameters()
            rv &= " " & ParamKeyName(p.Key)
            If p.Value.Length > 0 Then rv &= "=""" & ParamValueToString(p.Key, p.Value).Replace("""", "\""") & """"
        Next
        Return rv
    End Function

    ''' <summary>
    ''' Keys without a name render as "key" plus the number, e.g. 65000 gives "key65000";
    ''' TryParseParamKey reverses this mapping.
    ''' </summary>
    Friend Shared Function ParamKeyName(v As UInt16) As String
        Select Case v
            Case 0 : Return "mandatory"
            Case 1 : Return "alpn"
            Case 2 : Return "no-default-alpn"
            Case 3 : Return "port"
            Case 4 : Return "ipv4hint"
            Case 5 : Return "ech"
            Case 6 : Return "ipv6hint"
            Case Else : Return "key" & v
        End Select
    End Function
    ''' <summary>
    ''' Named keys are matched case-insensitively, but the "key" prefix is tested on k as given, so
    ''' "KEY7" returns False; a number outside the UInt16 range also fails.
    ''' </summary>
    Friend Shared Function TryParseParamKey(k As String, ByRef v As UInt16) As Boolean
        Select Case k.ToLower
            Case "mandatory" : v = 0 : Return True
            Case "alpn" : v = 1 : Return True
            Case "no-default-alpn" : v = 2 : Return True
            Case "port" : v = 3 : Return True
            Case "ipv4hint" : v = 4 : Return True
            Case "ech" : v = 5 : Return True
            Case "ipv6hint" : v = 6 : Return True
            Case Else : If k.StartsWith("key") Then Return UInt16.TryParse(k.Substring(3), v)
        End Select
        Return False
    End Function
    ''' <summary>
    ''' Decodes a value according to its key and joins list items with sep; malformed lengths yield
    ''' "*Invalid*" and keys other than 0 to 6 yield "???".
    ''' </summary>
    Friend Shared Function ParamValueToString(key As UInt16, value() As Byte, Optional sep As String = ",") As String
        Dim rv As String = ""
        Dim ix As Integer = 0
        Select Case key
            Case 0 'list
                If value.Length Mod 2 <> 0 Then Return "*Invalid*"
                Do While ix < value.Length
                    rv &= If(rv.Length > 0, sep, "") & ParamKeyName(value.GetUInt16(ix))
                    ix += 2
                Loop
            Case 1 'list of string w/ 8bit len
                Do While ix < value.Length
                    ' Each string is prefixed by its length byte, so this rejects a length that
                    ' would run past the end, e.g. {2,'h','2'}: 0+2 < 3 passes, giving "h2", and
                    ' ix becomes 3.
                    If ix + value(ix) >= value.Length Then Return "*Invalid*"
                    rv &= If(rv.Length > 0, sep, "") & System.Text.Encoding.ASCII.GetString(value, ix + 1, value(ix))
                    ix += 1 + value(ix)
                Loop
            Case 2 'empty
                Return ""
            Case 3 'uint16
                If value.Length <> 2 Then Return "*Invalid*"
                ' Two bytes are combined high byte first, e.g. {1,187} gives 443.
                Return (value(0) * 256 + value(1)).ToString
            Case 4, 6 'array of ips
                ' IPv4 hints use 4 bytes per address and IPv6 hints 16, and the value length must
                ' be an exact multiple of that size.
                Dim size = If(key = 4, 4, 16)
                If value.Length Mod size <> 0 Then Return "*Invalid*"
                Do While ix < value.Length
                    rv &= If(rv.Length > 0, sep, "") & SdnsIP.FromBytes(value, ix, size).ToString
                    ix += size
                Loop
            Case 5 'base 64
                Return Convert.ToBase64String(value)
            Case Else
                Return "???"
        End Select
        Return rv
    End Function

    ''' <summary>
    ''' Matches the TryParse pattern, so TryParseParamKey and the IP TryParse methods can be passed
    ''' directly as item parsers.
    ''' </summary>
    Friend Delegate Function TryParseString(Of T)(s As String, ByRef rv As T) As Boolean

    ''' <summary>
    ''' Splits on commas and trims each item, silently dropping empty items, items that fail to
    ''' parse and items equal to one already added; the order of first appearance is kept.
    ''' </summary>
    Friend Shared Function ParseCsvToList(Of T)(v As String, parseItem As TryParseString(Of T)) As List(Of T)
        Dim rv As New List(Of T)
        Dim tmp As T
        For Each p In v.Split(","c)
            If p.Trim.Length = 0 Then Continue For
            If Not parseItem(p.Trim, tmp) Then Continue For
            If rv.Contains(tmp) Then Continue For
            rv.Add(tmp)
        Next
        Return rv
    End Function
    ''' <summary>
    ''' Converts each item, then copies the pieces end to end into one array sized from their total
    ''' length; with no items tot-1 is -1, which gives an empty array.
    ''' </summary>
    Friend Shared Function ItemsToBuf(Of T)(items As IEnumerable(Of T), convert As Func(Of T, Byte())) As Byte()
        Dim bufs As New List(Of Byte())
        Dim buf() As Byte
        Dim tot As Integer = 0
        For Each it In items
            buf = convert(it)
            bufs.Add(buf)
            tot += buf.Length
        Next
        Dim rv(tot - 1) As Byte
        Dim ix As Integer = 0
        For Each bf In bufs
            bf.CopyTo(rv, ix)
            ix += bf.Length
        Next
        Return rv
    End Function
    ''' <summary>
    ''' Inverse of ParamValueToString: builds the wire bytes for a key from its text form and
    ''' returns False when nothing valid can be produced.
    ''' </summary>
    Friend Shared Function TryParseParamValue(key As UInt16, v As String, ByRef val() As Byte) As Boolean
        Select Case key
            Case 0 'list
                ' Unknown key names are dropped, and the list is sorted ascending and written as
                ' 2-byte values, high byte first; this returns True even if the list is empty.
                Dim lst = ParseCsvToList(Of UInt16)(v, AddressOf TryParseParamKey)
                lst.Sort()
                val = ItemsToBuf(lst, Function(v2) New Byte() {v2 >> 8, v2 And 255})
                Return True
            Case 1 'list of string w/ 8bit len
                ' Each string is encoded as ASCII and must be under 256 bytes so its length fits
                ' in the one-byte prefix, e.g. "h2,h3" becomes {2,'h','2',2,'h','3'}.
                Dim lst = ParseCsvToList(Of Byte())(v, Function(v2 As String, ByRef rv2 As Byte())
                                                           rv2 = Encoding.ASCII.GetBytes(v2)
                                                           Return rv2.Length < 256
                                                       End Function)
                val = ItemsToBuf(lst, Function(ba)
                                          ' Declaring the array with upper bound ba.Length gives
                                          ' one extra byte at the front for the length prefix.
                                          Dim v2(ba.Length) As Byte
                                          v2(0) = ba.Length
                                          ba.CopyTo(v2, 1)
                                          Return v2
                                      End Function)
                Return val.Length > 0
            Case 2 'empty
                ' The no-default-alpn key accepts only empty text and stores an empty value.
                If v.Length > 0 Then Return False
                val = {}
                Return True
            Case 3 'uint16
                Dim v2 As UInt16
                If Not UInt16.TryParse(v, v2) Then Return False
                ReDim val(1)
                val.SetInt(0, v2)
                Return True
            Case 4 'array of ips
                Dim lst = ParseCsvToList(Of SdnsIPv4)(v, AddressOf SdnsIPv4.TryParse)
                val = ItemsToBuf(lst, Function(ip) ip.GetBytes)
                Return val.Length > 0
            Case 5 'base 64
                Try
                    ' Invalid base64 makes FromBase64String throw, which the Catch turns into
                    ' False.
                    val = Convert.FromBase64String(v)
                    Return True
                Catch
                    Return False
                End Try
            Case 6 'array of ips
                ' At least one address must parse, otherwise val is empty and the key is rejected.
                Dim lst = ParseCsvToList(Of SdnsIPv6)(v, AddressOf SdnsIPv6.TryParse)
                val = ItemsToBuf(lst, Function(ip) ip.GetBytes)
                Return val.Length > 0
            Case Else

        End Select
        Return False
    End Function

    ''' <summary>
    ''' Lazily walks the raw rdata on each enumeration, starting after the priority and skipping the
    ''' target name, and yields each key with a copy of its value bytes. It relies on the layout
    ''' that TryParseMsgData checked.
    ''' </summary>
    Iterator Function Data_Parameters() As IEnumerable(Of KeyValuePair(Of UInt16, Byte()))
        Dim ix As Integer = 2
        DomName.TrySkip(Data, Data.Length, ix)
        Dim vlen As Integer
        Do While ix < Data.Length
            vlen = Data.GetUInt16(ix + 2)
            Yield New KeyValuePair(Of UInt16, Byte())(Data.GetUInt16(ix), Data.SubBuf(ix + 4, vlen))
            ix += 4 + vlen
        Loop
    End Function

End Class

''' <summary>
''' Holds rdata of types with no dedicated class: the list form shows only the byte count, and the
''' master-file form uses the generic "\# length hex" syntax, e.g. 3 bytes give "\# 3 " followed by
''' their hex.
''' </summary>
Friend Class DNSRec_Unknown
    Inherits DNSRec_BinData
    Friend Sub New(ByVal Type As DNSRecType)
        MyBase.New(Type)

    End Sub
    Friend Overrides Function DataToListFormat(ByVal IDNAware As Boolean) As String
        Return "[" & Data.Length & " bytes]"
    End Function

    Friend Overrides Function DataToMF() As String
        Return "\# " & Data.Length & " " & Data.ToHex()
    End Function

    Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
        Data = rdr.ReadBytes(rdr.Remaining)
        Return True
    End Function
End Class

''' <summary>
''' Stands for a record that does not exist, carrying the SOA record that comes with it; only
''' packing, parsing and hashing are implemented, and the other overrides throw if called.
''' </summary>
Friend Class DNSRec_NonExist
    Inherits DNSRecord

    Friend SOARec As DNSRec_SOA

    Sub New(ByVal type As DNSRecType)
        Me.Type = type
    End Sub

    ''' <summary>
    ''' Not used for non-existent record
    ''' </summary>
    Friend Overrides Function DataLength() As Integer
        Throw New NotImplementedException
    End Function

    Friend Overrides Function DataToListFormat(ByVal IDNAware As Boolean) As String
        Throw New NotImplementedException
    End Function

    Friend Overrides Function PackData(ByVal packer As IDNSDataPacker) As Boolean
        ' The SOA owner name is written uncompressed ahead of the SOA data, mirroring the read
        ' order in TryParseMsgData.
        If Not packer.AppendDomain(SOARec.Name, False) Then Return False
        Return SOARec.PackData(packer)
    End Function

    Friend Overrides Function DataToMF() As String
        Throw New NotImplementedException
    End Function

    Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
        ' Input shorter than 23 bytes is rejected before any SOA record is allocated.
        If rdr.Remaining < 23 Then Return False
        SOARec = New DNSRec_SOA
        If Not rdr.TryReadDomain(SOARec.Name, False) Then Return False
        Return SOARec.TryParseMsgData(rdr)
    End Function

    Protected Overrides Function DataEquals(other As DNSRecord) As Boolean
        'not used
        Throw New NotImplementedException
    End Function

    Friend Overrides Function GetDataHashCode() As Integer
        ' The hash depends only on the SOA owner name.
        Return SOARec.Name.GetHashCode
    End Function

    Friend Overrides Function GetDataCanonical() As Byte()
        Throw New NotSupportedException
    End Function
End Class

''' <summary>
''' Data holds blocks of window number, bitmap length and bitmap bytes; the private constructor
''' means instances come only from FromTypeList or TryParseMsgData.
''' </summary>
Friend Class NSECTypeBitMaps
    Implements IEnumerable(Of DNSRecType)

    Friend Data() As Byte

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Each set bit gives type window*256 + byteIndex*8 + bit, counting bits from the most
    ''' significant, e.g. window 0, length 1, byte 0x40 gives type 1.
    ''' </summary>
    Private Function GetRRTypes() As List(Of DNSRecType)
        Dim rv As New List(Of DNSRecType)
        Dim win As Integer
        Dim v As Integer
        Dim ix As Integer = 0
        Do While ix < Data.Length
            win = Data(ix)
            Dim bmL = CByte(Data(ix + 1))
            ix += 2
            For bm = 0 To bmL - 1
                v = Data(ix)
                For b = 0 To 7
                    If (v And 1 << (7 - b)) > 0 Then
                        rv.Add(CType(win * 256 + bm * 8 + b, DNSRecType))
                    End If
                Next
                ix += 1
            Next
        Loop
        Return rv
    End Function

    ''' <summary>
    ''' Accepts single DNSRecType values or enumerables of them, skips Nothing, and throws
    ''' ArgumentException for anything else. Types are sorted and grouped into windows of 256, and
    ''' each bitmap is sized by the highest type in its window. E.g. types 1 and 15: (15 Mod
    ''' 256)\8+1 = 2 bytes, type 1 sets 0x40 in byte 0, type 15 sets 0x01 in byte 1, giving
    ''' {0,2,0x40,0x01}.
    ''' </summary>
    Friend Shared Function FromTypeList(ParamArray recTypes() As Object) As NSECTypeBitMaps
        Dim sorted As New List(Of DNSRecType)
        For Each v In recTypes
            If v Is Nothing Then Continue For
            If TypeOf (v) Is DNSRecType Then
                sorted.Add(CType(v, DNSRecType))
            ElseIf TypeOf (v) Is IEnumerable(Of DNSRecType) Then
                sorted.AddRange(CType(v, IEnumerable(Of DNSRecType)))
            Else
                Throw New ArgumentException
            End If
        Next
        sorted.Sort()
        Dim bab = New BABuilder

        Dim Ptr As Integer = 0
        Dim win, win2 As Integer
        Dim bL, bm, b As Integer
        Do While Ptr < sorted.Count
            Dim st = Ptr
            win = CInt(sorted(st)) \ 256
            bab.Append(CByte(win)) 'window #
            ' Advances Ptr past every type in the same window; the loop body runs at least once,
            ' so Ptr always moves forward.
            Do
                Ptr += 1
            Loop While Ptr < sorted.Count AndAlso CInt(sorted(Ptr)) \ 256 = win
            Dim en = Ptr - 1
            bL = (CInt(sorted(en)) Mod 256) \ 8 + 1
            bab.Append(CByte(bL)) 'bitmap length
            For bm = 0 To bL - 1
                win2 = 0
                For b = 0 To 7
                    ' st moves through the sorted types in step with the bit positions, and the
                    ' While consumes repeated types, so a duplicate sets its bit only once.
                    Do While st <= en AndAlso win * 256 + bm * 8 + b = CInt(sorted(st))
                        win2 = win2 Or 1 << (7 - b)
                        st += 1
                    Loop
                Next
                bab.Append(CByte(win2))
            Next
        Loop
        Return New NSECTypeBitMaps With {.Data = bab.ToBytes}
    End Function

    Friend Function ToMFData() As String
        Dim rv = ""
        For Each r In GetRRTypes()
            If rv.Length > 0 Then rv &= " "
            rv &= ModuleDNSRecTypes.Name(r)
        Next
        Return rv
    End Function

    ''' <summary>
    ''' All remaining bytes are taken as the bitmap, and no bytes at all is valid and means no
    ''' types. Validation walks the blocks, checking that each 2-byte header is present and its
    ''' bitmap fits, e.g. {0,2,0x40} fails because ix reaches 4 &gt; 3.
    ''' </summary>
    Friend Shared Function TryParseMsgData(rdr As DNSPacketReader, ByRef tbm As NSECTypeBitMaps) As Boolean
        tbm = New NSECTypeBitMaps
        If rdr.Remaining <= 0 Then
            tbm.Data = {}
            Return True
        End If
        tbm.Data = rdr.ReadBytes(rdr.Remaining)

        Dim ix As Integer = 0
        Dim bL As Integer

        Do While ix < tbm.Data.Length
            If ix + 1 >= tbm.Data.Length Then Return False
            bL = CInt(tbm.Data(ix + 1))
            ix += 2 + bL
            If ix > tbm.Data.Length Then Return False
        Loop
        Return True
    End Function

    Public Function GetEnumerator() As IEnumerator(Of DNSRecType) Implements IEnumerable(Of DNSRecType).GetEnumerator
        ' Each enumeration decodes Data again into a new list.
        Return GetRRTypes.GetEnumerator
    End Function

    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetRRTypes.GetEnumerator
    End Function
End Class

''' <summary>
''' Identifies a set of records of type Type at name on zone.
''' </summary>
''' <remarks>Zone is known by context when used</remarks>
Friend Structure DNSRRSetID
    Implements IComparable(Of DNSRRSetID), IEquatable(Of DNSRRSetID)
    ''' <summary>
    ''' Covers holds the type covered by a DNSSEC signature set and takes part in hashing, ordering
    ''' and equality.
    ''' </summary>
    Friend Type As DNSRecType
    Friend Name As DomName
    Friend Covers As DNSRecType 'DNSSEC

    Public Shared Function Create(recName As DomName, recType As DNSRecType, covers As DNSRecType) As DNSRRSetID
        Return New DNSRRSetID With {.Name = recName, .Type = recType, .Covers = covers}
    End Function
    Public Overrides Function GetHashCode() As Integer
        ' Shifting Type and Covers by different amounts keeps their bits apart before they are
        ' XORed with the name hash.
        Return Name.GetHashCode Xor (CInt(Type) << 6) Xor (CInt(Covers) << 15)
    End Function
    Public Function CompareTo(other As DNSRRSetID) As Integer Implements IComparable(Of DNSRRSetID).CompareTo
        'used for sorting (apparently result can be any sign from comparison)
        Dim v1 As Integer = Type.CompareTo(other.Type)
        If v1 <> 0 Then Return v1
        v1 = Covers.CompareTo(other.Covers)
        If v1 <> 0 Then Return v1
        Return Name.CompareTo(other.Name)
    End Function
    Public Overloads Function Equals(other As DNSRRSetID) As Boolean Implements IEquatable(Of DNSRRSetID).Equals
        Return Type = other.Type AndAlso Covers = other.Covers AndAlso Name = other.Name
    End Function
    Public Overloads Shared Operator =(a As DNSRRSetID, b As DNSRRSetID) As Boolean
        Return a.Type = b.Type AndAlso a.Covers = b.Covers AndAlso a.Name = b.Name
    End Operator
    Public Overloads Shared Operator <>(a As DNSRRSetID, b As DNSRRSetID) As Boolean
        Return Not a = b
    End Operator
End Structure
