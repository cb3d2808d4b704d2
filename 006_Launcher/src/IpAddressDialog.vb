''' <summary>
''' Edits an IP-address rule. LoadSettings copies an existing rule's kind, address and negation into
''' the controls and picks a prompt for that kind. IsValid rejects blank or unparseable input, and
''' CreateSettings builds a new rule from the controls. LoadSettings must run first, because the
''' Mode it stores decides which rule type CreateSettings creates.
''' </summary>
Public NotInheritable Class IpAddressDialog
    Friend Overrides Sub LoadSettings(ByVal rule As DnsRules.RuleBase, ByVal owner As PluginListForm, ByVal isNew As Boolean)
        ' rule must be an IPAddressRule, or the cast throws. The Mode stored here later decides what
        ' CreateSettings builds.
        Dim litem As DnsRules.IPAddressRule = CType(rule, DnsRules.IPAddressRule)
        Mode = litem.Kind
        IpAddressInput.Value = litem.Address
        NegateCheck.Checked = litem.Negated
        ' For any other kind, the label keeps its current text.
        Select Case Mode
            Case RecordKind.sourceIP
                PromptLabel.Text = "IP address or range:"
            Case RecordKind.sourceIP_answer
                PromptLabel.Text = "IP subnet:"
            Case RecordKind.sourceIP_additional
                PromptLabel.Text = StringTable.GetString(-1842907412)
        End Select
    End Sub
    Friend Overrides Function CreateSettings() As DnsRules.RuleBase
        ' A new rule is built rather than the loaded one being edited, so only the address and
        ' negation carry over.
        Dim litem As DnsRules.IPAddressRule = CType(DnsRules.CreateRule(Mode), DnsRules.IPAddressRule)
        litem.Address = IpAddressInput.Value
        litem.Negated = NegateCheck.Checked
        Return litem
    End Function
    Friend Overrides Function IsValid() As Boolean
        ' A blank entry fails with no message shown.
        If IpAddressInput.IsBlank Then Return False
        If Not IpAddressInput.IsValid() Then
            MessageBox.Show("Specified IP range is invalid!", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        Return True
    End Function
End Class
