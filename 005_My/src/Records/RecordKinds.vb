Namespace DnsRecords
''' <summary>A or AAAA record: the data is the address.</summary>
Friend NotInheritable Class IpSettings
    Inherits DnsRecord

    ''' <summary>Set by the host page; the record data holds only the address.</summary>
    Friend SubMatch As Boolean
    Friend Domain As DomName

    Friend Sub New(ByVal type As DNSRecType)
        MyBase.New(type)
    End Sub

    ''' <summary>
    ''' This is the same buffer as RawData, holding 4 or 16 address bytes.
    ''' </summary>
    Friend Property IP As Byte()
        Get
            Return _bytes
        End Get
        Set(ByVal value As Byte())
            _bytes = value
            ' An IPv4 address makes an A record and an IPv6 address an AAAA record.
            RecType = If(value.Length = 4, DNSRecType.A, DNSRecType.AAAA)
        End Set
    End Property

    Friend Function GetIP() As SdnsIP
        ' A record made by Create starts with no data, so there is no address until IP is set.
        If _bytes.Length = 0 Then Return Nothing
        Return SdnsIP.FromBytes(_bytes)
    End Function

    Friend Overrides Function ToString2(ByVal idnAware As Boolean) As String
        ' A record with no address shows a blank data column instead of the generic "\# 0" form.
        Return If(_bytes.Length = 0, String.Empty, GetIP().ToString())
    End Function
End Class

''' <summary>MX, RT or AFSDB record: a 16-bit number followed by a host name.</summary>
Friend NotInheritable Class DnsRecordItem
    Inherits DnsRecord

    Friend Sub New(ByVal type As DNSRecType)
        MyBase.New(type)
        ' Preference 0 followed by a single zero byte, which is the wire form of the root name.
        _bytes = New Byte() {0, 0, 0}
    End Sub

    Friend Property Preference As UShort
        Get
            Return _bytes.GetUInt16(0)
        End Get
        Set(ByVal value As UShort)
            _bytes.SetInt(0, value)
        End Set
    End Property

    Friend Property HostName As DomName
        Get
            ' The host name is everything after the 2-byte preference.
            Return DomName.FromBytes(_bytes, 2, _bytes.Length - 2)
        End Get
        Set(ByVal value As DomName)
            ' The new data is 2 + the name's wire length. The preference bytes are copied over
            ' first, so setting the host name keeps the preference.
            Dim b(value.Length + 1) As Byte
            Array.Copy(_bytes, b, 2)
            value.CopyBytesTo(b, 2)
            _bytes = b
        End Set
    End Property

    Friend Overrides Function ToString2(ByVal idnAware As Boolean) As String
        Return Preference & " " & HostName.ToString(idnAware)
    End Function

    Friend Overrides Function CanonicalData() As Byte()
        ' Lower-casing a name leaves its wire length unchanged. So the copy keeps the original
        ' size, and the preference bytes stay at 0 and 1.
        Dim b(_bytes.Length - 1) As Byte
        Array.Copy(_bytes, b, 2)
        HostName.ToLower().CopyBytesTo(b, 2)
        Return b
    End Function
End Class

''' <summary>A record whose data is one domain name (NS, PTR, CNAME, DNAME, ALIAS).</summary>
Friend NotInheritable Class DnsRecordData
    Inherits DnsRecord

    Friend Sub New(ByVal type As DNSRecType)
        MyBase.New(type)
        ' A single zero byte is the root name, so a new record's target reads as the root.
        _bytes = New Byte() {0}
    End Sub

    Friend Property ContentText As DomName
        Get
            ' The whole data is the one name, so setting ContentText replaces every byte.
            Return DomName.FromBytes(_bytes, 0, _bytes.Length)
        End Get
        Set(ByVal value As DomName)
            _bytes = value.GetBytes()
        End Set
    End Property

    Friend Overrides Function ToString2(ByVal idnAware As Boolean) As String
        Return ContentText.ToString(idnAware)
    End Function

    Friend Overrides Function CanonicalData() As Byte()
        Return ContentText.ToLower().GetBytes()
    End Function
End Class

''' <summary>TLSA record: usage, selector and matching type bytes, then the association data.</summary>
Friend NotInheritable Class TlsaRecord
    Inherits DnsRecord

    Friend Sub New()
        MyBase.New(DNSRecType.TLSA)
        ' Starts with usage 3, selector 1, matching type 1 and no association data. ToString2
        ' reads the three bytes and shows an empty hex tail.
        _bytes = New Byte() {3, 1, 1}
    End Sub

    ''' <summary>
    ''' Data is the same buffer as RawData: the three type bytes come first.
    ''' </summary>
    Friend Property Data As Byte()
        Get
            Return _bytes
        End Get
        Set(ByVal value As Byte())
            _bytes = value
        End Set
    End Property

    Friend Overrides Function ToString2(ByVal idnAware As Boolean) As String
        Return _bytes(0) & " " & _bytes(1) & " " & _bytes(2) & " " & _bytes.SubBuf(3).ToHexL()
    End Function
End Class

''' <summary>SOA record: two names and five 32-bit numbers.</summary>
Friend NotInheritable Class SoaRecord
    Inherits DnsRecord

    Friend Sub New()
        MyBase.New(DNSRecType.SOA)
        ' 22 zero bytes: two root names of one byte each, then the five 32-bit numbers, all 0.
        _bytes = New Byte(21) {}
    End Sub

    ''' <summary>
    ''' Each FromBytes call moves p past one name, so the result is the offset of the serial. For
    ''' the default data, that offset is 2.
    ''' </summary>
    Private Function TimesPos() As Integer
        Dim p As Integer = 0
        DomName.FromBytes(_bytes, p)
        DomName.FromBytes(_bytes, p)
        Return p
    End Function

    Friend Property PrimaryServer As DomName
        Get
            Dim p As Integer = 0
            Return DomName.FromBytes(_bytes, p)
        End Get
        Set(ByVal value As DomName)
            ' Rebuilding through SetNames keeps the other name and all five numbers.
            SetNames(value, ResponsiblePerson)
        End Set
    End Property

    Friend Property ResponsiblePerson As DomName
        Get
            ' The responsible person starts right after the primary server's wire bytes.
            Dim p As Integer = PrimaryServer.Length
            Return DomName.FromBytes(_bytes, p)
        End Get
        Set(ByVal value As DomName)
            SetNames(PrimaryServer, value)
        End Set
    End Property

    Private Sub SetNames(ByVal mname As DomName, ByVal rname As DomName)
        ' The numbers are copied out before _bytes is replaced, because TimesPos reads the names
        ' in the old data.
        Dim times = _bytes.SubBuf(TimesPos(), 20)
        ' The new size is the two name lengths plus 20. A 10-byte and a 12-byte name give 42
        ' bytes, with the serial at offset 22.
        Dim b(mname.Length + rname.Length + 19) As Byte
        mname.CopyBytesTo(b, 0)
        rname.CopyBytesTo(b, mname.Length)
        times.CopyTo(b, mname.Length + rname.Length)
        _bytes = b
    End Sub

    ''' <summary>The five numbers: 0 serial, 1 refresh, 2 retry, 3 expire, 4 minimum TTL.</summary>
    Friend Property Times(ByVal index As Integer) As Integer
        Get
            ' The top bit is masked off, so the value is never negative. For example, a stored
            ' &H80000010 reads as 16. Use Serial when the full unsigned serial is needed.
            Return CInt(_bytes.GetUInt32(TimesPos() + index * 4) And &H7FFFFFFFUI)
        End Get
        Set(ByVal value As Integer)
            ' A negative value makes CUInt throw an OverflowException, so only 0 to
            ' Integer.MaxValue can be stored here.
            _bytes.SetInt(TimesPos() + index * 4, CUInt(value))
        End Set
    End Property

    Friend ReadOnly Property Serial As SerialNumbers.SerialNumber
        Get
            ' The serial is index 0 of the numbers, read whole as a SerialNumber rather than
            ' through the masking in Times.
            Return SerialNumbers.SerialNumber.FromBytes(_bytes, TimesPos())
        End Get
    End Property

    Friend Sub SetSerial(ByVal value As SerialNumbers.SerialNumber)
        value.WriteTo(_bytes, TimesPos())
    End Sub

    Friend ReadOnly Property MinimumTtl As Integer
        Get
            Return Times(4)
        End Get
    End Property

    Friend Overrides Function ToString2(ByVal idnAware As Boolean) As String
        ' The serial goes through SerialNumber, so values above Integer.MaxValue are shown in
        ' full. The responsible person is shown as an email address.
        Return PrimaryServer.ToString(idnAware) & " " & ResponsiblePerson.ToEmail(idnAware) & " " & Serial.ToString() & " " & Times(1) & " " & Times(2) & " " & Times(3) & " " & Times(4)
    End Function

    Friend Overrides Function CanonicalData() As Byte()
        ' The names are lower-cased over a copy. Their lengths stay the same, so the five numbers
        ' keep their offsets and the stored data is left as it was.
        Dim b = CType(_bytes.Clone(), Byte())
        Dim m = PrimaryServer.ToLower(), r = ResponsiblePerson.ToLower()
        m.CopyBytesTo(b, 0)
        r.CopyBytesTo(b, m.Length)
        Return b
    End Function
End Class
End Namespace
