' Flattens the nested _idx index into one lazy stream, yielding each record of each inner bucket
' of each outer bucket in the order those collections enumerate.
Partial Friend NotInheritable Class RecordCollector

    Private Iterator Function _Enumerator() As Generic.IEnumerable(Of DnsRecord)

        For Each bucket In Me._idx.Values
            For Each bucket2 In bucket.Values
                For Each itm In bucket2
                    Yield itm
                Next
            Next
        Next

    End Function
End Class
