Imports WelviLix.SimpleDNS
Imports Xunit

Public Class GuardTests

    <Fact>
    Public Sub ASecondCopyWakesTheFirst()
        Dim woken = False
        ' The first guard's callback only sets woken; a second guard under the same name must not
        ' count as first and must make that callback run.
        Using first As New SingleInstanceGuard("sdnsgui_test", Sub() woken = True)
            Assert.True(first.IsFirstInstance)
            Using second As New SingleInstanceGuard("sdnsgui_test", Nothing)
                Assert.False(second.IsFirstInstance)
            End Using
            Dim t = Now.AddSeconds(5)
            ' Waits at most 5 seconds, pumping window messages every 20 ms, while the first guard
            ' is still alive.
            While Not woken AndAlso Now < t
                Windows.Forms.Application.DoEvents()
                Threading.Thread.Sleep(20)
            End While
        End Using
        Assert.True(woken)
    End Sub

End Class
