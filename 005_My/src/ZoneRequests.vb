''' <summary>
''' The editor's requests to the server, over the shared GUI-port client (HostServices). A zone name
''' goes first, as BABuilder.AppendString writes it; records as the server keeps them in its
''' database (ZoneDataCodec: name, type, TTL, data length and data, then the comment's length and
''' UTF-8 text); JSON as UTF-8 text. A reply of text that is not empty to an update is the server's
''' error message.
''' </summary>
Friend Module ZoneRequests

    ''' <summary>The zone to edit: the first argument other than -remote, as the GUI starts the editor.</summary>
    Friend Function GetZoneName() As DomName
        For Each a In My.Application.CommandLineArgs
            Dim d As DomName
            If a <> "-remote" AndAlso DomName.TryParse(a, d) Then Return d
        Next
        Return DomName.Root
    End Function

    Friend Function GetZoneList() As List(Of ZoneListEntry)
        Dim rv As New List(Of ZoneListEntry)
        Dim reply = Request(GUIConnection.ToServ.GetZoneList, Nothing)
        For Each z As Json.Object In CType(Json.Parse(Text.Encoding.UTF8.GetString(reply), 0), Json.Array)
            rv.Add(New ZoneListEntry With {.Name = DomName.Parse(z.GetString("Name"), False)})
        Next
        Return rv
    End Function

    ''' <summary>The records a new zone gets and the zone groups.</summary>
    Friend Function GetZoneDefaults() As EditorState
        Dim st As New EditorState
        Dim reply = Request(GUIConnection.ToServ.GetZoneDefaults, Nothing)
        Dim pos As Integer = 0
        Dim groups = CType(Json.Parse(ReadString(reply, pos), 0), Json.Array)
        For Each g As Json.Object In groups
            st.Groups.Add(New NamedItem With {.ID = g.GetInt("ID"), .Name = g.GetString("Name")})
        Next
        st.Records = DecodeRecords(reply, pos)
        Return st
    End Function

    ''' <summary>The zone's records as the server holds them, and its options.</summary>
    Friend Function GetZone(ByVal zone As DomName, ByRef options As ZoneOptions) As List(Of DnsRecord)
        Dim reply = Request(GUIConnection.ToServ.GetZone, NamePayload(zone, Nothing))
        If reply.Length = 0 Then Throw New Exception("Zone " & zone.ToString(True) & " not found")
        Dim pos As Integer = 0
        options = ZoneOptions.FromText(zone, ReadString(reply, pos))
        Return DecodeRecords(reply, pos)
    End Function

    Friend Function UpdateZoneRecords(ByVal zone As DomName, ByVal records As IEnumerable(Of DnsRecord)) As String
        Return Update(GUIConnection.ToServ.UpdateZoneRecords, zone, EncodeRecords(records))
    End Function

    Friend Function UpdateZoneSettings(ByVal zone As DomName, ByVal options As ZoneOptions) As String
        Return Update(GUIConnection.ToServ.UpdateZoneSettings, zone, Text.Encoding.UTF8.GetBytes(options.Serialize().EncodeJson(False, 0)))
    End Function

    Friend Function SendBulkUpdate(ByVal update As BulkUpdates.BulkUpdate) As String
        Return Text.Encoding.UTF8.GetString(Request(GUIConnection.ToServ.BulkUpdate, Text.Encoding.UTF8.GetBytes(update.ToJson().EncodeJson(False, 0))))
    End Function

    Friend Function GetDnsSecKeys(ByVal zone As DomName) As List(Of DnsKeyTools.DnsKeyPair)
        Dim reply = Request(GUIConnection.ToServ.GetDnsSecKeys, NamePayload(zone, Nothing))
        Return CType(Json.Parse(Text.Encoding.UTF8.GetString(reply), 0), Json.Array).Select(Function(k) DnsKeyTools.DnsKeyPair.FromJson(CType(k, Json.Object))).ToList()
    End Function

    Friend Function UpdateDnsSecKeys(ByVal zone As DomName, ByVal keys As IEnumerable(Of DnsKeyTools.DnsKeyPair)) As String
        Dim arr = keys.Select(Function(k) k.ToJson(False)).ToJsonArray()
        Return Update(GUIConnection.ToServ.UpdateDnsSecKeys, zone, Text.Encoding.UTF8.GetBytes(arr.EncodeJson(False, 0)))
    End Function

    ''' <summary>Sends the zone name (a length and UTF-8 text) and data; returns the server's error text, or Nothing.</summary>
    Private Function Update(ByVal code As GUIConnection.ToServ, ByVal zone As DomName, ByVal data As Byte()) As String
        Dim err = Text.Encoding.UTF8.GetString(Request(code, NamePayload(zone, data)))
        Return If(err.Length = 0, Nothing, err)
    End Function

    Private Function NamePayload(ByVal zone As DomName, ByVal data As Byte()) As Byte()
        Dim b As New BABuilder
        b.AppendString(zone.ToString(False))
        If data IsNot Nothing Then b.Append(data)
        Return b.ToBytes()
    End Function

    Private Function Request(ByVal code As GUIConnection.ToServ, ByVal data As Byte()) As Byte()
        Dim reply = PayloadDecoder.SendAndReceive(code, data)
        If reply Is Nothing Then Throw New Exception("The connection to the server was lost")
        Return reply
    End Function

    Friend Function EncodeRecords(ByVal records As IEnumerable(Of DnsRecord)) As Byte()
        Dim b As New BABuilder
        For Each r In records
            b.AppendDomName(r.Name)
            b.AppendNum(CUShort(r.RecType))
            b.AppendNum(r.TTL)
            Dim data = r.RawData
            b.AppendNum(CUShort(data.Length))
            b.Append(data)
            Dim note = Text.Encoding.UTF8.GetBytes(If(r.Comment, ""))
            b.AppendNum(CUShort(note.Length))
            b.Append(note)
        Next
        Return b.ToBytes()
    End Function

    ''' <summary>Reads records from pos to the end of data.</summary>
    Friend Function DecodeRecords(ByVal data As Byte(), ByVal pos As Integer) As List(Of DnsRecord)
        Dim rv As New List(Of DnsRecord)
        Dim rd As New PacketReader(data, data.Length, pos)
        While rd.Remaining > 0
            Dim name As DomName
            If Not rd.TryReadDomain(name, True) OrElse rd.Remaining < 8 Then Throw New Exception("Bad record data from the server")
            Dim r = DnsRecord.Create(name, CType(rd.ReadUInt16(), DNSRecType))
            r.TTL = rd.ReadInt32()
            Dim len As Integer = rd.ReadUInt16()
            If rd.Remaining < len + 2 OrElse Not r.TryReadRecord(New PacketReader(data, rd.CurPos + len, rd.CurPos)) Then Throw New Exception("Bad record data from the server")
            rd.Skip(len)
            len = rd.ReadUInt16()
            If rd.Remaining < len Then Throw New Exception("Bad record data from the server")
            r.Comment = Text.Encoding.UTF8.GetString(data, rd.CurPos, len)
            rd.Skip(len)
            rv.Add(r)
        End While
        Return rv
    End Function

    ''' <summary>A string as BABuilder.AppendString writes it: its UTF-8 length in 7-bit groups, then the bytes.</summary>
    Friend Function ReadString(ByVal data As Byte(), ByRef pos As Integer) As String
        Dim rd As New PacketReader(data, data.Length, pos)
        Dim s = Text.Encoding.UTF8.GetString(rd.ReadBytes(rd.ReadVZInt()))
        pos = rd.CurPos
        Return s
    End Function
End Module

''' <summary>One zone of the server's zone list.</summary>
Friend NotInheritable Class ZoneListEntry
    Friend Name As DomName

    Public Overrides Function ToString() As String
        Return Name.ToString(ModuleCommon.ShowNativeIDNs)
    End Function
End Class

''' <summary>The server's zone defaults: the records a new zone gets, and the zone groups.</summary>
Friend NotInheritable Class EditorState
    Friend Records As New List(Of DnsRecord)
    Friend Groups As New List(Of NamedItem)

    ''' <summary>The default SOA record, or a blank one when the defaults have none.</summary>
    Friend Function Soa() As SoaRecord
        Return If(Records.OfType(Of SoaRecord)().FirstOrDefault(), New SoaRecord With {.Name = DomName.Root})
    End Function
End Class

''' <summary>SOA values for the bulk update wizard's SOA page.</summary>
Friend NotInheritable Class SoaDefaults
    Friend ResponsiblePerson As DomName
    Friend Refresh, Retry, Expire, MinimumTtl, RecordTtl As Integer
End Class
