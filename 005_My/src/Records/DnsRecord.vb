Namespace DnsRecords
''' <summary>
''' One record of the zone being edited: owner name, type, TTL, comment and the record data in wire
''' form (_bytes). The kinds below read and write their fields in that data.
''' </summary>
Friend Class DnsRecord
    Friend Name As DomName
    Friend RecType As DNSRecType
    Friend TTL As Integer
    Friend Comment As String = String.Empty
    Protected _bytes As Byte() = New Byte() {}

    Friend Sub New(ByVal type As DNSRecType)
        RecType = type
    End Sub

    Friend Overridable Property RawData As Byte()
        Get
            Return _bytes
        End Get
        Set(ByVal value As Byte())
            _bytes = value
        End Set
    End Property

    Friend Function Clone() As DnsRecord
        Dim r = DirectCast(MemberwiseClone(), DnsRecord)
        r.RawData = CType(RawData.Clone(), Byte())
        Return r
    End Function

    ''' <summary>A new record of the kind that edits the type; other types keep their data as bytes.</summary>
    Friend Shared Function Create(ByVal name As DomName, ByVal type As DNSRecType) As DnsRecord
        Dim r As DnsRecord
        Select Case type
            Case DNSRecType.A, DNSRecType.AAAA : r = New IpSettings(type)
            Case DNSRecType.MX, DNSRecType.RT, DNSRecType.AFSDB : r = New DnsRecordItem(type)
            Case DNSRecType.NS, DNSRecType.PTR, DNSRecType.CNAME, DNSRecType.DNAME, DNSRecType.ALIAS : r = New DnsRecordData(type)
            Case DNSRecType.NAPTR : r = New NaptrRecord
            Case DNSRecType.TLSA : r = New TlsaRecord
            Case DNSRecType.SOA : r = New SoaRecord
            Case DNSRecType.DNSKEY : r = New DnskeyRecord
            Case DNSRecType.RRSIG : r = New RrsigRecord
            Case DNSRecType.NSEC : r = New NsecRecord
            Case DNSRecType.NSEC3 : r = New Nsec3Record
            Case DNSRecType.NSEC3PARAM : r = New Nsec3ParamRecord
            Case Else : r = New DnsRecord(type)
        End Select
        r.Name = name
        Return r
    End Function

    ''' <summary>The data as text for the record list (generic form of RFC 3597 for other types).</summary>
    Friend Overridable Function ToString2(ByVal idnAware As Boolean) As String
        Return "\# " & RawData.Length & If(RawData.Length > 0, " " & RawData.ToHex(), "")
    End Function

    Friend Overridable Function ToZoneText() As String
        Return ToString2(True)
    End Function

    Friend Overridable Function TryParse(ByVal origin As DomName, ByVal og As ZoneFile.TokenReader) As Boolean
        Return False
    End Function

    ''' <summary>Reads the data from il, which ends where the data ends.</summary>
    Friend Overridable Function TryReadRecord(ByVal il As PacketReader) As Boolean
        Dim b(il.Remaining - 1) As Byte
        il.ReadBytesTo(b, 0, b.Length)
        RawData = b
        Return True
    End Function

    ''' <summary>The data in the canonical form that signatures cover (names in lower case).</summary>
    Friend Overridable Function CanonicalData() As Byte()
        Return RawData
    End Function
End Class

End Namespace

Namespace ZoneFile
    ''' <summary>Splits record data text into tokens; quoted strings stay one token.</summary>
    Friend NotInheritable Class TokenReader
        Private ReadOnly text As String
        Private pos As Integer

        Friend Sub New(ByVal s As String)
            text = s
        End Sub

        Private Function NextToken(ByRef token As String) As Boolean
            While pos < text.Length AndAlso Char.IsWhiteSpace(text(pos))
                pos += 1
            End While
            If pos >= text.Length Then Return False
            Dim start As Integer = pos
            If text(pos) = """"c Then
                pos += 1
                While pos < text.Length AndAlso text(pos) <> """"c
                    If text(pos) = "\"c Then pos += 1
                    pos += 1
                End While
                pos = Math.Min(pos + 1, text.Length)
            Else
                While pos < text.Length AndAlso Not Char.IsWhiteSpace(text(pos))
                    pos += 1
                End While
            End If
            token = text.Substring(start, pos - start)
            Return True
        End Function

        Friend Function GetInteger(ByRef value As Integer) As Boolean
            Dim t As String = Nothing
            Return NextToken(t) AndAlso Integer.TryParse(t, value)
        End Function

        Friend Function GetJDString(ByRef value As CharacterString, ByVal acceptTooLong As Boolean) As Boolean
            Dim t As String = Nothing
            Return NextToken(t) AndAlso CharacterString.TryParseMFString(t, value, acceptTooLong)
        End Function

        Friend Function GetName(ByVal origin As DomName, ByRef value As DomName) As Boolean
            Dim t As String = Nothing
            Return NextToken(t) AndAlso DomName.TryParseMFString(t, origin, value)
        End Function
    End Class
End Namespace
