<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ServiceRecordEditor
    Inherits RecordEditorBase

    'Control overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LayoutPanel = New System.Windows.Forms.TableLayoutPanel
        Me.PriorityBox = New WelviLix.SimpleDNS.TextBoxInt
        Me.WeightBox = New WelviLix.SimpleDNS.TextBoxInt
        Me.FirstNameBox = New System.Windows.Forms.TextBox
        Me.SecondNameBox = New System.Windows.Forms.TextBox
        Me.OptionalNameBox = New System.Windows.Forms.TextBox
        Me.DomainBox = New WelviLix.SimpleDNS.TextBoxDomain
        Dim Label1 As System.Windows.Forms.Label
        Dim Label2 As System.Windows.Forms.Label
        Dim Label3 As System.Windows.Forms.Label
        Dim Label4 As System.Windows.Forms.Label
        Dim Label5 As System.Windows.Forms.Label
        Dim Label6 As System.Windows.Forms.Label
        Label1 = New System.Windows.Forms.Label
        Label2 = New System.Windows.Forms.Label
        Label3 = New System.Windows.Forms.Label
        Label4 = New System.Windows.Forms.Label
        Label5 = New System.Windows.Forms.Label
        Label6 = New System.Windows.Forms.Label
        Me.GroupBox1.SuspendLayout()
        Me.LayoutPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.LayoutPanel)
        Me.GroupBox1.Size = New System.Drawing.Size(385, 255)
        '
        'Label1
        '
        Label1.AutoSize = True
        Label1.Location = New System.Drawing.Point(13, 10)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(36, 13)
        Label1.TabIndex = 0
        Label1.Text = "Order:"
        '
        'Label2
        '
        Label2.AutoSize = True
        Label2.Location = New System.Drawing.Point(114, 10)
        Label2.Name = "Label2"
        Label2.Size = New System.Drawing.Size(62, 13)
        Label2.TabIndex = 1
        Label2.Text = "Preference:"
        '
        'Label3
        '
        Label3.AutoSize = True
        Me.LayoutPanel.SetColumnSpan(Label3, 2)
        Label3.Location = New System.Drawing.Point(13, 59)
        Label3.Name = "Label3"
        Label3.Size = New System.Drawing.Size(35, 13)
        Label3.TabIndex = 4
        Label3.Text = "Flags:"
        '
        'Label4
        '
        Label4.AutoSize = True
        Me.LayoutPanel.SetColumnSpan(Label4, 2)
        Label4.Location = New System.Drawing.Point(13, 108)
        Label4.Name = "Label4"
        Label4.Size = New System.Drawing.Size(51, 13)
        Label4.TabIndex = 6
        Label4.Text = "Services:"
        '
        'Label5
        '
        Label5.AutoSize = True
        Me.LayoutPanel.SetColumnSpan(Label5, 2)
        Label5.Location = New System.Drawing.Point(13, 157)
        Label5.Name = "Label5"
        Label5.Size = New System.Drawing.Size(100, 13)
        Label5.TabIndex = 8
        Label5.Text = "Regular Expression:"
        '
        'Label6
        '
        Label6.AutoSize = True
        Me.LayoutPanel.SetColumnSpan(Label6, 2)
        Label6.Location = New System.Drawing.Point(13, 206)
        Label6.Name = "Label6"
        Label6.Size = New System.Drawing.Size(112, 13)
        Label6.TabIndex = 10
        Label6.Text = "Replacement Domain:"
        '
        'LayoutPanel
        '
        Me.LayoutPanel.AutoSize = True
        Me.LayoutPanel.ColumnCount = 2
        Me.LayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.LayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutPanel.Controls.Add(Label1, 0, 0)
        Me.LayoutPanel.Controls.Add(Label2, 1, 0)
        Me.LayoutPanel.Controls.Add(Me.PriorityBox, 0, 1)
        Me.LayoutPanel.Controls.Add(Me.WeightBox, 1, 1)
        Me.LayoutPanel.Controls.Add(Label3, 0, 2)
        Me.LayoutPanel.Controls.Add(Me.FirstNameBox, 0, 3)
        Me.LayoutPanel.Controls.Add(Label4, 0, 4)
        Me.LayoutPanel.Controls.Add(Me.SecondNameBox, 0, 5)
        Me.LayoutPanel.Controls.Add(Label5, 0, 6)
        Me.LayoutPanel.Controls.Add(Me.OptionalNameBox, 0, 7)
        Me.LayoutPanel.Controls.Add(Label6, 0, 8)
        Me.LayoutPanel.Controls.Add(Me.DomainBox, 0, 9)
        Me.LayoutPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.LayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.LayoutPanel.Name = "TableLayoutPanel1"
        Me.LayoutPanel.Padding = New System.Windows.Forms.Padding(10)
        Me.LayoutPanel.RowCount = 10
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.LayoutPanel.Size = New System.Drawing.Size(385, 255)
        Me.LayoutPanel.TabIndex = 0
        '
        'PriorityBox
        '
        Me.PriorityBox.Location = New System.Drawing.Point(13, 26)
        Me.PriorityBox.Margin = New System.Windows.Forms.Padding(3, 3, 33, 13)
        Me.PriorityBox.MaxLength = 5
        Me.PriorityBox.Name = "numOrder"
        Me.PriorityBox.Size = New System.Drawing.Size(65, 20)
        Me.PriorityBox.TabIndex = 2
        '
        'WeightBox
        '
        Me.WeightBox.Location = New System.Drawing.Point(114, 26)
        Me.WeightBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.WeightBox.MaxLength = 5
        Me.WeightBox.Name = "numPref"
        Me.WeightBox.Size = New System.Drawing.Size(65, 20)
        Me.WeightBox.TabIndex = 3
        '
        'FirstNameBox
        '
        Me.FirstNameBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LayoutPanel.SetColumnSpan(Me.FirstNameBox, 2)
        Me.FirstNameBox.Location = New System.Drawing.Point(13, 75)
        Me.FirstNameBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.FirstNameBox.MaxLength = 255
        Me.FirstNameBox.Name = "ivcSvcs"
        Me.FirstNameBox.Size = New System.Drawing.Size(359, 20)
        Me.FirstNameBox.TabIndex = 5
        '
        'SecondNameBox
        '
        Me.SecondNameBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LayoutPanel.SetColumnSpan(Me.SecondNameBox, 2)
        Me.SecondNameBox.Location = New System.Drawing.Point(13, 124)
        Me.SecondNameBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.SecondNameBox.MaxLength = 255
        Me.SecondNameBox.Name = "ivcRegex"
        Me.SecondNameBox.Size = New System.Drawing.Size(359, 20)
        Me.SecondNameBox.TabIndex = 7
        '
        'OptionalNameBox
        '
        Me.OptionalNameBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LayoutPanel.SetColumnSpan(Me.OptionalNameBox, 2)
        Me.OptionalNameBox.Location = New System.Drawing.Point(13, 173)
        Me.OptionalNameBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.OptionalNameBox.MaxLength = 255
        Me.OptionalNameBox.Name = "ivcReplace"
        Me.OptionalNameBox.Size = New System.Drawing.Size(359, 20)
        Me.OptionalNameBox.TabIndex = 9
        '
        'DomainBox
        '
        Me.DomainBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DomainBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.LayoutPanel.SetColumnSpan(Me.DomainBox, 2)
        Me.DomainBox.Email = False
        Me.DomainBox.Location = New System.Drawing.Point(13, 222)
        Me.DomainBox.MaxLength = 255
        Me.DomainBox.Name = "ivcKey"
        Me.DomainBox.Size = New System.Drawing.Size(359, 20)
        Me.DomainBox.TabIndex = 11
        '
        'ServiceRecordEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(419, 480)
        Me.Name = "EditCtl"
        Me.Text = "NAPTR Record"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.LayoutPanel.ResumeLayout(False)
        Me.LayoutPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PriorityBox As WelviLix.SimpleDNS.TextBoxInt
    Friend WithEvents WeightBox As WelviLix.SimpleDNS.TextBoxInt
    Friend WithEvents FirstNameBox As System.Windows.Forms.TextBox
    Friend WithEvents SecondNameBox As System.Windows.Forms.TextBox
    Friend WithEvents OptionalNameBox As System.Windows.Forms.TextBox
    Friend WithEvents DomainBox As WelviLix.SimpleDNS.TextBoxDomain
End Class
