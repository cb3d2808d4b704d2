Imports WelviLix.SimpleDNS

''' <summary>
''' Base for types whose state is mapped to and from JSON by one SerializeState method that handles
''' both directions.
''' </summary>
Public MustInherit Class JsonSerializableBase
    Inherits JhJsonMappable

    Public MustOverride Sub SerializeState(ByVal s As JsonMapX.Mapper)

    Public Overrides Sub JsonMap(ByVal m As JsonMapX.Mapper)
        SerializeState(m)
    End Sub

    Protected Sub New()

    End Sub

    Public Function ToJson() As Json.[Object]
        Dim o As New Json.[Object]
        ' DeSerialize = False is the mode in which PlugInCollection does not look for the legacy
        ' First member.
        SerializeState(New JsonMapX.Mapper With {.DeSerialize = False, .obj = o})
        Return o
    End Function

End Class

Friend Module RuleTypeTable

    Public RuleTypeNames As New JsonMapX.EnumMap(Of RuleKind) From
    {
        {RuleKind.None, "None"},
        {RuleKind.RuleList, "RuleList"},
        {RuleKind.FromIpIs, "FromIpIs"},
        {RuleKind.FromIpV4, "FromIpV4"},
        {RuleKind.FromIpV6, "FromIpV6"},
        {RuleKind.FromIpInList, "FromIpInList"},
        {RuleKind.FromIpInPlugIn, "FromIpInPlugIn"},
        {RuleKind.QNameIs, "QNameIs"},
        {RuleKind.QNameInList, "QNameInList"},
        {RuleKind.QNameInPlugIn, "QNameInPlugIn"},
        {RuleKind.QTypeIs, "QTypeIs"},
        {RuleKind.RevIpIs, "RevIpIs"},
        {RuleKind.RevIpV4, "RevIpV4"},
        {RuleKind.RevIpV6, "RevIpV6"},
        {RuleKind.RevIpInList, "RevIpInList"},
        {RuleKind.RevIpInPlugIn, "RevIpInPlugIn"},
        {RuleKind.DnsBlIpIs, "DnsBlIpIs"},
        {RuleKind.DnsBlIpInList, "DnsBlIpInList"},
        {RuleKind.DnsBlIpInPlugIn, "DnsBlIpInPlugIn"},
        {RuleKind.IsDNSBL, "IsDNSBL"},
        {RuleKind.RA, "RA"},
        {RuleKind.RD, "RD"},
        {RuleKind.AA, "AA"},
        {RuleKind.DateTimeIs, "DateTimeIs"},
        {RuleKind.PlugIn, "PlugIn"}
    }

End Module

Friend NotInheritable Class PlugInCollection

    Inherits JsonSerializableBase

    Friend Instances As New List(Of PluginSettings)
    Friend LocalZoneCount As Integer

    Public Overrides Sub SerializeState(ByVal s As JsonMapX.Mapper)
        s.map("Instances", Instances)
        ' Legacy JSON holds a First flag instead of LocalZones; True counts every instance.
        ' Instances is mapped first, so its Count is already loaded here.
        If s.DeSerialize AndAlso s.obj.HasMember("First") Then
            LocalZoneCount = If(s.obj.GetBool("First"), Instances.Count, 0)
        Else
            s.map("LocalZones", LocalZoneCount)
        End If
    End Sub
    Friend Sub RegisterConfig()
        Database.SetJson("plugins", JsonMapX.Serialize(Of PlugInCollection)(Me))
    End Sub

    Friend Function TryLoadFromXml(ByVal doc As Xml.XmlDocument) As Boolean
        Dim cfg As Xml.XmlElement
        Try
            cfg = doc("config")
        Catch ex As Exception
            Return False
        End Try
        If cfg Is Nothing Then Return False
        Dim ver As New Version(XmlAttributeHelper.GetStringAttribute(cfg, "Version", "1.0.0.0"))
        LoadFromXml(cfg, ver)
        Return True
    End Function
    ''' <summary>
    ''' Appends to Instances without clearing it, so calling it twice duplicates entries.
    ''' </summary>
    Friend Sub LoadFromXml(ByVal cfg As Xml.XmlElement, ByVal ver As Version)
        ' A missing First attribute counts as True: every loaded instance counts toward
        ' LocalZoneCount.
        Dim first = XmlAttributeHelper.GetBoolAttribute(cfg, "First", True)
        Dim pi As PluginSettings
        ' Before 5.2 the children are named PlugIn; later versions name them Instance.
        For Each xe In XmlAttributeHelper.GetChildElementsByName(cfg, If(ver < New Version(5, 2), "PlugIn", "Instance"))
            pi = New PluginSettings
            pi.LoadFromXml(xe, ver)
            Instances.Add(pi)
        Next
        LocalZoneCount = If(first, Instances.Count, 0)
    End Sub

End Class
