' Hosts one plug-in: it loads the plug-in's assembly and type from the plugins folder, checks its
' interface kind and the license, and wires it to this host. It then runs the plug-in's service
' lifecycle and turns the plug-in's lookup results into DnsMessage2 answers. Malformed results are
' reported and then rethrown. Dynamic updates and PTR/host record changes are applied to primary
' zones taken from ZoneManager, and their outcome is signalled through a TaskCompletionSource.
' Logging, config saving and error reports are posted or enqueued to ServerHost.UiContext. Start,
' stop and the single-interface lookups use GetPlugIn() without a null check, so LoadPlugIn must
' have returned True before they are called.
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports WelviLix.SimpleDNS
Imports WelviLix.SimpleDNS.Plugin

Partial Friend NotInheritable Class PlugInHost
	Implements IHost

	''' <summary>
	''' Relative to the application folder. LoadPlugIn appends the configured file name to this
	''' path.
	''' </summary>
	Private _pluginDirectory As String = My.Application.Info.DirectoryPath + "\plugins"
	Friend _pluginConfig As PluginSettings
	Private _plugIn As IPlugInBase
	''' <summary>
	''' Moves Stopped -&gt; Starting -&gt; Started in StartPlugInService. StopPlugInService sets it
	''' back to Stopped at any point.
	''' </summary>
	Friend _state As PlugInState = PlugInState.Stopped
	Private _shuttingDown As Boolean

	Friend Function GetPlugIn() As IPlugInBase
		Return _plugIn
	End Function

	''' <summary>
	''' The setter locks on this instance. GetPlugIn reads the field without the lock.
	''' </summary>
	<MethodImpl(MethodImplOptions.Synchronized)>
	Friend Sub SetPlugIn(value As IPlugInBase)
		_plugIn = value
	End Sub

	''' <summary>
	''' Passes the saved state only to plug-ins that implement IState. A failure is reported and not
	''' rethrown.
	''' </summary>
	Public Sub RestoreState(state As String)
		If TypeOf GetPlugIn() Is IState Then
			Try
				CType(GetPlugIn(), IState).LoadState(state)
			Catch ex As Exception
				ReportError("LoadState", ex)
			End Try
		End If
	End Sub

	''' <summary>
	''' Async Sub, so callers cannot await it or see its exceptions; a StartService failure is
	''' reported here and returns the state to Stopped. Only a Stopped host starts, so calls made
	''' while Starting or Started do nothing.
	''' </summary>
	Public Async Sub StartPlugInService()
		If _state <> PlugInState.Stopped Then Exit Sub
		_state = PlugInState.Starting
		Try
			Await GetPlugIn().StartService()
		Catch ex As Exception
			_state = PlugInState.Stopped
			ReportError("StartService", ex)
			Exit Sub
		End Try
		' A stop during the await leaves the state at Stopped.
		If _state <> PlugInState.Starting Then Exit Sub
		_state = PlugInState.Started
		DiagnosticLog.Write(LogEventType.Event_Information, "Started plug-in """ + _pluginConfig.DisplayName + """", False)
	End Sub

	''' <summary>
	''' The state is set before StopService is called, so a start still awaiting StartService finds
	''' Stopped afterwards and does not mark itself Started.
	''' </summary>
	Public Sub StopPlugInService()
		_state = PlugInState.Stopped
		Try
			GetPlugIn().StopService()
		Catch ex As Exception
			ReportError("StopService", ex)
		End Try
	End Sub

	''' <summary>
	''' Steps run in order and the first failure returns False after logging event 251: create the
	''' instance, check its interface kind, check the license, attach the host and the view handler,
	''' then load the config.
	''' </summary>
	Friend Function LoadPlugIn() As Boolean
		Try
			Dim asm As [Assembly] = [Assembly].LoadFrom(_pluginDirectory + "\" + _pluginConfig.Info.FileName)
			' CreateInstance returns Nothing for an unknown type name, which the check below
			' catches. A type that does not implement IPlugInBase fails the CType and lands in the
			' Catch.
			SetPlugIn(CType(asm.CreateInstance(_pluginConfig.Info.TypeName), IPlugInBase))
		Catch ex As Exception
			ServerHost.LogEvent(EventLogEntryType.Error, 251, "Failed to load plug-in """ & _pluginConfig.DisplayName & """: Error creating instance: " + ex.Message, ServerHost.BuildExceptionReport(ex))
			Return False
		End Try
		If GetPlugIn() Is Nothing Then
			ServerHost.LogEvent(EventLogEntryType.Error, 251, "Failed to load plug-in """ & _pluginConfig.DisplayName & """: No instances created", "")
			Return False
		End If
		Dim intfc As DomainName = LookupKinds.ClassifyKind(GetPlugIn().GetType)
		' A zero kind means the type matched no plug-in interface.
		If intfc = 0 Then
			ServerHost.LogEvent(EventLogEntryType.Error, 251, "Failed to load plug-in """ & _pluginConfig.DisplayName & """: No plug-in interface", "")
			Return False
		End If
		_pluginConfig.Info.Kind = intfc
		' The LookupAnswer and CloneAnswer kinds load only when the license state is Unlimited or
		' Trial.
		If (intfc = DomainName.LookupAnswer Or intfc = DomainName.CloneAnswer) AndAlso LicenseManager._licenseState <> LicenseState.Unlimited AndAlso LicenseManager._licenseState <> LicenseState.Trial Then
			ServerHost.LogEvent(EventLogEntryType.Error, 251, "Failed to load plug-in """ & _pluginConfig.DisplayName & """: Requires ""Unlimited zones"" license.", "")
			Return False
		End If
		' Host is assigned before LoadConfig, so the plug-in can already call LogLine or
		' SaveConfig while its config loads.
		GetPlugIn().Host = Me
		If TypeOf GetPlugIn() Is IViewUI Then
			AddHandler CType(GetPlugIn(), IViewUI).MsgToViewUI, AddressOf OnMsgToViewUI
		End If
		Try
			GetPlugIn().LoadConfig(_pluginConfig.Config, _pluginConfig.Id, ServerHost.DataDirectory)
		Catch ex As Exception
			ReportError("LoadConfig", ex)
			Return False
		End Try
		DiagnosticLog.Write(LogEventType.Event_Information, "Loaded plug-in """ & _pluginConfig.DisplayName & """", False)
		Return True
	End Function

	''' <summary>
	''' Builds the frame as the 16-byte plug-in Id followed by the data. For 4 data bytes, bs(19)
	''' holds 20 bytes: the Id in 0..15 and the data in 16..19. A negative clientID sends to every
	''' connection tagged with this Id, any other value only to the matching connection.
	''' </summary>
	Private Sub OnMsgToViewUI(clientID As Integer, data() As Byte)
		ServerHost.UiContext.Post(
			Sub(state)
				Dim bs(data.Length + 15) As Byte
				_pluginConfig.Id.ToByteArray.CopyTo(bs, 0)
				data.CopyTo(bs, 16)
				For Each client In Metrics.Connections
					If client.Tags.ContainsKey(_pluginConfig.Id) AndAlso
					   (clientID < 0 OrElse clientID = client.ConnectionId) Then
						client.SendMessage(MsgType.PlugInViewMsg, bs)
					End If
				Next
			End Sub, Nothing)
	End Sub

	''' <summary>
	''' ANY queries ask the plug-in for A, AAAA and TXT in turn. PTR is asked only for a PTR query
	''' whose name parsed to an IP. Returns Nothing when no answer record was added. Any failure,
	''' including a wrong IP version, is reported and rethrown.
	''' </summary>
	Public Async Function LookupHostAsync(context As Query) As Task(Of DnsMessage2)
		Dim answer As DnsMessage2 = Nothing
		Dim isAnyType As Boolean = False
		answer = New DnsMessage2
		answer.IsAuthoritative = True
		isAnyType = (context.QType = DNSRecType.ANY)
		Try
			If (context.QType = DNSRecType.A OrElse isAnyType) AndAlso
			   TypeOf GetPlugIn() Is ILookupHost Then
				Dim ip4 As LookupResult(Of SdnsIP) = Await CType(GetPlugIn(), ILookupHost).
											  LookupHost(context.QName, False,
														 New PlugInRequestContext(context, DNSRecType.A))
				If ip4 IsNot Nothing Then
					If Not ip4.Value.IsIPv4 Then Throw New Exception("Returned wrong IP version (was IPv6 - expected IPv4)")
					answer.AddRecordToSection(1, New ARecord(context.QName, ip4.TTL, CType(ip4.Value, SdnsIPv4), ""), False, True, Nothing)
				End If
			End If

			If (context.QType = DNSRecType.AAAA OrElse isAnyType) AndAlso
			   TypeOf GetPlugIn() Is ILookupHost Then
				Dim ip6 As LookupResult(Of SdnsIP) = Await CType(GetPlugIn(), ILookupHost).
											   LookupHost(context.QName, True,
														  New PlugInRequestContext(context, DNSRecType.AAAA))
				If ip6 IsNot Nothing Then
					If Not ip6.Value.IsIPv6 Then Throw New Exception("Returned wrong IP version (was IPv4 - expected IPv6)")
					answer.AddRecordToSection(1, New AaaaRecord(context.QName, ip6.TTL, CType(ip6.Value, SdnsIPv6), ""), False, True, Nothing)
				End If
			End If

			If (context.QType = DNSRecType.TXT OrElse isAnyType) AndAlso
			   TypeOf GetPlugIn() Is ILookupTXT Then
				Dim txt As LookupResult(Of String) = Await CType(GetPlugIn(), ILookupTXT).
										LookupTXT(context.QName, New PlugInRequestContext(context, DNSRecType.TXT))
				If txt IsNot Nothing Then
					' PascalString.Parse converts the plug-in's text into TXT record data.
					Dim rr = New ResponseRecord(context.QName, DNSRecType.TXT, txt.TTL, PascalString.Parse(txt.Value), "")
					answer.AddRecordToSection(1, rr, False, True, Nothing)
				End If
			End If

			If (context.QType = DNSRecType.PTR AndAlso context.QNameIP IsNot Nothing AndAlso
				TypeOf GetPlugIn() Is ILookupReverse) Then
				Dim rev As LookupResult(Of DomName) =
						Await CType(GetPlugIn(), ILookupReverse).LookupReverse(context.QNameIP, New PlugInRequestContext(context, DNSRecType.PTR))
				If rev IsNot Nothing Then
					' dont bother checking the length of the name
					Dim rr = New DomainRecord(context.QName, DNSRecType.PTR, rev.TTL, rev.Value, "")
					answer.AddRecordToSection(1, rr, False, True, Nothing)
				End If
			End If

			' Section 1 is the answer section, the only one this method fills.
			Return If(answer._sections(1).GetCount() > 0, answer, Nothing)
		Catch ex As Exception
			ReportError("LookupHost/LookupTXT/LookupReverse", ex)
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Assumes the plug-in implements ILookupAnswer. Otherwise the cast fails and is reported and
	''' rethrown. A Nothing result means no answer.
	''' </summary>
	Public Async Function LookupAnswerAsync(context As Query) As Task(Of DnsMessage2)
		Dim ans As DNSAnswer
		Try
			ans = Await CType(GetPlugIn(), ILookupAnswer).LookupAnswer(context)
			If ans Is Nothing Then Return Nothing
		Catch ex As Exception
			ReportError("Lookup", ex)
			Throw ex
		End Try

		Dim dnsAns As New DnsMessage2
		dnsAns.ResponseCode = CType(ans.RCode, DnsConstants.DnsResponseCode)
		Select Case ans.AA
			Case TriState.True : dnsAns.IsAuthoritative = True
			Case TriState.False : dnsAns.IsAuthoritative = False
			' UseDefault gives the same result as True: authoritative.
			Case TriState.UseDefault : dnsAns.IsAuthoritative = True
		End Select
		' Sections 1, 2 and 3 take the plug-in's Answer, Authority and Additional lists.
		For section As Integer = 1 To 3
			Dim records As List(Of WelviLix.SimpleDNS.Plugin.DNSRecord)
			Select Case section
				Case 1
					records = ans.Answer
				Case 2
					records = ans.Authority
				Case Else
					records = ans.Additional
			End Select
			For Each dr As WelviLix.SimpleDNS.Plugin.DNSRecord In records
				If String.IsNullOrEmpty(dr.Data) Then
					Dim ex1 As New Exception("Returned invalid data")
					ReportError("Lookup", ex1)
					Throw ex1
				End If
				Dim rdl As New RecordTools.LookupResult2(dr.Data)
				' A negative TTL becomes 0, e.g. -5 -> 0. Any record with empty or unparsable data
				' rejects the whole answer.
				Dim r As DnsRecord = DnsRecord.ParseRecord(dr.Name, dr.RRType, If(dr.TTL < 0, 0, dr.TTL), rdl, DomName.Root)
				If r Is Nothing Then
					Dim ex1 As New Exception("Returned invalid data")
					ReportError("Lookup", ex1)
					Throw ex1
				End If
				dnsAns.AddRecordToSection(section, r, False, True, Nothing)
			Next
		Next
		Return dnsAns
	End Function

	''' <summary>
	''' The single record is named after the query's QName, not a name from the plug-in. Empty or
	''' unparsable data falls through to the exception at the end.
	''' </summary>
	Public Async Function LookupRecordAsync(context As Query) As Task(Of DnsMessage2)
		Dim rr As RecordData

		Try
			rr = Await CType(GetPlugIn(), ILookupRecord).LookupRecord(context)
			If rr Is Nothing Then Return Nothing
		Catch ex As Exception
			ReportError("LookupRecord", ex)
			Throw ex
		End Try

		If Not String.IsNullOrEmpty(rr.Data) Then
			Dim rdl As New RecordTools.LookupResult2(rr.Data)
			Dim r As DnsRecord = DnsRecord.ParseRecord(context.QName, rr.RRType, If(rr.TTL < 0, 0, rr.TTL), rdl, DomName.Root)
			If r IsNot Nothing Then
				Dim ans As New DnsMessage2
				ans.AddRecordToSection(1, r, False, True, Nothing)
				Return ans
			End If
		End If

		Dim ex1 As New Exception("Returned invalid data")
		ReportError("Lookup", ex1)
		Throw ex1
	End Function

	Public Async Function LookupCloneAnswerAsync(ByVal context As Query) As Task(Of ICloneAnswer.Result)
		Dim result As ICloneAnswer.Result
		Try
			result = Await CType(GetPlugIn(), ICloneAnswer).LookupCloneAnswer(context)
			If result Is Nothing Then Return Nothing
		Catch ex As Exception
			ReportError("Lookup", ex)
			Throw ex
		End Try
		If result.PrefixLabels < 0 OrElse result.PrefixLabels >= context.QName.SegmentCount() Then
			Dim ex1 As New Exception("Returned invalid prefixLabels value")
			ReportError("Lookup", ex1)
			Throw ex1
		End If
		Dim prefix As DomName = context.QName.GetSegments(0, result.PrefixLabels)
		' A combined length over 255 could not form a valid domain name.
		If prefix.Length + result.CloneFromZone.Length > 255 Then
			Dim ex1 As New Exception("Length of prefix + cloneZoneName > 255")
			ReportError("Lookup", ex1)
			Throw ex1
		End If
		Dim rqZone As DomName = If(result.PrefixLabels = 0, context.QName, context.QName.GetSegments(result.PrefixLabels, context.QName.SegmentCount - result.PrefixLabels))
		If result.CloneFromZone = rqZone Then Return Nothing        'don't process requests for this zone
		Dim chg As DomName = If(result.PrefixLabels = 0, result.CloneFromZone, context.QName.GetSegments(0, result.PrefixLabels) & result.CloneFromZone)
		' Returns Nothing if this query has already visited the rewritten name.
		If context.WasVisited(chg) Then Return Nothing       ' avoid infinite loop
		Return result
	End Function

	''' <summary>
	''' The log write is posted to the UI context, so ReportError returns at once; the event id is
	''' 257.
	''' </summary>
	Public Sub ReportError(ByVal operation As String, ByVal ex As Exception)
		ServerHost.UiContext.Post(
			Sub(state)
				ServerHost.LogEvent(EventLogEntryType.Error, 257, "Error calling """ & operation & """ for plug-in """ & _pluginConfig.DisplayName & """: " & ex.Message, ServerHost.BuildExceptionReport(ex))
			End Sub, Nothing)
	End Sub

	Friend Sub MarkShuttingDown()
		_shuttingDown = True
	End Sub

	''' <summary>
	''' Reads a DNS UPDATE message. It skips the 12-byte header, the zone name with its 4 type/class
	''' bytes, and the prerequisite records. Then it walks the update section: only A, AAAA or ANY
	''' records, all with one owner name, and at most one class-1 add.
	''' </summary>
	Friend Async Function ProcessUpdateAsync(ByVal sourceIp As SdnsIP, ByVal message As RecordReader, ByVal updateContext As MasterKeyInfo) As Task(Of DnsConstants.DnsResponseCode)
		message.CurPos = 12
		message.TrySkipDomain()
		message.Skip(4)
		message.TrySkipRecs(message.SecCt(1))
		Dim hasDeletes As Boolean = False
		Dim ownerName As DomName = Nothing
		Dim firstOwnerName As DomName = Nothing
		Dim record As DnsRecord = Nothing
		For i As Integer = 1 To message.SecCt(2)
			If Not message.TryReadDomain(ownerName, False) Then Return DnsConstants.DnsResponseCode.FormatError
			' The 10 fixed bytes are type (2), class (2), TTL (4) and RDATA length (2).
			If message.Remaining < 10 Then Return DnsConstants.DnsResponseCode.FormatError
			Dim typ As DNSRecType = CType(message.ReadUInt16, DNSRecType)
			Dim class1 As UShort = message.ReadUInt16
			Dim ttl As Integer = message.ReadInt32
			Dim rdLen As UShort = message.ReadUInt16
			' endRData lets the loop jump past the RDATA whether or not it was read.
			Dim endRData As Integer = message.CurPos + rdLen
			If typ <> DNSRecType.ANY And typ <> DNSRecType.A And typ <> DNSRecType.AAAA Then Return DnsConstants.DnsResponseCode.NotAuth

			If i = 1 Then
				firstOwnerName = ownerName
			ElseIf ownerName <> firstOwnerName Then
				Return DnsConstants.DnsResponseCode.NotAuth
			End If
			If class1 = 1 Then
				' A second add is refused.
				If record IsNot Nothing Then Return DnsConstants.DnsResponseCode.Refused
				record = DnsRecord.Create(ownerName, typ, ttl, message.ReadBytes(rdLen), "")
				If record Is Nothing Then Return DnsConstants.DnsResponseCode.FormatError
			Else
				hasDeletes = True
			End If

			message.CurPos = endRData
		Next
		' With no add, the result is NotAuth if there were deletes and NoError for an empty update
		' section.
		If record Is Nothing Then Return If(hasDeletes, DnsConstants.DnsResponseCode.NotAuth, DnsConstants.DnsResponseCode.NoError)
		Try
			' Any type other than A is handled as an AaaaRecord. The plug-in's True gives NoError,
			' False gives Refused, and an exception gives ServerFailure.
			Dim tsigResult As Boolean = Await CType(GetPlugIn(), ITSIGUpdateHost).TSIGUpdateHost(sourceIp, updateContext.KeyName, MasterKeyInfo.GetAlgorithmName(updateContext.Algorithm), record.Name,
				If(record.RecType <> DNSRecType.A, CType(DirectCast(record, AaaaRecord).Address, SdnsIP), CType(DirectCast(record, ARecord).Address, SdnsIP)), record.Ttl)
			If tsigResult Then Return DnsConstants.DnsResponseCode.NoError
			Return DnsConstants.DnsResponseCode.Refused
		Catch ex As Exception
			ReportError("TSIGUpdateHost", ex)
			Return DnsConstants.DnsResponseCode.ServerFailure
		End Try
	End Function

	''' <summary>
	''' Queued to the UI context, so the plug-in's calling thread does not write the log.
	''' </summary>
	Public Sub LogLine(ByVal msg As String) Implements IHost.LogLine
		ServerHost.UiContext.Enqueue(Sub() DiagnosticLog.Write(LogEventType.Event_Information, "Plug-in """ + _pluginConfig.DisplayName + """: " + msg, False))
	End Sub

	''' <summary>
	''' The new config is stored and registered on the UI context, in that order.
	''' </summary>
	Public Sub SaveConfig(ByVal config As String) Implements IHost.SaveConfig
		ServerHost.UiContext.Enqueue(
			Sub()
				_pluginConfig.Config = config
				ServerHost.Plugins.RegisterConfig()
			End Sub)
	End Sub

	''' <summary>
	''' Logged as event 258 on the UI context.
	''' </summary>
	Public Sub AsyncError(ByVal ex As Exception) Implements IHost.AsyncError
		ServerHost.UiContext.Enqueue(Sub() ServerHost.LogEvent(EventLogEntryType.Error, 258, "Asynchronous operation error in plug-in """ + _pluginConfig.DisplayName + """: " + ex.Message, ServerHost.BuildExceptionReport(ex)))
	End Sub

	''' <summary>
	''' Of the zones with no PrimaryIP whose reverse subnet has the same address family and contains
	''' ip, the one with the largest MaskSize wins. With no such zone, the completion fails.
	''' </summary>
	Friend Async Function UpdatePtrAsync(ip As SdnsIP, completion As TaskCompletionSource(Of Object), zoneName As DomName, ttl As Integer, comment As String) As Task
		Dim lookFor As DomName = Nothing, revZone As ManagedZone = Nothing
		For Each z In ZoneManager.Zones.Values
			If z.ZoneSettings.PrimaryIP Is Nothing Then
				If z.ZoneSettings.GetReverseSn() IsNot Nothing AndAlso
				 z.ZoneSettings.GetReverseSn().FirstIP.IsIPv4 = ip.IsIPv4 AndAlso
				 z.ZoneSettings.GetReverseSn().Contains(ip) Then
					If revZone Is Nothing OrElse
					z.ZoneSettings.GetReverseSn().MaskSize > revZone.ZoneSettings.GetReverseSn().MaskSize Then
						revZone = z
					End If
				End If
			End If
		Next
		If revZone Is Nothing Then
			completion.SetException(New Exception("IP address not in any primary reverse zone here"))
			Exit Function
		End If
		If ip.IsIPv4 Then
			' The octets below the zone's range are written in reverse order under the zone name.
			Dim b As Byte() = ip.GetBytes()
			Dim n As Integer = Math.Max(1, (32 - CInt(revZone.ZoneSettings.GetReverseSn().MaskSize)) \ 8)
			Dim s As String = b(3).ToString
			For k As Integer = 2 To 4 - n Step -1
				s &= "." & b(k).ToString
			Next
			lookFor = DomName.Parse(s, True) & revZone.ZoneName
		Else
			' IPv6 uses all 32 hex nibbles in reverse order, each followed by a dot, under
			' DomName.IP6Arpa.
			Dim l = ArrayUtility.ToHex(ip.GetBytes).ToLower
			Dim str(2 * 32 - 1) As Char, i0 As Integer
			For i As Integer = 0 To 32 - 1
				i0 = i * 2
				str(i0) = l(31 - i)
				str(i0 + 1) = "."c
			Next
			lookFor = DomName.Parse(New String(str), True) & DomName.IP6Arpa
		End If

		Dim mr As TextValue
		' A root zoneName removes the PTR records at lookFor. Any other name adds a PTR pointing
		' to it. A negative TTL takes the zone default, and the note is timestamped with CR/LF
		' stripped from the comment.
		If Not zoneName.IsRoot Then
			Dim rr As New DomainRecord(lookFor, DNSRecType.PTR, If(ttl < 0, revZone.ZoneSettings.DefaultTTL, ttl),
							 zoneName, "Updated by plug-in '" + _pluginConfig.DisplayName + "' at " + Now.ToString +
							 If(String.IsNullOrEmpty(comment), "", ": " + comment.Trim.Replace(vbCr, "").Replace(vbLf, "")))
			mr = Await revZone.AddRecordAsync(rr, "plug-in instance '" + _pluginConfig.DisplayName + "'")
		Else
			mr = Await revZone.RemoveRecordsAsync(Function(r As DnsRecord) As Boolean
													  Return r.RecType = DNSRecType.PTR AndAlso
															 r.Name = lookFor
												  End Function, "plug-in instance '" + _pluginConfig.DisplayName + "'")
		End If
		' A null TextValue means success. Otherwise its Id becomes the exception message.
		If mr.IsNull Then
			completion.SetResult(Nothing)
		Else
			completion.SetException(New Exception(mr.Id))
		End If
	End Function

	''' <summary>
	''' Searches upward from hostName for a zone with no PrimaryIP: for a.b.example it tries
	''' a.b.example, b.example, example, then root. Root is tested before the loop gives up.
	''' </summary>
	Friend Async Function UpdateHostAsync(ByVal hostName As DomName, completion As TaskCompletionSource(Of Object),
							  ByVal ip As SdnsIP, ByVal ttl As Integer, ByVal comment As String) As Task
		Dim z As ManagedZone = Nothing
		Dim zoneName As DomName = hostName
		While True
			If ZoneManager.Zones.TryGetValue(zoneName, z) AndAlso
			   z.ZoneSettings.PrimaryIP Is Nothing Then Exit While
			If zoneName.IsRoot Then
				completion.SetException(New Exception("Host name not in any primary zone here"))
				Exit Function
			End If
			zoneName = zoneName.Parent
		End While
		' A Nothing ip removes every A and AAAA record at hostName. Otherwise one A or AAAA record
		' is added, chosen by the IP version.
		If ip IsNot Nothing Then
			Dim rr As DnsRecord
			Dim updateTTL = If(ttl < 0, z.ZoneSettings.DefaultTTL, ttl)
			Dim info = "Updated by plug-in '" + _pluginConfig.DisplayName + "' at " + Now.ToString +
					   If(String.IsNullOrEmpty(comment), "", ": " + comment.Trim.Replace(vbCr, "").Replace(vbLf, ""))
			If ip.IsIPv4 Then
				rr = New ARecord(hostName, updateTTL, ip.GetBytes, info)
			Else
				rr = New AaaaRecord(hostName, updateTTL, ip.GetBytes, info)
			End If
			Dim mr As TextValue = Await z.AddRecordAsync(rr, "plug-in instance '" + _pluginConfig.DisplayName + "'")
			If mr.IsNull Then
				completion.SetResult(Nothing)
			Else
				completion.SetException(New Exception(mr.Id))
			End If
		Else
			Dim removeType As Func(Of DnsRecord, Boolean) =
				Function(r As DnsRecord) (r.RecType = DNSRecType.A OrElse r.RecType = DNSRecType.AAAA) AndAlso r.Name = hostName
			Dim mr As TextValue = Await z.RemoveRecordsAsync(removeType, "plug-in instance '" + _pluginConfig.DisplayName + "'")
			If mr.IsNull Then
				completion.SetResult(Nothing)
			Else
				completion.SetException(New Exception(mr.Id))
			End If
		End If
	End Function

	''' <summary>
	''' The copy constructor copies both fields. Nothing leaves state 0, for which GetResult returns
	''' Nothing.
	''' </summary>
	Friend NotInheritable Class SourceIpFinder
		Public _state As Integer
		Public _data As Object

		Public Sub New(other As SourceIpFinder)
			If other IsNot Nothing Then
				_state = other._state
				_data = other._data
			End If
		End Sub

		''' <summary>
		''' State 1 passes _data as a byte array to LicenseManager.ComputeRemoteBytes. State 2
		''' expects _data as {SdnsIP, Byte prefix length} and looks only at port-53 endpoints. It
		''' tries an exact or same-family wildcard match first, then an endpoint inside the range,
		''' then the first IPv4 endpoint. If none match, it returns Nothing.
		''' </summary>
		Friend Function GetResult() As Object
			Select Case _state
				Case 1
					Return LicenseManager.ComputeRemoteBytes(DirectCast(_data, Byte()))
				Case 2
					Dim args As Object() = DirectCast(_data, Object())
					Dim ip As SdnsIP = DirectCast(args(0), SdnsIP)
					Dim range As New IpRange(ip, DirectCast(args(1), Byte))
					If ServerHost.ListenEndpoints IsNot Nothing AndAlso ServerHost.ListenEndpoints.Count > 0 Then
						For Each ep As ServerHost.ListenEndpoint In ServerHost.ListenEndpoints
							If ep.Port = 53 Then
								If ep.Address = ip Then Return ep.Address
								If ep.Address = SdnsIPv4.Any AndAlso ip.IsIPv4 Then Return ip
								If ep.Address = SdnsIPv6.Any AndAlso ip.IsIPv6 Then Return ip
							End If
						Next
						For Each ep As ServerHost.ListenEndpoint In ServerHost.ListenEndpoints
							If ep.Port = 53 AndAlso range.Contains(ep.Address) Then Return ep.Address
						Next
						For Each ep As ServerHost.ListenEndpoint In ServerHost.ListenEndpoints
							If ep.Port = 53 AndAlso ep.Address.IsIPv4 Then Return ep.Address
						Next
					End If
					Return Nothing
				Case Else
					Return Nothing
			End Select
		End Function
	End Class

	''' <summary>
	''' Reads everything through the wrapped query except QType. So each plug-in call made for an
	''' ANY query sees the specific type being looked up, such as A or TXT.
	''' </summary>
	Public Structure PlugInRequestContext
		Implements IRequestContext

		Private _query As Query
		Private _qType As DNSRecType

		Public Sub New(query As Query, qType As DNSRecType)
			_query = query
			_qType = qType
		End Sub

		Public ReadOnly Property FromIP As SdnsIP Implements IRequestContext.FromIP
			Get
				Return _query.FromIP
			End Get
		End Property

		Public ReadOnly Property RD As Boolean Implements IRequestContext.RD
			Get
				Return _query.RD
			End Get
		End Property

		Public ReadOnly Property QName As DomName Implements IRequestContext.QName
			Get
				Return _query.QName
			End Get
		End Property

		Public ReadOnly Property QType As DNSRecType Implements IRequestContext.QType
			Get
				Return _qType
			End Get
		End Property

		Public ReadOnly Property QNameIP As SdnsIP Implements IRequestContext.QNameIP
			Get
				Return _query.QNameIP
			End Get
		End Property

		Public ReadOnly Property RA As Boolean Implements IRequestContext.RA
			Get
				Return _query.RA
			End Get
		End Property

		Public ReadOnly Property AA As Boolean Implements IRequestContext.AA
			Get
				Return _query.AA
			End Get
		End Property
	End Structure

End Class
