' Collects bytes in a growable array and tracks the used length separately from the array's
' capacity. Each write reserves room through EnsureCapacity, copies at the current end and then
' advances size. Multi-byte integers are written most significant byte first, and strings as a
' variable-length byte count followed by UTF-8 bytes. Reset empties the writer but keeps its array
' for reuse.
Imports WelviLix.SimpleDNS

Namespace ByteBuffers
Friend Class ByteWriter
    Public Sub New()
        ReDim data(15)
    End Sub
    Public Sub New(ByVal capacity As Integer)
        ReDim data(capacity - 1)
    End Sub
    Public Sub Reset()
        size = 0
    End Sub
    Public Default Property Bytes(ByVal index As Integer) As Byte
        Get
            ' Reading past the written length returns 0 instead of failing, while writing there
            ' throws.
            If index >= size Then Return 0
            Return data(index)
        End Get
        Set(ByVal value As Byte)
            If index >= size Then Throw New IndexOutOfRangeException()
            data(index) = value
        End Set
    End Property
    Public Sub WriteByte(ByVal value As Byte)
        EnsureCapacity(size + 1)
        data(size) = value
        size += 1
    End Sub
    Public Sub WriteBytes(ByVal value As Byte())
        EnsureCapacity(size + value.Length)
        value.CopyTo(data, size)
        size += value.Length
    End Sub
    Public Sub WriteSegment(ByVal source As Byte(), ByVal offset As Integer, ByVal count As Integer)
        EnsureCapacity(size + count)
        Array.Copy(source, offset, data, size, count)
        size += count
    End Sub
    Public Sub WriteBuffer(ByVal other As ByteWriter)
        Dim otherLength = other.Length()
        EnsureCapacity(size + otherLength)
        other.CopyTo(data, size)
        size += otherLength
    End Sub
    Public Sub WriteStream(ByVal stream As IO.Stream, Optional ByVal blockSize As Integer = 512)
        Dim block(blockSize - 1) As Byte
        While True
            Dim bytesRead As Integer = stream.Read(block, 0, blockSize)
            If bytesRead = 0 Then Exit While
            EnsureCapacity(size + bytesRead)
            Array.Copy(block, 0, data, size, bytesRead)
            size += bytesRead
        End While
    End Sub
    Public Sub WriteDomName(ByVal name As DomName)
        Dim nameLength = name.Length()
        EnsureCapacity(size + nameLength)
        name.CopyBytesTo(data, size)
        size += nameLength
    End Sub
    Public Sub WriteBool(ByVal value As Boolean)
        EnsureCapacity(size + 1)
        data(size) = CByte(If(value, 1, 0))
        size += 1
    End Sub
    Public Sub WriteUInt16(ByVal value As UShort)
        EnsureCapacity(size + 2)
        data(size) = CByte(value >> 8)
        data(size + 1) = CByte(value And 255US)
        size += 2
    End Sub
    Public Sub WriteInt32(ByVal value As Integer)
        EnsureCapacity(size + 4)
        ' The first byte keeps only seven bits, so its top bit is always clear and bit 31 of the
        ' value is dropped; &H12345678 is written as 12 34 56 78.
        data(size) = CByte((value >> 24) And 127)
        data(size + 1) = CByte((value >> 16) And 255)
        data(size + 2) = CByte((value >> 8) And 255)
        data(size + 3) = CByte(value And 255)
        size += 4
    End Sub
    Public Sub WriteVarInt(ByVal value As Long)
        Do
            ' Each byte carries seven bits, lowest group first, and every byte except the last has
            ' &H80 set; 300 is written as AC 02.
            Dim low = value And 127
            ' The mask clears the sign bits that an arithmetic shift copies in, so negative values
            ' still reach zero and stop after ten bytes.
            value = (value >> 7) And &H1FFFFFFFFFFFFFFL
            If value = 0 Then
                WriteByte(CByte(low))
                Exit Do
            End If
            WriteByte(CByte(low Or &H80))
        Loop
    End Sub
    Public Sub WriteString(ByVal value As String)
        If value Is Nothing Then
            ' Nothing is written as one zero byte, which is the same byte an empty string
            ' produces.
            WriteByte(0)
        Else
            Dim encoded = System.Text.Encoding.UTF8.GetBytes(value)
            WriteVarInt(encoded.Length)
            WriteBytes(encoded)
        End If
    End Sub
    Public Sub FillTo(ByVal targetLength As Integer, ByVal fill As Byte)
        If size < targetLength Then
            EnsureCapacity(targetLength)
            For i = size To targetLength - 1
                data(i) = fill
            Next
            size = targetLength
        End If
    End Sub
    Public Sub EnsureCapacity(ByVal required As Integer)
        If data.Length < required Then
            ' Capacity doubles, starting from at least 1 so that a zero-length array can grow;
            ' with 16 bytes and 40 required it goes to 32, then 64.
            Dim newCapacity = Math.Max(data.Length * 2, 1)
            While newCapacity < required
                newCapacity *= 2
            End While
            ' With nothing written there is nothing to keep, so a new array is allocated without
            ' copying.
            If size > 0 Then
                ReDim Preserve data(newCapacity - 1)
            Else
                ReDim data(newCapacity - 1)
            End If
        End If
    End Sub
    Public ReadOnly Property Length() As Integer
        Get
            Return size
        End Get
    End Property
    Public Sub CopyTo(ByVal target As Byte(), ByVal offset As Integer)
        Array.Copy(data, 0, target, offset, size)
    End Sub
    Public Function ToArray() As Byte()
        If size = data.Length Then
            ' When the array is exactly full, the internal array itself is returned, so later
            ' changes made through the indexer show up in it.
            Return data
        Else
            Dim result(size - 1) As Byte
            Array.Copy(data, result, size)
            Return result
        End If
    End Function
    Private data() As Byte
    Private size As Integer
End Class
End Namespace
