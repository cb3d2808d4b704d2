Imports WelviLix.SimpleDNS

''' <summary>IPv4 address record.</summary>
Friend NotInheritable Class ARecord
    Inherits DnsRecord

    ''' <summary>
    ''' The four address bytes are held as an SdnsIPv4; GetDataBytes, WriteTo and both text forms
    ''' all read them from this one field.
    ''' </summary>
    Friend ReadOnly Address As SdnsIPv4

    Friend Sub New(ByVal name As DomName, ByVal ttl As Integer, ByVal address As SdnsIPv4, Optional ByVal comment As String = "")
        MyBase.New(name, DNSRecType.A, ttl, comment)
        Me.Address = address
    End Sub

    ''' <summary>
    ''' Wraps the raw bytes in an SdnsIPv4 and chains to the first constructor, so both overloads
    ''' fix the type to A.
    ''' </summary>
    Friend Sub New(ByVal name As DomName, ByVal ttl As Integer, ByVal address As Byte(), Optional ByVal comment As String = "")
        Me.New(name, ttl, New SdnsIPv4(address), comment)
    End Sub

    ''' <summary>
    ''' RDATA for an IPv4 address is always four bytes, the same count WriteTo and GetDataBytes
    ''' emit.
    ''' </summary>
    Friend Overrides Function GetDataLength() As Integer
        Return 4
    End Function
    Friend Overrides Function ToDisplayString(ByVal idn As Boolean) As String
        Return Address.ToString()
    End Function
    ''' <summary>
    ''' The direct cast assumes other is an ARecord; a record of another class would raise
    ''' InvalidCastException here.
    ''' </summary>
    Protected Overrides Function ContentEquals(ByVal other As DnsRecord) As Boolean
        Return Address = DirectCast(other, ARecord).Address
    End Function
    Friend Overrides Function GetDataBytes() As Byte()
        Return Address.GetBytes()
    End Function
    ''' <summary>
    ''' Only the name, TTL and comment change; the address is carried over into the new record.
    ''' </summary>
    Friend Overrides Function CloneWith(ByVal name As DomName, ByVal ttl As Integer, ByVal comment As String) As DnsRecord
        Return New ARecord(name, ttl, Address, comment)
    End Function
    Friend Overrides Function WriteTo(ByVal msg As MessageBase) As Boolean
        Return msg.TryWriteBytes(Address.GetBytes())
    End Function
    Friend Overrides Function ToMasterFileData() As String
        Return Address.ToString()
    End Function
End Class

''' <summary>IPv6 address record.</summary>
Friend NotInheritable Class AaaaRecord
    Inherits DnsRecord

    ''' <summary>
    ''' The sixteen address bytes are held as an SdnsIPv6, and every output form reads them from
    ''' here.
    ''' </summary>
    Friend ReadOnly Address As SdnsIPv6

    Friend Sub New(ByVal name As DomName, ByVal ttl As Integer, ByVal address As SdnsIPv6, Optional ByVal comment As String = "")
        MyBase.New(name, DNSRecType.AAAA, ttl, comment)
        Me.Address = address
    End Sub

    ''' <summary>
    ''' Wraps the raw bytes in an SdnsIPv6 and chains to the first constructor, so both overloads
    ''' fix the type to AAAA.
    ''' </summary>
    Friend Sub New(ByVal name As DomName, ByVal ttl As Integer, ByVal address As Byte(), Optional ByVal comment As String = "")
        Me.New(name, ttl, New SdnsIPv6(address), comment)
    End Sub

    ''' <summary>
    ''' RDATA for an IPv6 address is always sixteen bytes.
    ''' </summary>
    Friend Overrides Function GetDataLength() As Integer
        Return 16
    End Function
    Friend Overrides Function ToDisplayString(ByVal idn As Boolean) As String
        Return Address.ToString()
    End Function
    ''' <summary>
    ''' The direct cast assumes other is an AaaaRecord; a record of another class would raise
    ''' InvalidCastException.
    ''' </summary>
    Protected Overrides Function ContentEquals(ByVal other As DnsRecord) As Boolean
        Return Address = DirectCast(other, AaaaRecord).Address
    End Function
    Friend Overrides Function GetDataBytes() As Byte()
        Return Address.GetBytes()
    End Function
    Friend Overrides Function CloneWith(ByVal name As DomName, ByVal ttl As Integer, ByVal comment As String) As DnsRecord
        Return New AaaaRecord(name, ttl, Address, comment)
    End Function
    Friend Overrides Function WriteTo(ByVal msg As MessageBase) As Boolean
        Return msg.TryWriteBytes(Address.GetBytes())
    End Function
    Friend Overrides Function ToMasterFileData() As String
        Return Address.ToString()
    End Function
End Class

''' <summary>Start of authority: the zone's primary server, contact, serial and timers.</summary>
Friend NotInheritable Class SoaRecord
    Inherits DnsRecord

    Friend ReadOnly PrimaryServer As DomName
    Friend ReadOnly ResponsiblePerson As DomName
    Friend ReadOnly Serial As SerialNumber
    ''' <summary>
    ''' Holds the four timers in wire order: refresh, retry, expire, minimum. The properties index
    ''' into it, and the display, wire and equality code walk it in that order.
    ''' </summary>
    Private ReadOnly Timers As Integer()

    Friend Sub New(ByVal name As DomName, ByVal ttl As Integer, ByVal primary As DomName, ByVal responsible As DomName, ByVal serial As SerialNumber,
                   ByVal refresh As Integer, ByVal retry As Integer, ByVal expire As Integer, ByVal minimum As Integer, Optional ByVal comment As String = "")
        MyBase.New(name, DNSRecType.SOA, ttl, comment)
        PrimaryServer = primary
        ResponsiblePerson = responsible
        Me.Serial = serial
        ' The array literal fixes that order, so index 0 is refresh and index 3 is the minimum
        ' TTL.
        Timers = {refresh, retry, expire, minimum}
    End Sub

    Friend ReadOnly Property Refresh As Integer
        Get
            Return Timers(0)
        End Get
    End Property
    Friend ReadOnly Property Retry As Integer
        Get
            Return Timers(1)
        End Get
    End Property
    Friend ReadOnly Property Expire As Integer
        Get
            Return Timers(2)
        End Get
    End Property
    ''' <summary>The negative-caching TTL of the zone.</summary>
    Friend ReadOnly Property MinimumTTL As Integer
        Get
            Return Timers(3)
        End Get
    End Property

    Friend Function GetSerial() As SerialNumber
        Return Serial
    End Function

    ''' <summary>The same SOA with another serial.</summary>
    Friend Function WithSerial(ByVal sn As SerialNumber) As SoaRecord
        ' The fields are ReadOnly, so a changed serial needs a new record; name, TTL, timers and
        ' comment are copied unchanged.
        Return New SoaRecord(Name, TTL, PrimaryServer, ResponsiblePerson, sn, Refresh, Retry, Expire, MinimumTTL, Comment)
    End Function

    Friend Overrides Function GetDataLength() As Integer
        ' The extra 20 bytes are the serial and the four timers, five 32-bit values. Names of 13
        ' and 19 bytes give 13 + 19 + 20 = 52.
        Return PrimaryServer.Length() + ResponsiblePerson.Length() + 20
    End Function
    Friend Overrides Function ToDisplayString(ByVal idn As Boolean) As String
        ' The responsible person is shown through ToEmail, the primary server as a plain name, and
        ' the timers are joined in array order.
        Return PrimaryServer.ToString(idn) & " " & ResponsiblePerson.ToEmail(idn) & " " & Serial.ToString() & " " & String.Join(" ", Timers)
    End Function
    Protected Overrides Function ContentEquals(ByVal other As DnsRecord) As Boolean
        Dim o = DirectCast(other, SoaRecord)
        ' All seven values must match, the serial included, so two SOAs that differ only in serial
        ' are not equal.
        Return PrimaryServer = o.PrimaryServer AndAlso ResponsiblePerson = o.ResponsiblePerson AndAlso Serial = o.Serial AndAlso Timers.SequenceEqual(o.Timers)
    End Function
    Friend Overrides Function GetDataBytes() As Byte()
        ' The buffer is sized by GetDataLength, so the names are copied whole, uncompressed, at
        ' their full byte lengths.
        Dim b(GetDataLength() - 1) As Byte
        PrimaryServer.CopyBytesTo(b, 0)
        Dim p = PrimaryServer.Length()
        ResponsiblePerson.CopyBytesTo(b, p)
        p += ResponsiblePerson.Length()
        ' The serial takes the four bytes at p, and the timers follow at p+4, p+8, p+12 and p+16.
        ' With p = 32, minimum ends at byte 51, the last of the 52-byte buffer.
        Serial.WriteTo(b, p)
        For i = 0 To 3
            b.SetInt(p + 4 + 4 * i, CUInt(Timers(i)))
        Next
        Return b
    End Function
    Friend Overrides Function CloneWith(ByVal name As DomName, ByVal ttl As Integer, ByVal comment As String) As DnsRecord
        Return New SoaRecord(name, ttl, PrimaryServer, ResponsiblePerson, Serial, Refresh, Retry, Expire, MinimumTTL, comment)
    End Function
    Friend Overrides Function WriteTo(ByVal msg As MessageBase) As Boolean
        ' If either name cannot be written, False is returned before the fixed 20-byte tail is
        ' attempted.
        If Not msg.TryWriteName(PrimaryServer, True) OrElse Not msg.TryWriteName(ResponsiblePerson, True) Then Return False
        Dim b(19) As Byte
        ' The tail has the same layout as GetDataBytes, but starts at offset 0 of its own 20-byte
        ' buffer.
        Serial.WriteTo(b, 0)
        For i = 0 To 3
            b.SetInt(4 + 4 * i, CUInt(Timers(i)))
        Next
        Return msg.TryWriteBytes(b)
    End Function
    Friend Overrides Function ToMasterFileData() As String
        Return PrimaryServer.ToMFRecData() & " " & ResponsiblePerson.ToMFRecData() & " " & Serial.ToString() & " " & String.Join(" ", Timers)
    End Function

    Friend Shared Function FromReader(ByVal name As DomName, ByVal ttl As Integer, ByVal reader As RecordReader, ByVal comment As String) As SoaRecord
        Dim primary, responsible As DomName
        ' Both names must read and at least 20 bytes must remain for the serial and timers;
        ' otherwise the record is malformed and Nothing is returned.
        If Not reader.TryReadDomain(primary) OrElse Not reader.TryReadDomain(responsible) OrElse reader.Remaining() < 20 Then Return Nothing
        Dim serial = New SerialNumber(reader.ReadUInt32())
        ' VB evaluates arguments left to right, so the four ReadInt32 calls take refresh, retry,
        ' expire and minimum in wire order. A timer above Int32.MaxValue comes out negative.
        Return New SoaRecord(name, ttl, primary, responsible, serial, reader.ReadInt32(), reader.ReadInt32(), reader.ReadInt32(), reader.ReadInt32(), comment)
    End Function

    Friend Shared Function FromText(ByVal name As DomName, ByVal ttl As Integer, ByVal data As RecordTools.LookupResult2, ByVal origin As DomName) As SoaRecord
        Dim primary, responsible As DomName
        Dim serial As UInteger
        Dim t(3) As Integer
        ' The fields come in order: primary, responsible, serial, then four timers. Relative names
        ' end in origin, as NextDomName does.
        If Not data.NextDomName(origin, primary) OrElse Not data.NextDomName(origin, responsible) Then Return Nothing
        ' The serial must be a plain unsigned number. UInteger.TryParse also fails when NextField
        ' returns Nothing, so a missing serial gives Nothing.
        If Not UInteger.TryParse(data.NextField(), serial) Then Return Nothing
        For i = 0 To 3
            ' Timers go through TryParseTTL, like $TTL. For "ns1 hostmaster 42 3600 600 86400 300"
            ' refresh is 3600 and minimum is 300. Fields after the fourth timer are never read, so
            ' they are ignored.
            If Not DNSUtil.TryParseTTL(If(data.NextField(), ""), t(i)) Then Return Nothing
        Next
        Return New SoaRecord(name, ttl, primary, responsible, New SerialNumber(serial), t(0), t(1), t(2), t(3), data.Comment())
    End Function
End Class

''' <summary>A preference and a host name: MX, AFSDB and RT.</summary>
Friend NotInheritable Class NameRecord
    Inherits DnsRecord

    Friend ReadOnly Preference As UShort
    Friend ReadOnly HostName As DomName

    ''' <summary>
    ''' The record type is passed in and kept by the base class, so one class serves every
    ''' preference-plus-host type.
    ''' </summary>
    Friend Sub New(ByVal name As DomName, ByVal recType As DNSRecType, ByVal ttl As Integer, ByVal preference As UShort, ByVal hostName As DomName, Optional ByVal comment As String = "")
        MyBase.New(name, recType, ttl, comment)
        Me.Preference = preference
        Me.HostName = hostName
    End Sub

    Friend Overrides Function GetDataLength() As Integer
        ' Two bytes of preference followed by the host name's bytes.
        Return 2 + HostName.Length()
    End Function
    Friend Overrides Function ToDisplayString(ByVal idn As Boolean) As String
        Return "[" & Preference & "] " & HostName.ToString(idn)
    End Function
    Protected Overrides Function ContentEquals(ByVal other As DnsRecord) As Boolean
        Dim o = DirectCast(other, NameRecord)
        Return Preference = o.Preference AndAlso HostName = o.HostName
    End Function
    Friend Overrides Function GetDataBytes() As Byte()
        Dim b(GetDataLength() - 1) As Byte
        b.SetInt(0, Preference)
        ' The host name is copied uncompressed from offset 2, just after the preference.
        HostName.CopyBytesTo(b, 2)
        Return b
    End Function
    Friend Overrides Function CloneWith(ByVal name As DomName, ByVal ttl As Integer, ByVal comment As String) As DnsRecord
        Return New NameRecord(name, RecType, ttl, Preference, HostName, comment)
    End Function
    Friend Overrides Function WriteTo(ByVal msg As MessageBase) As Boolean
        ' Only MX passes True as TryWriteName's second argument; AFSDB and RT pass False.
        Return msg.TryWriteUInt16(Preference) AndAlso msg.TryWriteName(HostName, RecType = DNSRecType.MX)
    End Function
    Friend Overrides Function ToMasterFileData() As String
        Return Preference & " " & HostName.ToMFRecData()
    End Function
End Class

''' <summary>Character strings: TXT and SPF.</summary>
Friend NotInheritable Class ResponseRecord
    Inherits DnsRecord

    ''' <summary>
    ''' The list passed in is kept as the same object, and CloneWith hands that same list to the
    ''' clone, so the two share it.
    ''' </summary>
    Friend ReadOnly Strings As List(Of PascalString)

    Friend Sub New(ByVal name As DomName, ByVal recType As DNSRecType, ByVal ttl As Integer, ByVal strings As List(Of PascalString), Optional ByVal comment As String = "")
        MyBase.New(name, recType, ttl, comment)
        Me.Strings = strings
    End Sub

    Friend Sub New(ByVal name As DomName, ByVal recType As DNSRecType, ByVal ttl As Integer, ByVal text As PascalString, Optional ByVal comment As String = "")
        Me.New(name, recType, ttl, New List(Of PascalString) From {text}, comment)
    End Sub

    Friend Sub New(ByVal name As DomName, ByVal recType As DNSRecType, ByVal ttl As Integer, ByVal text As String, Optional ByVal comment As String = "")
        ' The text is turned into one PascalString by PascalString.Parse and stored as a
        ' single-string list.
        Me.New(name, recType, ttl, PascalString.Parse(text), comment)
    End Sub

    Friend Overrides Function GetDataLength() As Integer
        ' The length is found by building the whole RDATA, so each call serializes every string
        ' again.
        Return GetDataBytes().Length
    End Function
    Friend Overrides Function ToDisplayString(ByVal idn As Boolean) As String
        Return String.Join(" ", Strings.Select(Function(s) s.ToMFString()))
    End Function
    Protected Overrides Function ContentEquals(ByVal other As DnsRecord) As Boolean
        ' Strings are compared pairwise in order, so the same strings in another order are not
        ' equal.
        Return Strings.SequenceEqual(DirectCast(other, ResponseRecord).Strings)
    End Function
    Friend Overrides Function GetDataBytes() As Byte()
        Dim sink As New BABuilder
        For Each s In Strings
            s.AppendToBABuilder(sink)
        Next
        Return sink.ToBytes()
    End Function
    Friend Overrides Function CloneWith(ByVal name As DomName, ByVal ttl As Integer, ByVal comment As String) As DnsRecord
        Return New ResponseRecord(name, RecType, ttl, Strings, comment)
    End Function
    Friend Overrides Function WriteTo(ByVal msg As MessageBase) As Boolean
        Return msg.TryWriteBytes(GetDataBytes())
    End Function
    Friend Overrides Function ToMasterFileData() As String
        Return ToDisplayString(False)
    End Function

    Friend Shared Function FromReader(ByVal name As DomName, ByVal recType As DNSRecType, ByVal ttl As Integer, ByVal reader As RecordReader, ByVal comment As String) As ResponseRecord
        Dim strings As New List(Of PascalString)
        Do
            ' Each string is a length byte followed by that many bytes. 03 'a' 'b' 'c' 01 'x'
            ' yields "abc" and "x". A length running past the end makes the whole record Nothing.
            Dim len As Integer = reader.ReadByte()
            If reader.Remaining() < len Then Return Nothing
            strings.Add(PascalString.FromBytes(reader.ReadBytes(len)))
        Loop While reader.Remaining() > 0
        Return New ResponseRecord(name, recType, ttl, strings, comment)
    End Function

    Friend Shared Function FromText(ByVal name As DomName, ByVal recType As DNSRecType, ByVal ttl As Integer, ByVal data As RecordTools.LookupResult2) As ResponseRecord
        Dim strings As New List(Of PascalString)
        ' Each remaining field becomes one string, quoted or not. A field that TryParseMFString
        ' rejects fails the whole record.
        Do While data.HasMore()
            Dim s As PascalString
            If Not PascalString.TryParseMFString(data.NextField(), s, False) Then Return Nothing
            strings.Add(s)
        Loop
        ' A TXT or SPF line with no data fields is rejected rather than giving an empty record.
        If strings.Count = 0 Then Return Nothing
        Return New ResponseRecord(name, recType, ttl, strings, data.Comment())
    End Function
End Class

''' <summary>
''' A record kept as its raw RDATA: NULL and every type without a class of its own, written in the
''' generic form of RFC 3597 (\# length hex). The DNSSEC records build on it.
''' </summary>
Friend Class RawDataRecord
    Inherits DnsRecord

    Friend ReadOnly Data As IWireWritable

    Friend Sub New(ByVal name As DomName, ByVal recType As DNSRecType, ByVal ttl As Integer, ByVal data As IWireWritable, Optional ByVal comment As String = "")
        MyBase.New(name, recType, ttl, comment)
        Me.Data = data
    End Sub

    Friend Overrides Function GetDataLength() As Integer
        Return Data.Length
    End Function
    Friend Overrides Function ToDisplayString(ByVal idn As Boolean) As String
        ' Empty data shows as "\# 0" with no hex part. Three bytes show as "\# 3" followed by six
        ' hex digits.
        Return "\# " & Data.Length & If(Data.Length > 0, " " & Data.ToArray().ToHex(), "")
    End Function
    Protected Overrides Function ContentEquals(ByVal other As DnsRecord) As Boolean
        ' Subclasses inherit this, so DNSSEC records also compare by raw bytes. The cast needs
        ' other to be a RawDataRecord.
        Return Data.ToArray().DataEquals(DirectCast(other, RawDataRecord).Data.ToArray())
    End Function
    Friend Overrides Function GetDataBytes() As Byte()
        Return Data.ToArray()
    End Function
    Friend Overrides Function CloneWith(ByVal name As DomName, ByVal ttl As Integer, ByVal comment As String) As DnsRecord
        ' Cloning goes through Create, so the clone is rebuilt as the class for its type,
        ' DNSKEYrec for example, not as a plain RawDataRecord.
        Return Create(name, RecType, ttl, Data.ToArray(), comment)
    End Function
    Friend Overrides Function WriteTo(ByVal msg As MessageBase) As Boolean
        Return msg.TryWriteWritable(Data)
    End Function
    Friend Overrides Function ToMasterFileData() As String
        Return ToDisplayString(False)
    End Function

    ''' <summary>The class of a raw-data type: the DNSSEC classes or NullRecord.</summary>
    Friend Overloads Shared Function Create(ByVal name As DomName, ByVal recType As DNSRecType, ByVal ttl As Integer, ByVal data As Byte(), ByVal comment As String) As RawDataRecord
        Dim w As New IWireWritable(data)
        Select Case recType
            ' Each DNSSEC type has a minimum data length; shorter data gives Nothing instead of a
            ' record. Any other type becomes a NullRecord at any length, zero included.
            Case DNSRecType.DNSKEY : Return If(data.Length >= 4, New DNSKEYrec(name, ttl, w, comment), Nothing)
            Case DNSRecType.RRSIG : Return If(data.Length >= 18, New RRSIGrec(name, ttl, w, comment), Nothing)
            Case DNSRecType.NSEC : Return If(data.Length >= 1, New NSECrec(name, ttl, w, comment), Nothing)
            Case DNSRecType.NSEC3 : Return If(data.Length >= 5, New NSEC3rec(name, ttl, w, comment), Nothing)
            Case DNSRecType.NSEC3PARAM : Return If(data.Length >= 5, New NSEC3PARAMrec(name, ttl, w, comment), Nothing)
            Case DNSRecType.DS : Return If(data.Length >= 4, New DSrec(name, ttl, w, comment), Nothing)
            Case Else : Return New NullRecord(name, recType, ttl, w, comment)
        End Select
    End Function

    ''' <summary>The generic text form: \# followed by the length and the data in hex.</summary>
    Friend Shared Function FromText(ByVal name As DomName, ByVal recType As DNSRecType, ByVal ttl As Integer, ByVal data As RecordTools.LookupResult2) As RawDataRecord
        Dim len As Integer
        ' The first field must be exactly \# and the second an integer declaring the byte count.
        If data.NextField() <> "\#" OrElse Not data.NextInteger(len) Then Return Nothing
        Dim hex As New Text.StringBuilder
        ' All remaining fields are joined, so the hex may be split by spaces or lines. A ";"
        ' comment ends the fields, so it is never read as hex.
        Do While data.HasMore()
            hex.Append(data.NextField())
        Loop
        Dim b As Byte() = Nothing
        ' The decoded byte count must equal the declared length: "\# 2 abcd" passes, "\# 3 abcd"
        ' fails.
        If Not DNSUtil.TryParseHex(hex.ToString(), b) OrElse b.Length <> len Then Return Nothing
        Return Create(name, recType, ttl, b, data.Comment())
    End Function
End Class

''' <summary>NULL and the other types held as raw data.</summary>
Friend NotInheritable Class NullRecord
    Inherits RawDataRecord

    ''' <summary>
    ''' NullRecord adds nothing to RawDataRecord; it only marks a type without a class of its own.
    ''' </summary>
    Friend Sub New(ByVal name As DomName, ByVal recType As DNSRecType, ByVal ttl As Integer, ByVal data As IWireWritable, Optional ByVal comment As String = "")
        MyBase.New(name, recType, ttl, data, comment)
    End Sub
End Class

''' <summary>
''' ALIAS: a name whose addresses are looked up at query time. In an answer it marks the reply as
''' still to be completed (DnsMessage2.HasPendingChange).
''' </summary>
Friend NotInheritable Class RecordEntry
    Inherits DnsRecord

    Friend ReadOnly Target As DomName

    Friend Sub New(ByVal name As DomName, ByVal ttl As Integer, ByVal target As DomName, Optional ByVal comment As String = "")
        ' The type is always ALIAS; the target is stored as a name, not as addresses.
        MyBase.New(name, DNSRecType.ALIAS, ttl, comment)
        Me.Target = target
    End Sub

    Friend Overrides Function GetDataLength() As Integer
        ' Only the target's bytes, with no other fixed part.
        Return Target.Length()
    End Function
    Friend Overrides Function ToDisplayString(ByVal idn As Boolean) As String
        Return Target.ToString(idn)
    End Function
    Protected Overrides Function ContentEquals(ByVal other As DnsRecord) As Boolean
        Return Target = DirectCast(other, RecordEntry).Target
    End Function
    Friend Overrides Function GetDataBytes() As Byte()
        Return Target.GetBytes()
    End Function
    Friend Overrides Function CloneWith(ByVal name As DomName, ByVal ttl As Integer, ByVal comment As String) As DnsRecord
        Return New RecordEntry(name, ttl, Target, comment)
    End Function
    Friend Overrides Function WriteTo(ByVal msg As MessageBase) As Boolean
        ' The target is written with False as TryWriteName's second argument.
        Return msg.TryWriteName(Target, False)
    End Function
    Friend Overrides Function ToMasterFileData() As String
        Return Target.ToMFRecData()
    End Function
End Class
