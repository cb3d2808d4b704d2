Namespace Plugin

    ''' <summary>
    ''' What every plug-in class implements. The server creates it by reflection, sets Host, calls
    ''' LoadConfig, then StartService; the GUI creates it to read its type info and check instances.
    ''' </summary>
    Public Interface IPlugInBase

        ''' <summary>Set by the server before LoadConfig, so the plug-in can call back while loading.</summary>
        Property Host As IHost

        ''' <summary>config is the instance's saved text (as given to IHost.SaveConfig), dataPath the server's data folder.</summary>
        Sub LoadConfig(ByVal config As String, ByVal instanceID As Guid, ByVal dataPath As String)

        Function StartService() As Task

        Sub StopService()

        Function GetTypeInfo() As TypeInfo

        ''' <summary>True when two instances with these configs may not run together; errorMsg then says why.</summary>
        Function InstanceConflict(ByVal config1 As String, ByVal config2 As String, ByRef errorMsg As String) As Boolean

    End Interface

    ''' <summary>A plug-in type's description, as the GUI shows it.</summary>
    Public Class TypeInfo
        Public Property Name As String
        ''' <summary>Web page with more about the plug-in; empty for none.</summary>
        Public Property InfoURL As String
    End Class

    ''' <summary>The server side of one plug-in instance, given to it through IPlugInBase.Host.</summary>
    Public Interface IHost
        Sub LogLine(ByVal msg As String)
        ''' <summary>Stores a new config for this instance; it comes back through LoadConfig.</summary>
        Sub SaveConfig(ByVal config As String)
        ''' <summary>Reports an error of work the plug-in runs on its own.</summary>
        Sub AsyncError(ByVal ex As Exception)
        ''' <summary>
        ''' Points hostName at ip (an A or AAAA record) in the primary zone here that holds the name;
        ''' ip Nothing removes the name's A and AAAA records. A negative ttl takes the zone's default.
        ''' The task fails with the reason when no zone here takes it.
        ''' </summary>
        Function UpdateHost(ByVal hostName As DomName, ByVal ip As SdnsIP, ByVal ttl As Integer, ByVal comment As String) As Task
        ''' <summary>Points ip at name (a PTR record) in the primary reverse zone here that holds ip; the root name removes its PTR records.</summary>
        Function UpdatePTR(ByVal ip As SdnsIP, ByVal name As DomName, ByVal ttl As Integer, ByVal comment As String) As Task
    End Interface

    ''' <summary>A plug-in whose state the server keeps between runs.</summary>
    Public Interface IState
        Sub LoadState(ByVal state As String)
        ''' <summary>Empty or Nothing keeps no state.</summary>
        Function SaveState() As String
    End Interface

    ''' <summary>A plug-in with a view in the GUI; messages travel over the GUI connection.</summary>
    Public Interface IViewUI
        ''' <summary>Sends data to the view of one GUI session, or to all of them when clientID is negative.</summary>
        Event MsgToViewUI(ByVal clientID As Integer, ByVal data As Byte())
        Sub MsgFromViewUI(ByVal clientID As Integer, ByVal data As Byte())
    End Interface

    ''' <summary>A plug-in that holds a list of IP addresses (rules, recursion allow-list, DNSBL whitelist).</summary>
    Public Interface IListsIPAddress
        Function ListsIPAddress(ByVal ip As SdnsIP) As Task(Of Boolean)
    End Interface

    ''' <summary>A plug-in that holds a list of domain names (rules).</summary>
    Public Interface IListsDomainName
        Function ListsDomainName(ByVal name As DomName) As Task(Of Boolean)
    End Interface

    ''' <summary>A plug-in that offers yes/no questions to the rules ("ask DNS when").</summary>
    Public Interface IQuestions

        Function QuestionList() As List(Of QuestionInfo)

        ''' <summary>questionID is the index in QuestionList; value is what the user entered for its ValuePrompt.</summary>
        Function QuestionAsk(ByVal questionID As Integer, ByVal value As String, ByVal request As IRequestContext) As Task(Of Boolean)

        Class QuestionInfo
            Public Property Question As String
            ''' <summary>Prompt for the value the question takes; empty when it takes none.</summary>
            Public Property ValuePrompt As String
        End Class

    End Interface

    ''' <summary>A plug-in that owns TSIG keys and takes dynamic updates of host records.</summary>
    Public Interface ITSIGUpdateHost
        ''' <summary>The key's secret, or Nothing when this plug-in does not know the key.</summary>
        Function GetTSIGKeySecret(ByVal keyName As DomName, ByVal algorithm As String) As Task(Of Byte())
        ''' <summary>Adds one A or AAAA record; False refuses the update.</summary>
        Function TSIGUpdateHost(ByVal fromIP As SdnsIP, ByVal keyName As DomName, ByVal algorithm As String,
                                ByVal hostName As DomName, ByVal ip As SdnsIP, ByVal ttl As Integer) As Task(Of Boolean)
    End Interface

End Namespace
