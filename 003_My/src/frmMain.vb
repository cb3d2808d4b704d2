' A Windows Forms main window for browsing a cached DNS name hierarchy held in RootNode. Its
' CacheNode tree is shown lazily in NameTree, and the selected node's CacheRecord chain is listed
' in RecordList. Window layout and two menu toggles are written to an XML file in UserDataDir on
' close and read back on load. Each tree node that has children gets a placeholder child tagged
' "DUMMY" so it shows an expand glyph; BeforeExpand swaps that placeholder for the sorted real
' children. Whenever the root is rebuilt, ClearNameTree runs first and the root node is re-linked
' to RootNode.
Imports System.Collections.Generic
Imports System.Xml
Imports WelviLix.SimpleDNS

Public Class frmMain

    ''' <summary>
    ''' Layout is saved while the form still exists; the tree is then cleared through ClearNameTree
    ''' so that large trees go through the progress dialog.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        SaveLayout()
        ClearNameTree()
    End Sub

#Region "Layout"
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The sorter must be installed here, because RecordList_ColumnClick casts
        ' ListViewItemSorter to ColComp and would fail on Nothing.
        RecordList.ListViewItemSorter = New ColComp
        LoadLayout()
        SetVisualStyles()
    End Sub

    ''' <summary>
    ''' Writes a config element carrying the two menu flags, plus a MainWindow child with bounds,
    ''' status bar, splitter and column widths joined as "w0,w1,w2" (for example "120,60,300"). The
    ''' file is rewritten in full on every close.
    ''' </summary>
    Private Sub SaveLayout()
        Dim xmldoc As New XmlDocument
        Dim config As XmlElement = XmlAttributeHelper.CreateConfigDocument(xmldoc)
        XmlAttributeHelper.SetBoolAttribute(config, "IDNNative", mnuIDN.Checked)
        XmlAttributeHelper.SetBoolAttribute(config, "Negatives", mnuNegative.Checked)
        Dim elem As XmlElement = XmlAttributeHelper.AppendChildElement(config, "MainWindow")
        SaveFormStateToXML(Me, elem)
        XmlAttributeHelper.SetBoolAttribute(elem, "StatusBar", mnuStatusbar.Checked)
        XmlAttributeHelper.SetIntAttribute(elem, "Splitter", SplitContainer1.SplitterDistance)
        elem.SetAttribute("Columns", RecordList.Columns(0).Width & "," & _
        RecordList.Columns(1).Width & "," & RecordList.Columns(2).Width)
        xmldoc.Save(UserDataDir & "\cview.layout.xml")
    End Sub

    Private Sub LoadLayout()
        Dim xmldoc As New XmlDocument
        Dim config As XmlElement
        ' A missing or unreadable layout file leaves the designer defaults untouched.
        Try
            xmldoc.Load(UserDataDir & "\cview.layout.xml")
            config = CType(xmldoc.GetElementsByTagName("config")(0), XmlElement)
        Catch
            Exit Sub
        End Try
        ' Defaults when an attribute is absent: native names off, negatives on.
        mnuIDN.Checked = XmlAttributeHelper.GetBoolAttribute(config, "IDNNative", False)
        mnuNegative.Checked = XmlAttributeHelper.GetBoolAttribute(config, "Negatives", True)
        Dim elem As XmlElement = config("MainWindow")
        If elem IsNot Nothing Then
            LoadFormStateFromXML(Me, elem)
            mnuStatusbar.Checked = XmlAttributeHelper.GetBoolAttribute(elem, "StatusBar", True)
            ' Applied here because the status bar Click handler only fires on user clicks, not
            ' when Checked is set in code.
            StatusStrip1.Visible = mnuStatusbar.Checked
            SplitContainer1.SplitterDistance = XmlAttributeHelper.GetIntAttribute(elem, _
            "Splitter", SplitContainer1.SplitterDistance)
            ' Each comma-separated value sets the column with the same index, so "120,60,300"
            ' gives widths 120, 60 and 300.
            If elem.HasAttribute("Columns") Then
                Dim cols() As String = elem.GetAttribute("Columns").Split(","c)
                For i As Integer = 0 To cols.Length - 1
                    RecordList.Columns(i).Width = Integer.Parse(cols(i))
                Next
            End If
        End If
    End Sub
#End Region

#Region "Loading Cache"
    ''' <summary>
    ''' The load dialog runs modally once the window is visible. The root TreeNode and RootNode are
    ''' then linked both ways (Tag and CacheNode.TreeNode). Selecting the root raises AfterSelect,
    ''' which lists its records.
    ''' </summary>
    Private Sub frmMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        frmLoadFile.ShowDialog()
        Dim n As TreeNode
        n = NameTree.Nodes.Add("<root>")
        n.Tag = RootNode
        RootNode.TreeNode = n
        If RootNode.Children IsNot Nothing Then
            n.Nodes.Add("DUMMY").Tag = "DUMMY"
        End If
        NameTree.SelectedNode = n
    End Sub
#End Region

    Private Sub mnuExit_Click(sender As System.Object, e As System.EventArgs) Handles mnuExit.Click
        Close()
    End Sub

    Private Sub mnuIDN_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuIDN.CheckedChanged
        ' CheckedChanged also fires when LoadLayout sets Checked during Load, before any tree
        ' exists, so nothing is rebuilt then.
        If NameTree.Nodes.Count = 0 Then Exit Sub
        ' Labels are fixed when a node expands, so the whole tree is discarded and rebuilt
        ' collapsed to show names in the new mode.
        ClearNameTree()
        Dim n As TreeNode = NameTree.Nodes.Add("<root>")
        n.Tag = RootNode
        RootNode.TreeNode = n
        If RootNode.Children IsNot Nothing Then
            n.Nodes.Add("DUMMY").Tag = "DUMMY"
        End If
        NameTree.SelectedNode = n
    End Sub

    Private Sub NameTree_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles NameTree.AfterSelect
        Dim n As CacheNode = CType(e.Node.Tag, CacheNode)
        ' Walks the record list FirstRecord → NextRecord, adding one row per record with type, TTL
        ' and data columns.
        lblDomName.Text = n.FullName().ToString(mnuIDN.Checked)
        RecordList.Items.Clear()
        ' add records
        Dim r As CacheRecord = n.FirstRecord
        Dim i As ListViewItem
        Dim str As String
        Dim dr As DNSRecord
        While r IsNot Nothing
            i = New ListViewItem()
            ' NX records are negative entries: type ANY means the name itself does not exist, and
            ' any other type means no records of that type exist.
            If r.NX Then
                If r.Type = DNSRecType.ANY Then
                    i.Text = "(ANY)"
                    ' The TTL integer is kept in Tag so ColComp compares numbers, not text; as
                    ' text, "300" would sort before "90".
                    i.SubItems.Add(r.TTL.ToString).Tag = r.TTL
                    i.SubItems.Add("<This domain name does not exist>")
                Else
                    str = ModuleDNSRecTypes.Name(CType(r.Type, DNSRecType))
                    i.Text = "(" & str & ")"
                    i.SubItems.Add(r.TTL.ToString).Tag = r.TTL
                    i.SubItems.Add("<No " & str & "-records exist for this domain name>")
                End If
            Else
                i.Text = ModuleDNSRecTypes.Name(CType(r.Type, DNSRecType))
                i.SubItems.Add(r.TTL.ToString).Tag = r.TTL
                ' A record is created only to decode the stored data, reading r.Data from offset 0
                ' over its full length. The root name is used since only the data column is
                ' displayed.
                dr = DNSRecord.CreateNew(DomName.Root, CType(r.Type, DNSRecType))
                dr.TryParseMsgData(New DNSPacketReader(r.Data, r.Data.Length, 0))
                i.SubItems.Add(dr.DataToListFormat(mnuIDN.Checked))
            End If
            RecordList.Items.Add(i)
            r = r.NextRecord
        End While
    End Sub

    Private Sub NameTree_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles NameTree.BeforeExpand
        ' Acts only when the sole child is the DUMMY placeholder, so nodes that were already
        ' expanded keep their real children.
        If e.Node.Nodes.Count <> 1 Then Exit Sub
        If Not TypeOf e.Node.Nodes(0).Tag Is String Then Exit Sub
        If CType(e.Node.Nodes(0).Tag, String) <> "DUMMY" Then Exit Sub
        e.Node.Nodes.Clear()
        Dim l As New List(Of CacheNode)(CType(e.Node.Tag, CacheNode).Children.Values)
        ' Sorting uses the comparer that matches the label kind shown below.
        If mnuIDN.Checked Then
            l.Sort(New CacheNode.NativeComparer)
        Else
            l.Sort(New CacheNode.RawComparer)
        End If
        Dim n As TreeNode
        ' Above 500 children, frmLoadTree receives the node, sorted list and name mode and fills
        ' the node itself. The method exits so the loop does not add the children a second time.
        If l.Count > 500 Then
            ' large tree - opt to use window with long operation
            Dim frm As New frmLoadTree
            frm.ShowNative = mnuIDN.Checked
            frm.ExNode = e.Node
            frm.CNList = l
            frm.ShowDialog()
            Exit Sub
        End If
        ' Each child gets its label, the two-way link to its CacheNode, and its own placeholder if
        ' it has children.
        For Each cn As CacheNode In l
            If mnuIDN.Checked Then
                n = e.Node.Nodes.Add(cn.NativeName)
            Else
                n = e.Node.Nodes.Add(cn.Name.ToString(False))
            End If
            n.Tag = cn
            cn.TreeNode = n
            If cn.Children IsNot Nothing Then
                n.Nodes.Add("DUMMY").Tag = "DUMMY"
            End If
        Next
    End Sub

    ''' <summary>
    ''' Counts real tree nodes recursively; placeholders (string Tag) count zero. A root with two
    ''' children, one holding only a DUMMY, gives 1+1+1+0 = 3.
    ''' </summary>
    Private Function NodeCount(ByVal n As TreeNode) As Integer
        Dim c As Integer = 1
        If TypeOf n.Tag Is String Then
            c = 0
        End If
        For Each cn As TreeNode In n.Nodes
            c += NodeCount(cn)
        Next
        Return c
    End Function

    Private Sub ClearNameTree()
        If NameTree.Nodes.Count = 0 Then Exit Sub
        Dim c As Integer = NodeCount(NameTree.Nodes(0))
        NameTree.BeginUpdate()
        ' Selection moves to the root before removal begins.
        NameTree.SelectedNode = NameTree.Nodes(0)
        ' Above 500 nodes, frmUnloadTree is given the count and the root to process inside its own
        ' dialog; afterwards the root itself is removed.
        If c > 500 Then
            ' large tree - opt to use window with long operation
            Dim frm As New frmUnloadTree
            frm.ClCt = c
            frm.ClNode = NameTree.Nodes(0)
            frm.ShowDialog()
            NameTree.Nodes.RemoveAt(0)
        Else
            NameTree.Nodes.Clear()
        End If
        NameTree.EndUpdate()
    End Sub

    ' *** ColumnClick ****************************************************************
    Private Sub RecordList_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles RecordList.ColumnClick
        ' Clicking the current sort column flips the direction; clicking a different column sorts
        ' it ascending. Two clicks on TTL give ascending, then descending.
        Dim c As ColComp = CType(RecordList.ListViewItemSorter, ColComp)
        If c.ColNum = e.Column Then
            If c.Sorting = Windows.Forms.SortOrder.Ascending Then
                c.Sorting = Windows.Forms.SortOrder.Descending
            Else
                c.Sorting = Windows.Forms.SortOrder.Ascending
            End If
        Else
            c.ColNum = e.Column
            c.Sorting = Windows.Forms.SortOrder.Ascending
        End If
        RecordList.Sort()
    End Sub
    ' ********************************************************************************

    Private Sub mnuFind_Click(sender As System.Object, e As System.EventArgs) Handles mnuFind.Click
        frmFind.ShowDialog()
    End Sub

    Private Sub mnuNegative_Click(sender As System.Object, e As System.EventArgs) Handles mnuNegative.Click
        ' Instead of filtering the current tree, this clears the tree and list, replaces RootNode
        ' with an empty CacheNode, and reruns the load dialog to refill it.
        ClearNameTree()
        RecordList.Items.Clear()
        RootNode = New CacheNode
        frmLoadFile.ShowDialog()
        Dim n As TreeNode
        n = NameTree.Nodes.Add("<root>")
        n.Tag = RootNode
        RootNode.TreeNode = n
        If RootNode.Children IsNot Nothing Then
            n.Nodes.Add("DUMMY").Tag = "DUMMY"
        End If
        NameTree.SelectedNode = n
    End Sub

    Private Sub mnuHelpContents_Click(sender As System.Object, e As System.EventArgs) Handles mnuHelpContents.Click
        OpenHelp("wd_snapshot")
    End Sub

    Private Sub mnuHelpOnline_Click(sender As System.Object, e As System.EventArgs) Handles mnuHelpOnline.Click
        System.Diagnostics.Process.Start("https://vendor.example/support")
    End Sub

    Private Sub StatusbarToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStatusbar.Click
        StatusStrip1.Visible = mnuStatusbar.Checked
    End Sub

    ''' <summary>
    ''' With visual styles on, Windows major version 6 or later gets the system renderer plus a menu
    ''' background image, and older versions get the professional renderer. With styles off, the
    ''' image is cleared and the plain control colour is used.
    ''' </summary>
    Private Sub SetVisualStyles()
        If ToolStripManager.VisualStylesEnabled Then
            If Environment.OSVersion.Version.Major >= 6 Then
                ToolStripManager.RenderMode = ToolStripManagerRenderMode.System
                MenuStrip1.BackgroundImage = My.Resources.vista_menubar_back2
            Else
                ToolStripManager.RenderMode = ToolStripManagerRenderMode.Professional
            End If
            BackColor = SystemColors.GradientInactiveCaption
        Else
            ToolStripManager.RenderMode = ToolStripManagerRenderMode.Professional
            MenuStrip1.BackgroundImage = Nothing
            BackColor = SystemColors.Control
        End If
    End Sub

    Private Sub frmMain_SystemColorsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SystemColorsChanged
        ' Reapplied so that theme or colour changes made while the program runs take effect.
        SetVisualStyles()
    End Sub

    Friend Sub SaveFormStateToXML(ByVal form As Form, ByVal elem As XmlElement)
        ' When minimized or maximized, RestoreBounds is saved so that the normal-size rectangle is
        ' kept; the maximized state is stored separately.
        If form.WindowState = FormWindowState.Normal Then
            elem.SetAttribute("bounds", form.Left & "," & form.Top & "," & _
                form.Width & "," & form.Height)
        Else
            elem.SetAttribute("bounds", form.RestoreBounds.Left & "," & _
            form.RestoreBounds.Top & "," & form.RestoreBounds.Width & "," & _
                form.RestoreBounds.Height)
        End If
        XmlAttributeHelper.SetBoolAttribute(elem, "maximized", form.WindowState = FormWindowState.Maximized)
    End Sub

    ''' <summary>
    ''' Expects bounds as "x,y,w,h". Maximized is applied after the bounds, so restoring returns to
    ''' the saved size; a saved minimized window comes back in the normal state.
    ''' </summary>
    Friend Sub LoadFormStateFromXML(ByVal form As Form, ByVal elem As XmlElement)
        If elem.HasAttribute("bounds") Then
            Dim parts() As String = elem.GetAttribute("bounds").Split(","c)
            form.Bounds = New Rectangle(Integer.Parse(parts(0)), _
                Integer.Parse(parts(1)), Integer.Parse(parts(2)), _
                Integer.Parse(parts(3)))
        End If
        If XmlAttributeHelper.GetBoolAttribute(elem, "maximized", False) Then
            form.WindowState = FormWindowState.Maximized
        End If
    End Sub

    ''' <summary>
    ''' Column 0 and column 2 compare text, and column 1 compares the integer TTL held in the
    ''' subitem Tag. Descending order negates the result, and any other column number leaves r at 0,
    ''' so all rows compare equal.
    ''' </summary>
    Friend Class ColComp
        Implements IComparer

        ''' <summary>
        ''' Set by RecordList_ColumnClick before each Sort call.
        ''' </summary>
        Friend ColNum As Integer
        Friend Sorting As SortOrder

        Public Sub New()
            ColNum = 0
            Sorting = SortOrder.Ascending
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim r As Integer
            Select Case ColNum
                Case 0
                    r = CType(x, ListViewItem).Text.CompareTo(CType(y, ListViewItem).Text)
                Case 1
                    r = CInt(CType(x, ListViewItem).SubItems(1).Tag).CompareTo(CInt(CType(y, ListViewItem).SubItems(1).Tag))
                Case 2
                    r = CType(x, ListViewItem).SubItems(2).Text.CompareTo(CType(y, ListViewItem).SubItems(2).Text)
            End Select
            If Sorting = SortOrder.Ascending Then
                Return r
            Else
                Return -r
            End If
        End Function
    End Class

End Class
