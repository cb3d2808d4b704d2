' Abstract base for DNS resource records. It holds the fields every record shares (owner name,
' type, TTL, comments, a revision byte) and declares the hooks each concrete type implements to
' parse wire data, pack it, render it as text and compare it. CreateNew maps a record type to its
' concrete class, falling back to an unknown-type record, and sets only the owner name; the data
' is filled in later through the parse hooks. RRSetID groups records into sets by name and type,
' and it splits RRSIG records further by the type they cover.
Imports WelviLix.SimpleDNS

Friend MustInherit Class DNSRecord
    Implements ICloneable
    Friend Type As DNSRecType
    Friend Name As DomName
    Friend TTL As Integer
    Friend Comments As String = ""
    ''' <summary>
    ''' Changed only by Clone(newName), which adds one modulo 256 so that a renamed copy differs in
    ''' revision from its source.
    ''' </summary>
    Friend Revision As Byte

    ''' <summary>
    ''' The type is checked first, so DataEquals is reached here only for two records of the same
    ''' type.
    ''' </summary>
    Friend Function TypeAndDataEquals(ByVal other As DNSRecord) As Boolean
        If other.Type <> Type Then Return False
        Return DataEquals(other)
    End Function
    ''' <summary>
    ''' Hashes the canonical data bytes rather than the in-memory fields, and leaves out the name
    ''' and TTL.
    ''' </summary>
    Friend Overridable Function GetDataHashCode() As Integer
        Return GetDataCanonical.GetHashCodeJH
    End Function

    Friend MustOverride Function DataLength() As Integer
    Friend MustOverride Function DataToListFormat(ByVal IDNAware As Boolean) As String
    Friend MustOverride Function TryParseMsgData(ByVal rdr As DNSPacketReader) As Boolean
    Friend MustOverride Function PackData(ByVal packer As IDNSDataPacker) As Boolean
    Friend MustOverride Function GetDataCanonical() As Byte()
    Friend MustOverride Function DataToMF() As String

    Protected MustOverride Function DataEquals(ByVal other As DNSRecord) As Boolean

    ''' <summary>
    ''' MemberwiseClone is a shallow copy, so reference fields such as Name, and any arrays in
    ''' subclasses, are shared with the original.
    ''' </summary>
    Friend Overridable Function Clone() As Object Implements ICloneable.Clone
        Return MemberwiseClone()
    End Function
    Public Function Clone(ByVal newName As DomName) As DNSRecord
        Dim rr = DirectCast(MemberwiseClone(), DNSRecord)
        rr.Name = newName
        ' Byte plus an Integer literal is computed as Integer, so 255 becomes 256, the mask turns
        ' it into 0, and CByte never overflows.
        rr.Revision = CByte((rr.Revision + 1) And 255)
        Return rr
    End Function

    ''' <summary>
    ''' Never returns Nothing, because unlisted types become DNSRec_Unknown. Grouped types share one
    ''' class that is given the type. TTL stays 0 and the data stays empty until a parse method
    ''' runs.
    ''' </summary>
    Friend Shared Function CreateNew(ByVal Name As DomName, ByVal Type As DNSRecType) As DNSRecord
        Dim ret As DNSRecord
        Select Case Type
            Case DNSRecType.A
                ret = New DNSRec_A
            Case DNSRecType.AAAA
                ret = New DNSRec_AAAA

            Case DNSRecType.NS, DNSRecType.MD, DNSRecType.MF, DNSRecType.CNAME, DNSRecType.MB, _
                 DNSRecType.MG, DNSRecType.MR, DNSRecType.PTR, _
                 DNSRecType.D_NAME
                ret = New DNSRec_like_NS(Type)

            Case DNSRecType.MX, DNSRecType.RT, DNSRecType.AFSDB
                ret = New DNSRec_like_MX(Type)

            Case DNSRecType.HINFO, DNSRecType.TXT, DNSRecType.X25, DNSRecType.ISDN, DNSRecType.SPF
                ret = New DNSRec_like_TXT(Type)

            Case DNSRecType.SOA
                ret = New DNSRec_SOA

            Case DNSRecType.MINFO, DNSRecType.RP
                ret = New DNSRec_like_RP(Type)

            Case DNSRecType.NSAP
                ret = New DNSRec_NSAP

            Case DNSRecType.LOC
                ret = New DNSRec_LOC

            Case DNSRecType.SRV
                ret = New DNSRec_SRV

            Case DNSRecType.ATMA
                ret = New DNSRec_ATMA

            Case DNSRecType.A6
                ret = New DNSRec_A6
            Case DNSRecType.NAPTR
                ret = New DNSRec_NAPTR
            Case DNSRecType.SIG
                ret = New DNSRec_SIG
            Case DNSRecType.NXT
                ret = New DNSRec_NXT
            Case DNSRecType.PX
                ret = New DNSRec_PX
            Case DNSRecType.DNSKEY
                ret = New DNSRec_DNSKEY
            Case DNSRecType.RRSIG
                ret = New DNSRec_RRSIG
            Case DNSRecType.NSEC
                ret = New DNSRec_NSEC
            Case DNSRecType.DS, DNSRecType.DLV
                ret = New DNSRec_like_DS(Type)
            Case DNSRecType.NSEC3
                ret = New DNSRec_NSEC3
            Case DNSRecType.NSEC3PARAM
                ret = New DNSRec_NSEC3PARAM
            Case DNSRecType.DHCID
                ret = New DNSRec_DHCID
            Case DNSRecType.CERT
                ret = New DNSRec_CERT
            Case DNSRecType.TLSA
                ret = New DNSRec_TLSA
            Case DNSRecType.ALIAS
                ret = New DNSRec_ALIAS
            Case DNSRecType.CAA
                ret = New DNSRec_CAA

            Case DNSRecType.SVCB, DNSRecType.HTTPS
                ret = New DNSRec_Like_SVCB(Type)

            Case Else
                ret = New DNSRec_Unknown(Type)
        End Select
        ret.Name = Name
        Return ret
    End Function

    ''' <summary>
    ''' Default property, so rec(True) gives the type name, the owner name and the list-format data
    ''' in one line, with names shown in native IDN form.
    ''' </summary>
    Default ReadOnly Property LogString(ByVal IDNNative As Boolean) As String
        Get
            Return ModuleDNSRecTypes.Name(Type) & "-record for " & _
                Me.Name.ToString(IDNNative) & " = " & _
                Me.DataToListFormat(IDNNative)
        End Get
    End Property

    ''' <summary>
    ''' These base versions throw NotSupportedException, so field-by-field text access works only on
    ''' subclasses that override all three methods.
    ''' </summary>
    Friend Overridable Function DataFieldCount() As Integer
        Throw New NotSupportedException()
    End Function
    Friend Overridable Function DataToString(ByVal FieldIndex As Integer, Optional ByVal IDNAware As Boolean = True) As String
        Throw New NotSupportedException()
    End Function
    Friend Overridable Function TryParseStringData(ByVal values() As String, Optional ByVal IDNAware As Boolean = True) As Boolean
        Throw New NotSupportedException()
    End Function

    Friend Function RRSetID() As DNSRRSetID
        ' For types other than RRSIG, Covers keeps its default value, so those sets are keyed by
        ' name and type alone.
        Dim ret As DNSRRSetID
        ret.Name = Name
        ret.Type = Type
        ' The cast holds for records built by CreateNew, which always makes DNSRec_RRSIG for this
        ' type. Signatures over different types at one name therefore form separate sets.
        If Type = DNSRecType.RRSIG Then
            ret.Covers = DirectCast(Me, DNSRec_RRSIG).Data_TypeCovered
        End If
        Return ret
    End Function

End Class
