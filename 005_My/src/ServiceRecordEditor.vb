' Edits the fields of a NAPTR record and writes them back as wire-format bytes. Loading fills the
' boxes from a NaptrRecord, validation requires either a regexp or a valid replacement name, and
' saving encodes order, preference, flags, services and then exactly one of regexp or replacement.
' Focus handlers blank one of those two boxes when the other is filled, so they stay mutually
' exclusive.
Imports System.ComponentModel

Friend NotInheritable Class ServiceRecordEditor
    Inherits RecordEditorBase

    Protected Overrides Sub ApplyReadOnlyState(ByVal [ReadOnly] As Boolean)
        ' Besides toggling the field boxes, this also resets the TTL text to its default.
        _tbTTL.Text = resImp.Str("ttl_default")
        OrderBox.ReadOnly = [ReadOnly]
        PreferenceBox.ReadOnly = [ReadOnly]
        FlagsBox.ReadOnly = [ReadOnly]
        ServicesBox.ReadOnly = [ReadOnly]
        RegexpBox.ReadOnly = [ReadOnly]
        ReplacementBox.ReadOnly = [ReadOnly]
    End Sub

    Protected Overrides Sub ClearFields()
        OrderBox.Value = 0
        PreferenceBox.Value = 0
        FlagsBox.Text = String.Empty
        ServicesBox.Text = String.Empty
        RegexpBox.Text = String.Empty
        ReplacementBox.Text = String.Empty
    End Sub

    Protected Overrides Sub LoadFromRecord(ByVal arg As DnsRecord)
        Dim r = DirectCast(arg, NaptrRecord)
        OrderBox.Text = r.Order.ToString
        PreferenceBox.Text = r.Preference.ToString
        FlagsBox.Text = r.Flags.ToString
        ServicesBox.Text = r.Services.ToString
        RegexpBox.Text = r.Regexp.ToString
        ' The replacement is shown only when there is no regexp.
        If RegexpBox.Text.Length = 0 Then ReplacementBox.Value = r.Replacement
        r = Nothing
    End Sub

	Protected Overrides Function ValidateInput() As Boolean
		If RegexpBox.Text.Trim.Length > 0 Then
			Return True
		Else
			' Reached only when the regexp is blank, so the replacement name must then pass
			' validation.
			Return ReplacementBox.Validate(resImp.Str("replace_label"), False, False)
		End If
	End Function

    Protected Overrides Sub SaveToRecord(ByVal arg As DnsRecord)
        Dim r As New RecordWriter
        ' CUShort throws OverflowException if a box holds a value outside the UShort range.
        r.AppendNum(CUShort(OrderBox.Value))
        r.AppendNum(CUShort(PreferenceBox.Value))
        CharacterString.Parse(FlagsBox.Text.Trim).AppendToBABuilder(r)
        CharacterString.Parse(ServicesBox.Text.Trim).AppendToBABuilder(r)
        If RegexpBox.Text.Trim.Length > 0 Then
            CharacterString.Parse(RegexpBox.Text.Trim).AppendToBABuilder(r)
            ' The single zero byte encodes the root name as the replacement that accompanies a
            ' regexp.
            r.Append(CByte(0))
        Else
            ' Here the zero byte is an empty character-string standing for the absent regexp.
            r.Append(CByte(0))
            r.AppendDomName(ReplacementBox.Value)
        End If
        DirectCast(arg, NaptrRecord).RawData = r.ToBytes()
    End Sub

    Private Sub TextBoxes_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles _
            FlagsBox.LostFocus, ServicesBox.LostFocus, RegexpBox.LostFocus
        Dim tb = DirectCast(sender, TextBox)
        tb.Text = tb.Text.Trim
        ' Any non-empty regexp clears the replacement.
        If RegexpBox.Text.Length > 0 Then ReplacementBox.Text = String.Empty
    End Sub

    Private Sub ReplacementBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReplacementBox.LostFocus
        If Not ReplacementBox.IsBlank Then RegexpBox.Text = String.Empty
    End Sub

End Class
