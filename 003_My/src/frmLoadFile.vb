Imports System.ComponentModel

''' <summary>
''' Loads the cache snapshot file named on the command line into RootNode. Negative entries are
''' left out while View > Negatives is unchecked.
''' </summary>
Public Class frmLoadFile
    Private FileName As String
    Private Negatives As Boolean

    Private Sub frmLoadFile_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        FileName = My.Application.CommandLineArgs(0)
        Negatives = frmMain.mnuNegative.Checked
        bgwLoad.RunWorkerAsync()
    End Sub

    Private Sub bgwLoad_DoWork(sender As Object, e As DoWorkEventArgs) Handles bgwLoad.DoWork
        e.Result = LoadSnapshot(FileName, Negatives)
    End Sub

    Private Sub bgwLoad_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bgwLoad.RunWorkerCompleted
        If e.Error IsNot Nothing Then
            frmMain.StatusText.Text = "Could not load " & FileName
            MsgBox("Could not load cache snapshot file:" & vbCrLf & FileName & vbCrLf & vbCrLf & e.Error.Message, MsgBoxStyle.Exclamation, My.Application.Info.Title)
        Else
            frmMain.StatusText.Text = CInt(e.Result) & " domain names loaded from " & FileName
        End If
        Close()
    End Sub

    ''' <summary>
    ''' Adds the names and records of a snapshot file to RootNode and returns the number of names
    ''' that got records. The file is a sequence of names up to its end; each name (wire format,
    ''' uncompressed) is followed by a VZInt record count and that many records: VZInt type,
    ''' Int32 TTL, Bool NX, VZInt data length and the RDATA (wire format, names uncompressed).
    ''' </summary>
    Friend Shared Function LoadSnapshot(fileName As String, negatives As Boolean) As Integer
        Dim rdr As New BAReader(IO.File.ReadAllBytes(fileName))
        Dim ct As Integer = 0
        Do Until rdr.EndOfBA
            Dim name As DomName = rdr.ReadDomName()
            Dim node As CacheNode = Nothing
            rdr.ReadList(Sub()
                             Dim type As Integer = rdr.ReadVZInt()
                             Dim ttl As Integer = rdr.ReadInt32()
                             Dim nx As Boolean = rdr.ReadBool()
                             Dim data As Byte() = rdr.Read(rdr.ReadVZInt())
                             If nx AndAlso Not negatives Then Exit Sub
                             If node Is Nothing Then
                                 node = RootNode.CreateNode(name)
                                 ct += 1
                             End If
                             node.Add(ttl, type, nx, data)
                         End Sub)
        Loop
        Return ct
    End Function

End Class
