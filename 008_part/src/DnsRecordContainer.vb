' Lazily maps every item stored under one label through a caller-supplied selector; the label's
' entry in _Labels must be a LabelRecords, since DirectCast throws for any other type.
Partial Public NotInheritable Class DnsRecordContainer

    Partial Friend NotInheritable Class NamedRecordSet
        Inherits RecordStoreBase
        Implements Generic.IEnumerable(Of Generic.KeyValuePair(Of String, RecordStoreBase))

        Iterator Function SelectRecords(Of T)(ByVal label As String, ByVal selector As Func(Of RecordStoreBase, T)) As Generic.IEnumerable(Of T)
            Dim children As LabelRecords = DirectCast(_Labels(label), LabelRecords)
            For Each child In children.Items
                Yield selector(child)
            Next
        End Function
    End Class
End Class
