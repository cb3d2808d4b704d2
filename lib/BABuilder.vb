''' <summary>
''' Used to build byte arrays, like stringbuilder for byte arrays
''' </summary>
Friend Class BABuilder
    Private BA() As Byte
    ''' <summary>
    ''' Count of bytes written so far; BA can be longer, and bytes from Pos onward are spare
    ''' capacity.
    ''' </summary>
    Private Pos As Integer

    Public Sub New()
        ReDim BA(15)
    End Sub
    Public Sub New(InitSize As Integer)
        ReDim BA(InitSize - 1)
    End Sub

    Public Sub Clear()
        ' The array is kept, so old bytes stay in place until they are overwritten.
        Pos = 0
    End Sub

    Default Public Property Bytes(Index As Integer) As Byte
        Get
            ' An index at or past Length returns 0 instead of throwing, unlike the setter.
            If Index >= Pos Then Return Nothing Else Return BA(Index)
        End Get
        Set(value As Byte)
            If Index >= Pos Then Throw New IndexOutOfRangeException
            BA(Index) = value
        End Set
    End Property

    Public Sub Append(NewByte As Byte)
        EnsureCapacity(Pos + 1)
        BA(Pos) = NewByte
        Pos += 1
    End Sub

    Public Sub Append(FromBA() As Byte)
        EnsureCapacity(Pos + FromBA.Length)
        FromBA.CopyTo(BA, Pos)
        Pos += FromBA.Length
    End Sub

    Public Sub Append(FromBA() As Byte, FromPos As Integer, Length As Integer)
        EnsureCapacity(Pos + Length)
        Array.Copy(FromBA, FromPos, BA, Pos, Length)
        Pos += Length
    End Sub

    Public Sub Append(FromBABuilder As BABuilder)
        Dim Len As Integer = FromBABuilder.Length
        EnsureCapacity(Pos + Len)
        FromBABuilder.CopyTo(BA, Pos)
        Pos += Len
    End Sub

    ''' <summary>
    ''' Reads chunks until Read returns 0; the stream is left open.
    ''' </summary>
    Public Sub Append(strm As IO.Stream, Optional chunkSize As Integer = 512)
        Dim tmp(chunkSize - 1) As Byte
        While True
            Dim nr As Integer = strm.Read(tmp, 0, chunkSize)
            If nr = 0 Then Exit Sub
            EnsureCapacity(Pos + nr)
            Array.Copy(tmp, 0, BA, Pos, nr)
            Pos += nr
        End While
    End Sub

    Public Sub AppendDomName(d As WelviLix.SimpleDNS.DomName)
        Dim Len As Integer = d.Length
        EnsureCapacity(Pos + Len)
        d.CopyBytesTo(BA, Pos)
        Pos += Len
    End Sub

    Public Sub AppendBool(v As Boolean)
        EnsureCapacity(Pos + 1)
        BA(Pos) = If(v, 1, 0)
        Pos += 1
    End Sub

    Public Sub AppendNum(value As UInt16)
        EnsureCapacity(Pos + 2)
        ' Big-endian: the high byte is written first.
        BA(Pos + 0) = CType(value >> 8, Byte)
        BA(Pos + 1) = CType(value And 255, Byte)
        Pos += 2
    End Sub

    Public Sub AppendNum(value As Int32)
        EnsureCapacity(Pos + 4)
        ' The top bit is masked off, matching BAReader.ReadInt32, which also drops it; for example
        ' -1 is written as 7F FF FF FF and reads back as 2147483647.
        BA(Pos + 0) = (value >> 24) And 127
        BA(Pos + 1) = (value >> 16) And 255
        BA(Pos + 2) = (value >> 8) And 255
        BA(Pos + 3) = value And 255
        Pos += 4
    End Sub

    Public Sub AppendVZInt(v As Int64)
        Do
            Dim b As Int64 = v And 127
            ' The mask clears the bits that the arithmetic shift copies in from the sign, so a
            ' negative value still reaches 0 after at most 10 bytes. For example, 300 gives 44
            ' with the continuation bit set (AC), then 2 (02), which ReadVZInt decodes as 44 + (2
            ' << 7) = 300.
            v = (v >> 7) And &H1FFFFFFFFFFFFFFL
            If v = 0 Then
                Append(CType(b, Byte))
                Exit Do
            Else
                Append(CType(b Or 128, Byte))
            End If
        Loop
    End Sub

    Public Sub AppendString(v As String)
        If v Is Nothing Then
            ' A single zero length byte, so Nothing reads back as "", the same as an empty string.
            Append(0)
        Else
            Dim TmpBA() As Byte = Text.Encoding.UTF8.GetBytes(v)
            AppendVZInt(TmpBA.Length)
            Append(TmpBA)
        End If
    End Sub

    Public Sub Pad(totalLength As Integer, padVal As Byte)
        ' Never shortens the content; padding happens only when totalLength is larger.
        If Pos >= totalLength Then Exit Sub
        EnsureCapacity(totalLength)
        For i As Integer = Pos To totalLength - 1
            BA(i) = padVal
        Next
        Pos = totalLength
    End Sub

    Public Sub EnsureCapacity(MinSize As Integer)
        If BA.Length < MinSize Then
            ' Math.Max covers an empty array from New(0). Example: with capacity 16 and MinSize
            ' 40, the size grows 32 then 64.
            Dim NewSize As Integer = Math.Max(BA.Length * 2, 1)
            Do While NewSize < MinSize
                NewSize *= 2
            Loop
            ' With nothing written there is nothing to keep, so a fresh array is allocated.
            If Pos > 0 Then
                ReDim Preserve BA(NewSize - 1)
            Else
                ReDim BA(NewSize - 1)
            End If
        End If
    End Sub

    Public ReadOnly Property Length As Integer
        Get
            Return Pos
        End Get
    End Property

    Public Sub CopyTo(ToBA() As Byte, ToPos As Integer)
        ' Copies only the first Length bytes; the destination must have room for them from ToPos.
        Array.Copy(BA, 0, ToBA, ToPos, Pos)
    End Sub

    Public Function ToBytes() As Byte()
        ' When the buffer is exactly full, a copy of the whole internal array is returned, so later
        ' writes after Clear do not change it.
        If Pos = BA.Length Then
            Return CType(BA.Clone(), Byte())
        Else
            ' When Pos is 0 this creates an empty array.
            Dim Tmp(Pos - 1) As Byte
            Array.Copy(BA, Tmp, Pos)
            Return Tmp
        End If
    End Function

End Class
