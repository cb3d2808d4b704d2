<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDhcpOptions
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
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.tabsOptions = New System.Windows.Forms.TabControl()
        Me.tabGeneral = New System.Windows.Forms.TabPage()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.tabRoutes = New System.Windows.Forms.TabPage()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtGateway = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lstRoutes = New System.Windows.Forms.ListView()
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader5 = New System.Windows.Forms.ColumnHeader()
        Me.tabDNS = New System.Windows.Forms.TabPage()
        Me.btnDnsDown = New System.Windows.Forms.Button()
        Me.btnDnsUp = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chkDnsSelf = New System.Windows.Forms.CheckBox()
        Me.lstDNS = New System.Windows.Forms.ListBox()
        Me.tabTFTP = New System.Windows.Forms.TabPage()
        Me.lnkDownload = New System.Windows.Forms.LinkLabel()
        Me.txtBootFile = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtTFTP = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblGName = New System.Windows.Forms.Label()
        Me.txtGName = New System.Windows.Forms.TextBox()
        Me.txtLeaseTime = New WelviLix.SimpleDNS.ctlTTL()
        Me.btnsRoutes = New ctlAddEditRemove()
        Me.btnsDNS = New ctlAddEditRemove()
        Me.radPerNum = New System.Windows.Forms.RadioButton()
        Me.radPerInf = New System.Windows.Forms.RadioButton()
        Me.tabsOptions.SuspendLayout
        Me.tabGeneral.SuspendLayout
        Me.tabRoutes.SuspendLayout
        Me.tabDNS.SuspendLayout
        Me.tabTFTP.SuspendLayout
        Me.SuspendLayout
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(308, 294)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = true
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(389, 294)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = true
        '
        'tabsOptions
        '
        Me.tabsOptions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.tabsOptions.Controls.Add(Me.tabGeneral)
        Me.tabsOptions.Controls.Add(Me.tabRoutes)
        Me.tabsOptions.Controls.Add(Me.tabDNS)
        Me.tabsOptions.Controls.Add(Me.tabTFTP)
        Me.tabsOptions.Location = New System.Drawing.Point(12, 48)
        Me.tabsOptions.Name = "tabsOptions"
        Me.tabsOptions.SelectedIndex = 0
        Me.tabsOptions.Size = New System.Drawing.Size(452, 240)
        Me.tabsOptions.TabIndex = 2
        '
        'tabGeneral
        '
        Me.tabGeneral.Controls.Add(Me.radPerInf)
        Me.tabGeneral.Controls.Add(Me.radPerNum)
        Me.tabGeneral.Controls.Add(Me.txtLeaseTime)
        Me.tabGeneral.Controls.Add(Me.Label5)
        Me.tabGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tabGeneral.Name = "tabGeneral"
        Me.tabGeneral.Padding = New System.Windows.Forms.Padding(10)
        Me.tabGeneral.Size = New System.Drawing.Size(444, 214)
        Me.tabGeneral.TabIndex = 3
        Me.tabGeneral.Text = "Lease period"
        Me.tabGeneral.UseVisualStyleBackColor = true
        '
        'Label5
        '
        Me.Label5.AutoSize = true
        Me.Label5.Location = New System.Drawing.Point(13, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(71, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Lease period:"
        '
        'tabRoutes
        '
        Me.tabRoutes.Controls.Add(Me.Label3)
        Me.tabRoutes.Controls.Add(Me.txtGateway)
        Me.tabRoutes.Controls.Add(Me.Label4)
        Me.tabRoutes.Controls.Add(Me.btnsRoutes)
        Me.tabRoutes.Controls.Add(Me.lstRoutes)
        Me.tabRoutes.Location = New System.Drawing.Point(4, 22)
        Me.tabRoutes.Name = "tabRoutes"
        Me.tabRoutes.Padding = New System.Windows.Forms.Padding(10)
        Me.tabRoutes.Size = New System.Drawing.Size(444, 214)
        Me.tabRoutes.TabIndex = 2
        Me.tabRoutes.Text = "IP routing"
        Me.tabRoutes.UseVisualStyleBackColor = true
        '
        'Label3
        '
        Me.Label3.AutoSize = true
        Me.Label3.Location = New System.Drawing.Point(13, 44)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(69, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Static routes:"
        '
        'txtGateway
        '
        Me.txtGateway.Location = New System.Drawing.Point(159, 13)
        Me.txtGateway.Margin = New System.Windows.Forms.Padding(3, 3, 3, 10)
        Me.txtGateway.MaxLength = 15
        Me.txtGateway.Name = "txtGateway"
        Me.txtGateway.Size = New System.Drawing.Size(100, 20)
        Me.txtGateway.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.AutoSize = true
        Me.Label4.Location = New System.Drawing.Point(13, 16)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(140, 13)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Default gateway IP address:"
        '
        'lstRoutes
        '
        Me.lstRoutes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lstRoutes.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader5})
        Me.lstRoutes.FullRowSelect = true
        Me.lstRoutes.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lstRoutes.HideSelection = false
        Me.lstRoutes.Location = New System.Drawing.Point(13, 60)
        Me.lstRoutes.MultiSelect = false
        Me.lstRoutes.Name = "lstRoutes"
        Me.lstRoutes.Size = New System.Drawing.Size(347, 141)
        Me.lstRoutes.TabIndex = 3
        Me.lstRoutes.UseCompatibleStateImageBehavior = false
        Me.lstRoutes.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Destination"
        Me.ColumnHeader3.Width = 100
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Subnet Mask"
        Me.ColumnHeader4.Width = 120
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Router"
        Me.ColumnHeader5.Width = 100
        '
        'tabDNS
        '
        Me.tabDNS.Controls.Add(Me.btnDnsDown)
        Me.tabDNS.Controls.Add(Me.btnDnsUp)
        Me.tabDNS.Controls.Add(Me.Label2)
        Me.tabDNS.Controls.Add(Me.chkDnsSelf)
        Me.tabDNS.Controls.Add(Me.lstDNS)
        Me.tabDNS.Controls.Add(Me.btnsDNS)
        Me.tabDNS.Location = New System.Drawing.Point(4, 22)
        Me.tabDNS.Name = "tabDNS"
        Me.tabDNS.Padding = New System.Windows.Forms.Padding(10)
        Me.tabDNS.Size = New System.Drawing.Size(444, 214)
        Me.tabDNS.TabIndex = 1
        Me.tabDNS.Text = "DNS servers"
        Me.tabDNS.UseVisualStyleBackColor = true
        '
        'btnDnsDown
        '
        Me.btnDnsDown.Enabled = false
        Me.btnDnsDown.Location = New System.Drawing.Point(202, 177)
        Me.btnDnsDown.Name = "btnDnsDown"
        Me.btnDnsDown.Size = New System.Drawing.Size(65, 21)
        Me.btnDnsDown.TabIndex = 5
        Me.btnDnsDown.Text = "Down"
        Me.btnDnsDown.UseVisualStyleBackColor = true
        '
        'btnDnsUp
        '
        Me.btnDnsUp.Enabled = false
        Me.btnDnsUp.Location = New System.Drawing.Point(202, 150)
        Me.btnDnsUp.Name = "btnDnsUp"
        Me.btnDnsUp.Size = New System.Drawing.Size(65, 21)
        Me.btnDnsUp.TabIndex = 4
        Me.btnDnsUp.Text = "Up"
        Me.btnDnsUp.UseVisualStyleBackColor = true
        '
        'Label2
        '
        Me.Label2.AutoSize = true
        Me.Label2.Location = New System.Drawing.Point(13, 43)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(239, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "DNS server IP addresses (in order of preference):"
        '
        'chkDnsSelf
        '
        Me.chkDnsSelf.AutoSize = true
        Me.chkDnsSelf.Checked = true
        Me.chkDnsSelf.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDnsSelf.Location = New System.Drawing.Point(13, 13)
        Me.chkDnsSelf.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.chkDnsSelf.Name = "chkDnsSelf"
        Me.chkDnsSelf.Size = New System.Drawing.Size(351, 17)
        Me.chkDnsSelf.TabIndex = 0
        Me.chkDnsSelf.Text = "Assign this Simple DNS Plus server as the first (preferred) DNS server"
        Me.chkDnsSelf.UseVisualStyleBackColor = true
        '
        'lstDNS
        '
        Me.lstDNS.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.lstDNS.FormattingEnabled = true
        Me.lstDNS.IntegralHeight = false
        Me.lstDNS.Location = New System.Drawing.Point(13, 59)
        Me.lstDNS.Name = "lstDNS"
        Me.lstDNS.Size = New System.Drawing.Size(183, 142)
        Me.lstDNS.TabIndex = 2
        '
        'tabTFTP
        '
        Me.tabTFTP.Controls.Add(Me.lnkDownload)
        Me.tabTFTP.Controls.Add(Me.txtBootFile)
        Me.tabTFTP.Controls.Add(Me.Label7)
        Me.tabTFTP.Controls.Add(Me.Label6)
        Me.tabTFTP.Controls.Add(Me.txtTFTP)
        Me.tabTFTP.Controls.Add(Me.Label1)
        Me.tabTFTP.Location = New System.Drawing.Point(4, 22)
        Me.tabTFTP.Name = "tabTFTP"
        Me.tabTFTP.Padding = New System.Windows.Forms.Padding(10)
        Me.tabTFTP.Size = New System.Drawing.Size(444, 214)
        Me.tabTFTP.TabIndex = 4
        Me.tabTFTP.Text = "TFTP / Boot file"
        Me.tabTFTP.UseVisualStyleBackColor = true
        '
        'lnkDownload
        '
        Me.lnkDownload.AutoSize = true
        Me.lnkDownload.LinkArea = New System.Windows.Forms.LinkArea(65, 73)
        Me.lnkDownload.Location = New System.Drawing.Point(13, 191)
        Me.lnkDownload.Name = "lnkDownload"
        Me.lnkDownload.Size = New System.Drawing.Size(380, 17)
        Me.lnkDownload.TabIndex = 5
        Me.lnkDownload.TabStop = true
        Me.lnkDownload.Text = "Note: A TFTP Server plug-in for Simple DNS Plus is available for download"
        Me.lnkDownload.UseCompatibleTextRendering = true
        '
        'txtBootFile
        '
        Me.txtBootFile.Location = New System.Drawing.Point(96, 49)
        Me.txtBootFile.MaxLength = 127
        Me.txtBootFile.Name = "txtBootFile"
        Me.txtBootFile.Size = New System.Drawing.Size(335, 20)
        Me.txtBootFile.TabIndex = 4
        '
        'Label7
        '
        Me.Label7.AutoSize = true
        Me.Label7.Location = New System.Drawing.Point(13, 52)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(77, 13)
        Me.Label7.TabIndex = 3
        Me.Label7.Text = "Boot file name:"
        '
        'Label6
        '
        Me.Label6.AutoSize = true
        Me.Label6.Location = New System.Drawing.Point(247, 16)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(79, 13)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "(""Next-Server"")"
        '
        'txtTFTP
        '
        Me.txtTFTP.Location = New System.Drawing.Point(141, 13)
        Me.txtTFTP.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.txtTFTP.Name = "txtTFTP"
        Me.txtTFTP.Size = New System.Drawing.Size(100, 20)
        Me.txtTFTP.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = true
        Me.Label1.Location = New System.Drawing.Point(13, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(122, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "TFTP server IP address:"
        '
        'lblGName
        '
        Me.lblGName.AutoSize = true
        Me.lblGName.Location = New System.Drawing.Point(12, 15)
        Me.lblGName.Name = "lblGName"
        Me.lblGName.Size = New System.Drawing.Size(68, 13)
        Me.lblGName.TabIndex = 0
        Me.lblGName.Text = "Group name:"
        '
        'txtGName
        '
        Me.txtGName.Location = New System.Drawing.Point(86, 12)
        Me.txtGName.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.txtGName.Name = "txtGName"
        Me.txtGName.Size = New System.Drawing.Size(378, 20)
        Me.txtGName.TabIndex = 1
        '
        'txtLeaseTime
        '
        Me.txtLeaseTime.AutoSize = true
        Me.txtLeaseTime.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.txtLeaseTime.BackColor = System.Drawing.Color.Transparent
        Me.txtLeaseTime.Location = New System.Drawing.Point(110, 13)
        Me.txtLeaseTime.Margin = New System.Windows.Forms.Padding(3, 3, 3, 10)
        Me.txtLeaseTime.Name = "txtLeaseTime"
        Me.txtLeaseTime.ReadOnly = false
        Me.txtLeaseTime.Size = New System.Drawing.Size(156, 21)
        Me.txtLeaseTime.TabIndex = 2
        Me.txtLeaseTime.Value = 10800
        '
        'btnsRoutes
        '
        Me.btnsRoutes.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnsRoutes.AutoSize = true
        Me.btnsRoutes.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnsRoutes.EnableEditRemove = false
        Me.btnsRoutes.Location = New System.Drawing.Point(366, 60)
        Me.btnsRoutes.Name = "btnsRoutes"
        Me.btnsRoutes.Size = New System.Drawing.Size(65, 75)
        Me.btnsRoutes.TabIndex = 4
        '
        'btnsDNS
        '
        Me.btnsDNS.AutoSize = true
        Me.btnsDNS.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnsDNS.EnableEditRemove = false
        Me.btnsDNS.Location = New System.Drawing.Point(202, 59)
        Me.btnsDNS.Name = "btnsDNS"
        Me.btnsDNS.Size = New System.Drawing.Size(65, 75)
        Me.btnsDNS.TabIndex = 3
        '
        'radPerNum
        '
        Me.radPerNum.AutoSize = true
        Me.radPerNum.Checked = true
        Me.radPerNum.Location = New System.Drawing.Point(90, 16)
        Me.radPerNum.Name = "radPerNum"
        Me.radPerNum.Size = New System.Drawing.Size(14, 13)
        Me.radPerNum.TabIndex = 1
        Me.radPerNum.TabStop = true
        Me.radPerNum.UseVisualStyleBackColor = true
        '
        'radPerInf
        '
        Me.radPerInf.AutoSize = true
        Me.radPerInf.Location = New System.Drawing.Point(90, 39)
        Me.radPerInf.Name = "radPerInf"
        Me.radPerInf.Size = New System.Drawing.Size(232, 17)
        Me.radPerInf.TabIndex = 3
        Me.radPerInf.Text = "Infinite / never expires (NOT recommended)"
        Me.radPerInf.UseVisualStyleBackColor = true
        '
        'frmDhcpOptions
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(476, 329)
        Me.Controls.Add(Me.txtGName)
        Me.Controls.Add(Me.lblGName)
        Me.Controls.Add(Me.tabsOptions)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "frmDhcpOptions"
        Me.ShowInTaskbar = false
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "DHCP Options"
        Me.tabsOptions.ResumeLayout(false)
        Me.tabGeneral.ResumeLayout(false)
        Me.tabGeneral.PerformLayout
        Me.tabRoutes.ResumeLayout(false)
        Me.tabRoutes.PerformLayout
        Me.tabDNS.ResumeLayout(false)
        Me.tabDNS.PerformLayout
        Me.tabTFTP.ResumeLayout(false)
        Me.tabTFTP.PerformLayout
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents tabsOptions As TabControl
    Friend WithEvents tabDNS As TabPage
    Friend WithEvents tabRoutes As TabPage
    Friend WithEvents lstDNS As ListBox
    Friend WithEvents btnsDNS As ctlAddEditRemove
    Friend WithEvents btnsRoutes As ctlAddEditRemove
    Friend WithEvents lstRoutes As ListView
    Friend WithEvents ColumnHeader3 As ColumnHeader
    Friend WithEvents ColumnHeader4 As ColumnHeader
    Friend WithEvents ColumnHeader5 As ColumnHeader
    Friend WithEvents chkDnsSelf As CheckBox
    Friend WithEvents Label2 As Label
    Friend WithEvents btnDnsDown As Button
    Friend WithEvents btnDnsUp As Button
    Friend WithEvents tabGeneral As TabPage
    Friend WithEvents txtLeaseTime As WelviLix.SimpleDNS.ctlTTL
    Friend WithEvents Label5 As Label
    Friend WithEvents txtGateway As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents tabTFTP As TabPage
    Friend WithEvents Label3 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents txtTFTP As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents txtBootFile As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents lblGName As Label
    Friend WithEvents txtGName As TextBox
    Friend WithEvents lnkDownload As LinkLabel
    Friend WithEvents radPerInf As RadioButton
    Friend WithEvents radPerNum As RadioButton
End Class
