' Decodes a byte buffer from offset into a lazy stream of entries, reading records back to back
' until none remain.
Imports System.Runtime.CompilerServices

Friend Module RecordReaders

    ''' <param name="offset">data から処理する最初の位置。</param>
    <Extension()> _
    Public Iterator Function ReadEntries(ByVal data As Byte(), ByVal offset As Integer) As IEnumerable(Of Entry)
        Dim reader As New DataReader(data, offset, 0)
        While reader.Remaining() > 0
            ' Record layout: flag, 16-bit kind, 16-bit TTL, 32-bit length plus data, 16-bit length
            ' plus UTF-8 note.
            Dim flag As Boolean = reader.ReadBoolean(False)
            Dim kind As DnsTypes.RecordType = CType(reader.ReadUInt16(), DnsTypes.RecordType)
            Dim item As Entry = Entry.Create(flag, kind)
            item.Ttl = reader.ReadUInt16()

            Dim length As Integer = reader.ReadInt32()
            item.SetData(reader.ReadBlock(length))

            length = reader.ReadUInt16()
            ' Without a note, Note keeps its value from Entry.Create.
            If length > 0 Then
                item.Note = System.Text.Encoding.UTF8.GetString(reader.ReadBytes(length))
            End If

            Yield item
        End While
    End Function

End Module
