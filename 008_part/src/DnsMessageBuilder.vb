' Builds a DNS wire-format message in a pooled 64 KiB buffer, starting from a header and a single
' question and then appending records section by section. The constructors write the header and
' the question. TryAddRecord and AddOptRecord then append records and raise the header count of
' the current section. The TryWrite* primitives, which a record's WriteTo calls back into, refuse
' any write that would pass SizeLimit. Name compression keeps a table of suffix offsets that is
' built lazily; every rewind drops that table. The caller must dispose the builder so its buffer
' returns to the pool.
Imports WelviLix.SimpleDNS

Partial Friend NotInheritable Class DnsMessageBuilder
    Inherits MessageBase
    Implements IDisposable

    Private disposedValue As Boolean
    ''' <summary>
    ''' Writes fail, returning False, once they would end past this many bytes.
    ''' </summary>
    Friend SizeLimit As Integer = 65535
    ''' <summary>
    ''' Rented when the field is initialised, so each instance holds one pooled buffer until
    ''' Dispose. A reused buffer is not cleared, so the constructors rewrite all 12 header bytes.
    ''' </summary>
    Private buffer As Byte() = RentBuffer()
    ''' <summary>
    ''' Next write offset, which is also the current message length.
    ''' </summary>
    Private position As Integer
    ''' <summary>
    ''' Index of the section being filled: 0 question, 1 answer, 2 authority, 3 additional. Its
    ''' count sits big-endian at header offset 4 + 2 * section.
    ''' </summary>
    Private section As Integer
    Private savedPosition As Integer
    Private savedSection As Integer
    Private savedCount As Integer
    ''' <summary>
    ''' Maps each name suffix to the offset where it was written. Compression pointers hold 14 bits,
    ''' so only offsets below 16384 are stored.
    ''' </summary>
    Private compressionTable As Dictionary(Of DomName, Integer) = Nothing
    ''' <summary>
    ''' The question name at offset 12, which seeds the compression table.
    ''' </summary>
    Private firstName As DomName
    Private Shared bufferPool As New Stack(Of Byte())

    ''' <summary>
    ''' Byte 2 = 128 sets only the QR bit, and the question count is set to 1. The question name
    ''' goes through the position &lt;= 12 branch of TryWriteName, so it is written uncompressed and
    ''' recorded as firstName.
    ''' </summary>
    Public Sub New(ByVal request As DnsRequest, Optional ByVal reserved As Integer = 0)
        ' Bytes given as reserved are held back from the request's maximum size.
        SizeLimit = request.GetMaxResponseSize() - reserved
        With request
            buffer(0) = CByte(.QueryId >> 8)
            buffer(1) = CByte(.QueryId)
            buffer(2) = 128
            buffer(3) = 0
            buffer(4) = 0
            buffer(5) = 1
            buffer(6) = 0
            buffer(7) = 0
            buffer(8) = 0
            buffer(9) = 0
            buffer(10) = 0
            buffer(11) = 0
            position = 12
            TryWriteName(.QueryName, False)
            buffer(position) = CByte(CInt(.QueryType) >> 8)
            buffer(position + 1) = CByte(CInt(.QueryType))
            buffer(position + 2) = CByte(CUShort(.QueryClass) >> 8)
            buffer(position + 3) = CByte(CUShort(.QueryClass))
            position += 4
        End With
        section = 0
    End Sub

    ''' <summary>
    ''' The flags' high byte is added to the opcode shifted into bits 3-6 of byte 2. The low byte
    ''' and rCode share byte 3. The class is fixed at 1, and Nothing defaults give 0.
    ''' </summary>
    Public Sub New(ByVal id As UShort, ByVal name As DomName, ByVal type As DNSRecType,
                   Optional ByVal flags As DnsFlags = Nothing,
                   Optional ByVal opCode As DnsConstants.DnsOpCode = Nothing,
                   Optional ByVal rCode As DnsConstants.DnsResponseCode = Nothing)
        buffer(0) = CByte(id >> 8)
        buffer(1) = CByte(id)
        buffer(2) = CByte((CUShort(flags) >> 8) + (CInt(opCode) << 3))
        buffer(3) = CByte((CUShort(flags) And 255) + CByte(rCode))
        buffer(4) = 0
        buffer(5) = 1
        buffer(6) = 0
        buffer(7) = 0
        buffer(8) = 0
        buffer(9) = 0
        buffer(10) = 0
        buffer(11) = 0
        position = 12
        TryWriteName(name, False)
        buffer(position) = CByte(CInt(type) >> 8)
        buffer(position + 1) = CByte(CInt(type))
        buffer(position + 2) = 0
        buffer(position + 3) = 1
        position += 4
        section = 0
    End Sub

    ''' <summary>
    ''' Pops a pooled buffer when there is one; otherwise it allocates 65536 bytes (upper bound
    ''' 65535).
    ''' </summary>
    Private Shared Function RentBuffer() As Byte()
        SyncLock bufferPool
            If bufferPool.Count > 0 Then
                Return bufferPool.Pop()
            End If
        End SyncLock
        Return New Byte(65535) {}
    End Function

    Private Shared Sub ReturnBuffer(ByVal buf As Byte())
        SyncLock bufferPool
            ' At most 25 buffers are kept. Any extra buffer is left to the garbage collector.
            If bufferPool.Count >= 25 Then Return
            bufferPool.Push(buf)
        End SyncLock
    End Sub

    Protected Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                ReturnBuffer(buffer)
            End If
        End If
        ' Set even when disposing is False, so the buffer is pushed back at most once.
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub

    Friend Function GetWritePosition() As Integer
        Return position
    End Function

    ''' <summary>
    ''' Reads the big-endian count of the current section from the header.
    ''' </summary>
    Private Function GetSectionCount() As Integer
        Select Case section
            Case 0
                Return (CInt(buffer(4)) << 8) + buffer(5)
            Case 1
                Return (CInt(buffer(6)) << 8) + buffer(7)
            Case 2
                Return (CInt(buffer(8)) << 8) + buffer(9)
            Case 3
                Return (CInt(buffer(10)) << 8) + buffer(11)
            Case Else
                Throw New Exception("Unknown section")
        End Select
    End Function

    Private Sub SetSectionCount(ByVal value As Integer)
        Select Case section
            Case 0
                buffer(4) = CByte(value >> 8)
                buffer(5) = CByte(value)
            Case 1
                buffer(6) = CByte(value >> 8)
                buffer(7) = CByte(value)
            Case 2
                buffer(8) = CByte(value >> 8)
                buffer(9) = CByte(value)
            Case 3
                buffer(10) = CByte(value >> 8)
                buffer(11) = CByte(value)
            Case Else
                Throw New Exception("Unknown section")
        End Select
    End Sub

    Friend Function GetCountAt(ByVal index As Integer) As Integer
        ' Reads the count at index without the section check, for example index 1 gives bytes 6-7.
        Return CInt(buffer(index * 2 + 4)) << 8 Or buffer(index * 2 + 5)
    End Function

    ''' <summary>
    ''' Sections can only move forward because they lie back to back on the wire. On any failure,
    ''' position returns to startPos and the count is left unchanged.
    ''' </summary>
    Friend Function TryAddRecord(ByVal sectionIndex As Integer, ByVal record As DnsRecord, ByVal maxTtl As Integer) As Boolean
        If sectionIndex < section Then
            Throw New Exception("cannot add record to previous section")
        End If
        Dim ttl As Integer
        Dim startPos = position
        With record
            ' A failed add also drops the compression table, as RestoreState does: names written
            ' since startPos left entries that point at bytes the next record overwrites.
            If Not TryWriteName(.Name, True) Then
                position = startPos
                compressionTable = Nothing
                Return False
            End If
            ' The 10 fixed bytes are type, class, TTL and RDLENGTH.
            If position + 10 > SizeLimit Then
                position = startPos
                compressionTable = Nothing
                Return False
            End If
            buffer(position) = CByte(CInt(.RecType) >> 8)
            buffer(position + 1) = CByte(CInt(.RecType))
            buffer(position + 2) = 0
            buffer(position + 3) = 1
            ' A negative maxTtl means no cap. For example, maxTtl 300 with CurrentTtl 3600 gives
            ' 300.
            ttl = If(maxTtl < 0, .CurrentTtl(), Math.Min(maxTtl, .CurrentTtl()))
            buffer(position + 4) = CByte(ttl >> 24)
            buffer(position + 5) = CByte(ttl >> 16)
            buffer(position + 6) = CByte(ttl >> 8)
            buffer(position + 7) = CByte(ttl)
            position += 10
            Dim dataStart = position
            If Not .WriteTo(Me) Then
                position = startPos
                compressionTable = Nothing
                Return False
            End If
            Dim dataLength = position - dataStart
            ' RDLENGTH is backfilled once WriteTo has shown how many data bytes it wrote.
            buffer(dataStart - 2) = CByte(dataLength >> 8)
            buffer(dataStart - 1) = CByte(dataLength)
        End With
        ' Jumping ahead, for example from 0 to 3, leaves the counts of the skipped sections as
        ' they are.
        section = sectionIndex
        SetSectionCount(GetSectionCount() + 1)
        Return True
    End Function

    ''' <summary>
    ''' Appends an 11-byte EDNS pseudo-record: root name, type 41, class set to the configured
    ''' payload size, and a zero TTL and RDLENGTH. Setting 128 at offset 7 raises the DO bit in the
    ''' flags half of the TTL.
    ''' </summary>
    Friend Sub AddOptRecord(ByVal dnssecOk As Boolean)
        section = 3
        SetSectionCount(GetSectionCount() + 1)
        Array.Clear(buffer, position, 11)
        buffer(position + 2) = 41
        buffer(position + 3) = CByte(ServerHost.Settings.EdnsPayload >> 8)
        buffer(position + 4) = CByte(ServerHost.Settings.EdnsPayload)
        If dnssecOk Then
            buffer(position + 7) = 128
        End If
        position += 11
    End Sub

    Friend Function ToArray() As Byte()
        Return ArrayUtility.SubBuf(buffer, 0, position)
    End Function

    Friend Function ToSegment() As ArraySegment(Of Byte)
        Return New ArraySegment(Of Byte)(ArrayUtility.SubBuf(buffer, 0, position))
    End Function

    ''' <summary>
    ''' mac receives the MAC the signer computed over the current bytes.
    ''' </summary>
    Friend Function SignWithTsig(ByVal keyInfo As MasterKeyInfo, ByRef mac As Byte()) As Byte()
        Dim writer As New TsigResponseWriter
        writer.Key = keyInfo
        Dim result = writer.SignRequest(ToArray())
        mac = writer.Mac
        Return result
    End Function

    Friend Sub CopyTo(ByVal target As Byte(), ByVal offset As Integer)
        Array.Copy(buffer, 0, target, offset, position)
    End Sub

    Friend Sub WriteTo(ByVal sink As BABuilder)
        sink.Append(buffer, 0, position)
    End Sub

    ''' <summary>
    ''' Rewrites the flag bytes with QR forced on, then copies the request's raw question-name bytes
    ''' over the name at offset 12. The result is a copy of the bytes written so far.
    ''' </summary>
    Friend Function BuildReply(ByVal request As DnsRequest, ByVal flags As DnsFlags, ByVal opCode As DnsConstants.DnsOpCode, ByVal rCode As DnsConstants.DnsResponseCode) As Byte()
        buffer(2) = CByte(128 Or (CUShort(flags) >> 8) Or (CInt(opCode) << 3))
        buffer(3) = CByte((CUShort(flags) And 255) Or CByte(rCode))
        request.RawQueryName.CopyBytesTo(buffer, 12)
        Return ArrayUtility.SubBuf(buffer, 0, position)
    End Function

    Friend Function BuildSignedReply(ByVal request As DnsRequest, ByVal flags As DnsFlags, ByVal opCode As DnsConstants.DnsOpCode, ByVal rCode As DnsConstants.DnsResponseCode, ByVal context As TsigContext, ByVal keyInfo As MasterKeyInfo) As Byte()
        Dim headerCode As DnsConstants.DnsResponseCode
        ' The header RCODE field holds only 4 bits. Extended codes above 15 therefore appear as
        ' NotAuth in the header, and the full rCode goes to the TSIG signer.
        If CByte(rCode) > 15 Then
            headerCode = DnsConstants.DnsResponseCode.NotAuth
        Else
            headerCode = rCode
        End If
        buffer(2) = CByte(128 Or (CUShort(flags) >> 8) Or (CInt(opCode) << 3))
        buffer(3) = CByte((CUShort(flags) And 255) Or CByte(headerCode))
        request.RawQueryName.CopyBytesTo(buffer, 12)
        Dim writer As New TsigResponseWriter With {.Context = context, .Key = keyInfo}
        Return writer.Sign(ToArray(), rCode)
    End Function

    ''' <summary>
    ''' Records position, section and that section's count, so a group of records can be undone.
    ''' </summary>
    Friend Sub SaveState()
        savedPosition = position
        savedSection = section
        savedCount = GetSectionCount()
    End Sub

    ''' <summary>
    ''' Zeros the counts of sections entered after SaveState and then restores the saved count. For
    ''' example, after saving in section 1 with count 2 and adding to sections 1 and 3, the counts
    ''' for 3 and 2 become 0 and section 1 becomes 2. The compression table is dropped because its
    ''' entries may point past the rewound position.
    ''' </summary>
    Friend Sub RestoreState()
        While section > savedSection
            SetSectionCount(0)
            section -= 1
        End While
        SetSectionCount(savedCount)
        position = savedPosition
        compressionTable = Nothing
    End Sub

    Public Overrides Function TryWriteBytes(ByVal data As Byte()) As Boolean
        If position + data.Length > SizeLimit Then Return False
        Array.Copy(data, 0, buffer, position, data.Length)
        position += data.Length
        Return True
    End Function

    Public Overrides Function TryWriteWritable(ByVal item As IWireWritable) As Boolean
        If position + item.Length > SizeLimit Then Return False
        item.WriteTo(buffer, position)
        position += item.Length
        Return True
    End Function

    Public Function TryWriteByte(ByVal value As Byte) As Boolean
        If position + 1 > SizeLimit Then Return False
        buffer(position) = value
        position += 1
        Return True
    End Function

    ''' <summary>
    ''' Names at or before offset 12 are the question and are copied whole.
    ''' </summary>
    Public Overrides Function TryWriteName(ByVal name As DomName, ByVal compress As Boolean) As Boolean
        Dim offset As Integer = 0
        Dim fullLength = name.Length()
        If position <= 12 Then
            firstName = name
            If position + fullLength > SizeLimit Then Return False
            name.CopyBytesTo(buffer, position)
            position += fullLength
            Return True
        End If
        If compressionTable Is Nothing Then
            compressionTable = New Dictionary(Of DomName, Integer)
            Dim firstLength = firstName.Length()
            For Each firstSuffix In firstName.ToLower().UpToLevel(1)
                compressionTable.Add(firstSuffix, 12 + firstLength - firstSuffix.Length())
            Next
        End If
        ' Walks suffixes from the full name toward the root. The first match in the table ends the
        ' walk.
        For Each suffix In name.UpToRoot()
            If suffix.IsRoot() Then
                If position + fullLength > SizeLimit Then Return False
                name.CopyBytesTo(buffer, position)
                position += fullLength
                Return True
            End If
            If compress AndAlso compressionTable.TryGetValue(suffix, offset) Then
                ' The labels in front of the suffix are copied, then a 2-byte pointer. For
                ' example, mail.example.com. (18 bytes) matching example.com. (13 bytes) at 16
                ' writes 5 label bytes and then C0 10.
                Dim writeLength = fullLength - suffix.Length() + 2
                If position + writeLength > SizeLimit Then Return False
                If writeLength > 2 Then
                    name.CopyBytesTo(buffer, position, writeLength - 2)
                End If
                buffer(position + writeLength - 2) = CByte(192 + (offset >> 8))
                buffer(position + writeLength - 1) = CByte(offset)
                position += writeLength
                Return True
            End If
            ' Where this suffix will start if the whole name is written here. It is added to the
            ' table before the write is known to fit, which is why failed writes drop the table.
            offset = position + fullLength - suffix.Length()
            If offset < 16384 Then
                If Not compressionTable.ContainsKey(suffix) Then
                    compressionTable.Add(suffix, offset)
                End If
            ElseIf Not compress Then
                If position + fullLength > SizeLimit Then Return False
                name.CopyBytesTo(buffer, position)
                position += fullLength
                Return True
            End If
        Next
        ' Reaching this line means the walk ended without a root suffix. The state is reported for
        ' diagnosis.
        Throw New Exception("Should never be reached - FullLen=" & fullLength & ",curPos=" & position & ",i=" & offset & ",Dom=" & name.DebugOutput() & ",Zip=" & compress)
    End Function

    Public Overrides Function TryWriteUInt16(ByVal value As UShort) As Boolean
        If position + 2 > SizeLimit Then Return False
        buffer(position) = CByte(value >> 8)
        buffer(position + 1) = CByte(value)
        position += 2
        Return True
    End Function

End Class
