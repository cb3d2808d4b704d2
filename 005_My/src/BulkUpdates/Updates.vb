Namespace BulkUpdates

''' <summary>Records holding address OldIP get address NewIP (A/AAAA data).</summary>
Friend Class IpUpdate
    Inherits BulkUpdate
    Friend OldIP As SdnsIP
    Friend NewIP As SdnsIP

    ''' <summary>
    ''' WriteFields reads TypeName through the override, so PrimaryIpUpdate writes the same OldIP
    ''' and NewIP fields under its own "Type" value.
    ''' </summary>
    Protected Overridable ReadOnly Property TypeName As String = "IP"

    ''' <summary>
    ''' The "Type" value is written first. ReadFields does not read it back and restores only the
    ''' two addresses.
    ''' </summary>
    Protected Overrides Sub WriteFields(ByVal json As Json.Object)
        json.Add("Type", TypeName)
        ' Each address is stored as its ToString text, and ReadFields rebuilds it with
        ' SdnsIP.Parse.
        json.Add("OldIP", OldIP.ToString())
        json.Add("NewIP", NewIP.ToString())
    End Sub

    Protected Overrides Sub ReadFields(ByVal json As Json.Object)
        OldIP = SdnsIP.Parse(json.GetString("OldIP"))
        NewIP = SdnsIP.Parse(json.GetString("NewIP"))
    End Sub
End Class

''' <summary>Secondary zones whose primary server is OldIP get primary server NewIP.</summary>
Friend NotInheritable Class PrimaryIpUpdate
    Inherits IpUpdate

    ''' <summary>
    ''' Only the "Type" tag differs from IpUpdate. The fields and how they are stored and read are
    ''' inherited.
    ''' </summary>
    Protected Overrides ReadOnly Property TypeName As String = "PRIMARYIP"
End Class

''' <summary>Host name OldName becomes NewName in the data of records of the listed types.</summary>
Friend NotInheritable Class HostnameUpdate
    Inherits BulkUpdate
    Friend OldName As DomName
    Friend NewName As DomName
    ''' <summary>
    ''' This starts as an empty list, so WriteFields can run on a new instance. ReadFields replaces
    ''' it with a new list.
    ''' </summary>
    Friend RecordTypes As New List(Of DNSRecType)

    Protected Overrides Sub WriteFields(ByVal json As Json.Object)
        json.Add("Type", "HOSTNAME")
        ' Names are written with ToString(False) and read with DomName.Parse(…, False), so both
        ' sides use the same form.
        json.Add("OldName", OldName.ToString(False))
        json.Add("NewName", NewName.ToString(False))
        ' Each type becomes its name through ModuleDNSRecTypes.Name. ReadTypes turns the names
        ' back with TryParseDNSRecType.
        json.Add("RecordTypes", RecordTypes.Select(AddressOf ModuleDNSRecTypes.Name).ToJsonStringArray())
    End Sub

    Protected Overrides Sub ReadFields(ByVal json As Json.Object)
        OldName = DomName.Parse(json.GetString("OldName"), False)
        NewName = DomName.Parse(json.GetString("NewName"), False)
        RecordTypes = ReadTypes(json)
    End Sub

    ''' <summary>
    ''' TtlUpdate uses this too. A missing "RecordTypes" member gives an empty list. A name that
    ''' TryParseDNSRecType rejects is dropped without error, so ["MX", x] with x rejected yields
    ''' just MX. Duplicates are kept.
    ''' </summary>
    Friend Shared Function ReadTypes(ByVal json As Json.Object) As List(Of DNSRecType)
        Dim rv As New List(Of DNSRecType)
        If Not json.HasMember("RecordTypes") Then Return rv
        For Each s In json.GetArrayStrings("RecordTypes")
            Dim t As DNSRecType
            If ModuleDNSRecTypes.TryParseDNSRecType(s, t) Then rv.Add(t)
        Next
        Return rv
    End Function
End Class

''' <summary>Records of the listed types (all types when the list is empty) get TTL.</summary>
Friend NotInheritable Class TtlUpdate
    Inherits BulkUpdate
    Friend TTL As Integer
    Friend RecordTypes As New List(Of DNSRecType)

    Protected Overrides Sub WriteFields(ByVal json As Json.Object)
        json.Add("Type", "TTL")
        ' The TTL is written as a Long and read back with GetInt.
        json.Add("TTL", CLng(TTL))
        ' An empty list is left out of the JSON. ReadTypes then returns an empty list, so "all
        ' types" survives a write and read.
        If RecordTypes.Count > 0 Then json.Add("RecordTypes", RecordTypes.Select(AddressOf ModuleDNSRecTypes.Name).ToJsonStringArray())
    End Sub

    Protected Overrides Sub ReadFields(ByVal json As Json.Object)
        TTL = json.GetInt("TTL")
        RecordTypes = HostnameUpdate.ReadTypes(json)
    End Sub
End Class

''' <summary>The zone's own MX records are replaced by these.</summary>
Friend NotInheritable Class MxUpdate
    Inherits BulkUpdate
    ''' <summary>
    ''' Only HostName and Preference of each item are written and read back.
    ''' </summary>
    Friend Records As New List(Of DnsRecordItem)

    Protected Overrides Sub WriteFields(ByVal json As Json.Object)
        json.Add("Type", "MX")
        Dim arr As New Json.Array
        For Each r In Records
            Dim o As New Json.Object
            o.Add("Host", r.HostName.ToString(False))
            o.Add("Preference", CLng(r.Preference))
            arr.Add(o)
        Next
        json.Add("MX", arr)
    End Sub

    Protected Overrides Sub ReadFields(ByVal json As Json.Object)
        Records = New List(Of DnsRecordItem)
        For Each o As Json.Object In json.GetArray("MX")
            ' Each rebuilt item gets type MX. Preference goes through GetInt and then CUShort.
            Records.Add(New DnsRecordItem(DNSRecType.MX) With {.HostName = DomName.Parse(o.GetString("Host"), False), .Preference = CUShort(o.GetInt("Preference"))})
        Next
    End Sub
End Class

''' <summary>The zone's own NS records are replaced by records for these name servers.</summary>
Friend NotInheritable Class DnsUpdate
    Inherits BulkUpdate
    Friend NameServers As New List(Of DomName)

    Protected Overrides Sub WriteFields(ByVal json As Json.Object)
        json.Add("Type", "DNS")
        json.Add("NameServers", NameServers.Select(Function(n) n.ToString(False)).ToJsonStringArray())
    End Sub

    Protected Overrides Sub ReadFields(ByVal json As Json.Object)
        ' Each string is parsed with the same False flag that WriteFields used in ToString.
        NameServers = json.GetArrayStrings("NameServers").Select(Function(s) DomName.Parse(s, False)).ToList()
    End Sub
End Class

''' <summary>Secondary zones become primary zones; Mode is the option chosen on the wizard page.</summary>
Friend NotInheritable Class PromoteUpdate
    Inherits BulkUpdate
    Friend Mode As Integer

    Protected Overrides Sub WriteFields(ByVal json As Json.Object)
        json.Add("Type", "PROMOTE")
        json.Add("Mode", CLng(Mode))
    End Sub

    Protected Overrides Sub ReadFields(ByVal json As Json.Object)
        Mode = json.GetInt("Mode", 0)
    End Sub
End Class

End Namespace
