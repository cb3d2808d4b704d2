' Edits an IpSettings record through an address input and a subdomain-match checkbox. Fields are
' filled from the record, checked, and then written back. The domain stored on save comes from the
' last validation.
Imports WelviLix.SimpleDNS

Partial Friend NotInheritable Class IpAddressPage
    Inherits RecordEditorBase

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Read-only mode locks both the address and the checkbox, but the checkbox stays visible.
    ''' </summary>
    Protected Overrides Sub ApplyReadOnlyState([readOnly] As Boolean)
        cbSub.Visible = True
        lblSub.Text = "Match IP for subdomains"
        IPAddressInput.ReadOnly = [readOnly]
        cbSub.Enabled = Not [readOnly]
    End Sub

    Protected Overrides Sub ClearFields()
        IPAddressInput.Text = String.Empty
    End Sub

    Protected Overrides Sub LoadFromRecord(item As DnsRecord)
        ' The cast throws unless the record is IpSettings, so this page handles only that type.
        Dim itemHosts = DirectCast(item, IpSettings)
        IPAddressInput.Value = itemHosts.GetIP()
        cbSub.Checked = itemHosts.SubMatch
        itemHosts = Nothing
    End Sub

    ''' <summary>
    ''' ValidateInput sets this only when subdomain matching is checked, and SaveSettings writes it to
    ''' the record, so ValidateInput must run before saving.
    ''' </summary>
    Dim domain As DomName
    Protected Overrides Function ValidateInput() As Boolean
        If IPAddressInput.IsBlank Then
            Messages.ShowError("")
            IPAddressInput.Focus()
            Return False
        End If
        If Not IPAddressInput.IsValid() Then
            Messages.ShowError("")
            IPAddressInput.Focus()
            Return False
        End If
        ' Without subdomain matching, a valid non-blank address is enough.
        If Not cbSub.Checked Then Return True
        domain = DomainNames.DomNameFromPtr(IPAddressInput.Value)
        ' When subdomain matching is on, a reverse-lookup name that is the root is rejected.
        If Not domain.IsRoot() Then Return True
        Messages.ShowError("")
        Return False
    End Function

    Protected Overrides Sub SaveToRecord(item As DnsRecord)
        Dim itemHosts = DirectCast(item, IpSettings)
        itemHosts.IP = IPAddressInput.Value.GetBytes()
        itemHosts.SubMatch = cbSub.Checked
        itemHosts.Domain = domain
    End Sub

End Class
