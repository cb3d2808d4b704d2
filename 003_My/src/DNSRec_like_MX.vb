' Serves each record type made of a 16-bit preference and one name, with the type chosen by the
' constructor. Size, packing and canonical bytes all put the preference first.
Imports WelviLix.SimpleDNS

Friend Class DNSRec_like_MX
Inherits DNSRecord

Friend Data_Pref As UInt16
Friend Data_Dom As DomName

Friend Sub New(Type As DNSRecType)
    Me.Type = Type
End Sub

Friend Overrides Function DataLength() As Integer
    Return Data_Dom.Length() + 2
End Function

Friend Overrides Function DataToListFormat(IDNAware As Boolean) As String
    Return "[" & Data_Pref & "] " & Data_Dom.ToString(IDNAware)
End Function

Protected Overrides Function DataEquals(other As DNSRecord) As Boolean
    Dim mx = CType(other, DNSRec_like_MX)
    If Data_Pref <> mx.Data_Pref Then Return False
    Return Data_Dom = mx.Data_Dom
End Function

Friend Overrides Function DataToMF() As String
    Return Data_Pref.ToString() & " " & Data_Dom.ToMFRecData()
End Function

Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
    ' Three bytes is the preference plus at least one name byte.
    If rdr.Remaining() < 3 Then Return False
    Data_Pref = rdr.ReadUInt16()
    Return rdr.TryReadDomain(Data_Dom, False)
End Function

Friend Overrides Function PackData(packer As IDNSDataPacker) As Boolean
    If Not packer.AppendUInt16(Data_Pref) Then Return False
    ' The second flag is True only for types numbered below 17.
    Return packer.AppendDomain(Data_Dom, CInt(Type) < 17)
End Function

Friend Overrides Function GetDataCanonical() As Byte()
    ' Upper bound 1 + name length makes two bytes for the preference plus the name.
    Dim rv(1 + Data_Dom.Length()) As Byte
    rv.SetInt(0, Data_Pref)
    Data_Dom.CopyBytesTo(rv, 2)
    Return rv
End Function

End Class
