Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Keeps one copy of a GUI per name: the first holds a loopback port derived from the name; a later copy finds it taken,
''' tells the first (whose callback then runs on the thread that created its guard) and learns IsFirstInstance = False.
''' </summary>
Friend NotInheritable Class SingleInstanceGuard
    Implements IDisposable

    Private ReadOnly listener As TcpListener
    Private ReadOnly callback As Action
    Private ReadOnly invoker As Control

    Friend ReadOnly IsFirstInstance As Boolean

    Friend Sub New(ByVal name As String, ByVal callback As Action)
        Me.callback = callback
        Dim h As Byte()
        Using sha As New System.Security.Cryptography.SHA1Managed
            h = sha.ComputeHash(Text.Encoding.UTF8.GetBytes(name))
        End Using
        Dim port = 20000 + (h(0) * 256 + h(1)) Mod 20000
        listener = New TcpListener(IPAddress.Loopback, port)
        listener.ExclusiveAddressUse = True
        Try
            listener.Start()
            IsFirstInstance = True
        Catch ex As SocketException
            listener = Nothing
        End Try
        If IsFirstInstance Then
            invoker = New Control
            invoker.CreateControl()
            listener.BeginAcceptTcpClient(AddressOf OnOtherInstance, Nothing)
        Else
            Try
                Using c As New TcpClient
                    c.Connect(IPAddress.Loopback, port)
                End Using
            Catch
            End Try
        End If
    End Sub

    Private Sub OnOtherInstance(ByVal ar As IAsyncResult)
        Try
            listener.EndAcceptTcpClient(ar).Close()
            listener.BeginAcceptTcpClient(AddressOf OnOtherInstance, Nothing)
        Catch
            Exit Sub
        End Try
        If callback IsNot Nothing Then invoker.BeginInvoke(callback)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If listener IsNot Nothing Then listener.Stop()
        If invoker IsNot Nothing Then invoker.Dispose()
    End Sub
End Class
