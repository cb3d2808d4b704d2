''' <summary>Resource texts of the editor (editrecs.Resources); a key without a text gives the key.</summary>
Friend Module resImp
    Friend Function Str(ByVal key As String) As String
        Return If(Resources2.GetResourceManager().GetString(key, Resources2.GetResourceCulture()), key)
    End Function
End Module

Friend Module DomainNames
    ''' <summary>The reverse-lookup name of an address: 4.3.2.1.in-addr.arpa, or 32 nibbles under ip6.arpa.</summary>
    Friend Function DomNameFromPtr(ByVal ip As SdnsIP) As DomName
        Dim b = ip.GetBytes()
        Dim labels As New List(Of String)
        For i = b.Length - 1 To 0 Step -1
            If ip.IsIPv4 Then
                labels.Add(b(i).ToString())
            Else
                labels.Add(Hex(b(i) And 15).ToLower())
                labels.Add(Hex(b(i) >> 4).ToLower())
            End If
        Next
        Return DomName.Parse(String.Join(".", labels), False) & If(ip.IsIPv4, DomName.InAddrArpa, DomName.IP6Arpa)
    End Function
End Module

''' <summary>The DNSSEC algorithm names as key files carry them: the algorithm number, which TryParseAlgorithm reads.</summary>
Friend Module AlgorithmInfo
    Friend Function IsDsa(ByVal a As DnsKeyTools.DnsAlgorithm) As Boolean
        Return a = DnsKeyTools.DnsAlgorithm.DSA OrElse a = DnsKeyTools.DnsAlgorithm.DSA_NSEC3
    End Function

    Friend Function GetName(ByVal a As DnsKeyTools.DnsAlgorithm) As String
        Return CByte(a).ToString()
    End Function
End Module

''' <summary>Shows the editor's help topic (key) when the user presses F1 on the form.</summary>
Friend NotInheritable Class RecordController
    Private ReadOnly topic As String

    Friend Sub New(ByVal form As Form, ByVal topic As String)
        Me.topic = topic
        AddHandler form.HelpRequested, AddressOf OnHelp
    End Sub

    Private Sub OnHelp(ByVal sender As Object, ByVal e As HelpEventArgs)
        DnsApplication.Program.ShowHelpTopic(topic)
        e.Handled = True
    End Sub
End Class

''' <summary>Asks for the passphrase of an encrypted key file; DnsKeyTools checks it on closing.</summary>
Friend NotInheritable Class PassphraseForm
    Inherits Form

    Friend PassphraseBox As New TextBox With {.UseSystemPasswordChar = True, .Width = 260, .Location = New Point(12, 32)}

    Public Sub New()
        Text = "Key file passphrase"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(284, 100)
        Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(116, 66)}
        Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(197, 66)}
        Controls.AddRange(New Control() {New Label With {.Text = "Passphrase:", .AutoSize = True, .Location = New Point(12, 12)}, PassphraseBox, ok, cancel})
        AcceptButton = ok
        CancelButton = cancel
    End Sub
End Class

''' <summary>Asks for one domain name (Program.PromptName); Validator may refuse it by setting Cancel.</summary>
Friend NotInheritable Class PlaceholderSuffixDialog
    Inherits Form

    Friend Label1 As New Label With {.AutoSize = True, .Location = New Point(12, 12)}
    Friend txtName As New TextBoxDomain With {.Width = 300, .Location = New Point(12, 32)}
    Friend Validator As DomainValidatingHandler
    Private WithEvents ok As New Button With {.Text = "OK", .Location = New Point(156, 66)}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(324, 100)
        Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(237, 66)}
        Controls.AddRange(New Control() {Label1, txtName, ok, cancel})
        AcceptButton = ok
        CancelButton = cancel
    End Sub

    Private Sub ok_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ok.Click
        If Not txtName.Validate(Label1.Text.TrimEnd(":"c), False, False) Then Return
        If Validator IsNot Nothing Then
            Dim c As New System.ComponentModel.CancelEventArgs
            Validator(txtName.Value, c)
            If c.Cancel Then Return
        End If
        DialogResult = DialogResult.OK
    End Sub
End Class
