' Writes binary cache snapshots to temp files, loads them with frmLoadFile.LoadSnapshot into the
' global RootNode, and drives the main window's private handlers through reflection. The
' constructor runs before each test and replaces RootNode, so every test starts from an empty
' cache; Dispose deletes the files that SampleFile wrote. ViewerMain must come after LoadSnapshot,
' because it attaches the loaded RootNode to a fresh tree root and then runs frmMain_Load.
Imports System.IO
Imports System.Windows.Forms
Imports WelviLix.SimpleDNS
Imports Xunit

' The cache snapshot viewer (003_My): loading a snapshot, the name tree, the record list, Find.
Public Class CacheViewerTests
    Implements IDisposable

    ' A snapshot file in the format frmLoadFile reads: per name, its record count and records
    ' (type, TTL, negative flag, RDATA).
    Private Class Snapshot
        Private ReadOnly b As New BABuilder
        ''' <summary>
        ''' Each name must be followed by exactly recCount Rec calls, because the format has no
        ''' other marker where a name's records end.
        ''' </summary>
        Sub Name(n As String, recCount As Integer)
            b.AppendDomName(DomName.Parse(n))
            b.AppendVZInt(recCount)
        End Sub
        Sub Rec(type As DNSRecType, ttl As Integer, Optional data As Byte() = Nothing, Optional nx As Boolean = False)
            ' Each record holds its type, TTL, negative flag, then the RDATA length and bytes; a
            ' negative record is written with empty RDATA.
            b.AppendVZInt(CUShort(type))
            b.AppendNum(ttl)
            b.AppendBool(nx)
            b.AppendVZInt(If(data, {}).Length)
            b.Append(If(data, {}))
        End Sub
        Function Save() As String
            ' The caller owns the temp file; SampleFile adds it to Files so that Dispose deletes
            ' it.
            Dim p = Path.GetTempFileName()
            File.WriteAllBytes(p, b.ToBytes())
            Return p
        End Function
    End Class

    Private ReadOnly Files As New List(Of String)
    ''' <summary>
    ''' Both client parts have a frmMain, so the viewer's main window type is looked up by name in
    ''' the assembly that holds frmFind.
    ''' </summary>
    Private Shared ReadOnly Asm As Reflection.Assembly = GetType(frmFind).Assembly
    Private Shared ReadOnly MainType As Type = Asm.GetType("frmMain")

    Private Function SampleFile() As String
        Dim s As New Snapshot
        s.Name("example.com", 5)
        s.Rec(DNSRecType.A, 3600, RData(DNSRecType.A, "192.0.2.1"))
        s.Rec(DNSRecType.MX, 1800, RData(DNSRecType.MX, "10", "mail.example.com"))
        s.Rec(DNSRecType.TXT, 300, RData(DNSRecType.TXT, "hello"))
        ' Latitude and longitude are in thousandths of an arc second, negative for south and west:
        ' 33°52' S and 151°12' W, which the list shows as "33 52 S 151 12 W". The altitude of 1500
        ' shows as 15.00m.
        Dim loc As New DNSRec_LOC With {.Data_Latitude = -(33 * 3600000 + 52 * 60000), .Data_Longitude = -(151 * 3600000 + 12 * 60000),
            .Data_Altitude = 1500, .Data_Size = 100, .Data_HorPrec = 1000000, .Data_VerPrec = 1000}
        s.Rec(DNSRecType.LOC, 60, loc.Data)
        s.Rec(DNSRecType.SRV, 120, nx:=True)
        s.Name("www.example.com", 1)
        s.Rec(DNSRecType.CNAME, 3600, RData(DNSRecType.CNAME, "example.com"))
        s.Name("nx.example.com", 1)
        s.Rec(DNSRecType.ANY, 300, nx:=True)
        s.Name("xn--bcher-kva.test", 1)
        s.Rec(DNSRecType.A, 60, RData(DNSRecType.A, "198.51.100.7"))
        ' 600 names under one parent make big.test a large node for the Find and clearing tests; i
        ' \ 256 and i Mod 256 keep each address valid, so i = 599 gives 10.0.2.87.
        For i = 0 To 599
            s.Name("h" & i & ".big.test", 1)
            s.Rec(DNSRecType.A, 600, RData(DNSRecType.A, "10.0." & (i \ 256) & "." & (i Mod 256)))
        Next
        Dim p = s.Save()
        Files.Add(p)
        Return p
    End Function

    Public Sub New()
        RootNode = New CacheNode
        ' Points the viewer's user-data folder at the temp path for the test run.
        Asm.GetType("Module1").GetField("UserDataDir", Flags).SetValue(Nothing, Path.GetTempPath())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In Files
            File.Delete(f)
        Next
    End Sub

    ' The main window as the viewer's code reaches it (My.Forms.frmMain), with the root node that
    ' frmMain_Shown adds after loading.
    Private Function ViewerMain() As Form
        Dim myProject = Asm.GetType("My.MyProject")
        Dim forms = myProject.GetProperty("Forms", Flags).GetValue(Nothing)
        ' Reached through My.Forms, so the test uses the same default instance that the viewer's
        ' code refers to.
        Dim main = DirectCast(forms.GetType().GetProperty("frmMain").GetValue(forms), Form)
        Dim tree = Ctl(Of TreeView)(main, "NameTree")
        tree.Nodes.Clear()
        Dim n = tree.Nodes.Add("<root>")
        n.Tag = RootNode
        RootNode.TreeNode = n
        ' The DUMMY child gives the root an expand button before its children are filled.
        n.Nodes.Add("DUMMY").Tag = "DUMMY"
        ' The Load handler is invoked directly, and the form is never shown.
        Invoke(main, MainType, "frmMain_Load", main, EventArgs.Empty)
        Return main
    End Function

    Private Shared Function Ctl(Of T)(frm As Object, name As String) As T
        Return DirectCast(GetMember(frm, frm.GetType(), name), T)
    End Function

    Private Shared Function Listed(main As Form, name As String) As List(Of String)
        Dim node = frmFind.FindNode(DomName.Parse(name))
        ' A detached TreeNode that carries the cache node in its Tag stands in for a click in the
        ' tree.
        Invoke(main, MainType, "NameTree_AfterSelect", Nothing, New TreeViewEventArgs(New TreeNode With {.Tag = node}))
        ' Each row becomes its type, TTL and data joined by spaces, in the list's current order.
        Return Ctl(Of ListView)(main, "RecordList").Items.Cast(Of ListViewItem).
            Select(Function(i) i.Text & " " & i.SubItems(1).Text & " " & i.SubItems(2).Text).ToList()
    End Function

    <Fact>
    Public Sub OpensASnapshotIntoTheNameTree()
        ' 604 is the number of names written: four single names plus the 600 under big.test.
        Assert.Equal(604, frmLoadFile.LoadSnapshot(SampleFile(), True))
        ' Both example.com names sit under com, while big.test and xn--bcher-kva.test sit under
        ' test.
        Assert.Equal({"com", "test"}, RootNode.Children.Keys.Select(Function(k) k.ToString()).OrderBy(Function(k) k))
        Dim www = frmFind.FindNode(DomName.Parse("www.example.com"))
        Assert.Equal(DomName.Parse("www.example.com"), www.FullName())
        Assert.Equal(CInt(DNSRecType.CNAME), www.FirstRecord.Type)
        Assert.Equal(3600, www.FirstRecord.TTL)
    End Sub

    <Fact>
    Public Sub ListsTheRecordsOfANameWithNegativesAndSortsByColumn()
        frmLoadFile.LoadSnapshot(SampleFile(), True)
        Using main = ViewerMain()
            ' Negative records show their type in parentheses, and the ordinal sort puts "("
            ' before letters, so the SRV row comes first.
            Assert.Equal({"(SRV) 120 <No SRV-records exist for this domain name>",
                          "A 3600 192.0.2.1",
                          "LOC 60 33 52 S 151 12 W 15.00m",
                          "MX 1800 [10] mail.example.com",
                          "TXT 300 ""hello"""}, Listed(main, "example.com").OrderBy(Function(x) x, StringComparer.Ordinal))
            Assert.Equal({"(ANY) 300 <This domain name does not exist>"}, Listed(main, "nx.example.com"))
            Dim list = Ctl(Of ListView)(main, "RecordList")
            ' Reading Handle creates the native list control before the column clicks.
            Assert.NotEqual(IntPtr.Zero, list.Handle)
            ' Lists example.com again, replacing the single nx.example.com row, so the sort works
            ' on five rows.
            Listed(main, "example.com")
            ' The TTL column sorts by number (60 before 120), and a second click reverses it.
            Invoke(main, MainType, "RecordList_ColumnClick", list, New ColumnClickEventArgs(1))
            ' This is numeric order; a text sort would put "120" and "1800" before "60".
            Assert.Equal({"60", "120", "300", "1800", "3600"}, list.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text))
            Invoke(main, MainType, "RecordList_ColumnClick", list, New ColumnClickEventArgs(1))
            Assert.Equal("3600", list.Items(0).SubItems(1).Text)
        End Using
    End Sub

    <Fact>
    Public Sub HiddenNegativesAreNotLoaded()
        ' One fewer than 604, because nx.example.com holds only a negative record, so with
        ' negatives hidden it is not loaded at all.
        Assert.Equal(603, frmLoadFile.LoadSnapshot(SampleFile(), False))
        Assert.Null(frmFind.FindNode(DomName.Parse("nx.example.com")))
        Dim ex = frmFind.FindNode(DomName.Parse("example.com"))
        Dim types As New List(Of Integer)
        ' A name's records form a chain through NextRecord, which ends at Nothing.
        Dim r = ex.FirstRecord
        While r IsNot Nothing
            types.Add(r.Type)
            r = r.NextRecord
        End While
        Assert.DoesNotContain(CInt(DNSRecType.SRV), types)
    End Sub

    <Fact>
    Public Sub FindSelectsANameInALargeNodeAndReportsAMissingOne()
        frmLoadFile.LoadSnapshot(SampleFile(), True)
        Using main = ViewerMain()
            Dim tree = Ctl(Of TreeView)(main, "NameTree")
            Using f As New frmFind
                ' The upper-case H still finds the node h42.
                f.txtName.Text = "H42.big.test"
                Invoke(f, GetType(frmFind), "btnFind_Click", Nothing, EventArgs.Empty)
            End Using
            ' big.test has 600 children, so frmLoadTree filled them.
            Assert.Equal("h42", tree.SelectedNode.Text)
            Assert.Equal(600, tree.SelectedNode.Parent.Nodes.Count)
            Assert.Null(frmFind.FindNode(DomName.Parse("nothere.example.com")))
            ' Clearing more than 500 tree nodes goes through frmUnloadTree.
            Invoke(main, MainType, "ClearNameTree")
            Assert.Equal(0, tree.Nodes.Count)
        End Using
    End Sub

    <Fact>
    Public Sub NativeIdnToggleRebuildsTheTree()
        frmLoadFile.LoadSnapshot(SampleFile(), True)
        Using main = ViewerMain()
            Dim tree = Ctl(Of TreeView)(main, "NameTree")
            ' Turns on native IDN display; the root and test nodes are then expanded again to show
            ' the decoded label.
            Ctl(Of ToolStripMenuItem)(main, "mnuIDN").Checked = True
            Dim test = tree.Nodes(0)
            test.Expand()
            Dim testNode = test.Nodes.Cast(Of TreeNode).First(Function(n) n.Text = "test")
            testNode.Expand()
            ' The name xn--bcher-kva is the ACE form of bücher, so the rebuilt tree shows the
            ' Unicode label.
            Assert.Contains("bücher", testNode.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        End Using
    End Sub

End Class
