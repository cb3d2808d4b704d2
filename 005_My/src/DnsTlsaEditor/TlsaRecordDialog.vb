' Edits a TLSA DNS record through a dialog. LoadFromRecord splits the owner name into port,
' protocol and server, and splits the data into three single-byte fields plus hex text.
' ValidateInput checks those fields, and SaveToRecord packs them back into the record data. The
' three TextChanged handlers rebuild txtName from port, protocol and server, so the record name
' follows whichever part was edited last.
Imports WelviLix.SimpleDNS

Namespace DnsTlsaEditor
Friend Class TlsaRecordDialog
    Inherits RecordEditorBase

    Dim gOptional As Boolean = False

    Public Sub New()
        InitializeComponent()
        tableTop.Visible = False
    End Sub

    Protected Overrides Sub ApplyReadOnlyState(ByVal [readOnly] As Boolean)
        Me.Height -= tableTop.Height
        tableTop.Visible = False
    End Sub

    Protected Overrides Sub LoadFromRecord(ByVal r As DnsRecord)
        Dim tr As TlsaRecord = CType(r, TlsaRecord)

        ' A name such as "_443._tcp.host.example" gives port 443, protocol "tcp" and server
        ' "host.example" (all segments from the third onward); any other shape falls through to
        ' the alternate layout below.
        If r.Name.SegmentCount >= 3 Then
            Dim xp As String = r.Name.GetSegments(0, 1).ToString
            Dim xport As UInt16
            If xp.StartsWith("_") AndAlso UInt16.TryParse(xp.Substring(1), xport) Then
                xp = r.Name.GetSegments(1, 1).ToString
                If xp.StartsWith("_") Then
                    txtPort.Value = xport
                    ddProtocol.Text = xp.Substring(1)
                    txtServer.Value = r.Name.GetSegments(2, r.Name.SegmentCount - 2)
                    GoTo PARSED
                End If
            End If
        End If
        ' When the name does not parse, the alternate layout is used: tableTop is shown, pnlData
        ' moves up into pnlAltName's place, the height is adjusted to match, and gOptional is set.
        tableTop.Visible = True
        pnlAltName.Visible = False
        pnlData.Top = pnlAltName.Top
        Me.Height += tableTop.Height - pnlAltName.Height
        gOptional = True

PARSED:

        ' The first three data bytes are usage, selector and matching type, and every byte after
        ' them becomes lowercase hex.
        txtUsage.Value = tr.Data(0)
        txtSelector.Value = tr.Data(1)
        txtMatch.Value = tr.Data(2)
        txtCert.Text = HexConverter.ToHex(HexConverter.SubBuf(tr.Data, 3, -1)).ToLower()

        tr = Nothing
        ' Once a record is loaded, port, protocol and server are locked, and that lock is what
        ' makes ValidateInput skip their checks.
        txtPort.ReadOnly = True
        ddProtocol.Enabled = False
        txtServer.ReadOnly = True
    End Sub

    Protected Overrides Sub ClearFields()
        txtServer.Text = txtName.Text
    End Sub

    Protected Overrides Function ValidateInput() As Boolean
        If Not txtPort.ReadOnly Then
            If txtPort.Text.Length = 0 Then DnsApplication.Program.ShowError("Port number is required") : Return False
            Dim port As UInt16
            If Not UInt16.TryParse(txtPort.Text.Trim(), port) Then DnsApplication.Program.ShowError("Invalid port number") : Return False
            If ddProtocol.Text.Trim().Length = 0 Then DnsApplication.Program.ShowError("Protocol is required") : Return False
            ' The protocol must be one label, so spaces and dots are rejected.
            If ddProtocol.Text.Trim().Contains(" ") Or ddProtocol.Text.Trim().Contains(".") Then DnsApplication.Program.ShowError("Invalid protocol") : Return False
            If txtServer.Text.Trim().Length = 0 Then DnsApplication.Program.ShowError("Server host name is required") : Return False
        End If
        If txtUsage.Text.Trim().Length = 0 Then DnsApplication.Program.ShowError("Cert. usage is required") : Return False
        If txtSelector.Text.Trim().Length = 0 Then DnsApplication.Program.ShowError("Selector is required") : Return False
        If txtMatch.Text.Trim().Length = 0 Then DnsApplication.Program.ShowError("Matching type is required") : Return False

        Dim idx As Integer
        Dim bs As Byte() = Nothing
        Dim t As String = txtCert.Text.Trim()
        ' The hex text may be split into space-separated groups, and each group is parsed on its
        ' own; for example "ab cd ef" gives three chunks. Here the groups are only checked and the
        ' parsed bytes are discarded.
        While t.Length > 0
            idx = t.IndexOf(" ")
            If idx < 0 Then idx = t.Length
            If Not DnsUtilities.DnsHelpers.TryParseHex(t.Substring(0, idx), bs) Then DnsApplication.Program.ShowError("Invalid hexadecimal data in Certificate Association Data") : Return False
            t = t.Substring(idx).Trim()
        End While

        Return True
    End Function

    Protected Overrides Sub SaveToRecord(ByVal r As DnsRecord)
        Dim d As New RecordWriter
        ' CByte throws OverflowException for any value outside 0 to 255.
        d.Append(CByte(txtUsage.Value))
        d.Append(CByte(txtSelector.Value))
        d.Append(CByte(txtMatch.Value))
        Dim idx As Integer
        Dim bs As Byte() = Nothing
        Dim t As String = txtCert.Text.Trim()
        ' The same split as in ValidateInput is repeated, appending each group's bytes in order;
        ' text that fails that validation throws here instead.
        While t.Length > 0
            idx = t.IndexOf(" ")
            If idx < 0 Then idx = t.Length
            If Not DnsUtilities.DnsHelpers.TryParseHex(t.Substring(0, idx), bs) Then Throw New Exception("Bad hex")
            d.Append(bs)
            t = t.Substring(idx).Trim()
        End While
        CType(r, TlsaRecord).Data = d.ToBytes()
    End Sub

    Private Sub txtPort_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtPort.TextChanged
        ' The protocol is lowercased and trimmed, so port 443, protocol "TCP " and server
        ' "host.example" give "_443._tcp.host.example".
        txtName.Text = "_" & txtPort.Value & "._" & ddProtocol.Text.ToLower().Trim() & "." + txtServer.Text.Trim()
    End Sub

    Private Sub ddProtocol_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddProtocol.TextChanged
        txtName.Text = "_" & txtPort.Value & "._" & ddProtocol.Text.ToLower().Trim() & "." + txtServer.Text.Trim()
    End Sub

    Private Sub txtServer_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtServer.TextChanged
        txtName.Text = "_" & txtPort.Value & "._" & ddProtocol.Text.ToLower().Trim() & "." + txtServer.Text.Trim()
    End Sub
End Class
End Namespace
