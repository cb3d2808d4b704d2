' Defines DNS record types whose data holds one or more domain names: SOA, ALIAS, and three shared
' classes for NS-like, MX-like and RP-like types. Each class converts between several forms: wire
' data through DNSPacketReader, packed output through IDNSDataPacker, canonical bytes, master-file
' text, and per-field strings. The string parsers fill local variables first and assign the fields
' only when every value has parsed. The shared classes take their record type in the constructor
' and branch on it. Mailbox-style types are shown and parsed with ToEmail/TryParseEmail, and only
' types numerically below RP pass True as the second AppendDomain argument.
Imports WelviLix.SimpleDNS

Friend Class DNSRec_SOA
    Inherits DNSRecord

    ''' <summary>
    ''' RName is shown and parsed in mailbox form, unlike MName.
    ''' </summary>
    Friend Data_MName, Data_RName As DomName
    ''' <summary>
    ''' Twenty bytes hold five 32-bit values at offsets 0, 4, 8, 12 and 16: serial, refresh, retry,
    ''' expire and minimum.
    ''' </summary>
    Private mData(19) As Byte

    Friend Sub New()
        Type = DNSRecType.SOA
    End Sub

    Friend Overrides Function Clone() As Object
        Dim rr As Object = MemberwiseClone()
        ' MemberwiseClone would leave both records sharing one byte array, so the array is copied
        ' so that changing a clone's timers does not change the original.
        CType(rr, DNSRec_SOA).mData = CType(mData.Clone(), Byte())
        Return rr
    End Function

    Friend Overrides Function DataToListFormat(IDNAware As Boolean) As String
        ' Offset 0 is the serial, read unsigned.
        Return Data_MName.ToString(IDNAware) & " [" & mData.GetUInt32(0) & "]"
    End Function

    Protected Overrides Function DataEquals(other As DNSRecord) As Boolean
        ' The direct assignment assumes the caller passes another SOA record.
        Dim rdata As DNSRec_SOA = other
        If Not Data_MName = rdata.Data_MName Then Return False
        If Not Data_RName = rdata.Data_RName Then Return False
        ' Comparing all 20 bytes covers the serial and the four timers together.
        For i = 0 To 19
            If mData(i) <> rdata.mData(i) Then Return False
        Next
        Return True
    End Function

    Public Property Data_Serial As ZoneSerial
        Get
            Return ZoneSerial.FromBytes(mData, 0)
        End Get
        Set(value As ZoneSerial)
            ' Only bytes 0 to 3 change; the timers keep their values.
            value.CopyBytesTo(mData, 0)
        End Set
    End Property

    Public Property Data_Refresh As Integer
        Get
            Return mData.GetInt32(4)
        End Get
        Set(value As Integer)
            mData.SetInt(4, value)
        End Set
    End Property

    Public Property Data_Retry As Integer
        Get
            Return mData.GetInt32(8)
        End Get
        Set(value As Integer)
            mData.SetInt(8, value)
        End Set
    End Property

    Public Property Data_Expire As Integer
        Get
            Return mData.GetInt32(12)
        End Get
        Set(value As Integer)
            mData.SetInt(12, value)
        End Set
    End Property

    Public Property Data_Minimum As Integer
        Get
            Return mData.GetInt32(16)
        End Get
        Set(value As Integer)
            mData.SetInt(16, value)
        End Set
    End Property

    Friend Overrides Function DataLength() As Integer
        ' Two names plus the fixed 20-byte block.
        Return Data_MName.Length + Data_RName.Length + 20
    End Function

    Friend Overrides Function DataToMF() As String
        Dim s As String
        s = Data_MName.ToMFRecData & " " & Data_RName.ToMFRecData & " " & mData.GetUInt32(0)
        For i = 4 To 19 Step 4
            s &= " " & mData.GetInt32(i)
        Next
        Return s
    End Function

    Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
        ' 22 is the least that can fit: two names of at least one byte each plus 20 bytes of
        ' numbers.
        If rdr.Remaining < 22 Then Return False
        If Not rdr.TryReadDomain(Data_MName, False) Then Return False
        If Not rdr.TryReadDomain(Data_RName, False) Then Return False
        ' The names can be of any length, so the 20-byte block is checked again after reading
        ' them.
        If rdr.Remaining < 20 Then Return False
        rdr.ReadBytesTo(mData, 0, 20)
        Return True
    End Function

    Friend Overrides Function PackData(packer As IDNSDataPacker) As Boolean
        If Not packer.AppendDomain(Data_MName, True) Then Return False
        If Not packer.AppendDomain(Data_RName, True) Then Return False
        Return packer.AppendBytes(mData)
    End Function

    Friend Overrides Function GetDataCanonical() As Byte()
        ' The upper bound is length minus one, so the array holds the two name lengths plus 20
        ' bytes.
        Dim res(Data_MName.Length + Data_RName.Length + 19) As Byte
        Data_MName.CopyBytesTo(res, 0)
        Data_RName.CopyBytesTo(res, Data_MName.Length)
        ' Numbers follow directly after the two names, in the same order as on the wire.
        mData.CopyTo(res, Data_MName.Length + Data_RName.Length)
        Return res
    End Function

    Friend Overrides Function DataFieldCount() As Integer
        Return 7
    End Function

    Friend Overrides Function DataToString(Index As Integer, Optional IDNAware As Boolean = True) As String
        Select Case Index
            Case 0
                Return Data_MName.ToString(IDNAware)
            Case 1
                Return Data_RName.ToEmail(IDNAware)
            Case 2
                Return mData.GetUInt32(0).ToString
            Case 3 To 6
                ' Fields 3 to 6 map to offsets 4, 8, 12 and 16; for example, Index 5 gives
                ' (5-3)*4+4 = 12, the expire value.
                Return mData.GetInt32((Index - 3) * 4 + 4).ToString
        End Select
        Throw New ArgumentException("Invalid data field index")
    End Function

    Friend Overrides Function TryParseStringData(values() As String, Optional IDNAware As Boolean = True) As Boolean
        ' Order is MName, RName, serial, refresh, retry, expire, minimum, the same order
        ' DataToString uses.
        If values.Length <> 7 Then Return False
        Dim Doms(1) As DomName
        Dim serial As UInt32
        Dim v(3) As Integer

        If Not DomName.TryParse(values(0), Doms(0), IDNAware) Then Return False
        If Not DomName.TryParseEmail(values(1), Doms(1), IDNAware) Then Return False
        If Not UInt32.TryParse(values(2), serial) Then Return False
        For i = 0 To 3
            ' The four timers go through the TTL parser, while the serial accepts only a plain
            ' unsigned number.
            If Not DNSUtil.TryParseTTL(values(3 + i), v(i)) Then Return False
        Next
        ' All seven values parsed, so the record can now change; any earlier failure leaves it
        ' untouched.
        Data_MName = Doms(0)
        Data_RName = Doms(1)
        mData.SetInt(0, serial)
        For i = 0 To 3
            mData.SetInt(4 + i * 4, v(i))
        Next
        Return True
    End Function

End Class

''' <summary>
''' Holds one domain name for any type passed to the constructor; MG and MR treat the name as a
''' mailbox in text form.
''' </summary>
Friend Class DNSRec_like_NS
    Inherits DNSRecord

    Friend Data_Dom As DomName

    Friend Sub New(Type As DNSRecType)
        Me.Type = Type
    End Sub

    Friend Overrides Function DataLength() As Integer
        Return Data_Dom.Length
    End Function

    Friend Overrides Function DataToListFormat(IDNAware As Boolean) As String
        Select Case Type
            Case DNSRecType.MG, DNSRecType.MR
                Return Data_Dom.ToEmail(IDNAware)
            Case Else
                Return Data_Dom.ToString(IDNAware)
        End Select
    End Function

    Protected Overrides Function DataEquals(other As DNSRecord) As Boolean
        Dim data = CType(other, DNSRec_like_NS)
        Return Data_Dom = data.Data_Dom
    End Function

    Friend Overrides Function DataToMF() As String
        Return Data_Dom.ToMFRecData
    End Function

    Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
        ' Empty data is rejected before reading, since a name needs at least one byte.
        If rdr.Remaining <= 0 Then Return False
        Return rdr.TryReadDomain(Data_Dom, False)
    End Function

    Friend Overrides Function PackData(packer As IDNSDataPacker) As Boolean
        ' Types numerically below RP pass True and the rest pass False, so the flag depends on
        ' where the type sits in the enum.
        Return packer.AppendDomain(Data_Dom, Type < DNSRecType.RP)
    End Function

    Friend Overrides Function GetDataHashCode() As Integer
        ' Hashes only the name, matching DataEquals, which compares only the name.
        Return Data_Dom.GetHashCode
    End Function

    Friend Overrides Function GetDataCanonical() As Byte()
        Return Data_Dom.GetBytes
    End Function

    Friend Overrides Function DataFieldCount() As Integer
        Return 1
    End Function

    Friend Overrides Function DataToString(Index As Integer, Optional IDNAware As Boolean = True) As String
        If Index <> 0 Then Throw New ArgumentException("Invalid data field index")
        Select Case Type
            Case DNSRecType.MG, DNSRecType.MR
                Return Data_Dom.ToEmail(IDNAware)
            Case Else
                Return Data_Dom.ToString(IDNAware)
        End Select
    End Function

    Friend Overrides Function TryParseStringData(values() As String, Optional IDNAware As Boolean = True) As Boolean
        If values.Length <> 1 Then Return False
        Select Case Type
            Case DNSRecType.MG, DNSRecType.MR
                ' On failure, Data_Dom may already have been written by the parser, unlike the
                ' multi-field classes that parse into locals first.
                Return DomName.TryParseEmail(values(0), Data_Dom, IDNAware)
            Case Else
                Return DomName.TryParse(values(0), Data_Dom, IDNAware)
        End Select
    End Function

End Class

Friend Class DNSRec_ALIAS
    Inherits DNSRecord

    ''' <summary>
    ''' The record type the alias answers for, stored on the wire as a 16-bit number ahead of
    ''' ForName.
    ''' </summary>
    Friend ForType As DNSRecType
    Friend ForName As DomName

    Public Sub New()
        Type = DNSRecType.ALIAS
    End Sub

    Protected Overrides Function DataEquals(other As DNSRecord) As Boolean
        Dim rec As DNSRec_ALIAS = other
        If rec.ForType <> ForType Then Return False
        Return rec.ForName = ForName
    End Function

    Friend Overrides Function DataLength() As Integer
        ' Two bytes for the type code plus the name.
        Return 2 + ForName.Length
    End Function

    Friend Overrides Function DataToListFormat(IDNAware As Boolean) As String
        Return DataToMF()
    End Function

    Friend Overrides Function DataToMF() As String
        ' The type's mnemonic name comes first, then the target name.
        Return ModuleDNSRecTypes.Name(ForType) & " " & ForName.ToMFRecData
    End Function

    Friend Overrides Function GetDataCanonical() As Byte()
        ' Upper bound 2 + Length - 1 gives exactly 2 + Length bytes: the type code, then the name.
        Dim res(2 + ForName.Length - 1) As Byte
        res.SetInt(0, CUShort(ForType))
        ForName.CopyBytesTo(res, 2)
        Return res
    End Function

    Friend Overrides Function PackData(packer As IDNSDataPacker) As Boolean
        If Not packer.AppendUInt16(CUShort(ForType)) Then Return False
        ' Unlike SOA, this always passes False for the name flag, whatever the type.
        Return packer.AppendDomain(ForName, False)
    End Function

    Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
        ' Two bytes for the type and at least one for the name.
        If rdr.Remaining < 2 + 1 Then Return False
        ForType = CType(rdr.ReadUInt16(), DNSRecType)
        ' ALIAS, CNAME and SOA are refused as target types; ForType has already been overwritten
        ' when this returns False.
        If ForType = DNSRecType.ALIAS OrElse ForType = DNSRecType.CNAME OrElse ForType = DNSRecType.SOA Then Return False
        Return rdr.TryReadDomain(ForName, False)
    End Function
End Class

''' <summary>
''' Holds a 16-bit preference and a domain name for the type given to the constructor.
''' </summary>
Friend Class DNSRec_like_MX
    Inherits DNSRecord

    Friend Data_Pref As UInt16
    Friend Data_Dom As DomName

    Friend Sub New(Type As DNSRecType)
        Me.Type = Type
    End Sub

    Friend Overrides Function DataLength() As Integer
        Return Data_Dom.Length + 2
    End Function

    Friend Overrides Function DataToListFormat(IDNAware As Boolean) As String
        ' Preference in brackets then the name; preference 10 and mail.example.com give "[10]
        ' mail.example.com".
        Return "[" & Data_Pref & "] " & Data_Dom.ToString(IDNAware)
    End Function

    Protected Overrides Function DataEquals(other As DNSRecord) As Boolean
        Dim data = CType(other, DNSRec_like_MX)
        If Data_Pref <> data.Data_Pref Then Return False
        Return Data_Dom = data.Data_Dom
    End Function

    Friend Overrides Function DataToMF() As String
        Return Data_Pref.ToString & " " & Data_Dom.ToMFRecData
    End Function

    Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
        ' Two bytes for the preference and at least one for the name.
        If rdr.Remaining < 2 + 1 Then Return False
        Data_Pref = rdr.ReadUInt16
        Return rdr.TryReadDomain(Data_Dom, False)
    End Function

    Friend Overrides Function PackData(packer As IDNSDataPacker) As Boolean
        If Not packer.AppendUInt16(Data_Pref) Then Return False
        Return packer.AppendDomain(Data_Dom, Type < DNSRecType.RP)
    End Function

    Friend Overrides Function GetDataCanonical() As Byte()
        ' Upper bound Length + 1 gives Length + 2 bytes: the preference at 0 and the name from
        ' offset 2.
        Dim res(Data_Dom.Length + 1) As Byte
        res.SetInt(0, Data_Pref)
        Data_Dom.CopyBytesTo(res, 2)
        Return res
    End Function

    Friend Overrides Function DataFieldCount() As Integer
        Return 2
    End Function

    Friend Overrides Function DataToString(Index As Integer, Optional IDNAware As Boolean = True) As String
        Select Case Index
            Case 0
                Return Data_Pref.ToString
            Case 1
                Return Data_Dom.ToString(IDNAware)
        End Select
        Throw New ArgumentException("Invalid data field index")
    End Function

    Friend Overrides Function TryParseStringData(values() As String, Optional IDNAware As Boolean = True) As Boolean
        If values.Length <> 2 Then Return False
        Dim pref As UInt16
        Dim Dom As DomName
        ' Values above 65535 or below 0 fail here, and the record is left unchanged.
        If Not UInt16.TryParse(values(0), pref) Then Return False
        If Not DomName.TryParse(values(1), Dom, IDNAware) Then Return False
        Data_Pref = pref
        Data_Dom = Dom
        Return True
    End Function

End Class

''' <summary>
''' Holds two names; the first is always a mailbox, and the second is a plain domain for RP but a
''' mailbox for the other types.
''' </summary>
Friend Class DNSRec_like_RP
    Inherits DNSRecord

    Friend Data_Dom1, Data_Dom2 As DomName

    Friend Sub New(Type As DNSRecType)
        Me.Type = Type
    End Sub

    Friend Overrides Function DataLength() As Integer
        Return Data_Dom1.Length + Data_Dom2.Length
    End Function

    Friend Overrides Function DataToListFormat(IDNAware As Boolean) As String
        If Type = DNSRecType.RP Then
            ' A root second name is left out of the list text, though DataToMF still writes both
            ' names.
            Return Data_Dom1.ToEmail(IDNAware) & If(Data_Dom2.IsRoot, "", " " & Data_Dom2.ToString(IDNAware))
        Else
            Return Data_Dom1.ToEmail(IDNAware) & If(Data_Dom2.IsRoot, "", " " & Data_Dom2.ToEmail(IDNAware))
        End If
    End Function

    Protected Overrides Function DataEquals(other As DNSRecord) As Boolean
        Dim r As DNSRec_like_RP = other
        If Not Data_Dom1 = r.Data_Dom1 Then Return False
        Return Data_Dom2 = r.Data_Dom2
    End Function

    Friend Overrides Function DataToMF() As String
        Return Data_Dom1.ToMFRecData & " " & Data_Dom2.ToMFRecData
    End Function

    Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
        ' No length check up front; TryReadDomain decides whether each name fits.
        If Not rdr.TryReadDomain(Data_Dom1, False) Then Return False
        Return rdr.TryReadDomain(Data_Dom2, False)
    End Function

    Friend Overrides Function PackData(packer As IDNSDataPacker) As Boolean
        ' For RP itself the comparison is False, so both names get the False flag.
        If Not packer.AppendDomain(Data_Dom1, Type < DNSRecType.RP) Then Return False
        Return packer.AppendDomain(Data_Dom2, Type < DNSRecType.RP)
    End Function

    Friend Overrides Function GetDataCanonical() As Byte()
        ' Upper bound minus one gives exactly the two name lengths, copied back to back.
        Dim res(Data_Dom1.Length + Data_Dom2.Length - 1) As Byte
        Data_Dom1.CopyBytesTo(res, 0)
        Data_Dom2.CopyBytesTo(res, Data_Dom1.Length)
        Return res
    End Function

    Friend Overrides Function DataFieldCount() As Integer
        Return 2
    End Function

    Friend Overrides Function DataToString(Index As Integer, Optional IDNAware As Boolean = True) As String
        Select Case Index
            Case 0
                Return Data_Dom1.ToEmail(IDNAware)
            Case 1
                If Type = DNSRecType.RP Then
                    Return Data_Dom2.ToString(IDNAware)
                Else
                    Return Data_Dom2.ToEmail(IDNAware)
                End If
        End Select
        Throw New ArgumentException("Invalid data field index")
    End Function

    Friend Overrides Function TryParseStringData(values() As String, Optional IDNAware As Boolean = True) As Boolean
        If values.Length <> 2 Then Return False
        Dim Dom(1) As DomName
        ' The first value is always a mailbox; the second follows the same RP/mailbox rule as
        ' DataToString.
        If Not DomName.TryParseEmail(values(0), Dom(0), IDNAware) Then Return False
        If Type = DNSRecType.RP Then
            If Not DomName.TryParse(values(1), Dom(1), IDNAware) Then Return False
        Else
            If Not DomName.TryParseEmail(values(1), Dom(1), IDNAware) Then Return False
        End If
        ' Both names parsed, so they are stored together; a failure above changes neither field.
        Data_Dom1 = Dom(0)
        Data_Dom2 = Dom(1)
        Return True
    End Function

End Class
