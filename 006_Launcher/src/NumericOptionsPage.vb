Imports WelviLix.SimpleDNS

Public NotInheritable Class NumericOptionsPage

    Sub New()
        InitializeComponent()
        Caption = "_CHK_ENABLED"
        Identifier = "DNS.ZLLT_"
    End Sub

    Friend Overrides Sub LoadSettings(ByVal this As ServerSettings)
        ListGroupBox.SetValue(this.CacheSettings)
        NumberTextBox.Value = this.MaxCacheEntries
        OptionCheckBox.Checked = this.CacheEnabled
        AutoCheckBox.Checked = this.PrefetchEnabled
    End Sub

    ''' <summary>
    ''' Leaves msg and control untouched, so no page-specific check runs here.
    ''' </summary>
    Friend Overrides Sub ValidateInput(ByRef msg As String, ByRef control As System.Windows.Forms.Control)
    End Sub

    Friend Overrides Sub SaveSettings(ByVal that As ServerSettings)
        that.CacheSettings = ListGroupBox.GetValue
        ' The designer caps the text at 11 characters, the length of -2147483648.
        that.MaxCacheEntries = NumberTextBox.Value
        that.CacheEnabled = OptionCheckBox.Checked
        that.PrefetchEnabled = AutoCheckBox.Checked
    End Sub

End Class
