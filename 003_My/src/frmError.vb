''' <summary>
''' Shows details of an exception and lets the user send them, with their own comments and e-mail,
''' to a web endpoint. The shared frmErrorShowing flag is set true on Load and false on FormClosed,
''' so it reports whether an instance is between those two events. The caller must assign ex before
''' the form loads; if ex is Nothing, the text box keeps whatever it held before. Load builds the
''' report from assembly, OS and runtime facts, then the exception's type, message, source and stack
''' trace, and then up to ten nested inner exceptions, each in the same layout. Walking the chain
''' overwrites ex, so after Load it holds the last inner exception reached, not the original. Submit
''' posts the three text fields with WebClient.UploadValues. On any failure it tells the user to
''' send the report by e-mail and leaves the form open so the text can still be copied. On success
''' it thanks the user and closes the form.
''' </summary>
Public Class frmError
    Public Shared frmErrorShowing As Boolean

    Friend ex As Exception

    Private Sub frmError_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        frmErrorShowing = False
    End Sub

    Private Sub frmError_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        frmErrorShowing = True

        Me.Text = My.Application.Info.Title
        If ex IsNot Nothing Then
            Dim sb As New Text.StringBuilder
            sb.AppendLine("Assembly: " & My.Application.Info.AssemblyName & " (" & My.Application.Info.Title & ")")
            sb.AppendLine("Version: " & My.Application.Info.Version.ToString)
            sb.AppendLine("Platform bits: " & IntPtr.Size * 8)
            sb.AppendLine("OS name: " & My.Computer.Info.OSFullName)
            sb.AppendLine("OS version: " & Environment.OSVersion.ToString)
            sb.AppendLine("CLR version: " & Environment.Version.ToString)
            sb.AppendLine("Workingset: " & Environment.WorkingSet.ToString)
            sb.AppendLine("Exception type: " & ex.GetType.ToString)
            sb.AppendLine("Message: " & ex.Message)
            sb.AppendLine("Source: " & ex.Source)
            sb.AppendLine("Stack trace:")
            sb.AppendLine(ex.StackTrace)
            Dim j As Integer = 0
            While ex.InnerException IsNot Nothing And j < 10
                j += 1
                ex = ex.InnerException
                sb.AppendLine(">>>InnerException:")
                sb.AppendLine("Exception type: " & ex.GetType.ToString)
                sb.AppendLine("Message: " & ex.Message)
                sb.AppendLine("Source: " & ex.Source)
                sb.AppendLine("Stack trace:")
                sb.AppendLine(ex.StackTrace)
            End While
            txtError.Text = sb.ToString
        End If
        txtError.Select(0, 0)
    End Sub

    Private Sub btnSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSubmit.Click
        Dim vals As New Collections.Specialized.NameValueCollection
        vals.Add("ERROR", txtError.Text)
        vals.Add("COMMENTS", txtComments.Text)
        vals.Add("EMAIL", txtEmail.Text)

        Dim wb As New Net.WebClient
        Try
            wb.UploadValues("http://reports.example/auto-error.ashx", vals)
        Catch
            MsgBox("Failed to submit error report automatically!" & vbCrLf & vbCrLf & "Please copy and paste the error information into" & vbCrLf & "an e-mail and send it to support@helpdesk.example", MsgBoxStyle.Critical, My.Application.Info.Title)
            Exit Sub
        Finally
            wb.Dispose()
        End Try

        MsgBox("Thank you!" & vbCrLf & vbCrLf & "We have received the error information and will" & vbCrLf & "try to resolve this as quickly as possible.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, My.Application.Info.Title)
        Me.Close()
    End Sub

End Class
