Imports System.Runtime.CompilerServices
Imports WelviLix.SimpleDNS

''' <summary>
''' The record parse of DNSPacketReader (which moved to the shared library), kept here because it
''' builds this part's own DNSRecord classes.
''' </summary>
Friend Module DNSPacketReaderRecords

    <Extension()>
    Friend Function TryParseRec(rdr As DNSPacketReader, ByRef rec As DNSRecord, Optional IgnoreClass As Boolean = False) As Boolean
        Dim recName As DomName = Nothing
        If Not rdr.TryReadDomain(recName, False) Then Return False
        If rdr.Remaining() < 10 Then Return False
        Dim recType = CType(rdr.ReadUInt16(), DNSRecType)
        ' And binds tighter than Or, so this rejects type 0 and types 251 to 255, which are
        ' query-only codes.
        If CInt(recType) = 0 Or CInt(recType) > 250 And CInt(recType) < 256 Then Return False
        If IgnoreClass Then
            rdr.Skip(2)
        ElseIf rdr.ReadUInt16() <> 1 Then
            Return False
        End If
        ' rec is assigned before its data is parsed, so on a false return it may hold a record
        ' without valid data.
        rec = DNSRecord.CreateNew(recName, recType)
        rec.TTL = rdr.ReadInt32()
        Dim rdLen As Integer = rdr.ReadUInt16()
        If rdr.Remaining() < rdLen Then Return False
        ' The sub-reader limits data parsing to rdLen bytes, and CurPos moves past the RDATA
        ' whether or not parsing succeeds.
        Return rec.TryParseMsgData(rdr.ReadReader(rdLen))
    End Function

End Module
