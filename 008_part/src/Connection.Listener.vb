Imports System.Net.Sockets
Imports System.Reflection

' The GUI/command port: accepting connections and handing each message to the handler of its code.
' Handlers are methods of Connection marked <GuiCommand(code)>, in any Partial file of the class:
' Sub or Async Function ... As Task, taking the message's data (Byte()). They run one at a time
' on ServerHost.UiContext.
Partial Friend NotInheritable Class Connection

    <AttributeUsage(AttributeTargets.Method)>
    Friend NotInheritable Class GuiCommandAttribute
        Inherits Attribute
        Friend ReadOnly Code As InMsgType
        ''' <summary>code is an InMsgType (an attribute argument must be of a public type).</summary>
        Public Sub New(ByVal code As Byte)
            Me.Code = CType(code, InMsgType)
        End Sub
    End Class

    Private Shared ReadOnly Handlers As Dictionary(Of InMsgType, MethodInfo) =
        GetType(Connection).GetMethods(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).
            Where(Function(m) m.IsDefined(GetType(GuiCommandAttribute), False)).
            ToDictionary(Function(m) m.GetCustomAttribute(Of GuiCommandAttribute)().Code)

    ''' <summary>
    ''' Accepts connections until the listener stops; each gets the greeting. With a key (remote
    ''' management) every frame after the greeting is scrambled with it.
    ''' </summary>
    Friend Shared Async Sub AcceptLoop(ByVal listener As TcpListener, Optional ByVal key As Byte() = Nothing)
        Do
            Dim s As Socket
            Try
                s = Await listener.AcceptSocketAsync()
            Catch ex As Exception
                Exit Sub
            End Try
            Dim c As New Connection(key IsNot Nothing) With {.Socket = s, .Cipher = If(key Is Nothing, Nothing, New GUIConnection.JHScrambler(key))}
            SyncLock Metrics.Connections
                Metrics.Connections.Add(c)
            End SyncLock
            c.SendHello()
        Loop
    End Sub

    ''' <summary>Runs the handler of the message just read (readMT, the first readSize bytes of Buf).</summary>
    Private Function FWReadMsgData() As Task
        Dim data(readSize - 1) As Byte
        Array.Copy(Buf, data, readSize)
        Dim code = readMT
        Dim handler As MethodInfo = Nothing
        If Not Handlers.TryGetValue(code, handler) Then
            DiagnosticLog.Write(0, "GUI connection " & ConnectionId & ": unknown command " & CInt(code), False)
            Return Task.CompletedTask
        End If
        Dim done As New TaskCompletionSource(Of Object)
        ServerHost.UiContext.Post(
            Async Sub(state)
                Try
                    Dim r = handler.Invoke(Me, New Object() {data})
                    If TypeOf r Is Task Then Await DirectCast(r, Task)
                Catch ex As Exception
                    Dim inner = If(TypeOf ex Is TargetInvocationException, ex.InnerException, ex)
                    ServerHost.LogEvent(EventLogEntryType.Error, 107, "Error handling GUI command " & code.ToString() & ": " & inner.Message, ServerHost.BuildExceptionReport(inner))
                End Try
                done.SetResult(Nothing)
            End Sub, Nothing)
        Return done.Task
    End Function

End Class
