Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports Xunit

Public Class ZoneDBViewerTests

    ' One record as the viewer reads it: flags, stamp, rank, sizes, name, address, nameserver, text.
    Private Shared Function MakeRecord(name As String, rank As Integer, author As String) As Byte()
        Dim body As New List(Of Byte) From {1, 0, 0, 0, 0, 0, 1}
        ' Each integer is written big-endian by reversing BitConverter's bytes on a little-endian
        ' machine: rank 5 becomes 00 00 00 05.
        For Each v In {rank, 10, 20, 30, 40}
            body.AddRange(BitConverter.GetBytes(v).Reverse())
        Next
        Dim encName As New List(Of Byte)
        For Each label In name.Split("."c)
            encName.Add(CByte(label.Length))
            encName.AddRange(Encoding.ASCII.GetBytes(label))
        Next
        encName.Add(0)
        body.Add(CByte(encName.Count - 1))
        body.AddRange(encName)
        body.AddRange({4, 192, 0, 2, 1})
        body.Add(0)
        body.AddRange(Encoding.UTF8.GetBytes(author))
        ' A two-byte big-endian length prefix.
        Return {CByte(body.Count >> 8), CByte(body.Count And 255)}.Concat(body).ToArray()
    End Function

    <Fact>
    Public Sub LoadFileListsRecordsSortedByColumn()
        Dim path = IO.Path.GetTempFileName()
        ' The header: "DNS01", one byte, then 0 0 0 7 before four zero bytes. The status line
        ' reads these as serial 7.
        Dim data As New List(Of Byte)(Encoding.ASCII.GetBytes("DNS01"))
        data.Add(1)
        data.AddRange({0, 0, 0, 7, 0, 0, 0, 0})
        data.AddRange(MakeRecord("www.example.com", 5, "first"))
        data.AddRange(MakeRecord("mail.example.com", 2, "second"))
        File.WriteAllBytes(path, data.ToArray())
        Using f As New MainForm()
            f.LoadFile(path)
            Assert.Equal(2, f.RecordGrid.RowCount)
            Assert.Equal("2 rows loaded", f.StatusMessage.Text)
            Assert.Equal("Serial: 7", f.StatusDetail.Text)
            Assert.Equal("www.example.com", f.RecordGrid.Rows(0).Cells(2).Value)
            Assert.Equal("192.0.2.1", f.RecordGrid.Rows(0).Cells(9).Value)
            ' The header-click handler is private, so it is invoked by reflection. Column 2 with
            ' row -1 is a click on the name column's header.
            Dim sortByName = GetType(MainForm).GetMethod("RecordGrid_ColumnHeaderMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            sortByName.Invoke(f, {Nothing, New DataGridViewCellMouseEventArgs(2, -1, 0, 0, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))})
            Assert.Equal("mail.example.com", f.RecordGrid.Rows(0).Cells(2).Value)
        End Using
        File.Delete(path)
    End Sub
End Class
