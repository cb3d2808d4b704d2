' Shows an error-report dialog: on Load it formats application and environment details and the
' exception chain into txtError. Submit posts the report text, the user's comments and email as
' form values to a web endpoint, then thanks the user and closes. On failure it shows a message
' and the form stays open. The shared flag frmErrorShowing is true from Load until the form
' closes. Set ex before showing the form.
Imports System.Net
Imports System.Text

Public Class frmError

    Public Shared frmErrorShowing As Boolean
    ''' <summary>
    ''' Load walks the inner-exception chain by reassigning this field, so afterwards it holds the
    ''' last exception visited, not the one passed in.
    ''' </summary>
    Friend ex As Exception

    Private Sub frmError_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        frmErrorShowing = False
    End Sub

    Private Sub frmError_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        frmErrorShowing = True
        Text = My.Application.Info.Title
        If Not ex Is Nothing Then
            Dim s As New StringBuilder

            s.AppendLine("Assembly: " + My.Application.Info.AssemblyName + " (" + My.Application.Info.Title + ")")
            s.AppendLine("Version: " + My.Application.Info.Version.ToString)
            ' The pointer size in bytes times 8 gives 32 for a 32-bit process and 64 for a 64-bit
            ' one.
            s.AppendLine("Platform bits: " + (IntPtr.Size * 8).ToString)
            s.AppendLine("OS name: " + My.Computer.Info.OSFullName)
            s.AppendLine("OS version: " + Environment.OSVersion.ToString)
            s.AppendLine("CLR version: " + Environment.Version.ToString)
            s.AppendLine("Workingset: " + Environment.WorkingSet.ToString)
            s.AppendLine("Exception type: " + ex.GetType.ToString)
            s.AppendLine("Message: " + ex.Message)
            s.AppendLine("Source: " + ex.Source)
            s.AppendLine("Stack trace:")
            s.AppendLine(ex.StackTrace)
            ' Lists at most 10 inner exceptions, so a very long or looping chain cannot make the
            ' report endless.
            Dim cnt As Integer = 0
            While ex.InnerException IsNot Nothing And cnt < 10
                cnt += 1
                ex = ex.InnerException
                s.AppendLine(">>>InnerException:")
                s.AppendLine("Exception type: " + ex.GetType.ToString)
                s.AppendLine("Message: " + ex.Message)
                s.AppendLine("Source: " + ex.Source)
                s.AppendLine("Stack trace:")
                s.AppendLine(ex.StackTrace)
            End While
            txtError.Text = s.ToString
        End If
        ' Puts the caret at the start with nothing selected.
        txtError.Select(0, 0)
    End Sub

    Private Sub btnSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSubmit.Click
        Dim data As New Specialized.NameValueCollection
        data.Add("ERROR", txtError.Text)
        data.Add("COMMENTS", txtComments.Text)
        data.Add("EMAIL", txtEmail.Text)
        Dim wc As New WebClient
        Try
            ' WebClient.UploadValues sends the collection as a form-encoded POST. Any exception
            ' goes to the Catch, and the Finally still disposes the client after Exit Sub.
            wc.UploadValues("http://vendor.example/auto-error.ashx", data)
        Catch
            MsgBox("Failed to submit error report automatically!" & vbCrLf & vbCrLf &
                   "Please copy and paste the error information into" + vbCrLf + "an e-mail and send it to support@vendor.example",
                   MsgBoxStyle.Critical, My.Application.Info.Title)
            Exit Sub
        Finally
            wc.Dispose()
        End Try
        ' Reached only when the upload did not throw.
        MsgBox("Thank you!" & vbCrLf & vbCrLf &
               "We have received the error information and will" + vbCrLf + "try to resolve this as quickly as possible.",
               MsgBoxStyle.Information, My.Application.Info.Title)
        Me.Close()
    End Sub

End Class
