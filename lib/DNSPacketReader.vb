' Reads a DNS message held in a byte array through a moving cursor, CurPos, which starts at 12 by
' default, just past the fixed message header. Read and Skip methods advance the cursor without
' bounds checks, while the Try methods check Remaining against PacketLength first and return False
' instead. Header fields are read from fixed offsets, independent of the cursor. Domain names are
' decoded by DomName, which receives the reader's array, cursor and a per-reader dictionary keyed
' by position.
Imports WelviLix.SimpleDNS

Friend Class DNSPacketReader

    Private PacketData As Byte()
    Private UnzipPosCache As New Dictionary(Of Integer, DomName)
    Private PacketLength As Integer
    Public CurPos As Integer

    Public Sub New(data As Byte())
        PacketData = data
        PacketLength = data.Length
        CurPos = 12
    End Sub

    ''' <summary>
    ''' length can be less than data.Length, so the reader stops early inside a larger buffer.
    ''' </summary>
    Public Sub New(data As Byte(), length As Integer, Optional pos As Integer = 12)
        PacketData = data
        PacketLength = length
        CurPos = pos
    End Sub

    Friend Function Remaining() As Integer
        Return PacketLength - CurPos
    End Function

    Friend Sub Skip(ct As Integer)
        CurPos += ct
    End Sub

    Friend Function TrySkip(ct As Integer) As Boolean
        If Remaining() < ct Then Return False
        CurPos += ct
        Return True
    End Function

    Friend Function ReadReader(count As Integer) As DNSPacketReader
        ' The sub-reader shares the same array but ends at CurPos + count, so its Remaining is
        ' limited to those bytes; this reader moves past them at once. The sub-reader gets its own
        ' empty domain dictionary.
        Dim rv As New DNSPacketReader(PacketData, CurPos + count, CurPos)
        CurPos += count
        Return rv
    End Function

    Friend Function ReadUInt32() As UInteger
        Dim v As UInteger = CUInt(PacketData(CurPos)) << 24 Or CUInt(PacketData(CurPos + 1)) << 16 Or CUInt(PacketData(CurPos + 2)) << 8 Or PacketData(CurPos + 3)
        CurPos += 4
        Return v
    End Function

    Friend Function ReadInt32() As Integer
        ' Clears the top bit of the first byte, so the value is in 0..Integer.MaxValue.
        Dim v As Integer = CInt(PacketData(CurPos) And 127) << 24 Or CInt(PacketData(CurPos + 1)) << 16 Or CInt(PacketData(CurPos + 2)) << 8 Or PacketData(CurPos + 3)
        CurPos += 4
        Return v
    End Function

    Friend Function ReadUInt16() As UShort
        Dim v As UShort = CUShort(PacketData(CurPos)) << 8 Or PacketData(CurPos + 1)
        CurPos += 2
        Return v
    End Function

    Friend Function ReadByte() As Byte
        Dim v As Byte = PacketData(CurPos)
        CurPos += 1
        Return v
    End Function

    Friend Sub ReadBytesTo(toBuf As Byte(), toPos As Integer, count As Integer)
        Array.Copy(PacketData, CurPos, toBuf, toPos, count)
        CurPos += count
    End Sub

    Friend Function ReadBytes(count As Integer) As Byte()
        Dim rv(count - 1) As Byte
        Array.Copy(PacketData, CurPos, rv, 0, count)
        CurPos += count
        Return rv
    End Function

    Public Function ReadVZInt() As Integer
        Dim b As Integer = PacketData(CurPos)
        CurPos += 1
        If (b And 128) = 0 Then Return b
        ' Seven bits per byte, lowest group first; a set top bit means another byte follows. Bytes
        ' 150, 1 give (150 And 127) + (1 << 7) = 22 + 128 = 150.
        Return (b And 127) + (ReadVZInt() << 7)
    End Function

    Friend Function PeekByte(Optional offSet As Integer = 0) As Byte
        Return PacketData(CurPos + offSet)
    End Function

    Friend Function PeekUInt16(Optional offSet As Integer = 0) As UShort
        Dim p As Integer = CurPos + offSet
        Return CUShort(PacketData(p)) << 8 Or PacketData(p + 1)
    End Function

    Friend Function PeekInt32(Optional offSet As Integer = 0) As Integer
        Dim p As Integer = CurPos + offSet
        Return CInt(PacketData(p) And 127) << 24 Or CInt(PacketData(p + 1)) << 16 Or CInt(PacketData(p + 2)) << 8 Or PacketData(p + 3)
    End Function

    Friend Function ReadDomain(Optional PreserveCase As Boolean = False) As DomName
        Dim rv As DomName = Nothing
        If Not DomName.TryUnzip(PacketData, UnzipPosCache, PreserveCase, CurPos, rv) Then Throw New Exception("Failed to read domain name")
        Return rv
    End Function

    Friend Function TryReadDomain(ByRef rtDom As DomName, Optional PreserveCase As Boolean = False) As Boolean
        Return DomName.TryUnzip(PacketData, UnzipPosCache, PreserveCase, CurPos, rtDom)
    End Function

    Friend Function TrySkipDomain() As Boolean
        Return DomName.TrySkip(PacketData, PacketLength, CurPos)
    End Function

    Friend Sub CopyTo(toBuf As Byte(), length As Integer)
        Array.Copy(PacketData, toBuf, length)
    End Sub

    Friend Function CloneData() As Byte()
        Dim rv(PacketLength - 1) As Byte
        Array.Copy(PacketData, rv, PacketLength)
        Return rv
    End Function

    Friend Function ID() As UShort
        Return CUShort(PacketData(0)) << 8 Or PacketData(1)
    End Function

    ''' <summary>
    ''' Byte 2 holds, from high to low bit, QR, a four-bit opcode, AA, TC and RD; byte 3 holds RA in
    ''' bit 7, AD in bit 5 and the response code in the low four bits.
    ''' </summary>
    Friend Function Flags1() As Byte
        Return PacketData(2)
    End Function

    Friend Function Flags2() As Byte
        Return PacketData(3)
    End Function

    Friend Function IsResponse() As Boolean
        Return (PacketData(2) And 128) = 128
    End Function

    Friend Function RD() As Boolean
        Return (PacketData(2) And 1) <> 0
    End Function

    Friend Function OpCode() As DNSUtil.DNSOpCode
        Return CType((PacketData(2) >> 3) And 15, DNSUtil.DNSOpCode)
    End Function

    Friend Function SecCt(index As Integer) As Integer
        ' Index 0 to 3 selects the question, answer, authority and additional counts at offsets 4,
        ' 6, 8 and 10.
        Dim p As Integer = (index << 1) + 4
        Return CUShort(PacketData(p)) << 8 Or PacketData(p + 1)
    End Function

    Friend Function AA() As Boolean
        Return (PacketData(2) And 4) = 4
    End Function

    Friend Function TC() As Boolean
        Return (PacketData(2) And 2) = 2
    End Function

    Friend Function RA() As Boolean
        Return (PacketData(3) And 128) = 128
    End Function

    Friend Function AD() As Boolean
        Return (PacketData(3) And 32) = 32
    End Function

    Friend Function RCode() As DNSUtil.DNSRCode
        Return CType(PacketData(3) And 15, DNSUtil.DNSRCode)
    End Function

    Friend Function TrySkipRecs(count As Integer) As Boolean
        For i = 1 To count
            If Not TrySkipDomain() Then Return False
            ' After the name come type, class and TTL (8 bytes), then the two-byte data length,
            ' hence the check for 10.
            If Remaining() < 10 Then Return False
            Skip(8)
            Dim rdLen As UShort = ReadUInt16()
            If Remaining() < rdLen Then Return False
            Skip(rdLen)
        Next
        Return True
    End Function

    Friend Function TrySkipQuestions(count As Integer) As Boolean
        For i = 1 To count
            If Not TrySkipDomain() Then Return False
            ' A question has only type and class, 4 bytes, after its name.
            If Remaining() < 4 Then Return False
            Skip(4)
        Next
        Return True
    End Function

    Friend Sub SkipRecs(count As Integer)
        If Not TrySkipRecs(count) Then Throw New Exception("Failed to skip record")
    End Sub

End Class
