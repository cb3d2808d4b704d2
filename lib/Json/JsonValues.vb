Namespace Json

    ''' <summary>
    ''' A JSON value. Parse reads any kind back from the text EncodeJson writes.
    ''' </summary>
    Public MustInherit Class BaseValue

        ''' <summary>
        ''' With indent, each member or item stands on its own line, two spaces deeper per level.
        ''' </summary>
        Public MustOverride Function EncodeJson(ByVal indent As Boolean, ByVal level As Integer) As String

        Protected Shared Function EncodeList(ByVal open As String, ByVal close As String, ByVal items As String(), ByVal indent As Boolean, ByVal level As Integer) As String
            If items.Length = 0 Then Return open & close
            If Not indent Then Return open & String.Join(",", items) & close
            Dim nl = vbCrLf & Space(2 * level + 2)
            Return open & nl & String.Join("," & nl, items) & vbCrLf & Space(2 * level) & close
        End Function

    End Class

    Public Class [Object]
        Inherits BaseValue

        ''' <summary>
        ''' Members keep the order they were added in, and EncodeJson writes them in that order.
        ''' </summary>
        Public ReadOnly Members As New Dictionary(Of String, BaseValue)

        ''' <summary>
        ''' A key already present makes Add throw.
        ''' </summary>
        Public Sub Add(ByVal key As String, ByVal v As BaseValue)
            Members.Add(key, v)
        End Sub
        Public Sub Add(ByVal key As String, ByVal v As String)
            Add(key, New [String](v))
        End Sub
        Public Sub Add(ByVal key As String, ByVal v As Boolean)
            Add(key, New [Boolean](v))
        End Sub
        Public Sub Add(ByVal key As String, ByVal v As Long)
            Add(key, New [Integer](v))
        End Sub
        Public Sub Add(ByVal key As String, ByVal v As Integer)
            Add(key, New [Integer](v))
        End Sub
        ''' <summary>
        ''' A date is a string in XML's date format with no zone, which GetDateTime reads back
        ''' unchanged.
        ''' </summary>
        Public Sub Add(ByVal key As String, ByVal v As Date)
            Add(key, Xml.XmlConvert.ToString(v, Xml.XmlDateTimeSerializationMode.Unspecified))
        End Sub
        ''' <summary>
        ''' Bytes are a Base64 string, read back with GetBinary.
        ''' </summary>
        Public Sub Add(ByVal key As String, ByVal v As Byte())
            Add(key, Convert.ToBase64String(v))
        End Sub

        Public Function HasMember(ByVal key As String) As Boolean
            Return Members.ContainsKey(key)
        End Function

        ' Without a default, a missing key throws KeyNotFoundException; a member of another kind
        ' throws InvalidCastException in every getter.
        Public Function GetString(ByVal key As String) As String
            Return DirectCast(Members(key), [String]).Value
        End Function
        Public Function GetString(ByVal key As String, ByVal def As String) As String
            Return If(HasMember(key), GetString(key), def)
        End Function
        Public Function GetInt(ByVal key As String) As Integer
            Return CInt(DirectCast(Members(key), [Integer]).Value)
        End Function
        Public Function GetInt(ByVal key As String, ByVal def As Integer) As Integer
            Return If(HasMember(key), GetInt(key), def)
        End Function
        Public Function GetBool(ByVal key As String) As Boolean
            Return DirectCast(Members(key), [Boolean]).Value
        End Function
        Public Function GetBool(ByVal key As String, ByVal def As Boolean) As Boolean
            Return If(HasMember(key), GetBool(key), def)
        End Function
        Public Function GetDateTime(ByVal key As String) As Date
            Return Xml.XmlConvert.ToDateTime(GetString(key), Xml.XmlDateTimeSerializationMode.Unspecified)
        End Function
        Public Function GetDateTime(ByVal key As String, ByVal def As Date) As Date
            Return If(HasMember(key), GetDateTime(key), def)
        End Function
        Public Function GetBinary(ByVal key As String) As Byte()
            Return Convert.FromBase64String(GetString(key))
        End Function
        Public Function GetObject(ByVal key As String) As [Object]
            Return DirectCast(Members(key), [Object])
        End Function
        Public Function GetArray(ByVal key As String) As [Array]
            Return DirectCast(Members(key), [Array])
        End Function
        ''' <summary>
        ''' The items are cast as the result is enumerated, so an item of another kind throws then.
        ''' </summary>
        Public Function GetArrayIntegers(ByVal key As String) As IEnumerable(Of Long)
            Return GetArray(key).Select(Function(v) DirectCast(v, [Integer]).Value)
        End Function
        Public Function GetArrayStrings(ByVal key As String) As IEnumerable(Of String)
            Return GetArray(key).Select(Function(v) DirectCast(v, [String]).Value)
        End Function

        Public Overrides Function EncodeJson(ByVal indent As Boolean, ByVal level As Integer) As String
            Return EncodeList("{", "}", Members.Select(Function(m) [String].Quote(m.Key) & If(indent, ": ", ":") & m.Value.EncodeJson(indent, level + 1)).ToArray, indent, level)
        End Function

    End Class

    Public Class [Array]
        Inherits BaseValue
        Implements IEnumerable(Of BaseValue)

        Private ReadOnly Items As New List(Of BaseValue)

        Public Sub Add(ByVal v As BaseValue)
            Items.Add(v)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of BaseValue) Implements IEnumerable(Of BaseValue).GetEnumerator
            Return Items.GetEnumerator
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator
        End Function

        Public Overrides Function EncodeJson(ByVal indent As Boolean, ByVal level As Integer) As String
            Return EncodeList("[", "]", Items.Select(Function(v) v.EncodeJson(indent, level + 1)).ToArray, indent, level)
        End Function

    End Class

    Public Class [String]
        Inherits BaseValue

        Public ReadOnly Property Value As String

        Public Sub New(ByVal v As String)
            Value = v
        End Sub

        Public Overrides Function EncodeJson(ByVal indent As Boolean, ByVal level As Integer) As String
            Return Quote(Value)
        End Function

        ''' <summary>
        ''' Escapes the quote, the backslash and the control characters; other characters, non-ASCII
        ''' ones too, are written as they are.
        ''' </summary>
        Friend Shared Function Quote(ByVal s As String) As String
            Dim sb As New Text.StringBuilder("""")
            For Each c In s
                Select Case c
                    Case """"c, "\"c : sb.Append("\"c).Append(c)
                    Case ChrW(10) : sb.Append("\n")
                    Case ChrW(13) : sb.Append("\r")
                    Case ChrW(9) : sb.Append("\t")
                    Case Is < " "c : sb.Append("\u").Append(AscW(c).ToString("x4"))
                    Case Else : sb.Append(c)
                End Select
            Next
            Return sb.Append(""""c).ToString
        End Function

    End Class

    Public Class [Integer]
        Inherits BaseValue

        Public ReadOnly Property Value As Long

        Public Sub New(ByVal v As Long)
            Value = v
        End Sub

        Public Overrides Function EncodeJson(ByVal indent As Boolean, ByVal level As Integer) As String
            Return Value.ToString(Globalization.CultureInfo.InvariantCulture)
        End Function

    End Class

    Public Class [Boolean]
        Inherits BaseValue

        Public ReadOnly Property Value As Boolean

        Public Sub New(ByVal v As Boolean)
            Value = v
        End Sub

        Public Overrides Function EncodeJson(ByVal indent As Boolean, ByVal level As Integer) As String
            Return If(Value, "true", "false")
        End Function

    End Class

End Namespace
