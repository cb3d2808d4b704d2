' Implements record data for ATMA, NAPTR and NSAP records on top of the inherited Data byte array.
' Data holds the record's data in wire layout and is the only state each class keeps. Every
' display method (list format, master-file format and indexed DataToString) decodes Data again on
' each call, either by fixed offsets or by walking length bytes. DataFieldCount tells callers how
' many indexes DataToString accepts. Data is filled either from a message by TryParseMsgData or
' from text fields by TryParseStringData, and both return False for malformed input.
Imports System.Runtime.InteropServices
Imports WelviLix.SimpleDNS


''' <summary>
''' Byte 0 holds the address format and the remaining bytes hold the address. The address is shown
''' as hex when the format is 0 (NSAP) and as ASCII text when it is 1 (E.164).
''' </summary>
Friend Class DNSRec_ATMA
    Inherits DNSRec_BinData

    Sub New()
        MyBase.New(WelviLix.SimpleDNS.DNSRecType.ATMA)
    End Sub

    Friend Overrides Function DataToListFormat(ByVal IDNAware As Boolean) As String
        ' Tests only the low bit of the format byte. Because TryParseMsgData masks that byte and
        ' TryParseStringData accepts only 0 or 1, this gives the same result as the Data(0) = 0
        ' tests used elsewhere.
        If (Data(0) And 1) = 0 Then
            Return "[NSAP] " & Data.ToHex(1, Data.Length - 1)
        Else
            Return "[E.164] " & System.Text.Encoding.ASCII.GetString(Data, 1, Data.Length - 1)
        End If
    End Function

    Public ReadOnly Property Data_Format() As Byte
        Get
            Return Data(0)
        End Get
    End Property

    Public ReadOnly Property Data_Address() As String
        Get
            If Data(0) = 0 Then
                Return Data.ToHex(1, Data.Length - 1)
            Else
                Return System.Text.Encoding.ASCII.GetString(Data, 1, Data.Length - 1)
            End If
        End Get
    End Property

    Friend Overrides Function DataToMF() As String
        If Data(0) = 0 Then
            Return Data.ToHex(1, Data.Length - 1)
        Else
            ' The master-file form marks an E.164 address with a leading plus sign and writes an
            ' NSAP address as bare hex.
            Return "+" & System.Text.Encoding.ASCII.GetString(Data, 1, Data.Length - 1)
        End If
    End Function

    Friend Overrides Function TryParseMsgData(ByVal rdr As DNSPacketReader) As Boolean
        ' At least the format byte must be present; an address of zero bytes is accepted.
        If rdr.Remaining < 1 Then Return False
        Data = rdr.ReadBytes(rdr.Remaining)
        ' Keeps only the low bit of the format byte, so any value read from the message is stored
        ' as 0 or 1.
        Data(0) = CByte(Data(0) And 1)
        Return True
    End Function

    Friend Overrides Function DataFieldCount() As Integer
        Return 2
    End Function

    Friend Overrides Function DataToString(ByVal Index As Integer, Optional ByVal IDNAware As Boolean = True) As String
        Select Case Index
            ' Field 0 is the format number in decimal and field 1 is the address text.
            Case 0 : Return Data(0).ToString
            Case 1
                If Data(0) = 0 Then
                    Return Data.ToHex(1, Data.Length - 1)
                Else
                    Return System.Text.Encoding.ASCII.GetString(Data, 1, Data.Length - 1)
                End If
            Case Else : Throw New ArgumentException("Invalid data field index")
        End Select
    End Function

    Friend Overrides Function TryParseStringData(ByVal values() As String, Optional ByVal IDNAware As Boolean = True) As Boolean
        ' The format must be 0 or 1. Format 0 parses the address as hex through
        ' DNSUtil.TryParseHex, and format 1 takes the trimmed text as ASCII.
        If values.Length <> 2 Then Return False
        Dim f As Byte
        If Not Byte.TryParse(values(0), f) Then Return False
        If f > 1 Then Return False
        Dim b As Byte()
        If f = 0 Then
            If Not DNSUtil.TryParseHex(values(1), b) Then Return False
        Else
            b = System.Text.Encoding.ASCII.GetBytes(values(1).Trim())
        End If
        ' The array is one byte longer than the address to hold the format byte, so a 5-byte
        ' address gives a 6-byte array.
        ReDim Data(b.Length)
        Data(0) = f
        Array.Copy(b, 0, Data, 1, b.Length)
        Return True
    End Function

End Class

''' <summary>
''' Layout: order at bytes 0-1 and preference at 2-3, then three length-prefixed strings (flags,
''' services, regexp) starting at offset 4, then the replacement name running to the end. Every
''' field after flags is found by walking length bytes from offset 4.
''' </summary>
Friend Class DNSRec_NAPTR
    Inherits DNSRec_BinData

    Friend Sub New()
        MyBase.New(WelviLix.SimpleDNS.DNSRecType.NAPTR)
    End Sub

    Friend Overrides Function DataToListFormat(ByVal IDNAware As Boolean) As String
        Dim s As String = GetUInt16(Data, 0).ToString & ", " & _
            GetUInt16(Data, 2).ToString & ", " & _
            """" & DNSCharStr.FromBytes(Data, 5, Data(4)).ToString & """, "
        ' Worked example: with flags "U" and services "E2U+sip", Data(4) is 1, so the services
        ' length byte is at 6 and its bytes at 7-13. The regexp length byte is then at 14, and
        ' with an empty regexp the replacement starts at 15.
        Dim p As Integer = 5 + Data(4)
        s &= """" & DNSCharStr.FromBytes(Data, p + 1, Data(p)).ToString & """, "
        p += Data(p) + 1
        Dim rx As String = DNSCharStr.FromBytes(Data, p + 1, Data(p)).ToString
        s &= """" & rx & """"
        ' The replacement is listed only when the regexp is empty, because SetData forces it to
        ' the root name whenever a regexp is present.
        If rx.Length = 0 Then
            p += Data(p) + 1
            s &= ", " & DomName.FromBytes(Data, p, Data.Length - p).ToString(IDNAware)
        End If
        Return s
    End Function

    Private Sub SetData(ByVal Order As UInt16, ByVal Preference As UInt16, _
                ByVal Flags As DNSCharStr, ByVal Services As DNSCharStr, _
                ByVal RegExp As DNSCharStr, ByVal Replacement As DomName)
        ' A non-empty regexp overrides the given replacement with the root name, so only one of
        ' the two carries information.
        If RegExp.Length > 0 Then
            Replacement = DomName.Root
        End If
        ' An upper bound of 6 + the lengths gives an array of 7 + the lengths bytes. That covers
        ' four bytes for the two numbers, three length bytes, and the full Replacement.Length.
        ReDim Data(6 + Flags.Length + Services.Length + RegExp.Length + Replacement.Length)
        SetInt(Data, 0, Order)
        SetInt(Data, 2, Preference)
        Dim p As Integer = 4
        Data(p) = CByte(Flags.Length)
        Flags.CopyBytes(Data, p + 1)
        p += Flags.Length + 1
        Data(p) = CByte(Services.Length)
        Services.CopyBytes(Data, p + 1)
        p += Services.Length + 1
        Data(p) = CByte(RegExp.Length)
        RegExp.CopyBytes(Data, p + 1)
        p += RegExp.Length + 1
        Replacement.CopyBytesTo(Data, p)
    End Sub

    Public ReadOnly Property Data_Order() As UInt16
        Get
            Return GetUInt16(Data, 0)
        End Get
    End Property

    Public ReadOnly Property Data_Preference() As UInt16
        Get
            Return GetUInt16(Data, 2)
        End Get
    End Property

    Public ReadOnly Property Data_Flags() As DNSCharStr
        Get
            Return DNSCharStr.FromBytes(Data, 5, Data(4))
        End Get
    End Property

    Public ReadOnly Property Data_Services() As DNSCharStr
        Get
            Dim p As Integer = 5 + Data(4)
            Return DNSCharStr.FromBytes(Data, p + 1, Data(p))
        End Get
    End Property

    Public ReadOnly Property Data_RegExp() As DNSCharStr
        Get
            Dim p As Integer = 5 + Data(4)
            p += Data(p) + 1
            Return DNSCharStr.FromBytes(Data, p + 1, Data(p))
        End Get
    End Property

    Public ReadOnly Property Data_Replacement() As DomName
        Get
            Dim p As Integer = 5 + Data(4)
            p += Data(p) + 1
            p += Data(p) + 1
            Return DomName.FromBytes(Data, p, Data.Length - p)
        End Get
    End Property

    Friend Overrides Function DataToMF() As String
        Return Data_Order.ToString & " " & Data_Preference.ToString & " " & _
            Data_Flags.ToMFString & " " & Data_Services.ToMFString & " " & _
            Data_RegExp.ToMFString & " " & Data_Replacement.ToMFRecData
    End Function

    Friend Overrides Function TryParseMsgData(ByVal rdr As DNSPacketReader) As Boolean
        ' At least eight bytes are needed: four numeric bytes, three length bytes and at least one
        ' byte of name.
        If rdr.Remaining < 8 Then Return False
        Dim start As Integer = rdr.CurPos
        rdr.Skip(4)
        ' Skips the flags, services and regexp strings by their length bytes, checking before each
        ' one that a length byte is present.
        For i As Integer = 1 To 3
            If rdr.Remaining < 1 Then Return False
            Dim p As Integer = rdr.ReadByte
            rdr.Skip(p)
        Next
        If rdr.Remaining < 1 Then Return False
        ' repstart marks where the name begins. After rewinding, everything before it is copied
        ' verbatim, and the name is then written from the parsed DomName, so the array ends with
        ' replacement.Length bytes of name.
        Dim repstart As Integer = rdr.CurPos
        Dim replacement As DomName = Nothing
        If Not rdr.TryReadDomain(replacement, False) Then Return False
        ReDim Data(repstart - start + replacement.Length - 1)
        rdr.CurPos = start
        rdr.ReadBytesTo(Data, 0, repstart - start)
        replacement.CopyBytesTo(Data, repstart - start)
        Return True
    End Function

    Friend Overrides Function DataFieldCount() As Integer
        Return 6
    End Function

    Friend Overrides Function DataToString(ByVal Index As Integer, Optional ByVal IDNAware As Boolean = True) As String
        Select Case Index
            Case 0 : Return GetUInt16(Data, 0).ToString
            Case 1 : Return GetUInt16(Data, 2).ToString
            Case 2 : Return DNSCharStr.FromBytes(Data, 5, Data(4)).ToString
            Case 3
                Dim p As Integer = 5 + Data(4)
                Return DNSCharStr.FromBytes(Data, p + 1, Data(p)).ToString
            Case 4
                Dim p As Integer = 5 + Data(4)
                p += Data(p) + 1
                Return DNSCharStr.FromBytes(Data, p + 1, Data(p)).ToString
            Case 5
                Dim p As Integer = 5 + Data(4)
                p += Data(p) + 1
                p += Data(p) + 1
                Return DomName.FromBytes(Data, p, Data.Length - p).ToString(IDNAware)
            Case Else : Throw New ArgumentException("Invalid data field index")
        End Select
    End Function

    Friend Overrides Function TryParseStringData(ByVal values() As String, Optional ByVal IDNAware As Boolean = True) As Boolean
        ' Takes order, preference, flags, services, regexp and an optional replacement. With only
        ' five values the replacement defaults to the root name.
        If values.Length < 5 Or values.Length > 6 Then Return False
        Dim lv(1) As UInt16
        Dim sv(2) As DNSCharStr
        For i As Integer = 0 To 1
            If Not UInt16.TryParse(values(i), lv(i)) Then Return False
        Next
        For i As Integer = 0 To 2
            sv(i) = DNSCharStr.Parse(values(i + 2))
        Next
        Dim rep As DomName
        If values.Length <> 6 Then
            rep = DomName.Root
        ElseIf Not DomName.TryParse(values(5), rep, IDNAware) Then
            Return False
        End If
        SetData(lv(0), lv(1), sv(0), sv(1), sv(2), rep)
        Return True
    End Function

End Class

''' <summary>
''' The data is an opaque byte string, handled only as hex and exposed as a single field.
''' </summary>
Friend Class DNSRec_NSAP
    Inherits DNSRec_BinData

    Friend Sub New()
        MyBase.New(WelviLix.SimpleDNS.DNSRecType.NSAP)
    End Sub

    Friend Overrides Function DataToListFormat(ByVal IDNAware As Boolean) As String
        Return Data.ToHex
    End Function

    Friend Overrides Function DataToMF() As String
        ' The master-file form adds a 0x prefix, while the list form and DataToString do not.
        Return "0x" & Data.ToHex
    End Function

    Friend Overrides Function TryParseMsgData(ByVal rdr As DNSPacketReader) As Boolean
        ' Empty data is rejected, and every remaining byte is taken as the address.
        If rdr.Remaining <= 0 Then Return False
        Data = rdr.ReadBytes(rdr.Remaining)
        Return True
    End Function

    Friend Overrides Function DataFieldCount() As Integer
        Return 1
    End Function

    Friend Overrides Function DataToString(ByVal Index As Integer, Optional ByVal IDNAware As Boolean = True) As String
        If Index <> 0 Then Throw New ArgumentException("Invalid data field index")
        Return Data.ToHex
    End Function

    Friend Overrides Function TryParseStringData(ByVal values() As String, Optional ByVal IDNAware As Boolean = True) As Boolean
        If values.Length <> 1 Then Return False
        ' Hex parsing writes straight into Data through the ByRef argument.
        Return DNSUtil.TryParseHex(values(0), Data)
    End Function

End Class
