Imports WelviLix.SimpleDNS.Plugin

''' <summary>A plug-in type found in the plugins folder: its key (kind, file, type), name, questions and list interfaces.</summary>
Friend NotInheritable Class PluginInfo
    Friend Key As DnsNameKey
    Friend LoadedName As String
    Friend Questions As New List(Of IQuestions.QuestionInfo)
    Friend ListsIPAddress As Boolean
    Friend ListsDomainName As Boolean
End Class
