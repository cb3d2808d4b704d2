Imports System.Windows.Forms
Imports WelviLix.SimpleDNS
Imports WelviLix.SimpleDNS.Plugin
Imports Xunit

Public Class DhcpReservationsTests

    Private Shared ReadOnly InLan As OptionsUI.IPinSubNetDG = Function(ip) ip.ToString.StartsWith("192.168.1.")

    ''' <summary>
    ''' Giving a name makes a by-name reservation; Open passes no MAC with it. Group 0 is the
    ''' default options set.
    ''' </summary>
    Private Shared Function Res(ip As String, mac As String, Optional name As String = Nothing, Optional group As Integer = 0) As dhcpReservation
        Return New dhcpReservation With {.IPAddr = SdnsIPv4.Parse(ip), .ByName = name IsNot Nothing, .Name = name,
                                         .HWAddr = If(mac Is Nothing, Nothing, ByteLabel.FromHex(mac)), .OptionSetID = group}
    End Function

    ''' <summary>The reservations dialog, shown, with a MAC reservation and a name reservation in group "phones".</summary>
    Private Shared Function Open() As frmReservations
        ' The two reservations are loaded out of address order. Group ID 1 is phones.
        Dim f As New frmReservations With {.IPinSubNet = InLan}
        f.LoadData(New List(Of dhcpReservation) From {Res("192.168.1.30", "00155D000001"), Res("192.168.1.20", Nothing, "printer", 1)},
                   New List(Of DhcpOptionsSet) From {New DhcpOptionsSet With {.ID = 1, .Name = "phones"}})
        f.Show()
        Return f
    End Function

    ''' <summary>Fills the reservation dialog as a user would (name Nothing: by MAC) and clicks OK.</summary>
    Private Shared Function Fill(ip As String, mac As String, name As String) As Action(Of Form)
        ' With a name, the dialog is switched to by-name before the name is typed, and the MAC box
        ' is left as it is.
        Return Sub(d)
                   Dim r = CType(d, frmReservation)
                   r.txtIP.Text = ip
                   If name Is Nothing Then r.txtMAC.Text = mac Else r.radName.Checked = True : r.txtName.Text = name
                   ClickOK(r)
               End Sub
    End Function

    ''' <summary>
    ''' Calls the private column-click handler through reflection, as a click on the column header
    ''' would.
    ''' </summary>
    Private Shared Sub SortBy(f As frmReservations, column As Integer)
        GetType(frmReservations).GetMethod("lstRes_ColumnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(f, {Nothing, New ColumnClickEventArgs(column)})
    End Sub

    ''' <summary>
    ''' Returns one column's texts in the list's current row order.
    ''' </summary>
    Private Shared Function Column(f As frmReservations, index As Integer) As String()
        Return f.lstRes.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(index).Text).ToArray
    End Function

    <Fact>
    Public Sub ReservationsAreAddedEditedSortedAndRemoved()
        Using f = Open()
            ' Add: the supplied host name is set before Fill types the address and the MAC.
            Answering(Sub() ClickStrip(f.btnsRes, 0),
                      Sub(d)
                          CType(d, frmReservation).txtSupplyHN.Text = "nas"
                          Fill("192.168.1.10", "00-15-5d-00-00-09", Nothing)(d)
                      End Sub)
            Answering(Sub() ClickStrip(f.btnsRes, 1),
                      Sub(d)
                          Dim r = CType(d, frmReservation)
                          ' The MAC typed with dashes and in lower case comes back colon-separated
                          ' and in upper case.
                          Assert.Equal("00:15:5D:00:00:09", r.txtMAC.Text)
                          ' Index 2 is phones, as the group column below shows.
                          r.cmbOptions.SelectedIndex = 2
                          ClickOK(r)
                      End Sub)
            ' Rows are kept sorted by address; clicking that column again reverses the order.
            Assert.Equal({"192.168.1.10", "192.168.1.20", "192.168.1.30"}, Column(f, 0))
            ' Clicking the address column while it is the sort column reverses the order.
            SortBy(f, 0)
            Assert.Equal({"192.168.1.30", "192.168.1.20", "192.168.1.10"}, Column(f, 0))
            ' Column 1 sorts by its text, so the MACs come before the name printer.
            SortBy(f, 1)
            Assert.Equal({"00:15:5D:00:00:01", "00:15:5D:00:00:09", "printer"}, Column(f, 1))
            Assert.Equal({"<Default>", "phones", "phones"}, Column(f, 2))
            ' After that sort the third row is printer's reservation, which Remove deletes.
            f.lstRes.Items(2).Selected = True
            ClickStrip(f.btnsRes, 2)
            Dim saved As List(Of dhcpReservation) = Nothing, groups As List(Of DhcpOptionsSet) = Nothing
            f.SaveData(saved, groups)
            ' SaveData keeps the list's row order, so .30 comes before .10.
            Assert.Equal({"192.168.1.30", "192.168.1.10"}, saved.Select(Function(r) r.IPAddr.ToString))
            Assert.Equal(1, saved(1).OptionSetID)
            ' The edit kept the host name that was set on Add.
            Assert.Equal("nas", saved(1).SupplyHN)
        End Using
    End Sub

    ''' <summary>Clashes with the list and bad entries are refused with their message, and nothing is added; a group in use is not deleted.</summary>
    <Fact>
    Public Sub ReservationsRefuseClashesAndBadEntries()
        Dim texts As New List(Of String)
        Using f = Open()
            ' Each entry clashes with Open's list or is bad: a taken address, a taken MAC, a taken
            ' name, an address outside 192.168.1., a three-part address, a bad MAC and a blank
            ' name.
            For Each e In {({"192.168.1.30", "00155D000002", Nothing}), ({"192.168.1.31", "00155D000001", Nothing}),
                           ({"192.168.1.32", Nothing, "printer"}), ({"192.168.2.5", "00155D000003", Nothing}),
                           ({"192.168.1", "00155D000003", Nothing}), ({"192.168.1.33", "00:zz", Nothing}), ({"192.168.1.33", Nothing, " "})}
                ' Fill answers the reservation dialog and MessageInto answers its refusal.
                ' Answering then closes the dialog that was left open.
                Answering(Sub() ClickStrip(f.btnsRes, 0), Fill(e(0), e(1), e(2)), MessageInto(texts))
            Next
            Answering(Sub() ClickStrip(f.btnsRes, 0),
                      Sub(d)
                          Dim r = CType(d, frmReservation)
                          ' Deleting phones is refused because printer uses it, and the group list
                          ' keeps its 3 entries. If the Assert fails here, Answering rethrows the
                          ' failure after act returns.
                          r.cmbOptions.SelectedIndex = 2
                          r.btnDelGroup.PerformClick()
                          Assert.Equal(3, r.cmbOptions.Items.Count)
                      End Sub, MessageInto(texts))
            ' None of the refused entries was added.
            Assert.Equal(2, f.lstRes.Items.Count)
        End Using
        Assert.Equal({"A reservation for that IP address is already in the list", "A reservation for that hardware address is already in the list",
                      "A reservation for that name is already in the list", "IP address is not a valid client address in DHCP subnet",
                      "IP address is invalid", "Hardware address is invalid", "Host name is required",
                      "This group is used by another reservation"}, texts)
    End Sub

End Class
