<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.txtResult = New System.Windows.Forms.TextBox()
        Me.puMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.puCopySel = New System.Windows.Forms.ToolStripMenuItem()
        Me.puCopyFull = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.puLookupSel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ddDomain = New System.Windows.Forms.ComboBox()
        Me.lblDomain = New System.Windows.Forms.Label()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLookup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStop = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBar1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCopySel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCopyFull = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuIDN = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuViewToolbar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewStatusbar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpContents = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpSupport = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContentPanel = New System.Windows.Forms.ToolStripContentPanel()
        Me.Toolbar = New System.Windows.Forms.ToolStrip()
        Me.btnLookup = New System.Windows.Forms.ToolStripSplitButton()
        Me.btnStop = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnCopy = New System.Windows.Forms.ToolStripSplitButton()
        Me.btnCopySel = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnCopyFull = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnOptions = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnHelp = New System.Windows.Forms.ToolStripButton()
        Me.StatusBar = New System.Windows.Forms.StatusStrip()
        Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.pnlDomain = New System.Windows.Forms.Panel()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tabDNS = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ddDNSServer = New System.Windows.Forms.ComboBox()
        Me.ddProtocol = New System.Windows.Forms.ComboBox()
        Me.lblDnsServer = New System.Windows.Forms.Label()
        Me.pnlEDNS0 = New System.Windows.Forms.Panel()
        Me.chkCD = New System.Windows.Forms.CheckBox()
        Me.chkDO = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.numPayload = New System.Windows.Forms.NumericUpDown()
        Me.chkEDNS0 = New System.Windows.Forms.CheckBox()
        Me.chkRecur = New System.Windows.Forms.CheckBox()
        Me.numDnsPort = New System.Windows.Forms.NumericUpDown()
        Me.lblPort = New System.Windows.Forms.Label()
        Me.lblDoHUrl = New System.Windows.Forms.Label()
        Me.ddDoHUrl = New System.Windows.Forms.ComboBox()
        Me.lblHttpMethod = New System.Windows.Forms.Label()
        Me.ddHttpMethod = New System.Windows.Forms.ComboBox()
        Me.tabWHOIS = New System.Windows.Forms.TabPage()
        Me.ddRespEnc = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ddWhoIsServer = New System.Windows.Forms.ComboBox()
        Me.numWhoisPort = New System.Windows.Forms.NumericUpDown()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.radWhoisManual = New System.Windows.Forms.RadioButton()
        Me.radWhoisAuto = New System.Windows.Forms.RadioButton()
        Me.pnlOptions = New System.Windows.Forms.Panel()
        Me.pnlTLS = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lblCert = New System.Windows.Forms.Label()
        Me.chkDoHUrl = New System.Windows.Forms.CheckBox()
        Me.puMenu.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.Toolbar.SuspendLayout()
        Me.StatusBar.SuspendLayout()
        Me.pnlDomain.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.tabDNS.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.pnlEDNS0.SuspendLayout()
        CType(Me.numPayload, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numDnsPort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabWHOIS.SuspendLayout()
        CType(Me.numWhoisPort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlOptions.SuspendLayout()
        Me.pnlTLS.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtResult
        '
        Me.txtResult.BackColor = System.Drawing.SystemColors.Window
        Me.txtResult.ContextMenuStrip = Me.puMenu
        resources.ApplyResources(Me.txtResult, "txtResult")
        Me.txtResult.Name = "txtResult"
        Me.txtResult.ReadOnly = True
        '
        'puMenu
        '
        Me.puMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.puCopySel, Me.puCopyFull, Me.ToolStripMenuItem2, Me.puLookupSel})
        Me.puMenu.Name = "puMenu"
        Me.puMenu.ShowImageMargin = False
        Me.puMenu.ShowItemToolTips = False
        resources.ApplyResources(Me.puMenu, "puMenu")
        '
        'puCopySel
        '
        Me.puCopySel.Name = "puCopySel"
        resources.ApplyResources(Me.puCopySel, "puCopySel")
        '
        'puCopyFull
        '
        Me.puCopyFull.Name = "puCopyFull"
        resources.ApplyResources(Me.puCopyFull, "puCopyFull")
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        resources.ApplyResources(Me.ToolStripMenuItem2, "ToolStripMenuItem2")
        '
        'puLookupSel
        '
        Me.puLookupSel.Name = "puLookupSel"
        resources.ApplyResources(Me.puLookupSel, "puLookupSel")
        '
        'ddDomain
        '
        resources.ApplyResources(Me.ddDomain, "ddDomain")
        Me.ddDomain.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ddDomain.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ddDomain.Name = "ddDomain"
        '
        'lblDomain
        '
        resources.ApplyResources(Me.lblDomain, "lblDomain")
        Me.lblDomain.BackColor = System.Drawing.Color.Transparent
        Me.lblDomain.Name = "lblDomain"
        '
        'MenuStrip1
        '
        resources.ApplyResources(Me.MenuStrip1, "MenuStrip1")
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuEdit, Me.mnuView, Me.mnuHelp})
        Me.MenuStrip1.Name = "MenuStrip1"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuLookup, Me.mnuStop, Me.mnuBar1, Me.mnuExit})
        Me.mnuFile.Name = "mnuFile"
        resources.ApplyResources(Me.mnuFile, "mnuFile")
        '
        'mnuLookup
        '
        Me.mnuLookup.Name = "mnuLookup"
        resources.ApplyResources(Me.mnuLookup, "mnuLookup")
        '
        'mnuStop
        '
        resources.ApplyResources(Me.mnuStop, "mnuStop")
        Me.mnuStop.Name = "mnuStop"
        '
        'mnuBar1
        '
        Me.mnuBar1.Name = "mnuBar1"
        resources.ApplyResources(Me.mnuBar1, "mnuBar1")
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        resources.ApplyResources(Me.mnuExit, "mnuExit")
        '
        'mnuEdit
        '
        Me.mnuEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCopySel, Me.mnuCopyFull})
        Me.mnuEdit.Name = "mnuEdit"
        resources.ApplyResources(Me.mnuEdit, "mnuEdit")
        '
        'mnuCopySel
        '
        Me.mnuCopySel.Name = "mnuCopySel"
        resources.ApplyResources(Me.mnuCopySel, "mnuCopySel")
        '
        'mnuCopyFull
        '
        Me.mnuCopyFull.Name = "mnuCopyFull"
        resources.ApplyResources(Me.mnuCopyFull, "mnuCopyFull")
        '
        'mnuView
        '
        Me.mnuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOptions, Me.ToolStripMenuItem1, Me.mnuIDN, Me.ToolStripMenuItem4, Me.mnuViewToolbar, Me.mnuViewStatusbar})
        Me.mnuView.Name = "mnuView"
        resources.ApplyResources(Me.mnuView, "mnuView")
        '
        'mnuOptions
        '
        Me.mnuOptions.CheckOnClick = True
        Me.mnuOptions.Name = "mnuOptions"
        resources.ApplyResources(Me.mnuOptions, "mnuOptions")
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        '
        'mnuIDN
        '
        Me.mnuIDN.Checked = True
        Me.mnuIDN.CheckOnClick = True
        Me.mnuIDN.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuIDN.Name = "mnuIDN"
        resources.ApplyResources(Me.mnuIDN, "mnuIDN")
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        resources.ApplyResources(Me.ToolStripMenuItem4, "ToolStripMenuItem4")
        '
        'mnuViewToolbar
        '
        Me.mnuViewToolbar.Checked = True
        Me.mnuViewToolbar.CheckOnClick = True
        Me.mnuViewToolbar.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuViewToolbar.Name = "mnuViewToolbar"
        resources.ApplyResources(Me.mnuViewToolbar, "mnuViewToolbar")
        '
        'mnuViewStatusbar
        '
        Me.mnuViewStatusbar.Checked = True
        Me.mnuViewStatusbar.CheckOnClick = True
        Me.mnuViewStatusbar.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuViewStatusbar.Name = "mnuViewStatusbar"
        resources.ApplyResources(Me.mnuViewStatusbar, "mnuViewStatusbar")
        '
        'mnuHelp
        '
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpContents, Me.mnuHelpSupport})
        Me.mnuHelp.Name = "mnuHelp"
        resources.ApplyResources(Me.mnuHelp, "mnuHelp")
        '
        'mnuHelpContents
        '
        Me.mnuHelpContents.Name = "mnuHelpContents"
        resources.ApplyResources(Me.mnuHelpContents, "mnuHelpContents")
        '
        'mnuHelpSupport
        '
        Me.mnuHelpSupport.Name = "mnuHelpSupport"
        resources.ApplyResources(Me.mnuHelpSupport, "mnuHelpSupport")
        '
        'ContentPanel
        '
        resources.ApplyResources(Me.ContentPanel, "ContentPanel")
        '
        'Toolbar
        '
        resources.ApplyResources(Me.Toolbar, "Toolbar")
        Me.Toolbar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Toolbar.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.Toolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnLookup, Me.btnStop, Me.ToolStripSeparator1, Me.btnCopy, Me.ToolStripSeparator3, Me.btnOptions, Me.ToolStripSeparator2, Me.btnHelp})
        Me.Toolbar.Name = "Toolbar"
        Me.Toolbar.ShowItemToolTips = False
        Me.Toolbar.Stretch = True
        '
        'btnLookup
        '
        Me.btnLookup.Image = My.Resources.lookup
        resources.ApplyResources(Me.btnLookup, "btnLookup")
        Me.btnLookup.Margin = New System.Windows.Forms.Padding(10, 1, 0, 2)
        Me.btnLookup.Name = "btnLookup"
        Me.btnLookup.Padding = New System.Windows.Forms.Padding(2, 5, 2, 5)
        '
        'btnStop
        '
        resources.ApplyResources(Me.btnStop, "btnStop")
        Me.btnStop.Image = My.Resources.Symbol_Stop
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Padding = New System.Windows.Forms.Padding(5)
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'btnCopy
        '
        Me.btnCopy.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnCopySel, Me.btnCopyFull})
        resources.ApplyResources(Me.btnCopy, "btnCopy")
        Me.btnCopy.Image = My.Resources.Copy
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.Padding = New System.Windows.Forms.Padding(5)
        '
        'btnCopySel
        '
        Me.btnCopySel.Name = "btnCopySel"
        resources.ApplyResources(Me.btnCopySel, "btnCopySel")
        '
        'btnCopyFull
        '
        Me.btnCopyFull.Name = "btnCopyFull"
        resources.ApplyResources(Me.btnCopyFull, "btnCopyFull")
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        resources.ApplyResources(Me.ToolStripSeparator3, "ToolStripSeparator3")
        '
        'btnOptions
        '
        Me.btnOptions.CheckOnClick = True
        Me.btnOptions.Image = My.Resources.Configuration
        resources.ApplyResources(Me.btnOptions, "btnOptions")
        Me.btnOptions.Name = "btnOptions"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        '
        'btnHelp
        '
        Me.btnHelp.Image = My.Resources.Help
        resources.ApplyResources(Me.btnHelp, "btnHelp")
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Padding = New System.Windows.Forms.Padding(5)
        '
        'StatusBar
        '
        Me.StatusBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Visible
        Me.StatusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel})
        resources.ApplyResources(Me.StatusBar, "StatusBar")
        Me.StatusBar.Name = "StatusBar"
        Me.StatusBar.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        '
        'StatusLabel
        '
        Me.StatusLabel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.StatusLabel.Name = "StatusLabel"
        resources.ApplyResources(Me.StatusLabel, "StatusLabel")
        Me.StatusLabel.Spring = True
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        resources.ApplyResources(Me.ToolStripMenuItem3, "ToolStripMenuItem3")
        '
        'pnlDomain
        '
        Me.pnlDomain.Controls.Add(Me.lblDomain)
        Me.pnlDomain.Controls.Add(Me.ddDomain)
        resources.ApplyResources(Me.pnlDomain, "pnlDomain")
        Me.pnlDomain.Name = "pnlDomain"
        '
        'TabControl1
        '
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Controls.Add(Me.tabDNS)
        Me.TabControl1.Controls.Add(Me.tabWHOIS)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.SizeMode = System.Windows.Forms.TabSizeMode.FillToRight
        '
        'tabDNS
        '
        Me.tabDNS.Controls.Add(Me.TableLayoutPanel1)
        resources.ApplyResources(Me.tabDNS, "tabDNS")
        Me.tabDNS.Name = "tabDNS"
        Me.tabDNS.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.Controls.Add(Me.ddDNSServer, 0, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.ddProtocol, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lblDnsServer, 0, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.pnlEDNS0, 0, 13)
        Me.TableLayoutPanel1.Controls.Add(Me.chkEDNS0, 0, 12)
        Me.TableLayoutPanel1.Controls.Add(Me.chkRecur, 0, 11)
        Me.TableLayoutPanel1.Controls.Add(Me.lblPort, 0, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.numDnsPort, 0, 10)
        Me.TableLayoutPanel1.Controls.Add(Me.lblDoHUrl, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.ddDoHUrl, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.chkDoHUrl, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.lblHttpMethod, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.ddHttpMethod, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.Label7, 0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'ddDNSServer
        '
        resources.ApplyResources(Me.ddDNSServer, "ddDNSServer")
        Me.ddDNSServer.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ddDNSServer.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ddDNSServer.FormattingEnabled = True
        Me.ddDNSServer.Name = "ddDNSServer"
        '
        'ddProtocol
        '
        resources.ApplyResources(Me.ddProtocol, "ddProtocol")
        Me.ddProtocol.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ddProtocol.FormattingEnabled = True
        Me.ddProtocol.Items.AddRange(New Object() {resources.GetString("ddProtocol.Items"), resources.GetString("ddProtocol.Items1"), resources.GetString("ddProtocol.Items2"), resources.GetString("ddProtocol.Items3")})
        Me.ddProtocol.Name = "ddProtocol"
        '
        'lblDnsServer
        '
        resources.ApplyResources(Me.lblDnsServer, "lblDnsServer")
        Me.lblDnsServer.Name = "lblDnsServer"
        '
        'pnlEDNS0
        '
        Me.pnlEDNS0.Controls.Add(Me.chkCD)
        Me.pnlEDNS0.Controls.Add(Me.chkDO)
        Me.pnlEDNS0.Controls.Add(Me.Label2)
        Me.pnlEDNS0.Controls.Add(Me.numPayload)
        resources.ApplyResources(Me.pnlEDNS0, "pnlEDNS0")
        Me.pnlEDNS0.Name = "pnlEDNS0"
        '
        'chkCD
        '
        resources.ApplyResources(Me.chkCD, "chkCD")
        Me.chkCD.Name = "chkCD"
        Me.chkCD.UseVisualStyleBackColor = True
        '
        'chkDO
        '
        resources.ApplyResources(Me.chkDO, "chkDO")
        Me.chkDO.Name = "chkDO"
        Me.chkDO.UseVisualStyleBackColor = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'numPayload
        '
        resources.ApplyResources(Me.numPayload, "numPayload")
        Me.numPayload.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.numPayload.Minimum = New Decimal(New Integer() {513, 0, 0, 0})
        Me.numPayload.Name = "numPayload"
        Me.numPayload.Value = New Decimal(New Integer() {1280, 0, 0, 0})
        '
        'chkEDNS0
        '
        resources.ApplyResources(Me.chkEDNS0, "chkEDNS0")
        Me.chkEDNS0.Checked = True
        Me.chkEDNS0.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkEDNS0.Name = "chkEDNS0"
        Me.chkEDNS0.UseVisualStyleBackColor = True
        '
        'chkRecur
        '
        resources.ApplyResources(Me.chkRecur, "chkRecur")
        Me.chkRecur.Checked = True
        Me.chkRecur.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkRecur.Name = "chkRecur"
        Me.chkRecur.UseVisualStyleBackColor = True
        '
        'numDnsPort
        '
        resources.ApplyResources(Me.numDnsPort, "numDnsPort")
        Me.numDnsPort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.numDnsPort.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numDnsPort.Name = "numDnsPort"
        Me.numDnsPort.Value = New Decimal(New Integer() {53, 0, 0, 0})
        '
        'lblPort
        '
        resources.ApplyResources(Me.lblPort, "lblPort")
        Me.lblPort.Name = "lblPort"
        '
        'lblDoHUrl
        '
        resources.ApplyResources(Me.lblDoHUrl, "lblDoHUrl")
        Me.lblDoHUrl.Name = "lblDoHUrl"
        '
        'ddDoHUrl
        '
        resources.ApplyResources(Me.ddDoHUrl, "ddDoHUrl")
        Me.ddDoHUrl.FormattingEnabled = True
        Me.ddDoHUrl.Name = "ddDoHUrl"
        '
        'lblHttpMethod
        '
        resources.ApplyResources(Me.lblHttpMethod, "lblHttpMethod")
        Me.lblHttpMethod.Name = "lblHttpMethod"
        '
        'ddHttpMethod
        '
        resources.ApplyResources(Me.ddHttpMethod, "ddHttpMethod")
        Me.ddHttpMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ddHttpMethod.FormattingEnabled = True
        Me.ddHttpMethod.Items.AddRange(New Object() {resources.GetString("ddHttpMethod.Items"), resources.GetString("ddHttpMethod.Items1")})
        Me.ddHttpMethod.Name = "ddHttpMethod"
        '
        'tabWHOIS
        '
        Me.tabWHOIS.Controls.Add(Me.ddRespEnc)
        Me.tabWHOIS.Controls.Add(Me.Label6)
        Me.tabWHOIS.Controls.Add(Me.ddWhoIsServer)
        Me.tabWHOIS.Controls.Add(Me.numWhoisPort)
        Me.tabWHOIS.Controls.Add(Me.Label5)
        Me.tabWHOIS.Controls.Add(Me.Label4)
        Me.tabWHOIS.Controls.Add(Me.radWhoisManual)
        Me.tabWHOIS.Controls.Add(Me.radWhoisAuto)
        resources.ApplyResources(Me.tabWHOIS, "tabWHOIS")
        Me.tabWHOIS.Name = "tabWHOIS"
        Me.tabWHOIS.UseVisualStyleBackColor = True
        '
        'ddRespEnc
        '
        resources.ApplyResources(Me.ddRespEnc, "ddRespEnc")
        Me.ddRespEnc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ddRespEnc.FormattingEnabled = True
        Me.ddRespEnc.Items.AddRange(New Object() {resources.GetString("ddRespEnc.Items"), resources.GetString("ddRespEnc.Items1")})
        Me.ddRespEnc.Name = "ddRespEnc"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'ddWhoIsServer
        '
        Me.ddWhoIsServer.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ddWhoIsServer.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ddWhoIsServer.FormattingEnabled = True
        resources.ApplyResources(Me.ddWhoIsServer, "ddWhoIsServer")
        Me.ddWhoIsServer.Name = "ddWhoIsServer"
        '
        'numWhoisPort
        '
        resources.ApplyResources(Me.numWhoisPort, "numWhoisPort")
        Me.numWhoisPort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.numWhoisPort.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numWhoisPort.Name = "numWhoisPort"
        Me.numWhoisPort.Value = New Decimal(New Integer() {43, 0, 0, 0})
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'radWhoisManual
        '
        resources.ApplyResources(Me.radWhoisManual, "radWhoisManual")
        Me.radWhoisManual.Name = "radWhoisManual"
        Me.radWhoisManual.UseVisualStyleBackColor = True
        '
        'radWhoisAuto
        '
        resources.ApplyResources(Me.radWhoisAuto, "radWhoisAuto")
        Me.radWhoisAuto.Checked = True
        Me.radWhoisAuto.Name = "radWhoisAuto"
        Me.radWhoisAuto.TabStop = True
        Me.radWhoisAuto.UseVisualStyleBackColor = True
        '
        'pnlOptions
        '
        resources.ApplyResources(Me.pnlOptions, "pnlOptions")
        Me.pnlOptions.Controls.Add(Me.TabControl1)
        Me.pnlOptions.Name = "pnlOptions"
        '
        'pnlTLS
        '
        Me.pnlTLS.BackColor = System.Drawing.Color.Honeydew
        Me.pnlTLS.Controls.Add(Me.PictureBox1)
        Me.pnlTLS.Controls.Add(Me.lblCert)
        resources.ApplyResources(Me.pnlTLS, "pnlTLS")
        Me.pnlTLS.Name = "pnlTLS"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.lock_7_16
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'lblCert
        '
        resources.ApplyResources(Me.lblCert, "lblCert")
        Me.lblCert.Name = "lblCert"
        '
        'chkDoHUrl
        '
        resources.ApplyResources(Me.chkDoHUrl, "chkDoHUrl")
        Me.chkDoHUrl.Checked = True
        Me.chkDoHUrl.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDoHUrl.Name = "chkDoHUrl"
        Me.chkDoHUrl.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txtResult)
        Me.Controls.Add(Me.pnlTLS)
        Me.Controls.Add(Me.pnlDomain)
        Me.Controls.Add(Me.pnlOptions)
        Me.Controls.Add(Me.Toolbar)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.StatusBar)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMain"
        Me.puMenu.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.Toolbar.ResumeLayout(False)
        Me.Toolbar.PerformLayout()
        Me.StatusBar.ResumeLayout(False)
        Me.StatusBar.PerformLayout()
        Me.pnlDomain.ResumeLayout(False)
        Me.pnlDomain.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.tabDNS.ResumeLayout(False)
        Me.tabDNS.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.pnlEDNS0.ResumeLayout(False)
        Me.pnlEDNS0.PerformLayout()
        CType(Me.numPayload, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numDnsPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabWHOIS.ResumeLayout(False)
        Me.tabWHOIS.PerformLayout()
        CType(Me.numWhoisPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlOptions.ResumeLayout(False)
        Me.pnlTLS.ResumeLayout(False)
        Me.pnlTLS.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusBar As System.Windows.Forms.StatusStrip
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLookup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuStop As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuBar1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewToolbar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewStatusbar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpContents As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpSupport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Toolbar As System.Windows.Forms.ToolStrip
    Friend WithEvents btnStop As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents ddDomain As System.Windows.Forms.ComboBox
    Friend WithEvents lblDomain As System.Windows.Forms.Label
    Friend WithEvents StatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents mnuIDN As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnCopy As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents btnCopySel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnCopyFull As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCopySel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCopyFull As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents puMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents puCopySel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents puCopyFull As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents puLookupSel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtResult As System.Windows.Forms.TextBox
    Friend WithEvents ContentPanel As System.Windows.Forms.ToolStripContentPanel
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnLookup As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents btnOptions As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tabDNS As System.Windows.Forms.TabPage
    Friend WithEvents lblDnsServer As System.Windows.Forms.Label
    Friend WithEvents chkEDNS0 As System.Windows.Forms.CheckBox
    Friend WithEvents chkCD As System.Windows.Forms.CheckBox
    Friend WithEvents chkDO As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents numPayload As System.Windows.Forms.NumericUpDown
    Friend WithEvents numDnsPort As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkRecur As System.Windows.Forms.CheckBox
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents tabWHOIS As System.Windows.Forms.TabPage
    Friend WithEvents numWhoisPort As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents radWhoisManual As System.Windows.Forms.RadioButton
    Friend WithEvents radWhoisAuto As System.Windows.Forms.RadioButton
    Friend WithEvents pnlDomain As System.Windows.Forms.Panel
    Friend WithEvents pnlEDNS0 As System.Windows.Forms.Panel
    Friend WithEvents pnlOptions As System.Windows.Forms.Panel
    Friend WithEvents mnuOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ddDNSServer As System.Windows.Forms.ComboBox
    Friend WithEvents ddWhoIsServer As System.Windows.Forms.ComboBox
    Friend WithEvents ddRespEnc As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ddProtocol As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblDoHUrl As System.Windows.Forms.Label
    Friend WithEvents ddDoHUrl As System.Windows.Forms.ComboBox
    Friend WithEvents lblHttpMethod As System.Windows.Forms.Label
    Friend WithEvents ddHttpMethod As System.Windows.Forms.ComboBox
    Friend WithEvents pnlTLS As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblCert As System.Windows.Forms.Label
    Friend WithEvents chkDoHUrl As CheckBox
End Class
