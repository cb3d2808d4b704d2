<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ListenEndpointForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.grpDNS = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.txtRecMatch = New WelviLix.SimpleDNS.TextBoxDomain()
        Me.lblContains = New System.Windows.Forms.Label()
        Me.cmbLabelType = New System.Windows.Forms.ComboBox()
        Me.lblMatchQ = New System.Windows.Forms.Label()
        Me.cmbQClass = New System.Windows.Forms.ComboBox()
        Me.lblQClass = New System.Windows.Forms.Label()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.cmbDestPort = New System.Windows.Forms.ComboBox()
        Me.txtDestPort = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbAllowTCP = New System.Windows.Forms.CheckBox()
        Me.cbAllowUDP = New System.Windows.Forms.CheckBox()
        Me.lblDestIP = New System.Windows.Forms.Label()
        Me.txtSrcPort = New System.Windows.Forms.TextBox()
        Me.lblSrcPort = New System.Windows.Forms.Label()
        Me.cmbSrcIP = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnViewHex = New System.Windows.Forms.Button()
        Me.grpDNS.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(500, 476)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(419, 476)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        '
        'grpDNS
        '
        Me.grpDNS.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grpDNS.Controls.Add(Me.TableLayoutPanel1)
        Me.grpDNS.Location = New System.Drawing.Point(12, 12)
        Me.grpDNS.Name = "grpDNS"
        Me.grpDNS.Size = New System.Drawing.Size(563, 458)
        Me.grpDNS.TabIndex = 0
        Me.grpDNS.TabStop = False
        Me.grpDNS.Text = "DNS"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.txtRecMatch, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.lblContains, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmbLabelType, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblMatchQ, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.cmbQClass, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lblQClass, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.FlowLayoutPanel1, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.cbAllowTCP, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.cbAllowUDP, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.lblDestIP, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.txtSrcPort, 1, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.lblSrcPort, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.cmbSrcIP, 1, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 0, 7)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(6, 24)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 8
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(551, 428)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'txtRecMatch
        '
        Me.txtRecMatch.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.txtRecMatch.Dock = System.Windows.Forms.DockStyle.Top
        Me.txtRecMatch.Location = New System.Drawing.Point(123, 111)
        Me.txtRecMatch.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.txtRecMatch.MaxLength = 255
        Me.txtRecMatch.Name = "txtRecMatch"
        Me.txtRecMatch.Size = New System.Drawing.Size(425, 20)
        Me.txtRecMatch.TabIndex = 8
        '
        'lblContains
        '
        Me.lblContains.AutoSize = True
        Me.lblContains.Location = New System.Drawing.Point(3, 5)
        Me.lblContains.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.lblContains.Name = "lblContains"
        Me.lblContains.Size = New System.Drawing.Size(49, 13)
        Me.lblContains.TabIndex = 0
        Me.lblContains.Text = "contains"
        '
        'cmbLabelType
        '
        Me.cmbLabelType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLabelType.FormattingEnabled = True
        Me.cmbLabelType.Items.AddRange(New Object() {"any", "A/AAAA records", "other records"})
        Me.cmbLabelType.Location = New System.Drawing.Point(123, 3)
        Me.cmbLabelType.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.cmbLabelType.Name = "cmbLabelType"
        Me.cmbLabelType.Size = New System.Drawing.Size(161, 21)
        Me.cmbLabelType.TabIndex = 1
        '
        'lblMatchQ
        '
        Me.lblMatchQ.AutoSize = True
        Me.lblMatchQ.Location = New System.Drawing.Point(3, 42)
        Me.lblMatchQ.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.lblMatchQ.Name = "lblMatchQ"
        Me.lblMatchQ.Size = New System.Drawing.Size(89, 13)
        Me.lblMatchQ.TabIndex = 2
        Me.lblMatchQ.Text = "Question type:"
        '
        'cmbQClass
        '
        Me.cmbQClass.Dock = System.Windows.Forms.DockStyle.Top
        Me.cmbQClass.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbQClass.FormattingEnabled = True
        Me.cmbQClass.Location = New System.Drawing.Point(123, 40)
        Me.cmbQClass.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.cmbQClass.Name = "cmbQClass"
        Me.cmbQClass.Size = New System.Drawing.Size(425, 21)
        Me.cmbQClass.TabIndex = 3
        '
        'lblQClass
        '
        Me.lblQClass.AutoSize = True
        Me.lblQClass.Location = New System.Drawing.Point(3, 79)
        Me.lblQClass.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.lblQClass.Name = "lblQClass"
        Me.lblQClass.Size = New System.Drawing.Size(67, 13)
        Me.lblQClass.TabIndex = 4
        Me.lblQClass.Text = "Question to:"
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.cmbDestPort)
        Me.FlowLayoutPanel1.Controls.Add(Me.txtDestPort)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(120, 74)
        Me.FlowLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(431, 34)
        Me.FlowLayoutPanel1.TabIndex = 5
        '
        'cmbDestPort
        '
        Me.cmbDestPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDestPort.FormattingEnabled = True
        Me.cmbDestPort.Items.AddRange(New Object() {"default port(s)", "specific:"})
        Me.cmbDestPort.Location = New System.Drawing.Point(3, 3)
        Me.cmbDestPort.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.cmbDestPort.Name = "cmbDestPort"
        Me.cmbDestPort.Size = New System.Drawing.Size(67, 21)
        Me.cmbDestPort.TabIndex = 5
        '
        'txtDestPort
        '
        Me.txtDestPort.Enabled = False
        Me.txtDestPort.Location = New System.Drawing.Point(76, 3)
        Me.txtDestPort.MaxLength = 5
        Me.txtDestPort.Name = "txtDestPort"
        Me.txtDestPort.Size = New System.Drawing.Size(50, 20)
        Me.txtDestPort.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 113)
        Me.Label1.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(61, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "to domain:"
        '
        'cbAllowTCP
        '
        Me.cbAllowTCP.AutoSize = True
        Me.cbAllowTCP.Checked = True
        Me.cbAllowTCP.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbAllowTCP.Location = New System.Drawing.Point(123, 180)
        Me.cbAllowTCP.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.cbAllowTCP.Name = "cbAllowTCP"
        Me.cbAllowTCP.Size = New System.Drawing.Size(15, 14)
        Me.cbAllowTCP.TabIndex = 12
        Me.cbAllowTCP.UseVisualStyleBackColor = True
        '
        'cbAllowUDP
        '
        Me.cbAllowUDP.AutoSize = True
        Me.cbAllowUDP.Location = New System.Drawing.Point(123, 147)
        Me.cbAllowUDP.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.cbAllowUDP.Name = "cbAllowUDP"
        Me.cbAllowUDP.Size = New System.Drawing.Size(239, 17)
        Me.cbAllowUDP.TabIndex = 10
        Me.cbAllowUDP.Text = "any other records/requests, but only if:  over:  UDP"
        Me.cbAllowUDP.UseVisualStyleBackColor = True
        '
        'lblDestIP
        '
        Me.lblDestIP.AutoSize = True
        Me.lblDestIP.Location = New System.Drawing.Point(3, 180)
        Me.lblDestIP.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lblDestIP.Name = "lblDestIP"
        Me.lblDestIP.Size = New System.Drawing.Size(77, 13)
        Me.lblDestIP.TabIndex = 11
        Me.lblDestIP.Text = "Dest. address:"
        '
        'txtSrcPort
        '
        Me.txtSrcPort.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtSrcPort.Location = New System.Drawing.Point(123, 210)
        Me.txtSrcPort.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.txtSrcPort.Name = "txtSrcPort"
        Me.txtSrcPort.ReadOnly = True
        Me.txtSrcPort.Size = New System.Drawing.Size(425, 13)
        Me.txtSrcPort.TabIndex = 14
        Me.txtSrcPort.Text = "(the port the client listens on isn't looked at)"
        '
        'lblSrcPort
        '
        Me.lblSrcPort.AutoSize = True
        Me.lblSrcPort.Location = New System.Drawing.Point(3, 147)
        Me.lblSrcPort.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lblSrcPort.Name = "lblSrcPort"
        Me.lblSrcPort.Size = New System.Drawing.Size(109, 13)
        Me.lblSrcPort.TabIndex = 9
        Me.lblSrcPort.Text = "Source IP address:"
        '
        'cmbSrcIP
        '
        Me.cmbSrcIP.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSrcIP.FormattingEnabled = True
        Me.cmbSrcIP.Location = New System.Drawing.Point(123, 239)
        Me.cmbSrcIP.Name = "cmbSrcIP"
        Me.cmbSrcIP.Size = New System.Drawing.Size(425, 21)
        Me.cmbSrcIP.TabIndex = 16
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 212)
        Me.Label2.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(63, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Using port:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 241)
        Me.Label3.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(104, 13)
        Me.Label3.TabIndex = 15
        Me.Label3.Text = "Source address list:"
        '
        'btnViewHex
        '
        Me.btnViewHex.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnViewHex.Location = New System.Drawing.Point(12, 476)
        Me.btnViewHex.Name = "btnViewHex"
        Me.btnViewHex.Size = New System.Drawing.Size(129, 23)
        Me.btnViewHex.TabIndex = 1
        Me.btnViewHex.Text = "View full match (HEX)"
        Me.btnViewHex.UseVisualStyleBackColor = True
        '
        'ListenEndpointForm
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(587, 511)
        Me.Controls.Add(Me.btnViewHex)
        Me.Controls.Add(Me.grpDNS)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LabelMatchUI"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "DNS"
        Me.grpDNS.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents grpDNS As System.Windows.Forms.GroupBox
    Friend WithEvents cmbLabelType As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents txtRecMatch As WelviLix.SimpleDNS.TextBoxDomain
    Friend WithEvents lblContains As System.Windows.Forms.Label
    Friend WithEvents lblMatchQ As System.Windows.Forms.Label
    Friend WithEvents cmbQClass As System.Windows.Forms.ComboBox
    Friend WithEvents lblQClass As System.Windows.Forms.Label
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents cmbDestPort As System.Windows.Forms.ComboBox
    Friend WithEvents txtDestPort As System.Windows.Forms.TextBox
    Friend WithEvents lblSrcPort As System.Windows.Forms.Label
    Friend WithEvents cbAllowTCP As System.Windows.Forms.CheckBox
    Friend WithEvents cbAllowUDP As System.Windows.Forms.CheckBox
    Friend WithEvents lblDestIP As System.Windows.Forms.Label
    Friend WithEvents txtSrcPort As System.Windows.Forms.TextBox
    Friend WithEvents cmbSrcIP As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnViewHex As System.Windows.Forms.Button
End Class
