' Edits a DNS record's preference number and host name, with MX, RT and AFSDB records sharing one
' form. LoadFromRecord and SaveToRecord move the two values between the inputs and the record.
' ApplyReadOnlyState relabels the fields to suit the record type and locks or unlocks both inputs.
' ValidateInput checks the host name before a save. ClearFields resets the inputs to type-specific
' defaults.
Imports WelviLix.SimpleDNS

Friend Class DnsRecordEditor
    Protected Overrides Sub ApplyReadOnlyState(ByVal [readOnly] As Boolean)
        ExchangeTextBox.Email = False

        ' Record types other than MX, RT and AFSDB keep whatever captions the labels already hold.
        Select Case EditRecsType
            Case DNSRecType.MX : CaptionLabel.Text = "ChaField" : ExchangeLabel.Text = "ChaFirst"
            Case DNSRecType.RT : ExchangeLabel.Text = "ZeroIfAbsent"
            Case DNSRecType.AFSDB : PreferenceLabel.Text = "PSDNAddress" : ExchangeLabel.Text = "Delimited7"
        End Select

        PreferenceBox.ReadOnly = [readOnly]
        ExchangeTextBox.ReadOnly = [readOnly]
    End Sub

    Protected Overrides Sub LoadFromRecord(ByVal Data As DnsRecord)
        ' DirectCast throws InvalidCastException when Data is not a DnsRecordItem, so only that
        ' record shape can be loaded or saved here.
        With DirectCast(Data, DnsRecordItem)
            PreferenceBox.Value = .Preference
            ExchangeTextBox.Value = .HostName
        End With
    End Sub

    Protected Overrides Sub SaveToRecord(ByVal Data As DnsRecord)
        With DirectCast(Data, DnsRecordItem)
            .Preference = PreferenceBox.Value
            .HostName = ExchangeTextBox.Value
        End With
    End Sub

    Protected Overrides Function ValidateInput() As Boolean
        ' The blank check runs first, so an empty entry gets the blank message and not the invalid
        ' one; either failure puts focus back on the box and returns False.
        If ExchangeTextBox.IsBlank Then
            ' The message uses the label text minus its last character, so the label must hold at
            ' least one character or Substring throws.
            Messages.ShowError("TXTAskBlank" & ExchangeLabel.Text.Substring(0, ExchangeLabel.Text.Length - 1) & "")
            ExchangeTextBox.Focus()
            Return False
        ElseIf Not ExchangeTextBox.IsValid Then
            Messages.ShowError("TXTAskInvalid" & ExchangeTextBox.DomType & "" & ExchangeLabel.Text.Substring(0, ExchangeLabel.Text.Length - 1) & "")
            ExchangeTextBox.Focus()
            Return False
        Else
            Return True
        End If
    End Function

    Protected Overrides Sub ClearFields()
        Select Case EditRecsType
            ' MX starts at preference 10, while RT and AFSDB start at 1; any other type keeps the
            ' current value.
            Case DNSRecType.MX : PreferenceBox.Value = 10
            Case DNSRecType.RT : PreferenceBox.Value = 1
            Case DNSRecType.AFSDB : PreferenceBox.Value = 1
        End Select
        ExchangeTextBox.Text = String.Empty
    End Sub
End Class
