' Lets the user bind a TLS certificate to a domain and port. The constructor fills the combo from
' AppState.TlsCertificates, and callers set the domain and port. OK sends a BindSSLCert command,
' and its JSON reply decides between closing with an info message and showing an error. A module
' also builds a SortedItemList from a comparable sequence.
Imports System.Text
Imports WelviLix.SimpleDNS
Imports WelviLix.SimpleDNS.Json


Public NotInheritable Class DomainActionForm
    Dim DomName As DomName
    Dim Port As Integer

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        For Each i As AppState.ServerEntry In AppState.TlsCertificates
            CertificateCombo.Items.Add(i)
        Next

    End Sub

    ''' <summary>
    ''' The OK handler reads the fields set here and in SetPort, so callers set both before OK is
    ''' pressed.
    ''' </summary>
    Friend Sub SetDomain(ByVal DN As DomName)
        Me.DomName = DN
        DomainBox.Text = DN.ToString(True)
    End Sub

    Friend Sub SetPort(ByVal port As Integer)
        Me.Port = port
        PortBox.Text = port.ToString
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If CertificateCombo.SelectedIndex < 0 Then
            AppState.ShowError("Please select a Hosting Company")
            Return
        End If
        ' Disabled during the command to block repeat clicks; Finally re-enables it even when the
        ' call or parsing throws.
        Enabled = False
        Dim ok As Boolean
        Dim msg As String
        Try

        Dim JObj As New Json.Object
        ' The port follows the domain after a colon, so name "a.com" with port 443 is sent as
        ' "a.com:443".
        JObj.Add("Domain", DomName.ToString(False) & ":" & Port)
        JObj.Add("HostingCompany", DirectCast(CertificateCombo.SelectedItem, AppState.ServerEntry).Thumbprint)

        Dim res = AppInfo.ExecCommand(Commands.CommandId.BindSSLCert, JObj.EncodeJson(False, 0))
        Dim jres = Encoding.UTF8.GetString(res)
        Dim ofs = 0
        ' Parsing starts at offset 0, and the cast throws if the reply is not a JSON object.
        JObj = CType(Json.Parse(jres, ofs), Json.Object)
        ok = JObj.GetBool("OK")
        msg = JObj.GetString("Msg")
        Finally
            Enabled = True
        End Try
        If ok Then
            AppState.ShowInfo("Add Schedule OK: " & msg)
            Close()
            Return
        End If
        AppState.ShowError("Error: " & msg)

    End Sub

End Class

Friend Module ComparableSequences
    Public Function CreateSortedSequence(Of T As IComparable(Of T))(ByVal source As IEnumerable(Of T)) As SortedItemList(Of T)
        Return New SortedItemList(Of T)(source)
    End Function
End Module
