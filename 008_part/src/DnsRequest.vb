Imports WelviLix.SimpleDNS

Friend NotInheritable Partial Class DnsRequest
    ''' <summary>
    ''' Identifies the listener that delivered the request. It selects the log suffix, gates the
    ''' UDP-only shortcuts and the size limit in GetMaxResponseSize, and is the first key
    ''' RequestComparer compares.
    ''' </summary>
    Friend ReadOnly Transport As Transport2
    Friend ReadOnly ClientIp As SdnsIP
    Private ReadOnly Reader As RecordReader
    ''' <summary>
    ''' Copied from the message header at construction. It is part of the duplicate-detection key,
    ''' so a retransmission must reuse the same ID to be recognised.
    ''' </summary>
    Friend ReadOnly QueryId As UShort
    ''' <summary>
    ''' Despite its name, this is filled from requestReader.RD() and not from Transport. It decides
    ''' whether recursion permission is looked up, whether the request is counted as recursive, and
    ''' it is passed on to Query.
    ''' </summary>
    Friend ReadOnly IsTcp As Boolean
    Friend ReadOnly Opcode As DnsConstants.DnsOpCode
    ''' <summary>
    ''' QueryName is the lowercased copy used for zone lookups, comparisons and deduplication, while
    ''' RawQueryName keeps the client's casing for log text. Both start as Root, so early error
    ''' paths still have a name to log and to walk in IsLameSuppressed.
    ''' </summary>
    Friend QueryName As DomName = DomName.Root
    Friend RawQueryName As DomName = DomName.Root
    Friend QueryType As DNSRecType
    Friend QueryClass As DnsConstants.QueryClass
    ''' <summary>
    ''' -1 means no usable OPT record was seen. HandleAsync also forces advertised sizes below 512
    ''' to -1, so GetMaxResponseSize falls back to 512 for them.
    ''' </summary>
    Friend EdnsPayloadSize As Integer = -1
    Friend DnssecOk As Boolean
    Friend IsRecursionAllowed As Boolean
    ''' <summary>
    ''' Built only while diagnostic logging is on. The "Sending reply ... about" lines written later
    ''' reuse this text.
    ''' </summary>
    Private Description As String = ""
    ''' <summary>
    ''' Set only on the normal resolution path. A duplicate UDP request refreshes the original
    ''' request's query through this field.
    ''' </summary>
    Private ActiveQuery As Query

    ''' <summary>
    ''' Holds requests whose resolution did not finish synchronously. Every access in this class
    ''' locks the set itself. RequestComparer treats two requests as equal when transport, client
    ''' IP, ID, type and lowercased name all match, so the set keeps at most one of each.
    ''' </summary>
    Friend Shared ReadOnly PendingRequests As New SortedSet(Of DnsRequest)(New RequestComparer())

    ''' <summary>
    ''' Shared by all requests. The first check falls due 912 seconds after the class is
    ''' initialised; HandleAsync then reschedules it each time it fires.
    ''' </summary>
    Private Shared NextLicenseCheck As Timestamp = Timestamp.Now().AddSeconds(912)

    ''' <summary>
    ''' Private, so instances are only created through HandleRequestAsync. Only header values are
    ''' read here; the question and later sections are parsed by HandleAsync.
    ''' </summary>
    Private Sub New(source As Transport2, ip As SdnsIP, requestReader As RecordReader)
        Transport = source
        ClientIp = ip
        Reader = requestReader
        QueryId = requestReader.ID()
        IsTcp = requestReader.RD()
        Opcode = requestReader.OpCode()
    End Sub

    ''' <summary>
    ''' Suffix appended to log lines. UDP gives an empty string so plain UDP lines carry no tag, and
    ''' an unknown enum value gives " (???)".
    ''' </summary>
    Friend Shared Function GetTransportLabel(source As Transport2) As String
        Select Case source
            Case Transport2.UDP
                Return ""
            Case Transport2.TCP
                Return " (TCP)"
            Case Transport2.DoT
                Return " (DoT)"
            Case Transport2.DoH
                Return " (DoH)"
            Case Else
                Return " (???)"
        End Select
    End Function

    ''' <summary>
    ''' Wraps the reader in a new request and returns its handling task. The result is an array of
    ''' encoded reply messages. Paths that ignore or drop a request return an empty outer array.
    ''' </summary>
    Public Shared Function HandleRequestAsync(source As Transport2, ip As SdnsIP, requestReader As RecordReader,
                                              cancel As Threading.CancellationToken) As Task(Of Byte()())
        Dim request As New DnsRequest(source, ip, requestReader)
        Return request.HandleAsync(cancel)
    End Function

    ''' <summary>
    ''' Only requests that are waiting on asynchronous resolution are counted. Requests answered
    ''' synchronously never occupy one of the RecursionMaxParallel slots.
    ''' </summary>
    Friend Shared Function CanAcceptRequest() As Boolean
        Return PendingRequests.Count < ServerHost.Settings.RecursionMaxParallel
    End Function

    ''' <summary>
    ''' Non-short-circuit And over two Booleans that HandleAsync has already set.
    ''' </summary>
    Friend Function IsTcpRecursionAllowed() As Boolean
        Return IsTcp And IsRecursionAllowed
    End Function

    Private Function TransportLabel() As String
        Return GetTransportLabel(Transport)
    End Function

    Private Function QueryNameText() As String
        Return RawQueryName.ToString(ServerHost.Settings.LogIdnNative)
    End Function

    ''' <summary>
    ''' The order of steps matters. It runs statistics, the block list, recursion permission, opcode
    ''' and question checks, then the UDP root/ANY shortcuts, then validation of the remaining
    ''' sections with EDNS and TSIG extraction, then dispatch by class, opcode and type, and finally
    ''' normal resolution with duplicate suppression.
    ''' </summary>
    Private Async Function HandleAsync(cancel As Threading.CancellationToken) As Task(Of Byte()())
        Dim tsig As TsigContext = Nothing

        Metrics.RecordActivity(1)
        DnsStatistics.CountRequest()
        If DnsStatistics.CountersEnabled Then
            DnsStatistics.TotalRequestsCounter.RawValue = DnsStatistics.TotalRequests()
            DnsStatistics.TotalRequestsPerSecCounter.Increment()
        End If

        ' Filled by IsBlocked and used only in the log line.
        Dim blockReason As String = Nothing
        If ServerHost.Database.IsBlocked(ClientIp, blockReason) Then
            If ServerHost.Settings.LogBlocked Then DiagnosticLog.Write(0,
                "DNS request from " & ClientIp.ToString() & GetTransportLabel(Transport) & " ignored - " & blockReason, False)
            DnsStatistics.IpBlockedRequests += 1
            ' A blocked client gets no reply at all, not even an error.
            Return New Byte(-1)() {}
        End If

        ' Permission is looked up only when IsTcp (the RD() value) is set; otherwise
        ' IsRecursionAllowed stays False. An ACL hit skips the plugin call.
        If IsTcp Then
            If ServerHost.Settings.RecursionAcl.Contains(ClientIp) Then
                IsRecursionAllowed = True
            Else
                IsRecursionAllowed = Await PluginManager.IsRecursionAllowedAsync(ClientIp)
                ' Cancellation is checked after the await, so a request cancelled while the plugin
                ' was deciding is dropped before anything else is counted or answered.
                If cancel.IsCancellationRequested Then Return New Byte(-1)() {}
            End If
        End If

        ' Counted per opcode value, including opcodes that are rejected just below.
        DnsStatistics.OpCodeCounts(Opcode) += 1
        If IsTcp Then
            DnsStatistics.RecursiveRequests += 1
            If DnsStatistics.CountersEnabled Then
                DnsStatistics.RecursiveRequestsCounter.RawValue = DnsStatistics.RecursiveRequests
                DnsStatistics.RecursiveRequestsPerSecCounter.Increment()
            End If
        End If

        ' Only Query, Notify and Update go further. Any other opcode gets NotImplemented with the
        ' request echoed back.
        If Opcode <> DnsConstants.DnsOpCode.Query AndAlso Opcode <> DnsConstants.DnsOpCode.Notify AndAlso
                Opcode <> DnsConstants.DnsOpCode.Update Then
            Return BuildErrorResponse(DnsConstants.DnsResponseCode.NotImplemented, ErrorReason.UnsupportedOpcode)
        End If

        ' SecCt(0) is the question count from the header. When it is zero there is no name to work
        ' with, so the reply is FormatError.
        If Reader.SecCt(0) = 0 Then
            Return BuildErrorResponse(DnsConstants.DnsResponseCode.FormatError, ErrorReason.NoQuestion)
        End If

        ' On failure the name is reset to Root. QueryName is still Root at this point, so
        ' IsLameSuppressed only walks the root here.
        If Not Reader.TryReadDomain(RawQueryName, True) Then
            RawQueryName = DomName.Root
            Return BuildErrorResponse(DnsConstants.DnsResponseCode.FormatError, ErrorReason.QuestionBadName)
        End If
        ' Lowercasing here is what lets the comparer and the zone lookups ignore case differences
        ' in the question.
        QueryName = RawQueryName.ToLower()

        ' The question needs 4 more bytes, for its type and class.
        If Reader.Remaining() < 4 Then
            Return BuildErrorResponse(DnsConstants.DnsResponseCode.FormatError, ErrorReason.Incomplete)
        End If
        QueryType = CType(Reader.ReadUInt16(), DNSRecType)
        QueryClass = CType(Reader.ReadUInt16(), DnsConstants.QueryClass)

        If ServerHost.Settings.LogFilesRaw Then
            DiagnosticLog.WriteRaw(Reader.Flags1(), Reader.CloneData(), QueryType, QueryClass, QueryName, ClientIp)
        End If

        ' Types 1 to 255 each have their own counter slot. Type 0 and anything above 255 go to
        ' OtherQueryTypes.
        If QueryType >= 1 And QueryType <= 255 Then
            DnsStatistics.QueryTypeCounts(QueryType) += 1
        Else
            DnsStatistics.OtherQueryTypes += 1
        End If

        Select Case QueryClass
            Case DnsConstants.QueryClass.INET
                DnsStatistics.InClassRequests += 1
                ' Fires only after more than 63 IN-class requests and once the shared timestamp
                ' has passed. The next check is then InClassRequests Mod 24 hours away: at 100
                ' requests, 100 Mod 24 = 4 hours. A count that is a multiple of 24 gives 0 hours,
                ' so the next IN request fires it again.
                If DnsStatistics.InClassRequests > 63L AndAlso NextLicenseCheck <= Timestamp.Now() Then
                    NextLicenseCheck = Timestamp.Now().AddHours(CInt(DnsStatistics.InClassRequests Mod 24L))
                    LicenseManager.NotifyShutdown()
                End If
            Case DnsConstants.QueryClass.CHAOS
                DnsStatistics.ChaosClassRequests += 1
            Case Else
                DnsStatistics.OtherQueryClasses += 1
        End Select

        ' These UDP shortcuts run before the extra questions and the additional section are
        ' validated. Trailing data is therefore never checked for them, and EdnsPayloadSize and
        ' DnssecOk keep their defaults.
        If QueryName.IsRoot() AndAlso Transport = Transport2.UDP AndAlso ServerHost.Settings.UdpRootProc > 0 Then
            Return HandleRootUdp()
        End If

        ' UdpAnyProc 1 drops the request and 2 sends a truncated reply; HandleAnyUdp throws for
        ' any other positive value.
        If QueryType = DNSRecType.ANY AndAlso Transport = Transport2.UDP AndAlso ServerHost.Settings.UdpAnyProc > 0 Then
            Return HandleAnyUdp()
        End If

        ' Skips questions 2 to SecCt(0), each being a name plus 4 bytes, so the reader reaches the
        ' answer section. With a single question the loop does not run.
        For n As Integer = 2 To Reader.SecCt(0)
            If Not Reader.TrySkipDomain() Then
                Return BuildErrorResponse(DnsConstants.DnsResponseCode.FormatError, ErrorReason.Malformed)
            End If
            If Not Reader.TrySkip(4) Then
                Return BuildErrorResponse(DnsConstants.DnsResponseCode.FormatError, ErrorReason.Incomplete)
            End If
        Next

        ' The additional section is scanned only when it is non-empty. savedPos marks the spot
        ' just after the questions, which HandleNotify and the update handlers later read from.
        If Reader.SecCt(3) > 0 Then
            Dim savedPos As Integer = Reader.CurPos
            ' Skips the answer (SecCt(1)) and authority (SecCt(2)) records to reach the additional
            ' section.
            If Not Reader.TrySkipRecs(Reader.SecCt(1) + Reader.SecCt(2)) Then
                Return BuildErrorResponse(DnsConstants.DnsResponseCode.FormatError, ErrorReason.Malformed)
            End If
            For n As Integer = 1 To Reader.SecCt(3)
                ' 11 bytes is the smallest possible record: a 1-byte root name, type, class, a
                ' 4-byte TTL and a 2-byte data length. The OPT fields below are peeked from these
                ' bytes without moving the reader.
                If Reader.Remaining() < 11 Then
                    Return BuildErrorResponse(DnsConstants.DnsResponseCode.FormatError, ErrorReason.Incomplete)
                End If
                ' A root owner name with type 41 marks the EDNS OPT record. Offsets 3–4 hold the
                ' advertised payload size, 6 the EDNS version, and the top bit of 7 the DO flag.
                ' For example, 4096 is kept as is, while 400 becomes -1.
                If Reader.PeekByte(0) = 0 AndAlso Reader.PeekUInt16(1) = 41 Then
                    EdnsPayloadSize = Reader.PeekUInt16(3)
                    If EdnsPayloadSize < 512 Then EdnsPayloadSize = -1
                    DnssecOk = (Reader.PeekByte(7) And 128) = 128
                    ' A non-zero version returns at once. CurPos still points at this OPT record,
                    ' which BuildBadVersionResponse relies on.
                    If Reader.PeekByte(6) > 0 Then Return BuildBadVersionResponse()
                End If
                ' Only the last additional record is passed to ReadTsig, so a TSIG record placed
                ' anywhere else is not read here.
                If n = Reader.SecCt(3) Then tsig = Reader.ReadTsig(True)
                If Not Reader.TrySkipRecs(1) Then
                    Return BuildErrorResponse(DnsConstants.DnsResponseCode.FormatError, ErrorReason.Malformed)
                End If
            Next
            ' Restores the position just after the questions. HandleNotify relies on this to read
            ' an SOA record from the answer section.
            Reader.CurPos = savedPos
        End If

        ' version.bind is handled before the class filter, which would otherwise reject CHAOS with
        ' NotImplemented.
        If QueryClass = DnsConstants.QueryClass.CHAOS AndAlso QueryType = DNSRecType.TXT AndAlso QueryName = DomName.VersionBind Then
            Return HandleVersionBind()
        End If

        ' Beyond this point only IN and ANY classes are served.
        If QueryClass <> DnsConstants.QueryClass.INET AndAlso QueryClass <> DnsConstants.QueryClass.ANY Then
            Return BuildErrorResponse(DnsConstants.DnsResponseCode.NotImplemented, ErrorReason.BadClass)
        End If

        ' NOTIFY and UPDATE are dispatched before the query logging and type checks. Updates and
        ' transfers receive the TSIG context, if one was read.
        If Opcode = DnsConstants.DnsOpCode.Notify Then Return HandleNotify()

        If Opcode = DnsConstants.DnsOpCode.Update Then Return Await HandleUpdateAsync(tsig)

        If QueryType = DNSRecType.IXFR Or QueryType = DNSRecType.AXFR Then Return Await HandleTransferAsync(tsig)

        ' Description is built only when logging is on, because it is used only for later log
        ' lines.
        If DiagnosticLog.Enabled Then
            Description = If(QueryType = DNSRecType.ANY, "ANY record", ModuleDNSRecTypes.Name(QueryType) & "-record") &
                " for " & QueryNameText()
            DiagnosticLog.Write(0, "Request from " & ClientIp.ToString() & " for " & Description & TransportLabel(), False)
            If EdnsPayloadSize > 0 AndAlso ServerHost.Settings.LogEdns0 Then
                DiagnosticLog.Write(0, "-> EDNS0: UDP payload size = " & EdnsPayloadSize & " bytes" &
                    If(DnssecOk, ", DNSSEC OK", ""), False)
            End If
        End If

        ' A signed query that is neither an update nor a transfer never reaches normal resolution.
        If tsig IsNot Nothing Then Return HandleSignedQuery(tsig)

        ' ErrorReason.None makes BuildErrorResponse skip its own request line, since the request
        ' was already logged above.
        If QueryType = 0 Or QueryType = DNSRecType.TKEY Or QueryType = DNSRecType.TSIG Then
            Return BuildErrorResponse(DnsConstants.DnsResponseCode.FormatError, ErrorReason.None)
        End If

        If QueryType = DNSRecType.MAILB Or QueryType = DNSRecType.MAILA Then
            Return BuildErrorResponse(DnsConstants.DnsResponseCode.NotImplemented, ErrorReason.None)
        End If

        ' Built for normal resolution with the lowercased name and the recursion and DNSSEC flags
        ' gathered above.
        ActiveQuery = New Query(Query.ResolutionKind.Normal, ClientIp, QueryName, QueryType, IsTcp,
                                IsRecursionAllowed, DnssecOk, False, Nothing)

        Dim original As DnsRequest = Nothing
        SyncLock PendingRequests
            ' Deduplication applies to UDP only. A retransmitted datagram whose key matches a
            ' request still resolving refreshes that original via Touch, is counted as a repeat,
            ' and gets no reply, because the original will answer.
            If Transport = Transport2.UDP AndAlso PendingRequests.TryGetValue(Me, original) Then
                original.ActiveQuery.Touch(Timestamp.Now())
                If DiagnosticLog.Enabled Then DiagnosticLog.Write(0, "-> Duplicate request ignored - still working on original.", False)
                DnsStatistics.RepeatRequests += 1
                Return New Byte(-1)() {}
            End If
        End SyncLock

        ' When the task has already finished, its result is taken directly and the request never
        ' enters PendingRequests. It then neither uses a CanAcceptRequest slot nor catches
        ' duplicates.
        Dim resolveTask As Task(Of DnsMessage2) = ActiveQuery.ResolveAsync(cancel)
        Dim reply As DnsMessage2
        If resolveTask.IsCompleted Then
            reply = resolveTask.Result
        Else
            SyncLock PendingRequests
                PendingRequests.Add(Me)
            End SyncLock
            ' Finally removes the entry even when the await throws or is cancelled, so the pending
            ' count drops again in every case.
            Try
                reply = Await resolveTask
            Finally
                SyncLock PendingRequests
                    PendingRequests.Remove(Me)
                End SyncLock
            End Try
        End If

        ' A Nothing reply means nothing is sent. Otherwise the single reply is encoded with this
        ' request passed in.
        Return If(reply Is Nothing, New Byte(-1)() {}, New Byte()() {reply.GetReplyBytes(Me)})
    End Function

    ''' <summary>
    ''' reason picks the log text and Description; ErrorReason.None keeps whatever Description the
    ''' caller set. The reply is the whole request echoed back with QR set and the new response
    ''' code.
    ''' </summary>
    Friend Function BuildErrorResponse(code As DnsConstants.DnsResponseCode, reason As ErrorReason) As Byte()()
        If DiagnosticLog.Enabled Then
            Select Case reason
                Case ErrorReason.None
                Case ErrorReason.UnsupportedOpcode
                    Description = DnsConstants.OpCodeName(Opcode)
                    DiagnosticLog.Write(0, DnsConstants.OpCodeName(Opcode) & " from " & ClientIp.ToString() & TransportLabel(), False)
                Case ErrorReason.NoQuestion
                    Description = DnsConstants.OpCodeName(Opcode) & " for <nothing> (QDCount=Zero)"
                    DiagnosticLog.Write(0, DnsConstants.OpCodeName(Opcode) & " from " & ClientIp.ToString() &
                        " for <nothing> (QDCount=Zero)" & TransportLabel(), False)
                Case ErrorReason.QuestionBadName
                    Description = DnsConstants.OpCodeName(Opcode) & " for malformed query name"
                    DiagnosticLog.Write(0, DnsConstants.OpCodeName(Opcode) & " from " & ClientIp.ToString() &
                        " for malformed query name" & TransportLabel(), False)
                Case ErrorReason.Malformed
                    Description = "malformed " & DnsConstants.OpCodeName(Opcode) & " for " & QueryNameText()
                    DiagnosticLog.Write(0, "Malformed " & DnsConstants.OpCodeName(Opcode) & " from " & ClientIp.ToString() &
                        " for " & QueryNameText() & TransportLabel(), False)
                Case ErrorReason.Incomplete
                    Description = "incomplete " & DnsConstants.OpCodeName(Opcode) & " for " & QueryNameText()
                    DiagnosticLog.Write(0, "Incomplete " & DnsConstants.OpCodeName(Opcode) & " from " & ClientIp.ToString() &
                        " for " & QueryNameText() & TransportLabel(), False)
                Case ErrorReason.BadClass
                    Description = DnsConstants.OpCodeName(Opcode) & " for " & QueryNameText() &
                        " (class """ & DnsConstants.ClassName(QueryClass) & """)"
                    DiagnosticLog.Write(0, DnsConstants.OpCodeName(Opcode) & " from " & ClientIp.ToString() & " for " &
                        QueryNameText() & " (class """ & DnsConstants.ClassName(QueryClass) & """)" & TransportLabel(), False)
            End Select
        End If

        ' The request line is logged first, but a suppressed reply is not built or logged.
        If IsLameSuppressed(code, False) Then
            Return New Byte(-1)() {}
        End If

        If DiagnosticLog.Enabled Then
            DiagnosticLog.Write(0, "Sending reply to " & ClientIp.ToString() & " about " & Description, False)
            DiagnosticLog.Write(0, "-> Header: " & DnsConstants.ResponseCodeName(code), False)
        End If
        ' Byte 2 keeps the opcode and other request bits and gains QR (128). Byte 3 is overwritten
        ' with RA (128) plus the code. For example, NotImplemented (4) with recursion allowed
        ' gives 132, and FormatError (1) without it gives 1.
        Dim rep() As Byte = Reader.CloneData()
        rep(2) = rep(2) Or 128
        If IsRecursionAllowed Then
            rep(3) = 128 + code
        Else
            rep(3) = code
        End If
        Return New Byte()() {rep}
    End Function

    ''' <summary>
    ''' Runs while CurPos points at the start of the OPT record, as left by HandleAsync.
    ''' </summary>
    Private Function BuildBadVersionResponse() As Byte()()
        ' The response code argument only matters for logging; badVersion True selects the EDNS
        ' log text.
        If IsLameSuppressed(DnsConstants.DnsResponseCode.NoError, True) Then Return New Byte(-1)() {}
        If DiagnosticLog.Enabled Then
            Dim details As String = "Request with unknown EDNS version (" & Reader.PeekByte(6) & ")"
            DiagnosticLog.Write(0, details & " from " & ClientIp.ToString() & TransportLabel(), False)
            DiagnosticLog.Write(0, "Sending reply to " & ClientIp.ToString() & " about " & details, False)
            DiagnosticLog.Write(0, "-> EDNS: Unknown EDNS version (BADVERS)", False)
        End If
        Dim rep() As Byte = Reader.CloneData()
        rep(2) = rep(2) Or 128
        If IsRecursionAllowed Then
            rep(3) = 128
        Else
            rep(3) = 0
        End If
        ' Rewrites the OPT record relative to CurPos. Bytes 3–4 get the server payload size, 5 the
        ' extended code 1, 6 version 0, 7–8 flags 0 and 9–10 data length 0. An extended code of 1
        ' with header code 0 gives the full code 16 (BADVERS). A payload of 1232 is written as 4
        ' and 208.
        rep(Reader.CurPos + 3) = ServerHost.Settings.EdnsPayload >> 8
        rep(Reader.CurPos + 4) = CByte(ServerHost.Settings.EdnsPayload And &HFF)
        rep(Reader.CurPos + 5) = 1
        rep(Reader.CurPos + 6) = 0
        rep(Reader.CurPos + 7) = 0
        rep(Reader.CurPos + 8) = 0
        rep(Reader.CurPos + 9) = 0
        rep(Reader.CurPos + 10) = 0
        ' Cuts the message just after the 11-byte OPT record, removing any option data and any
        ' later records.
        Return New Byte()() {ArrayUtility.SubBuf(rep, 0, Reader.CurPos + 11)}
    End Function

    ''' <summary>
    ''' Returns True and counts a drop only when LameAction is Drop, recursion is not allowed, and
    ''' no hosted zone sits at or above QueryName.
    ''' </summary>
    Private Function IsLameSuppressed(code As DnsConstants.DnsResponseCode, badVersion As Boolean) As Boolean
        If ServerHost.Settings.LameAction <> ServerConfig.LameAction2.Drop Then Return False
        If IsRecursionAllowed Then Return False
        Dim name As DomName = QueryName
        ' Walks up the name, for example a.example.com, then example.com, then com, then root. The
        ' root is checked before the exit, so a hosted root zone also prevents suppression.
        Do
            If ZoneManager.Zones.ContainsKey(name) Then Return False
            If name.SegmentCount() = 0 Then Exit Do
            name = name.Parent()
        Loop
        If DiagnosticLog.Enabled Then
            If badVersion Then
                DiagnosticLog.Write(0, "-> Lame requests / Stealth option suppressing reply (Unknown EDNS version)", False)
            Else
                DiagnosticLog.Write(0, "-> Lame requests / Stealth option suppressing reply (" & DnsConstants.ResponseCodeName(code) & ")", False)
            End If
        End If
        DnsStatistics.StealthDroppedRequests += 1
        Return True
    End Function

    ''' <summary>
    ''' Called only when UdpRootProc is above 0. A value of 1 drops the request silently, 2 sends a
    ''' truncated reply, and any other value throws.
    ''' </summary>
    Private Function HandleRootUdp() As Byte()()
        Dim special As Integer = ServerHost.Settings.UdpRootProc
        Select Case special
            Case 1
                If DiagnosticLog.Enabled AndAlso ServerHost.Settings.UdpRootLog Then
                    DiagnosticLog.Write(0, "Ignored UDP request for <root> from " & ClientIp.ToString(), False)
                End If
                DnsStatistics.IgnoredUdpRequests += 1
                Return New Byte(-1)() {}

            Case 2
                If DiagnosticLog.Enabled AndAlso ServerHost.Settings.UdpRootLog Then
                    DiagnosticLog.Write(0, "Request from " & ClientIp.ToString() & " for <root>", True)
                    DiagnosticLog.Write(0, "Sending reply to " & ClientIp.ToString() & " about <root>:", True)
                    DiagnosticLog.Write(0, "-> Header: Truncated response (TC flag)", False)
                End If
                ' 17 bytes is the 12-byte header, the 1-byte root name and 4 bytes of type and
                ' class, which is exactly the request's first question.
                Dim len As Integer = 17
                Dim rep(len - 1) As Byte
                Reader.CopyTo(rep, len)
                ' Or 130 sets QR (128) and TC (2). Byte 3 becomes RA or 0, which also clears the
                ' response code. The counts are reset to one question and nothing else, matching
                ' the truncated buffer.
                rep(2) = rep(2) Or 130
                rep(3) = If(IsRecursionAllowed, 128, 0)
                rep(4) = 0
                rep(5) = 1
                rep(6) = 0
                rep(7) = 0
                rep(8) = 0
                rep(9) = 0
                rep(10) = 0
                rep(11) = 0
                Return New Byte()() {rep}
            Case Else
                Throw New Exception("Should not happen")
        End Select
    End Function

    ''' <summary>
    ''' Same scheme as HandleRootUdp but for ANY queries. A drop here is counted in
    ''' UnreportedDropCount.
    ''' </summary>
    Private Function HandleAnyUdp() As Byte()()
        Dim special As Integer = ServerHost.Settings.UdpAnyProc
        Select Case special
            Case 1
                If DiagnosticLog.Enabled AndAlso ServerHost.Settings.UdpAnyLog Then
                    DiagnosticLog.Write(0, "Ignored UDP 'ANY' request from " & ClientIp.ToString(), False)
                End If
                DnsStatistics.UnreportedDropCount += 1
                Return New Byte(-1)() {}

            Case 2
                If DiagnosticLog.Enabled AndAlso ServerHost.Settings.UdpAnyLog Then
                    DiagnosticLog.Write(0, "Request from " & ClientIp.ToString() & " for ANY record for " & QueryNameText(), True)
                    DiagnosticLog.Write(0, "Sending reply to " & ClientIp.ToString() & " about ANY record for " & QueryNameText() & ":", True)
                    DiagnosticLog.Write(0, "-> Header: Truncated response (TC flag)", False)
                End If
                ' Covers the header, QueryName.Length() bytes of name, and 4 bytes of type and
                ' class. CopyTo takes that many bytes from the start of the request.
                Dim len As Integer = 12 + QueryName.Length() + 4
                Dim rep(len - 1) As Byte
                Reader.CopyTo(rep, len)
                rep(2) = rep(2) Or 130
                rep(3) = If(IsRecursionAllowed, 128, 0)
                rep(4) = 0
                rep(5) = 1
                rep(6) = 0
                rep(7) = 0
                rep(8) = 0
                rep(9) = 0
                rep(10) = 0
                rep(11) = 0
                Return New Byte()() {rep}
            Case Else
                Throw New Exception("Should not happen")
        End Select
    End Function

    ''' <summary>
    ''' Event 303 is logged for every such request, including ones dropped next. The drop rule here
    ''' does not look at hosted zones, unlike IsLameSuppressed.
    ''' </summary>
    Private Function HandleVersionBind() As Byte()()
        If DiagnosticLog.Enabled Then
            DiagnosticLog.Write(0, "Request from " & ClientIp.ToString() & " for BIND version" & TransportLabel(), False)
        End If
        ServerHost.LogEvent(EventLogEntryType.Warning, 303, "Request from " & ClientIp.ToString() & " for BIND version", "")
        If Not IsRecursionAllowed AndAlso ServerHost.Settings.LameAction = ServerConfig.LameAction2.Drop Then
            Return New Byte(-1)() {}
        ElseIf ServerHost.Settings.BindVersionEnabled Then
            If DiagnosticLog.Enabled Then
                DiagnosticLog.Write(0, "Sending reply to " & ClientIp.ToString() & " about BIND version:", True)
                DiagnosticLog.Write(0, "-> Answer: """ & ServerHost.Settings.BindVersionText.ToString() & """", False)
            End If
            ' size adds 1 for the TXT string's length prefix. r has 42 + size bytes, because VB
            ' array bounds are inclusive. A 5-character text gives size 6 and a 48-byte buffer.
            Dim size As Integer = ServerHost.Settings.BindVersionText.Length() + 1
            Dim r(41 + size) As Byte
            ' The first 30 bytes are the header (12), the uncompressed question name version.bind
            ' (14) and type/class (4), so the answer starts at offset 30.
            Reader.CopyTo(r, 30)
            r(2) = r(2) Or 128
            ' One question, one answer, and no authority or additional records.
            r(4) = 0 : r(5) = 1
            r(6) = 0 : r(7) = 1
            r(8) = 0 : r(9) = 0
            r(10) = 0 : r(11) = 0
            ' The answer name is the pointer C0 0C, pointing to the question name at offset 12.
            ' Type 16 (TXT) goes at 32–33, class 3 (CHAOS) at 34–35, the TTL at 36–39 stays zero,
            ' and the data length and data follow at 40 and 42.
            r(30) = &HC0
            r(31) = 12
            r(33) = 16
            r(35) = 3
            r(40) = CByte((size >> 8) And &HFF)
            r(41) = CByte(size And &HFF)
            ServerHost.Settings.BindVersionText.CopyLenAndBytes(r, 42)
            Return New Byte()() {r}
        Else
            ' The earlier branch already covered the drop case, so BuildErrorResponse's
            ' suppression check cannot drop this reply.
            Description = "BIND version"
            Return BuildErrorResponse(DnsConstants.DnsResponseCode.NotImplemented, ErrorReason.None)
        End If
    End Function

    ''' <summary>
    ''' Only SOA notifies are handled. The serial comes from an optional SOA in the answer section.
    ''' The name master_zonelist goes to the MasterSyncs entries; any other name must be a secondary
    ''' zone hosted here.
    ''' </summary>
    Private Function HandleNotify() As Byte()()
        Dim rec As DnsRecord = Nothing
        Dim zone As ManagedZone = Nothing
        Dim sync As MasterZoneSync = Nothing

        If QueryType <> DNSRecType.SOA Then
            Description = "Notify / " & ModuleDNSRecTypes.Name(QueryType) & "-record"
            If DiagnosticLog.Enabled Then
                DiagnosticLog.Write(0, Description & " request from " & ClientIp.ToString() & " for " & QueryNameText() & TransportLabel(), False)
            End If
            Return BuildErrorResponse(DnsConstants.DnsResponseCode.NotImplemented, ErrorReason.None)
        End If

        ' An answer record is kept only when it is an SOA whose owner equals QueryName. Otherwise
        ' rec is Nothing, and DirectCast passes Nothing on to the handlers.
        If Reader.SecCt(1) > 0 AndAlso Reader.ReadRecord(rec, False) AndAlso
                rec.RecType = DNSRecType.SOA AndAlso rec.Name = QueryName Then
            If DiagnosticLog.Enabled Then DiagnosticLog.Write(0, "Notify request from " & ClientIp.ToString() &
                " for " & QueryNameText() & " [" & DirectCast(rec, SoaRecord).GetSerial().ToString() & "]" & TransportLabel(), False)
        Else
            rec = Nothing
            If DiagnosticLog.Enabled Then DiagnosticLog.Write(0, "Notify request from " & ClientIp.ToString() &
                " for " & QueryNameText() & TransportLabel(), False)
        End If

        If QueryName = DomName.master_zonelist Then
            If ZoneManager.MasterSyncs.Count = 0 Then
                If DiagnosticLog.Enabled Then DiagnosticLog.Write(0, "-> Ignored - super masters list is empty", False)
                DnsStatistics.UnmatchedNotifyRequests += 1
                Return New Byte(-1)() {}
            End If
            ' TryGetValue leaves sync as Nothing for an unlisted sender. When OnlyPrimaryNotify is
            ' off, such a sender's notify is passed to every entry.
            If Not ZoneManager.MasterSyncs.TryGetValue(ClientIp, sync) AndAlso ServerHost.Settings.OnlyPrimaryNotify Then
                If DiagnosticLog.Enabled Then DiagnosticLog.Write(0, "-> Ignored - sender IP " & ClientIp.ToString() &
                    " is not in super masters list", False)
                DnsStatistics.UnmatchedNotifyRequests += 1
                Return New Byte(-1)() {}
            End If

            If sync IsNot Nothing Then
                sync.HandleNotify(DirectCast(rec, SoaRecord))
            Else
                For Each sync In ZoneManager.MasterSyncs.Values
                    sync.HandleNotify(DirectCast(rec, SoaRecord))
                Next
            End If

            If DiagnosticLog.Enabled Then DiagnosticLog.Write(0, "Sending Notify Acknowledgement to " & ClientIp.ToString() & " for " & QueryNameText(), False)
            ' The acknowledgement is the request echoed back with QR set.
            Dim rep() As Byte = Reader.CloneData()
            rep(2) = rep(2) Or 128
            Return New Byte()() {rep}
        Else
            ' A secondary zone is a hosted zone with a PrimaryIP. An unknown zone, or one without
            ' a primary, is ignored without a reply.
            If Not ZoneManager.Zones.TryGetValue(QueryName, zone) OrElse zone.ZoneSettings.PrimaryIP Is Nothing Then
                If DiagnosticLog.Enabled Then DiagnosticLog.Write(0, "-> Ignored - " & QueryNameText() & " is not a secondary zone on this server", False)
                DnsStatistics.UnmatchedNotifyRequests += 1
                Return New Byte(-1)() {}
            End If

            ' The sender has to match the primary address only when OnlyPrimaryNotify is set.
            If ServerHost.Settings.OnlyPrimaryNotify AndAlso zone.ZoneSettings.PrimaryIP <> ClientIp Then
                If DiagnosticLog.Enabled Then DiagnosticLog.Write(0, "-> Ignored - sender IP " & ClientIp.ToString() &
                    " does not match primary IP for " & QueryNameText() & " (" & zone.ZoneSettings.PrimaryIP.ToString() & ")", False)
                DnsStatistics.UnmatchedNotifyRequests += 1
                Return New Byte(-1)() {}
            End If

            If zone.ZoneSettings.Suspended Then
                If DiagnosticLog.Enabled Then DiagnosticLog.Write(0, "-> Ignored - " & QueryNameText() & " is suspended", False)
                DnsStatistics.UnmatchedNotifyRequests += 1
                Return New Byte(-1)() {}
            End If

            zone.HandleNotify(DirectCast(rec, SoaRecord))

            If DiagnosticLog.Enabled Then DiagnosticLog.Write(0, "Sending Notify Acknowledgement to " & ClientIp.ToString() & " for " & QueryNameText(), False)
            Dim rep() As Byte = Reader.CloneData()
            rep(2) = rep(2) Or 128
            Return New Byte()() {rep}
        End If
    End Function

    ''' <summary>
    ''' A signed SOA query for a hosted, non-suspended zone is answered through GetTransferMessages.
    ''' An expired zone or one without data gets an unsigned ServerFailure. Anything else gets a
    ''' signed BADKEY reply.
    ''' </summary>
    Private Function HandleSignedQuery(tsig As TsigContext) As Byte()()
        If DiagnosticLog.Enabled Then DiagnosticLog.Write(0, "-> Signature: TSIG key = " & tsig.KeyName.ToString(ServerHost.Settings.LogIdnNative), False)
        Dim zone As ManagedZone = Nothing

        If QueryType = DNSRecType.SOA AndAlso ZoneManager.Zones.TryGetValue(QueryName, zone) AndAlso Not zone.ZoneSettings.Suspended Then
            If zone.IsExpired() OrElse zone.ZoneData Is Nothing Then
                Return BuildErrorResponse(DnsConstants.DnsResponseCode.ServerFailure, ErrorReason.None)
            End If
            Return zone.GetTransferMessages(Me, tsig)
        Else
            If DiagnosticLog.Enabled Then
                DiagnosticLog.Write(0, "Sending reply to " & ClientIp.ToString() & " about " & Description & ":", False)
                ' 17 is the BADKEY code, matching the signed reply built below.
                DiagnosticLog.Write(0, "-> Header: " & DnsConstants.ResponseCodeName(17), False)
            End If
            Using builder As New DnsMessageBuilder(Me, 0)
                Return New Byte()() {builder.BuildSignedReply(Me, DnsMessageBuilder.DnsFlags.None, DnsConstants.DnsOpCode.Query,
                                                              DnsConstants.DnsResponseCode.BadKey, tsig, Nothing)}
            End Using
        End If
    End Function

    ''' <summary>
    ''' A request that passes CheckUpdateRequest is applied to the zone when it is unsigned or
    ''' signed with a locally configured key. A key supplied by a plugin hands the update to that
    ''' plugin instead. The reply is a bare header, signed when the request carried TSIG.
    ''' </summary>
    Private Async Function HandleUpdateAsync(tsig As TsigContext) As Task(Of Byte()())
        Dim status As MasterKeyInfo.TsigStatus
        Dim keyInfo As TSigUpdateKey = Nothing
        Dim tsigVerifier As MasterKeyInfo = Nothing
        Dim keyResult As PluginManager.TsigKeyResult = Nothing
        Dim code As DnsConstants.DnsResponseCode
        Dim isSignatureValid As Boolean = False

        If DiagnosticLog.Enabled Then
            DiagnosticLog.Write(0, "Update request from " & ClientIp.ToString() & " for " & QueryNameText() & TransportLabel() & ":", False)
            If tsig IsNot Nothing Then
                DiagnosticLog.Write(0, "-> Signature: TSIG key = " & tsig.KeyName.ToString(ServerHost.Settings.LogIdnNative), False)
            End If
        End If

        code = CheckUpdateRequest()
        If code = DnsConstants.DnsResponseCode.NoError Then
            Dim updateZone As Boolean = False
            If tsig Is Nothing Then
                updateZone = True
            Else
                ' An unsupported algorithm yields BadKey without looking up any key.
                status = MasterKeyInfo.GetStatus(tsig.Algorithm)
                If status = MasterKeyInfo.TsigStatus.Unsupported Then
                    code = DnsConstants.DnsResponseCode.BadKey
                ElseIf ServerHost.Settings.TSigUpdateKeys.TryGetValue(tsig.KeyName, keyInfo) Then
                    tsigVerifier = keyInfo
                    code = tsig.Verify(tsigVerifier)
                    If code = DnsConstants.DnsResponseCode.NoError Then
                        isSignatureValid = True
                        updateZone = True
                    End If
                Else
                    ' Any exception from the plugin lookup is treated like a missing key, which
                    ' leads to BadKey.
                    Try
                        keyResult = Await PluginManager.GetTsigKeySecretAsync(tsig.KeyName, status)
                    Catch
                        keyResult = Nothing
                    End Try
                    If keyResult Is Nothing Then
                        code = DnsConstants.DnsResponseCode.BadKey
                    Else
                        tsigVerifier = keyResult.TsigKey
                        code = tsig.Verify(keyResult.TsigKey)
                        If code = DnsConstants.DnsResponseCode.NoError Then
                            isSignatureValid = True
                            ' With a plugin key, the plugin's result becomes the response code and
                            ' updateZone stays False, so the zone is not touched here.
                            code = Await keyResult.KeyPlugin.ProcessUpdateAsync(ClientIp, Reader, keyResult.TsigKey)
                        End If
                    End If
                End If
            End If

            If updateZone Then
                Dim zone As ManagedZone = Nothing
                ' The zone must be hosted under exactly the zone name. keyInfo is Nothing when the
                ' request is unsigned.
                If Not ZoneManager.Zones.TryGetValue(QueryName, zone) Then
                    code = DnsConstants.DnsResponseCode.NotAuth
                Else
                    code = Await zone.HandleUpdateAsync(Me, Reader, keyInfo)
                End If
            End If
        End If

        If code = DnsConstants.DnsResponseCode.NoError Then
            If DiagnosticLog.Enabled Then
                DiagnosticLog.Write(0, "Sending Update Acknowledgement to " & ClientIp.ToString() & " for " &
                    QueryName.ToString(ServerHost.Settings.LogIdnNative), False)
            End If
        Else
            ' Suppression is skipped once a signature has been verified, so clients with a valid
            ' key always get an answer.
            If Not isSignatureValid AndAlso IsLameSuppressed(code, False) Then
                Return New Byte(-1)() {}
            End If
            If DiagnosticLog.Enabled Then
                DiagnosticLog.Write(0, "Sending reply to " & ClientIp.ToString() & " about Update request for " &
                    QueryName.ToString(ServerHost.Settings.LogIdnNative) & ":", False)
                DiagnosticLog.Write(0, "-> Header: " & DnsConstants.ResponseCodeName(code), False)
            End If
        End If

        ' A 12-byte header with all counts zero, the request ID, and Flags1 with QR (128) set.
        Dim rep(11) As Byte
        rep(0) = Reader.ID() >> 8
        rep(1) = CByte(Reader.ID() And &HFF)
        rep(2) = Reader.Flags1() Or 128
        ' The header code field has only 4 bits. Codes of 16 and above, such as BadKey (17), are
        ' written as 9 (NOTAUTH) in the header, while the full code goes to writer.Sign.
        If code < 16 Then
            rep(3) = code
        Else
            rep(3) = 9
        End If
        If tsig IsNot Nothing Then
            ' The key is the verifier chosen above. It is Nothing when the algorithm was
            ' unsupported or no key was found.
            Dim writer As New TsigResponseWriter() With {.Key = tsigVerifier, .Context = tsig}
            rep = writer.Sign(rep, code)
        End If
        Return New Byte()() {rep}
    End Function

    ''' <summary>
    ''' Check update request before trying to handle it
    ''' </summary>
    Private Function CheckUpdateRequest() As DnsConstants.DnsResponseCode
        ' Returns the first error found, walking the prerequisite and update sections record by
        ' record without applying anything.
        Dim name As DomName = Nothing
        'zone section must have exactly one SOA record
        If Reader.SecCt(0) <> 1 Then Return DnsConstants.DnsResponseCode.FormatError
        If QueryType <> DNSRecType.SOA Then Return DnsConstants.DnsResponseCode.FormatError
        ' A zone class other than IN is answered with NotAuth rather than FormatError.
        If QueryClass <> DnsConstants.QueryClass.INET Then Return DnsConstants.DnsResponseCode.NotAuth

        Dim recType As DNSRecType
        Dim recClass, dataLength As UShort
        Dim ttl As Integer
        Dim rec As DnsRecord
        Dim endPos As Integer
        ' Record data is decoded into DnsRecord objects only when this is True, since decoding is
        ' done just for the trace.
        Dim trace As Boolean = DiagnosticLog.Enabled And ServerHost.Settings.LogRecords
        ' Rewinds to just after the header and skips the zone name plus its type and class. The
        ' TrySkipDomain result is not checked because HandleAsync already parsed this name
        ' successfully.
        Reader.CurPos = 12
        Reader.TrySkipDomain()
        Reader.Skip(4)

        'to check the prerequisite section
        For n As Integer = 1 To Reader.SecCt(1)
            If Not Reader.TryReadDomain(name, False) Then Return DnsConstants.DnsResponseCode.FormatError
            ' 10 bytes are needed for type, class, TTL and data length.
            If Reader.Remaining() < 10 Then Return DnsConstants.DnsResponseCode.FormatError
            recType = CType(Reader.ReadUInt16(), DNSRecType)
            recClass = Reader.ReadUInt16()
            ttl = Reader.ReadInt32()
            dataLength = Reader.ReadUInt16()
            ' endPos is fixed before any data is read, so each iteration ends at the next record
            ' however much data was consumed.
            endPos = Reader.CurPos + dataLength
            If Reader.Remaining() < dataLength Then Return DnsConstants.DnsResponseCode.FormatError
            ' ANY means records must exist and NONE means none may exist; both must carry TTL 0
            ' and no data. IN is a value check whose data must decode with TTL 0. Any other class
            ' is a FormatError.
            If recClass = DnsConstants.QueryClass.ANY Then
                If ttl > 0 Or dataLength > 0 Then Return DnsConstants.DnsResponseCode.FormatError
                If recType = DNSRecType.ANY Then
                    If trace Then DiagnosticLog.Write(1, "-> Prerequisite: Records (any type) must exist for " & name.ToString(ServerHost.Settings.LogIdnNative), False)
                Else
                    If trace Then DiagnosticLog.Write(1, "-> Prerequisite: " & ModuleDNSRecTypes.Name(recType) & "-records must exist for " & name.ToString(ServerHost.Settings.LogIdnNative), False)
                End If

            ElseIf recClass = DnsConstants.QueryClass.NONE Then
                If ttl > 0 Or dataLength > 0 Then Return DnsConstants.DnsResponseCode.FormatError
                If recType = DNSRecType.ANY Then
                    If trace Then DiagnosticLog.Write(1, "-> Prerequisite: No records (any type) can exist for " & name.ToString(ServerHost.Settings.LogIdnNative), False)
                Else
                    If trace Then DiagnosticLog.Write(1, "-> Prerequisite: No " & ModuleDNSRecTypes.Name(recType) & "-records can exist for " & name.ToString(ServerHost.Settings.LogIdnNative), False)
                End If
            ElseIf recClass = DnsConstants.QueryClass.[IN] Then
                If ttl > 0 Then Return DnsConstants.DnsResponseCode.FormatError
                rec = DnsRecord.Create(name, recType, ttl, Reader.ReadBytes(dataLength), "")
                If rec Is Nothing Then Return DnsConstants.DnsResponseCode.FormatError
                If trace Then DiagnosticLog.Write(1, "-> Prerequisite: " & rec.ToDisplayString(ServerHost.Settings.LogIdnNative), False)
            Else
                If trace Then DiagnosticLog.Write(1, "-> Prerequisite: " & DnsConstants.ClassName(recClass) & " record for " & name.ToString(ServerHost.Settings.LogIdnNative), False)
                Return DnsConstants.DnsResponseCode.FormatError
            End If
            Reader.CurPos = endPos
        Next

        'check the Update Section
        For n As Integer = 1 To Reader.SecCt(2)
            If Not Reader.TryReadDomain(name, False) Then Return DnsConstants.DnsResponseCode.FormatError
            If Reader.Remaining() < 10 Then Return DnsConstants.DnsResponseCode.FormatError
            recType = CType(Reader.ReadUInt16(), DNSRecType)
            recClass = Reader.ReadUInt16()
            ttl = Reader.ReadInt32()
            dataLength = Reader.ReadUInt16()
            endPos = Reader.CurPos + dataLength
            If Reader.Remaining() < dataLength Then Return DnsConstants.DnsResponseCode.FormatError
            ' IN adds a record, ANY deletes a record set or all records, and NONE deletes a
            ' specific record.
            If recClass <> DnsConstants.QueryClass.[IN] And recClass <> DnsConstants.QueryClass.NONE And recClass <> DnsConstants.QueryClass.ANY Then
                If trace Then DiagnosticLog.Write(1, "-> Update: *Format Error* Class different than zone", False)
                Return DnsConstants.DnsResponseCode.FormatError
            End If
            If Not name.EndsWith(QueryName) Then
                If trace Then DiagnosticLog.Write(1, "-> Update: *Error* name " & name.ToString(ServerHost.Settings.LogIdnNative) & " not in this zone", False)
                Return DnsConstants.DnsResponseCode.NotZone
            End If
            ' Type ANY is accepted only together with class ANY, meaning delete everything at that
            ' name.
            If recClass <> DnsConstants.QueryClass.ANY Then
                If Not DnsConstants.IsValidUpdateType(recType) Then
                    If trace Then DiagnosticLog.Write(1, "-> Update: *Format Error* Invalid record type " & ModuleDNSRecTypes.Name(recType), False)
                    Return DnsConstants.DnsResponseCode.FormatError
                End If
            Else
                If Not DnsConstants.IsValidUpdateType(recType) AndAlso recType <> DNSRecType.ANY Then
                    If trace Then DiagnosticLog.Write(1, "-> Update: *Format Error* Invalid record type " & ModuleDNSRecTypes.Name(recType), False)
                    Return DnsConstants.DnsResponseCode.FormatError
                End If
            End If
            ' Deletions must carry TTL 0, and ANY deletions must carry no data. These lines log
            ' even when trace is off.
            If (recClass = DnsConstants.QueryClass.NONE Or recClass = DnsConstants.QueryClass.ANY) AndAlso ttl > 0 Then
                DiagnosticLog.Write(1, "-> Update: *Format Error* Non-zero TTL for delete", False)
                Return DnsConstants.DnsResponseCode.FormatError
            End If
            If recClass = DnsConstants.QueryClass.ANY And dataLength > 0 Then
                DiagnosticLog.Write(1, "-> Update: *Format Error* Delete any contains data", False)
                Return DnsConstants.DnsResponseCode.FormatError
            End If

            ' Without trace, only the header fields above are checked and the data is skipped by
            ' jumping to endPos.
            If trace Then
                If recClass = DnsConstants.QueryClass.[IN] Then
                    rec = DnsRecord.Create(name, recType, ttl, Reader.ReadBytes(dataLength), "")
                    If rec Is Nothing Then Return DnsConstants.DnsResponseCode.FormatError
                    DiagnosticLog.Write(1, "-> Update: Add " & rec.ToDisplayString(ServerHost.Settings.LogIdnNative), False)
                ElseIf recClass = DnsConstants.QueryClass.ANY Then
                    If recType = DNSRecType.ANY Then
                        DiagnosticLog.Write(1, "-> Update: Delete all records for " & name.ToString(ServerHost.Settings.LogIdnNative), False)
                    Else
                        DiagnosticLog.Write(1, "-> Update: Delete " & ModuleDNSRecTypes.Name(recType) & "-records for " & name.ToString(ServerHost.Settings.LogIdnNative), False)
                    End If
                Else 'NONE
                    rec = DnsRecord.Create(name, recType, ttl, Reader.ReadBytes(dataLength), "")
                    If rec Is Nothing Then Return DnsConstants.DnsResponseCode.FormatError
                    DiagnosticLog.Write(1, "-> Update: Delete " & rec.ToDisplayString(ServerHost.Settings.LogIdnNative), False)
                End If
            End If
            Reader.CurPos = endPos
        Next

        Return DnsConstants.DnsResponseCode.NoError
    End Function

    ''' <summary>
    ''' For UDP with EDNS, the result is the smaller of the client's advertised size and the server
    ''' setting: 4096 against 1232 gives 1232. UDP without EDNS gets 512.
    ''' </summary>
    Friend Function GetMaxResponseSize() As Integer
        Dim r As Integer
        If Transport = Transport2.UDP Then
            If EdnsPayloadSize > 0 Then
                r = Math.Min(EdnsPayloadSize, CInt(ServerHost.Settings.EdnsPayload))
            Else
                r = 512
            End If
        Else
            ' Stream transports get the largest value a two-byte length can hold.
            r = &HFFFF 'or 64kB - 1
        End If
        Return r
    End Function

    ''' <summary>
    ''' Returns False whenever NAT aliasing is off. Loopback clients pass when NatSelfOnLan is set;
    ''' otherwise membership in NatLanIPs decides.
    ''' </summary>
    Friend Function IsClientAllowed() As Boolean
        If Not ServerHost.Settings.NatAliasEnabled Then
            Return False
        ElseIf ServerHost.Settings.NatSelfOnLan AndAlso ClientIp.IsLoopback() Then
            Return True
        Else
            Return ServerHost.Settings.NatLanIPs.Contains(ClientIp)
        End If
    End Function

    ''' <summary>
    ''' Orders requests by transport, client IP, ID, type and lowercased name. Requests equal on all
    ''' five count as the same entry in PendingRequests; QueryClass is not compared.
    ''' </summary>
    Private NotInheritable Class RequestComparer
        Implements IComparer(Of DnsRequest)
        Public Function Compare(x As DnsRequest, y As DnsRequest) As Integer Implements IComparer(Of DnsRequest).Compare
            Dim c = x.Transport.CompareTo(y.Transport)
            If c <> 0 Then Return c
            c = x.ClientIp.CompareTo(y.ClientIp)
            If c <> 0 Then Return c
            c = x.QueryId.CompareTo(y.QueryId)
            If c <> 0 Then Return c
            c = x.QueryType.CompareTo(y.QueryType)
            If c <> 0 Then Return c
            Return x.QueryName.CompareTo(y.QueryName)
        End Function
    End Class

End Class
