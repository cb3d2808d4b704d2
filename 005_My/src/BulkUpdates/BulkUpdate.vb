' Converts bulk updates to and from JSON objects, with the "Type" member choosing the concrete
' subclass. ToJson has the subclass write its own members first, including Type, and then adds
' ZoneGroups. FromJson builds the subclass, fills ZoneGroups and then passes the object to the
' subclass's ReadFields.
Namespace BulkUpdates
Friend MustInherit Class BulkUpdate
    Public Function ToJson() As WelviLix.SimpleDNS.Json.Object
        Dim json As New WelviLix.SimpleDNS.Json.Object()
        WriteFields(json)
        ' An empty list is left out, so it reads back as Nothing rather than as an empty list.
        If Me.ZoneGroups IsNot Nothing AndAlso Me.ZoneGroups.Count > 0 Then
            json.Add("ZoneGroups", WelviLix.SimpleDNS.JhJsonExtensionMethods.ToJsonArray(ZoneGroups))
        End If
        Return json
    End Function
    Public Shared Function FromJson(ByVal json As WelviLix.SimpleDNS.Json.Object) As BulkUpdate
        Dim update As BulkUpdate
        ' Upper-casing makes the match case-insensitive, so "soa" and "Soa" both select SoaUpdate.
        Dim typeName = json.GetString("Type").ToUpper()
        Select Case typeName
            Case "IP"
                update = New IpUpdate()
            Case "HOSTNAME"
                update = New HostnameUpdate()
            Case "TTL"
                update = New TtlUpdate()
            Case "MX"
                update = New MxUpdate()
            Case "DNS"
                update = New DnsUpdate()
            Case "SOA"
                update = New SoaUpdates.SoaUpdate()
            Case "PROMOTE"
                ' Only these two kinds start inactive; every other kind keeps Active's default of
                ' True, and the base ToJson never writes Active.
                update = New PromoteUpdate() With {
                    .Active = False
                }
            Case "PRIMARYIP"
                update = New PrimaryIpUpdate() With {
                    .Active = False
                }
            Case Else
                Throw New Exception("Unknown BulkUpdate type: " & json.GetString("Type").ToUpper())
        End Select
        ' ZoneGroups stays Nothing when the key is absent, and it is set before ReadFields runs so
        ' a subclass can already see it.
        If json.Members.ContainsKey("ZoneGroups") Then update.ZoneGroups = New List(Of Integer)(From v In json.GetArrayIntegers("ZoneGroups") Select CInt(v))
        update.ReadFields(json)
        Return update
    End Function
    Protected Sub New()
    End Sub
    Protected MustOverride Sub WriteFields(ByVal json As WelviLix.SimpleDNS.Json.Object)
    Protected MustOverride Sub ReadFields(ByVal json As WelviLix.SimpleDNS.Json.Object)
    Friend ZoneGroups As List(Of Integer)
    Friend Active As Boolean = True
End Class
End Namespace
