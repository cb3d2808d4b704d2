' Holds an A6 record's data as one byte array: a prefix-length byte, then the trailing bytes of an
' IPv6 address suffix, then the prefix name in wire form when the prefix length is above zero. The
' suffix width is (135 - prefix length) >> 3 bytes, which is the bits after the prefix rounded up
' to whole bytes. Each place that locates the suffix or the name recomputes that width from the
' prefix length, so Data(0) must be set before the rest is read.
Imports System.Net
Imports System.Net.Sockets
Imports WelviLix.SimpleDNS

Class DNSRec_A6
Inherits DNSRec_BinData

Friend Sub New()
    MyBase.New(DNSRecType.A6)
End Sub

Friend Overrides Function DataToListFormat(IDNAware As Boolean) As String
    Dim s = "[" & Data(0).ToString() & "]"
    ' The suffix is left out at prefix length 128 and the name at prefix length 0, matching the
    ' stored layout.
    If Data(0) < 128 Then s &= " " & Data_AddrSuffix.ToString()
    If Data(0) > 0 Then s &= " " & Data_PrefixName.ToString(IDNAware)
    Return s
End Function

Friend Function TrySetData(PrefixLen As Byte, AddrSuffix As IPAddress, PrefixName As DomName) As Boolean
    If PrefixLen > 128 Then Return False
    If PrefixLen < 128 AndAlso AddrSuffix.AddressFamily <> AddressFamily.InterNetworkV6 Then Return False
    ' VB shifts after subtracting, so 64 gives 71 >> 3 = 8 suffix bytes, 0 gives 16 and 128 gives
    ' 0.
    Dim siz = 135 - PrefixLen >> 3
    Dim dlen = 1 + siz
    If PrefixLen > 0 Then dlen += PrefixName.Length()
    ReDim Data(dlen - 1)
    Data(0) = PrefixLen
    ' Only the last siz bytes of the 16-byte address are kept and its leading bytes are dropped.
    If siz > 0 Then Array.Copy(AddrSuffix.GetAddressBytes(), 16 - siz, Data, 1, siz)
    If PrefixLen > 0 Then PrefixName.CopyBytesTo(Data, 1 + siz)
    Return True
End Function

Public ReadOnly Property Data_PrefixLen As Byte
    Get
        Return Data(0)
    End Get
End Property

Public ReadOnly Property Data_AddrSuffix As IPAddress
    Get
        Dim siz = 135 - Data(0) >> 3
        Dim buf(15) As Byte
        Array.Clear(buf, 0, 16)
        ' The suffix is right-aligned in a zeroed 16-byte buffer, so the dropped leading bytes
        ' read back as zero.
        Array.Copy(Data, 1, buf, 16 - siz, siz)
        Return New IPAddress(buf)
    End Get
End Property

Public ReadOnly Property Data_AddrSuffixIPv6 As SdnsIPv6
    Get
        Dim siz = 135 - Data(0) >> 3
        Dim buf(15) As Byte
        Array.Clear(buf, 0, 16)
        Array.Copy(Data, 1, buf, 16 - siz, siz)
        Return New SdnsIPv6(buf)
    End Get
End Property

Public ReadOnly Property Data_PrefixName As DomName
    Get
        If Data(0) = 0 Then Return DomName.Root
        Dim siz = 135 - Data(0) >> 3
        Return DomName.FromBytes(Data, 1 + siz, Data.Length - siz - 1)
    End Get
End Property

Friend Overrides Function DataToMF() As String
    Dim s = Data(0).ToString
    If Data(0) < 128 Then s &= " " & Data_AddrSuffix.ToString()
    If Data(0) > 0 Then
        s &= " " & Data_PrefixName.ToMFRecData()
    End If
    Return s
End Function

Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
    If rdr.Remaining() < 2 Then Return False
    Dim PrefixLen = rdr.ReadByte()
    If PrefixLen = 0 Then
        If rdr.Remaining() < 16 Then Return False
        ' Prefix length 0 has no name, so the reader steps back and stores the prefix byte with
        ' the full 16-byte suffix as 17 bytes.
        rdr.CurPos -= 1
        Data = rdr.ReadBytes(17)
        Return True
    End If
    If PrefixLen > 128 Then Return False
    Dim siz = 135 - PrefixLen >> 3
    If rdr.Remaining() < siz + 1 Then Return False
    Dim buf1 = rdr.ReadBytes(siz)
    Dim PrefixName As DomName
    If Not rdr.TryReadDomain(PrefixName, False) Then Return False
    ' Upper bound siz + name length makes room for one prefix byte, siz suffix bytes and the name.
    ReDim Data(siz + PrefixName.Length())
    Data(0) = PrefixLen
    buf1.CopyTo(Data, 1)
    PrefixName.CopyBytesTo(Data, 1 + siz)
    Return True
End Function

End Class
