''' <summary>
''' Wraps a DnsRecord so that hashing goes through its GetContentHash and IEquatable equality goes
''' through DataEquals, letting hash-based collections match records by their data rather than by
''' reference.
''' </summary>
Friend NotInheritable Class RecordEqualityComparer
    Implements IEquatable(Of RecordEqualityComparer)

    Private Record As DnsRecord

    Friend Sub New(ByVal rec As DnsRecord)
        Record = rec
    End Sub

    Public Overrides Function GetHashCode() As Integer
        Return Record.GetContentHash()
    End Function

    Public Overloads Function Equals(ByVal other As RecordEqualityComparer) As Boolean Implements IEquatable(Of RecordEqualityComparer).Equals
        Return Record.DataEquals(other.Record)
    End Function
End Class
