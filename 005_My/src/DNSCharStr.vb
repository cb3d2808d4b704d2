Imports System.Text

'=================================================================================================
'=================================================================================================
Friend Structure DNSCharStr
    Implements IEquatable(Of DNSCharStr)
    'A string up to 255 bytes long with a length-count in front.
    '
    Private Bytes() As Byte
    '
    Friend Shared ReadOnly Blank As DNSCharStr
    'the default value of this instance is blank
    '
    Friend Function IsBlank() As Boolean
        ' A value of Nothing and an empty array both count as blank, and the default instance
        ' holds Nothing.
        Return Bytes Is Nothing OrElse Bytes.Length = 0
    End Function
    '
    '
    Friend Function Length() As Integer
        If Bytes Is Nothing Then Return 0
        Return Bytes.Length
    End Function
    '
    '
    Public Overrides Function ToString() As String
        ' substitutes '?' for unprintable characters in ToString but *not* in MF
        If (Bytes Is Nothing) OrElse (Bytes.Length = 0) Then Return String.Empty
        '
        Dim i As Integer
        Dim ch(0 To Bytes.Length - 1) As Char
        For i = 0 To Bytes.Length - 1 Step 1
            ' Control bytes and &H7F show as "?" and bytes from &H80 up become the character with
            ' the same code, so this text is for display only and cannot be parsed back.
            If (Bytes(i) < &H20) Or (Bytes(i) = &H7F) Then
                ch(i) = "?"
            Else
                ch(i) = ChrW(Bytes(i))
            End If
        Next 'i
        Return New String(ch)
    End Function
    '
    '
    Friend Shared Function FromBytes(ByVal ba() As Byte, ByVal FromPos As Int32, ByVal Length As Int32) As DNSCharStr
        FromBytes = New DNSCharStr()
        ' Length 0 gives an empty array. FromPos plus Length must lie within ba.
        ReDim FromBytes.Bytes(0 To Length - 1)
        Array.Copy(ba, FromPos, FromBytes.Bytes, 0, Length)
    End Function
    '
    Friend Shared Function FromBytes(ByVal ba() As Byte) As DNSCharStr
        Return FromBytes(ba, 0, ba.Length)
    End Function
    '
    '
    Friend Shared Function TryParseMsgData(ByVal MsgBA() As Byte, ByRef FromPos As Int32, ByRef ToDCS As DNSCharStr) As Boolean
        ' if MsgBA doesn't have enough data at FromPos to extract a full string, returns False
        'and doesn't change FromPos
        '
        ' if it does have enough data, constructs the appropriate new instance in ToDCS
        'and increments FromPos to point after the string
        Dim len As Integer
        '
        If (FromPos >= MsgBA.Length) Then Return False
        ' The first byte is the length, 0 to 255. For example, bytes 03 61 62 63 at FromPos 0 need
        ' at least 4 bytes and leave FromPos at 4.
        len = CInt(MsgBA(FromPos))
        If (FromPos + len + 1 > MsgBA.Length) Then Return False
        '
        ToDCS = New DNSCharStr
        ReDim ToDCS.Bytes(0 To len - 1)
        Array.Copy(MsgBA, FromPos + 1, ToDCS.Bytes, 0, len)
        FromPos += len + 1
        Return True
    End Function
    '
    '
    Public Shared Function TryParseMFString(ByVal MFStr As String, ByRef ToCharStr As DNSCharStr, ByVal acceptTooLong As Boolean) As Boolean
        'attempt to parse a "sanitary" DNSCharStr from a string. Accepts strings that contain \.. escape characters.
        'Unescapes any such and stores the resulting string.
        'Returns True if a string was successfully parsed from MFStr. If the parse results in a string that is >255 bytes
        'in size and 'acceptTooLong' is True, then the whole string is returned (and is considered successful).
        'If the parse results in a string that is > 255 bytes in size and 'acceptTooLong' is False, then the function
        'returns False.
        'If the function returns False then ToCharStr is blank.
        '
        ToCharStr = New DNSCharStr
        ' ASCII encoding turns each non-ASCII character into "?" before any unescaping is done.
        Dim BA() As Byte = System.Text.Encoding.ASCII.GetBytes(MFStr)
        If (BA.Length = 0) Then
            ToCharStr.Bytes = New Byte() {}
            Return True
        End If
        '
        Dim parsedBA(0 To 63) As Byte
        Dim pbLen As Integer = 0
        '
        Dim i As Integer = 0
        Do While i < BA.Length
            ' This check runs before each byte is added. With acceptTooLong False, at most 255
            ' bytes are kept, and input that would give a 256th byte returns False.
            If (Not acceptTooLong) AndAlso (pbLen >= 255) Then Return False
            Select Case BA(i)
                Case CByte(AscW("\"c))
                    i += 1
                    If (i >= BA.Length) Then Return False
                    ' A backslash followed by a digit must be followed by exactly three decimal
                    ' digits. "\065" gives 65, while "\65x" and values over 255 fail.
                    If (BA(i) >= 48 And BA(i) <= 57) Then
                        Dim newVal As Integer = 0
                        If (i + 2) >= BA.Length Then Return False
                        For j As Integer = 0 To 2 Step 1
                            Select Case BA(i)
                                Case 48 To 57
                                    newVal = (newVal * 10) + (BA(i) - 48)
                                    i += 1
                                Case Else
                                    Return False
                            End Select
                        Next 'j
                        If (newVal > 255) Then Return False
                        ' The buffer starts at 64 bytes and doubles whenever it is full.
                        If (parsedBA.Length <= pbLen) Then ReDim Preserve parsedBA(0 To parsedBA.Length * 2 - 1)
                        parsedBA(pbLen) = CByte(newVal)
                        pbLen += 1
                    Else
                        ' Any other escaped character is taken literally, so a backslash and a
                        ' quote can be escaped.
                        If (parsedBA.Length <= pbLen) Then ReDim Preserve parsedBA(0 To parsedBA.Length * 2 - 1)
                        parsedBA(pbLen) = BA(i)
                        pbLen += 1
                        i += 1
                    End If
                Case Else
                    If (parsedBA.Length <= pbLen) Then ReDim Preserve parsedBA(0 To parsedBA.Length * 2 - 1)
                    parsedBA(pbLen) = BA(i)
                    pbLen += 1
                    i += 1
            End Select
        Loop
        '
        ToCharStr.Bytes = New Byte(0 To pbLen - 1) {}
        Array.Copy(parsedBA, ToCharStr.Bytes, pbLen)
        Return True
    End Function
    '
    '
    Friend Sub ToMF(ByVal ToSB As StringBuilder)
        'converts a DNSCharStr to a sanitary multiple-format string.
        '
        If (Bytes Is Nothing) OrElse (Bytes.Length = 0) Then
            ' A blank value is written as a fixed token instead of going through the loop below.
            ToSB.Append(DTS(2084704965))
            Exit Sub
        End If
        '
        ToSB.Append(""""c)
        For i As Integer = 0 To Bytes.Length - 1 Step 1
            Select Case Bytes(i)
                ' Bytes outside 32 to 126 are written as a backslash and a formatted value. Unlike
                ' ToString, no byte is replaced here.
                Case Is < 32UI, Is > 126UI
                    ToSB.Append("\"c)
                    ToSB.Append(Bytes(i).ToString(DTS(2084704954)))
                Case AscW(""""c)
                    ToSB.Append(DTS(2084704944))
                Case AscW("\"c)
                    ToSB.Append(DTS(2084704937))
                Case Else
                    ToSB.Append(ChrW(Bytes(i)))
            End Select
        Next 'i
        ToSB.Append(""""c)
    End Sub
    '
    Friend Function ToMFString() As String
        Dim sb As StringBuilder = New StringBuilder
        ToMF(sb)
        Return sb.ToString
    End Function
    '
    '
    Friend Sub AppendToBABuilder(ByVal BAB As DNSCmnU.ByteArrayBuilder)
        ' A blank value is written as a single zero length byte.
        If (Bytes Is Nothing) OrElse (Bytes.Length = 0) Then
            BAB.Append(0)
            Exit Sub
        End If
        '
        Dim BytesRemaining As Integer = Bytes.Length
        Dim BytesSkipped As Integer = 0
        ' Data longer than 255 bytes is split into consecutive length-prefixed pieces. For
        ' example, 600 bytes are written as pieces of 255, 255 and 90.
        Do While (BytesRemaining > 0)
            If (BytesRemaining > 255) Then
                BAB.Append(255)
                BAB.Append(Bytes, BytesSkipped, 255)
            Else
                BAB.Append(CByte(BytesRemaining))
                BAB.Append(Bytes, BytesSkipped, BytesRemaining)
            End If
            BytesSkipped += 255
            BytesRemaining -= 255
        Loop
    End Sub
    '
    Friend Sub CopyBytes(ByVal ToBA() As Byte, ByVal ToPos As Int32)
        If (Bytes Is Nothing) OrElse (Bytes.Length = 0) Then Exit Sub
        ' Only the data is copied, with no length byte. ToBA needs Length bytes of room from
        ' ToPos.
        Array.Copy(Bytes, 0, ToBA, ToPos, Bytes.Length)
    End Sub
    '
    Friend Sub CopyLenAndBytes(ByVal ToBA() As Byte, ByVal ToPos As Int32)
        If (Bytes Is Nothing) OrElse (Bytes.Length = 0) Then
            ToBA(ToPos) = &H0
            Exit Sub
        End If
        ToBA(ToPos) = CByte(Bytes.Length)
        ' ToBA needs Length + 1 bytes of room from ToPos.
        Array.Copy(Bytes, 0, ToBA, ToPos + 1, Bytes.Length)
    End Sub
    '
    Friend Function GetBytes() As Byte()
        If (Bytes Is Nothing) OrElse (Bytes.Length = 0) Then Return New Byte() {}
        ' A copy is returned, so callers cannot change the stored bytes.
        Dim ToBA(0 To Bytes.Length - 1) As Byte
        Array.Copy(Bytes, ToBA, Bytes.Length)
        Return ToBA
    End Function
    '
    Friend Function GetLenAndBytes() As Byte()
        If (Bytes Is Nothing) OrElse (Bytes.Length = 0) Then Return New Byte() {&H0}
        ' One extra slot per piece of up to 255 bytes holds that piece's length byte, as in
        ' AppendToBABuilder.
        Dim Pieces As Integer = (Bytes.Length + 254) \ 255
        Dim ToBA(0 To Bytes.Length + Pieces - 1) As Byte
        Dim Pos As Integer = 0
        For Skipped As Integer = 0 To Bytes.Length - 1 Step 255
            Dim n As Integer = Math.Min(255, Bytes.Length - Skipped)
            ToBA(Pos) = CByte(n)
            Array.Copy(Bytes, Skipped, ToBA, Pos + 1, n)
            Pos += n + 1
        Next 'Skipped
        Return ToBA
    End Function
    '
    Friend Shared Function Parse(ByVal s As String) As DNSCharStr
        Dim dcs As DNSCharStr = Blank
        dcs.Bytes = System.Text.Encoding.ASCII.GetBytes(s)
        ' Parse does no unescaping and keeps only the first 255 bytes, unlike TryParseMFString.
        If (dcs.Bytes.Length > 255) Then
            Dim SavBytes() As Byte = dcs.Bytes
            ReDim dcs.Bytes(0 To 254)
            Array.Copy(SavBytes, dcs.Bytes, 255)
        End If
        Return dcs
    End Function
    '
    ' implementations of IEquatable(DNSCharStr) and MyClass.Equals
    Public Shared Operator =(ByVal a As DNSCharStr, ByVal b As DNSCharStr) As Boolean
        ' A value of Nothing and an empty array compare equal here.
        If (a.IsBlank() And b.IsBlank()) Then Return True
        If (a.IsBlank() Or b.IsBlank()) Then Return False
        '
        If (a.Bytes.Length <> b.Bytes.Length) Then Return False
        '
        For i As Integer = 0 To (a.Length - 1) Step 1
            If (a.Bytes(i) <> b.Bytes(i)) Then Return False
        Next 'i
        Return True
    End Operator
    '
    Public Shared Operator <>(ByVal a As DNSCharStr, ByVal b As DNSCharStr) As Boolean
        Return Not (a = b)
    End Operator
    '
    Public Function Equals(ByVal other As DNSCharStr) As Boolean Implements IEquatable(Of DNSCharStr).Equals
        Return Me = other
    End Function
End Structure
