' Enumerates every record by walking each RecordListBase in _Index and indexing it from 0 to Count
' - 1; IndexedRecordList yields its backing array only up to _count, so slots at or past _count
' never appear.
Partial Friend NotInheritable Class RecordSequence
    Implements Generic.IEnumerable(Of DnsRecord)

    Private Iterator Function _Enumerator() As Generic.IEnumerator(Of DnsRecord) Implements Generic.IEnumerable(Of DnsRecord).GetEnumerator
        For Each bucket As RecordListBase In _Index.Values
            For x As Int32 = 0 To bucket.Count - 1
                Yield bucket(x)
            Next
        Next
    End Function

    Partial Private NotInheritable Class IndexedRecordList
        Inherits RecordListBase

        Public Overrides Iterator Function GetEnumerator() As Generic.IEnumerator(Of DnsRecord)
            For x As Int32 = 0 To Me._count - 1
                Yield Me._items(x)
            Next
        End Function

    End Class
End Class
