''' <summary>
''' Holds a byte string carried on the wire as a length byte followed by content. It converts that
''' string between raw bytes, length-prefixed wire form and a quoted, escaped text form. The factory
''' functions copy their input into a private array, so later changes to the caller's buffer don't
''' reach the value. A Nothing array (the default, as in Empty) and a zero-length array are treated
''' alike: both are empty, compare equal and write a single zero length byte. AppendQuoted and
''' TryParseEscaped use the same \ddd, \" and \\ escapes, so quoted output parses back to the same
''' bytes.
''' </summary>
Friend Structure PascalString
    Implements IEquatable(Of PascalString)

#Region "Private Fields"
    ''' <summary>
    ''' Stays Nothing until a factory assigns it.
    ''' </summary>
    Private bytes() As Byte ' array holding label content
#End Region

#Region "Initialize"
    ''' <summary>
    ''' Never assigned, so its array stays Nothing, and it compares equal to any zero-length value.
    ''' </summary>
    Friend Shared ReadOnly Empty As PascalString

    ''' <summary>
    ''' count is taken as given; a count of 0 makes ReDim(-1) produce a zero-length array.
    ''' </summary>
    Friend Shared Function ReadSegment(ByVal source As IWireWritable, ByVal offset As Integer, ByVal count As Integer) As PascalString
        Dim result As PascalString

        ReDim result.bytes(count - 1)
        source.CopyTo(offset, result.bytes, 0, count)

        Return result
    End Function

    ''' <summary>
    ''' Sizes the array from source.Length before the source's WriteTo fills it, so the two must
    ''' agree.
    ''' </summary>
    Friend Shared Function ReadFrom(ByVal source As IWireWritable) As PascalString
        Dim result As PascalString

        ReDim result.bytes(source.Length - 1)
        source.WriteTo(result.bytes, 0)

        Return result
    End Function
#End Region

#Region "Public Property"
    Friend Function IsEmpty() As Boolean
        Return (bytes Is Nothing OrElse bytes.Length = 0)
    End Function

    Friend Function Length() As Integer
        If bytes Is Nothing Then
            Return 0
        Else
            Return bytes.Length
        End If
    End Function

    ''' <summary>
    ''' Gives a display form only: bytes below 32 and byte 127 become "?", and bytes 128–255 map to
    ''' the Unicode character with the same code, e.g. 233 gives "é". Unlike ToQuotedString, this
    ''' output cannot be parsed back to the original bytes.
    ''' </summary>
    Public Overrides Function ToString() As String
        If bytes Is Nothing OrElse bytes.Length = 0 Then
            Return ""
        Else
            Dim chars(bytes.Length - 1) As Char
            For i As Integer = 0 To bytes.Length - 1
                If bytes(i) < 32 Or bytes(i) = 127 Then
                    chars(i) = "?"c
                Else
                    chars(i) = ChrW(bytes(i))
                End If
            Next
            Return New String(chars)
        End If
    End Function
#End Region

#Region "Friend Shared Function"
    Friend Shared Function FromSegment(ByVal source() As Byte, ByVal offset As Integer, ByVal count As Integer) As PascalString
        Dim result As PascalString

        ReDim result.bytes(count - 1)
        Array.Copy(source, offset, result.bytes, 0, count)

        Return result
    End Function

    Friend Shared Function FromArray(ByVal source() As Byte) As PascalString
        Dim result As PascalString

        ReDim result.bytes(source.Length - 1)
        Array.Copy(source, result.bytes, source.Length)

        Return result
    End Function

    ''' <summary>
    ''' Reads one length-prefixed string at position. Example: source {3,97,98,99} at position 0
    ''' gives count 3, passes the check 0+3+1 ≤ 4, yields "abc" and moves position to 4, ready for
    ''' the next string. When it returns False, position and result are left unchanged.
    ''' </summary>
    Friend Shared Function TryParseAt(ByVal source() As Byte, ByRef position As Integer, ByRef result As PascalString) As Boolean
        If position >= source.Length Then Return False

        Dim count As Integer = source(position)
        If position + count + 1 > source.Length Then Return False

        result = New PascalString

        ' A zero length byte gives ReDim(-1), a zero-length array, and position advances by one.
        ReDim result.bytes(count - 1)
        Array.Copy(source, position + 1, result.bytes, 0, count)

        position += count + 1

        Return True
    End Function

    ''' <summary>
    ''' Parses text where \ddd is a three-digit decimal byte and a backslash before any other
    ''' character keeps that character, e.g. "a\065\\" gives the bytes a, A and \. Non-ASCII
    ''' characters become "?" through Encoding.ASCII. Without allowLong the result may hold at most
    ''' 255 bytes.
    ''' </summary>
    Public Shared Function TryParseEscaped(ByVal text As String, ByRef result As PascalString, ByVal allowLong As Boolean) As Boolean
        Dim buffer() As Byte
        Dim count As Integer
        Const InitialSize As Integer = 64 ' initial size
        result = New PascalString
        Dim input() As Byte = System.Text.Encoding.ASCII.GetBytes(text)
        ' if character string is ""
        If input.Length = 0 Then
            ReDim result.bytes(-1)
            Return True
        End If
        ReDim buffer(InitialSize - 1)
        count = 0
        Dim i As Integer = 0
        Do While i < input.Length
            ' The check runs before each input character or escape is consumed, so exactly 255
            ' bytes pass but a 256th makes the parse fail.
            If Not allowLong AndAlso count >= 255 Then Return False
            Dim current As Byte = input(i)
            If current = AscW("\"c) Then
                i += 1
                If i >= input.Length Then Return False
                ' A digit after the backslash commits to a decimal escape: all three digits must
                ' be present and numeric, so "\9" or "\9x1" fails instead of being read as a
                ' literal character.
                If input(i) >= AscW("0"c) And input(i) <= AscW("9"c) Then
                    ' decimal escape sequence
                    If i + 2 >= input.Length Then Return False
                    Dim value As Integer = 0
                    For digit As Integer = 0 To 2
                        current = input(i)
                        If current < AscW("0"c) OrElse current > AscW("9"c) Then Return False
                        value = value * 10 + current - AscW("0"c)
                        i += 1
                    Next
                    ' Three digits can reach 999, so values from 256 to 999, such as "\300", are
                    ' rejected.
                    If value > 255 Then Return False
                    ' The buffer starts at 64 bytes and doubles when full, so each append costs
                    ' amortised constant time.
                    If buffer.Length <= count Then
                        ReDim Preserve buffer(buffer.Length * 2 - 1)
                    End If
                    buffer(count) = CByte(value)
                    count += 1
                Else
                    ' escaped character
                    If buffer.Length <= count Then
                        ReDim Preserve buffer(buffer.Length * 2 - 1)
                    End If
                    buffer(count) = input(i)
                    count += 1
                    i += 1
                End If
            Else
                ' normal character
                If buffer.Length <= count Then
                    ReDim Preserve buffer(buffer.Length * 2 - 1)
                End If
                buffer(count) = current
                count += 1
                i += 1
            End If
        Loop
        ' count is at least 1 here, because every loop pass either adds a byte or returns False.
        ReDim result.bytes(count - 1)
        Array.Copy(buffer, result.bytes, count)
        Return True
    End Function
#End Region

#Region "Internal Method"
    ''' <summary>
    ''' Writes the bytes as a double-quoted literal; any byte outside 32–126 becomes a backslash and
    ''' three decimal digits, e.g. byte 10 gives \010, which TryParseEscaped reads back.
    ''' </summary>
    Friend Sub AppendQuoted(ByVal builder As System.Text.StringBuilder)
        If bytes Is Nothing OrElse bytes.Length = 0 Then
            builder.Append("""""")
            Return
        End If

        builder.Append(""""c)
        For i As Integer = 0 To bytes.Length - 1
            Dim current As Byte = bytes(i)
            If current < 32UI OrElse current > 126UI Then
                builder.Append("\"c)
                builder.Append(bytes(i).ToString("000"))
            ElseIf current = Asc(""""c) Then
                builder.Append("\""")
            ElseIf current = Asc("\"c) Then
                builder.Append("\\")
            Else
                builder.Append(ChrW(bytes(i)))
            End If
        Next
        builder.Append(""""c)
    End Sub

    Friend Function ToQuotedString() As String
        Dim builder As New System.Text.StringBuilder
        AppendQuoted(builder)
        Return builder.ToString
    End Function

    ''' <summary>
    ''' Emits the wire form, splitting the content into chunks of at most 255 bytes, each behind its
    ''' own length byte. Example: 300 bytes give 255, then 255 bytes, then 45, then 45 bytes.
    ''' Exactly 255 or 510 bytes end without a trailing zero byte.
    ''' </summary>
    Friend Sub WriteTo(ByVal sink As IPacketSink)
        If bytes Is Nothing OrElse bytes.Length = 0 Then
            sink.Append(CByte(0))
            Return
        End If

        Dim offset As Integer = 0
        Dim remaining As Integer = bytes.Length
        Do While remaining > 0
            If remaining > 255 Then
                sink.Append(CByte(255))
                sink.Append(bytes, offset, 255)
            Else
                sink.Append(CByte(remaining))
                sink.Append(bytes, offset, remaining)
            End If
            ' Both counters step by a full chunk; on the last pass remaining drops to zero or
            ' below, which ends the loop.
            offset += 255
            remaining -= 255
        Loop
    End Sub

    ''' <summary>
    ''' Copies the content only, with no length byte; target needs room for Length() bytes at
    ''' offset.
    ''' </summary>
    Friend Sub CopyTo(ByVal target() As Byte, ByVal offset As Integer)
        If bytes Is Nothing OrElse bytes.Length = 0 Then
            Return
        End If
        Array.Copy(bytes, 0, target, offset, bytes.Length)
    End Sub

    ''' <summary>
    ''' Writes the length byte and then the content, so target needs Length()+1 bytes of room;
    ''' content longer than 255 bytes makes CByte throw an OverflowException.
    ''' </summary>
    Friend Sub WritePrefixedTo(ByVal target() As Byte, ByVal offset As Integer)
        If bytes Is Nothing OrElse bytes.Length = 0 Then
            target(offset) = 0
            Return
        End If
        target(offset) = CByte(bytes.Length)
        Array.Copy(bytes, 0, target, offset + 1, bytes.Length)
    End Sub

    ''' <summary>
    ''' Returns a fresh array, so callers cannot change this value's content.
    ''' </summary>
    Friend Function ToArray() As Byte()
        If bytes Is Nothing OrElse bytes.Length = 0 Then
            Return New Byte() {}
        End If

        Dim result() As Byte
        ReDim result(bytes.Length - 1)
        Array.Copy(bytes, result, bytes.Length)
        Return result
    End Function

    ''' <summary>
    ''' Single-prefix form limited to 255 content bytes; longer content makes CByte throw, whereas
    ''' WriteTo splits it into chunks.
    ''' </summary>
    Friend Function ToPrefixedArray() As Byte()
        If bytes Is Nothing OrElse bytes.Length = 0 Then
            Return New Byte() {0}
        End If

        Dim result() As Byte
        ReDim result(bytes.Length)
        result(0) = CByte(bytes.Length)
        Array.Copy(bytes, 0, result, 1, bytes.Length)
        Return result
    End Function
#End Region

#Region "Friend Shared Method"
    ''' <summary>
    ''' Keeps only the first 255 bytes so the result always fits one length byte, e.g. a
    ''' 300-character string is cut to 255 bytes; non-ASCII characters become "?".
    ''' </summary>
    Friend Shared Function FromAsciiTruncated(ByVal text As String) As PascalString
        Dim result As New PascalString
        result.bytes = System.Text.Encoding.ASCII.GetBytes(text)
        If result.bytes.Length > 255 Then
            Dim original() As Byte = result.bytes
            ReDim result.bytes(254)
            Array.Copy(original, result.bytes, 255)
        End If
        Return result
    End Function
#End Region

#Region "Equals"
    ''' <summary>
    ''' The both-empty test comes first so that a Nothing array equals a zero-length one. After the
    ''' second test neither array is Nothing, so comparing lengths and indexing bytes cannot fail.
    ''' </summary>
    Public Shared Operator =(ByVal left As PascalString, ByVal right As PascalString) As Boolean
        If left.IsEmpty() And right.IsEmpty() Then Return True
        If left.IsEmpty() Or right.IsEmpty() Then Return False
        If left.bytes.Length <> right.bytes.Length Then Return False
        For i As Integer = 0 To left.Length - 1
            If left.bytes(i) <> right.bytes(i) Then Return False
        Next
        Return True
    End Operator

    Public Shared Operator <>(ByVal left As PascalString, ByVal right As PascalString) As Boolean
        Return Not (left = right)
    End Operator

    Public Overloads Function Equals(ByVal other As PascalString) As Boolean Implements IEquatable(Of PascalString).Equals
        Return Me = other
    End Function
#End Region

End Structure
