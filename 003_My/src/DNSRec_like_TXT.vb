' Keeps text-like records as the raw run of length-prefixed strings, each a length byte followed
' by that many bytes. Every reader walks the run by jumping length + 1 bytes, so Data must end
' exactly on a string boundary, which the parser checks before storing.
Imports WelviLix.SimpleDNS

Friend Class DNSRec_like_TXT
Inherits DNSRec_BinData

Friend Function TxtCount() As Integer
    Dim i = 0, p As Integer = 0
    Do While i < Data.Length
        ' For Data {2, x, y, 0} the walk lands at 3 and then at 4, counting two strings, the
        ' second of them empty.
        i += Data(i) + 1
        p += 1
    Loop
    Return p
End Function

Friend Overrides Function DataToListFormat(IDNAware As Boolean) As String
    Dim s = ""
    Dim i = 0
    Do While i < Data.Length
        If s.Length > 0 Then s &= " "
        s &= """" & DNSCharStr.FromBytes(Data, i + 1, Data(i)).ToString() & """"
        i += Data(i) + 1
    Loop
    Return s
End Function

Public Function Data_CharStr(Index As Integer) As DNSCharStr
    Dim o = 0
    For i = 0 To Index - 1
        o += Data(o) + 1
    Next
    Return DNSCharStr.FromBytes(Data, o + 1, Data(o))
End Function

Friend Sub New(Type As DNSRecType)
    MyBase.New(Type)
End Sub

Friend Overrides Function DataToMF() As String
    Dim os As New Text.StringBuilder
    Dim o = 0
    ' The body runs before the test, so this expects Data to hold at least one string.
    Do
        If o > 0 Then os.Append(" ")
        DNSCharStr.FromBytes(Data, o + 1, Data(o)).ToMF(os)
        o += Data(o) + 1
    Loop While o < Data.Length
    Return os.ToString
End Function

Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
    Dim oldp = rdr.CurPos
    Dim cnt As Integer = 0
    Do While rdr.Remaining > 0
        Dim l = rdr.ReadByte()
        ' A length byte that runs past the end rejects the record before anything is stored.
        If l > rdr.Remaining() Then Return False
        rdr.Skip(l)
        cnt += 1
    Loop
    Select Case Type
        ' X25 needs exactly one string, HINFO exactly two, ISDN one or two, and every other type
        ' at least one.
        Case DNSRecType.X25 : If cnt <> 1 Then Return False
        Case DNSRecType.HINFO : If cnt <> 2 Then Return False
        Case DNSRecType.ISDN : If cnt < 1 OrElse cnt > 2 Then Return False
        Case Else : If cnt = 0 Then Return False
    End Select
    ' After validation the reader rewinds and copies the whole run as Data.
    rdr.CurPos = oldp
    Data = rdr.ReadBytes(rdr.Remaining)
    Return True
End Function

End Class
