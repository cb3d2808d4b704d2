Imports System.Runtime.CompilerServices
Imports WelviLix.SimpleDNS

''' <summary>The server's record reads on the shared packet reader (RecordReader).</summary>
Friend Module RecordReaderExtensions

    ''' <summary>Reads one whole record at the reader's position; False when it is malformed.</summary>
    <Extension()>
    Friend Function ReadRecord(ByVal reader As RecordReader, ByRef rec As DnsRecord, ByVal preserveCase As Boolean) As Boolean
        Dim name As DomName = Nothing
        If Not reader.TryReadDomain(name, preserveCase) OrElse reader.Remaining() < 10 Then Return False
        Dim recType = CType(reader.ReadUInt16(), DNSRecType)
        reader.Skip(2)
        Dim ttl = reader.ReadInt32()
        Dim length As Integer = reader.ReadUInt16()
        If reader.Remaining() < length Then Return False
        rec = DnsRecord.Create(name, recType, ttl, reader.ReadReader(length), "")
        Return rec IsNot Nothing
    End Function

    ''' <summary>
    ''' The TSIG record at the reader's position (the last one of a message), or Nothing when the
    ''' record there is of another type or malformed. The position is left where it was.
    ''' </summary>
    <Extension()>
    Friend Function ReadTsig(ByVal reader As RecordReader, ByVal isRequest As Boolean) As TsigContext
        Dim start = reader.CurPos
        Try
            Dim name As DomName = Nothing, algorithm As DomName = Nothing
            If Not reader.TryReadDomain(name) OrElse reader.Remaining() < 10 OrElse reader.ReadUInt16() <> DNSRecType.TSIG Then Return Nothing
            reader.Skip(6)
            Dim length As Integer = reader.ReadUInt16()
            If reader.Remaining() < length OrElse Not reader.TryReadDomain(algorithm) OrElse reader.Remaining() < 16 Then Return Nothing
            Dim t As New TsigContext With {.KeyName = name, .Algorithm = algorithm, .IsRequest = isRequest}
            t.TimeSigned = CLng(reader.ReadUInt16()) << 32 Or reader.ReadUInt32()
            t.Fudge = reader.ReadUInt16()
            t.RequestMac = reader.ReadBytes(reader.ReadUInt16())
            t.OriginalId = reader.ReadUInt16()
            t.Error = reader.ReadUInt16()
            t.OtherData = reader.ReadBytes(reader.ReadUInt16())
            ' The signed message is the one before the TSIG record was added: original ID, one
            ' additional record less.
            Dim msg = reader.CloneData().SubBuf(0, start)
            msg.SetInt(0, t.OriginalId)
            msg.SetInt(10, CUShort(msg.GetUInt16(10) - 1))
            t.SignedMessage = msg
            Return t
        Catch ex As IndexOutOfRangeException
            Return Nothing
        Finally
            reader.CurPos = start
        End Try
    End Function

End Module
