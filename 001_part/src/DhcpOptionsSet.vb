' Persists the DHCP service settings as XML and reads them back, including an older flat layout.
' dhcpConfig.Save writes a Config element whose attributes hold the scalar settings and whose
' children are an Options element for the defaults, one Reservation per reservation and one
' OptionsGroup per named group, each handled by the matching Save or Load of dhcpReservation or
' DhcpOptionsSet. Load reverses this, and Load_Old maps the older format onto the same objects. A
' reservation refers to its options through OptionSetID, which GetOptionSet looks up in the owning
' dhcpConfig on every call rather than holding a reference. Both loaders finish option sets with
' CleanUpGatewayRoutes, which turns a route with mask size 0 into the Gateway field.
Imports WelviLix.SimpleDNS

''' <summary>
''' Root of the settings; the instance is the unit that Save turns into one XML string and that Load
''' and Load_Old rebuild.
''' </summary>
Friend Class dhcpConfig
    Friend ServerIP As SdnsIPv4
    Friend SubNetMaskSize As Byte
    Friend DNSSuffix As DomName
    ''' <summary>
    ''' Not stored as an attribute; Load derives it from the presence of both From and To, which
    ''' Save writes only while this is True.
    ''' </summary>
    Friend DynAssign As Boolean
    Friend ScopeFrom As SdnsIPv4
    Friend ScopeTo As SdnsIPv4
    ''' <summary>
    ''' Options used by reservations whose OptionSetID is 0 and as the fallback when a group ID
    ''' cannot be found.
    ''' </summary>
    Friend DefOptions As New DhcpOptionsSet With {.ID = 0}
    Friend Reservations As New List(Of dhcpReservation)
    ''' <summary>
    ''' Named option sets; Save writes ID and Name only for sets whose ID is above 0, so groups need
    ''' positive IDs to keep their identity across a save and load.
    ''' </summary>
    Friend OptionGroups As New List(Of DhcpOptionsSet)
    Friend UpdateFwd As Boolean
    Friend UpdateRev As Boolean
    Friend LogParams As Boolean = False
    ''' <summary>UDP port the service listens on; clients are answered on the next one (67 and 68).</summary>
    Friend Port As Integer = 67

    ''' <summary>
    ''' Builds a fresh document on each call and returns its text, so the result can be passed
    ''' straight back to Load.
    ''' </summary>
    Friend Function Save() As String
        Dim doc As New Xml.XmlDocument
        Dim elem As Xml.XmlElement

        Dim configElem As Xml.XmlElement = doc.CreateElement("Config")
        doc.AppendChild(configElem)
        configElem.SetAttribute("Server", ServerIP.ToString())
        configElem.SetAttribute("Mask", SubNetMaskSize.ToString())
        configElem.SetAttribute("DNSSuffix", DNSSuffix.ToString())
        If DynAssign Then
            configElem.SetAttribute("From", ScopeFrom.ToString())
            configElem.SetAttribute("To", ScopeTo.ToString())
        End If
        configElem.SetAttribute("UpdateForward", If(UpdateFwd, "true", "false"))
        configElem.SetAttribute("UpdateReverse", If(UpdateRev, "true", "false"))
        configElem.SetAttribute("LogParams", If(LogParams, "true", "false"))
        ' Left out at the default, so a loaded file without Port keeps the field initializer's 67.
        If Port <> 67 Then configElem.SetAttribute("Port", Port.ToString)

        elem = doc.CreateElement("Options")
        DefOptions.Save(elem)
        configElem.AppendChild(elem)

        For Each dhcpr As dhcpReservation In Reservations
            elem = doc.CreateElement("Reservation")
            dhcpr.Save(elem)
            configElem.AppendChild(elem)
        Next

        For Each dog As DhcpOptionsSet In OptionGroups
            elem = doc.CreateElement("OptionsGroup")
            dog.Save(elem)
            configElem.AppendChild(elem)
        Next

        Dim sw As New IO.StringWriter
        doc.Save(sw)
        Return sw.ToString
    End Function

    ''' <summary>
    ''' Strings starting with "&lt;DHCP" in any letter case take the older format; everything else
    ''' must be a complete XML document containing a Config element.
    ''' </summary>
    Friend Shared Function Load(ByVal config As String) As dhcpConfig
        If config.StartsWith("<DHCP", StringComparison.InvariantCultureIgnoreCase) Then
            Return Load_Old(config)
        Else
            Dim doc As New Xml.XmlDocument
            doc.LoadXml(config)

            ' Only the first Config element is read; if none exists, configElem is Nothing and
            ' reading its attributes throws.
            Dim configElem As Xml.XmlNode = doc.GetElementsByTagName("Config")(0)

            Dim newconf As New dhcpConfig
            With newconf
                For Each n As Xml.XmlAttribute In configElem.Attributes
                    Select Case n.Name
                        Case "Server"
                            .ServerIP = SdnsIPv4.Parse(n.Value)
                        Case "Mask"
                            .SubNetMaskSize = Byte.Parse(n.Value)
                        Case "DNSSuffix"
                            .DNSSuffix = DomName.Parse(n.Value, True)
                        Case "From"
                            .ScopeFrom = SdnsIPv4.Parse(n.Value)
                        Case "To"
                            .ScopeTo = SdnsIPv4.Parse(n.Value)
                        Case "UpdateForward"
                            .UpdateFwd = n.Value.ToLower = "true"
                        Case "UpdateReverse"
                            .UpdateRev = n.Value.ToLower = "true"
                        Case "LogParams"
                            .LogParams = (n.Value.ToLower = "true")
                        Case "Port"
                            .Port = Integer.Parse(n.Value)
                    End Select
                Next
                ' Evaluated after all attributes are read, because From and To may come in any
                ' order.
                .DynAssign = (.ScopeFrom IsNot Nothing AndAlso .ScopeTo IsNot Nothing)

                ' Child elements are dispatched by name; text, comments and unknown elements are
                ' skipped, and reservations and groups are appended in document order.
                For Each n As Xml.XmlNode In configElem.ChildNodes
                    If TypeOf n Is Xml.XmlElement Then
                        Select Case n.Name
                            Case "Options"
                                .DefOptions = DhcpOptionsSet.Load(n)
                            Case "Reservation"
                                .Reservations.Add(dhcpReservation.Load(n))
                            Case "OptionsGroup"
                                .OptionGroups.Add(DhcpOptionsSet.Load(n))
                        End Select
                    End If
                Next
            End With
            Return newconf
        End If
    End Function

    ''' <summary>
    ''' Reads the older layout, where a DHCP element holds the scalar settings and sibling AltDNS,
    ''' DnsServer, Route and Reservation elements follow it.
    ''' </summary>
    Friend Shared Function Load_Old(ByVal config As String) As dhcpConfig
        Dim doc As New Xml.XmlDocument
        Dim rootElem As Xml.XmlElement = doc.CreateElement("root")
        doc.AppendChild(rootElem)
        ' The older text can have several top-level elements, which one XmlDocument cannot take as
        ' roots, so it is parsed as the inner content of a synthetic root element.
        rootElem.InnerXml = config

        Dim newconf As New dhcpConfig
        With newconf
            ' The older format has no scope switch, so dynamic assignment is always on, and
            ' DnsSelf starts True unless the DnsSelf attribute says otherwise.
            .DynAssign = True
            .DefOptions.DnsSelf = True

            Dim elem As Xml.XmlElement
            For Each n As Xml.XmlNode In rootElem.ChildNodes
                If TypeOf n Is Xml.XmlElement Then
                    Select Case DirectCast(n, Xml.XmlElement).Name
                        Case "DHCP"
                            For Each na As Xml.XmlAttribute In DirectCast(n, Xml.XmlElement).Attributes
                                Select Case na.Name
                                    Case "Server"
                                        .ServerIP = SdnsIPv4.Parse(na.Value)
                                    Case "Mask"
                                        .SubNetMaskSize = Byte.Parse(na.Value)
                                    Case "From"
                                        .ScopeFrom = SdnsIPv4.Parse(na.Value)
                                    Case "To"
                                        .ScopeTo = SdnsIPv4.Parse(na.Value)
                                    Case "Gateway"
                                        .DefOptions.Gateway = SdnsIPv4.Parse(na.Value)
                                    Case "DNSSuffix"
                                        .DNSSuffix = DomName.Parse(na.Value, True)
                                    Case "LeaseTime"
                                        .DefOptions.LeaseTime = Integer.Parse(na.Value)
                                    Case "UpdateForward"
                                        .UpdateFwd = na.Value.ToLower = "true"
                                    Case "UpdateReverse"
                                        .UpdateRev = na.Value.ToLower = "true"
                                    Case "DnsSelf"
                                        .DefOptions.DnsSelf = na.Value.ToLower = "true"
                                    Case "LogParams"
                                        .LogParams = (na.Value.ToLower = "true")
                                End Select
                            Next
                        ' Both names go into the default DNS server list; an element without IP is
                        ' ignored.
                        Case "AltDNS", "DnsServer"
                            elem = DirectCast(n, Xml.XmlElement)
                            If elem.HasAttribute("IP") Then
                                .DefOptions.DnsServers.Add(SdnsIPv4.Parse(elem.GetAttribute("IP")))
                            End If
                        Case "Route"
                            elem = DirectCast(n, Xml.XmlElement)
                            Dim rt As New dhcpRoute
                            Dim destS As String = elem.GetAttribute("Destination")
                            Dim si As Integer = destS.IndexOf("/")
                            rt.DestFirstIP = SdnsIPv4.Parse(destS.Substring(0, si))
                            rt.MaskSize = Byte.Parse(destS.Substring(si + 1))
                            rt.Router = SdnsIPv4.Parse(elem.GetAttribute("Router"))
                            .DefOptions.Routes.Add(rt)
                        Case "Reservation"
                            Dim resv As New dhcpReservation
                            ' Older reservations cannot name a group, so each uses the default
                            ' options.
                            resv.OptionSetID = 0
                            For Each na As Xml.XmlAttribute In DirectCast(n, Xml.XmlElement).Attributes
                                Select Case na.Name
                                    Case "IP"
                                        resv.IPAddr = SdnsIPv4.Parse(na.Value)
                                    Case "Name"
                                        ' If both Name and MAC appear, the attribute read last
                                        ' decides ByName.
                                        resv.ByName = True
                                        resv.Name = na.Value
                                    Case "MAC"
                                        resv.ByName = False
                                        resv.HWAddr = ByteLabel.FromHex(na.Value.Replace(":", ""))
                                End Select
                            Next
                            .Reservations.Add(resv)
                    End Select
                End If
            Next

            ' Run once after all routes are collected, so a default route in the older file
            ' becomes the gateway if no Gateway attribute was given.
            .DefOptions.CleanUpGatewayRoutes()
        End With
        Return newconf
    End Function
End Class

''' <summary>
''' Binds a fixed address to a client, identified either by name or by hardware address, plus the
''' options that client receives.
''' </summary>
Friend Class dhcpReservation
    Friend IPAddr As SdnsIPv4
    Friend ByName As Boolean           'True=by name, False=by hardware address
    Friend HWAddr As ByteLabel
    Friend Name As String
    ''' <summary>
    ''' 0 means the config's default options, a positive value is the ID of an entry in
    ''' OptionGroups, and a negative value means the set held in Options.
    ''' </summary>
    Friend OptionSetID As Integer = 0
    Friend Options As DhcpOptionsSet
    Friend SupplyHN As String

    ''' <summary>
    ''' Writes exactly one of Name or MAC according to ByName, so the other identifier is lost on
    ''' save.
    ''' </summary>
    Friend Sub Save(ByVal toElem As Xml.XmlElement)
        toElem.SetAttribute("IP", IPAddr.ToString)
        If ByName Then toElem.SetAttribute("Name", Name) _
            Else toElem.SetAttribute("MAC", HWAddr.ToHex)
        ' A host name to supply is kept only for reservations by hardware address.
        If Not ByName AndAlso Not String.IsNullOrEmpty(SupplyHN) Then
            toElem.SetAttribute("SupplyHostName", SupplyHN)
        End If
        ' With a negative ID, Options must be set, since its Save is called directly.
        If OptionSetID > 0 Then
            toElem.SetAttribute("OptionsGroup", OptionSetID.ToString)
        ElseIf OptionSetID < 0 Then
            Dim elem As Xml.XmlElement = toElem.OwnerDocument.CreateElement("Options")
            Options.Save(elem)
            toElem.AppendChild(elem)
        End If
    End Sub

    ''' <summary>
    ''' Reads attributes in document order, so the last of Name or MAC decides ByName; OptionSetID
    ''' stays 0 unless an OptionsGroup attribute sets it.
    ''' </summary>
    Friend Shared Function Load(ByVal fromElem As Xml.XmlElement) As dhcpReservation
        Dim dr As New dhcpReservation
        For Each na As Xml.XmlAttribute In fromElem.Attributes
            Select Case na.Name
                Case "IP"
                    dr.IPAddr = SdnsIPv4.Parse(na.Value)
                Case "Name"
                    dr.ByName = True
                    dr.Name = na.Value
                Case "MAC"
                    dr.ByName = False
                    dr.HWAddr = ByteLabel.FromHex(na.Value.Replace(":", ""))
                Case "OptionsGroup"
                    dr.OptionSetID = Integer.Parse(na.Value)
                Case "SupplyHostName"
                    dr.SupplyHN = na.Value
            End Select
        Next
        ' Matches Save, which never writes SupplyHostName for reservations by name.
        If dr.ByName Then dr.SupplyHN = Nothing
        If dr.OptionSetID = 0 Then
            ' GetElementsByTagName searches all descendants, not only direct children; a found
            ' Options element turns the reservation into one with its own set, marked by -1.
            Dim l As Xml.XmlNodeList = fromElem.GetElementsByTagName("Options")
            If l.Count > 0 Then
                dr.Options = DhcpOptionsSet.Load(l(0))
                dr.OptionSetID = -1
            End If
        End If
        Return dr
    End Function

    ''' <summary>
    ''' Resolves OptionSetID each time it is called, so later changes to OptionGroups or DefOptions
    ''' are seen without updating the reservation.
    ''' </summary>
    Friend Function GetOptionSet(ByVal config As dhcpConfig) As DhcpOptionsSet
        If OptionSetID = 0 Then
            Return config.DefOptions
        ElseIf OptionSetID < 0 Then
            Return Options
        Else
            For Each dos As DhcpOptionsSet In config.OptionGroups
                If dos.ID = OptionSetID Then Return dos
            Next
            ' A positive ID with no matching group quietly falls back to the defaults rather than
            ' failing.
            Return config.DefOptions
        End If
    End Function
End Class

''' <summary>
''' A static route: traffic to the range given by DestFirstIP and MaskSize goes through Router.
''' </summary>
Friend Class dhcpRoute
    Private _DestFirstIP As SdnsIPv4
    Friend Property DestFirstIP As SdnsIPv4
        Get
            ' The stored address is masked on every read, so it depends on MaskSize at read time;
            ' Load can therefore assign the address before the mask size.
            Return _DestFirstIP.MaskFirst(MaskSize)
        End Get
        Set(ByVal value As SdnsIPv4)
            _DestFirstIP = value
        End Set
    End Property
    Private _MaskSize As Byte
    Friend Property MaskSize As Byte
        Get
            Return _MaskSize
        End Get
        Set(ByVal value As Byte)
            ' Byte already limits the value to 0..255; this narrows it to the 0..32 range of an
            ' IPv4 prefix.
            If value > 32 Then Throw New ArgumentOutOfRangeException
            _MaskSize = value
        End Set
    End Property
    Friend ReadOnly Property DestLastIP As SdnsIPv4
        Get
            Return _DestFirstIP.MaskLast(_MaskSize)
        End Get
    End Property
    Friend Router As SdnsIPv4

    ''' <summary>
    ''' Compares the masked destination, so two routes whose raw addresses differ only in host bits
    ''' are equal if mask and router match.
    ''' </summary>
    Public Shared Operator =(ByVal r1 As dhcpRoute, ByVal r2 As dhcpRoute) As Boolean
        If r1.DestFirstIP <> r2.DestFirstIP Then Return False
        If r1.MaskSize <> r2.MaskSize Then Return False
        Return (r1.Router = r2.Router)
    End Operator

    Public Shared Operator <>(ByVal r1 As dhcpRoute, ByVal r2 As dhcpRoute) As Boolean
        Return Not r1 = r2
    End Operator
End Class

''' <summary>
''' A named bundle of options handed to clients, used as the defaults, as a group or as a
''' reservation's own set.
''' </summary>
Friend Class DhcpOptionsSet
    ''' <summary>
    ''' -1 marks a set that is not a saved group; the defaults are created with 0, and Save writes
    ''' ID and Name only above 0.
    ''' </summary>
    Friend ID As Integer = -1
    Friend Name As String
    Friend LeaseTime As Integer = 10800
    Friend Gateway As SdnsIPv4
    Friend Routes As New List(Of dhcpRoute)
    Friend DnsSelf As Boolean = True
    Friend DnsServers As New List(Of SdnsIPv4)
    Friend TFTPServer As SdnsIPv4
    Friend BootFile As String = ""

    Friend Sub Save(ByVal toElem As Xml.XmlElement)
        If ID > 0 Then
            toElem.SetAttribute("ID", ID.ToString)
            toElem.SetAttribute("Name", Name)
        End If
        ' Any value of 0 or less is stored as "Infinite" and read back as 0, so e.g. -5 becomes 0
        ' after a save and load.
        toElem.SetAttribute("LeaseTime", If(LeaseTime <= 0, "Infinite", LeaseTime.ToString))
        If Gateway IsNot Nothing Then toElem.SetAttribute("Gateway", Gateway.ToString)
        toElem.SetAttribute("DnsSelf", If(DnsSelf, "true", "false"))
        If TFTPServer IsNot Nothing Then toElem.SetAttribute("TFTPServer", TFTPServer.ToString)
        If Not String.IsNullOrEmpty(BootFile) Then
            toElem.SetAttribute("BootFile", BootFile)
        End If
        Dim elem As Xml.XmlElement
        For Each rt As dhcpRoute In Routes
            elem = toElem.OwnerDocument.CreateElement("Route")
            elem.SetAttribute("Destination", rt.DestFirstIP.ToString & "/" & rt.MaskSize)
            elem.SetAttribute("Router", rt.Router.ToString)
            toElem.AppendChild(elem)
        Next
        For Each dns As SdnsIPv4 In DnsServers
            elem = toElem.OwnerDocument.CreateElement("DnsServer")
            elem.SetAttribute("IP", dns.ToString)
            toElem.AppendChild(elem)
        Next
    End Sub

    ''' <summary>
    ''' Attributes fill scalar fields, and child DnsServer and Route elements fill the lists in
    ''' document order.
    ''' </summary>
    Friend Shared Function Load(ByVal fromElem As Xml.XmlElement) As DhcpOptionsSet
        Dim os As New DhcpOptionsSet
        For Each na As Xml.XmlAttribute In fromElem.Attributes
            Select Case na.Name
                Case "ID"
                    os.ID = Integer.Parse(na.Value)
                Case "Name"
                    os.Name = na.Value
                Case "LeaseTime"
                    ' "Infinite" in any letter case maps to 0, the value Save writes as
                    ' "Infinite".
                    os.LeaseTime = If(na.Value.ToLower = "infinite", 0, Integer.Parse(na.Value))
                Case "Gateway"
                    os.Gateway = SdnsIPv4.Parse(na.Value)
                Case "DnsSelf"
                    os.DnsSelf = (na.Value.ToLower = "true")
                Case "TFTPServer"
                    os.TFTPServer = SdnsIPv4.Parse(na.Value)
                Case "BootFile"
                    os.BootFile = na.Value
            End Select
        Next

        Dim elem As Xml.XmlElement
        For Each n As Xml.XmlNode In fromElem.ChildNodes
            ' Only element children are read, so whitespace and comments between them are skipped.
            If n.NodeType = Xml.XmlNodeType.Element Then
                elem = DirectCast(n, Xml.XmlElement)
                Select Case elem.Name
                    Case "DnsServer"
                        os.DnsServers.Add(SdnsIPv4.Parse(elem.GetAttribute("IP")))
                    Case "Route"
                        Dim rt As New dhcpRoute
                        Dim destS As String = elem.GetAttribute("Destination")
                        Dim si As Integer = destS.IndexOf("/")
                        rt.DestFirstIP = SdnsIPv4.Parse(destS.Substring(0, si))
                        rt.MaskSize = Byte.Parse(destS.Substring(si + 1))
                        rt.Router = SdnsIPv4.Parse(elem.GetAttribute("Router"))
                        os.Routes.Add(rt)
                End Select
            End If
        Next

        ' Applied after both the Gateway attribute and the routes are read, because the cleanup
        ' compares them.
        os.CleanUpGatewayRoutes()

        Return os
    End Function

    ''' <summary>
    ''' Without a gateway, the first route with mask size 0 becomes the gateway and is removed; with
    ''' a gateway, the first such route through the same router is removed as a duplicate.
    ''' </summary>
    Friend Sub CleanUpGatewayRoutes()
        If Gateway Is Nothing Then
            For Each rt As dhcpRoute In Routes
                If rt.MaskSize = 0 Then
                    Gateway = rt.Router
                    ' The method exits right after each Remove, because changing a List during For
                    ' Each makes the next step of the loop throw InvalidOperationException.
                    Routes.Remove(rt)
                    Exit Sub
                End If
            Next
        Else
            For Each rt As dhcpRoute In Routes
                If rt.MaskSize = 0 AndAlso rt.Router = Gateway Then
                    Routes.Remove(rt)
                    Exit Sub
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Used for display, e.g. a group named "Lab" shows as "Group: Lab".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "Group: " & Name
    End Function
End Class
