' Serves record types whose data is two names in a row, with the type set by the constructor.
' Parsing, packing and canonical output keep the first name ahead of the second.
Imports WelviLix.SimpleDNS

Friend Class DNSRec_like_RP
Inherits DNSRecord

Friend Data_Dom1, Data_Dom2 As DomName

Friend Sub New(Type As DNSRecType)
    Me.Type = Type
End Sub

Friend Overrides Function DataLength() As Integer
    Return Data_Dom1.Length() + Data_Dom2.Length()
End Function

Friend Overrides Function DataToListFormat(IDNAware As Boolean) As String
    If Type = DNSRecType.RP Then
        ' For RP the first name lists as an email and the second as a plain name, while other
        ' types show both as emails. A root second name is left out.
        Return Data_Dom1.ToEmail(IDNAware) & If(Data_Dom2.IsRoot(), "", " " & Data_Dom2.ToString(IDNAware))
    Else
        Return Data_Dom1.ToEmail(IDNAware) & If(Data_Dom2.IsRoot(), "", " " & Data_Dom2.ToEmail(IDNAware))
    End If
End Function

Protected Overrides Function DataEquals(other As DNSRecord) As Boolean
    Dim rp = CType(other, DNSRec_like_RP)
    If Not (Data_Dom1 = rp.Data_Dom1) Then Return False
    Return Data_Dom2 = rp.Data_Dom2
End Function

Friend Overrides Function DataToMF() As String
    Return Data_Dom1.ToMFRecData() & " " & Data_Dom2.ToMFRecData()
End Function

Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
    ' No length check comes first, so the record fails only if one of the two TryReadDomain calls
    ' fails.
    If rdr.TryReadDomain(Data_Dom1, False) = False Then Return False
    Return rdr.TryReadDomain(Data_Dom2, False)
End Function

Friend Overrides Function PackData(packer As IDNSDataPacker) As Boolean
    ' Both names use the same flag, which is True only for types numbered below 17.
    If packer.AppendDomain(Data_Dom1, CInt(Type) < 17) = False Then Return False
    Return packer.AppendDomain(Data_Dom2, CInt(Type) < 17)
End Function

Friend Overrides Function GetDataCanonical() As Byte()
    ' The upper bound subtracts 1, so the array is exactly the two name lengths added together.
    Dim rv(Data_Dom1.Length() + Data_Dom2.Length() - 1) As Byte
    Data_Dom1.CopyBytesTo(rv, 0)
    Data_Dom2.CopyBytesTo(rv, Data_Dom1.Length())
    Return rv
End Function

End Class
