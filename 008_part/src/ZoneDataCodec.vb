Imports WelviLix.SimpleDNS

''' <summary>
''' A zone's records as one database value: per record the owner name (wire form), type, TTL, data
''' length and data, then the comment's length and its UTF-8 text.
''' </summary>
Friend Module ZoneDataCodec

    Friend Function DbEncode(ByVal records As IEnumerable(Of DnsRecord)) As Byte()
        Dim b As New BABuilder
        For Each r In records
            b.AppendDomName(r.Name)
            b.AppendNum(CUShort(r.RecType))
            b.Append(BitConverter.GetBytes(r.TTL).Reverse().ToArray())
            Dim data = r.GetDataBytes()
            b.AppendNum(CUShort(data.Length))
            b.Append(data)
            Dim note = Text.Encoding.UTF8.GetBytes(r.Comment)
            b.AppendNum(CUShort(note.Length))
            b.Append(note)
        Next
        Return b.ToBytes()
    End Function

    Friend Function DbDecode(ByVal data As Byte()) As List(Of DnsRecord)
        Dim result As New List(Of DnsRecord)
        Dim rd As New RecordReader(data, data.Length, 0)
        Do While rd.Remaining() > 0
            Dim name As DomName = Nothing
            If Not rd.TryReadDomain(name, True) Then Throw New IO.InvalidDataException("Bad record data in database")
            Dim recType = CType(rd.ReadUInt16(), DNSRecType)
            Dim ttl = CInt(rd.ReadUInt32())
            Dim rdata = rd.ReadBytes(rd.ReadUInt16())
            Dim note = Text.Encoding.UTF8.GetString(rd.ReadBytes(rd.ReadUInt16()))
            Dim rec = DnsRecord.Create(name, recType, ttl, rdata, note)
            If rec IsNot Nothing Then result.Add(rec)
        Loop
        Return result
    End Function

End Module

''' <summary>Times as the database keeps them: UTC text that sorts.</summary>
Friend Module DbDate
    Friend Function ToDbString(ByVal t As DateTime) As String
        Return t.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
    End Function
End Module
