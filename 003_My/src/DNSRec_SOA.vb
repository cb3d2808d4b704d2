' Holds an SOA record as two names plus a fixed 20-byte block of five 32-bit numbers kept in wire
' order: serial, refresh, retry, expire and minimum at offsets 0, 4, 8, 12 and 16. The properties
' read and write that block in place. Parsing, packing and canonical output emit the two names
' before it.
Imports WelviLix.SimpleDNS

Friend Class DNSRec_SOA
Inherits DNSRecord

Friend Data_MName, Data_RName As DomName
''' <summary>
''' Upper bound 19 makes the 20-byte block, and its offsets are fixed by the properties below.
''' </summary>
Private mData(19) As Byte

Friend Sub New()
    MyBase.New()
    Type = DNSRecType.SOA
End Sub

Friend Overrides Function Clone() As Object
    Dim cln = MemberwiseClone()
    ' MemberwiseClone would leave both records sharing one block, so the copy gets its own array
    ' and setting a timer on one does not change the other.
    CType(cln, DNSRec_SOA).mData = CType(mData.Clone(), Byte())
    Return cln
End Function

Friend Overrides Function DataToListFormat(IDNAware As Boolean) As String
    Return Data_MName.ToString(IDNAware) & " [" & mData.GetUInt32(0) & "]"
End Function

Protected Overrides Function DataEquals(other As DNSRecord) As Boolean
    Dim soa = CType(other, DNSRec_SOA)
    If Not (Data_MName = soa.Data_MName) Then Return False
    If Not (Data_RName = soa.Data_RName) Then Return False
    ' All 20 bytes are compared, so any difference in serial or timers makes the records unequal.
    For i = 0 To 19
        If mData(i) <> soa.mData(i) Then Return False
    Next
    Return True
End Function

Public Property Data_Serial As ZoneSerial
    Get
        Return ZoneSerial.FromBytes(mData, 0)
    End Get
    Set(value As ZoneSerial)
        value.CopyBytesTo(mData, 0)
    End Set
End Property

Public Property Data_Refresh As Int32
    Get
        Return mData.GetInt32(4)
    End Get
    Set(value As Int32)
        mData.SetInt(4, value)
    End Set
End Property

Public Property Data_Retry As Int32
    Get
        Return mData.GetInt32(8)
    End Get
    Set(value As Int32)
        mData.SetInt(8, value)
    End Set
End Property

Public Property Data_Expire As Int32
    Get
        Return mData.GetInt32(12)
    End Get
    Set(value As Int32)
        mData.SetInt(12, value)
    End Set
End Property

Public Property Data_Minimum As Int32
    Get
        Return mData.GetInt32(16)
    End Get
    Set(value As Int32)
        mData.SetInt(16, value)
    End Set
End Property

Friend Overrides Function DataLength() As Integer
    Return Data_MName.Length() + Data_RName.Length() + 20
End Function

Friend Overrides Function DataToMF() As String
    ' The serial prints unsigned, while the four timers print as signed Int32 values.
    Dim s = Data_MName.ToMFRecData() & " " & Data_RName.ToMFRecData() & " " & mData.GetUInt32(0)
    For i = 4 To 19 Step 4
        s &= " " & mData.GetInt32(i)
    Next
    Return s
End Function

Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
    ' 22 is the 20-byte block plus one byte each for the shortest possible names. The check is
    ' repeated after the names because their real length is only known then.
    If rdr.Remaining() < 22 Then Return False
    If rdr.TryReadDomain(Data_MName, False) = False Then Return False
    If rdr.TryReadDomain(Data_RName, False) = False Then Return False
    If rdr.Remaining() < 20 Then Return False
    rdr.ReadBytesTo(mData, 0, 20)
    Return True
End Function

Friend Overrides Function PackData(packer As IDNSDataPacker) As Boolean
    If Not packer.AppendDomain(Data_MName, True) Then Return False
    If Not packer.AppendDomain(Data_RName, True) Then Return False
    Return packer.AppendBytes(mData)
End Function

Friend Overrides Function GetDataCanonical() As Byte()
    ' The upper bound adds 19, giving both name lengths plus 20 bytes.
    Dim rv(Data_MName.Length() + Data_RName.Length() + 19) As Byte
    Data_MName.CopyBytesTo(rv, 0)
    Data_RName.CopyBytesTo(rv, Data_MName.Length())
    mData.CopyTo(rv, Data_MName.Length() + Data_RName.Length())
    Return rv
End Function

End Class
