' Serves each record type whose data is one name, with the type set by the constructor. MG and MR
' names are listed as email addresses, and every other type is listed as a plain name.
Imports WelviLix.SimpleDNS

Friend Class DNSRec_like_NS
Inherits DNSRecord

Friend Data_Dom As DomName

Friend Sub New(Type As DNSRecType)
    Me.Type = Type
End Sub

Friend Overrides Function DataLength() As Integer
    Return Data_Dom.Length()
End Function

Friend Overrides Function DataToListFormat(IDNAware As Boolean) As String
    Select Case Type
        Case DNSRecType.MG, DNSRecType.MR : Return Data_Dom.ToEmail(IDNAware)
        Case Else : Return Data_Dom.ToString(IDNAware)
    End Select
End Function

Protected Overrides Function DataEquals(other As DNSRecord) As Boolean
    Return Data_Dom = CType(other, DNSRec_like_NS).Data_Dom
End Function

Friend Overrides Function DataToMF() As String
    Return Data_Dom.ToMFRecData()
End Function

Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
    If rdr.Remaining() <= 0 Then Return False
    Return rdr.TryReadDomain(Data_Dom, False)
End Function
Friend Overrides Function PackData(packer As IDNSDataPacker) As Boolean
    ' As for MX-like records, the flag is True only for types numbered below 17.
    Return packer.AppendDomain(Data_Dom, CInt(Type) < 17)
End Function
''' <summary>
''' Hashing the name alone fits DataEquals, which compares only the name.
''' </summary>
Friend Overrides Function GetDataHashCode() As Integer
    Return Data_Dom.GetHashCode()
End Function
Friend Overrides Function GetDataCanonical() As Byte()
    Return Data_Dom.GetBytes()
End Function
End Class
