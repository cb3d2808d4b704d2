''' <summary>
''' Wraps a string id, with a Nothing id marking the empty value; FromText turns Nothing into an
''' empty string, so it never gives a null value, unlike GetEmpty or New(Nothing).
''' </summary>
Public Class TextValue
    Public Shared Function FromText(ByVal theId As String) As TextValue
        If theId Is Nothing Then
            theId = ""
        End If
        Return New TextValue(theId)
    End Function

    Public Shared Function GetEmpty() As TextValue
        Return none
    End Function

    ''' <summary>
    ''' Every GetEmpty call returns this one shared instance.
    ''' </summary>
    Private Shared none As New TextValue(Nothing)
    Public ReadOnly Id As String

    Public Function IsNull() As Boolean
        Return Id Is Nothing
    End Function

    Public Function IsNotNull() As Boolean
        Return Id IsNot Nothing
    End Function

    Public Sub New(ByVal theId As String)
        Id = theId
    End Sub
End Class
