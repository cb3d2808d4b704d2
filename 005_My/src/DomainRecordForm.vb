' Edits one DNS record's type and content text through a type combo box and a domain box.
' ApplyReadOnlyState reshapes the priority panel, adds a clickable notice and fills the combo, so
' it must run before LoadFromRecord or ClearFields can select an item. LoadFromRecord and
' SaveToRecord move the type and content between the controls and a DnsRecordData, and
' ValidateInput decides whether the input is accepted.
Imports WelviLix.SimpleDNS

Partial Friend NotInheritable Class DomainRecordForm
    Inherits RecordEditorBase


    ''' <summary>
    ''' Wraps a record type so the combo box can list it, showing the ToString text.
    ''' </summary>
    Public NotInheritable Class RecordTypeItem
        Friend RecordType As DNSRecType
        Public Overrides Function ToString() As String
            Return ModuleDNSRecTypes.Name(RecordType)
        End Function
    End Class

    Protected Overrides Sub ApplyReadOnlyState(ByVal [readOnly] As Boolean)
        DomainBox.Email = False

        PriorityLayoutPanel.RowCount = 3
        PriorityLayoutPanel.RowStyles(2).SizeType = SizeType.AutoSize
        PriorityLayoutPanel.SetRow(NumericUpDownPriority, 2)
        PriorityLayoutPanel.SetRow(LabelPriority, 1)

        ' Only the ten characters starting at position 75 of the text act as the link.
        Dim lnk As New LinkLabel() With {
            .Text = "Sorry, SimpleDNS Plus no longer allows MX records to contain IP addresses." +
                    " Click here for general guidance.",
            .AutoSize = False,
            .Height = 50,
            .Width = NumericUpDownPriority.Width,
            .LinkArea = New LinkArea(75, 10)
        }
        AddHandler lnk.LinkClicked,
            Sub(sender_ As Object, e_ As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
                Messages.OpenUrl("http://www.simpledns.com/help/records/mx/")
            End Sub
        PriorityLayoutPanel.Controls.Add(lnk)
        ' Grows the form by the link's height plus its top and bottom margins so the added row
        ' fits.
        Me.Height = Me.Height + (lnk.Height + lnk.Margin.Top + lnk.Margin.Bottom)

        LabelPriority.Text = ""
        LabelTitle.Text = "Content:"
        TypeCombo.Enabled = Not [readOnly]
        DomainBox.ReadOnly = [readOnly]

        For Each tp In Messages.RecordTypes
            If tp <> DNSRecType.SPF AndAlso tp <> DNSRecType.CNAME AndAlso tp <> DNSRecType.SOA Then
                TypeCombo.Items.Add(New RecordTypeItem() With {.RecordType = tp})
            End If
        Next
    End Sub

    Protected Overrides Sub LoadFromRecord(ByVal record As DnsRecord)
        Dim rec = CType(record, DnsRecordData)
        ' Linear search by type; when no item matches, the combo keeps its current selection.
        For i = 0 To TypeCombo.Items.Count - 1
            If CType(TypeCombo.Items(i), RecordTypeItem).RecordType = rec.RecType Then
                TypeCombo.SelectedIndex = i
                Exit For
            End If
        Next
        DomainBox.Value = rec.ContentText
        rec = Nothing
    End Sub

    Protected Overrides Sub ClearFields()
        ' The type being added, else the first of the list (which must not be empty).
        TypeCombo.SelectedIndex = Math.Max(0, TypeCombo.Items.Cast(Of RecordTypeItem)().ToList().FindIndex(Function(t) t.RecordType = EditRecsType))
        DomainBox.Text = String.Empty
    End Sub

    Protected Overrides Sub SaveToRecord(ByVal record As DnsRecord)
        Dim rec = CType(record, DnsRecordData)
        rec.RecType = CType(TypeCombo.SelectedItem, RecordTypeItem).RecordType
        rec.ContentText = DomainBox.Value
    End Sub

    Protected Overrides Function ValidateInput() As Boolean
        ' Select Case False takes the first Case whose expression is False, so the checks run in
        ' order and stop at the first failure.
        Select Case False
            ' The label text minus its last character, e.g. "Domain:" becoming "Domain", is passed
            ' as the first argument.
            Case DomainBox.Validate(DomainLabel.Text.Substring(0, DomainLabel.Text.Length - 1), False, True)
                Return False
            Case NumericUpDownPriority.Value.ToString() <> DomainBox.Value.ToString()
                Messages.ShowWarning("Priority and domain name cannot be the same")
                Return False
            Case Else
                Return True
        End Select
    End Function
End Class
