Namespace DnsTlsaEditor
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TlsaRecordDialog
    Inherits RecordEditorBase

    'required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <Global.System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <Global.System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtPort = New WelviLix.SimpleDNS.TextBoxInt()
        Me.ddProtocol = New System.Windows.Forms.ComboBox()
        Me.txtServer = New WelviLix.SimpleDNS.TextBoxDomain()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtUsage = New WelviLix.SimpleDNS.TextBoxInt()
        Me.txtSelector = New WelviLix.SimpleDNS.TextBoxInt()
        Me.txtMatch = New WelviLix.SimpleDNS.TextBoxInt()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtCert = New System.Windows.Forms.TextBox()
        Me.pnlAltName = New System.Windows.Forms.Panel()
        Me.pnlData = New System.Windows.Forms.Panel()
        Me.GroupBox1.SuspendLayout()
        Me.pnlAltName.SuspendLayout()
        Me.pnlData.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.pnlData)
        Me.GroupBox1.Controls.Add(Me.pnlAltName)
        Me.GroupBox1.Size = New System.Drawing.Size(385, 300)
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(1, 0)
        Me.Label1.Margin = New System.Windows.Forms.Padding(3, 10, 3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(67, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Port number:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(108, 0)
        Me.Label2.Margin = New System.Windows.Forms.Padding(3, 10, 3, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(49, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Protocol:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(1, 49)
        Me.Label3.Margin = New System.Windows.Forms.Padding(3, 10, 3, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(93, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Server host name:"
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(0, 16)
        Me.txtPort.MaxLength = 11
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(67, 20)
        Me.txtPort.TabIndex = 3
        '
        'ddProtocol
        '
        Me.ddProtocol.FormattingEnabled = True
        Me.ddProtocol.Items.AddRange(New Object() {"tcp", "udp", "sctp"})
        Me.ddProtocol.Location = New System.Drawing.Point(111, 16)
        Me.ddProtocol.Name = "ddProtocol"
        Me.ddProtocol.Size = New System.Drawing.Size(63, 21)
        Me.ddProtocol.TabIndex = 4
        '
        'txtServer
        '
        Me.txtServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtServer.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.txtServer.Location = New System.Drawing.Point(0, 65)
        Me.txtServer.MaxLength = 255
        Me.txtServer.Name = "txtServer"
        Me.txtServer.Size = New System.Drawing.Size(360, 20)
        Me.txtServer.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(0, 0)
        Me.Label4.Margin = New System.Windows.Forms.Padding(3, 10, 3, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(64, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Cert. usage:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(107, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(49, 13)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "Selector:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(205, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(77, 13)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "Matching type:"
        '
        'txtUsage
        '
        Me.txtUsage.Location = New System.Drawing.Point(0, 16)
        Me.txtUsage.Maximum = 255
        Me.txtUsage.MaxLength = 11
        Me.txtUsage.Name = "txtUsage"
        Me.txtUsage.Size = New System.Drawing.Size(50, 20)
        Me.txtUsage.TabIndex = 9
        '
        'txtSelector
        '
        Me.txtSelector.Location = New System.Drawing.Point(110, 16)
        Me.txtSelector.Maximum = 255
        Me.txtSelector.MaxLength = 11
        Me.txtSelector.Name = "txtSelector"
        Me.txtSelector.Size = New System.Drawing.Size(50, 20)
        Me.txtSelector.TabIndex = 10
        '
        'txtMatch
        '
        Me.txtMatch.Location = New System.Drawing.Point(208, 16)
        Me.txtMatch.Maximum = 255
        Me.txtMatch.MaxLength = 11
        Me.txtMatch.Name = "txtMatch"
        Me.txtMatch.Size = New System.Drawing.Size(50, 20)
        Me.txtMatch.TabIndex = 11
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(0, 49)
        Me.Label7.Margin = New System.Windows.Forms.Padding(3, 10, 3, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(205, 13)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "Certificate association data (hexadecimal):"
        '
        'txtCert
        '
        Me.txtCert.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCert.Location = New System.Drawing.Point(1, 65)
        Me.txtCert.Multiline = True
        Me.txtCert.Name = "txtCert"
        Me.txtCert.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtCert.Size = New System.Drawing.Size(359, 123)
        Me.txtCert.TabIndex = 13
        '
        'pnlAltName
        '
        Me.pnlAltName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlAltName.Controls.Add(Me.Label1)
        Me.pnlAltName.Controls.Add(Me.Label2)
        Me.pnlAltName.Controls.Add(Me.Label3)
        Me.pnlAltName.Controls.Add(Me.txtPort)
        Me.pnlAltName.Controls.Add(Me.ddProtocol)
        Me.pnlAltName.Controls.Add(Me.txtServer)
        Me.pnlAltName.Location = New System.Drawing.Point(12, 8)
        Me.pnlAltName.Name = "pnlAltName"
        Me.pnlAltName.Size = New System.Drawing.Size(360, 90)
        Me.pnlAltName.TabIndex = 14
        '
        'pnlData
        '
        Me.pnlData.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlData.Controls.Add(Me.Label4)
        Me.pnlData.Controls.Add(Me.Label5)
        Me.pnlData.Controls.Add(Me.txtCert)
        Me.pnlData.Controls.Add(Me.Label6)
        Me.pnlData.Controls.Add(Me.Label7)
        Me.pnlData.Controls.Add(Me.txtUsage)
        Me.pnlData.Controls.Add(Me.txtMatch)
        Me.pnlData.Controls.Add(Me.txtSelector)
        Me.pnlData.Location = New System.Drawing.Point(12, 103)
        Me.pnlData.Name = "pnlData"
        Me.pnlData.Size = New System.Drawing.Size(360, 191)
        Me.pnlData.TabIndex = 15
        '
        'TlsaRecordDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(419, 525)
        Me.Name = "DnsTlsaEditor.TlsaRecordDialog"
        Me.GroupBox1.ResumeLayout(False)
        Me.pnlAltName.ResumeLayout(False)
        Me.pnlAltName.PerformLayout()
        Me.pnlData.ResumeLayout(False)
        Me.pnlData.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As Label
    Friend WithEvents txtPort As WelviLix.SimpleDNS.TextBoxInt
    Friend WithEvents Label3 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents txtCert As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents txtMatch As WelviLix.SimpleDNS.TextBoxInt
    Friend WithEvents txtSelector As WelviLix.SimpleDNS.TextBoxInt
    Friend WithEvents txtUsage As WelviLix.SimpleDNS.TextBoxInt
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents txtServer As WelviLix.SimpleDNS.TextBoxDomain
    Friend WithEvents ddProtocol As ComboBox
    Friend WithEvents pnlData As Panel
    Friend WithEvents pnlAltName As Panel
End Class
End Namespace
