Imports WelviLix.SimpleDNS

''' <summary>The names a list already holds; TryAdd adds a new one unless the check reports it equal to one of them.</summary>
Friend NotInheritable Class DomainRegistry
    Friend ReadOnly Names As New List(Of DomName)

    Friend Function TryAdd(ByVal name As DomName, ByVal isDuplicate As Func(Of Object, Object, Boolean)) As Boolean
        For Each n In Names
            If isDuplicate(n, name) Then Return False
        Next
        Names.Add(name)
        Return True
    End Function
End Class
