<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PluginEditDialog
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
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.txtName = New System.Windows.Forms.TextBox
        Me.TabControlOptions = New System.Windows.Forms.TabControl
        Me.tabpageMain = New System.Windows.Forms.TabPage
        Me.panelUI = New System.Windows.Forms.Panel
        Me.tabpageIPFilter = New System.Windows.Forms.TabPage
        Me.cbActiveOnType = New System.Windows.Forms.ComboBox
        Me.lblActiveWhen = New System.Windows.Forms.Label
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.lblMoreInfo = New System.Windows.Forms.LinkLabel
        Me.lblName = New System.Windows.Forms.Label
        Me.tabPageDomainFilter = New System.Windows.Forms.TabPage
        Me.cbDefComboNotMatch = New System.Windows.Forms.CheckBox
        Me.cbDefComboMatch = New System.Windows.Forms.CheckBox
        Me.domainfilterDefault = New RecordTreeEditor
        Me.TabControlOptions.SuspendLayout()
        Me.tabpageMain.SuspendLayout()
        Me.tabpageIPFilter.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.tabPageDomainFilter.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(203, 297)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(3, 8, 3, 0)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(284, 297)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(3, 8, 1, 0)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'txtName
        '
        Me.txtName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtName.Location = New System.Drawing.Point(15, 31)
        Me.txtName.Margin = New System.Windows.Forms.Padding(0)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(367, 20)
        Me.txtName.TabIndex = 0
        '
        'TabControlOptions
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.TabControlOptions, 3)
        Me.TabControlOptions.Controls.Add(Me.tabpageMain)
        Me.TabControlOptions.Controls.Add(Me.tabpageIPFilter)
        Me.TabControlOptions.Controls.Add(Me.tabPageDomainFilter)
        Me.TabControlOptions.Location = New System.Drawing.Point(0, 0)
        Me.TabControlOptions.Margin = New System.Windows.Forms.Padding(0)
        Me.TabControlOptions.Name = "TabControlOptions"
        Me.TabControlOptions.SelectedIndex = 0
        Me.TabControlOptions.Size = New System.Drawing.Size(360, 289)
        Me.TabControlOptions.TabIndex = 0
        '
        'tabpageMain
        '
        Me.tabpageMain.Controls.Add(Me.panelUI)
        Me.tabpageMain.Location = New System.Drawing.Point(4, 22)
        Me.tabpageMain.Name = "tabpageMain"
        Me.tabpageMain.Padding = New System.Windows.Forms.Padding(15)
        Me.tabpageMain.Size = New System.Drawing.Size(352, 263)
        Me.tabpageMain.TabIndex = 1
        Me.tabpageMain.Text = "Output"
        Me.tabpageMain.UseVisualStyleBackColor = True
        '
        'panelUI
        '
        Me.panelUI.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelUI.BackColor = System.Drawing.Color.Yellow
        Me.panelUI.Location = New System.Drawing.Point(18, 18)
        Me.panelUI.Name = "panelUI"
        Me.panelUI.Size = New System.Drawing.Size(316, 227)
        Me.panelUI.TabIndex = 0
        '
        'tabpageIPFilter
        '
        Me.tabpageIPFilter.Controls.Add(Me.cbActiveOnType)
        Me.tabpageIPFilter.Controls.Add(Me.lblActiveWhen)
        Me.tabpageIPFilter.Controls.Add(Me.domainfilterDefault)
        Me.tabpageIPFilter.Location = New System.Drawing.Point(4, 22)
        Me.tabpageIPFilter.Name = "tabpageIPFilter"
        Me.tabpageIPFilter.Padding = New System.Windows.Forms.Padding(15)
        Me.tabpageIPFilter.Size = New System.Drawing.Size(352, 263)
        Me.tabpageIPFilter.TabIndex = 2
        Me.tabpageIPFilter.Text = "IP Address Filter"
        Me.tabpageIPFilter.UseVisualStyleBackColor = True
        '
        'cbActiveOnType
        '
        Me.cbActiveOnType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbActiveOnType.FormattingEnabled = True
        Me.cbActiveOnType.Items.AddRange(New Object() {"Always", "If remote IP is NOT on the list", "If remote IP is in the list"})
        Me.cbActiveOnType.Location = New System.Drawing.Point(141, 18)
        Me.cbActiveOnType.Name = "cbActiveOnType"
        Me.cbActiveOnType.Size = New System.Drawing.Size(98, 21)
        Me.cbActiveOnType.TabIndex = 7
        '
        'lblActiveWhen
        '
        Me.lblActiveWhen.AutoSize = True
        Me.lblActiveWhen.Location = New System.Drawing.Point(18, 21)
        Me.lblActiveWhen.Name = "lblActiveWhen"
        Me.lblActiveWhen.Size = New System.Drawing.Size(117, 13)
        Me.lblActiveWhen.TabIndex = 3
        Me.lblActiveWhen.Text = "Plug-in is active when:"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowOnly
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.Controls.Add(Me.TabControlOptions, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnOK, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.btnCancel, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lblMoreInfo, 0, 1)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(15, 63)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(360, 320)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'lblMoreInfo
        '
        Me.lblMoreInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblMoreInfo.AutoSize = True
        Me.lblMoreInfo.Location = New System.Drawing.Point(3, 307)
        Me.lblMoreInfo.Name = "lblMoreInfo"
        Me.lblMoreInfo.Size = New System.Drawing.Size(177, 13)
        Me.lblMoreInfo.TabIndex = 1
        Me.lblMoreInfo.TabStop = True
        Me.lblMoreInfo.Text = "Click here for more information"
        Me.lblMoreInfo.Visible = False
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Location = New System.Drawing.Point(15, 15)
        Me.lblName.Margin = New System.Windows.Forms.Padding(0, 0, 0, 3)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(147, 13)
        Me.lblName.TabIndex = 1
        Me.lblName.Text = "Name (for your reference):"
        '
        'tabPageDomainFilter
        '
        Me.tabPageDomainFilter.Controls.Add(Me.cbDefComboNotMatch)
        Me.tabPageDomainFilter.Controls.Add(Me.cbDefComboMatch)
        Me.tabPageDomainFilter.Location = New System.Drawing.Point(4, 22)
        Me.tabPageDomainFilter.Name = "tabPageDomainFilter"
        Me.tabPageDomainFilter.Padding = New System.Windows.Forms.Padding(15)
        Me.tabPageDomainFilter.Size = New System.Drawing.Size(352, 263)
        Me.tabPageDomainFilter.TabIndex = 3
        Me.tabPageDomainFilter.Text = "Domain Name Filter"
        Me.tabPageDomainFilter.UseVisualStyleBackColor = True
        '
        'cbDefComboNotMatch
        '
        Me.cbDefComboNotMatch.AutoSize = True
        Me.cbDefComboNotMatch.Location = New System.Drawing.Point(18, 41)
        Me.cbDefComboNotMatch.Name = "cbDefComboNotMatch"
        Me.cbDefComboNotMatch.Size = New System.Drawing.Size(304, 17)
        Me.cbDefComboNotMatch.TabIndex = 1
        Me.cbDefComboNotMatch.Text = "If domain name DOES NOT match, then the plug-in is NOT active"
        Me.cbDefComboNotMatch.UseVisualStyleBackColor = True
        '
        'cbDefComboMatch
        '
        Me.cbDefComboMatch.AutoSize = True
        Me.cbDefComboMatch.Location = New System.Drawing.Point(18, 18)
        Me.cbDefComboMatch.Name = "cbDefComboMatch"
        Me.cbDefComboMatch.Size = New System.Drawing.Size(307, 17)
        Me.cbDefComboMatch.TabIndex = 0
        Me.cbDefComboMatch.Text = "If domain name matches, then the plug-in IS active"
        Me.cbDefComboMatch.UseVisualStyleBackColor = True
        '
        'domainfilterDefault
        '
        Me.domainfilterDefault.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.domainfilterDefault.Enabled = False
        Me.domainfilterDefault.Location = New System.Drawing.Point(18, 52)
        Me.domainfilterDefault.Margin = New System.Windows.Forms.Padding(3, 10, 3, 3)
        Me.domainfilterDefault.Name = "domainfilterDefault"
        Me.domainfilterDefault.Size = New System.Drawing.Size(316, 193)
        Me.domainfilterDefault.TabIndex = 2
        '
        'PluginEditDialog
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(397, 446)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FEditPluginFeature"
        Me.Padding = New System.Windows.Forms.Padding(15)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Edit Output"
        Me.TabControlOptions.ResumeLayout(False)
        Me.tabpageMain.ResumeLayout(False)
        Me.tabpageIPFilter.ResumeLayout(False)
        Me.tabpageIPFilter.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.tabPageDomainFilter.ResumeLayout(False)
        Me.tabPageDomainFilter.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents TabControlOptions As System.Windows.Forms.TabControl
    Friend WithEvents tabpageMain As System.Windows.Forms.TabPage
    Friend WithEvents tabpageIPFilter As System.Windows.Forms.TabPage
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblMoreInfo As System.Windows.Forms.LinkLabel
    Friend WithEvents panelUI As System.Windows.Forms.Panel
    Friend WithEvents domainfilterDefault As RecordTreeEditor
    Friend WithEvents lblActiveWhen As System.Windows.Forms.Label
    Friend WithEvents cbActiveOnType As System.Windows.Forms.ComboBox
    Friend WithEvents tabPageDomainFilter As System.Windows.Forms.TabPage
    Friend WithEvents cbDefComboNotMatch As System.Windows.Forms.CheckBox
    Friend WithEvents cbDefComboMatch As System.Windows.Forms.CheckBox
    Friend WithEvents lblName As System.Windows.Forms.Label
End Class
