Option Explicit On 

Partial Public NotInheritable Class DnsClassDialog
  Inherits OptionsDialogBase

  Public Sub New()
    InitializeComponent()
  End Sub


  Friend Overrides Sub LoadSettings(ByVal oParam As DnsRecords.ConfigBase, ByVal p As PluginListForm, ByVal isNew As Boolean)
    ' Item order must follow AddOp numbering: AddOp is 1-based, so AddOp 1 selects item 0.
    ClassCombo.Items.AddRange(New String() {StringTable.GetString(-1842937795), StringTable.GetString(-1842937831), StringTable.GetString(-1842937742), StringTable.GetString(-1842936650)})
    With DirectCast(oParam, DnsRecords.ClassRecord)
      ' Keeping the type ID lets CreateSettings build a record of the same type.
      Mode = oParam.ParamTypeID
      ClassCombo.SelectedIndex = .AddOp - 1
    End With
  End Sub

  Friend Overrides Function CreateSettings() As DnsRecords.ConfigBase
    Dim rec As DnsRecords.ClassRecord = DirectCast(DnsRecords.CreateParam(Mode), DnsRecords.ClassRecord)
    rec.AddOp = ClassCombo.SelectedIndex + 1
    Return rec
  End Function
End Class
