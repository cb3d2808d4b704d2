' Keeps a TLSA record as three one-byte fields followed by association data, printed in
' master-file text as three numbers and lowercase hex.
Imports WelviLix.SimpleDNS

Class DNSRec_TLSA
Inherits DNSRec_BinData

Sub New()
    MyBase.New(DNSRecType.TLSA)
    ReDim Data(2)
End Sub

Friend Overrides Function DataToListFormat(IDNAware As Boolean) As String
    Return DataToMF()
End Function

Friend Overrides Function DataToMF() As String
    Return Data(0) & " " & Data(1) & " " & Data(2) & " " & Data.SubBuf(3, -1).ToHex().ToLower()
End Function

Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
    ' All remaining bytes are taken before the length check.
    Data = rdr.ReadBytes(rdr.Remaining())
    Return Data.Length >= 3
End Function

End Class
