' Converts records to and from JSON objects. ToJson has the subclass write its own fields and then
' adds the integer list. FromJson picks a subclass from the upper-cased type tag, restores the
' integer list, and then calls that subclass's ReadFields.
Imports WelviLix.SimpleDNS

Friend MustInherit Class JsonRecord
	Friend IsActive As Boolean = True
	Friend IntegerValues As List(Of Integer)
	Protected MustOverride Sub WriteFields(o As Json.Object)
	Public Function ToJson() As Json.Object
		Dim o As New Json.Object
		WriteFields(o)
		' An empty list is left out, so it reads back as Nothing rather than as an empty list.
		If (IntegerValues IsNot Nothing AndAlso IntegerValues.Count > 0) Then
			o.Add(StringTable.op(-1683176641), IntegerValues.ToJsonArray)
		End If
		Return o
	End Function
	Protected MustOverride Sub ReadFields(o As Json.Object)
	Public Shared Function FromJson(o As Json.Object) As JsonRecord
		Dim s = o.GetString(StringTable.op(-1683176628)).ToUpper
		Dim r As JsonRecord
		Select Case s
			Case StringTable.op(-1683176637) : r = New ZoneForwarderGroup
			Case StringTable.op(-1683176616) : r = New ZoneGroupAssignment
			Case StringTable.op(-1683176597) : r = New ZoneTypeData
			Case StringTable.op(-1683176607) : r = New RefreshListFile
			Case StringTable.op(-1683176586) : r = New LogGroupAssignment
			Case StringTable.op(-1683176820) : r = New ConfigString
			' These two record types start inactive, but ReadFields runs afterwards and may still
			' change that.
			Case StringTable.op(-1683176830) : r = New NeverToggleRecord() With {.IsActive = False}
			Case StringTable.op(-1683176812) : r = New AlwaysToggleRecord() With {.IsActive = False}
			Case Else : Throw New Exception(StringTable.op(-1683176796) & o.GetString(StringTable.op(-1683176628)).ToUpper)
		End Select
		If (o.Members.ContainsKey(StringTable.op(-1683176641))) Then
			' This is filled before ReadFields, so the subclass's reading code can already see the
			' values.
			r.IntegerValues = New List(Of Integer)(o.GetArrayIntegers(StringTable.op(-1683176641)).Select(Function(i) CInt(i)))
		End If
		r.ReadFields(o)
		Return r
	End Function
End Class
