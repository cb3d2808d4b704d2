Imports DnsRecords
Imports System.Windows.Forms
Imports WelviLix.SimpleDNS
Imports Xunit

''' <summary>The editor's requests against the real server (in this process, ServerFixture), through frmMain, its dialogs and ZoneRequests.</summary>
<Collection("Server")>
Public Class ExchangeTests
    Implements IDisposable

    ''' <summary>
    ''' Fixture shared by the Server collection: it gives the GUI port the editor connects to and
    ''' the DNS port used to check answers.
    ''' </summary>
    Private ReadOnly Server As ServerFixture
    Private Shared ReadOnly Zone As DomName = DomName.Parse("editor.test", False)

    ''' <summary>A zone of its own, so that the other tests' zones stay as they are; the editor connected to the GUI port.</summary>
    Public Sub New(ByVal fixture As ServerFixture)
        Server = fixture
        Assert.True(ZoneApi.UpsertZoneAsync(Zone, "@ 3600 IN SOA ns1.editor.test. hostmaster.editor.test. 1 3600 600 1209600 300" & vbLf &
                                                  "@ 3600 IN NS ns1.editor.test." & vbLf & "www 300 IN A 198.51.100.1" & vbLf, Nothing, -1).Result)
        Dim err As String = Nothing
        ' When Connect fails, its error text becomes the assertion message.
        Assert.True(HostServices.Connect(Net.IPAddress.Loopback, Server.GuiPort, err), err)
        DnsApplication.Program.ZoneName = Zone
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closes the connection the constructor opened, once per test.
        HostServices.Close()
    End Sub

    <Fact>
    Public Sub ListsTheZoneAndAChangedRecordIsServed()
        Assert.Contains(ZoneRequests.GetZoneList(), Function(z) z.Name = Zone)
        Assert.Equal(DNSRecType.SOA, ZoneRequests.GetZoneDefaults().Records(0).RecType)
        Using f As New DnsApplication.frmMain
            f.Show()
            ' The three records from the constructor: SOA, NS and the www A record, which is item
            ' 2.
            Assert.Equal(3, f.RecordList.Items.Count)
            f.RecordList.Items(2).Selected = True
            ' Drive returns the texts of any message boxes; none is expected while changing the A
            ' record's address.
            Assert.Empty(Drive(Sub() f.EditSelected(), Sub(d) CType(d, IpAddressPage).IPAddressInput.Text = "198.51.100.2", Function(d) CType(d, RecordEditorBase).btnOK))
            Assert.True(f.SaveZone())
            ' Column 3 of the list shows the record data after saving.
            Assert.Equal("198.51.100.2", f.RecordList.Items(2).SubItems(3).Text)
            ' Saving moved the SOA serial past the 1 written in the constructor.
            Assert.True(CType(f.Records(0), DnsRecords.SoaRecord).Serial > New SerialNumbers.SerialNumber(1UI))
        End Using
        ' The running server now answers the www query with the saved address.
        Assert.Equal("198.51.100.2", AnswerOf(Server.DnsPort, "www.editor.test"))
    End Sub

    <Fact>
    Public Sub BulkUpdateChangesTheAddressItNames()
        Using dlg As New RecordOptionsForm
            Drive(Sub() dlg.ShowDialog(), Sub(f)
                                               dlg.TopRadioButton.Checked = True
                                               ' OK is clicked once inside the fill, after picking
                                               ' the radio option and before the address boxes are
                                               ' filled; Drive clicks it a second time afterwards.
                                               dlg.OkButton.PerformClick()
                                               dlg.GetPrimaryIp.Text = "198.51.100.1"
                                               dlg.GetSecondaryIp.Text = "198.51.100.9"
                                           End Sub, Function(f) dlg.OkButton)
            Assert.Equal("1 zone(s) updated", ZoneRequests.SendBulkUpdate(dlg.GetUpdate()))
        End Using
        Assert.Equal("198.51.100.9", AnswerOf(Server.DnsPort, "www.editor.test"))
    End Sub

    <Fact>
    Public Sub ZoneTransferAccessIsSavedAndReadBack()
        Using f As New DnsApplication.frmMain
            f.LoadZone()
            ' Only the start address is given, so a single address is added; the test calls no
            ' save, yet expects the server to hold the address.
            Drive(Sub() f.AddTransferAddress(), Sub(d) CType(d, IpEntryDialog).StartAddress.Text = "203.0.113.7", Function(d) CType(d.AcceptButton, Button))
        End Using
        Dim options As ZoneOptions = Nothing
        ZoneRequests.GetZone(Zone, options)
        Assert.True(options._transferList.Contains(SdnsIP.Parse("203.0.113.7")))
    End Sub

    <Fact>
    Public Sub KeysAreMadeImportedSavedAndReadBack()
        Dim path = IO.Path.GetTempFileName()
        ' An RSA zone key labelled old, saved to a temporary file so that ImportKeys can read it
        ' back.
        Dim made As New DnsKeyTools.DnsKeyPair(DnsKeyTools.DnsKeyPair.KeyKind.ZONE, DnsKeyTools.DnsAlgorithm.RSASHA256, 1024) With {.Label = "old", .Created = Date.UtcNow}
        Dim doc As New Xml.XmlDocument
        doc.AppendChild(doc.CreateElement("keys")).AppendChild(doc.CreateElement("key"))
        Dim el = CType(doc.DocumentElement.FirstChild, Xml.XmlElement)
        made.SaveToXml(el)
        ' The file names the algorithm by number: its names are hidden strings.
        el.SetAttribute(StringTable.GetString(-1683174837), "8")
        doc.Save(path)
        Using dlg As New DnsKeysDialog(Zone, False)
            dlg.Show()
            ' The new key is added before the import, so on the server it comes first and the
            ' imported key second.
            dlg.AddKey(DnsKeyTools.DnsKeyPair.KeyKind.KEY)
            dlg.ImportKeys(path)
            Assert.True(dlg.SaveKeys())
        End Using
        IO.File.Delete(path)
        Dim keys = ZoneRequests.GetDnsSecKeys(Zone)
        Assert.Equal(DnsKeyTools.DnsKeyPair.KeyKind.KEY, keys(0).Kind)
        ' The imported key keeps its key tag and label through the file, the dialog and the
        ' server.
        Assert.Equal(made.KeyTag, keys(1).KeyTag)
        Assert.Equal("old", keys(1).Label)
    End Sub

End Class
