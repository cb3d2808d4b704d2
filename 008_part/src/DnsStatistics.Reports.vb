' Turns the shared statistics into status reports and publishes selected totals as Windows
' performance counters. StatusWriter.WriteGeneralStatus fixes the sections, item ids and values.
' Each subclass renders them as JSON, XML, HTML or plain text by overriding BeginSection and
' WriteItem, and its GetOutput sets up its container before calling WriteGeneralStatus. Items
' always attach to the section begun most recently, and every format special-cases the "state" and
' "uptime" ids. OpenCounters attaches writable counter instances for this server and falls back to
' RecreateCounters when attaching fails.
Imports WelviLix.SimpleDNS

Partial Public NotInheritable Class DnsStatistics

    ''' <summary>
    ''' Deletes any existing counter category, ignoring failures, then recreates it with one item
    ''' counter and four count/rate pairs, nine counters in all. The names must match those
    ''' OpenCounters opens.
    ''' </summary>
    Friend Shared Sub RecreateCounters()
        If PerformanceCounterCategory.Exists("Simple DNS Plus") Then
            Try
                PerformanceCounterCategory.Delete("Simple DNS Plus")
            Catch
            End Try
        End If

        Dim Counters As New CounterCreationDataCollection
        Dim cnt As CounterCreationData

        cnt = New CounterCreationData("DNS records cached", "DNS records cached", PerformanceCounterType.NumberOfItems32)
        Counters.Add(cnt)

        AddPerfCounterPair("Total requests received", Counters)
        AddPerfCounterPair("Recursive (RD) requests received", Counters)
        AddPerfCounterPair("Total responses sent", Counters)
        AddPerfCounterPair("Authoritative (AA) responses sent", Counters)

        ' MultiInstance lets each server instance, named in OpenCounters, keep its own values
        ' under the same counter names.
        PerformanceCounterCategory.Create("Simple DNS Plus", "DNS Server counters", PerformanceCounterCategoryType.MultiInstance, Counters)
    End Sub
    ''' <summary>
    ''' Adds a raw item counter and a per-second rate counter whose name is the same text with
    ''' "/sec" appended. For example, "Total responses sent" also yields "Total responses sent/sec".
    ''' </summary>
    Private Shared Sub AddPerfCounterPair(ByVal name As String, ByVal counters As CounterCreationDataCollection)
        Dim cnt As New CounterCreationData(name, name, PerformanceCounterType.NumberOfItems32)
        counters.Add(cnt)
        cnt = New CounterCreationData(name & "/sec", name & "/sec", PerformanceCounterType.RateOfCountsPerSecond32)
        counters.Add(cnt)
    End Sub
    ''' <summary>
    ''' Opens all nine counters for this server. It seeds the four raw totals from the in-memory
    ''' statistics so the counters continue from current values; the rate counters are not seeded.
    ''' </summary>
    Friend Shared Sub OpenCounters()
        Dim instance As String
        ' An unnamed server uses the instance "_default_", so each named server instance keeps
        ' separate counter values.
        If String.IsNullOrEmpty(ServerHost.InstanceName) Then
            instance = "_default_"
        Else
            instance = ServerHost.InstanceName
        End If
        Dim cat As String = "Simple DNS Plus"

        Try
            ' The final False opens each counter writable, which the RawValue assignments and
            ' Increment calls need.
            CachedRecordsCounter = New PerformanceCounter(cat, "DNS records cached", instance, False)
            TotalRequestsCounter = New PerformanceCounter(cat, "Total requests received", instance, False)
            TotalRequestsPerSecCounter = New PerformanceCounter(cat, "Total requests received/sec", instance, False)
            RecursiveRequestsCounter = New PerformanceCounter(cat, "Recursive (RD) requests received", instance, False)
            RecursiveRequestsPerSecCounter = New PerformanceCounter(cat, "Recursive (RD) requests received/sec", instance, False)
            TotalResponsesCounter = New PerformanceCounter(cat, "Total responses sent", instance, False)
            TotalResponsesPerSecCounter = New PerformanceCounter(cat, "Total responses sent/sec", instance, False)
            AuthoritativeResponsesCounter = New PerformanceCounter(cat, "Authoritative (AA) responses sent", instance, False)
            AuthoritativeResponsesPerSecCounter = New PerformanceCounter(cat, "Authoritative (AA) responses sent/sec", instance, False)
            TotalRequestsCounter.RawValue = TotalRequests()
            RecursiveRequestsCounter.RawValue = RecursiveRequests
            TotalResponsesCounter.RawValue = ResponsesSent
            AuthoritativeResponsesCounter.RawValue = AuthoritativeResponses

            ' Set only after every counter opened and was seeded, so RecordPacket never touches a
            ' partly initialised set.
            CountersEnabled = True
        Catch ex As Exception
            ' Any failure disables counter updates for this run. Recreating the category does not
            ' reconnect these fields, which is why the log asks for a restart.
            CountersEnabled = False
            Try
                RecreateCounters()
                DiagnosticLog.Write(-1, "Error connecting to a Windows Performance Counter. Counters re-created. Restart to connect.", False)
            Catch
                DiagnosticLog.Write(-1, "Error connecting to / re-creating Windows Performance Counters. Restart to retry.", False)
            End Try
        End Try
    End Sub
End Class

Partial Class DnsStatistics
    Friend NotInheritable Class JsonStatusWriter
        Inherits StatusWriter

        ''' <summary>
        ''' ja collects one object per section, and jaItems is the Items array of the section begun
        ''' last. WriteItem appends to jaItems, so BeginSection must be called before the first
        ''' item.
        ''' </summary>
        Private ja As Json.Array = New Json.Array
        Private jaItems As Json.Array

        Public Overrides Sub BeginSection(ByVal id As String, ByVal text As String)
            Dim jo As New Json.Object
            jo.Add("ID", id)
            jo.Add("Text", text)
            jaItems = New Json.Array
            jo.Add("Items", jaItems)
            ja.Add(jo)
        End Sub
        Public Overrides Sub WriteItem(ByVal id As String, ByVal text As String, ByVal value As Long)
            Dim jo As New Json.Object
            jo.Add("ID", id)
            jo.Add("Text", text)
            jo.Add("Value", value)
            ' "state" is 1 when serving and "uptime" is a second count, so both get a readable
            ' ValueText beside the raw Value.
            If id = "state" Then jo.Add("ValueText", If(value = 1, "Running", "Paused"))
            If id = "uptime" Then jo.Add("ValueText", FormatUptime(CInt(value)))
            jaItems.Add(jo)
        End Sub
        ''' <summary>
        ''' Builds an object with Sections and ReqPerSec. WriteGeneralStatus fills the sections
        ''' through the overrides, and then the 60 per-second counts are added as integers.
        ''' </summary>
        Public Function BuildJson() As Json.Object
            Dim st As New Json.Object
            st.Add("Sections", ja)
            WriteGeneralStatus()
            Dim Req As New Json.Array
            Dim s As New Text.StringBuilder
            Dim i As Integer
            ' Reading from CurrentSecondIndex to 59 and then from 0 up to it lists the ring oldest
            ' first. With index 42 that is slots 42..59 then 0..41, ending with the last completed
            ' second; the second in progress lives in CurrentSecondCount and is not included.
            For i = CurrentSecondIndex To 59
                If s.Length > 0 Then s.Append(","c)
                s.Append(RequestsPerSecond(i).ToString)
                Req.Add(New Json.Integer(CLng(RequestsPerSecond(i))))
            Next
            For i = 0 To CurrentSecondIndex - 1
                If s.Length > 0 Then s.Append(","c)
                s.Append(RequestsPerSecond(i).ToString)
                Req.Add(New Json.Integer(CLng(RequestsPerSecond(i))))
            Next
            st.Add("ReqPerSec", Req)
            Return st
        End Function
        Public Overrides Function GetOutput() As String
            Return BuildJson.EncodeJson(True, 0)
        End Function
    End Class
    Friend NotInheritable Class XmlStatusWriter
        Inherits StatusWriter

        ''' <summary>
        ''' doc and root are created fresh in each GetOutput, and sect is the section element that
        ''' WriteItem appends to.
        ''' </summary>
        Private doc As Xml.XmlDocument
        Private root As Xml.XmlElement
        Private sect As Xml.XmlElement

        Public Overrides Sub BeginSection(ByVal id As String, ByVal text As String)
            sect = XmlAttributeHelper.AppendChildElement(root, "section")
            sect.SetAttribute("id", id)
            sect.SetAttribute("text", text)
        End Sub
        Public Overrides Sub WriteItem(ByVal id As String, ByVal text As String, ByVal value As Long)
            Dim it As Xml.XmlElement = XmlAttributeHelper.AppendChildElement(sect, "item")
            it.SetAttribute("id", id)
            it.SetAttribute("text", text)
            it.SetAttribute("value", value.ToString)
            If id = "state" Then it.SetAttribute("valueText", If(value = 1, "Running", "Paused"))
            If id = "uptime" Then it.SetAttribute("valueText", FormatUptime(CInt(value)))
        End Sub
        Public Overrides Function GetOutput() As String
            ' The document and root must exist before WriteGeneralStatus, because BeginSection
            ' appends each section under root.
            doc = New Xml.XmlDocument
            root = XmlAttributeHelper.CreateDocumentWithRoot(doc, "status")
            WriteGeneralStatus()
            Dim s As New Text.StringBuilder
            Dim i As Integer
            For i = CurrentSecondIndex To 59
                If s.Length > 0 Then s.Append(","c)
                s.Append(RequestsPerSecond(i).ToString)
            Next
            For i = 0 To CurrentSecondIndex - 1
                If s.Length > 0 Then s.Append(","c)
                s.Append(RequestsPerSecond(i).ToString)
            Next
            ' The history goes out as one comma-separated text element, in the same oldest-first
            ' order as the JSON array.
            XmlAttributeHelper.AppendChildElement(root, "ReqPerSec").InnerText = s.ToString
            ' Saving through a StringWriter returns the whole document, declaration included, as a
            ' string.
            Using st As New System.IO.StringWriter
                doc.Save(st)
                st.Flush()
                Return st.GetStringBuilder.ToString
            End Using
        End Function
    End Class
    Friend NotInheritable Class HtmlStatusWriter
        Inherits StatusWriter

        ''' <summary>
        ''' Rows are appended straight into the page builder, so the order of writes inside
        ''' GetOutput decides where they land in the page.
        ''' </summary>
        Private sb As New Text.StringBuilder

        Public Overrides Sub BeginSection(ByVal id As String, ByVal text As String)
            sb.Append("<tr><td colspan=3>")
            ' Every section except "general" gets a line break above its heading to separate it
            ' from the rows before it.
            If id <> "general" Then sb.Append("<br/>")
            sb.AppendLine("<b>" & text & ":</b></td></tr>")
        End Sub
        Public Overrides Sub WriteItem(ByVal id As String, ByVal text As String, ByVal value As Long)
            If id = "state" Then
                sb.AppendLine("<tr><td>&nbsp;&nbsp;&nbsp;</td><td>" & Html2(text) & ":</td><td>" & (If(value = 1, "Running", "Paused")) & "</td></tr>")
            ElseIf id = "uptime" Then
                sb.AppendLine("<tr><td>&nbsp;&nbsp;&nbsp;</td><td>" & Html2(text) & ":</td><td>" & FormatUptime(CInt(value)) & "</td></tr>")
            Else
                sb.AppendLine("<tr><td>&nbsp;&nbsp;&nbsp;</td><td>" & Html2(text) & ":</td><td>" & value.ToString() & "</td></tr>")
            End If
        End Sub
        ''' <summary>
        ''' Escapes the four HTML-significant characters. "&amp;" is replaced first so the entities
        ''' produced by the later replacements are not escaped again.
        ''' </summary>
        Private Function Html2(ByVal t As String) As String
            Return t.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;")
        End Function
        ''' <summary>
        ''' Emits the page head and opens a table before calling WriteGeneralStatus, so the section
        ''' and item rows it produces become rows of that table. It then adds a bar chart of the
        ''' last 60 seconds drawn by inline script.
        ''' </summary>
        Public Overrides Function GetOutput() As String
            With sb
                .AppendLine("<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.1//EN"" ""http://www.w3.org/TR/xhtml11/DTD/xhtml11.dtd"">")
                .AppendLine("<html xmlns=""http://www.w3.org/1999/xhtml"" >")
                .AppendLine("<head><title>Simple DNS Plus - Status</title>")
                .AppendLine("<style type=""text/css"">")
                .AppendLine("body { font-family: sans-serif; background-color: #00659C; color: white }")
                .AppendLine("hr { border: dashed 1px white; height:1px }")
                .AppendLine("a { color: Yellow }")
                .AppendLine()
                .AppendLine("</style>")
                .AppendLine("</head>")
                .AppendLine("<body>")

                .AppendLine("<table width=""100%""><tr><td valign=""top"">")
                .AppendLine("<h3><u>Simple DNS Plus - Status</u></h3>")

                .AppendLine("<table>")
                WriteGeneralStatus()
                .AppendLine("</table>")

                .AppendLine("</td><td valign=""top"">")
                Dim i As Integer
                ' MaxHght is the chart height in pixels, and MaxHits becomes the largest count in
                ' the window, which sets the scale.
                Dim MaxHght As Integer = 300
                Dim MaxHits As Integer = 0
                Dim s As New Text.StringBuilder
                ' Same oldest-first walk of the ring as the other writers. Each value gets a
                ' leading comma, and Substring(1) below drops the first one so the script array
                ' holds exactly 60 entries.
                For i = CurrentSecondIndex To 59
                    s.Append("," & RequestsPerSecond(i))
                    If RequestsPerSecond(i) > MaxHits Then MaxHits = RequestsPerSecond(i)
                Next
                For i = 0 To CurrentSecondIndex - 1
                    s.Append("," & RequestsPerSecond(i))
                    If RequestsPerSecond(i) > MaxHits Then MaxHits = RequestsPerSecond(i)
                Next
                .AppendLine("<table style=""background-color:black; margin: 0px 0px auto auto;"" cellpadding=""5"" border=""2""><tr><td>")
                .AppendLine("<table style=""background-color:black"" cellspacing=""1"" cellpadding=""0"">")
                ' colspan 61 spans the one-pixel axis column plus the 60 bar columns.
                .AppendLine("<tr><td style=""color:yellow;padding-bottom:4px;font-size:12px"" colspan=""61"">DNS requests per second in the last 60 seconds (max " & MaxHits & "):</td></tr>")
                .AppendLine("<tr>")
                .AppendLine("<td><div style=""width:1px;height:" & MaxHght & "px;background-color:yellow;""></td>")
                .AppendLine("<script>")
                .AppendLine("var Hits = new Array(" & s.ToString.Substring(1) & ");")
                .AppendLine("var MaxHits = " & MaxHits & ";")
                .AppendLine("for(i=0;i<60;i++) {")
                ' Bars scale linearly to the busiest second: with MaxHits 200, a count of 50 gives
                ' round(300*50/200) = 75 px. Zero counts draw 1 px, so when MaxHits is 0 the
                ' division is never reached.
                .AppendLine("  Hght = Hits[i] > 0 ? Math.round(" & MaxHght & " * Hits[i] / MaxHits) : 1;")
                .AppendLine("  document.write('<td valign=""bottom""><div style=""width:7px;height:' + Hght + 'px;background-color:#40FF40;"" title=""' + Hits[i] + '""></div></td>');")
                .AppendLine("}")
                .AppendLine("</script>")
                .AppendLine("</tr>")
                .AppendLine("</table>")
                .AppendLine("</td></tr></table>")
                .AppendLine("</td></tr></table>")

                .AppendLine("<hr/>")
                .AppendLine("<center>")
                .AppendLine("<a href=""https://www.vendor.example"" target=""_blank"">Simple DNS Plus</a> - " & My.Application.Info.Copyright)
                .AppendLine("</center>")
                .AppendLine("</body>")
                .AppendLine("</html>")
            End With
            Return sb.ToString
        End Function
    End Class
    Friend NotInheritable Class TextStatusWriter
        Inherits StatusWriter

        Private sb As New Text.StringBuilder

        Public Overrides Sub BeginSection(ByVal id As String, ByVal text As String)
            ' A blank line separates each section from what precedes it, and the heading is
            ' underlined with as many dashes as it has characters.
            If sb.Length > 0 Then sb.AppendLine()
            sb.AppendLine(text)
            sb.AppendLine(New String("-"c, text.Length))
        End Sub
        Public Overrides Sub WriteItem(ByVal id As String, ByVal text As String, ByVal value As Long)
            If id = "state" Then
                ' PadRight(35) puts the values in one column. A label longer than 34 characters
                ' plus its colon is not padded and pushes its value further right.
                sb.AppendLine((text & ":").PadRight(35) & If(value = 1, "Running", "Paused"))
            ElseIf id = "uptime" Then
                sb.AppendLine((text & ":").PadRight(35) & FormatUptime(CInt(value)))
            Else
                sb.AppendLine((text & ":").PadRight(35) & value.ToString())
            End If
        End Sub
        Public Overrides Function GetOutput() As String
            ' The heading goes in before WriteGeneralStatus so it precedes every section. The text
            ' report carries no per-second history.
            sb.AppendLine("Simple DNS Plus (" & ServerHost.Settings.ServerName.ToString(False) & ") - Status")
            sb.AppendLine()
            WriteGeneralStatus()
            Return sb.ToString
        End Function
    End Class

    ''' <summary>
    ''' Base for the status formats. Subclasses supply BeginSection, WriteItem and GetOutput, and
    ''' their GetOutput calls WriteGeneralStatus, which drives the other two in section order.
    ''' </summary>
    Friend MustInherit Class StatusWriter
        Public MustOverride Sub BeginSection(id As String, text As String)
        Public MustOverride Sub WriteItem(id As String, text As String, value As Long)
        Public MustOverride Function GetOutput() As String

        ''' <summary>
        ''' Defines the report's sections, item ids and values, reading the shared statistics at the
        ''' moment of the call. Ids such as "total" repeat across sections, so an item is identified
        ''' by its section id and item id together.
        ''' </summary>
        Protected Sub WriteGeneralStatus()
            BeginSection("general", "General Status")
            ' Every writer renders 1 as running and any other value as paused.
            WriteItem("state", "Current state", If(ServerHost.IsServing, 1, 0))
            WriteItem("uptime", "Server uptime", GetUptimeSeconds())
            WriteItem("zones", "DNS zones", ZoneManager.Zones.Count)
            WriteItem("cached", "DNS records cached", CacheManager.RecordsCachedCount())

            BeginSection("InReq", "DNS Requests Received")
            WriteItem("total", "Total", TotalRequests())
            WriteItem("udp", "UDP", UdpRequests)
            WriteItem("tcp", "TCP", TcpRequests)
            WriteItem("dot", "DoT", DotRequests)
            WriteItem("doh", "DoH", DohRequests)
            WriteItem("rd", "Recursive (RD)", RecursiveRequests)
            Dim OpCode As Integer
            ' Only non-zero opcodes appear. Values 0 to 5 are named by DnsConstants.GetOpCode and
            ' 6 to 15 are reported as unknown, which covers the 16 slots of OpCodeCounts.
            For OpCode = 0 To 5
                If OpCodeCounts(OpCode) > 0 Then WriteItem("OpCode" & OpCode.ToString, "OpCode " & OpCode.ToString & " - " & DnsConstants.GetOpCode(OpCode), OpCodeCounts(OpCode))
            Next
            For OpCode = 6 To 15
                If OpCodeCounts(OpCode) > 0 Then WriteItem("OpCode" & OpCode.ToString, "OpCode " & OpCode.ToString & " - unknown", OpCodeCounts(OpCode))
            Next
            Dim qt As Integer
            ' Query types 1 to 255 with at least one query are listed by record-type name; slot 0
            ' is not reported.
            For qt = 1 To 255
                If QueryTypeCounts(qt) > 0 Then WriteItem("QType" & qt.ToString, "Query record type " & ModuleDNSRecTypes.Name(CType(CUShort(qt), DNSRecType)), QueryTypeCounts(qt))
            Next
            If OtherQueryTypes > 0 Then WriteItem("typeOther" & qt.ToString, "Other query types", OtherQueryTypes)
            If InClassRequests > 0 Then WriteItem("classIN", "Query class IN", InClassRequests)
            If ChaosClassRequests > 0 Then WriteItem("classCH", "Query class CH", ChaosClassRequests)
            If OtherQueryClasses > 0 Then WriteItem("classOther" & qt.ToString, "Other query classes", OtherQueryClasses)

            BeginSection("DropReq", "Dropped/Ignored DNS Requests")
            ' The total sums six of the dropped-request counters: repeat, IP blocking, stealth,
            ' unmatched notify, max recursion and plug-in ignores.
            WriteItem("total", "Total", RepeatRequests + IpBlockedRequests + StealthDroppedRequests + UnmatchedNotifyRequests + MaxRecursionDrops + IgnoredPluginRequests)
            WriteItem("repeat", "Repeat requests", RepeatRequests)
            WriteItem("ipblock", "IP Blocking", IpBlockedRequests)
            WriteItem("stealth", "Lame request Stealth option", StealthDroppedRequests)
            WriteItem("notify", "Notify request not matched", UnmatchedNotifyRequests)
            WriteItem("maxrecur", "Exceeded max. parallel recursive", MaxRecursionDrops)
            WriteItem("ignoreroot", "Ignored UDP request for <root>", IgnoredUdpRequests)
            WriteItem("ignoreudpany", "Ignored UDP 'ANY' request", UnreportedDropCount)
            WriteItem("ignoreplugin", "Ignore DNS request plug-in", IgnoredPluginRequests)

            BeginSection("OutResp", "DNS Responses Sent")
            WriteItem("total", "Total", ResponsesSent)
            WriteItem("aa", "Authoritative (AA)", AuthoritativeResponses)
            WriteItem("tc", "Truncated (TC)", TruncatedResponses)
            WriteItem("ra", "Recursion Available (RA)", RecursionAvailableResponses)
            ' The OpCode variable is reused here as the response code, covering 0 to 15, the full
            ' range of the 4-bit RCODE field. Only non-zero codes are listed.
            For OpCode = 0 To 15
                If ResponseCodeCounts(OpCode) > 0 Then WriteItem("rcode" & OpCode.ToString, "RCODE " & OpCode.ToString & " - " & DnsConstants.GetRCodeText(OpCode), ResponseCodeCounts(OpCode))
            Next

            BeginSection("OutReq", "DNS Requests Sent")
            WriteItem("total", "Total", RequestsSent)
            WriteItem("notify", "Notify", NotifyRequestsSent)
            WriteItem("zt", "Zone transfer", ZoneTransferRequests)
            WriteItem("ixfr", "Incremental zone transfer (IXFR)", IncrementalTransferRequests)
            WriteItem("soarefresh", "Zone SOA refresh", SoaRefreshRequests)

            BeginSection("InResp", "DNS Responses Received")
            WriteItem("total", "Total", ResponsesReceived)
        End Sub
        ''' <summary>
        ''' Splits a second count into days, hours, minutes and seconds, skipping zero units and
        ''' pluralising above one. For example, 90061 gives "1 day, 1 hour, 1 minute, 1 second" and
        ''' 7322 gives "2 hours, 2 minutes, 2 seconds". Zero is handled first because every unit
        ''' would be skipped, leaving an empty string.
        ''' </summary>
        Protected Function FormatUptime(secs As Integer) As String
            If secs = 0 Then Return "0 seconds"
            Dim s As String = ""
            AddUptimePart("day", 60 * 60 * 24, secs, s)
            AddUptimePart("hour", 60 * 60, secs, s)
            AddUptimePart("minute", 60, secs, s)
            AddUptimePart("second", 1, secs, s)
            Return s
        End Function
        ''' <summary>
        ''' Takes the whole number of units out of secs and subtracts it. Because secs is ByRef,
        ''' only the remainder reaches the next smaller unit, while s collects the text.
        ''' </summary>
        Private Sub AddUptimePart(name As String, MSecs As Integer, ByRef secs As Integer, ByRef s As String)
            Dim t As Integer = secs \ MSecs
            If t = 0 Then Exit Sub
            secs -= t * MSecs
            If s.Length > 0 Then s &= ", "
            s &= t & " " & name
            If t > 1 Then s &= "s"
        End Sub
    End Class
End Class
