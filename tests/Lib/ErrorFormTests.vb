Imports WelviLix.SimpleDNS
Imports Xunit

Public Class ErrorFormTests

    <Fact>
    Public Sub ShowsTheExceptionAndItsInnerOnes()
        ' Show fills txtError with each exception's message, putting the inner one under a
        ' >>>InnerException: marker, and sets the shared frmErrorShowing flag; the flag is clear
        ' again once the form is closed and disposed.
        Using f As New frmError With {.ex = New InvalidOperationException("outer", New ArgumentException("inner"))}
            f.Show()
            Assert.True(frmError.frmErrorShowing)
            Assert.Contains("Message: outer", f.txtError.Text)
            Assert.Contains(">>>InnerException:", f.txtError.Text)
            Assert.Contains("Message: inner", f.txtError.Text)
            f.Close()
        End Using
        Assert.False(frmError.frmErrorShowing)
    End Sub

End Class
