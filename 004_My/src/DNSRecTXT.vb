' Implements record data for two kinds of record: those whose data is a run of length-prefixed
' character strings (TXT-like types such as SPF, HINFO, X25 and ISDN), and SRV. Both classes keep
' the record data in the inherited Data byte array and rebuild every view from it on each call, by
' walking that array. The views are the list text, the master-file text, the indexed field strings
' and the typed properties, and Data is the only state either class keeps. TryParseMsgData fills
' Data from a message reader and TryParseStringData fills it from text fields. Each one validates
' its input first and assigns Data only when it succeeds, so one of them (or, for SRV, the
' property setters) must run before any field is read.
Imports System.Runtime.InteropServices
Imports WelviLix.SimpleDNS


''' <summary>
''' Data is a plain concatenation of character strings, each one a length byte followed by that many
''' bytes, with no count or terminator. The Type given to the constructor selects the per-type rules
''' on how many strings are allowed.
''' </summary>
Friend Class DNSRec_like_TXT
    Inherits DNSRec_BinData

    ''' <summary>
    ''' Counts strings by hopping from one length byte to the next. For bytes 3,'a','b','c',0,1,'x'
    ''' the position goes 0, 4, 5, 7 and the count is 3. An empty array gives 0.
    ''' </summary>
    Friend Function TxtCount() As Integer
        Dim pos As Integer = 0
        Dim cnt As Integer = 0
        While pos < Data.Length
            pos += Data(pos) + 1
            cnt += 1
        End While
        Return cnt
    End Function

    ''' <summary>
    ''' Puts each string in double quotes and separates them with single spaces, giving for example
    ''' "v=spf1" "-all".
    ''' </summary>
    Friend Overrides Function DataToListFormat(ByVal IDNAware As Boolean) As String
        Dim s As String = ""
        Dim i As Integer = 0
        While i < Data.Length
            If s.Length > 0 Then s &= " "
            Dim len As Byte = Data(i)
            s &= """" & DNSCharStr.FromBytes(Data, i + 1, len).ToString & """"
            i += len + 1
        End While
        Return s
    End Function

    ''' <summary>
    ''' Skips Index strings to reach the one at that zero-based position. Index must be below
    ''' TxtCount, because the range is checked only in DataToString.
    ''' </summary>
    Public Function Data_CharStr(ByVal Index As Integer) As DNSCharStr
        Dim pos As Integer = 0
        For i As Integer = 0 To Index - 1
            pos += Data(pos) + 1
        Next
        Return DNSCharStr.FromBytes(Data, pos + 1, Data(pos))
    End Function

    Friend Sub New(ByVal Type As DNSRecType)
        MyBase.New(Type)
    End Sub

    ''' <summary>
    ''' The Do loop runs its body before testing, so it expects at least one string. Both parsers
    ''' guarantee that for every type, because TryParseMsgData rejects a count of zero and
    ''' TryParseStringData emits at least one string per value.
    ''' </summary>
    Friend Overrides Function DataToMF() As String
        Dim sb As New System.Text.StringBuilder
        Dim i As Integer = 0
        Do
            If i > 0 Then sb.Append(" ")
            DNSCharStr.FromBytes(Data, i + 1, CInt(Data(i))).ToMF(sb)
            i += Data(i) + 1
        Loop While i < Data.Length
        Return sb.ToString
    End Function

    Friend Overrides Function TryParseMsgData(ByVal rdr As DNSPacketReader) As Boolean
        ' This first pass only validates: it walks the strings without keeping them, checking that
        ' each declared length fits in what is left.
        Dim start As Integer = rdr.CurPos
        Dim Count As Integer = 0
        While rdr.Remaining > 0
            Dim len As Integer = rdr.ReadByte()
            ' A length byte larger than the bytes remaining means a truncated string, so the whole
            ' record is rejected.
            If len > rdr.Remaining Then Return False
            rdr.Skip(len)
            Count += 1
        End While
        Select Case Type
            ' Each type has its own rule: X25 takes exactly one string, HINFO exactly two, ISDN
            ' one or two (the subaddress is optional), and all others at least one.
            Case DNSRecType.X25 : If Count <> 1 Then Return False
            Case DNSRecType.HINFO : If Count <> 2 Then Return False
            Case DNSRecType.ISDN : If Count < 1 OrElse Count > 2 Then Return False
            Case Else : If Count = 0 Then Return False
        End Select
        ' Rewinding is needed because the validation loop consumed the bytes; the whole remainder
        ' is then copied into Data in one read.
        rdr.CurPos = start
        Data = rdr.ReadBytes(rdr.Remaining)
        Return True
    End Function

    Friend Overrides Function DataFieldCount() As Integer
        Return TxtCount()
    End Function

    ''' <summary>
    ''' SPF is exposed as a single field. All its strings are joined with no separator, which undoes
    ''' the 255-byte splitting done by TryParseStringData, and any Index other than 0 throws.
    ''' </summary>
    Friend Overrides Function DataToString(ByVal Index As Integer, Optional ByVal IDNAware As Boolean = True) As String
        If Type = DNSRecType.SPF Then
            If Index <> 0 Then Throw New ArgumentException("Invalid data field index")
            Dim sb As New System.Text.StringBuilder(Data.Length - 1)
            Dim i As Integer = 0
            While i < Data.Length
                Dim len As Byte = Data(i)
                sb.Append(System.Text.Encoding.ASCII.GetString(Data, i + 1, len))
                i += len + 1
            End While
            Return sb.ToString
        Else
            ' Other types walk to the Index-th string and throw if the walk runs past the end, so
            ' valid indexes are 0 to TxtCount - 1.
            Dim header As Integer = 0
            Dim pos As Integer = 0
            Do While header < Index
                If pos >= Data.Length Then Throw New ArgumentException("Invalid data field index")
                header += 1
                pos += Data(pos) + 1
            Loop
            If pos >= Data.Length Then Throw New ArgumentException("Invalid data field index")
            Return DNSCharStr.FromBytes(Data, pos + 1, CInt(Data(pos))).ToString
        End If
    End Function

    Friend Overrides Function TryParseStringData(ByVal values() As String, Optional ByVal IDNAware As Boolean = True) As Boolean
        ' Each value becomes its own string or strings. HINFO and ISDN need exactly two values,
        ' X25 and SPF exactly one, and other types any positive number.
        If values.Length < 1 Then Return False
        Select Case Type
            Case DNSRecType.HINFO
                If values.Length <> 2 Then Return False
            Case DNSRecType.ISDN
                If values.Length <> 2 Then Return False
            Case DNSRecType.X25
                If values.Length <> 1 Then Return False
            Case DNSRecType.SPF
                If values.Length <> 1 Then Return False
        End Select
        Dim bs As New BABuilder
        Dim bb() As Byte
        For i As Integer = 0 To values.Length - 1
            bb = System.Text.Encoding.ASCII.GetBytes(values(i))
            ' A non-SPF value must fit within a single string's 255-byte limit, while an SPF value
            ' is split into chunks instead.
            If Type <> DNSRecType.SPF AndAlso bb.Length > 255 Then Return False
            ' An empty value still produces a zero-length string, so the number of values is kept.
            If bb.Length = 0 Then
                bs.Append(CByte(0))
            Else
                Dim p As Integer = 0
                ' Splits the value into 255-byte chunks. For example, a 600-byte SPF value becomes
                ' strings of 255, 255 and 90 bytes, which is 603 bytes including the length bytes.
                While bb.Length - p > 255
                    bs.Append(CByte(255))
                    bs.Append(bb, p, 255)
                    p += 255
                End While
                If bb.Length - p > 0 Then
                    bs.Append(CByte(bb.Length - p))
                    bs.Append(bb, p, bb.Length - p)
                End If
            End If
        Next
        ' The data length must fit a 16-bit field, so anything longer is refused.
        If bs.Length > UInt16.MaxValue Then Return False
        Data = bs.ToBytes
        Return True
    End Function

End Class

''' <summary>
''' Layout: priority at bytes 0-1, weight at 2-3 and port at 4-5, all read and written through
''' GetUInt16/SetInt, followed by the target name from offset 6 to the end.
''' </summary>
Friend Class DNSRec_SRV
    Inherits DNSRec_BinData

    Friend Sub New()
        MyBase.New(WelviLix.SimpleDNS.DNSRecType.SRV)
    End Sub

    Friend Overrides Function DataToListFormat(ByVal IDNAware As Boolean) As String
        Return "[" & GetUInt16(Data, 0).ToString & ", " & _
            GetUInt16(Data, 2).ToString & ", " & _
            GetUInt16(Data, 4).ToString & "] " & _
        DomName.FromBytes(Data, 6, Data.Length - 6).ToString(IDNAware)
    End Function

    Public Property Data_Priority() As UInt16
        Get
            Return GetUInt16(Data, 0)
        End Get
        Set(ByVal value As UInt16)
            ' A missing or too-short array is replaced by seven zero bytes, which discards any
            ' earlier content. This guarantees that the three numbers and a one-byte target slot
            ' exist before the write.
            If Data Is Nothing OrElse Data.Length < 7 Then
                ReDim Data(6)
            End If
            SetInt(Data, 0, value)
        End Set
    End Property

    Public Property Data_Weight() As UInt16
        Get
            Return GetUInt16(Data, 2)
        End Get
        Set(ByVal value As UInt16)
            If Data Is Nothing OrElse Data.Length < 7 Then
                ReDim Data(6)
            End If
            SetInt(Data, 2, value)
        End Set
    End Property

    Public Property Data_Port() As UInt16
        Get
            Return GetUInt16(Data, 4)
        End Get
        Set(ByVal value As UInt16)
            If Data Is Nothing OrElse Data.Length < 7 Then
                ReDim Data(6)
            End If
            SetInt(Data, 4, value)
        End Set
    End Property

    Public Property Data_Target() As DomName
        Get
            Return DomName.FromBytes(Data, 6, Data.Length - 6)
        End Get
        Set(ByVal Value As DomName)
            ' Resizes the array to 6 + the name length while keeping the numeric header, then
            ' writes the name after it.
            ReDim Preserve Data(5 + Value.Length)
            Value.CopyBytesTo(Data, 6)
        End Set
    End Property


    Friend Overrides Function DataToMF() As String
        Dim str As String = ""
        For i As Integer = 0 To 4 Step 2
            str &= GetUInt16(Data, i).ToString & " "
        Next
        str &= DomName.FromBytes(Data, 6, Data.Length - 6).ToMFRecData
        Return str
    End Function

    Friend Overrides Function TryParseMsgData(ByVal rdr As DNSPacketReader) As Boolean
        ' At least seven bytes are needed: the six-byte header plus at least one byte of name.
        If rdr.Remaining < 7 Then Return False
        Dim hdr As Byte() = rdr.ReadBytes(6)
        Dim dn As DomName = Nothing
        If Not rdr.TryReadDomain(dn, False) Then Return False
        ' Data is rebuilt from the header and the parsed name, so its size follows dn.Length.
        ReDim Data(5 + dn.Length)
        hdr.CopyTo(Data, 0)
        dn.CopyBytesTo(Data, 6)
        Return True
    End Function

    Friend Overrides Function DataFieldCount() As Integer
        Return 4
    End Function

    Friend Overrides Function DataToString(ByVal index As Integer, Optional ByVal IDNAware As Boolean = True) As String
        Select Case index
            ' Indexes 0 to 2 map to the numbers at offsets 0, 2 and 4.
            Case 0, 1, 2 : Return GetUInt16(Data, index * 2).ToString
            Case 3 : Return DomName.FromBytes(Data, 6, Data.Length - 6).ToString(IDNAware)
            Case Else : Throw New ArgumentException("Invalid data field index")
        End Select
    End Function

    Friend Overrides Function TryParseStringData(ByVal values() As String, Optional ByVal IDNAware As Boolean = True) As Boolean
        ' Expects priority, weight, port and target in that order, and each number must fit a
        ' UInt16.
        If values.Length <> 4 Then Return False
        Dim u16s(2) As UInt16
        If Not UInt16.TryParse(values(0), u16s(0)) Then Return False
        If Not UInt16.TryParse(values(1), u16s(1)) Then Return False
        If Not UInt16.TryParse(values(2), u16s(2)) Then Return False
        Dim dn As DomName
        If Not DomName.TryParse(values(3), dn, IDNAware) Then Return False
        ReDim Data(5 + dn.Length)
        SetInt(Data, 0, u16s(0))
        SetInt(Data, 2, u16s(1))
        SetInt(Data, 4, u16s(2))
        dn.CopyBytesTo(Data, 6)
        Return True
    End Function

End Class
