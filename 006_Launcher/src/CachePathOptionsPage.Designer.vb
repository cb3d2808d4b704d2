<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CachePathOptionsPage
    Inherits OptionsPanelBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblVarNote = New System.Windows.Forms.Label()
        Me.lblConfigNote = New System.Windows.Forms.Label()
        Me.cbVariablesCurrent = New System.Windows.Forms.CheckBox()
        Me.pnVariables = New System.Windows.Forms.Panel()
        Me.lblCurVarNote = New System.Windows.Forms.Label()
        Me.chInheritVariables = New System.Windows.Forms.CheckBox()
        Me.lblVariablesUsing = New System.Windows.Forms.Label()
        Me.pnConfig = New System.Windows.Forms.Panel()
        Me.rbConfigPortable = New System.Windows.Forms.RadioButton()
        Me.rbConfigUserProfile = New System.Windows.Forms.RadioButton()
        Me.rbConfigInstall = New System.Windows.Forms.RadioButton()
        Me.lblUsingValue = New System.Windows.Forms.Label()
        Me.pnAppData = New System.Windows.Forms.Panel()
        Me.rbAppDataPortable = New System.Windows.Forms.RadioButton()
        Me.rbAppDataUserProfile = New System.Windows.Forms.RadioButton()
        Me.rbAppDataInstall = New System.Windows.Forms.RadioButton()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.txtConfig = New System.Windows.Forms.TextBox()
        Me.lblScan = New System.Windows.Forms.Label()
        Me.lblScanDesc = New System.Windows.Forms.Label()
        Me.lblConfig = New System.Windows.Forms.Label()
        Me.cb3rdpartyapps = New System.Windows.Forms.CheckBox()
        Me.cbAppData = New System.Windows.Forms.CheckBox()
        Me.ttVariables = New System.Windows.Forms.ToolTip(Me.components)
        Me.fbd = New System.Windows.Forms.FolderBrowserDialog()
        Me.pnVariables.SuspendLayout()
        Me.pnConfig.SuspendLayout()
        Me.pnAppData.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblVarNote
        '
        Me.lblVarNote.AutoSize = True
        Me.lblVarNote.Enabled = False
        Me.lblVarNote.Location = New System.Drawing.Point(106, 227)
        Me.lblVarNote.Name = StringTable.kn(-1842924614)
        Me.lblVarNote.Size = New System.Drawing.Size(193, 13)
        Me.lblVarNote.TabIndex = 10
        Me.lblVarNote.Text = StringTable.kn(-1842924627)
        '
        'lblConfigNote
        '
        Me.lblConfigNote.AutoSize = True
        Me.lblConfigNote.Enabled = False
        Me.lblConfigNote.Location = New System.Drawing.Point(27, 227)
        Me.lblConfigNote.Margin = New System.Windows.Forms.Padding(3, 0, 3, 20)
        Me.lblConfigNote.Name = StringTable.kn(-1842924666)
        Me.lblConfigNote.Size = New System.Drawing.Size(73, 13)
        Me.lblConfigNote.TabIndex = 9
        Me.lblConfigNote.Text = StringTable.kn(-1842924551)
        '
        'cbVariablesCurrent
        '
        Me.cbVariablesCurrent.AutoSize = True
        Me.cbVariablesCurrent.Location = New System.Drawing.Point(0, 207)
        Me.cbVariablesCurrent.Name = StringTable.kn(-1842924574)
        Me.cbVariablesCurrent.Size = New System.Drawing.Size(300, 17)
        Me.cbVariablesCurrent.TabIndex = 8
        Me.cbVariablesCurrent.Text = StringTable.kn(-1842924588)
        Me.cbVariablesCurrent.UseVisualStyleBackColor = True
        '
        'pnVariables
        '
        Me.pnVariables.AutoSize = True
        Me.pnVariables.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnVariables.Controls.Add(Me.lblCurVarNote)
        Me.pnVariables.Controls.Add(Me.chInheritVariables)
        Me.pnVariables.Controls.Add(Me.lblVariablesUsing)
        Me.pnVariables.Controls.Add(Me.pnConfig)
        Me.pnVariables.Controls.Add(Me.lblUsingValue)
        Me.pnVariables.Controls.Add(Me.pnAppData)
        Me.pnVariables.Enabled = False
        Me.pnVariables.Location = New System.Drawing.Point(30, 23)
        Me.pnVariables.Margin = New System.Windows.Forms.Padding(3, 3, 3, 10)
        Me.pnVariables.Name = StringTable.kn(-1842924780)
        Me.pnVariables.Size = New System.Drawing.Size(239, 115)
        Me.pnVariables.TabIndex = 1
        '
        'lblCurVarNote
        '
        Me.lblCurVarNote.AutoSize = True
        Me.lblCurVarNote.Location = New System.Drawing.Point(-3, 1)
        Me.lblCurVarNote.Name = StringTable.kn(-1842937199)
        Me.lblCurVarNote.Size = New System.Drawing.Size(93, 13)
        Me.lblCurVarNote.TabIndex = 0
        Me.lblCurVarNote.Text = StringTable.kn(-1842924794)
        '
        'chInheritVariables
        '
        Me.chInheritVariables.AutoSize = True
        Me.chInheritVariables.Location = New System.Drawing.Point(130, 0)
        Me.chInheritVariables.Name = StringTable.kn(-1842924692)
        Me.chInheritVariables.Size = New System.Drawing.Size(106, 17)
        Me.chInheritVariables.TabIndex = 2
        Me.chInheritVariables.Text = StringTable.kn(-1842924707)
        Me.chInheritVariables.UseVisualStyleBackColor = True
        '
        'lblVariablesUsing
        '
        Me.lblVariablesUsing.AutoSize = True
        Me.lblVariablesUsing.Location = New System.Drawing.Point(-3, 92)
        Me.lblVariablesUsing.Margin = New System.Windows.Forms.Padding(3, 0, 3, 10)
        Me.lblVariablesUsing.Name = StringTable.kn(-1842929700)
        Me.lblVariablesUsing.Size = New System.Drawing.Size(73, 13)
        Me.lblVariablesUsing.TabIndex = 4
        Me.lblVariablesUsing.Text = StringTable.kn(-1842924551)
        '
        'pnConfig
        '
        Me.pnConfig.AutoSize = True
        Me.pnConfig.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnConfig.Controls.Add(Me.rbConfigPortable)
        Me.pnConfig.Controls.Add(Me.rbConfigUserProfile)
        Me.pnConfig.Controls.Add(Me.rbConfigInstall)
        Me.pnConfig.Enabled = False
        Me.pnConfig.Location = New System.Drawing.Point(151, 17)
        Me.pnConfig.Name = StringTable.kn(-1842924734)
        Me.pnConfig.Size = New System.Drawing.Size(65, 66)
        Me.pnConfig.TabIndex = 3
        '
        'rbConfigPortable
        '
        Me.rbConfigPortable.AutoSize = True
        Me.rbConfigPortable.Checked = True
        Me.rbConfigPortable.Location = New System.Drawing.Point(0, 46)
        Me.rbConfigPortable.Name = StringTable.kn(-1842924877)
        Me.rbConfigPortable.Size = New System.Drawing.Size(54, 17)
        Me.rbConfigPortable.TabIndex = 2
        Me.rbConfigPortable.TabStop = True
        Me.rbConfigPortable.Text = StringTable.kn(-1842924902)
        Me.rbConfigPortable.UseVisualStyleBackColor = True
        '
        'rbConfigUserProfile
        '
        Me.rbConfigUserProfile.AutoSize = True
        Me.rbConfigUserProfile.Location = New System.Drawing.Point(0, 23)
        Me.rbConfigUserProfile.Name = StringTable.kn(-1842924913)
        Me.rbConfigUserProfile.Size = New System.Drawing.Size(62, 17)
        Me.rbConfigUserProfile.TabIndex = 1
        Me.rbConfigUserProfile.Text = StringTable.kn(-1842924809)
        Me.rbConfigUserProfile.UseVisualStyleBackColor = True
        '
        'rbConfigInstall
        '
        Me.rbConfigInstall.AutoSize = True
        Me.rbConfigInstall.Location = New System.Drawing.Point(0, 0)
        Me.rbConfigInstall.Name = StringTable.kn(-1842924823)
        Me.rbConfigInstall.Size = New System.Drawing.Size(48, 17)
        Me.rbConfigInstall.TabIndex = 0
        Me.rbConfigInstall.Text = StringTable.kn(-1842924845)
        Me.rbConfigInstall.UseVisualStyleBackColor = True
        '
        'lblUsingValue
        '
        Me.lblUsingValue.AutoSize = True
        Me.lblUsingValue.Location = New System.Drawing.Point(76, 93)
        Me.lblUsingValue.Name = StringTable.kn(-1842924857)
        Me.lblUsingValue.Size = New System.Drawing.Size(39, 13)
        Me.lblUsingValue.TabIndex = 5
        Me.lblUsingValue.Text = StringTable.kn(-1842929769)
        '
        'pnAppData
        '
        Me.pnAppData.AutoSize = True
        Me.pnAppData.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnAppData.Controls.Add(Me.rbAppDataPortable)
        Me.pnAppData.Controls.Add(Me.rbAppDataUserProfile)
        Me.pnAppData.Controls.Add(Me.rbAppDataInstall)
        Me.pnAppData.Location = New System.Drawing.Point(0, 17)
        Me.pnAppData.Margin = New System.Windows.Forms.Padding(3, 3, 3, 20)
        Me.pnAppData.Name = StringTable.kn(-1842925003)
        Me.pnAppData.Size = New System.Drawing.Size(65, 66)
        Me.pnAppData.TabIndex = 1
        '
        'rbAppDataPortable
        '
        Me.rbAppDataPortable.AutoSize = True
        Me.rbAppDataPortable.Location = New System.Drawing.Point(0, 46)
        Me.rbAppDataPortable.Name = StringTable.kn(-1842925020)
        Me.rbAppDataPortable.Size = New System.Drawing.Size(62, 17)
        Me.rbAppDataPortable.TabIndex = 2
        Me.rbAppDataPortable.Text = StringTable.kn(-1842924809)
        Me.rbAppDataPortable.UseVisualStyleBackColor = True
        '
        'rbAppDataUserProfile
        '
        Me.rbAppDataUserProfile.AutoSize = True
        Me.rbAppDataUserProfile.Checked = True
        Me.rbAppDataUserProfile.Location = New System.Drawing.Point(0, 23)
        Me.rbAppDataUserProfile.Name = StringTable.kn(-1842925042)
        Me.rbAppDataUserProfile.Size = New System.Drawing.Size(48, 17)
        Me.rbAppDataUserProfile.TabIndex = 1
        Me.rbAppDataUserProfile.TabStop = True
        Me.rbAppDataUserProfile.Text = StringTable.kn(-1842924845)
        Me.rbAppDataUserProfile.UseVisualStyleBackColor = True
        '
        'rbAppDataInstall
        '
        Me.rbAppDataInstall.AutoSize = True
        Me.rbAppDataInstall.Location = New System.Drawing.Point(0, 0)
        Me.rbAppDataInstall.Name = StringTable.kn(-1842924934)
        Me.rbAppDataInstall.Size = New System.Drawing.Size(55, 17)
        Me.rbAppDataInstall.TabIndex = 0
        Me.rbAppDataInstall.Text = StringTable.kn(-1842924953)
        Me.rbAppDataInstall.UseVisualStyleBackColor = True
        '
        'btnBrowse
        '
        Me.btnBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBrowse.Location = New System.Drawing.Point(359, 274)
        Me.btnBrowse.Name = StringTable.kn(-1842924968)
        Me.btnBrowse.Size = New System.Drawing.Size(26, 23)
        Me.btnBrowse.TabIndex = 13
        Me.btnBrowse.Text = StringTable.kn(-1842935909)
        Me.ttVariables.SetToolTip(Me.btnBrowse, StringTable.kn(-1842924984))
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'txtConfig
        '
        Me.txtConfig.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtConfig.Location = New System.Drawing.Point(0, 276)
        Me.txtConfig.Name = StringTable.kn(-1842925123)
        Me.txtConfig.Size = New System.Drawing.Size(353, 20)
        Me.txtConfig.TabIndex = 12
        '
        'lblScan
        '
        Me.lblScan.AutoSize = True
        Me.lblScan.Location = New System.Drawing.Point(-3, 260)
        Me.lblScan.Name = StringTable.kn(-1842929634)
        Me.lblScan.Size = New System.Drawing.Size(101, 13)
        Me.lblScan.TabIndex = 11
        Me.lblScan.Text = StringTable.kn(-1842925138)
        '
        'lblScanDesc
        '
        Me.lblScanDesc.AutoSize = True
        Me.lblScanDesc.Enabled = False
        Me.lblScanDesc.Location = New System.Drawing.Point(106, 171)
        Me.lblScanDesc.Name = StringTable.kn(-1842925165)
        Me.lblScanDesc.Size = New System.Drawing.Size(100, 13)
        Me.lblScanDesc.TabIndex = 4
        Me.lblScanDesc.Text = StringTable.kn(-1842925179)
        '
        'lblConfig
        '
        Me.lblConfig.AutoSize = True
        Me.lblConfig.Enabled = False
        Me.lblConfig.Location = New System.Drawing.Point(27, 171)
        Me.lblConfig.Margin = New System.Windows.Forms.Padding(3, 0, 3, 20)
        Me.lblConfig.Name = StringTable.kn(-1842925074)
        Me.lblConfig.Size = New System.Drawing.Size(73, 13)
        Me.lblConfig.TabIndex = 3
        Me.lblConfig.Text = StringTable.kn(-1842924551)
        '
        'cb3rdpartyapps
        '
        Me.cb3rdpartyapps.AutoSize = True
        Me.cb3rdpartyapps.Location = New System.Drawing.Point(0, 151)
        Me.cb3rdpartyapps.Name = StringTable.kn(-1842925088)
        Me.cb3rdpartyapps.Size = New System.Drawing.Size(228, 17)
        Me.cb3rdpartyapps.TabIndex = 2
        Me.cb3rdpartyapps.Text = StringTable.kn(-1842925099)
        Me.cb3rdpartyapps.UseVisualStyleBackColor = True
        '
        'cbAppData
        '
        Me.cbAppData.AutoSize = True
        Me.cbAppData.Location = New System.Drawing.Point(0, 0)
        Me.cbAppData.Name = StringTable.kn(-1842925278)
        Me.cbAppData.Size = New System.Drawing.Size(100, 17)
        Me.cbAppData.TabIndex = 0
        Me.cbAppData.Text = StringTable.kn(-1842925292)
        Me.cbAppData.UseVisualStyleBackColor = True
        '
        'fbd
        '
        Me.fbd.Description = StringTable.kn(-1842925190)
        '
        'CachePathOptionsPage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.lblVarNote)
        Me.Controls.Add(Me.lblConfigNote)
        Me.Controls.Add(Me.cbAppData)
        Me.Controls.Add(Me.cbVariablesCurrent)
        Me.Controls.Add(Me.cb3rdpartyapps)
        Me.Controls.Add(Me.pnVariables)
        Me.Controls.Add(Me.lblConfig)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.lblScanDesc)
        Me.Controls.Add(Me.txtConfig)
        Me.Controls.Add(Me.lblScan)
        Me.Name = StringTable.kn(-1842925226)
        Me.Tag = StringTable.kn(-1842925248)
        Me.pnVariables.ResumeLayout(False)
        Me.pnVariables.PerformLayout()
        Me.pnConfig.ResumeLayout(False)
        Me.pnConfig.PerformLayout()
        Me.pnAppData.ResumeLayout(False)
        Me.pnAppData.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblCurVarNote As System.Windows.Forms.Label
    Friend WithEvents cbAppData As System.Windows.Forms.CheckBox
    Friend WithEvents lblScan As System.Windows.Forms.Label
    Friend WithEvents lblScanDesc As System.Windows.Forms.Label
    Friend WithEvents lblConfig As System.Windows.Forms.Label
    Friend WithEvents cb3rdpartyapps As System.Windows.Forms.CheckBox
    Friend WithEvents lblUsingValue As System.Windows.Forms.Label
    Friend WithEvents lblVariablesUsing As System.Windows.Forms.Label
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents ttVariables As System.Windows.Forms.ToolTip
    Friend WithEvents txtConfig As System.Windows.Forms.TextBox
    Friend WithEvents fbd As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents chInheritVariables As System.Windows.Forms.CheckBox
    Friend WithEvents pnConfig As System.Windows.Forms.Panel
    Friend WithEvents rbConfigPortable As System.Windows.Forms.RadioButton
    Friend WithEvents rbConfigUserProfile As System.Windows.Forms.RadioButton
    Friend WithEvents rbConfigInstall As System.Windows.Forms.RadioButton
    Friend WithEvents pnAppData As System.Windows.Forms.Panel
    Friend WithEvents rbAppDataPortable As System.Windows.Forms.RadioButton
    Friend WithEvents rbAppDataUserProfile As System.Windows.Forms.RadioButton
    Friend WithEvents rbAppDataInstall As System.Windows.Forms.RadioButton
    Friend WithEvents pnVariables As System.Windows.Forms.Panel
    Friend WithEvents lblVarNote As System.Windows.Forms.Label
    Friend WithEvents lblConfigNote As System.Windows.Forms.Label
    Friend WithEvents cbVariablesCurrent As System.Windows.Forms.CheckBox
End Class
