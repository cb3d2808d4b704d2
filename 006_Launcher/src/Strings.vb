''' <summary>The GUI's string resources; their texts are not in this code base, so each returns a placeholder made from its key.</summary>
Friend NotInheritable Class Strings
    Friend Shared ReadOnly Property ErrEnterMissingOrIT As String = "ErrEnterMissingOrIT"
    Friend Shared ReadOnly Property EnterSOA As String = "EnterSOA"
    Friend Shared ReadOnly Property ErrSOAAlreadyExists As String = "ErrSOAAlreadyExists"
End Class
