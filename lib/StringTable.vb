''' <summary>
''' The parts' hidden string table. Its texts are not in this code base and are not recovered:
''' every lookup returns a placeholder made from the key, the same one under each method name.
''' </summary>
Public Module StringTable

    Public Function GetString(ByVal key As Integer) As String
        Return "str" & key.ToString().Replace("-", "_")
    End Function

    Public Function kn(ByVal key As Integer) As String
        Return GetString(key)
    End Function

    Public Function op(ByVal key As Integer) As String
        Return GetString(key)
    End Function

    Public Function [Get](ByVal key As Integer) As String
        Return GetString(key)
    End Function

    Public Function Lookup(ByVal key As Integer) As String
        Return GetString(key)
    End Function

End Module
