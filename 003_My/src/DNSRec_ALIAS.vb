' Holds an ALIAS record as a record type plus a target name, written on the wire as a 16-bit type
' followed by the name. Size, canonical bytes and packing all use that same order.
Imports WelviLix.SimpleDNS

Class DNSRec_ALIAS
Inherits DNSRecord

''' <summary>
''' The type of the other RR pointed to by this RR
''' </summary>
Friend ForType As DNSRecType
''' <summary>
''' The name for which the other RR is looked up
''' </summary>
Friend ForName As DomName

Sub New()
    MyBase.New()
    Type = DNSRecType.ALIAS
End Sub

Protected Overrides Function DataEquals(other As DNSRecord) As Boolean
    ' The cast assumes other is also an ALIAS record.
    Dim alias_o = CType(other, DNSRec_ALIAS)
    If alias_o.ForType <> ForType Then Return False
    Return alias_o.ForName = ForName
End Function

Friend Overrides Function DataLength() As Integer
    Return 2 + ForName.Length()
End Function

Friend Overrides Function DataToListFormat(IDNAware As Boolean) As String
    Return DataToMF()
End Function

Friend Overrides Function DataToMF() As String
    Return ModuleDNSRecTypes.Name(ForType) & " " & ForName.ToMFRecData()
End Function

Friend Overrides Function GetDataCanonical() As Byte()
    ' Upper bound 1 + name length gives 2 bytes for the type plus the name.
    Dim rv(1 + ForName.Length()) As Byte
    rv.SetInt(0, CUShort(ForType))
    ForName.CopyBytesTo(rv, 2)
    Return rv
End Function

Friend Overrides Function PackData(packer As IDNSDataPacker) As Boolean
    ' The type goes first, matching the layout that GetDataCanonical and TryParseMsgData use.
    If Not packer.AppendUInt16(CUShort(ForType)) Then Return False
    Return packer.AppendDomain(ForName, False)
End Function

Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
    ' Three bytes is the 2-byte type plus at least one byte of name; ANY, CNAME and DNAME are then
    ' rejected as targets.
    If rdr.Remaining() < 3 Then Return False
    ForType = rdr.ReadUInt16()
    Select Case ForType
        Case DNSRecType.ANY, DNSRecType.CNAME, DNSRecType.DNAME : Return False
        Case Else
            Return rdr.TryReadDomain(ForName, False)
    End Select
End Function

End Class
