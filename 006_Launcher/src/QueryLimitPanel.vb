' Options panel for one number, the count of zone versions to retain. It loads that number from
' ServerSettings and saves it back, and does no validation.
Partial Public NotInheritable Class QueryLimitPanel
    Inherits OptionsPanelBase

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add code below....
        Caption = StringTable.kn(-1842916165)
        Identifier = StringTable.kn(-1842916185)
    End Sub

    Friend Overrides Sub LoadSettings(ByVal src As ServerSettings)
        LimitBox.Value = src.ZoneVersionsRetain
    End Sub

    Friend Overrides Sub ValidateInput(ByRef errMsg As String, ByRef focusCtl As Control)
    End Sub

    Friend Overrides Sub SaveSettings(ByVal dest As ServerSettings)
        ' CInt turns the control's value back into the integer setting.
        dest.ZoneVersionsRetain = CInt(LimitBox.Value)
    End Sub

End Class
