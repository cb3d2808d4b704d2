' Copies cache settings between a ServerSettings object and the page's controls: LoadSettings
' fills them, ValidateInput checks them and SaveSettings writes them back. The minimum TTL has its
' own checkbox and is saved as zero when that box is clear.
Imports System.ComponentModel

Partial Public NotInheritable Class TtlSettingsPage
    Inherits OptionsPanelBase

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Caption = StringTable.kn(-1842931685)
        Me.Identifier = StringTable.kn(-1842931703)

    End Sub

    Friend Overrides Sub LoadSettings(ByVal obj As ServerSettings)
        EnableCheckBox.Checked = obj.CacheEnabled
        MaxTtlControl.Value = obj.CacheMaxTtl
        MinTtlControl.Value = obj.CacheMaxNegativeTtl
        MinValueBox.Value = obj.CacheMaxRecords
        ' A stored value of zero or less reads back as unchecked, matching SaveSettings writing
        ' zero.
        NegativeTtlCheckBox.Checked = obj.CacheMinTtl > 0
        NegativeTtlControl.Value = obj.CacheMinTtl
        ExtraOptionCheckBox.Checked = obj.CacheReload
    End Sub

    Friend Overrides Sub ValidateInput(ByRef msg As String, ByRef ctrl As Control)
        ' Runs only when caching and the minimum TTL are both on; msg and ctrl stay untouched
        ' unless NegativeTtlControl exceeds MaxTtlControl, so 300 against 600 passes.
        If EnableCheckBox.Checked AndAlso NegativeTtlCheckBox.Checked Then
            If NegativeTtlControl.Value > MaxTtlControl.Value Then
                msg = StringTable.kn(-1842930090)
                ctrl = NegativeTtlControl
            End If
        End If
    End Sub

    Friend Overrides Sub SaveSettings(ByVal obj As ServerSettings)
        obj.CacheEnabled = EnableCheckBox.Checked
        obj.CacheMaxTtl = MaxTtlControl.Value
        obj.CacheMaxNegativeTtl = MinTtlControl.Value
        obj.CacheMaxRecords = MinValueBox.Value
        obj.CacheMinTtl = If(NegativeTtlCheckBox.Checked, NegativeTtlControl.Value, 0)
        obj.CacheReload = ExtraOptionCheckBox.Checked
    End Sub

    Private Sub EnableCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles EnableCheckBox.CheckedChanged
        OptionsPanel.Enabled = EnableCheckBox.Checked
    End Sub

    Private Sub NegativeTtlCheckBox_CheckedChanged() Handles NegativeTtlCheckBox.CheckedChanged
        NegativeTtlLabel.Enabled = NegativeTtlCheckBox.Checked
        NegativeTtlControl.Enabled = NegativeTtlCheckBox.Checked
    End Sub
End Class
