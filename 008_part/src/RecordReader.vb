' Lazily decodes records from a byte buffer until no bytes remain: a name, a 16-bit kind, a 16-bit
' data length and that data, then a 16-bit text length and that much UTF-8 text.
Imports System.Text

<RecordModule>
Friend Module RecordReader

    Iterator Function Records(ByVal _mem As Byte(), Optional ByVal offset As Int32 = 0) As Generic.IEnumerable(Of DnsRecord)
        Dim rr As New RecordDataReader(_mem, offset, 0)

        While rr.Length > 0
            Dim _name As DomName = rr.ReadName(False)
            Dim t As RecordCatalog.RecordKind = rr.ReadInt16
            Dim r As DnsRecord = DnsRecord.Create(_name, t)
            r.DataLength = rr.ReadInt16

            Dim pos As Int32 = rr.Offset
            r.ReadFromStream(rr.Slice(pos))
            ' Moves rr past the data bytes by the stated length, whatever the record read from its
            ' slice.
            rr.ReadBytes(r.DataLength)

            pos = rr.ReadInt16
            If pos > 0 Then
                r.Data = Text.Encoding.UTF8.GetString(rr.ReadBytes(pos))
            End If

            Yield r
        End While

    End Function

End Module
