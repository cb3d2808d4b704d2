Partial Class RecordOptionsForm
    Inherits FormBase

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.ThirdLabel = New System.Windows.Forms.Label()
        Me.FirstTtlControl = New WelviLix.SimpleDNS.ctlTTL()
        Me.FirstButton = New System.Windows.Forms.Button()
        Me.SecondButton = New System.Windows.Forms.Button()
        Me.SeventhDomainTextBox = New WelviLix.SimpleDNS.TextBoxDomain()
        Me.EighthDomainTextBox = New WelviLix.SimpleDNS.TextBoxDomain()
        Me.ThirdCheckedListBox = New System.Windows.Forms.CheckedListBox()
        Me.ThirdButton = New System.Windows.Forms.Button()
        Me.FourthButton = New System.Windows.Forms.Button()
        Me.EighthLabel = New System.Windows.Forms.Label()
        Me.SeventhLabel = New System.Windows.Forms.Label()
        Me.SixthLabel = New System.Windows.Forms.Label()
        Me.SixthLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.SecondLabel = New System.Windows.Forms.Label()
        Me.TwelfthLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.SecondCheckedListBox = New System.Windows.Forms.CheckedListBox()
        Me.ThirteenthRadioButton = New System.Windows.Forms.RadioButton()
        Me.FourteenthRadioButton = New System.Windows.Forms.RadioButton()
        Me.FifthLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.FirstDomainTextBox = New WelviLix.SimpleDNS.TextBoxDomain()
        Me.SecondDomainTextBox = New WelviLix.SimpleDNS.TextBoxDomain()
        Me.ThirdDomainTextBox = New WelviLix.SimpleDNS.TextBoxDomain()
        Me.FourthDomainTextBox = New WelviLix.SimpleDNS.TextBoxDomain()
        Me.GetNameTextBox = New WelviLix.SimpleDNS.TextBoxDomain()
        Me.FourthLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.FourthLabel = New System.Windows.Forms.Label()
        Me.FifthDomainTextBox = New WelviLix.SimpleDNS.TextBoxDomain()
        Me.FirstCheckBox = New System.Windows.Forms.CheckBox()
        Me.SecondCheckBox = New System.Windows.Forms.CheckBox()
        Me.SixthDomainTextBox = New WelviLix.SimpleDNS.TextBoxDomain()
        Me.SecondTtlControl = New WelviLix.SimpleDNS.ctlTTL()
        Me.ThirdTtlControl = New WelviLix.SimpleDNS.ctlTTL()
        Me.FourthTtlControl = New WelviLix.SimpleDNS.ctlTTL()
        Me.FifthTtlControl = New WelviLix.SimpleDNS.ctlTTL()
        Me.ThirdCheckBox = New System.Windows.Forms.CheckBox()
        Me.FourthCheckBox = New System.Windows.Forms.CheckBox()
        Me.FifthCheckBox = New System.Windows.Forms.CheckBox()
        Me.SixthCheckBox = New System.Windows.Forms.CheckBox()
        Me.ThirdLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.SixthRadioButton = New System.Windows.Forms.RadioButton()
        Me.SeventhRadioButton = New System.Windows.Forms.RadioButton()
        Me.EighthRadioButton = New System.Windows.Forms.RadioButton()
        Me.SecondLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.GetPrimaryIp = New WelviLix.SimpleDNS.ctlIP()
        Me.GetSecondaryIp = New WelviLix.SimpleDNS.ctlIP()
        Me.TopLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.TopLabel = New System.Windows.Forms.Label()
        Me.TopRadioButton = New System.Windows.Forms.RadioButton()
        Me.NinthRadioButton = New System.Windows.Forms.RadioButton()
        Me.FifthRadioButton = New System.Windows.Forms.RadioButton()
        Me.ThirdRadioButton = New System.Windows.Forms.RadioButton()
        Me.TenthRadioButton = New System.Windows.Forms.RadioButton()
        Me.SecondRadioButton = New System.Windows.Forms.RadioButton()
        Me.FourthRadioButton = New System.Windows.Forms.RadioButton()
        Me.GetLastRadio = New System.Windows.Forms.RadioButton()
        Me.TenthLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.FifthLabel = New System.Windows.Forms.Label()
        Me.ThirteenthLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.FirstCheckedListBox = New System.Windows.Forms.CheckedListBox()
        Me.EleventhLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.CheckAllButton = New System.Windows.Forms.Button()
        Me.UncheckAllButton = New System.Windows.Forms.Button()
        Me.EleventhRadioButton = New System.Windows.Forms.RadioButton()
        Me.TwelfthRadioButton = New System.Windows.Forms.RadioButton()
        Me.NinthLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.NinthLabel = New System.Windows.Forms.Label()
        Me.EighthLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.TenthLabel = New System.Windows.Forms.Label()
        Me.NinthDomainTextBox = New WelviLix.SimpleDNS.TextBoxDomain()
        Me.TenthDomainTextBox = New WelviLix.SimpleDNS.TextBoxDomain()
        Me.EleventhDomainTextBox = New WelviLix.SimpleDNS.TextBoxDomain()
        Me.TwelfthDomainTextBox = New WelviLix.SimpleDNS.TextBoxDomain()
        Me.ThirteenthDomainTextBox = New WelviLix.SimpleDNS.TextBoxDomain()
        Me.FirstNumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.SecondNumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.ThirdNumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.FourthNumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.SetTtlSpinner = New System.Windows.Forms.NumericUpDown()
        Me.SeventhLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.GetSelectionLabel = New System.Windows.Forms.Label()
        Me.GetRangeStartIp = New WelviLix.SimpleDNS.ctlIP()
        Me.GetRangeEndIp = New WelviLix.SimpleDNS.ctlIP()
        Dim PrimaryIpLabel As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim SecondaryIpLabel As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim FirstDomainLabel As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim SecondDomainLabel As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim OptionsLabel As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim TtlPanel As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Dim FirstButtonsPanel As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Dim DomainFieldsPanel As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Dim SeventhDomainLabel As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim EighthDomainLabel As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim ListLabel As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim ListPanel As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Dim ListButtonsPanel As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Dim NameColumnLabel As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim NumberColumnLabel As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim RangeStartLabel As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Dim RangeEndLabel As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        Me.BodyPanel.SuspendLayout()
        TtlPanel.SuspendLayout()
        FirstButtonsPanel.SuspendLayout()
        DomainFieldsPanel.SuspendLayout()
        ListPanel.SuspendLayout()
        ListButtonsPanel.SuspendLayout()
        Me.SixthLayoutPanel.SuspendLayout()
        Me.TwelfthLayoutPanel.SuspendLayout()
        Me.FifthLayoutPanel.SuspendLayout()
        Me.FourthLayoutPanel.SuspendLayout()
        Me.ThirdLayoutPanel.SuspendLayout()
        Me.SecondLayoutPanel.SuspendLayout()
        Me.TopLayoutPanel.SuspendLayout()
        Me.TenthLayoutPanel.SuspendLayout()
        Me.ThirteenthLayoutPanel.SuspendLayout()
        Me.EleventhLayoutPanel.SuspendLayout()
        Me.NinthLayoutPanel.SuspendLayout()
        Me.EighthLayoutPanel.SuspendLayout()
        CType(Me.FirstNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SecondNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ThirdNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FourthNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SetTtlSpinner, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SeventhLayoutPanel.SuspendLayout()
        Me.SuspendLayout()
        Me.BodyPanel.Controls.Add(Me.SeventhLayoutPanel)
        Me.BodyPanel.Controls.Add(Me.TopLayoutPanel)
        Me.BodyPanel.Controls.Add(Me.SecondLayoutPanel)
        Me.BodyPanel.Controls.Add(Me.ThirdLayoutPanel)
        Me.BodyPanel.Controls.Add(Me.NinthLayoutPanel)
        Me.BodyPanel.Controls.Add(Me.FifthLayoutPanel)
        Me.BodyPanel.Controls.Add(Me.EighthLayoutPanel)
        Me.BodyPanel.Controls.Add(Me.SixthLayoutPanel)
        Me.BodyPanel.Controls.Add(Me.TenthLayoutPanel)
        Me.BodyPanel.Controls.Add(Me.FourthLayoutPanel)
        Me.BodyPanel.Location = New System.Drawing.Point(0, 60)
        Me.BodyPanel.Size = New System.Drawing.Size(499, 277)
        PrimaryIpLabel.AutoSize = True
        PrimaryIpLabel.Location = New System.Drawing.Point(53, 54)
        PrimaryIpLabel.Margin = New System.Windows.Forms.Padding(3, 16, 3, 0)
        PrimaryIpLabel.Name = StringTable.op(-1683169095)
        PrimaryIpLabel.Size = New System.Drawing.Size(83, 13)
        PrimaryIpLabel.TabIndex = 1
        PrimaryIpLabel.Text = StringTable.op(-1683169078)
        SecondaryIpLabel.AutoSize = True
        SecondaryIpLabel.Location = New System.Drawing.Point(53, 92)
        SecondaryIpLabel.Margin = New System.Windows.Forms.Padding(3, 16, 3, 0)
        SecondaryIpLabel.Name = StringTable.op(-1683169067)
        SecondaryIpLabel.Size = New System.Drawing.Size(72, 13)
        SecondaryIpLabel.TabIndex = 3
        SecondaryIpLabel.Text = StringTable.op(-1683169050)
        FirstDomainLabel.AutoSize = True
        FirstDomainLabel.Location = New System.Drawing.Point(53, 46)
        FirstDomainLabel.Margin = New System.Windows.Forms.Padding(3, 8, 3, 0)
        FirstDomainLabel.Name = StringTable.op(-1683169038)
        FirstDomainLabel.Size = New System.Drawing.Size(102, 13)
        FirstDomainLabel.TabIndex = 1
        FirstDomainLabel.Text = StringTable.op(-1683169273)
        SecondDomainLabel.AutoSize = True
        SecondDomainLabel.Location = New System.Drawing.Point(53, 93)
        SecondDomainLabel.Margin = New System.Windows.Forms.Padding(3, 8, 3, 0)
        SecondDomainLabel.Name = StringTable.op(-1683169235)
        SecondDomainLabel.Size = New System.Drawing.Size(183, 13)
        SecondDomainLabel.TabIndex = 3
        SecondDomainLabel.Text = StringTable.op(-1683169217)
        OptionsLabel.AutoSize = True
        OptionsLabel.Location = New System.Drawing.Point(53, 54)
        OptionsLabel.Margin = New System.Windows.Forms.Padding(3, 16, 3, 0)
        OptionsLabel.Name = StringTable.op(-1683169197)
        OptionsLabel.Size = New System.Drawing.Size(318, 13)
        OptionsLabel.TabIndex = 1
        OptionsLabel.Text = StringTable.op(-1683169179)
        TtlPanel.AutoSize = True
        TtlPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        TtlPanel.ColumnCount = 2
        TtlPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        TtlPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TtlPanel.Controls.Add(Me.ThirdLabel, 0, 0)
        TtlPanel.Controls.Add(Me.FirstTtlControl, 1, 0)
        TtlPanel.Location = New System.Drawing.Point(50, 38)
        TtlPanel.Margin = New System.Windows.Forms.Padding(0)
        TtlPanel.Name = StringTable.op(-1683167302)
        TtlPanel.RowCount = 1
        TtlPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        TtlPanel.Size = New System.Drawing.Size(252, 37)
        TtlPanel.TabIndex = 1
        Me.ThirdLabel.AutoSize = True
        Me.ThirdLabel.Location = New System.Drawing.Point(3, 16)
        Me.ThirdLabel.Margin = New System.Windows.Forms.Padding(3, 16, 3, 0)
        Me.ThirdLabel.Name = StringTable.op(-1683167294)
        Me.ThirdLabel.Size = New System.Drawing.Size(84, 13)
        Me.ThirdLabel.TabIndex = 0
        Me.ThirdLabel.Text = StringTable.op(-1683167273)
        Me.FirstTtlControl.AutoSize = True
        Me.FirstTtlControl.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FirstTtlControl.BackColor = System.Drawing.Color.Transparent
        Me.FirstTtlControl.Location = New System.Drawing.Point(93, 13)
        Me.FirstTtlControl.Margin = New System.Windows.Forms.Padding(3, 13, 3, 3)
        Me.FirstTtlControl.Name = StringTable.op(-1683167264)
        Me.FirstTtlControl.ReadOnly = False
        Me.FirstTtlControl.Size = New System.Drawing.Size(156, 21)
        Me.FirstTtlControl.TabIndex = 1
        Me.FirstTtlControl.Value = 500
        FirstButtonsPanel.AutoSize = True
        FirstButtonsPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        FirstButtonsPanel.ColumnCount = 1
        FirstButtonsPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        FirstButtonsPanel.Controls.Add(Me.FirstButton, 0, 0)
        FirstButtonsPanel.Controls.Add(Me.SecondButton, 0, 1)
        FirstButtonsPanel.Location = New System.Drawing.Point(318, 0)
        FirstButtonsPanel.Margin = New System.Windows.Forms.Padding(0)
        FirstButtonsPanel.Name = StringTable.op(-1683167243)
        FirstButtonsPanel.RowCount = 2
        FirstButtonsPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        FirstButtonsPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        FirstButtonsPanel.Size = New System.Drawing.Size(81, 58)
        FirstButtonsPanel.TabIndex = 6
        Me.FirstButton.Enabled = False
        Me.FirstButton.Location = New System.Drawing.Point(3, 3)
        Me.FirstButton.Name = StringTable.op(-1683167459)
        Me.FirstButton.Size = New System.Drawing.Size(75, 23)
        Me.FirstButton.TabIndex = 1
        Me.FirstButton.Text = StringTable.op(-1683167443)
        Me.FirstButton.UseVisualStyleBackColor = True
        Me.SecondButton.Enabled = False
        Me.SecondButton.Location = New System.Drawing.Point(3, 32)
        Me.SecondButton.Name = StringTable.op(-1683167430)
        Me.SecondButton.Size = New System.Drawing.Size(75, 23)
        Me.SecondButton.TabIndex = 2
        Me.SecondButton.Text = StringTable.op(-1683167413)
        Me.SecondButton.UseVisualStyleBackColor = True
        DomainFieldsPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        DomainFieldsPanel.AutoSize = True
        DomainFieldsPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        DomainFieldsPanel.ColumnCount = 2
        DomainFieldsPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        DomainFieldsPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        DomainFieldsPanel.Controls.Add(SeventhDomainLabel, 0, 0)
        DomainFieldsPanel.Controls.Add(EighthDomainLabel, 0, 1)
        DomainFieldsPanel.Controls.Add(Me.SeventhDomainTextBox, 1, 0)
        DomainFieldsPanel.Controls.Add(Me.EighthDomainTextBox, 1, 1)
        DomainFieldsPanel.Location = New System.Drawing.Point(50, 38)
        DomainFieldsPanel.Margin = New System.Windows.Forms.Padding(0)
        DomainFieldsPanel.Name = StringTable.op(-1683167399)
        DomainFieldsPanel.RowCount = 2
        DomainFieldsPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        DomainFieldsPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        DomainFieldsPanel.Size = New System.Drawing.Size(399, 72)
        DomainFieldsPanel.TabIndex = 1
        SeventhDomainLabel.AutoSize = True
        SeventhDomainLabel.Location = New System.Drawing.Point(3, 16)
        SeventhDomainLabel.Margin = New System.Windows.Forms.Padding(3, 16, 3, 0)
        SeventhDomainLabel.Name = StringTable.op(-1683167391)
        SeventhDomainLabel.Size = New System.Drawing.Size(82, 13)
        SeventhDomainLabel.TabIndex = 0
        SeventhDomainLabel.Text = StringTable.op(-1683167374)
        EighthDomainLabel.AutoSize = True
        EighthDomainLabel.Location = New System.Drawing.Point(3, 52)
        EighthDomainLabel.Margin = New System.Windows.Forms.Padding(3, 16, 3, 0)
        EighthDomainLabel.Name = StringTable.op(-1683167588)
        EighthDomainLabel.Size = New System.Drawing.Size(72, 13)
        EighthDomainLabel.TabIndex = 1
        EighthDomainLabel.Text = StringTable.op(-1683169050)
        Me.SeventhDomainTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SeventhDomainTextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.SeventhDomainTextBox.Location = New System.Drawing.Point(91, 13)
        Me.SeventhDomainTextBox.Margin = New System.Windows.Forms.Padding(3, 13, 3, 3)
        Me.SeventhDomainTextBox.MaxLength = 255
        Me.SeventhDomainTextBox.Name = StringTable.op(-1683167599)
        Me.SeventhDomainTextBox.Size = New System.Drawing.Size(305, 20)
        Me.SeventhDomainTextBox.TabIndex = 2
        Me.EighthDomainTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EighthDomainTextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.EighthDomainTextBox.Location = New System.Drawing.Point(91, 49)
        Me.EighthDomainTextBox.Margin = New System.Windows.Forms.Padding(3, 13, 3, 3)
        Me.EighthDomainTextBox.MaxLength = 255
        Me.EighthDomainTextBox.Name = StringTable.op(-1683167584)
        Me.EighthDomainTextBox.Size = New System.Drawing.Size(305, 20)
        Me.EighthDomainTextBox.TabIndex = 3
        ListLabel.AutoSize = True
        ListLabel.Location = New System.Drawing.Point(53, 126)
        ListLabel.Margin = New System.Windows.Forms.Padding(3, 16, 3, 0)
        ListLabel.Name = StringTable.op(-1683167565)
        ListLabel.Size = New System.Drawing.Size(137, 13)
        ListLabel.TabIndex = 2
        ListLabel.Text = StringTable.op(-1683167547)
        ListPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ListPanel.ColumnCount = 2
        ListPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ListPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        ListPanel.Controls.Add(Me.ThirdCheckedListBox, 0, 0)
        ListPanel.Controls.Add(ListButtonsPanel, 1, 0)
        ListPanel.Location = New System.Drawing.Point(50, 139)
        ListPanel.Margin = New System.Windows.Forms.Padding(0)
        ListPanel.Name = StringTable.op(-1683167519)
        ListPanel.RowCount = 1
        ListPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ListPanel.Size = New System.Drawing.Size(399, 123)
        ListPanel.TabIndex = 3
        Me.ThirdCheckedListBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ThirdCheckedListBox.CheckOnClick = True
        Me.ThirdCheckedListBox.FormattingEnabled = True
        Me.ThirdCheckedListBox.IntegralHeight = False
        Me.ThirdCheckedListBox.Location = New System.Drawing.Point(3, 3)
        Me.ThirdCheckedListBox.Name = StringTable.op(-1683167735)
        Me.ThirdCheckedListBox.Size = New System.Drawing.Size(312, 117)
        Me.ThirdCheckedListBox.TabIndex = 0
        ListButtonsPanel.AutoSize = True
        ListButtonsPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        ListButtonsPanel.ColumnCount = 1
        ListButtonsPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ListButtonsPanel.Controls.Add(Me.ThirdButton, 0, 0)
        ListButtonsPanel.Controls.Add(Me.FourthButton, 0, 1)
        ListButtonsPanel.Location = New System.Drawing.Point(318, 0)
        ListButtonsPanel.Margin = New System.Windows.Forms.Padding(0)
        ListButtonsPanel.Name = StringTable.op(-1683167726)
        ListButtonsPanel.RowCount = 2
        ListButtonsPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        ListButtonsPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        ListButtonsPanel.Size = New System.Drawing.Size(81, 58)
        ListButtonsPanel.TabIndex = 1
        Me.ThirdButton.Location = New System.Drawing.Point(3, 3)
        Me.ThirdButton.Name = StringTable.op(-1683167685)
        Me.ThirdButton.Size = New System.Drawing.Size(75, 23)
        Me.ThirdButton.TabIndex = 0
        Me.ThirdButton.Text = StringTable.op(-1683167443)
        Me.ThirdButton.UseVisualStyleBackColor = True
        Me.FourthButton.Location = New System.Drawing.Point(3, 32)
        Me.FourthButton.Name = StringTable.op(-1683167672)
        Me.FourthButton.Size = New System.Drawing.Size(75, 23)
        Me.FourthButton.TabIndex = 1
        Me.FourthButton.Text = StringTable.op(-1683167413)
        Me.FourthButton.UseVisualStyleBackColor = True
        NameColumnLabel.AutoSize = True
        NameColumnLabel.Location = New System.Drawing.Point(53, 54)
        NameColumnLabel.Margin = New System.Windows.Forms.Padding(3, 16, 3, 0)
        NameColumnLabel.Name = StringTable.op(-1683167658)
        NameColumnLabel.Size = New System.Drawing.Size(186, 13)
        NameColumnLabel.TabIndex = 1
        NameColumnLabel.Text = StringTable.op(-1683167637)
        NumberColumnLabel.AutoSize = True
        NumberColumnLabel.Location = New System.Drawing.Point(384, 54)
        NumberColumnLabel.Margin = New System.Windows.Forms.Padding(13, 16, 3, 0)
        NumberColumnLabel.Name = StringTable.op(-1683167846)
        NumberColumnLabel.Size = New System.Drawing.Size(62, 13)
        NumberColumnLabel.TabIndex = 2
        NumberColumnLabel.Text = StringTable.op(-1683167825)
        RangeStartLabel.AutoSize = True
        RangeStartLabel.Location = New System.Drawing.Point(53, 48)
        RangeStartLabel.Margin = New System.Windows.Forms.Padding(3, 20, 3, 0)
        RangeStartLabel.Name = StringTable.op(-1683167811)
        RangeStartLabel.Size = New System.Drawing.Size(191, 13)
        RangeStartLabel.TabIndex = 1
        RangeStartLabel.Text = StringTable.op(-1683167793)
        RangeEndLabel.AutoSize = True
        RangeEndLabel.Location = New System.Drawing.Point(53, 106)
        RangeEndLabel.Margin = New System.Windows.Forms.Padding(3, 20, 3, 0)
        RangeEndLabel.Name = StringTable.op(-1683167776)
        RangeEndLabel.Size = New System.Drawing.Size(179, 13)
        RangeEndLabel.TabIndex = 2
        RangeEndLabel.Text = StringTable.op(-1683167758)
        Me.EighthLabel.AutoSize = True
        Me.SecondLayoutPanel.SetColumnSpan(Me.EighthLabel, 2)
        Me.EighthLabel.Location = New System.Drawing.Point(53, 15)
        Me.EighthLabel.Margin = New System.Windows.Forms.Padding(3, 0, 3, 10)
        Me.EighthLabel.Name = StringTable.op(-1683167957)
        Me.EighthLabel.Size = New System.Drawing.Size(139, 13)
        Me.EighthLabel.TabIndex = 0
        Me.EighthLabel.Text = StringTable.op(-1683167941)
        Me.SeventhLabel.AutoSize = True
        Me.SeventhLabel.Location = New System.Drawing.Point(53, 15)
        Me.SeventhLabel.Margin = New System.Windows.Forms.Padding(3, 0, 3, 10)
        Me.SeventhLabel.Name = StringTable.op(-1683167911)
        Me.SeventhLabel.Size = New System.Drawing.Size(157, 13)
        Me.SeventhLabel.TabIndex = 0
        Me.SeventhLabel.Text = StringTable.op(-1683167898)
        Me.SixthLabel.AutoSize = True
        Me.SixthLabel.Location = New System.Drawing.Point(53, 15)
        Me.SixthLabel.Margin = New System.Windows.Forms.Padding(3, 0, 3, 10)
        Me.SixthLabel.Name = StringTable.op(-1683168125)
        Me.SixthLabel.Size = New System.Drawing.Size(155, 13)
        Me.SixthLabel.TabIndex = 0
        Me.SixthLabel.Text = StringTable.op(-1683168084)
        Me.SixthLayoutPanel.ColumnCount = 1
        Me.SixthLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.SixthLayoutPanel.Controls.Add(Me.SecondLabel, 0, 0)
        Me.SixthLayoutPanel.Controls.Add(TtlPanel, 0, 1)
        Me.SixthLayoutPanel.Controls.Add(Me.TwelfthLayoutPanel, 0, 4)
        Me.SixthLayoutPanel.Controls.Add(Me.ThirteenthRadioButton, 0, 2)
        Me.SixthLayoutPanel.Controls.Add(Me.FourteenthRadioButton, 0, 3)
        Me.SixthLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SixthLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.SixthLayoutPanel.Name = StringTable.op(-1683168055)
        Me.SixthLayoutPanel.Padding = New System.Windows.Forms.Padding(50, 15, 50, 15)
        Me.SixthLayoutPanel.RowCount = 5
        Me.SixthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.SixthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.SixthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.SixthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.SixthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SixthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.SixthLayoutPanel.Size = New System.Drawing.Size(499, 277)
        Me.SixthLayoutPanel.TabIndex = 0
        Me.SixthLayoutPanel.Visible = False
        Me.SecondLabel.AutoSize = True
        Me.SecondLabel.Location = New System.Drawing.Point(53, 15)
        Me.SecondLabel.Margin = New System.Windows.Forms.Padding(3, 0, 3, 10)
        Me.SecondLabel.Name = StringTable.op(-1683168040)
        Me.SecondLabel.Size = New System.Drawing.Size(102, 13)
        Me.SecondLabel.TabIndex = 0
        Me.SecondLabel.Text = StringTable.op(-1683168023)
        Me.TwelfthLayoutPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TwelfthLayoutPanel.ColumnCount = 2
        Me.TwelfthLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TwelfthLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TwelfthLayoutPanel.Controls.Add(Me.SecondCheckedListBox, 0, 0)
        Me.TwelfthLayoutPanel.Controls.Add(FirstButtonsPanel, 1, 0)
        Me.TwelfthLayoutPanel.Location = New System.Drawing.Point(50, 128)
        Me.TwelfthLayoutPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.TwelfthLayoutPanel.Name = StringTable.op(-1683168242)
        Me.TwelfthLayoutPanel.RowCount = 1
        Me.TwelfthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TwelfthLayoutPanel.Size = New System.Drawing.Size(399, 134)
        Me.TwelfthLayoutPanel.TabIndex = 4
        Me.SecondCheckedListBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SecondCheckedListBox.CheckOnClick = True
        Me.SecondCheckedListBox.Enabled = False
        Me.SecondCheckedListBox.FormattingEnabled = True
        Me.SecondCheckedListBox.IntegralHeight = False
        Me.SecondCheckedListBox.Location = New System.Drawing.Point(23, 3)
        Me.SecondCheckedListBox.Margin = New System.Windows.Forms.Padding(23, 3, 3, 3)
        Me.SecondCheckedListBox.Name = StringTable.op(-1683168234)
        Me.SecondCheckedListBox.Size = New System.Drawing.Size(292, 128)
        Me.SecondCheckedListBox.TabIndex = 0
        Me.ThirteenthRadioButton.AutoSize = True
        Me.ThirteenthRadioButton.Checked = True
        Me.ThirteenthRadioButton.Location = New System.Drawing.Point(53, 88)
        Me.ThirteenthRadioButton.Margin = New System.Windows.Forms.Padding(3, 13, 3, 3)
        Me.ThirteenthRadioButton.Name = StringTable.op(-1683168222)
        Me.ThirteenthRadioButton.Size = New System.Drawing.Size(137, 17)
        Me.ThirteenthRadioButton.TabIndex = 2
        Me.ThirteenthRadioButton.TabStop = True
        Me.ThirteenthRadioButton.Text = StringTable.op(-1683168208)
        Me.ThirteenthRadioButton.UseVisualStyleBackColor = True
        Me.FourteenthRadioButton.AutoSize = True
        Me.FourteenthRadioButton.Location = New System.Drawing.Point(53, 111)
        Me.FourteenthRadioButton.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.FourteenthRadioButton.Name = StringTable.op(-1683168171)
        Me.FourteenthRadioButton.Size = New System.Drawing.Size(124, 17)
        Me.FourteenthRadioButton.TabIndex = 3
        Me.FourteenthRadioButton.TabStop = True
        Me.FourteenthRadioButton.Text = StringTable.op(-1683168160)
        Me.FourteenthRadioButton.UseVisualStyleBackColor = True
        Me.FifthLayoutPanel.ColumnCount = 1
        Me.FifthLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.FifthLayoutPanel.Controls.Add(Me.SeventhLabel, 0, 0)
        Me.FifthLayoutPanel.Controls.Add(FirstDomainLabel, 0, 1)
        Me.FifthLayoutPanel.Controls.Add(Me.FirstDomainTextBox, 0, 2)
        Me.FifthLayoutPanel.Controls.Add(SecondDomainLabel, 0, 3)
        Me.FifthLayoutPanel.Controls.Add(Me.SecondDomainTextBox, 0, 4)
        Me.FifthLayoutPanel.Controls.Add(Me.ThirdDomainTextBox, 0, 5)
        Me.FifthLayoutPanel.Controls.Add(Me.FourthDomainTextBox, 0, 6)
        Me.FifthLayoutPanel.Controls.Add(Me.GetNameTextBox, 0, 7)
        Me.FifthLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FifthLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.FifthLayoutPanel.Name = StringTable.op(-1683166329)
        Me.FifthLayoutPanel.Padding = New System.Windows.Forms.Padding(50, 15, 50, 15)
        Me.FifthLayoutPanel.RowCount = 8
        Me.FifthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FifthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FifthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FifthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FifthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FifthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FifthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FifthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FifthLayoutPanel.Size = New System.Drawing.Size(499, 277)
        Me.FifthLayoutPanel.TabIndex = 1
        Me.FifthLayoutPanel.Visible = False
        Me.FirstDomainTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FirstDomainTextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.FirstDomainTextBox.Location = New System.Drawing.Point(53, 62)
        Me.FirstDomainTextBox.MaxLength = 255
        Me.FirstDomainTextBox.Name = StringTable.op(-1683166314)
        Me.FirstDomainTextBox.Size = New System.Drawing.Size(393, 20)
        Me.FirstDomainTextBox.TabIndex = 2
        Me.SecondDomainTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SecondDomainTextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.SecondDomainTextBox.Location = New System.Drawing.Point(53, 109)
        Me.SecondDomainTextBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 8)
        Me.SecondDomainTextBox.MaxLength = 255
        Me.SecondDomainTextBox.Name = StringTable.op(-1683166296)
        Me.SecondDomainTextBox.Size = New System.Drawing.Size(393, 20)
        Me.SecondDomainTextBox.TabIndex = 4
        Me.ThirdDomainTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ThirdDomainTextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.ThirdDomainTextBox.Location = New System.Drawing.Point(53, 140)
        Me.ThirdDomainTextBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 8)
        Me.ThirdDomainTextBox.MaxLength = 255
        Me.ThirdDomainTextBox.Name = StringTable.op(-1683166278)
        Me.ThirdDomainTextBox.Size = New System.Drawing.Size(393, 20)
        Me.ThirdDomainTextBox.TabIndex = 7
        Me.FourthDomainTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FourthDomainTextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.FourthDomainTextBox.Location = New System.Drawing.Point(53, 171)
        Me.FourthDomainTextBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 8)
        Me.FourthDomainTextBox.MaxLength = 255
        Me.FourthDomainTextBox.Name = StringTable.op(-1683166260)
        Me.FourthDomainTextBox.Size = New System.Drawing.Size(393, 20)
        Me.FourthDomainTextBox.TabIndex = 10
        Me.GetNameTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GetNameTextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.GetNameTextBox.Location = New System.Drawing.Point(53, 202)
        Me.GetNameTextBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 8)
        Me.GetNameTextBox.MaxLength = 255
        Me.GetNameTextBox.Name = StringTable.op(-1683166242)
        Me.GetNameTextBox.Size = New System.Drawing.Size(393, 20)
        Me.GetNameTextBox.TabIndex = 11
        Me.FourthLayoutPanel.ColumnCount = 2
        Me.FourthLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.FourthLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FourthLayoutPanel.Controls.Add(Me.FourthLabel, 0, 0)
        Me.FourthLayoutPanel.Controls.Add(Me.FifthDomainTextBox, 0, 2)
        Me.FourthLayoutPanel.Controls.Add(Me.FirstCheckBox, 0, 1)
        Me.FourthLayoutPanel.Controls.Add(Me.SecondCheckBox, 0, 3)
        Me.FourthLayoutPanel.Controls.Add(Me.SixthDomainTextBox, 0, 4)
        Me.FourthLayoutPanel.Controls.Add(Me.SecondTtlControl, 1, 5)
        Me.FourthLayoutPanel.Controls.Add(Me.ThirdTtlControl, 1, 6)
        Me.FourthLayoutPanel.Controls.Add(Me.FourthTtlControl, 1, 7)
        Me.FourthLayoutPanel.Controls.Add(Me.FifthTtlControl, 1, 8)
        Me.FourthLayoutPanel.Controls.Add(Me.ThirdCheckBox, 0, 5)
        Me.FourthLayoutPanel.Controls.Add(Me.FourthCheckBox, 0, 6)
        Me.FourthLayoutPanel.Controls.Add(Me.FifthCheckBox, 0, 7)
        Me.FourthLayoutPanel.Controls.Add(Me.SixthCheckBox, 0, 8)
        Me.FourthLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FourthLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.FourthLayoutPanel.Name = StringTable.op(-1683166256)
        Me.FourthLayoutPanel.Padding = New System.Windows.Forms.Padding(50, 15, 50, 15)
        Me.FourthLayoutPanel.RowCount = 9
        Me.FourthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FourthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FourthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FourthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FourthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FourthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FourthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FourthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FourthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FourthLayoutPanel.Size = New System.Drawing.Size(499, 277)
        Me.FourthLayoutPanel.TabIndex = 2
        Me.FourthLayoutPanel.Visible = False
        Me.FourthLabel.AutoSize = True
        Me.FourthLayoutPanel.SetColumnSpan(Me.FourthLabel, 2)
        Me.FourthLabel.Location = New System.Drawing.Point(53, 15)
        Me.FourthLabel.Margin = New System.Windows.Forms.Padding(3, 0, 3, 5)
        Me.FourthLabel.Name = StringTable.op(-1683166237)
        Me.FourthLabel.Size = New System.Drawing.Size(292, 13)
        Me.FourthLabel.TabIndex = 0
        Me.FourthLabel.Text = StringTable.op(-1683166224)
        Me.FifthDomainTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FifthDomainTextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.FourthLayoutPanel.SetColumnSpan(Me.FifthDomainTextBox, 2)
        Me.FifthDomainTextBox.Location = New System.Drawing.Point(73, 58)
        Me.FifthDomainTextBox.Margin = New System.Windows.Forms.Padding(23, 0, 3, 3)
        Me.FifthDomainTextBox.MaxLength = 255
        Me.FifthDomainTextBox.Name = StringTable.op(-1683166415)
        Me.FifthDomainTextBox.Size = New System.Drawing.Size(373, 20)
        Me.FifthDomainTextBox.TabIndex = 2
        Me.FirstCheckBox.AutoSize = True
        Me.FirstCheckBox.Checked = True
        Me.FirstCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.FourthLayoutPanel.SetColumnSpan(Me.FirstCheckBox, 2)
        Me.FirstCheckBox.Location = New System.Drawing.Point(53, 41)
        Me.FirstCheckBox.Margin = New System.Windows.Forms.Padding(3, 8, 3, 0)
        Me.FirstCheckBox.Name = StringTable.op(-1683166369)
        Me.FirstCheckBox.Size = New System.Drawing.Size(201, 17)
        Me.FirstCheckBox.TabIndex = 1
        Me.FirstCheckBox.Text = StringTable.op(-1683166355)
        Me.FirstCheckBox.UseVisualStyleBackColor = True
        Me.SecondCheckBox.AutoSize = True
        Me.SecondCheckBox.Checked = True
        Me.SecondCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.FourthLayoutPanel.SetColumnSpan(Me.SecondCheckBox, 2)
        Me.SecondCheckBox.Location = New System.Drawing.Point(53, 89)
        Me.SecondCheckBox.Margin = New System.Windows.Forms.Padding(3, 8, 3, 0)
        Me.SecondCheckBox.Name = StringTable.op(-1683166589)
        Me.SecondCheckBox.Size = New System.Drawing.Size(277, 17)
        Me.SecondCheckBox.TabIndex = 3
        Me.SecondCheckBox.Text = StringTable.op(-1683166575)
        Me.SecondCheckBox.UseVisualStyleBackColor = True
        Me.SixthDomainTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SixthDomainTextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.FourthLayoutPanel.SetColumnSpan(Me.SixthDomainTextBox, 2)
        Me.SixthDomainTextBox.Email = True
        Me.SixthDomainTextBox.Location = New System.Drawing.Point(73, 106)
        Me.SixthDomainTextBox.Margin = New System.Windows.Forms.Padding(23, 0, 3, 3)
        Me.SixthDomainTextBox.MaxLength = 255
        Me.SixthDomainTextBox.Name = StringTable.op(-1683166510)
        Me.SixthDomainTextBox.Size = New System.Drawing.Size(373, 20)
        Me.SixthDomainTextBox.TabIndex = 4
        Me.SecondTtlControl.AutoSize = True
        Me.SecondTtlControl.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.SecondTtlControl.BackColor = System.Drawing.Color.Transparent
        Me.SecondTtlControl.Location = New System.Drawing.Point(162, 137)
        Me.SecondTtlControl.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.SecondTtlControl.Name = StringTable.op(-1683166496)
        Me.SecondTtlControl.ReadOnly = False
        Me.SecondTtlControl.Size = New System.Drawing.Size(156, 21)
        Me.SecondTtlControl.TabIndex = 6
        Me.SecondTtlControl.Value = 500
        Me.ThirdTtlControl.AutoSize = True
        Me.ThirdTtlControl.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ThirdTtlControl.BackColor = System.Drawing.Color.Transparent
        Me.ThirdTtlControl.Location = New System.Drawing.Point(162, 169)
        Me.ThirdTtlControl.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.ThirdTtlControl.Name = StringTable.op(-1683166708)
        Me.ThirdTtlControl.ReadOnly = False
        Me.ThirdTtlControl.Size = New System.Drawing.Size(156, 21)
        Me.ThirdTtlControl.TabIndex = 8
        Me.ThirdTtlControl.Value = 500
        Me.FourthTtlControl.AutoSize = True
        Me.FourthTtlControl.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FourthTtlControl.BackColor = System.Drawing.Color.Transparent
        Me.FourthTtlControl.Location = New System.Drawing.Point(162, 201)
        Me.FourthTtlControl.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.FourthTtlControl.Name = StringTable.op(-1683166694)
        Me.FourthTtlControl.ReadOnly = False
        Me.FourthTtlControl.Size = New System.Drawing.Size(156, 21)
        Me.FourthTtlControl.TabIndex = 10
        Me.FourthTtlControl.Value = 500
        Me.FifthTtlControl.AutoSize = True
        Me.FifthTtlControl.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FifthTtlControl.BackColor = System.Drawing.Color.Transparent
        Me.FifthTtlControl.Location = New System.Drawing.Point(162, 233)
        Me.FifthTtlControl.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.FifthTtlControl.Name = StringTable.op(-1683166679)
        Me.FifthTtlControl.ReadOnly = False
        Me.FifthTtlControl.Size = New System.Drawing.Size(156, 21)
        Me.FifthTtlControl.TabIndex = 12
        Me.FifthTtlControl.Value = 500
        Me.ThirdCheckBox.AutoSize = True
        Me.ThirdCheckBox.Checked = True
        Me.ThirdCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ThirdCheckBox.Location = New System.Drawing.Point(53, 139)
        Me.ThirdCheckBox.Margin = New System.Windows.Forms.Padding(3, 10, 3, 3)
        Me.ThirdCheckBox.Name = StringTable.op(-1683166667)
        Me.ThirdCheckBox.Size = New System.Drawing.Size(103, 17)
        Me.ThirdCheckBox.TabIndex = 5
        Me.ThirdCheckBox.Text = StringTable.op(-1683166655)
        Me.ThirdCheckBox.UseVisualStyleBackColor = True
        Me.FourthCheckBox.AutoSize = True
        Me.FourthCheckBox.Checked = True
        Me.FourthCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.FourthCheckBox.Location = New System.Drawing.Point(53, 171)
        Me.FourthCheckBox.Margin = New System.Windows.Forms.Padding(3, 10, 3, 3)
        Me.FourthCheckBox.Name = StringTable.op(-1683166615)
        Me.FourthCheckBox.Size = New System.Drawing.Size(91, 17)
        Me.FourthCheckBox.TabIndex = 7
        Me.FourthCheckBox.Text = StringTable.op(-1683166601)
        Me.FourthCheckBox.UseVisualStyleBackColor = True
        Me.FifthCheckBox.AutoSize = True
        Me.FifthCheckBox.Checked = True
        Me.FifthCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.FifthCheckBox.Location = New System.Drawing.Point(53, 203)
        Me.FifthCheckBox.Margin = New System.Windows.Forms.Padding(3, 10, 3, 3)
        Me.FifthCheckBox.Name = StringTable.op(-1683166847)
        Me.FifthCheckBox.Size = New System.Drawing.Size(80, 17)
        Me.FifthCheckBox.TabIndex = 9
        Me.FifthCheckBox.Text = StringTable.op(-1683166804)
        Me.FifthCheckBox.UseVisualStyleBackColor = True
        Me.SixthCheckBox.AutoSize = True
        Me.SixthCheckBox.Checked = True
        Me.SixthCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.SixthCheckBox.Location = New System.Drawing.Point(53, 235)
        Me.SixthCheckBox.Margin = New System.Windows.Forms.Padding(3, 10, 3, 3)
        Me.SixthCheckBox.Name = StringTable.op(-1683166789)
        Me.SixthCheckBox.Size = New System.Drawing.Size(93, 17)
        Me.SixthCheckBox.TabIndex = 11
        Me.SixthCheckBox.Text = StringTable.op(-1683166777)
        Me.SixthCheckBox.UseVisualStyleBackColor = True
        Me.ThirdLayoutPanel.ColumnCount = 1
        Me.ThirdLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ThirdLayoutPanel.Controls.Add(Me.SixthLabel, 0, 0)
        Me.ThirdLayoutPanel.Controls.Add(OptionsLabel, 0, 1)
        Me.ThirdLayoutPanel.Controls.Add(Me.SixthRadioButton, 0, 2)
        Me.ThirdLayoutPanel.Controls.Add(Me.SeventhRadioButton, 0, 3)
        Me.ThirdLayoutPanel.Controls.Add(Me.EighthRadioButton, 0, 4)
        Me.ThirdLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ThirdLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.ThirdLayoutPanel.Name = StringTable.op(-1683166766)
        Me.ThirdLayoutPanel.Padding = New System.Windows.Forms.Padding(50, 15, 50, 15)
        Me.ThirdLayoutPanel.RowCount = 5
        Me.ThirdLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.ThirdLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.ThirdLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.ThirdLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.ThirdLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ThirdLayoutPanel.Size = New System.Drawing.Size(499, 277)
        Me.ThirdLayoutPanel.TabIndex = 3
        Me.ThirdLayoutPanel.Visible = False
        Me.SixthRadioButton.AutoSize = True
        Me.SixthRadioButton.Checked = True
        Me.SixthRadioButton.Location = New System.Drawing.Point(53, 75)
        Me.SixthRadioButton.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.SixthRadioButton.Name = StringTable.op(-1683166751)
        Me.SixthRadioButton.Size = New System.Drawing.Size(279, 17)
        Me.SixthRadioButton.TabIndex = 2
        Me.SixthRadioButton.TabStop = True
        Me.SixthRadioButton.Text = StringTable.op(-1683166970)
        Me.SixthRadioButton.UseVisualStyleBackColor = True
        Me.SeventhRadioButton.AutoSize = True
        Me.SeventhRadioButton.Location = New System.Drawing.Point(53, 103)
        Me.SeventhRadioButton.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.SeventhRadioButton.Name = StringTable.op(-1683166900)
        Me.SeventhRadioButton.Size = New System.Drawing.Size(147, 17)
        Me.SeventhRadioButton.TabIndex = 3
        Me.SeventhRadioButton.Text = StringTable.op(-1683166892)
        Me.SeventhRadioButton.UseVisualStyleBackColor = True
        Me.EighthRadioButton.AutoSize = True
        Me.EighthRadioButton.Location = New System.Drawing.Point(53, 131)
        Me.EighthRadioButton.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.EighthRadioButton.Name = StringTable.op(-1683166858)
        Me.EighthRadioButton.Size = New System.Drawing.Size(82, 17)
        Me.EighthRadioButton.TabIndex = 4
        Me.EighthRadioButton.Text = StringTable.op(-1683167073)
        Me.EighthRadioButton.UseVisualStyleBackColor = True
        Me.SecondLayoutPanel.ColumnCount = 2
        Me.SecondLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.SecondLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SecondLayoutPanel.Controls.Add(Me.EighthLabel, 0, 0)
        Me.SecondLayoutPanel.Controls.Add(PrimaryIpLabel, 0, 1)
        Me.SecondLayoutPanel.Controls.Add(SecondaryIpLabel, 0, 2)
        Me.SecondLayoutPanel.Controls.Add(Me.GetPrimaryIp, 1, 1)
        Me.SecondLayoutPanel.Controls.Add(Me.GetSecondaryIp, 1, 2)
        Me.SecondLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SecondLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.SecondLayoutPanel.Name = StringTable.op(-1683167059)
        Me.SecondLayoutPanel.Padding = New System.Windows.Forms.Padding(50, 15, 50, 15)
        Me.SecondLayoutPanel.RowCount = 3
        Me.SecondLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.SecondLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.SecondLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SecondLayoutPanel.Size = New System.Drawing.Size(499, 277)
        Me.SecondLayoutPanel.TabIndex = 0
        Me.SecondLayoutPanel.Visible = False
        Me.GetPrimaryIp.AutoSize = True
        Me.GetPrimaryIp.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GetPrimaryIp.Location = New System.Drawing.Point(142, 51)
        Me.GetPrimaryIp.Margin = New System.Windows.Forms.Padding(3, 13, 3, 3)
        Me.GetPrimaryIp.Name = StringTable.op(-1683167041)
        Me.GetPrimaryIp.Size = New System.Drawing.Size(281, 22)
        Me.GetPrimaryIp.TabIndex = 2
        Me.GetSecondaryIp.AutoSize = True
        Me.GetSecondaryIp.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GetSecondaryIp.Location = New System.Drawing.Point(142, 89)
        Me.GetSecondaryIp.Margin = New System.Windows.Forms.Padding(3, 13, 3, 3)
        Me.GetSecondaryIp.Name = StringTable.op(-1683167028)
        Me.GetSecondaryIp.Size = New System.Drawing.Size(281, 22)
        Me.GetSecondaryIp.TabIndex = 4
        Me.TopLayoutPanel.ColumnCount = 1
        Me.TopLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TopLayoutPanel.Controls.Add(Me.TopLabel, 0, 0)
        Me.TopLayoutPanel.Controls.Add(Me.TopRadioButton, 0, 1)
        Me.TopLayoutPanel.Controls.Add(Me.NinthRadioButton, 0, 2)
        Me.TopLayoutPanel.Controls.Add(Me.FifthRadioButton, 0, 3)
        Me.TopLayoutPanel.Controls.Add(Me.ThirdRadioButton, 0, 7)
        Me.TopLayoutPanel.Controls.Add(Me.TenthRadioButton, 0, 4)
        Me.TopLayoutPanel.Controls.Add(Me.SecondRadioButton, 0, 5)
        Me.TopLayoutPanel.Controls.Add(Me.FourthRadioButton, 0, 6)
        Me.TopLayoutPanel.Controls.Add(Me.GetLastRadio, 0, 8)
        Me.TopLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TopLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.TopLayoutPanel.Name = StringTable.op(-1683167011)
        Me.TopLayoutPanel.Padding = New System.Windows.Forms.Padding(50, 15, 50, 15)
        Me.TopLayoutPanel.RowCount = 10
        Me.TopLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TopLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TopLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TopLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TopLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TopLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TopLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TopLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TopLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TopLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TopLayoutPanel.Size = New System.Drawing.Size(499, 277)
        Me.TopLayoutPanel.TabIndex = 5
        Me.TopLayoutPanel.Visible = False
        Me.TopLabel.AutoSize = True
        Me.TopLabel.Location = New System.Drawing.Point(53, 15)
        Me.TopLabel.Name = StringTable.op(-1683168955)
        Me.TopLabel.Size = New System.Drawing.Size(261, 13)
        Me.TopLabel.TabIndex = 0
        Me.TopLabel.Text = StringTable.op(-1683166995)
        Me.TopRadioButton.AutoSize = True
        Me.TopRadioButton.Location = New System.Drawing.Point(53, 36)
        Me.TopRadioButton.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.TopRadioButton.Name = StringTable.op(-1683167213)
        Me.TopRadioButton.Size = New System.Drawing.Size(157, 17)
        Me.TopRadioButton.TabIndex = 1
        Me.TopRadioButton.TabStop = True
        Me.TopRadioButton.Text = StringTable.op(-1683167941)
        Me.TopRadioButton.UseVisualStyleBackColor = True
        Me.NinthRadioButton.AutoSize = True
        Me.NinthRadioButton.Location = New System.Drawing.Point(53, 64)
        Me.NinthRadioButton.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.NinthRadioButton.Name = StringTable.op(-1683167199)
        Me.NinthRadioButton.Size = New System.Drawing.Size(156, 17)
        Me.NinthRadioButton.TabIndex = 2
        Me.NinthRadioButton.TabStop = True
        Me.NinthRadioButton.Text = StringTable.op(-1683167155)
        Me.NinthRadioButton.UseVisualStyleBackColor = True
        Me.FifthRadioButton.AutoSize = True
        Me.FifthRadioButton.Location = New System.Drawing.Point(53, 92)
        Me.FifthRadioButton.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.FifthRadioButton.Name = StringTable.op(-1683167126)
        Me.FifthRadioButton.Size = New System.Drawing.Size(247, 17)
        Me.FifthRadioButton.TabIndex = 3
        Me.FifthRadioButton.TabStop = True
        Me.FifthRadioButton.Text = StringTable.op(-1683167111)
        Me.FifthRadioButton.UseVisualStyleBackColor = True
        Me.ThirdRadioButton.AutoSize = True
        Me.ThirdRadioButton.Location = New System.Drawing.Point(53, 204)
        Me.ThirdRadioButton.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.ThirdRadioButton.Name = StringTable.op(-1683165273)
        Me.ThirdRadioButton.Size = New System.Drawing.Size(226, 17)
        Me.ThirdRadioButton.TabIndex = 7
        Me.ThirdRadioButton.TabStop = True
        Me.ThirdRadioButton.Text = StringTable.op(-1683165234)
        Me.ThirdRadioButton.UseVisualStyleBackColor = True
        Me.TenthRadioButton.AutoSize = True
        Me.TenthRadioButton.Location = New System.Drawing.Point(53, 120)
        Me.TenthRadioButton.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.TenthRadioButton.Name = StringTable.op(-1683165215)
        Me.TenthRadioButton.Size = New System.Drawing.Size(216, 17)
        Me.TenthRadioButton.TabIndex = 4
        Me.TenthRadioButton.TabStop = True
        Me.TenthRadioButton.Text = StringTable.op(-1683165425)
        Me.TenthRadioButton.UseVisualStyleBackColor = True
        Me.SecondRadioButton.AutoSize = True
        Me.SecondRadioButton.Location = New System.Drawing.Point(53, 148)
        Me.SecondRadioButton.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.SecondRadioButton.Name = StringTable.op(-1683165407)
        Me.SecondRadioButton.Size = New System.Drawing.Size(260, 17)
        Me.SecondRadioButton.TabIndex = 5
        Me.SecondRadioButton.TabStop = True
        Me.SecondRadioButton.Text = StringTable.op(-1683165364)
        Me.SecondRadioButton.UseVisualStyleBackColor = True
        Me.FourthRadioButton.AutoSize = True
        Me.FourthRadioButton.Location = New System.Drawing.Point(53, 176)
        Me.FourthRadioButton.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.FourthRadioButton.Name = StringTable.op(-1683165320)
        Me.FourthRadioButton.Size = New System.Drawing.Size(198, 17)
        Me.FourthRadioButton.TabIndex = 6
        Me.FourthRadioButton.TabStop = True
        Me.FourthRadioButton.Text = StringTable.op(-1683165561)
        Me.FourthRadioButton.UseVisualStyleBackColor = True
        Me.GetLastRadio.AutoSize = True
        Me.GetLastRadio.Location = New System.Drawing.Point(53, 232)
        Me.GetLastRadio.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.GetLastRadio.Name = StringTable.op(-1683165507)
        Me.GetLastRadio.Size = New System.Drawing.Size(305, 17)
        Me.GetLastRadio.TabIndex = 8
        Me.GetLastRadio.TabStop = True
        Me.GetLastRadio.Text = StringTable.op(-1683165497)
        Me.GetLastRadio.UseVisualStyleBackColor = True
        Me.TenthLayoutPanel.ColumnCount = 1
        Me.TenthLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TenthLayoutPanel.Controls.Add(Me.FifthLabel, 0, 0)
        Me.TenthLayoutPanel.Controls.Add(Me.ThirteenthLayoutPanel, 0, 3)
        Me.TenthLayoutPanel.Controls.Add(Me.EleventhRadioButton, 0, 1)
        Me.TenthLayoutPanel.Controls.Add(Me.TwelfthRadioButton, 0, 2)
        Me.TenthLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TenthLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.TenthLayoutPanel.Name = StringTable.op(-1683165690)
        Me.TenthLayoutPanel.Padding = New System.Windows.Forms.Padding(50, 15, 50, 15)
        Me.TenthLayoutPanel.RowCount = 4
        Me.TenthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TenthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TenthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TenthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TenthLayoutPanel.Size = New System.Drawing.Size(499, 277)
        Me.TenthLayoutPanel.TabIndex = 6
        Me.TenthLayoutPanel.Visible = False
        Me.FifthLabel.AutoSize = True
        Me.FifthLabel.Location = New System.Drawing.Point(53, 15)
        Me.FifthLabel.Name = StringTable.op(-1683165673)
        Me.FifthLabel.Size = New System.Drawing.Size(45, 13)
        Me.FifthLabel.TabIndex = 0
        Me.FifthLabel.Text = StringTable.op(-1683165662)
        Me.ThirteenthLayoutPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ThirteenthLayoutPanel.ColumnCount = 2
        Me.ThirteenthLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ThirteenthLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.ThirteenthLayoutPanel.Controls.Add(Me.FirstCheckedListBox, 0, 0)
        Me.ThirteenthLayoutPanel.Controls.Add(Me.EleventhLayoutPanel, 1, 0)
        Me.ThirteenthLayoutPanel.Location = New System.Drawing.Point(50, 81)
        Me.ThirteenthLayoutPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.ThirteenthLayoutPanel.Name = StringTable.op(-1683165644)
        Me.ThirteenthLayoutPanel.RowCount = 1
        Me.ThirteenthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ThirteenthLayoutPanel.Size = New System.Drawing.Size(399, 181)
        Me.ThirteenthLayoutPanel.TabIndex = 7
        Me.FirstCheckedListBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FirstCheckedListBox.CheckOnClick = True
        Me.FirstCheckedListBox.Enabled = False
        Me.FirstCheckedListBox.FormattingEnabled = True
        Me.FirstCheckedListBox.IntegralHeight = False
        Me.FirstCheckedListBox.Location = New System.Drawing.Point(23, 3)
        Me.FirstCheckedListBox.Margin = New System.Windows.Forms.Padding(23, 3, 3, 3)
        Me.FirstCheckedListBox.Name = StringTable.op(-1683165604)
        Me.FirstCheckedListBox.Size = New System.Drawing.Size(292, 175)
        Me.FirstCheckedListBox.TabIndex = 0
        Me.EleventhLayoutPanel.AutoSize = True
        Me.EleventhLayoutPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.EleventhLayoutPanel.ColumnCount = 1
        Me.EleventhLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.EleventhLayoutPanel.Controls.Add(Me.CheckAllButton, 0, 0)
        Me.EleventhLayoutPanel.Controls.Add(Me.UncheckAllButton, 0, 1)
        Me.EleventhLayoutPanel.Location = New System.Drawing.Point(318, 0)
        Me.EleventhLayoutPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.EleventhLayoutPanel.Name = StringTable.op(-1683165585)
        Me.EleventhLayoutPanel.RowCount = 2
        Me.EleventhLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.EleventhLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.EleventhLayoutPanel.Size = New System.Drawing.Size(81, 58)
        Me.EleventhLayoutPanel.TabIndex = 6
        Me.CheckAllButton.Enabled = False
        Me.CheckAllButton.Location = New System.Drawing.Point(3, 3)
        Me.CheckAllButton.Name = StringTable.op(-1683165577)
        Me.CheckAllButton.Size = New System.Drawing.Size(75, 23)
        Me.CheckAllButton.TabIndex = 0
        Me.CheckAllButton.Text = StringTable.op(-1683167443)
        Me.CheckAllButton.UseVisualStyleBackColor = True
        Me.UncheckAllButton.Enabled = False
        Me.UncheckAllButton.Location = New System.Drawing.Point(3, 32)
        Me.UncheckAllButton.Name = StringTable.op(-1683165819)
        Me.UncheckAllButton.Size = New System.Drawing.Size(75, 23)
        Me.UncheckAllButton.TabIndex = 1
        Me.UncheckAllButton.Text = StringTable.op(-1683167413)
        Me.UncheckAllButton.UseVisualStyleBackColor = True
        Me.EleventhRadioButton.AutoSize = True
        Me.EleventhRadioButton.Checked = True
        Me.EleventhRadioButton.Location = New System.Drawing.Point(53, 41)
        Me.EleventhRadioButton.Margin = New System.Windows.Forms.Padding(3, 13, 3, 3)
        Me.EleventhRadioButton.Name = StringTable.op(-1683165808)
        Me.EleventhRadioButton.Size = New System.Drawing.Size(122, 17)
        Me.EleventhRadioButton.TabIndex = 1
        Me.EleventhRadioButton.TabStop = True
        Me.EleventhRadioButton.Text = StringTable.op(-1683165764)
        Me.EleventhRadioButton.UseVisualStyleBackColor = True
        Me.TwelfthRadioButton.AutoSize = True
        Me.TwelfthRadioButton.Location = New System.Drawing.Point(53, 64)
        Me.TwelfthRadioButton.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.TwelfthRadioButton.Name = StringTable.op(-1683165757)
        Me.TwelfthRadioButton.Size = New System.Drawing.Size(158, 17)
        Me.TwelfthRadioButton.TabIndex = 2
        Me.TwelfthRadioButton.Text = StringTable.op(-1683165716)
        Me.TwelfthRadioButton.UseVisualStyleBackColor = True
        Me.NinthLayoutPanel.ColumnCount = 1
        Me.NinthLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.NinthLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.NinthLayoutPanel.Controls.Add(Me.NinthLabel, 0, 0)
        Me.NinthLayoutPanel.Controls.Add(DomainFieldsPanel, 0, 1)
        Me.NinthLayoutPanel.Controls.Add(ListLabel, 0, 2)
        Me.NinthLayoutPanel.Controls.Add(ListPanel, 0, 3)
        Me.NinthLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NinthLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.NinthLayoutPanel.Name = StringTable.op(-1683165942)
        Me.NinthLayoutPanel.Padding = New System.Windows.Forms.Padding(50, 15, 50, 15)
        Me.NinthLayoutPanel.RowCount = 4
        Me.NinthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.NinthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.NinthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.NinthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.NinthLayoutPanel.Size = New System.Drawing.Size(499, 277)
        Me.NinthLayoutPanel.TabIndex = 7
        Me.NinthLayoutPanel.Visible = False
        Me.NinthLabel.AutoSize = True
        Me.NinthLabel.Location = New System.Drawing.Point(53, 15)
        Me.NinthLabel.Margin = New System.Windows.Forms.Padding(3, 0, 3, 10)
        Me.NinthLabel.Name = StringTable.op(-1683165926)
        Me.NinthLabel.Size = New System.Drawing.Size(141, 13)
        Me.NinthLabel.TabIndex = 0
        Me.NinthLabel.Text = StringTable.op(-1683165912)
        Me.EighthLayoutPanel.ColumnCount = 2
        Me.EighthLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.EighthLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.EighthLayoutPanel.Controls.Add(Me.TenthLabel, 0, 0)
        Me.EighthLayoutPanel.Controls.Add(NameColumnLabel, 0, 1)
        Me.EighthLayoutPanel.Controls.Add(NumberColumnLabel, 1, 1)
        Me.EighthLayoutPanel.Controls.Add(Me.NinthDomainTextBox, 0, 2)
        Me.EighthLayoutPanel.Controls.Add(Me.TenthDomainTextBox, 0, 3)
        Me.EighthLayoutPanel.Controls.Add(Me.EleventhDomainTextBox, 0, 4)
        Me.EighthLayoutPanel.Controls.Add(Me.TwelfthDomainTextBox, 0, 5)
        Me.EighthLayoutPanel.Controls.Add(Me.ThirteenthDomainTextBox, 0, 6)
        Me.EighthLayoutPanel.Controls.Add(Me.FirstNumericUpDown, 1, 2)
        Me.EighthLayoutPanel.Controls.Add(Me.SecondNumericUpDown, 1, 3)
        Me.EighthLayoutPanel.Controls.Add(Me.ThirdNumericUpDown, 1, 4)
        Me.EighthLayoutPanel.Controls.Add(Me.FourthNumericUpDown, 1, 5)
        Me.EighthLayoutPanel.Controls.Add(Me.SetTtlSpinner, 1, 6)
        Me.EighthLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EighthLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.EighthLayoutPanel.Name = StringTable.op(-1683165882)
        Me.EighthLayoutPanel.Padding = New System.Windows.Forms.Padding(50, 15, 50, 15)
        Me.EighthLayoutPanel.RowCount = 7
        Me.EighthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.EighthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.EighthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.EighthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.EighthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.EighthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.EighthLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.EighthLayoutPanel.Size = New System.Drawing.Size(499, 277)
        Me.EighthLayoutPanel.TabIndex = 8
        Me.EighthLayoutPanel.Visible = False
        Me.TenthLabel.AutoSize = True
        Me.TenthLabel.Location = New System.Drawing.Point(53, 15)
        Me.TenthLabel.Margin = New System.Windows.Forms.Padding(3, 0, 3, 10)
        Me.TenthLabel.Name = StringTable.op(-1683165864)
        Me.TenthLabel.Size = New System.Drawing.Size(59, 13)
        Me.TenthLabel.TabIndex = 0
        Me.TenthLabel.Text = StringTable.op(-1683165864)
        Me.NinthDomainTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NinthDomainTextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.NinthDomainTextBox.Location = New System.Drawing.Point(53, 70)
        Me.NinthDomainTextBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 8)
        Me.NinthDomainTextBox.MaxLength = 255
        Me.NinthDomainTextBox.Name = StringTable.op(-1683165848)
        Me.NinthDomainTextBox.Size = New System.Drawing.Size(315, 20)
        Me.NinthDomainTextBox.TabIndex = 3
        Me.TenthDomainTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TenthDomainTextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.TenthDomainTextBox.Location = New System.Drawing.Point(53, 101)
        Me.TenthDomainTextBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 8)
        Me.TenthDomainTextBox.MaxLength = 255
        Me.TenthDomainTextBox.Name = StringTable.op(-1683165827)
        Me.TenthDomainTextBox.Size = New System.Drawing.Size(315, 20)
        Me.TenthDomainTextBox.TabIndex = 5
        Me.EleventhDomainTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EleventhDomainTextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.EleventhDomainTextBox.Location = New System.Drawing.Point(53, 132)
        Me.EleventhDomainTextBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 8)
        Me.EleventhDomainTextBox.MaxLength = 255
        Me.EleventhDomainTextBox.Name = StringTable.op(-1683166066)
        Me.EleventhDomainTextBox.Size = New System.Drawing.Size(315, 20)
        Me.EleventhDomainTextBox.TabIndex = 7
        Me.TwelfthDomainTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TwelfthDomainTextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.TwelfthDomainTextBox.Location = New System.Drawing.Point(53, 163)
        Me.TwelfthDomainTextBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 8)
        Me.TwelfthDomainTextBox.MaxLength = 255
        Me.TwelfthDomainTextBox.Name = StringTable.op(-1683166077)
        Me.TwelfthDomainTextBox.Size = New System.Drawing.Size(315, 20)
        Me.TwelfthDomainTextBox.TabIndex = 9
        Me.ThirteenthDomainTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ThirteenthDomainTextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.ThirteenthDomainTextBox.Location = New System.Drawing.Point(53, 194)
        Me.ThirteenthDomainTextBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 8)
        Me.ThirteenthDomainTextBox.MaxLength = 255
        Me.ThirteenthDomainTextBox.Name = StringTable.op(-1683166060)
        Me.ThirteenthDomainTextBox.Size = New System.Drawing.Size(315, 20)
        Me.ThirteenthDomainTextBox.TabIndex = 11
        Me.FirstNumericUpDown.Location = New System.Drawing.Point(384, 70)
        Me.FirstNumericUpDown.Margin = New System.Windows.Forms.Padding(13, 3, 3, 3)
        Me.FirstNumericUpDown.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.FirstNumericUpDown.Name = StringTable.op(-1683166039)
        Me.FirstNumericUpDown.Size = New System.Drawing.Size(62, 20)
        Me.FirstNumericUpDown.TabIndex = 4
        Me.FirstNumericUpDown.Value = New Decimal(New Integer() {10, 0, 0, 0})
        Me.SecondNumericUpDown.Location = New System.Drawing.Point(384, 101)
        Me.SecondNumericUpDown.Margin = New System.Windows.Forms.Padding(13, 3, 3, 3)
        Me.SecondNumericUpDown.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.SecondNumericUpDown.Name = StringTable.op(-1683166022)
        Me.SecondNumericUpDown.Size = New System.Drawing.Size(62, 20)
        Me.SecondNumericUpDown.TabIndex = 6
        Me.SecondNumericUpDown.Value = New Decimal(New Integer() {20, 0, 0, 0})
        Me.ThirdNumericUpDown.Location = New System.Drawing.Point(384, 132)
        Me.ThirdNumericUpDown.Margin = New System.Windows.Forms.Padding(13, 3, 3, 3)
        Me.ThirdNumericUpDown.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.ThirdNumericUpDown.Name = StringTable.op(-1683166001)
        Me.ThirdNumericUpDown.Size = New System.Drawing.Size(62, 20)
        Me.ThirdNumericUpDown.TabIndex = 8
        Me.ThirdNumericUpDown.Value = New Decimal(New Integer() {30, 0, 0, 0})
        Me.FourthNumericUpDown.Location = New System.Drawing.Point(384, 163)
        Me.FourthNumericUpDown.Margin = New System.Windows.Forms.Padding(13, 3, 3, 3)
        Me.FourthNumericUpDown.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.FourthNumericUpDown.Name = StringTable.op(-1683166016)
        Me.FourthNumericUpDown.Size = New System.Drawing.Size(62, 20)
        Me.FourthNumericUpDown.TabIndex = 10
        Me.FourthNumericUpDown.Value = New Decimal(New Integer() {40, 0, 0, 0})
        Me.SetTtlSpinner.Location = New System.Drawing.Point(384, 194)
        Me.SetTtlSpinner.Margin = New System.Windows.Forms.Padding(13, 3, 3, 3)
        Me.SetTtlSpinner.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.SetTtlSpinner.Name = StringTable.op(-1683165995)
        Me.SetTtlSpinner.Size = New System.Drawing.Size(62, 20)
        Me.SetTtlSpinner.TabIndex = 12
        Me.SetTtlSpinner.Value = New Decimal(New Integer() {50, 0, 0, 0})
        Me.SeventhLayoutPanel.ColumnCount = 1
        Me.SeventhLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SeventhLayoutPanel.Controls.Add(Me.GetSelectionLabel, 0, 0)
        Me.SeventhLayoutPanel.Controls.Add(RangeStartLabel, 0, 1)
        Me.SeventhLayoutPanel.Controls.Add(RangeEndLabel, 0, 3)
        Me.SeventhLayoutPanel.Controls.Add(Me.GetRangeStartIp, 0, 2)
        Me.SeventhLayoutPanel.Controls.Add(Me.GetRangeEndIp, 0, 4)
        Me.SeventhLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SeventhLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.SeventhLayoutPanel.Name = StringTable.op(-1683165978)
        Me.SeventhLayoutPanel.Padding = New System.Windows.Forms.Padding(50, 15, 50, 15)
        Me.SeventhLayoutPanel.RowCount = 5
        Me.SeventhLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.SeventhLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.SeventhLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.SeventhLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.SeventhLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SeventhLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.SeventhLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.SeventhLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.SeventhLayoutPanel.Size = New System.Drawing.Size(499, 277)
        Me.SeventhLayoutPanel.TabIndex = 9
        Me.SeventhLayoutPanel.Visible = False
        Me.GetSelectionLabel.AutoSize = True
        Me.GetSelectionLabel.Location = New System.Drawing.Point(53, 15)
        Me.GetSelectionLabel.Name = StringTable.op(-1683165964)
        Me.GetSelectionLabel.Size = New System.Drawing.Size(287, 13)
        Me.GetSelectionLabel.TabIndex = 0
        Me.GetSelectionLabel.Text = StringTable.op(-1683165497)
        Me.GetRangeStartIp.AutoSize = True
        Me.GetRangeStartIp.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GetRangeStartIp.Location = New System.Drawing.Point(53, 61)
        Me.GetRangeStartIp.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.GetRangeStartIp.Name = StringTable.op(-1683166208)
        Me.GetRangeStartIp.Size = New System.Drawing.Size(281, 22)
        Me.GetRangeStartIp.TabIndex = 3
        Me.GetRangeEndIp.AutoSize = True
        Me.GetRangeEndIp.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GetRangeEndIp.Location = New System.Drawing.Point(53, 119)
        Me.GetRangeEndIp.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.GetRangeEndIp.Name = StringTable.op(-1683166191)
        Me.GetRangeEndIp.Size = New System.Drawing.Size(281, 22)
        Me.GetRangeEndIp.TabIndex = 4
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.CancelButton = Me.CancelDialogButton
        Me.ClientSize = New System.Drawing.Size(499, 387)
        Me.Name = StringTable.op(-1683166146)
        Me.Text = StringTable.op(-1683166160)
        Me.BodyPanel.ResumeLayout(False)
        TtlPanel.ResumeLayout(False)
        TtlPanel.PerformLayout()
        FirstButtonsPanel.ResumeLayout(False)
        DomainFieldsPanel.ResumeLayout(False)
        DomainFieldsPanel.PerformLayout()
        ListPanel.ResumeLayout(False)
        ListPanel.PerformLayout()
        ListButtonsPanel.ResumeLayout(False)
        Me.SixthLayoutPanel.ResumeLayout(False)
        Me.SixthLayoutPanel.PerformLayout()
        Me.TwelfthLayoutPanel.ResumeLayout(False)
        Me.TwelfthLayoutPanel.PerformLayout()
        Me.FifthLayoutPanel.ResumeLayout(False)
        Me.FifthLayoutPanel.PerformLayout()
        Me.FourthLayoutPanel.ResumeLayout(False)
        Me.FourthLayoutPanel.PerformLayout()
        Me.ThirdLayoutPanel.ResumeLayout(False)
        Me.ThirdLayoutPanel.PerformLayout()
        Me.SecondLayoutPanel.ResumeLayout(False)
        Me.SecondLayoutPanel.PerformLayout()
        Me.TopLayoutPanel.ResumeLayout(False)
        Me.TopLayoutPanel.PerformLayout()
        Me.TenthLayoutPanel.ResumeLayout(False)
        Me.TenthLayoutPanel.PerformLayout()
        Me.ThirteenthLayoutPanel.ResumeLayout(False)
        Me.ThirteenthLayoutPanel.PerformLayout()
        Me.EleventhLayoutPanel.ResumeLayout(False)
        Me.NinthLayoutPanel.ResumeLayout(False)
        Me.NinthLayoutPanel.PerformLayout()
        Me.EighthLayoutPanel.ResumeLayout(False)
        Me.EighthLayoutPanel.PerformLayout()
        CType(Me.FirstNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SecondNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ThirdNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FourthNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SetTtlSpinner, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SeventhLayoutPanel.ResumeLayout(False)
        Me.SeventhLayoutPanel.PerformLayout()
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents SixthLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TwelfthLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents FifthLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents FourthLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ThirdLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SecondLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TopLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TenthLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ThirteenthLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents EleventhLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents NinthLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents EighthLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SeventhLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TopLabel As System.Windows.Forms.Label
    Friend WithEvents SecondLabel As System.Windows.Forms.Label
    Friend WithEvents ThirdLabel As System.Windows.Forms.Label
    Friend WithEvents FourthLabel As System.Windows.Forms.Label
    Friend WithEvents FifthLabel As System.Windows.Forms.Label
    Friend WithEvents SixthLabel As System.Windows.Forms.Label
    Friend WithEvents SeventhLabel As System.Windows.Forms.Label
    Friend WithEvents EighthLabel As System.Windows.Forms.Label
    Friend WithEvents NinthLabel As System.Windows.Forms.Label
    Friend WithEvents TenthLabel As System.Windows.Forms.Label
    Friend WithEvents GetSelectionLabel As System.Windows.Forms.Label
    Friend WithEvents FirstTtlControl As WelviLix.SimpleDNS.ctlTTL
    Friend WithEvents SecondTtlControl As WelviLix.SimpleDNS.ctlTTL
    Friend WithEvents ThirdTtlControl As WelviLix.SimpleDNS.ctlTTL
    Friend WithEvents FourthTtlControl As WelviLix.SimpleDNS.ctlTTL
    Friend WithEvents FifthTtlControl As WelviLix.SimpleDNS.ctlTTL
    Friend WithEvents FirstButton As System.Windows.Forms.Button
    Friend WithEvents SecondButton As System.Windows.Forms.Button
    Friend WithEvents ThirdButton As System.Windows.Forms.Button
    Friend WithEvents FourthButton As System.Windows.Forms.Button
    Friend WithEvents CheckAllButton As System.Windows.Forms.Button
    Friend WithEvents UncheckAllButton As System.Windows.Forms.Button
    Friend WithEvents FirstDomainTextBox As WelviLix.SimpleDNS.TextBoxDomain
    Friend WithEvents SecondDomainTextBox As WelviLix.SimpleDNS.TextBoxDomain
    Friend WithEvents ThirdDomainTextBox As WelviLix.SimpleDNS.TextBoxDomain
    Friend WithEvents FourthDomainTextBox As WelviLix.SimpleDNS.TextBoxDomain
    Friend WithEvents FifthDomainTextBox As WelviLix.SimpleDNS.TextBoxDomain
    Friend WithEvents SixthDomainTextBox As WelviLix.SimpleDNS.TextBoxDomain
    Friend WithEvents SeventhDomainTextBox As WelviLix.SimpleDNS.TextBoxDomain
    Friend WithEvents EighthDomainTextBox As WelviLix.SimpleDNS.TextBoxDomain
    Friend WithEvents NinthDomainTextBox As WelviLix.SimpleDNS.TextBoxDomain
    Friend WithEvents TenthDomainTextBox As WelviLix.SimpleDNS.TextBoxDomain
    Friend WithEvents EleventhDomainTextBox As WelviLix.SimpleDNS.TextBoxDomain
    Friend WithEvents TwelfthDomainTextBox As WelviLix.SimpleDNS.TextBoxDomain
    Friend WithEvents ThirteenthDomainTextBox As WelviLix.SimpleDNS.TextBoxDomain
    Friend WithEvents GetNameTextBox As WelviLix.SimpleDNS.TextBoxDomain
    Friend WithEvents FirstCheckedListBox As System.Windows.Forms.CheckedListBox
    Friend WithEvents SecondCheckedListBox As System.Windows.Forms.CheckedListBox
    Friend WithEvents ThirdCheckedListBox As System.Windows.Forms.CheckedListBox
    Friend WithEvents TopRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents SecondRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents ThirdRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents FourthRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents FifthRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents SixthRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents SeventhRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents EighthRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents NinthRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents TenthRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents EleventhRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents TwelfthRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents ThirteenthRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents FourteenthRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents GetLastRadio As System.Windows.Forms.RadioButton
    Friend WithEvents FirstCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SecondCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ThirdCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents FourthCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents FifthCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SixthCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents FirstNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents SecondNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents ThirdNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents FourthNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents SetTtlSpinner As System.Windows.Forms.NumericUpDown
    Friend WithEvents GetPrimaryIp As WelviLix.SimpleDNS.ctlIP
    Friend WithEvents GetSecondaryIp As WelviLix.SimpleDNS.ctlIP
    Friend WithEvents GetRangeStartIp As WelviLix.SimpleDNS.ctlIP
    Friend WithEvents GetRangeEndIp As WelviLix.SimpleDNS.ctlIP
End Class
