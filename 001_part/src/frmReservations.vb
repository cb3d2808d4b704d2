''' <summary>
''' A dialog that keeps a list of DHCP reservations in a ListView, where each row stores its
''' dhcpReservation in Tag, so the rows themselves are the working copy. LoadData stores the
''' option-set groups and fills the rows. SaveData rebuilds a reservation list from the rows in
''' display order and hands back the groups. Add and Edit open a frmReservation child and handle its
''' FormClosing event. An OK close is checked against the other rows and the subnet delegate, and
''' the close is cancelled if the check fails. Column clicks change a sorter that is shared across
''' clicks.
''' </summary>
Public Class frmReservations

    ''' <summary>
    ''' Delegate called with an IP address that returns whether the address is a valid client
    ''' address in the subnet. It is passed to each child form and is also the last check in
    ''' IsNewResOK.
    ''' </summary>
    Friend IPinSubNet As OptionsUI.IPinSubNetDG
    ''' <summary>
    ''' Replaced as a whole after each accepted child dialog, because the child returns its own
    ''' group list from SaveGroups.
    ''' </summary>
    Private Groups As List(Of DhcpOptionsSet)

    ''' <summary>
    ''' Compares ListView rows through the reservations stored in their Tag, not only through their
    ''' text.
    ''' </summary>
    Private Class ReservationSorter
        Implements IComparer

        Friend SortCol As Integer = 0
        Friend Reverse As Boolean = False

        ''' <summary>
        ''' Reverse negates the result, which flips ascending order to descending.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            If Reverse Then
                Return -Compare2(x, y)
            Else
                Return Compare2(x, y)
            End If
        End Function

        Public Function Compare2(ByVal x As Object, ByVal y As Object) As Integer
            Dim lvi_x As ListViewItem = CType(x, ListViewItem)
            Dim lvi_y As ListViewItem = CType(y, ListViewItem)

            Dim res_x As dhcpReservation = CType(lvi_x.Tag, dhcpReservation)
            Dim res_y As dhcpReservation = CType(lvi_y.Tag, dhcpReservation)

            ' Column 0 sorts by IP, column 1 by name or hardware address, and columns 2 and 3 by
            ' the text shown.
            Select Case SortCol
                Case 0
                    Return res_x.IPAddr.CompareTo(res_y.IPAddr)

                Case 1
                    ' Name reservations sort after hardware ones. A name row compared with a
                    ' hardware row returns 1, so hardware rows come first in ascending order.
                    If res_x.ByName Then
                        If Not res_y.ByName Then
                            Return 1
                        End If

                        Return res_x.Name.CompareTo(res_y.Name)
                    Else
                        If res_y.ByName Then
                            Return -1
                        End If

                        Return res_x.HWAddr.CompareTo(res_y.HWAddr)
                    End If

                Case 2, 3
                    Return lvi_x.SubItems(SortCol).Text.CompareTo(lvi_y.SubItems(SortCol).Text)

            End Select
            ' Reached for any column index other than 0 to 3.
            Throw New Exception("Unknown column")
        End Function
    End Class

    Public Sub New()
        InitializeComponent()
        lstRes.ListViewItemSorter = New ReservationSorter
    End Sub

    Friend Sub LoadData(ByVal reservations As List(Of dhcpReservation),
                        ByVal groups As List(Of DhcpOptionsSet))
        Me.Groups = groups

        ' Groups must be set first, because AddReservation looks up group names through GroupName.
        reservations.ForEach(AddressOf AddReservation)
    End Sub

    Friend Sub SaveData(ByRef reservations As List(Of dhcpReservation),
                        ByRef groups As List(Of DhcpOptionsSet))
        ' The caller's variable is replaced by a new list in the current display order, not by the
        ' list passed to LoadData.
        reservations = New List(Of dhcpReservation)
        For Each lvi As ListViewItem In lstRes.Items
            reservations.Add(CType(lvi.Tag, dhcpReservation))
        Next
        groups = Me.Groups
    End Sub

    Friend Function AddReservation(ByVal res As dhcpReservation) As ListViewItem
        Dim lvi As New ListViewItem(res.IPAddr.ToString)
        lvi.SubItems.Add(If(res.ByName, res.Name, modDHCP.HWToString(res.HWAddr)))
        ' A negative ID shows "<Reservation>" and 0 shows "<Default>". A positive ID shows the
        ' group name, so 3 shows the name of the group whose ID is 3.
        lvi.SubItems.Add(If(res.OptionSetID < 0, "<Reservation>",
            If(res.OptionSetID = 0, "<Default>", GroupName(res.OptionSetID))))
        lvi.SubItems.Add(If(res.ByName, "<n/a>",
                            If(String.IsNullOrEmpty(res.SupplyHN), "<none>", res.SupplyHN)))

        lvi.Tag = res
        lstRes.Items.Add(lvi)

        Return lvi
    End Function

    Private Function GroupName(ByVal gID As Integer) As String
        For Each grp As DhcpOptionsSet In Groups
            If grp.ID = gID Then
                Return grp.Name
            End If
        Next

        ' A positive OptionSetID with no matching group throws, so groups must stay consistent
        ' with the reservations.
        Throw New Exception("Group " & gID & " not found")
    End Function

    Private Sub btnsRes_ClickedAdd() Handles btnsRes.ClickedAdd
        Dim frm As New frmReservation With {
            .IPinSubNet = Me.IPinSubNet,
            .GroupInUse = AddressOf GroupInUse
        }
        ' Validation runs in the closing handler rather than after ShowDialog, so a rejected entry
        ' can cancel the close and keep the child open.
        AddHandler frm.FormClosing, AddressOf FrmReservationClosing
        frm.LoadGroups(Groups)

        frm.ShowDialog()
        frm.Dispose()
    End Sub

    Private Sub btnsRes_ClickedEdit() Handles btnsRes.ClickedEdit
        If lstRes.SelectedIndices.Count = 0 Then Return

        Dim frm As New frmReservation With {
            .IPinSubNet = Me.IPinSubNet,
            .GroupInUse = AddressOf GroupInUse
        }
        AddHandler frm.FormClosing, AddressOf FrmReservationClosing
        frm.LoadGroups(Groups)
        ' Edit always works on the first selected row.
        frm.LoadData(CType(lstRes.SelectedItems(0).Tag, dhcpReservation))

        frm.ShowDialog()
        frm.Dispose()
    End Sub

    Private Sub btnsRes_ClickedRemove() Handles btnsRes.ClickedRemove
        If lstRes.SelectedIndices.Count = 0 Then Return

        lstRes.Items.RemoveAt(lstRes.SelectedIndices(0))
    End Sub

    ''' <summary>
    ''' Given to the child as a delegate. skipCurSel leaves out the selected row, so the reservation
    ''' being edited does not count as using its own group.
    ''' </summary>
    Private Function GroupInUse(ByVal skipCurSel As Boolean,
                                ByVal grpID As Integer) As Boolean
        For I As Integer = 0 To lstRes.Items.Count - 1
            If skipCurSel AndAlso I = lstRes.SelectedIndices(0) Then Continue For

            If CType(lstRes.Items(I).Tag, dhcpReservation).OptionSetID = grpID Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub FrmReservationClosing(ByVal sender As Object,
                                      ByVal e As System.Windows.Forms.FormClosingEventArgs)
        Dim f As frmReservation = CType(sender, frmReservation)
        If f.DialogResult <> Windows.Forms.DialogResult.OK Then Return

        Dim res As dhcpReservation = f.SaveData
        If Not IsNewResOK(f.Adding, res) Then
            e.Cancel = True
            Return
        End If

        Groups = f.SaveGroups
        ' Editing replaces the old row with a new one, which relies on the selection still
        ' pointing at the edited row.
        If Not f.Adding Then lstRes.Items.RemoveAt(lstRes.SelectedIndices(0))
        AddReservation(res).Selected = True
    End Sub

    Private Function IsNewResOK(ByVal adding As Boolean,
                                ByVal res As dhcpReservation) As Boolean
        For I As Integer = 0 To lstRes.Items.Count - 1
            ' When editing, the row being edited is not compared with itself.
            If Not adding AndAlso lstRes.SelectedIndices(0) = I Then Continue For
            Dim r As dhcpReservation = CType(lstRes.Items(I).Tag, dhcpReservation)

            ' The IP address must be unique across all other rows, whatever kind of reservation
            ' they are.
            If r.IPAddr = res.IPAddr Then
                MessageBox.Show("A reservation for that IP address is already in the list",
                                "DHCP Lease", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

            If res.ByName Then
                ' A name reservation only clashes with another name reservation that has the same
                ' name.
                If Not r.ByName OrElse res.Name <> r.Name Then Continue For

                MessageBox.Show("A reservation for that name is already in the list",
                                "DHCP Lease", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

            ' A hardware reservation only clashes with another hardware reservation that has the
            ' same address.
            If r.ByName OrElse res.HWAddr <> r.HWAddr Then Continue For

            MessageBox.Show("A reservation for that hardware address is already in the list",
                            "DHCP Lease", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Next

        ' The subnet check runs only after every row has passed the duplicate checks.
        If IPinSubNet(res.IPAddr) Then Return True

        MessageBox.Show("IP address is not a valid client address in DHCP subnet",
                        "DHCP Plug-In", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return False
    End Function

    Private Sub lstRes_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstRes.DoubleClick
        btnsRes_ClickedEdit()
    End Sub

    Private Sub lstRes_SelectedIndexChanged(ByVal sender As Object,
                                            ByVal e As System.EventArgs) Handles lstRes.SelectedIndexChanged
        btnsRes.EnableEditRemove = lstRes.SelectedIndices.Count > 0
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object,
                            ByVal e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object,
                                ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub lstRes_ColumnClick(ByVal sender As Object,
                                   ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstRes.ColumnClick
        Dim sorter As ReservationSorter = CType(lstRes.ListViewItemSorter, ReservationSorter)

        ' Clicking the same column again flips the direction, and a new column starts ascending.
        If sorter.SortCol = e.Column Then
            sorter.Reverse = Not sorter.Reverse
        Else
            sorter.SortCol = e.Column
            sorter.Reverse = False
        End If

        lstRes.Sort()
    End Sub
End Class
