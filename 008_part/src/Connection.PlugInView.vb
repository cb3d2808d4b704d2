' The plug-in views of the management GUI: a view opens and closes with its plug-in instance's ID
' (16 bytes), and messages travel both ways as the ID followed by the plug-in's data (the plug-in's
' messages to views are sent by PlugInHost.OnMsgToViewUI to the connections tagged with the ID).
Partial Friend NotInheritable Class Connection

    <GuiCommand(InMsgType.ConnPlugInView)>
    Private Sub OnConnPlugInView(ByVal data As Byte())
        Tags(New Guid(data)) = Nothing
    End Sub

    <GuiCommand(InMsgType.DiscPlugInView)>
    Private Sub OnDiscPlugInView(ByVal data As Byte())
        Tags.Remove(New Guid(data))
    End Sub

    <GuiCommand(InMsgType.PlugInViewMsg)>
    Private Sub OnPlugInViewMsg(ByVal data As Byte())
        PluginManager.ForwardViewUIMessage(ConnectionId, New Guid(data.Take(16).ToArray()), data.Skip(16).ToArray())
    End Sub

End Class
