' Defines the common shape of a DNS resource record: owner name, type, TTL and comments, plus
' abstract hooks through which each record type parses, packs, compares and formats its data.
' CreateNew is the factory that picks the concrete class for a type code and sets the name, after
' which the caller fills the data, for example through TryParseMsgData. Equality and hashing go
' through the type plus these data hooks, and RRSetID groups records by name and type.
Imports WelviLix.SimpleDNS

Friend MustInherit Class DNSRecord
    Implements ICloneable

    Friend Type As DNSRecType
    Friend Name As DomName
    Friend TTL As Integer
    Friend Comments As String = ""
    Friend RoRo As Byte

    Friend MustOverride Function DataLength() As Integer
    Friend MustOverride Function DataToListFormat(IDNAware As Boolean) As String
    Friend MustOverride Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
    Friend MustOverride Function PackData(packer As IDNSDataPacker) As Boolean
    Friend MustOverride Function GetDataCanonical() As Byte()
    Friend MustOverride Function DataToMF() As String
    Protected MustOverride Function DataEquals(other As DNSRecord) As Boolean

    Protected Sub New()
    End Sub

    ''' <summary>
    ''' The type check comes first so DataEquals can cast other to its own class; CreateNew maps
    ''' each type code to one class, so matching types mean matching classes.
    ''' </summary>
    Friend Function TypeAndDataEquals(other As DNSRecord) As Boolean
        If Type <> other.Type Then Return False
        Return DataEquals(other)
    End Function

    Friend Overridable Function GetDataHashCode() As Integer
        ' Hashes the canonical data bytes, so the hash depends only on the data and not on name or
        ' TTL.
        Return BufferExtensions.GetHashCodeJH(GetDataCanonical())
    End Function

    Friend Overridable Function Clone() As Object
        ' Shallow copy; DNSRec_BinData overrides this to copy its Data array as well.
        Return MemberwiseClone()
    End Function

    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    Public Function Clone(newName As DomName) As DNSRecord
        ' Uses MemberwiseClone directly, not the overridable Clone, so reference fields such as a
        ' Data array are shared with the original.
        Dim rv = DirectCast(MemberwiseClone(), DNSRecord)
        rv.Name = newName
        RoRo = CByte((RoRo + 1) And 255)
        Return rv
    End Function

    Friend Shared Function CreateNew(Name As DomName, Type As DNSRecType) As DNSRecord
        Dim rv As DNSRecord
        Select Case Type
            Case DNSRecType.A
                rv = New DNSRec_A()
            Case DNSRecType.AAAA
                rv = New DNSRec_AAAA()
            Case DNSRecType.NS, DNSRecType.MD, DNSRecType.MF, DNSRecType.CNAME, DNSRecType.MB, DNSRecType.MG, DNSRecType.MR, DNSRecType.PTR, DNSRecType.DNAME
                rv = New DNSRec_like_NS(Type)
            Case DNSRecType.MX, DNSRecType.AFSDB, DNSRecType.RT
                rv = New DNSRec_like_MX(Type)
            Case DNSRecType.HINFO, DNSRecType.TXT, DNSRecType.X25, DNSRecType.ISDN, DNSRecType.SPF
                rv = New DNSRec_like_TXT(Type)
            Case DNSRecType.SOA
                rv = New DNSRec_SOA()
            Case DNSRecType.MINFO, DNSRecType.RP
                rv = New DNSRec_like_RP(Type)
            Case DNSRecType.NSAP
                rv = New DNSRec_NSAP()
            Case DNSRecType.LOC
                rv = New DNSRec_LOC()
            Case DNSRecType.SRV
                rv = New DNSRec_SRV()
            Case DNSRecType.ATMA
                rv = New DNSRec_ATMA()
            Case DNSRecType.A6
                rv = New DNSRec_A6()
            Case DNSRecType.NAPTR
                rv = New DNSRec_NAPTR()
            Case DNSRecType.SIG
                rv = New DNSRec_SIG()
            Case DNSRecType.NXT
                rv = New DNSRec_NXT()
            Case DNSRecType.PX
                rv = New DNSRec_PX()
            Case DNSRecType.DNSKEY
                rv = New DNSRec_DNSKEY()
            Case DNSRecType.RRSIG
                rv = New DNSRec_RRSIG()
            Case DNSRecType.NSEC
                rv = New DNSRec_NSEC()
            ' The extra numeric code is handled by the same class as DS.
            Case DNSRecType.DS, CType(32766, DNSRecType)
                rv = New DNSRec_like_DS(Type)
            Case DNSRecType.NSEC3
                rv = New DNSRec_NSEC3()
            Case DNSRecType.NSEC3PARAM
                rv = New DNSRec_NSEC3PARAM()
            Case DNSRecType.DHCID
                rv = New DNSRec_DHCID()
            Case DNSRecType.CERT
                rv = New DNSRec_CERT()
            Case DNSRecType.TLSA
                rv = New DNSRec_TLSA()
            Case DNSRecType.ALIAS
                rv = New DNSRec_ALIAS()
            Case DNSRecType.CAA
                rv = New DNSRec_CAA()
            Case DNSRecType.SVCB, DNSRecType.HTTPS
                rv = New DNSRec_Like_SVCB(Type)
            ' Type codes not listed above fall through to a generic record class instead of
            ' failing.
            Case Else
                rv = New DNSRec_Unknown(Type)
        End Select
        rv.Name = Name
        Return rv
    End Function

    Default Public ReadOnly Property LogString(IDNNative As Boolean) As String
        Get
            ' Joins the type's name, the owner name and the list-format data; the same flag is
            ' passed to both the name and the data formatting.
            Return ModuleDNSRecTypes.Name(Type) & "-record for " & Name.ToString(IDNNative) & " = " & DataToListFormat(IDNNative)
        End Get
    End Property

    Friend Function RRSetID() As DNSRRSetID
        Dim rv As DNSRRSetID = Nothing
        rv.Name = Name
        rv.Type = Type
        ' RRSIG records covering different types form separate sets, so the covered type becomes
        ' part of the key; for other types Covers keeps its default.
        If Type = DNSRecType.RRSIG Then
            rv.Covers = DirectCast(Me, DNSRec_RRSIG).Data_TypeCovered
        End If
        Return rv
    End Function

End Class
