Imports System.ComponentModel

Friend NotInheritable Class ServiceRecordEditor
    Inherits RecordEditorBase

    Protected Overrides Sub ApplyReadOnlyState(ByVal [ReadOnly] As Boolean)
        _tbTTL.Text = resImp.Str("ttl_default")
        PriorityBox.ReadOnly = [ReadOnly]
        WeightBox.ReadOnly = [ReadOnly]
        FirstNameBox.ReadOnly = [ReadOnly]
        SecondNameBox.ReadOnly = [ReadOnly]
        OptionalNameBox.ReadOnly = [ReadOnly]
        DomainBox.ReadOnly = [ReadOnly]
    End Sub

    Protected Overrides Sub ClearFields()
        PriorityBox.Value = 0
        WeightBox.Value = 0
        FirstNameBox.Text = String.Empty
        SecondNameBox.Text = String.Empty
        OptionalNameBox.Text = String.Empty
        DomainBox.Text = String.Empty
    End Sub

    Protected Overrides Sub LoadFromRecord(ByVal arg As DnsRecord)
        Dim r = DirectCast(arg, NaptrRecord)
        PriorityBox.Text = r.Order.ToString
        WeightBox.Text = r.Preference.ToString
        FirstNameBox.Text = r.Flags.ToString
        SecondNameBox.Text = r.Services.ToString
        OptionalNameBox.Text = r.Regexp.ToString
        ' The replacement is shown only when there is no regexp, matching what SaveToRecord writes
        ' back.
        If OptionalNameBox.Text.Length = 0 Then DomainBox.Value = r.Replacement
        r = Nothing
    End Sub

	Protected Overrides Function ValidateInput() As Boolean
		' A non-empty regexp means no replacement domain is written, so only the domain case needs
		' checking.
		If OptionalNameBox.Text.Trim.Length > 0 Then
			Return True
		Else
			Return DomainBox.Validate(resImp.Str("replace_label"), False, False)
		End If
	End Function

    Protected Overrides Sub SaveToRecord(ByVal arg As DnsRecord)
        Dim r As New RecordWriter
        r.AppendNum(CUShort(PriorityBox.Value))
        r.AppendNum(CUShort(WeightBox.Value))
        CharacterString.Parse(FirstNameBox.Text.Trim).AppendToBABuilder(r)
        CharacterString.Parse(SecondNameBox.Text.Trim).AppendToBABuilder(r)
        ' The regexp and the replacement domain are exclusive. With a regexp, the trailing zero
        ' byte is the root name as the replacement; otherwise the zero byte is the length of an
        ' empty regexp string.
        If OptionalNameBox.Text.Trim.Length > 0 Then
            CharacterString.Parse(OptionalNameBox.Text.Trim).AppendToBABuilder(r)
            r.Append(CByte(0))
        Else
            r.Append(CByte(0))
            r.AppendDomName(DomainBox.Value)
        End If
        DirectCast(arg, NaptrRecord).RawData = r.ToBytes()
    End Sub

    Private Sub TextBoxes_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles _
            FirstNameBox.LostFocus, SecondNameBox.LostFocus, OptionalNameBox.LostFocus
        Dim tb = DirectCast(sender, TextBox)
        tb.Text = tb.Text.Trim
        ' This runs for all three boxes, so whichever one lost focus, a present regexp clears the
        ' replacement domain.
        If OptionalNameBox.Text.Length > 0 Then DomainBox.Text = String.Empty
    End Sub

    Private Sub DomainBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles DomainBox.LostFocus
        If Not DomainBox.IsBlank Then OptionalNameBox.Text = String.Empty
    End Sub

End Class
