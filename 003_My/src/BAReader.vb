''' <summary>
''' Reads binary data from a byte buffer, using the same data formats as used by
''' System.IO.BinaryReader and System.IO.BinaryWriter
''' </summary>
Friend Class BAReader
    Private Buf() As Byte
    Private Pos As Integer
    Private EndPos As Integer


    ''' <summary>
    ''' Create a new BAReader to read the specified byte buffer
    ''' </summary>
    Public Sub New(buf() As Byte)
        Me.Buf = buf
        Me.Pos = 0
        Me.EndPos = buf.Length
    End Sub

    ''' <summary>
    ''' Create a new BAReader to read the specified byte buffer, starting at the specified position
    ''' </summary>
    Public Sub New(buf() As Byte, pos As Integer)
        Me.Buf = buf
        Me.Pos = pos
        Me.EndPos = buf.Length
    End Sub

    ''' <summary>
    ''' Create a new BAReader to read the specified byte buffer, starting at the specified position
    ''' and reading no more than the specified length
    ''' </summary>
    Public Sub New(buf() As Byte, pos As Integer, count As Integer)
        Me.Buf = buf
        Me.Pos = pos
        ' EndPos is exclusive, so the readable range is pos to pos + count - 1.
        Me.EndPos = pos + count
    End Sub

    ''' <summary>
    ''' Returns true if the current position is at the end of the byte buffer
    ''' </summary>
    ''' <returns></returns>
    Public Function EndOfBA() As Boolean
        Return (Pos >= EndPos)
    End Function

    ''' <summary>
    ''' Read a Domain Name
    ''' </summary>
    ''' <returns></returns>
    Public Function ReadDomName() As WelviLix.SimpleDNS.DomName
        Return WelviLix.SimpleDNS.DomName.FromBytes(Buf, Pos)
    End Function

    ''' <summary>
    ''' Read a 32-bit integer
    ''' </summary>
    ''' <returns></returns>
    Public Function ReadInt32() As Integer
        Dim res As Integer
        ' Big-endian, and the top bit is ignored as in BABuilder.AppendNum(Int32), so the result
        ' is never negative.
        res = ((Buf(Pos) And 127) << 24) + (CInt(Buf(Pos + 1)) << 16) + (CInt(Buf(Pos + 2)) << 8) + Buf(Pos + 3)
        Pos += 4
        Return res
    End Function

    ''' <summary>
    ''' Read a 24-bit integer
    ''' </summary>
    ''' <returns></returns>
    Public Function ReadInt24() As Integer
        Dim res As Integer
        ' Big-endian unsigned value in the range 0 to 16777215.
        res = (CInt(Buf(Pos)) << 16) + (CInt(Buf(Pos + 1)) << 8) + Buf(Pos + 2)
        Pos += 3
        Return res
    End Function

    ''' <summary>
    ''' Read a double
    ''' </summary>
    ''' <returns></returns>
    Public Function ReadDouble() As Double
        Dim res As Double
        ' BitConverter uses the platform byte order, unlike the big-endian integer readers.
        res = System.BitConverter.ToDouble(Buf, Pos)
        Pos += 8
        Return res
    End Function

    ''' <summary>
    ''' Read an unsigned byte
    ''' </summary>
    ''' <returns></returns>
    Public Function ReadByte() As Byte
        Dim res As Byte
        res = Buf(Pos)
        Pos += 1
        Return res
    End Function

    ''' <summary>
    ''' Read the specified number of bytes
    ''' </summary>
    ''' <param name="count">Number of bytes to read</param>
    ''' <returns></returns>
    Public Function Read(count As Integer) As Byte()
        Dim res(count - 1) As Byte
        System.Array.Copy(Buf, Pos, res, 0, count)
        Pos += count
        Return res
    End Function

    ''' <summary>
    ''' Read all remaining bytes, up to the end
    ''' </summary>
    ''' <returns></returns>
    Public Function ReadToEnd() As Byte()
        ' When Pos already equals EndPos this returns an empty array.
        Dim res(EndPos - Pos - 1) As Byte
        System.Array.Copy(Buf, Pos, res, 0, EndPos - Pos)
        Pos = EndPos
        Return res
    End Function

    ''' <summary>
    ''' Return all remaining bytes, up to the end without moving the current position
    ''' </summary>
    ''' <returns></returns>
    Public Function PeekToEnd() As Byte()
        ' Same as ReadToEnd, but Pos is left unchanged.
        Dim res(EndPos - Pos - 1) As Byte
        System.Array.Copy(Buf, Pos, res, 0, EndPos - Pos)
        Return res
    End Function

    ''' <summary>
    ''' Read a variable-length string
    ''' </summary>
    ''' <returns></returns>
    Public Function ReadString() As String
        Dim len As Integer = ReadVZInt()
        Dim res As String
        ' A zero length also covers a Nothing string written by BABuilder.AppendString.
        If len = 0 Then
            res = ""
        Else
            res = System.Text.Encoding.UTF8.GetString(Buf, Pos, len)
        End If
        Pos += len
        Return res
    End Function

    ''' <summary>
    ''' Read a variable-length integer
    ''' </summary>
    ''' <returns></returns>
    Public Function ReadVZInt() As Integer
        Dim t1 As Integer
        t1 = Buf(Pos)
        Pos += 1
        If (t1 And 128) = 0 Then Return t1
        ' Each following byte holds the next 7 higher bits. For example AC 02 gives 44 + (2 << 7)
        ' = 300.
        Return (t1 And 127) + (ReadVZInt() << 7)
    End Function

    ''' <summary>
    ''' Read a variable-length 64-bit integer
    ''' </summary>
    ''' <returns></returns>
    Public Function ReadVZInt64() As Long
        Dim t1 As Long
        t1 = Buf(Pos)
        Pos += 1
        If (t1 And 128) = 0 Then Return t1
        Return (t1 And 127) + (ReadVZInt64() << 7)
    End Function

    ''' <summary>
    ''' Read a variable-length date + time
    ''' </summary>
    ''' <returns></returns>
    Public Function ReadDateTime() As Date
        ' The stored value is a count of seconds from that base date. The resulting Date has an
        ' unspecified Kind.
        Return New Date(&H8C1220247E44000L).AddSeconds(ReadVZInt())  ' start at 1st Jan 2000
    End Function

    ''' <summary>
    ''' Read a variable-length date
    ''' </summary>
    ''' <returns></returns>
    Public Function ReadDate() As Date
        ' The stored value is a count of whole days from the same base date.
        Return New Date(&H8C1220247E44000L).AddDays(ReadVZInt())  ' start at 1st Jan 2000
    End Function

    ''' <summary>
    ''' Read a boolean value
    ''' </summary>
    ''' <returns></returns>
    Public Function ReadBool() As Boolean
        Dim res As Boolean
        ' Any nonzero byte counts as true. BABuilder.AppendBool writes 1 or 0.
        res = Buf(Pos) > 0
        Pos += 1
        Return res
    End Function

    ''' <summary>
    ''' Read a number then call <paramref name="readItem"/> that number of times to read a list of items
    ''' </summary>
    ''' <param name="readItem">Callback to read items</param>
    Public Sub ReadList(readItem As Action)
        ' The count prefix is a VZInt. A count of 0 reads no items.
        Dim cnt As Integer = ReadVZInt()
        For i = 1 To cnt
            readItem()
        Next
    End Sub

End Class
