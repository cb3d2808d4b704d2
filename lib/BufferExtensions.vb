' Helpers for raw byte arrays: joining, comparing, hashing, hex output and big-endian reads and
' writes of 16, 32 and 64-bit values at a given index. The signed read and write helpers mask off
' the top bit of the most significant byte, so a signed value read back is never negative. No
' bounds checks are made, so indexes past the end raise the array's own exception.
Imports System.Runtime.CompilerServices

Friend Module BufferExtensions


    Friend Function ConcatArrays(Of T)(ParamArray arr As T()()) As T()
        ' Sums all lengths first so the result is allocated once; for arrays of length 2 and 3 the
        ' result has 5 elements.
        Dim total As Integer = 0
        For i = 0 To arr.Length - 1
            total += arr(i).Length
        Next
        Dim rv(total - 1) As T
        Dim pos As Integer = 0
        For i = 0 To arr.Length - 1
            Array.Copy(arr(i), 0, rv, pos, arr(i).Length)
            pos += arr(i).Length
        Next
        Return rv
    End Function

    <Extension()>
    Public Function DataEquals(buf1 As Byte(), buf2 As Byte()) As Boolean
        If buf1.Length <> buf2.Length Then Return False
        For i = 0 To buf1.Length - 1
            If buf1(i) <> buf2(i) Then Return False
        Next
        Return True
    End Function

    <Extension()>
    Public Function GetUInt16(buf As Byte(), index As Integer) As UShort
        ' Big-endian: bytes 1,2 at index give 1*256+2 = 258.
        Return CUShort(buf(index)) << 8 Or buf(index + 1)
    End Function

    <Extension()>
    Friend Function GetInt16(buf As Byte(), index As Integer) As Short
        ' And 127 clears the sign bit, so bytes 255,255 read as 32767, not -1.
        Return CShort(buf(index) And 127) << 8 Or buf(index + 1)
    End Function

    <Extension()>
    Friend Function GetUInt32(buf As Byte(), index As Integer) As UInteger
        Return CUInt(buf(index)) << 24 Or CUInt(buf(index + 1)) << 16 Or CUInt(buf(index + 2)) << 8 Or buf(index + 3)
    End Function

    <Extension()>
    Friend Function GetInt32(buf As Byte(), index As Integer) As Integer
        Return CInt(buf(index) And 127) << 24 Or CInt(buf(index + 1)) << 16 Or CInt(buf(index + 2)) << 8 Or buf(index + 3)
    End Function

    <Extension()>
    Friend Function GetInt64(buf As Byte(), index As Integer) As Long
        Return CLng(buf(index) And 127) << 56 Or CLng(buf(index + 1)) << 48 Or CLng(buf(index + 2)) << 40 Or CLng(buf(index + 3)) << 32 Or
               CLng(buf(index + 4)) << 24 Or CLng(buf(index + 5)) << 16 Or CLng(buf(index + 6)) << 8 Or buf(index + 7)
    End Function

    <Extension()>
    Friend Sub SetInt(buf As Byte(), index As Integer, value As UShort)
        buf(index) = CByte(value >> 8)
        buf(index + 1) = CByte(value And 255)
    End Sub

    <Extension()>
    Friend Sub SetInt(buf As Byte(), index As Integer, value As Short)
        buf(index) = CByte((value >> 8) And 127)
        buf(index + 1) = CByte(value And 255)
    End Sub

    <Extension()>
    Friend Sub SetInt(buf As Byte(), index As Integer, value As UInteger)
        buf(index) = CByte(value >> 24)
        buf(index + 1) = CByte(value >> 16 And 255UL)
        buf(index + 2) = CByte(value >> 8 And 255UL)
        buf(index + 3) = CByte(value And 255UL)
    End Sub

    <Extension()>
    Friend Sub SetInt(buf As Byte(), index As Integer, value As Integer)
        ' The top bit is dropped, matching what GetInt32 reads back.
        buf(index) = CByte(value >> 24 And 127)
        buf(index + 1) = CByte(value >> 16 And 255)
        buf(index + 2) = CByte(value >> 8 And 255)
        buf(index + 3) = CByte(value And 255)
    End Sub

    <Extension()>
    Friend Sub SetInt(buf As Byte(), index As Integer, value As Long)
        ' And 127L keeps the written value within the bits GetInt64 reads back.
        buf(index) = CByte(value >> 56 And 127L)
        buf(index + 1) = CByte(value >> 48 And 255L)
        buf(index + 2) = CByte(value >> 40 And 255L)
        buf(index + 3) = CByte(value >> 32 And 255L)
        buf(index + 4) = CByte(value >> 24 And 255L)
        buf(index + 5) = CByte(value >> 16 And 255L)
        buf(index + 6) = CByte(value >> 8 And 255L)
        buf(index + 7) = CByte(value And 255L)
    End Sub

    <Extension()>
    Friend Function ToHex(buf As Byte(), index As Integer, length As Integer) As String
        Dim chars(length * 2 - 1) As Char
        Dim b As Byte
        For i = 0 To length - 1
            b = buf(index + i)
            ' High nibble then low nibble, in uppercase: 171 gives "AB".
            chars(i << 1) = "0123456789ABCDEF"(b >> 4)
            chars((i << 1) + 1) = "0123456789ABCDEF"(b And 15)
        Next
        Return New String(chars)
    End Function

    <Extension()>
    Friend Function ToHex(buf As Byte()) As String
        Return ToHex(buf, 0, buf.Length)
    End Function

    <Extension()>
    Friend Function ToHexL(buf As Byte()) As String
        Return ToHex(buf, 0, buf.Length).ToLower()
    End Function

    <Extension()>
    Public Function GetHashCodeJH(ba As Byte()) As Integer
        ' Add, shift and xor per byte spread each input bit across the 32-bit state; the three
        ' steps after the loop mix the final value further.
        Dim h As UInteger = 0UI
        For i = 0 To ba.Length - 1
            h += ba(i)
            h += h << 10
            h = h Xor (h >> 6)
        Next
        h += h << 3
        h = h Xor (h >> 11)
        h += h << 15
        ' Reinterprets the unsigned bits as a signed Integer: &H80000000 gives Integer.MinValue
        ' and &HFFFFFFFF gives -1, since -(2147483647 - 2147483647) - 1 = -1.
        If h < 2147483648L Then
            Return CInt(h)
        Else
            Return -(Integer.MaxValue - CInt(h And &H7FFFFFFFUI)) - 1
        End If
    End Function

    <Extension()>
    Public Function CompareDataTo(buf As Byte(), other As Byte()) As Integer
        Dim c As Integer
        ' Lexicographic by byte; when one array is a prefix of the other, the shorter sorts first,
        ' so {1,2} against {1,2,3} gives -1.
        For i = 0 To Math.Min(buf.Length, other.Length) - 1
            c = buf(i).CompareTo(other(i))
            If c <> 0 Then Return c
        Next
        Return buf.Length.CompareTo(other.Length)
    End Function

    <Extension()>
    Public Function SubBuf(buf As Byte(), Optional index As Integer = 0, Optional length As Integer = -1) As Byte()
        ' A length of -1 means up to the end of buf.
        If length = -1 Then length = buf.Length - index
        Dim rv(length - 1) As Byte
        Array.Copy(buf, index, rv, 0, length)
        Return rv
    End Function

    <Extension()>
    Public Function Concat(ba As Byte(), buf As Byte()) As Byte()
        ' Returns a new array; neither input is changed.
        Dim rv(ba.Length + buf.Length - 1) As Byte
        ba.CopyTo(rv, 0)
        buf.CopyTo(rv, ba.Length)
        Return rv
    End Function

End Module
