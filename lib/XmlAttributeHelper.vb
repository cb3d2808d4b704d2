''' <summary>
''' Reads and writes typed values on XmlElement attributes and builds small config documents. Each
''' Get function returns the caller's default when the attribute is missing or unreadable, and each
''' TryGet function returns False instead, leaving the ByRef result unchanged when the attribute is
''' missing. Set functions write text that the matching Get reads back: lower-case "true"/"false",
''' integer text, and XML date-times with no time zone.
''' </summary>
Friend Module XmlAttributeHelper
  Public Function GetBoolAttribute(ByVal element As Xml.XmlElement, ByVal name As String, ByVal defaultValue As Boolean) As Boolean
    Dim value As String
    If Not element.HasAttribute(name) Then Return defaultValue
    ' Case and surrounding spaces are ignored, so " TRUE " reads as True; any other present text,
    ' such as "1" or "yes", reads as False, not as the default.
    value = element.GetAttribute(name).ToLowerInvariant().Trim()
    Return value = "true"
  End Function

  Public Function TryGetBoolAttribute(ByVal element As Xml.XmlElement, ByVal name As String, ByRef result As Boolean) As Boolean
    Dim value As String
    If Not element.HasAttribute(name) Then Return False
    value = element.GetAttribute(name).ToLowerInvariant().Trim()
    ' A present attribute always counts as found, even when its text is not "true"; result is then
    ' False.
    result = value = "true"
    Return True
  End Function

  Public Sub SetBoolAttribute(ByVal element As Xml.XmlElement, ByVal name As String, ByVal value As Boolean)
    element.SetAttribute(name, If(value, "true", "false"))
  End Sub

  Public Function GetIntAttribute(ByVal element As Xml.XmlElement, ByVal name As String, ByVal defaultValue As Integer) As Integer
    Dim parsed As Integer
    If Not element.HasAttribute(name) Then Return defaultValue
    ' A present value that is not a number or is out of range, such as "12a" or "3000000000", also
    ' falls back to the default.
    If Not Integer.TryParse(element.GetAttribute(name), parsed) Then Return defaultValue
    Return parsed
  End Function

  Public Function TryGetIntAttribute(ByVal element As Xml.XmlElement, ByVal name As String, ByRef result As Integer) As Boolean
    If Not element.HasAttribute(name) Then Return False
    ' When the parse fails, Integer.TryParse sets result to 0 and the function returns False.
    Return Integer.TryParse(element.GetAttribute(name), result)
  End Function

  Public Sub SetIntAttribute(ByVal element As Xml.XmlElement, ByVal name As String, ByVal value As Integer)
    element.SetAttribute(name, value.ToString)
  End Sub

  Public Function GetStringAttribute(ByVal element As Xml.XmlElement, ByVal name As String, ByVal defaultValue As String) As String
    If Not element.HasAttribute(name) Then Return defaultValue
    Return element.GetAttribute(name)
  End Function
  Public Function TryGetStringAttribute(ByVal element As Xml.XmlElement, ByVal name As String, ByRef result As String) As Boolean
    If Not element.HasAttribute(name) Then Return False
    result = element.GetAttribute(name)
    Return True
  End Function

  Public Sub SetDateTimeAttribute(ByVal element As Xml.XmlElement, ByVal name As String, ByVal value As Date)
    ' Unspecified mode writes the date and time with no zone offset, and GetDateTimeAttribute
    ' reads it back the same way, so the Kind of the value is not kept.
    element.SetAttribute(name, Xml.XmlConvert.ToString(value, Xml.XmlDateTimeSerializationMode.Unspecified))
  End Sub

  Public Function GetDateTimeAttribute(ByVal element As Xml.XmlElement, ByVal name As String, ByVal defaultValue As Date) As Date
    Try
      ' A missing attribute gives an empty string, which XmlConvert rejects with an exception, so
      ' both a missing attribute and bad text return defaultValue.
      Return Xml.XmlConvert.ToDateTime(element.GetAttribute(name), Xml.XmlDateTimeSerializationMode.Unspecified)
    Catch ex As Exception
      Return defaultValue
    End Try
  End Function
  Public Function TryGetDateTimeAttribute(ByVal element As Xml.XmlElement, ByVal name As String, ByRef result As Date) As Boolean
    Try
      result = Xml.XmlConvert.ToDateTime(element.GetAttribute(name), Xml.XmlDateTimeSerializationMode.Unspecified)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Function AppendChildElement(ByVal element As Xml.XmlElement, ByVal name As String) As Xml.XmlElement
    Dim child As Xml.XmlElement
    ' The child is created by the element's own document, because XmlElement.AppendChild rejects a
    ' node that belongs to another document.
    child = element.OwnerDocument.CreateElement(name)
    element.AppendChild(child)
    Return child
  End Function

  Friend Function GetChildElementsByName(ByVal parent As Xml.XmlNode, ByVal name As String) As List(Of Xml.XmlElement)
    Dim result As New List(Of Xml.XmlElement)
    ' Only direct children are checked; text, comment and other nodes that are not elements are
    ' skipped.
    For Each node As Object In parent.ChildNodes
      If TypeOf node Is Xml.XmlElement AndAlso CType(node, Xml.XmlElement).Name = name Then
        result.Add(CType(node, Xml.XmlElement))
      End If
    Next
    Return result
  End Function

  Friend Function HasChildElement(ByVal element As Xml.XmlElement, ByVal name As String) As Boolean
    For Each node As Object In element.ChildNodes
      If TypeOf node Is Xml.XmlElement AndAlso CType(node, Xml.XmlElement).Name = name Then
        Return True
      End If
    Next
    Return False
  End Function

  Friend Function CreateConfigDocument(ByVal doc As Xml.XmlDocument) As Xml.XmlElement
    Dim root As Xml.XmlElement
    ' doc must be empty, because an XmlDocument takes only one declaration and one root element.
    doc.AppendChild(doc.CreateXmlDeclaration("1.0", Nothing, Nothing))
    root = doc.CreateElement("config")
    doc.AppendChild(root)
    Return root
  End Function

  Friend Function CreateDocumentWithRoot(ByVal doc As Xml.XmlDocument, ByVal rootName As String) As Xml.XmlElement
    Dim root As Xml.XmlElement
    doc.AppendChild(doc.CreateXmlDeclaration("1.0", Nothing, Nothing))
    root = doc.CreateElement(rootName)
    doc.AppendChild(root)
    Return root
  End Function

End Module
