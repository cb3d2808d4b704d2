Imports WelviLix.SimpleDNS

''' <summary>
''' A resource record as the server holds it: owner, type, TTL, a comment (zone files and the GUI
''' keep it) and the type's data in the subclass. A negative TTL is an absolute expiry for cached
''' records: minus the seconds since Epoch at which the record expires.
''' </summary>
Partial Friend MustInherit Class DnsRecord

    ''' <summary>Start of the clock that absolute TTLs count from.</summary>
    Friend Shared ReadOnly Epoch As Timestamp = Timestamp.Now()

    Friend ReadOnly Name As DomName
    Friend ReadOnly RecType As DNSRecType
    Friend ReadOnly TTL As Integer
    Friend ReadOnly Comment As String

    Protected Sub New(ByVal name As DomName, ByVal recType As DNSRecType, ByVal ttl As Integer, ByVal comment As String)
        Me.Name = name
        Me.RecType = recType
        Me.TTL = ttl
        Me.Comment = If(comment, "")
    End Sub

    Friend MustOverride Function GetDataLength() As Integer
    ''' <summary>The data in display form (no owner, type or TTL).</summary>
    Friend MustOverride Function ToDisplayString(ByVal idn As Boolean) As String
    ''' <summary>Other is of the same type; compares the data only.</summary>
    Protected MustOverride Function ContentEquals(ByVal other As DnsRecord) As Boolean
    ''' <summary>The RDATA, uncompressed.</summary>
    Friend MustOverride Function GetDataBytes() As Byte()
    Friend MustOverride Function CloneWith(ByVal name As DomName, ByVal ttl As Integer, ByVal comment As String) As DnsRecord
    ''' <summary>Writes the RDATA into a message; False when it does not fit.</summary>
    Friend MustOverride Function WriteTo(ByVal msg As MessageBase) As Boolean
    ''' <summary>The data as a master (zone) file writes it.</summary>
    Friend MustOverride Function ToMasterFileData() As String

    Friend Overridable Function GetContentHash() As Integer
        Return GetDataBytes().GetHashCodeJH()
    End Function

    Friend Function CloneWith(ByVal name As DomName) As DnsRecord
        Return CloneWith(name, TTL, Comment)
    End Function

    Friend Function DataEquals(ByVal other As DnsRecord) As Boolean
        Return other IsNot Nothing AndAlso other.RecType = RecType AndAlso other.GetType() Is Me.GetType() AndAlso ContentEquals(other)
    End Function

    Friend Overridable Function GetKey() As RecordKey
        Return New RecordKey(Name, RecType)
    End Function

    ''' <summary>The TTL to send now: a fixed TTL as it is, an absolute one as the seconds left.</summary>
    Friend Function CurrentTtl() As Integer
        If TTL >= 0 Then Return TTL
        Return Math.Max(0, -TTL - CInt(Timestamp.Now().Subtract(Epoch).TotalSeconds))
    End Function

    ''' <summary>The absolute TTL of a record that expires the given seconds from now.</summary>
    Friend Shared Function ExpiryTtl(ByVal seconds As Integer) As Integer
        Return -CInt(Timestamp.Now().Subtract(Epoch).TotalSeconds) - seconds
    End Function

    ''' <summary>One line for the log: owner, type and data.</summary>
    Friend Overloads Function ToString(ByVal idn As Boolean) As String
        Return Name.ToString(idn) & " " & ModuleDNSRecTypes.Name(RecType) & " " & ToDisplayString(idn)
    End Function

    Public Overrides Function ToString() As String
        Return ToString(False)
    End Function

    ''' <summary>The record as one master file line, owner relative to origin.</summary>
    Friend Function ToMasterFileLine(ByVal origin As DomName) As String
        Return Name.ToMFRecName(origin) & vbTab & CurrentTtl() & vbTab & ModuleDNSRecTypes.Name(RecType) & vbTab & ToMasterFileData() &
            If(Comment.Length > 0, " ;" & Comment.Replace(vbCr, " ").Replace(vbLf, " "), "")
    End Function

    ''' <summary>A record from its RDATA bytes (no compression pointers); Nothing when they do not parse.</summary>
    Friend Shared Function Create(ByVal name As DomName, ByVal recType As DNSRecType, ByVal ttl As Integer, ByVal data As Byte(), ByVal comment As String) As DnsRecord
        Return Create(name, recType, ttl, New RecordReader(data, data.Length, 0), comment)
    End Function

    ''' <summary>
    ''' A record from a reader limited to its RDATA (names may point back into the message). Nothing
    ''' when the data does not parse or is left over.
    ''' </summary>
    Friend Shared Function Create(ByVal name As DomName, ByVal recType As DNSRecType, ByVal ttl As Integer, ByVal reader As RecordReader, ByVal comment As String) As DnsRecord
        Dim rec As DnsRecord
        Select Case recType
            Case DNSRecType.A
                If reader.Remaining() <> 4 Then Return Nothing
                rec = New ARecord(name, ttl, reader.ReadBytes(4), comment)
            Case DNSRecType.AAAA
                If reader.Remaining() <> 16 Then Return Nothing
                rec = New AaaaRecord(name, ttl, reader.ReadBytes(16), comment)
            Case DNSRecType.NS, DNSRecType.CNAME, DNSRecType.PTR, DNSRecType.MD, DNSRecType.MF, DNSRecType.MB,
                 DNSRecType.MG, DNSRecType.MR, DNSRecType.DNAME, DNSRecType.master_zone_section
                rec = DomainRecord.FromReader(name, recType, ttl, reader, comment)
            Case DNSRecType.ALIAS
                Dim target As DomName = Nothing
                If Not reader.TryReadDomain(target) Then Return Nothing
                rec = New RecordEntry(name, ttl, target, comment)
            Case DNSRecType.SOA
                rec = SoaRecord.FromReader(name, ttl, reader, comment)
            Case DNSRecType.MX, DNSRecType.AFSDB, DNSRecType.RT
                If reader.Remaining() < 3 Then Return Nothing
                Dim pref = reader.ReadUInt16()
                Dim host As DomName = Nothing
                If Not reader.TryReadDomain(host) Then Return Nothing
                rec = New NameRecord(name, recType, ttl, pref, host, comment)
            Case DNSRecType.TXT, DNSRecType.SPF
                rec = ResponseRecord.FromReader(name, recType, ttl, reader, comment)
            Case DNSRecType.SRV
                rec = SrvRecord.ReadFrom(name, ttl, reader, comment)
            Case DNSRecType.RP, DNSRecType.MINFO
                rec = MailboxRecord.Parse(name, recType, ttl, reader, comment)
            Case Else
                rec = RawDataRecord.Create(name, recType, ttl, reader.ReadBytes(reader.Remaining()), comment)
        End Select
        If rec Is Nothing OrElse reader.Remaining() <> 0 Then Return Nothing
        Return rec
    End Function

    ''' <summary>
    ''' A record from its master file text (the fields after the type); Nothing when it does not
    ''' parse. Names without a final dot are relative to origin.
    ''' </summary>
    Friend Shared Function ParseRecord(ByVal name As DomName, ByVal recType As DNSRecType, ByVal ttl As Integer, ByVal data As RecordTools.LookupResult2, ByVal origin As DomName) As DnsRecord
        Select Case recType
            Case DNSRecType.A, DNSRecType.AAAA
                Dim ip As SdnsIP = Nothing
                If Not SdnsIP.TryParse(data.NextField(), ip) OrElse ip.IsIPv4 <> (recType = DNSRecType.A) Then Return Nothing
                If data.HasMore() Then Return Nothing
                If ip.IsIPv4 Then Return New ARecord(name, ttl, CType(ip, SdnsIPv4), data.Comment())
                Return New AaaaRecord(name, ttl, CType(ip, SdnsIPv6), data.Comment())
            Case DNSRecType.NS, DNSRecType.CNAME, DNSRecType.PTR, DNSRecType.MD, DNSRecType.MF, DNSRecType.MB,
                 DNSRecType.MG, DNSRecType.MR, DNSRecType.DNAME
                Return DomainRecord.FromLookup(name, recType, ttl, data, origin)
            Case DNSRecType.ALIAS
                Dim target As DomName = Nothing
                If Not data.NextDomName(origin, target) Then Return Nothing
                Return New RecordEntry(name, ttl, target, data.Comment())
            Case DNSRecType.SOA
                Return SoaRecord.FromText(name, ttl, data, origin)
            Case DNSRecType.MX, DNSRecType.AFSDB, DNSRecType.RT
                Dim pref As Integer
                Dim host As DomName = Nothing
                If Not data.NextInteger(pref) OrElse pref < 0 OrElse pref > 65535 OrElse Not data.NextDomName(origin, host) Then Return Nothing
                Return New NameRecord(name, recType, ttl, CUShort(pref), host, data.Comment())
            Case DNSRecType.TXT, DNSRecType.SPF
                Return ResponseRecord.FromText(name, recType, ttl, data)
            Case DNSRecType.SRV
                Return SrvRecord.ParseFromText(name, ttl, data, origin)
            Case DNSRecType.RP, DNSRecType.MINFO
                Return MailboxRecord.Parse(name, recType, ttl, data, origin)
            Case DNSRecType.DNSKEY, DNSRecType.DS, DNSRecType.RRSIG, DNSRecType.NSEC, DNSRecType.NSEC3, DNSRecType.NSEC3PARAM
                Return DnssecText.FromText(name, recType, ttl, data, origin)
            Case Else
                Return RawDataRecord.FromText(name, recType, ttl, data)
        End Select
    End Function

End Class

''' <summary>Identifies a record set: owner, type and, for RRSIG, the type covered.</summary>
Friend Structure RecordKey
    Implements IEquatable(Of RecordKey)

    Friend ReadOnly Name As DomName
    Friend ReadOnly RecType As DNSRecType
    Friend ReadOnly Covers As DNSRecType

    Friend Sub New(ByVal name As DomName, ByVal recType As DNSRecType, Optional ByVal covers As DNSRecType = 0)
        Me.Name = name
        Me.RecType = recType
        Me.Covers = covers
    End Sub

    Public Overloads Function Equals(ByVal other As RecordKey) As Boolean Implements IEquatable(Of RecordKey).Equals
        Return RecType = other.RecType AndAlso Covers = other.Covers AndAlso Name = other.Name
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return TypeOf obj Is RecordKey AndAlso Equals(DirectCast(obj, RecordKey))
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return Name.GetHashCode() Xor (CInt(RecType) << 16) Xor Covers
    End Function

    Public Shared Operator =(ByVal a As RecordKey, ByVal b As RecordKey) As Boolean
        Return a.Equals(b)
    End Operator

    Public Shared Operator <>(ByVal a As RecordKey, ByVal b As RecordKey) As Boolean
        Return Not a.Equals(b)
    End Operator

End Structure

''' <summary>
''' The records of one owner and type, as a view over a list that may belong to a message section.
''' </summary>
Friend NotInheritable Class RecordSet
    Implements IEnumerable(Of DnsRecord)

    Private ReadOnly Items As IList(Of DnsRecord)
    Private Shared RotateCounter As Integer

    Friend Sub New(ByVal items As IList(Of DnsRecord))
        Me.Items = items
    End Sub

    Friend Function Key() As RecordKey
        Return Items(0).GetKey()
    End Function

    Friend Function First() As DnsRecord
        Return Items(0)
    End Function

    Friend Function Count() As Integer
        Return Items.Count
    End Function

    Friend Sub RemoveAt(ByVal index As Integer)
        Items.RemoveAt(index)
    End Sub

    ''' <summary>Adds a record unless one with the same data is there; True when added.</summary>
    Friend Function Add(ByVal rec As DnsRecord) As Boolean
        For Each r In Items
            If r.DataEquals(rec) Then Return False
        Next
        Items.Add(rec)
        Return True
    End Function

    ''' <summary>The records, starting at a new one on each call when rotate is set (round robin).</summary>
    Friend Iterator Function GetRecords(ByVal rotate As Boolean) As IEnumerable(Of DnsRecord)
        Dim n = Items.Count
        Dim start = 0
        If rotate AndAlso n > 1 Then start = (Threading.Interlocked.Increment(RotateCounter) And Integer.MaxValue) Mod n
        Dim recs = Items.ToArray()
        For i = 0 To n - 1
            Yield recs((start + i) Mod n)
        Next
    End Function

    Public Function GetEnumerator() As IEnumerator(Of DnsRecord) Implements IEnumerable(Of DnsRecord).GetEnumerator
        Return Items.GetEnumerator()
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

End Class

''' <summary>What a record writes its RDATA into (the reply builder).</summary>
Friend MustInherit Class MessageBase
    Public MustOverride Function TryWriteName(ByVal name As DomName, ByVal compress As Boolean) As Boolean
    Public MustOverride Function TryWriteUInt16(ByVal value As UShort) As Boolean
    Public MustOverride Function TryWriteBytes(ByVal data As Byte()) As Boolean
    Public MustOverride Function TryWriteWritable(ByVal item As IWireWritable) As Boolean
End Class

''' <summary>A fixed run of wire bytes (key data, signatures, salts, raw RDATA).</summary>
Friend NotInheritable Class IWireWritable

    Private ReadOnly Bytes As Byte()

    Friend Sub New(ByVal bytes As Byte())
        Me.Bytes = If(bytes, New Byte() {})
    End Sub

    Friend ReadOnly Property Length As Integer
        Get
            Return Bytes.Length
        End Get
    End Property

    Default Friend ReadOnly Property Item(ByVal index As Integer) As Byte
        Get
            Return Bytes(index)
        End Get
    End Property

    Friend Sub WriteTo(ByVal buf As Byte(), ByVal pos As Integer)
        Array.Copy(Bytes, 0, buf, pos, Bytes.Length)
    End Sub

    Friend Sub CopyTo(ByVal offset As Integer, ByVal buf As Byte(), ByVal pos As Integer, ByVal count As Integer)
        Array.Copy(Bytes, offset, buf, pos, count)
    End Sub

    Friend Function GetUInt32(ByVal pos As Integer) As UInteger
        Return Bytes.GetUInt32(pos)
    End Function

    Friend Function ToArray() As Byte()
        Return DirectCast(Bytes.Clone(), Byte())
    End Function

End Class
