' Holds a DNS character string as raw bytes and converts it between the wire form, where each
' piece carries a one-byte length prefix, and the master-file text form, which is quoted and uses
' backslash escapes. A Nothing array and an empty array both count as blank, and each method
' treats them alike: blank values compare equal, print as empty or "" and write a single zero
' length byte. Bytes is private, so values are built through the shared factory and parse methods.
Imports System.Text

Friend Structure DNSCharStr
    Implements IEquatable(Of DNSCharStr)

    Private Bytes As Byte()
    ''' <summary>
    ''' Never assigned, so it holds the default value with Bytes set to Nothing, which IsBlank
    ''' reports as blank.
    ''' </summary>
    Friend Shared ReadOnly Blank As DNSCharStr

    Friend Function IsBlank() As Boolean
        Return Bytes Is Nothing OrElse Bytes.Length = 0
    End Function

    Friend Function Length() As Integer
        If Bytes Is Nothing Then Return 0
        Return Bytes.Length
    End Function

    Public Overrides Function ToString() As String
        If Bytes Is Nothing OrElse Bytes.Length = 0 Then Return ""
        Dim chars(Bytes.Length - 1) As Char
        For i = 0 To Bytes.Length - 1
            ' Control bytes and DEL become "?"; other bytes map to the character with the same
            ' code, so 233 becomes U+00E9.
            If Bytes(i) < 32 Or Bytes(i) = 127 Then
                chars(i) = "?"c
            Else
                chars(i) = ChrW(Bytes(i))
            End If
        Next
        Return New String(chars)
    End Function

    Friend Shared Function FromBytes(ba As Byte(), FromPos As Integer, Length As Integer) As DNSCharStr
        Dim rv As DNSCharStr
        rv.Bytes = New Byte(Length - 1) {}
        Array.Copy(ba, FromPos, rv.Bytes, 0, Length)
        Return rv
    End Function

    Friend Shared Function FromBytes(ba As Byte()) As DNSCharStr
        Dim rv As DNSCharStr
        rv.Bytes = New Byte(ba.Length - 1) {}
        Array.Copy(ba, rv.Bytes, ba.Length)
        Return rv
    End Function

    Friend Shared Function TryParseMsgData(MsgBA As Byte(), ByRef FromPos As Integer, ByRef ToDCS As DNSCharStr) As Boolean
        ' The first byte is the length, so bytes 3,'a','b','c' yield "abc" and move FromPos on by
        ' 4. A length running past the array fails without changing FromPos.
        If FromPos >= MsgBA.Length Then Return False
        Dim ct As Integer = MsgBA(FromPos)
        If FromPos + ct + 1 > MsgBA.Length Then Return False
        ToDCS = New DNSCharStr
        ToDCS.Bytes = New Byte(ct - 1) {}
        Array.Copy(MsgBA, FromPos + 1, ToDCS.Bytes, 0, ct)
        FromPos += ct + 1
        Return True
    End Function

    Public Shared Function TryParseMFString(MFStr As String, ByRef ToCharStr As DNSCharStr, acceptTooLong As Boolean) As Boolean
        ToCharStr = New DNSCharStr
        ' ASCII encoding turns characters outside 0-127 into "?" before parsing.
        Dim src = Encoding.ASCII.GetBytes(MFStr)
        If src.Length = 0 Then
            ToCharStr.Bytes = New Byte() {}
            Return True
        End If
        ' Starts at 64 bytes and doubles when full; the used part is copied to an exact-size array
        ' at the end.
        Dim buf(63) As Byte
        Dim ct As Integer = 0
        Dim p As Integer = 0
        While p < src.Length
            ' Without acceptTooLong, more than 255 output bytes fail; the check runs before each
            ' byte is added.
            If Not acceptTooLong AndAlso ct >= 255 Then Return False
            Dim c As Byte = src(p)
            If c = 92 Then
                p += 1
                If p >= src.Length Then Return False
                ' A backslash and three digits give one byte by decimal value, so "\065" gives 65,
                ' and values above 255 fail. Any other character after a backslash is taken
                ' literally, so "\"" gives a quote.
                If src(p) >= 48 And src(p) <= 57 Then
                    ' Needs the three digit positions p, p+1 and p+2 inside the input.
                    If p + 2 >= src.Length Then Return False
                    Dim v As Integer = 0
                    For i = 0 To 2
                        c = src(p)
                        If c < 48 OrElse c > 57 Then Return False
                        v = v * 10 + c - 48
                        p += 1
                    Next
                    If v > 255 Then Return False
                    If buf.Length <= ct Then ReDim Preserve buf(buf.Length * 2 - 1)
                    buf(ct) = CByte(v)
                    ct += 1
                Else
                    If buf.Length <= ct Then ReDim Preserve buf(buf.Length * 2 - 1)
                    buf(ct) = src(p)
                    ct += 1
                    p += 1
                End If
            Else
                If buf.Length <= ct Then ReDim Preserve buf(buf.Length * 2 - 1)
                buf(ct) = c
                ct += 1
                p += 1
            End If
        End While
        ToCharStr.Bytes = New Byte(ct - 1) {}
        Array.Copy(buf, ToCharStr.Bytes, ct)
        Return True
    End Function

    Friend Sub ToMF(ToSB As StringBuilder)
        If Bytes Is Nothing OrElse Bytes.Length = 0 Then
            ToSB.Append("""""")
            Return
        End If
        ToSB.Append("""")
        For i = 0 To Bytes.Length - 1
            Dim c As Byte = Bytes(i)
            ' Bytes outside printable ASCII become a backslash and three decimal digits, so 9
            ' becomes "\009", which TryParseMFString reads back.
            If c < 32 OrElse c > 126 Then
                ToSB.Append("\")
                ToSB.Append(Bytes(i).ToString("000"))
            ElseIf c = 34 Then
                ToSB.Append("\""")
            ElseIf c = 92 Then
                ToSB.Append("\\")
            Else
                ToSB.Append(ChrW(Bytes(i)))
            End If
        Next
        ToSB.Append("""")
    End Sub

    Friend Function ToMFString() As String
        Dim sb As New StringBuilder()
        ToMF(sb)
        Return sb.ToString()
    End Function

    Friend Sub AppendToBABuilder(BAB As BABuilder)
        If Bytes Is Nothing OrElse Bytes.Length = 0 Then
            BAB.Append(CByte(0))
            Return
        End If
        Dim pos As Integer = 0
        ' Pieces of at most 255 bytes, each with its own length byte: 300 bytes are written as
        ' length 255 and its bytes, then length 45 and the rest.
        For remain = Bytes.Length To 1 Step -255
            If remain > 255 Then
                BAB.Append(CByte(255))
                BAB.Append(Bytes, pos, 255)
            Else
                BAB.Append(CByte(remain))
                BAB.Append(Bytes, pos, remain)
            End If
            pos += 255
        Next
    End Sub

    Friend Sub CopyBytes(ToBA As Byte(), ToPos As Integer)
        If Bytes IsNot Nothing AndAlso Bytes.Length <> 0 Then
            Array.Copy(Bytes, 0, ToBA, ToPos, Bytes.Length)
        End If
    End Sub

    ''' <summary>
    ''' Writes one length byte only; CByte fails above 255, so Bytes must be at most 255 long and
    ''' ToBA needs room for Length() + 1 bytes.
    ''' </summary>
    Friend Sub CopyLenAndBytes(ToBA As Byte(), ToPos As Integer)
        If Bytes Is Nothing OrElse Bytes.Length = 0 Then
            ToBA(ToPos) = 0
            Return
        End If
        ToBA(ToPos) = CByte(Bytes.Length)
        Array.Copy(Bytes, 0, ToBA, ToPos + 1, Bytes.Length)
    End Sub

    Friend Function GetBytes() As Byte()
        If Bytes Is Nothing OrElse Bytes.Length = 0 Then Return New Byte() {}
        Dim rv(Bytes.Length - 1) As Byte
        Array.Copy(Bytes, rv, Bytes.Length)
        Return rv
    End Function

    ''' <summary>
    ''' A blank value gives a single zero length byte. Values longer than 255 bytes are split into
    ''' length-prefixed pieces, as AppendToBABuilder writes them.
    ''' </summary>
    Friend Function GetLenAndBytes() As Byte()
        If Bytes Is Nothing OrElse Bytes.Length = 0 Then Return New Byte(0) {}
        Dim b As New BABuilder()
        AppendToBABuilder(b)
        Return b.ToBytes()
    End Function

    Friend Shared Function Parse(s As String) As DNSCharStr
        Dim rv As New DNSCharStr
        rv.Bytes = Encoding.ASCII.GetBytes(s)
        ' Longer input is cut to the first 255 bytes rather than rejected.
        If rv.Bytes.Length > 255 Then
            Dim full = rv.Bytes
            rv.Bytes = New Byte(254) {}
            Array.Copy(full, rv.Bytes, 255)
        End If
        Return rv
    End Function

    Public Shared Operator =(a As DNSCharStr, b As DNSCharStr) As Boolean
        If a.IsBlank() And b.IsBlank() Then Return True
        If a.IsBlank() Or b.IsBlank() Then Return False
        If a.Bytes.Length <> b.Bytes.Length Then Return False
        For i = 0 To a.Length() - 1
            If a.Bytes(i) <> b.Bytes(i) Then Return False
        Next
        Return True
    End Operator

    Public Shared Operator <>(a As DNSCharStr, b As DNSCharStr) As Boolean
        Return Not (a = b)
    End Operator

    Public Overloads Function Equals(other As DNSCharStr) As Boolean Implements IEquatable(Of DNSCharStr).Equals
        Return Me = other
    End Function

End Structure
