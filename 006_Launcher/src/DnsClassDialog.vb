' Edits the mode of a composite DNS rule through a four-item combo box. LoadSettings copies the
' incoming rule's kind into Mode and selects the item for its mode, and CreateSettings later
' builds a new rule of that kind carrying the chosen mode.
Option Explicit On 

Partial Public NotInheritable Class DnsClassDialog
  Inherits OptionsDialogBase

  Public Sub New()
    InitializeComponent()
  End Sub


  Friend Overrides Sub LoadSettings(ByVal oParam As DnsRules.RuleBase, ByVal p As PluginListForm, ByVal isNew As Boolean)
    ' Item order must follow the mode numbering: modes are 1-based, so mode 1 selects item 0.
    ClassCombo.Items.AddRange(New String() {StringTable.GetString(-1842937795), StringTable.GetString(-1842937831), StringTable.GetString(-1842937742), StringTable.GetString(-1842936650)})
    With DirectCast(oParam, DnsRules.CompositeRule)
      Mode = oParam.Kind
      ClassCombo.SelectedIndex = .GetMode - 1
    End With
  End Sub

  Friend Overrides Function CreateSettings() As DnsRules.RuleBase
    Dim rec As DnsRules.CompositeRule = DirectCast(DnsRules.CreateRule(Mode), DnsRules.CompositeRule)
    ' This is the inverse of the load mapping: selected item 2 stores mode 3, so an untouched
    ' dialog gives back the original mode.
    rec.SetMode(ClassCombo.SelectedIndex + 1)
    Return rec
  End Function
End Class
