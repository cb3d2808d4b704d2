' Stores an ATM address as a format byte followed by the address. An even format byte means NSAP
' bytes shown as hex, and an odd one means E.164 digits shown as ASCII, with a leading plus sign
' in master-file text.
Imports System.Text
Imports WelviLix.SimpleDNS

Class DNSRec_ATMA
Inherits DNSRec_BinData

Sub New()
    MyBase.New(DNSRecType.ATMA)
End Sub

Friend Overrides Function DataToListFormat(IDNAware As Boolean) As String
    If (Data(0) And 1) = 0 Then
        Return "[NSAP] " & Data.ToHex(1, Data.Length - 1)
    Else
        Return "[E.164] " & Encoding.ASCII.GetString(Data, 1, Data.Length - 1)
    End If
End Function

Public ReadOnly Property Data_Format As Byte
    Get
        Return Data(0)
    End Get
End Property

Public ReadOnly Property Data_Address As String
    Get
        If Data(0) = 0 Then
            Return Data.ToHex(1, Data.Length - 1)
        Else
            Return Encoding.ASCII.GetString(Data, 1, Data.Length - 1)
        End If
    End Get
End Property

Friend Overrides Function DataToMF() As String
    If Data(0) = 0 Then
        Return Data.ToHex(1, Data.Length - 1)
    Else
        Return "+" & Encoding.ASCII.GetString(Data, 1, Data.Length - 1)
    End If
End Function

Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
    If rdr.Remaining() < 1 Then Return False
    Data = rdr.ReadBytes(rdr.Remaining())
    ' Only the low bit of the format byte is kept, so after parsing it is 0 or 1 and the = 0 tests
    ' elsewhere agree with the bit test.
    Data(0) = Data(0) And 1
    Return True
End Function

End Class
