''' <summary>A domain name box (or an e-mail address held as a domain name, when <see cref="Email"/> is set).
''' Names are shown in native form or as Punycode per <see cref="ModuleCommon.ShowNativeIDNs"/>.</summary>
Public Class TextBoxDomain
    Inherits TextBox

    ''' <summary>Whether the text is an e-mail address: "user@example.com" is the name user.example.com.</summary>
    Public Property Email As Boolean
    ''' <summary>Whether a wildcard name ("*.example.com") is accepted.</summary>
    Public Property WildcardIsValid As Boolean

    ''' <summary>What the box holds, for messages.</summary>
    Public ReadOnly Property DomType As String
        Get
            Return If(Email, "e-mail address", "domain name")
        End Get
    End Property

    ''' <summary>The name entered; an empty DomName when the text is not valid.</summary>
    Public Property Value As DomName
        Get
            Dim d As DomName
            If Not TryGetName(d) Then Return Nothing
            Return d
        End Get
        Set(ByVal value As DomName)
            Text = If(Email, value.ToEmail(ShowNativeIDNs), value.ToString(ShowNativeIDNs))
        End Set
    End Property

    Public Function IsBlank() As Boolean
        Return Text.Trim().Length = 0
    End Function

    Public Function IsValid() As Boolean
        Dim d As DomName
        Return TryGetName(d)
    End Function

    ''' <summary>Checks the entry; when it fails, tells the user what is wrong with the field named fieldName and
    ''' focuses the box. allowBlank accepts an empty box; noIP refuses a name that is an IPv4 address.</summary>
    Public Function Validate(ByVal fieldName As String, ByVal allowBlank As Boolean, ByVal noIP As Boolean) As Boolean
        Dim msg As String
        If IsBlank() Then
            If allowBlank Then Return True
            msg = fieldName & " is required"
        ElseIf Not IsValid() Then
            msg = fieldName & " is not a valid " & DomType
        ElseIf noIP AndAlso Value.IsIPAddress() Then
            msg = fieldName & " must be a host name, not an IP address"
        Else
            Return True
        End If
        MessageBox.Show(FindForm(), msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Focus()
        Return False
    End Function

    Private Function TryGetName(ByRef d As DomName) As Boolean
        If Not If(Email, DomName.TryParseEmail(Text, d), DomName.TryParse(Text, d)) Then Return False
        Return WildcardIsValid OrElse Not d.IsWildcard()
    End Function

End Class
