Imports WelviLix.SimpleDNS

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend NotInheritable Class DnsRecordEditor
    Inherits RecordEditorBase

    'Overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub


#Region "Windows Form Designer generated code"

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PreferenceLabel = New System.Windows.Forms.Label()
        Me.ExchangeLabel = New System.Windows.Forms.Label()
        Me.PreferenceBox = New System.Windows.Forms.NumericUpDown()
        Me.ExchangeTextBox = New WelviLix.SimpleDNS.TextBoxDomain()
        Me.LayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupBox1.SuspendLayout()
        CType(Me.PreferenceBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.LayoutPanel)
        Me.GroupBox1.Size = New System.Drawing.Size(385, 109)
        '
        'PreferenceLabel
        '
        Me.PreferenceLabel.AutoSize = True
        Me.PreferenceLabel.Location = New System.Drawing.Point(13, 10)
        Me.PreferenceLabel.Name = "Label1"
        Me.PreferenceLabel.Size = New System.Drawing.Size(62, 13)
        Me.PreferenceLabel.TabIndex = 0
        Me.PreferenceLabel.Text = "Preference:"
        '
        'ExchangeLabel
        '
        Me.ExchangeLabel.AutoSize = True
        Me.ExchangeLabel.Location = New System.Drawing.Point(13, 59)
        Me.ExchangeLabel.Name = "Label3"
        Me.ExchangeLabel.Size = New System.Drawing.Size(39, 13)
        Me.ExchangeLabel.TabIndex = 1
        Me.ExchangeLabel.Text = "Exchange:"
        '
        'PreferenceBox
        '
        Me.PreferenceBox.Location = New System.Drawing.Point(13, 26)
        Me.PreferenceBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.PreferenceBox.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.PreferenceBox.Name = "ValueNumUD"
        Me.PreferenceBox.Size = New System.Drawing.Size(62, 20)
        Me.PreferenceBox.TabIndex = 2
        '
        'ExchangeTextBox
        '
        Me.ExchangeTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExchangeTextBox.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.ExchangeTextBox.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.ExchangeTextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.ExchangeTextBox.Location = New System.Drawing.Point(13, 75)
        Me.ExchangeTextBox.MaxLength = 255
        Me.ExchangeTextBox.Name = "ValueTxt"
        Me.ExchangeTextBox.Size = New System.Drawing.Size(359, 20)
        Me.ExchangeTextBox.TabIndex = 3
        '
        'LayoutPanel
        '
        Me.LayoutPanel.AutoSize = True
        Me.LayoutPanel.ColumnCount = 1
        Me.LayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutPanel.Controls.Add(Me.PreferenceLabel, 0, 0)
        Me.LayoutPanel.Controls.Add(Me.ExchangeTextBox, 0, 3)
        Me.LayoutPanel.Controls.Add(Me.PreferenceBox, 0, 1)
        Me.LayoutPanel.Controls.Add(Me.ExchangeLabel, 0, 2)
        Me.LayoutPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.LayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.LayoutPanel.Name = "TableLayoutPanel1"
        Me.LayoutPanel.Padding = New System.Windows.Forms.Padding(10)
        Me.LayoutPanel.RowCount = 4
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutPanel.Size = New System.Drawing.Size(385, 108)
        Me.LayoutPanel.TabIndex = 4
        '
        'DnsRecordEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(419, 334)
        Me.Name = "TXT"
        Me.Text = "TXT"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.PreferenceBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutPanel.ResumeLayout(False)
        Me.LayoutPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

#End Region

    Friend WithEvents PreferenceLabel As Label
    Friend WithEvents ExchangeTextBox As TextBoxDomain
    Friend WithEvents PreferenceBox As NumericUpDown
    Friend WithEvents ExchangeLabel As Label
    Friend WithEvents LayoutPanel As TableLayoutPanel
End Class
