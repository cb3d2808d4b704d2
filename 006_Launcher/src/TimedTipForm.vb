' Displays text at a point given in a control's client coordinates, then closes itself when it
' loses focus, when the label is clicked, or when the optional timer fires.
Partial Public NotInheritable Class TimedTipForm

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub TimedTipForm_LostFocus() Handles Me.LostFocus
        Me.Close()
    End Sub

    Public Sub ShowTip(ByVal text As String, ByVal time As Integer, ByVal x As Integer, ByVal y As Integer, ByVal rCtrl As Control)
        TipLabel.Text = text
        Me.Location = rCtrl.PointToScreen(New Point(x, y))
        If time > 0 Then
            ' Seconds become milliseconds (3 gives 3000); a time of zero or less leaves the timer
            ' off.
            HideTimer.Interval = time * 1000
            HideTimer.Enabled = True
        End If
        MyBase.Show()
    End Sub

    Private Sub ToolTipLooklike_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TipLabel.Click
        Me.Close()
    End Sub

    Private Sub HideTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles HideTimer.Tick
        HideTimer.Enabled = False
        Me.Close()
    End Sub
End Class
