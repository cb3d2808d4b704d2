' Two binary-data DNS record types, each keeping its RDATA as one byte array in Data. The NAPTR
' type lays Data out as order and preference (two bytes each), then three length-prefixed
' character strings (flags, services, regexp), then the replacement name's bytes. Its properties
' and DataToListFormat find each field by stepping over the length bytes before it, so every
' writer of Data must keep that layout. TryParseMsgData fills Data from a packet and SetData from
' separate values. The NSAP type keeps its RDATA whole and shows it as hex.
Imports WelviLix.SimpleDNS
Imports System
Imports System.Globalization
Imports System.Text

Friend Class DNSRec_NAPTR
    Inherits DNSRec_BinData
    Friend Sub New()
        MyBase.New(DNSRecType.NAPTR)
    End Sub
    Friend Overrides Function DataToListFormat(ByVal IDNAware As Boolean) As String
        Dim pos As Integer
        Dim ret, regexp As String

        ' Data(4) is the flags length, so the flags start at 5; with flags "U" (length 1), the
        ' services length byte sits at 6.
        ret = Data.GetUInt16(0).ToString & ", " & Data.GetUInt16(2).ToString & ", """ & _
            DNSCharStr.FromBytes(Data, 5, CInt(Data(4))).ToString & """, "

        pos = 5 + CInt(Data(4))
        ret &= """" & DNSCharStr.FromBytes(Data, pos + 1, CInt(Data(pos))).ToString & """, "

        pos += CInt(Data(pos)) + 1
        regexp = DNSCharStr.FromBytes(Data, pos + 1, CInt(Data(pos))).ToString
        ret &= """" & regexp & """"
        ' The replacement is listed only when the regexp is empty, because SetData stores the root
        ' name whenever a regexp is present.
        If regexp.Length = 0 Then
            pos += CInt(Data(pos)) + 1
            ret &= ", " & DomName.FromBytes(Data, pos, Data.Length - pos).ToString(IDNAware)
        End If
        Return ret
    End Function

    Private Sub SetData(ByVal Order As UInt16, ByVal Preference As UInt16, _
                ByVal Flags As DNSCharStr, ByVal Services As DNSCharStr, _
                ByVal RegExp As DNSCharStr, ByVal Replacement As DomName)
        Dim pos As Integer

        ' A nonempty regexp forces the root name as the replacement, so the two fields never both
        ' carry content.
        If RegExp.Length > 0 Then Replacement = DomName.Root

        ' The upper bound 6 plus the lengths gives an array of 7 fixed bytes (two UInt16 values
        ' and three length bytes), plus the three strings and the name.
        ReDim Data(6 + Flags.Length + Services.Length + RegExp.Length + Replacement.Length)
        Data.SetInt(0, Order)
        Data.SetInt(2, Preference)
        pos = 4
        Data(pos) = CByte(Flags.Length)
        Flags.CopyBytes(Data, pos + 1)
        pos += Flags.Length + 1
        Data(pos) = CByte(Services.Length)
        Services.CopyBytes(Data, pos + 1)
        pos += Services.Length + 1
        Data(pos) = CByte(RegExp.Length)
        RegExp.CopyBytes(Data, pos + 1)
        pos += RegExp.Length + 1
        Replacement.CopyBytesTo(Data, pos)
    End Sub
    Public ReadOnly Property Data_Order() As UInt16
        Get
            Return Data.GetUInt16(0)
        End Get
    End Property
    Public ReadOnly Property Data_Preference() As UInt16
        Get
            Return Data.GetUInt16(2)
        End Get
    End Property
    Public ReadOnly Property Data_Flags() As DNSCharStr
        Get
            Return DNSCharStr.FromBytes(Data, 5, CInt(Data(4)))
        End Get
    End Property
    Public ReadOnly Property Data_Services() As DNSCharStr
        Get
            Dim pos As Integer

            pos = 5 + CInt(Data(4))
            Return DNSCharStr.FromBytes(Data, pos + 1, CInt(Data(pos)))
        End Get
    End Property
    Public ReadOnly Property Data_RegExp() As DNSCharStr
        Get
            Dim pos As Integer

            pos = 5 + CInt(Data(4))
            pos += CInt(Data(pos)) + 1
            Return DNSCharStr.FromBytes(Data, pos + 1, CInt(Data(pos)))
        End Get
    End Property
    Public ReadOnly Property Data_Replacement() As DomName
        Get
            Dim pos As Integer

            ' Each step skips one length byte plus the string it counts, so this passes flags,
            ' services and regexp to reach the name.
            pos = 5 + CInt(Data(4))
            pos += CInt(Data(pos)) + 1
            pos += CInt(Data(pos)) + 1
            Return DomName.FromBytes(Data, pos, Data.Length - pos)
        End Get
    End Property
    Friend Overrides Function DataToMF() As String
        Return Data_Order & " " & Data_Preference & " " & Data_Flags.ToMFString & " " & _
            Data_Services.ToMFString & " " & Data_RegExp.ToMFString & " " & _
            Data_Replacement.ToMFRecData
    End Function
    Friend Overrides Function TryParseMsgData(ByVal rdr As DNSPacketReader) As Boolean
        Dim rd_start, pos As Integer
        Dim len As Integer
        Dim replacement As DomName

        ' Eight bytes is the smallest RDATA accepted: the seven fixed bytes and at least one byte
        ' for the name.
        If rdr.Remaining < 8 Then Return False
        rd_start = rdr.CurPos

        rdr.Skip(4)

        ' Only the bounds of the three strings are checked here; their bytes are copied after the
        ' name is read.
        For i = 1 To 3
            If rdr.Remaining < 1 Then Return False
            len = CInt(rdr.ReadByte)
            If rdr.Remaining < len Then Return False
            rdr.Skip(len)
        Next

        If rdr.Remaining < 1 Then Return False
        pos = rdr.CurPos
        If Not rdr.TryReadDomain(replacement, False) Then Return False
        ' Data becomes the fixed part taken from the message, followed by the bytes of the name as
        ' TryReadDomain returned it, not the message's own bytes for the name.
        ReDim Data(pos - rd_start + replacement.Length - 1)
        ' The reader is rewound so that the fixed part can be copied in one read.
        rdr.CurPos = rd_start
        rdr.ReadBytesTo(Data, 0, pos - rd_start)
        replacement.CopyBytesTo(Data, pos - rd_start)
        Return True
    End Function
End Class
Friend Class DNSRec_NSAP
    Inherits DNSRec_BinData
    Friend Sub New()
        MyBase.New(DNSRecType.NSAP)
    End Sub
    Friend Overrides Function DataToListFormat(ByVal IDNAware As Boolean) As String
        Return Data.ToHex
    End Function
    Friend Overrides Function DataToMF() As String
        Return "0x" & Data.ToHex
    End Function
    Friend Overrides Function TryParseMsgData(ByVal rdr As DNSPacketReader) As Boolean
        ' Empty RDATA is rejected; otherwise everything left in the reader becomes Data.
        If rdr.Remaining <= 0 Then Return False
        Data = rdr.ReadBytes(rdr.Remaining)
        Return True
    End Function
End Class
