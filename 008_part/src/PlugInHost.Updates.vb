Imports WelviLix.SimpleDNS
Imports WelviLix.SimpleDNS.Plugin

' A plug-in's changes to the zones here (IHost.UpdateHost/UpdatePTR): each runs on the UI context,
' one at a time with the GUI's changes, and its task ends when the zone has the change.
Partial Friend NotInheritable Class PlugInHost

	Public Function UpdateHost(hostName As DomName, ip As SdnsIP, ttl As Integer, comment As String) As Task Implements IHost.UpdateHost
		Return OnUiContext(Function(done) UpdateHostAsync(hostName, done, ip, ttl, comment))
	End Function

	Public Function UpdatePTR(ip As SdnsIP, name As DomName, ttl As Integer, comment As String) As Task Implements IHost.UpdatePTR
		Return OnUiContext(Function(done) UpdatePtrAsync(ip, done, name, ttl, comment))
	End Function

	''' <summary>Runs the update on the UI context; its task fails with what the update throws.</summary>
	Private Shared Function OnUiContext(update As Func(Of TaskCompletionSource(Of Object), Task)) As Task
		Dim done As New TaskCompletionSource(Of Object)
		ServerHost.UiContext.Post(
			Async Sub(state)
				Try
					Await update(done)
				Catch ex As Exception
					done.TrySetException(ex)
				End Try
			End Sub, Nothing)
		Return done.Task
	End Function

End Class
