' Reads a binary dump file into a list of CacheRecord objects and shows them in a virtual-mode
' grid that can be sorted by clicking column headers. LoadFile checks a "DNS01" header and a
' version byte and shows the serial in the status bar. It then parses length-prefixed records
' until the end of the file, and the grid pulls each cell from the list. The records list and the
' comparer's column and direction persist between loads, so a reload re-applies the last chosen
' sort.
Imports System.IO
Imports System.Text
Imports System.Globalization
Imports System.Net

Public NotInheritable Class MainForm
  Private records As New List(Of CacheRecord)

  Private comparer As New RecordComparer


  Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
    Text = My.Application.Info.Title
  End Sub


  ''' <summary>
  ''' With no command-line arguments the Open dialog is shown at once; otherwise only the first
  ''' argument is loaded.
  ''' </summary>
  Private Sub MainForm_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
    If My.Application.CommandLineArgs.Count = 0 Then
      OpenMenuItem_Click(Nothing, Nothing)
    Else
      Me.LoadFile(My.Application.CommandLineArgs(0))
    End If
  End Sub


  ''' <summary>
  ''' Stays empty until a file passes the header checks, so Reload does nothing before the first
  ''' successful open.
  ''' </summary>
  Private currentFile As String = String.Empty

  Friend Sub LoadFile(ByVal fileName As String)
    Dim f As New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 4096, FileOptions.SequentialScan)
    Try

    Dim len As Integer
    Dim b(1023) As Byte

    f.Read(b, 0, 5)

    If Encoding.ASCII.GetString(b, 0, 5) <> "DNS01" Then
      f.Close()
      MsgBox("File is not a generated DB file or its format is unknown.", MsgBoxStyle.Critical, My.Application.Info.Title)
    Else
      Dim fileVersion As Integer = f.ReadByte()

      If fileVersion < 1 Or fileVersion > 1 Then
        f.Close()
        MsgBox("Unknown file version: " & fileVersion & ". Viewer knows only version 1.", MsgBoxStyle.Critical, My.Application.Info.Title)
      Else
        ' Only the first four of these eight bytes are used, as a big-endian serial.
        f.Read(b, 0, 8)

        Me.StatusDetail.Text = "Serial: " & Me.ReadUInt32(b, 0)

        ' RowCount is cleared before the list is replaced, so the grid stops asking for rows of
        ' the old list.
        Me.RecordGrid.RowCount = 0
        Me.records = New List(Of CacheRecord)

        Me.StatusMessage.Text = "Loading file..."

        Cursor = Cursors.WaitCursor

        ' Lets the status text and wait cursor paint before the blocking read loop starts.
        Application.DoEvents()

        Text = New FileInfo(fileName).Name & " - " & My.Application.Info.Title
        Me.currentFile = fileName

        Dim fileLength As Integer = CInt(f.Length)

        Dim r As CacheRecord
        Dim i As Integer
        Dim t As Integer
        Dim stamp As Long

        Do While f.Position < fileLength
          f.Read(b, 0, 2)
          ' Each record starts with a two-byte big-endian body length; for example, bytes 0x01
          ' 0x2C give 300.
          len = (CInt(b(0)) << 8) + CInt(b(1))
          f.Read(b, 0, len)
          r = New CacheRecord()
          ' Body layout: byte 0 enabled, 1 visible, 2 to 5 stamp, 6 rank flag, 7 to 10 rank, then
          ' four big-endian Int32 values at 11, 15, 19 and 23.
          r.IsEnabled = b(0) <> 0
          r.IsVisible = b(1) <> 0
          ' Four big-endian bytes of stamp; zero means no time and leaves LastModified as Nothing.
          stamp = (CLng(b(2)) << 24) + (CLng(b(3)) << 16) + (CLng(b(4)) << 8) + CLng(b(5))
          If stamp = 0 Then
            r.LastModified = Nothing
          Else
            r.LastModified = New DateTime(621355968000000000L).AddSeconds(stamp).ToString(CultureInfo.CurrentCulture)
          End If
          r.HasRank = b(6) <> 0
          r.Rank = Me.ReadUInt32(b, 7)
          r.Width = Me.ReadInt32(b, 11)
          r.Height = Me.ReadInt32(b, 15)
          r.Depth = Me.ReadInt32(b, 19)
          r.Size = Me.ReadInt32(b, 23)
          ' Byte 27 holds the encoded name's length less one, so after adding 28, i points at the
          ' byte following the name.
          i = b(27) + 1
          r.Name = Me.ReadName(b, 28)
          i += 28
          t = b(i)
          i += 1
          If t = 0 Then
            r.Category = String.Empty
          Else
            Dim bb(t - 1) As Byte
            Array.Copy(b, i, bb, 0, t)
            ' IPAddress takes 4 bytes as IPv4 and 16 as IPv6, and throws for any other length.
            Dim address As New IPAddress(bb)
            r.Category = address.ToString()
            i += t
          End If

          ' This length byte is stored plus one, so a stored zero means no description.
          t = b(i) - 1
          i += 1
          If t = -1 Then
            r.Description = Nothing
          Else
            Dim bb(t - 1) As Byte
            Array.Copy(b, i, bb, 0, t)
            Dim address As New IPAddress(bb)
            i += t
            r.Description = address.ToString() & "#" & b(i)

            i += 1
          End If

          ' Whatever remains of the body, up to len, is the UTF-8 author text.
          r.Author = Encoding.UTF8.GetString(b, i, len - i)
          Me.records.Add(r)
        Loop

        f.Close()

        ' SortColumn stays -1 until a header is clicked, and until then records keep file order.
        If Me.comparer.SortColumn >= 0 Then
          Me.records.Sort(Me.comparer)
        End If
      End If
    End If

    Me.RecordGrid.RowCount = Me.records.Count

    Me.StatusMessage.Text = CStr(Me.records.Count) & " rows loaded"

    Finally
      f.Close()
      Cursor = Cursors.Default
    End Try
  End Sub


  Private Function ReadInt32(ByVal b As Byte(), ByVal i As Integer) As Integer
    ' Big-endian read with sign: bytes FF FF FF FE give -2.
    Return (CInt(b(i)) << 24) + (CInt(b(i + 1)) << 16) + (CInt(b(i + 2)) << 8) + CInt(b(i + 3))
  End Function


  Private Function ReadUInt32(ByVal b As Byte(), ByVal i As Integer) As UInt32
    Return (CUInt(b(i)) << 24) + (CUInt(b(i + 1)) << 16) + (CUInt(b(i + 2)) << 8) + CUInt(b(i + 3))
  End Function


  ''' <summary>
  ''' Decodes length-prefixed labels joined by dots and stops at a zero length; for example, 3 a b c
  ''' 2 d e 0 gives "abc.de". Each byte becomes one character.
  ''' </summary>
  Private Function ReadName(ByVal b As Byte(), ByVal i As Integer) As String
    If b.Length = 1 Then
      Return "."
    End If

    Dim j As Integer
    Dim sb As New StringBuilder(b.Length - 2)

    Dim len As Integer = b(i)

    Do While len > 0
      If sb.Length > 0 Then
        sb.Append("."c)
      End If

      For j = 1 To len
        sb.Append(ChrW(b(i + j)))
      Next

      i += len + 1
      len = b(i)
    Loop

    Return sb.ToString()
  End Function


  Private Sub RecordGrid_CellValueNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValueEventArgs) Handles RecordGrid.CellValueNeeded
    ' In virtual mode the grid holds no data, so each cell shows the same value that is used for
    ' sorting its column.
    e.Value = Me.records(e.RowIndex).GetSortKey(e.ColumnIndex)
  End Sub


  Private Sub RecordGrid_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles RecordGrid.ColumnHeaderMouseClick
    ' A new column starts ascending, and a repeated click flips the direction. Refresh then
    ' repaints rows from the re-sorted list.
    If e.ColumnIndex <> Me.comparer.SortColumn Then
      Me.comparer.Descending = False
      Me.comparer.SortColumn = e.ColumnIndex
    Else
      Me.comparer.Descending = Not Me.comparer.Descending
    End If
    Cursor = Cursors.WaitCursor
    Me.records.Sort(Me.comparer)
    Me.RecordGrid.Refresh()
    Cursor = Cursors.Default
  End Sub


  Private Sub ExitMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExitMenuItem.Click
    Close()
  End Sub


  Private Sub OpenMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OpenMenuItem.Click
    With Me.OpenDialog
      .CheckFileExists = True
      .DefaultExt = "bin"
      .FileName = String.Empty
      .Filter = "Dump files (*.bin)|*.bin"
      .Multiselect = False
      .Title = "Open"
      .ShowHelp = False
      If .ShowDialog() <> DialogResult.OK Then
        Exit Sub
      End If
      Me.LoadFile(.FileName)
    End With
  End Sub


  Private Sub ReloadMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ReloadMenuItem.Click
    If Me.currentFile.Length > 0 Then
      Me.LoadFile(currentFile)
    End If
  End Sub


  Private NotInheritable Class RecordComparer
    Implements IComparer(Of CacheRecord)


    Public Function Compare(ByVal x As CacheRecord, ByVal y As CacheRecord) As Integer Implements IComparer(Of CacheRecord).Compare
      Dim c As IComparable = x.GetSortKey(Me.SortColumn)
      Dim c2 As IComparable = y.GetSortKey(Me.SortColumn)
      Dim i As Integer

      ' Nothing sorts before any value when ascending. Because the whole result is negated below,
      ' it sorts last when descending.
      If c Is Nothing Then
        If c2 Is Nothing Then
          i = 0
        Else
          i = -1
        End If
      Else
        If c2 Is Nothing Then
          i = 1
        Else
          i = c.CompareTo(c2)
        End If
      End If

      If Me.Descending Then
        i = -i
      End If

      Return i
    End Function


    Friend SortColumn As Integer = -1

    Friend Descending As Boolean
  End Class
End Class
