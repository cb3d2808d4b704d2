''' <summary>
''' Escapes text fields so they can be joined with "|": EscapeField puts a backslash before each
''' backslash and pipe, and SplitEscapedFields splits on unescaped pipes while removing the escapes.
''' </summary>
Friend Module PipeEscaping


    Public Function EscapeField(ByVal s As String) As String
        Return s.Replace("\", "\\").Replace("|", "\|")
    End Function

    Public Function SplitEscapedFields(ByVal s As String) As String()
        Dim oc As New List(Of String)
        If s.Length = 0 Then Return oc.ToArray()
        Dim cc As String = ""
        Dim nc As Integer = 0
        While True
            Dim i As Integer = s.IndexOf("|"c, nc)
            If i < 0 Then i = s.Length
            Dim j As Integer = s.IndexOf("\"c, nc)
            If j < 0 Then j = s.Length
            If i <= j Then
                oc.Add(cc & s.Substring(nc, i - nc))
                If i = j Then Return oc.ToArray()
                cc = ""
                nc = i + 1
            Else
                ' Keeps the escaped character itself, so "a\|b|c" splits into "a|b" and "c".
                cc &= s.Substring(nc, j - nc) & s(j + 1)
                nc = j + 2
            End If
        End While
    End Function


End Module
