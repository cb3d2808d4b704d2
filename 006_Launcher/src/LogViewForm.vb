Imports System.IO
Imports System.ServiceProcess

Partial Public NotInheritable Class LogViewForm
  Inherits LogFormBase

  Friend _paused As Boolean
  Public Shared ComponentGuid As Guid = New Guid("84fa71c0-576c-11d9-8307-0800200c9a66")

  Public Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()
    ' Add any initialization after the InitializeComponent() call.
  End Sub

  Private holdingQueue As Queue(Of String)
  Private pauseImage As Image


  Private Sub LogViewForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' The image is kept here because blinking sets PauseLabel.Image to Nothing, and pausing must
    ' start with it restored.
    pauseImage = Me.PauseLabel.Image

    AppInfo.SendCommand(Commands.CommandId.ConnLog)
  End Sub

  ''' <summary>
  ''' Pairs with the ConnLog command sent on Load.
  ''' </summary>
  Public Overrides Sub ResetSession()
    AppState.LogView = Nothing
    AppInfo.SendCommand(Commands.CommandId.DiscLog)
  End Sub

  Friend Sub AppendMessage(ByVal lineBytes() As Byte)
    ' Lines can still arrive after the panel has been closed.
    If Me.IsDisposed Then
      Exit Sub
    End If

    Dim line As String = System.Text.Encoding.UTF8.GetString(lineBytes)
    If Me._paused Then
      'while paused, we add lines to the holding queue so we don't miss anything.
      While holdingQueue.Count >= AppState.ServerOptions.ActiveLogLines
        holdingQueue.Dequeue()
      End While
      holdingQueue.Enqueue(line)
    Else

      Dim lb As ListBox = Me.LogList
      lb.BeginUpdate()

      'remove items from the beginning of the log limiting it to the number of lines we're to display.
      'This is necessary because list boxes don't handle large number of lines well.
      While lb.Items.Count >= AppState.ServerOptions.ActiveLogLines
        lb.Items.RemoveAt(0)
      End While

      lb.Items.Add(line)
      'make the last line visible
      lb.TopIndex = lb.Items.Count - 1
      lb.EndUpdate()
      lb = Nothing
    End If
  End Sub

  Friend Sub AppendPackedMessages(ByVal packedLines() As Byte)
    If Me.IsDisposed Then
      Exit Sub
    End If

    If Me._paused = True Then
      Dim i As Integer
      While i < packedLines.Length
        ' Trimming before each enqueue keeps the queue at MaxLogLines at most, even when one
        ' packet holds more lines than that.
        While holdingQueue.Count >= AppState.ServerOptions.ActiveLogLines
          'remove items until we get <= number of lines we want in the listbox
          holdingQueue.Dequeue()
        End While
        ' Each packed entry is a 2-byte unsigned length followed by that many UTF-8 bytes, so a
        ' 3-byte line takes 5 bytes and the loop ends once i reaches the array end.
        Dim stringlength As Integer = BufferExtensions.GetUInt16(packedLines, i)
        i += 2
        'convert the UTF-8 bytes of the line to a string
        holdingQueue.Enqueue(System.Text.Encoding.UTF8.GetString(packedLines, i, stringlength))
        i += stringlength
      End While
      'while paused, we add lines to the holding queue so we don't miss anything.

    Else

      Dim lb As ListBox = Me.LogList
      lb.BeginUpdate()

      Dim i As Integer
      While i < packedLines.Length
        'remove items from the beginning of the log limiting it to the number of lines we're to display.
        'This is necessary because list boxes don't handle large number of lines well.
        While lb.Items.Count >= AppState.ServerOptions.ActiveLogLines
          lb.Items.RemoveAt(0)
        End While
        Dim length As Integer = BufferExtensions.GetUInt16(packedLines, i)
        i += 2
        lb.Items.Add(System.Text.Encoding.UTF8.GetString(packedLines, i, length))
        i += length
      End While

      'make the last line visible
      lb.TopIndex = lb.Items.Count - 1
      lb.EndUpdate()
      lb = Nothing
    End If
  End Sub

  Private Sub ContextMenu_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenu.Opening
    PauseItem.Checked = _paused
    ' While paused this still reflects the list, not the queued lines, and saving writes only the
    ' list.
    SaveItem.Enabled = LogList.Items.Count > 0
  End Sub

  Private Sub ClearLog(ByVal sender As Object, ByVal e As System.EventArgs) Handles ClearItem.Click
    LogList.Items.Clear()
    ' holdingQueue only exists while paused.
    If Not holdingQueue Is Nothing Then
      holdingQueue.Clear()
    End If
  End Sub

  Friend Sub SaveLogToFile(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveItem.Click
    Dim logFileLocation As String = AppState.UserDataPath & "\Log.txt"
    ' False overwrites any earlier Log.txt instead of appending.
    Dim fw As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(logFileLocation, False)

    'write the current contents of the listbox to the file
    For Each s As String In Me.LogList.Items
      fw.WriteLine(s)
    Next
    fw.Close()

    Try
      System.Diagnostics.Process.Start(logFileLocation)
    Catch ex As Exception
      AppState.ShowError("" & ex.Message & "" & logFileLocation)
    End Try
  End Sub

  Private Sub BlinkTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BlinkTimer.Tick
    ' Stops the blinking if the timer is still running once the panel is no longer paused.
    If Me._paused = False Then
      Me.BlinkTimer.Enabled = False
      Me.PauseLabel.Visible = False
      Exit Sub
    End If

    'flash the image
    If Me.PauseLabel.Image Is Nothing Then
      Me.PauseLabel.Image = Me.pauseImage
    Else
      Me.PauseLabel.Image = Nothing
    End If
  End Sub

  Friend Sub TogglePause(ByVal sender As Object, ByVal e As System.EventArgs) Handles PauseItem.Click, PauseLabel.Click
    Me._paused = Not Me._paused

    Me.PauseLabel.Visible = Me._paused
    Me.BlinkTimer.Enabled = Me._paused
    Dim lb As ListBox

    ' The queue is seeded with the lines already shown because unpausing rebuilds the list from
    ' the queue alone.
    If Me._paused = True Then
      'we're switching to pause
      Me.PauseLabel.Image = Me.pauseImage
      'create a new queue to hold incoming lines
      holdingQueue = New Queue(Of String)

      'copy the log lines thus far to the queue
      For Each s As String In Me.LogList.Items
        holdingQueue.Enqueue(s)
      Next
    Else
      'we're switching to unpause
      lb = Me.LogList
      lb.BeginUpdate()
      ' The list is cleared first since the queue already holds its old lines plus everything
      ' received while paused.
      lb.Items.Clear()

      'copy items from the queue to the listbox
      For Each s As String In holdingQueue
        lb.Items.Add(s)
      Next

      'make the last line visible
      lb.TopIndex = lb.Items.Count - 1
      lb.EndUpdate()
      lb = Nothing

      'release our queue
      holdingQueue = Nothing
    End If
  End Sub

End Class
