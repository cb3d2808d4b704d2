Namespace Json

    Public Module JsonParser

        ''' <summary>
        ''' Reads the one value that starts at i (after any white space) and leaves i just past it.
        ''' Numbers are whole numbers only; text that is not such a value throws FormatException.
        ''' </summary>
        Public Function Parse(ByVal s As String, ByRef i As Integer) As BaseValue
            Select Case Take(s, i, Nothing)
                Case "{"c
                    Dim o As New [Object]
                    If Take(s, i, "}""") = """"c Then
                        Do
                            Dim key = ReadString(s, i)
                            Take(s, i, ":")
                            o.Add(key, Parse(s, i))
                        Loop While Take(s, i, ",}") = ","c AndAlso Take(s, i, """") = """"c
                    End If
                    Return o
                Case "["c
                    Dim a As New [Array]
                    SkipSpace(s, i)
                    If i < s.Length AndAlso s(i) = "]"c Then i += 1 : Return a
                    Do
                        a.Add(Parse(s, i))
                    Loop While Take(s, i, ",]") = ","c
                    Return a
                Case """"c
                    Return New [String](ReadString(s, i))
            End Select
            ' A literal or a number runs up to the next delimiter.
            Dim start = i - 1
            Do While i < s.Length AndAlso Not Char.IsWhiteSpace(s(i)) AndAlso ",:]}".IndexOf(s(i)) < 0
                i += 1
            Loop
            Dim tok = s.Substring(start, i - start)
            If tok = "true" OrElse tok = "false" Then Return New [Boolean](tok = "true")
            Dim n As Long
            If Long.TryParse(tok, Globalization.NumberStyles.AllowLeadingSign, Globalization.CultureInfo.InvariantCulture, n) Then Return New [Integer](n)
            Throw New FormatException("JSON: unexpected '" & tok & "' at " & start)
        End Function

        Private Sub SkipSpace(ByVal s As String, ByRef i As Integer)
            Do While i < s.Length AndAlso Char.IsWhiteSpace(s(i))
                i += 1
            Loop
        End Sub

        ''' <summary>
        ''' Skips white space and takes the next character, which must be one of allowed (any when
        ''' allowed is Nothing).
        ''' </summary>
        Private Function Take(ByVal s As String, ByRef i As Integer, ByVal allowed As String) As Char
            SkipSpace(s, i)
            If i >= s.Length OrElse (allowed IsNot Nothing AndAlso allowed.IndexOf(s(i)) < 0) Then
                Throw New FormatException("JSON: expected " & If(allowed, "a value") & " at " & i)
            End If
            i += 1
            Return s(i - 1)
        End Function

        ''' <summary>
        ''' Reads a string whose opening quote is already taken, up to and past its closing quote.
        ''' </summary>
        Private Function ReadString(ByVal s As String, ByRef i As Integer) As String
            Dim sb As New Text.StringBuilder
            Do
                If i >= s.Length Then Throw New FormatException("JSON: unterminated string")
                Dim c = s(i)
                i += 1
                If c = """"c Then Return sb.ToString
                If c = "\"c AndAlso i < s.Length Then
                    c = s(i)
                    i += 1
                    ' Any other escaped character, such as " \ or /, stands for itself.
                    Select Case c
                        Case "n"c : c = ChrW(10)
                        Case "r"c : c = ChrW(13)
                        Case "t"c : c = ChrW(9)
                        Case "b"c : c = ChrW(8)
                        Case "f"c : c = ChrW(12)
                        Case "u"c
                            c = ChrW(Convert.ToInt32(s.Substring(i, 4), 16))
                            i += 4
                    End Select
                End If
                sb.Append(c)
            Loop
        End Function

    End Module

End Namespace
