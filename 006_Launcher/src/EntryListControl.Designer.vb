<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EntryListControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.EntryList = New System.Windows.Forms.ListView()
        Me.NameColumn = New System.Windows.Forms.ColumnHeader()
        Me.ValueColumn = New System.Windows.Forms.ColumnHeader()
        Me.NoteColumn = New System.Windows.Forms.ColumnHeader()
        Me.ActionBar = New ActionBar()
        Me.SuspendLayout()
        '
        'EntryList
        '
        Me.EntryList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EntryList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.NameColumn, Me.ValueColumn, Me.NoteColumn})
        Me.EntryList.FullRowSelect = True
        Me.EntryList.HideSelection = False
        Me.EntryList.Location = New System.Drawing.Point(0, 0)
        Me.EntryList.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.EntryList.Name = StringTable.GetString(-1842909603)
        Me.EntryList.Size = New System.Drawing.Size(501, 293)
        Me.EntryList.TabIndex = 2
        Me.EntryList.UseCompatibleStateImageBehavior = False
        Me.EntryList.View = System.Windows.Forms.View.Details
        '
        'NameColumn
        '
        Me.NameColumn.Text = StringTable.GetString(-1842909620)
        Me.NameColumn.Width = 151
        '
        'ValueColumn
        '
        Me.ValueColumn.Text = StringTable.GetString(-1842934261)
        Me.ValueColumn.Width = 128
        '
        'NoteColumn
        '
        Me.NoteColumn.Text = StringTable.GetString(-1842934147)
        Me.NoteColumn.Width = 171
        '
        'ActionBar
        '
        Me.ActionBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ActionBar.AutoSize = True
        Me.ActionBar.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ActionBar.ShowMoveButtons = False
        Me.ActionBar.Location = New System.Drawing.Point(507, 0)
        Me.ActionBar.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.ActionBar.Name = StringTable.GetString(-1842909765)
        Me.ActionBar.Size = New System.Drawing.Size(65, 75)
        Me.ActionBar.TabIndex = 3
        '
        'EntryListControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ActionBar)
        Me.Controls.Add(Me.EntryList)
        Me.Name = StringTable.GetString(-1842909779)
        Me.Size = New System.Drawing.Size(572, 293)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ActionBar As ActionBar
    Friend WithEvents EntryList As System.Windows.Forms.ListView
    Friend WithEvents NameColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents ValueColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents NoteColumn As System.Windows.Forms.ColumnHeader
End Class
