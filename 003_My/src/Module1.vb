''' <summary>
''' Holds global state (an instance ID, data directory paths and a root CacheNode created when the
''' module loads); OpenHelp opens the topic page named topicID plus ".htm" in sdnsplus.chm from the
''' application folder.
''' </summary>
Friend Module Module1
    Friend InstanceID As String, AppDataDir As String
    Friend UserDataDir As String
    Friend RootNode As New CacheNode

    Public Sub OpenHelp(ByVal topicID As String)
        Help.ShowHelp(Nothing, My.Application.Info.DirectoryPath & "\sdnsplus.chm", HelpNavigator.Topic, topicID & ".htm")
    End Sub
End Module
