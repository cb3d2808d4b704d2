Imports WelviLix.SimpleDNS
Imports WelviLix.SimpleDNS.Plugin

''' <summary>
''' Test-only plug-ins (the repo holds no plug-in that answers DNS queries): each answers as the test
''' sets it and records what it was asked.
''' </summary>
Friend Class TestPlugin
    Inherits TestPluginBase
    Implements ILookupHost, ILookupTXT, ILookupReverse, IListsIPAddress, IListsDomainName, IQuestions

    Friend Address As SdnsIP, Text As String, Reverse As DomName?

    Public Function LookupHost(name As DomName, ipv6 As Boolean, request As IRequestContext) As Task(Of LookupResult(Of SdnsIP)) Implements ILookupHost.LookupHost
        Asked.Add(If(ipv6, "AAAA ", "A ") & name.ToString(False))
        If Address Is Nothing Then Return Task.FromResult(Of LookupResult(Of SdnsIP))(Nothing)
        Return Task.FromResult(New LookupResult(Of SdnsIP) With {.Value = Address, .TTL = 60})
    End Function
    Public Function LookupTXT(name As DomName, request As IRequestContext) As Task(Of LookupResult(Of String)) Implements ILookupTXT.LookupTXT
        Asked.Add("TXT " & name.ToString(False))
        Return Task.FromResult(If(Text Is Nothing, Nothing, New LookupResult(Of String) With {.Value = Text, .TTL = 60}))
    End Function
    Public Function LookupReverse(ip As SdnsIP, request As IRequestContext) As Task(Of LookupResult(Of DomName)) Implements ILookupReverse.LookupReverse
        Asked.Add("PTR " & ip.ToString())
        Return Task.FromResult(If(Not Reverse.HasValue, Nothing, New LookupResult(Of DomName) With {.Value = Reverse.Value, .TTL = 60}))
    End Function

    Public Function ListsIPAddress(ip As SdnsIP) As Task(Of Boolean) Implements IListsIPAddress.ListsIPAddress
        Asked.Add("IP " & ip.ToString())
        Return Task.FromResult(Listed(ip.ToString()))
    End Function
    Public Function ListsDomainName(name As DomName) As Task(Of Boolean) Implements IListsDomainName.ListsDomainName
        Asked.Add("name " & name.ToString(False))
        Return Task.FromResult(Listed(name.ToString(False)))
    End Function

    Public Function QuestionList() As List(Of IQuestions.QuestionInfo) Implements IQuestions.QuestionList
        Return New List(Of IQuestions.QuestionInfo) From {New IQuestions.QuestionInfo With {.Question = "Is listed", .ValuePrompt = "Value"}}
    End Function
    Public Function QuestionAsk(questionID As Integer, value As String, request As IRequestContext) As Task(Of Boolean) Implements IQuestions.QuestionAsk
        Asked.Add("question " & questionID & " " & value & " " & request.QName.ToString(False))
        Return Task.FromResult(Listed(value))
    End Function

End Class

''' <summary>What every test plug-in is: it records what it was asked; Listed says which values its lists hold.</summary>
Friend MustInherit Class TestPluginBase
    Implements IPlugInBase

    Friend Asked As New List(Of String)
    Friend Listed As Func(Of String, Boolean) = Function(s) False

    Public Property Host As IHost Implements IPlugInBase.Host

    Public Sub LoadConfig(config As String, instanceID As Guid, dataPath As String) Implements IPlugInBase.LoadConfig
    End Sub
    Public Function StartService() As Task Implements IPlugInBase.StartService
        Return Task.CompletedTask
    End Function
    Public Sub StopService() Implements IPlugInBase.StopService
    End Sub
    Public Function GetTypeInfo() As TypeInfo Implements IPlugInBase.GetTypeInfo
        Return New TypeInfo With {.Name = "test"}
    End Function
    Public Function InstanceConflict(config1 As String, config2 As String, ByRef errorMsg As String) As Boolean Implements IPlugInBase.InstanceConflict
        Return False
    End Function

    ''' <summary>
    ''' Adds plug-ins to the server's loaded ones, each of the kind its interfaces give and started, as
    ''' LoadPlugins and StartPlugins would; the Dispose of the result removes them again.
    ''' </summary>
    Friend Shared Function Load(ParamArray plugins As (Plugin As IPlugInBase, Settings As PluginSettings)()) As IDisposable
        Dim hosts As New List(Of PlugInHost)
        For Each p In plugins
            Dim h As New PlugInHost With {._pluginConfig = p.Settings}
            h.SetPlugIn(p.Plugin)
            p.Settings.Info.Kind = LookupKinds.ClassifyKind(p.Plugin.GetType())
            p.Plugin.Host = h
            h._state = PlugInHost.PlugInState.Ready
            PluginManager.Plugins.AddPlugin(h)
            hosts.Add(h)
        Next
        Return New Unloader With {.Hosts = hosts}
    End Function

    Private Class Unloader
        Implements IDisposable
        Friend Hosts As List(Of PlugInHost)
        Public Sub Dispose() Implements IDisposable.Dispose
            For Each h In Hosts
                PluginManager.Plugins.RemovePlugin(h._pluginConfig.Id)
            Next
        End Sub
    End Class

End Class

''' <summary>Answers a whole message (ILookupAnswer).</summary>
Friend Class AnswerPlugin
    Inherits TestPluginBase
    Implements ILookupAnswer
    Friend Answer As DNSAnswer
    Public Function LookupAnswer(request As IRequestContext) As Task(Of DNSAnswer) Implements ILookupAnswer.LookupAnswer
        Asked.Add("answer " & request.QName.ToString(False))
        Return Task.FromResult(Answer)
    End Function
End Class

''' <summary>Answers one record of the queried name (ILookupRecord).</summary>
Friend Class RecordPlugin
    Inherits TestPluginBase
    Implements ILookupRecord
    Friend Record As RecordData
    Public Function LookupRecord(request As IRequestContext) As Task(Of RecordData) Implements ILookupRecord.LookupRecord
        Asked.Add("record " & request.QName.ToString(False))
        Return Task.FromResult(Record)
    End Function
End Class

''' <summary>Skips the plug-ins after it (ISkip) or drops requests (IIgnoreRequest).</summary>
Friend Class SkipPlugin
    Inherits TestPluginBase
    Implements ISkip
    Friend Count As Integer
    Public Function LookupSkip(request As IRequestContext) As Task(Of Integer) Implements ISkip.LookupSkip
        Asked.Add("skip " & request.QName.ToString(False))
        Return Task.FromResult(Count)
    End Function
End Class

Friend Class IgnorePlugin
    Inherits TestPluginBase
    Implements IIgnoreRequest
    Public Function IgnoreRequest(request As IRequestContext) As Task(Of Boolean) Implements IIgnoreRequest.IgnoreRequest
        Asked.Add("ignore " & request.QName.ToString(False))
        Return Task.FromResult(Listed(request.QName.ToString(False)))
    End Function
End Class
