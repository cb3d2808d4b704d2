Imports WelviLix.SimpleDNS

''' <summary>
''' Master (zone) file text (RFC 1035 section 5): records with $ORIGIN, $TTL, owners carried over
''' from the line before, parentheses across lines and ";" comments, which become record comments.
''' </summary>
Friend Module RecordTools

    ''' <summary>
    ''' The fields of one record's data, read one after another, and its comment. Quoted fields come
    ''' without their quotes; escapes inside them are kept for the field's own parser.
    ''' </summary>
    Friend NotInheritable Class LookupResult2
        Private ReadOnly Fields As New List(Of String)
        Private Index As Integer
        Private ReadOnly CommentText As String = ""

        Friend Sub New(ByVal text As String)
            Dim i = 0
            Do While i < text.Length
                Dim c = text(i)
                If Char.IsWhiteSpace(c) OrElse c = "("c OrElse c = ")"c Then
                    i += 1
                ElseIf c = ";"c Then
                    CommentText = text.Substring(i + 1).Trim()
                    Exit Do
                Else
                    Dim quoted = (c = """"c)
                    Dim sb As New Text.StringBuilder
                    If quoted Then i += 1
                    Do While i < text.Length
                        c = text(i)
                        If quoted AndAlso c = """"c Then i += 1 : Exit Do
                        If Not quoted AndAlso (Char.IsWhiteSpace(c) OrElse c = ";"c OrElse c = "("c OrElse c = ")"c) Then Exit Do
                        sb.Append(c)
                        If c = "\"c AndAlso i + 1 < text.Length Then i += 1 : sb.Append(text(i))
                        i += 1
                    Loop
                    Fields.Add(sb.ToString())
                End If
            Loop
        End Sub

        Friend Function HasMore() As Boolean
            Return Index < Fields.Count
        End Function

        ''' <summary>The next field without taking it, or Nothing after the last.</summary>
        Friend Function PeekField() As String
            Return If(Index < Fields.Count, Fields(Index), Nothing)
        End Function

        ''' <summary>The next field, or Nothing after the last.</summary>
        Friend Function NextField() As String
            If Index >= Fields.Count Then Return Nothing
            Index += 1
            Return Fields(Index - 1)
        End Function

        ''' <summary>The next field as a domain name; relative names end in origin, "@" is origin.</summary>
        Friend Function NextDomName(ByVal origin As DomName, ByRef name As DomName) As Boolean
            Dim s = NextField()
            Return s IsNot Nothing AndAlso DomName.TryParseMFString(s, origin, name)
        End Function

        Friend Function NextInteger(ByRef value As Integer) As Boolean
            Dim s = NextField()
            Return s IsNot Nothing AndAlso Integer.TryParse(s, value)
        End Function

        ''' <summary>The comment after ";", or "".</summary>
        Friend Function Comment() As String
            Return CommentText
        End Function
    End Class

    ''' <summary>
    ''' Reads the records of a zone file. Each line that cannot be read is listed in the result's
    ''' errors, as is, unless allowOutOfZone is set, a record whose owner lies outside origin.
    ''' </summary>
    Friend Function ParseZoneText(ByVal text As String, ByVal origin As DomName, ByVal allowOutOfZone As Boolean) As DnsMessage
        Dim result As New DnsMessage
        Dim currentOrigin = origin
        Dim defaultTtl As Integer = 3600
        Dim owner As DomName = origin
        Dim lines = text.Replace(vbCrLf, vbLf).Split(ChrW(10))
        Dim n = 0
        Do While n < lines.Length
            Dim lineNo = n + 1
            Dim line = lines(n)
            n += 1
            ' A record continues over lines while a parenthesis is open.
            Do While Depth(line) > 0 AndAlso n < lines.Length
                line &= " " & lines(n)
                n += 1
            Loop
            Dim fields As New LookupResult2(line)
            If Not fields.HasMore() Then Continue Do
            Dim first = fields.NextField()
            If first.StartsWith("$") Then
                Select Case first.ToUpperInvariant()
                    Case "$ORIGIN"
                        If Not fields.NextDomName(currentOrigin, currentOrigin) Then result.Errors.Add(lineNo & ": " & line)
                    Case "$TTL"
                        If Not DNSUtil.TryParseTTL(If(fields.NextField(), ""), defaultTtl) Then result.Errors.Add(lineNo & ": " & line)
                    Case Else
                        result.Errors.Add(lineNo & ": " & line)
                End Select
                Continue Do
            End If
            If Not (line.Length > 0 AndAlso Char.IsWhiteSpace(line(0))) Then
                If Not DomName.TryParseMFString(first, currentOrigin, owner) Then result.Errors.Add(lineNo & ": " & line) : Continue Do
                first = fields.NextField()
            End If
            ' TTL and class may stand in either order before the type.
            Dim ttl = defaultTtl
            Dim recType As DNSRecType
            Dim ok = False
            For k = 1 To 3
                If first Is Nothing Then Exit For
                Dim t As Integer
                If first.ToUpperInvariant() = "IN" Then
                ElseIf Char.IsDigit(first(0)) AndAlso DNSUtil.TryParseTTL(first, t) Then
                    ttl = t
                ElseIf ModuleDNSRecTypes.TryParseDNSRecType(first, recType) Then
                    ok = True
                    Exit For
                Else
                    Exit For
                End If
                first = fields.NextField()
            Next
            Dim rec As DnsRecord = Nothing
            ' The fields after the type are the record's data.
            If ok Then rec = DnsRecord.ParseRecord(owner, recType, ttl, fields, currentOrigin)
            If rec Is Nothing OrElse (Not allowOutOfZone AndAlso Not rec.Name.EndsWith(origin)) Then
                result.Errors.Add(lineNo & ": " & line)
            Else
                result.Records.Add(rec)
            End If
        Loop
        Return result
    End Function

    ''' <summary>Open minus closed parentheses outside quotes and comments.</summary>
    Private Function Depth(ByVal line As String) As Integer
        Dim d = 0, quoted = False
        For i = 0 To line.Length - 1
            Select Case line(i)
                Case "\"c : i += 1
                Case """"c : quoted = Not quoted
                Case ";"c : If Not quoted Then Exit For
                Case "("c : If Not quoted Then d += 1
                Case ")"c : If Not quoted Then d -= 1
            End Select
        Next
        Return d
    End Function

End Module

''' <summary>A list of records, as read from a zone file or a zone transfer, with the lines that failed.</summary>
Friend NotInheritable Class DnsMessage
    Implements IEnumerable(Of DnsRecord)

    Friend ReadOnly Records As New List(Of DnsRecord)
    Friend ReadOnly Errors As New List(Of String)

    Friend Function HasErrors() As Boolean
        Return Errors.Count > 0
    End Function

    ''' <summary>The first SOA record, or Nothing.</summary>
    Friend Function GetSoa() As SoaRecord
        Return Records.OfType(Of SoaRecord)().FirstOrDefault()
    End Function

    Public Function GetEnumerator() As IEnumerator(Of DnsRecord) Implements IEnumerable(Of DnsRecord).GetEnumerator
        Return Records.GetEnumerator()
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

End Class
