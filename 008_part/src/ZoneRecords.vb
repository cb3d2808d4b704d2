Imports WelviLix.SimpleDNS

''' <summary>
''' The records of one zone version, by owner name and type. Names are in lower case, as the
''' parsers give them. A version is not changed once built; changes build a new one.
''' </summary>
Friend NotInheritable Class ZoneRecords
    Implements IEnumerable(Of DnsRecord)

    Private ReadOnly Nodes As New Dictionary(Of DomName, Dictionary(Of DNSRecType, List(Of DnsRecord)))
    ''' <summary>Every name that has records below it (for empty non-terminals).</summary>
    Private ReadOnly Ancestors As New HashSet(Of DomName)
    Private ReadOnly All As New List(Of DnsRecord)
    Friend ReadOnly Soa As SoaRecord

    ''' <summary>Records with the same owner, type and data are kept once.</summary>
    Friend Sub New(ByVal records As IEnumerable(Of DnsRecord))
        For Each r In records
            Dim node As Dictionary(Of DNSRecType, List(Of DnsRecord)) = Nothing
            If Not Nodes.TryGetValue(r.Name, node) Then
                node = New Dictionary(Of DNSRecType, List(Of DnsRecord))
                Nodes.Add(r.Name, node)
                Dim p = r.Name
                Do Until p.IsRoot()
                    p = p.Parent()
                    If Not Ancestors.Add(p) Then Exit Do
                Loop
            End If
            Dim lst As List(Of DnsRecord) = Nothing
            If Not node.TryGetValue(r.RecType, lst) Then
                lst = New List(Of DnsRecord)
                node.Add(r.RecType, lst)
            End If
            If lst.Any(Function(x) x.DataEquals(r)) Then Continue For
            lst.Add(r)
            All.Add(r)
            If Soa Is Nothing AndAlso r.RecType = DNSRecType.SOA Then Soa = DirectCast(r, SoaRecord)
        Next
    End Sub

    Friend ReadOnly Property RecordCount As Integer
        Get
            Return All.Count
        End Get
    End Property

    Friend Function GetSerial() As SerialNumber
        Return If(Soa Is Nothing, New SerialNumber(0UI), Soa.Serial)
    End Function

    Friend Function GetRefresh() As Integer
        Return If(Soa Is Nothing, 0, Soa.Refresh)
    End Function

    ''' <summary>The record sets at name by type, or Nothing when the name has no records.</summary>
    Friend Function GetNode(ByVal name As DomName) As Dictionary(Of DNSRecType, List(Of DnsRecord))
        Dim node As Dictionary(Of DNSRecType, List(Of DnsRecord)) = Nothing
        Nodes.TryGetValue(name, node)
        Return node
    End Function

    Friend Function TryGetSet(ByVal name As DomName, ByVal recType As DNSRecType, ByRef rs As RecordSet) As Boolean
        Dim node = GetNode(name)
        Dim lst As List(Of DnsRecord) = Nothing
        If node Is Nothing OrElse Not node.TryGetValue(recType, lst) Then Return False
        rs = New RecordSet(lst.ToList())
        Return True
    End Function

    ''' <summary>The signatures (RRSIG) that cover the set of name and type, if the zone has any.</summary>
    Friend Function TryGetSignatures(ByVal name As DomName, ByVal recType As DNSRecType, ByRef rs As RecordSet) As Boolean
        Dim node = GetNode(name)
        Dim lst As List(Of DnsRecord) = Nothing
        If node Is Nothing OrElse Not node.TryGetValue(DNSRecType.RRSIG, lst) Then Return False
        Dim sigs = lst.Where(Function(r) DirectCast(r, RRSIGrec).TypeCovered = recType).ToList()
        If sigs.Count = 0 Then Return False
        rs = New RecordSet(sigs)
        Return True
    End Function

    Friend Function HasNamesBelow(ByVal name As DomName) As Boolean
        Return Ancestors.Contains(name)
    End Function

    Public Function GetEnumerator() As IEnumerator(Of DnsRecord) Implements IEnumerable(Of DnsRecord).GetEnumerator
        Return All.GetEnumerator()
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

End Class

''' <summary>What a zone change sees: the zone and its current records.</summary>
Friend NotInheritable Class ZoneChangeContext
    Friend ReadOnly Zone As ManagedZone
    Friend ReadOnly Records As ZoneRecords

    Friend Sub New(ByVal zone As ManagedZone, ByVal records As ZoneRecords)
        Me.Zone = zone
        Me.Records = records
    End Sub
End Class

''' <summary>The records a new record list adds to a zone and those it removes.</summary>
Friend Module RecordSelection

    Friend NotInheritable Class RecordChanges
        Friend ReadOnly Added As New List(Of DnsRecord)
        Friend ReadOnly Removed As New List(Of DnsRecord)
    End Class

    ''' <summary>With ignoreSoa, a change of the SOA alone (its serial) does not count.</summary>
    Friend Function Compare(ByVal ctx As ZoneChangeContext, ByVal newRecords As IEnumerable(Of DnsRecord), ByVal ignoreSoa As Boolean) As RecordChanges
        Dim r As New RecordChanges
        Dim current As IEnumerable(Of DnsRecord) = ctx.Records
        Dim updated = New ZoneRecords(newRecords)
        For Each rec In updated
            If ignoreSoa AndAlso rec.RecType = DNSRecType.SOA Then Continue For
            If Not current.Any(Function(c) c.Name = rec.Name AndAlso c.DataEquals(rec) AndAlso c.TTL = rec.TTL) Then r.Added.Add(rec)
        Next
        For Each rec In current
            If ignoreSoa AndAlso rec.RecType = DNSRecType.SOA Then Continue For
            If Not updated.Any(Function(c) c.Name = rec.Name AndAlso c.DataEquals(rec) AndAlso c.TTL = rec.TTL) Then r.Removed.Add(rec)
        Next
        Return r
    End Function

End Module
