' Loads the configured plug-in instances, keeps them in load order and sends DNS requests,
' recursion checks, DNSBL whitelist checks, TSIG key lookups and view UI messages to them.
' LoadPlugins builds a new collection and restores saved state from the pluginstate table.
' StopPlugins writes that state back through SavePluginStates. ProcessRequestAsync walks the
' collection by index in one of two passes, split at ServerHost.Plugins.LocalZoneCount, so list
' order must match configuration order. Plug-in exceptions are reported on the host and then
' either turned into a server-failure reply, rethrown or swallowed, depending on the caller.
Imports WelviLix.SimpleDNS
Imports WelviLix.SimpleDNS.Plugin
Imports System.Threading

Friend NotInheritable Class PluginManager

	''' <summary>
	''' Replaced as a whole by every LoadPlugins call, so code holding the old reference keeps
	''' seeing the previous set.
	''' </summary>
	Friend Shared Plugins As PluginCollection
	''' <summary>
	''' Shared instance that ProcessRequestAsync returns whenever a plug-in asks for the request to
	''' be ignored, so that outcome is always this one object.
	''' </summary>
	Friend Shared IgnoredResult As New DnsMessage2

	Friend NotInheritable Class PluginCollection
		Implements IEnumerable(Of PlugInHost)
		''' <summary>
		''' Order equals the order of ServerHost.Plugins.Instances with failed loads left out; the
		''' index-based passes in ProcessRequestAsync depend on this.
		''' </summary>
		Private _list As New List(Of PlugInHost)
		''' <summary>Instances of the initial pass (the first LocalZoneCount) that failed to load and are not in the list.</summary>
		Friend UnloadedInitialCount As Integer
		Public Sub AddPlugin(iplugin As PlugInHost)
			_list.Add(iplugin)
		End Sub
		Public Function GetPluginCount() As Integer
			Return _list.Count
		End Function
		Public Function GetPluginAt(index As Integer) As PlugInHost
			Return _list(index)
		End Function
		Public Function FindPluginById(id As Guid) As PlugInHost
			For Each p In _list
				If p._pluginConfig.Id = id Then Return p
			Next
			Return Nothing
		End Function
		Public Sub RemovePlugin(id As Guid)
			_list.RemoveAll(Function(p As PlugInHost) p._pluginConfig.Id = id)
		End Sub

		Public Function GetEnumerator() As IEnumerator(Of PlugInHost) Implements IEnumerable(Of PlugInHost).GetEnumerator
			Return _list.GetEnumerator
		End Function
		Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
			Return _list.GetEnumerator
		End Function
	End Class

	Friend Shared Sub LoadPlugins()
		Dim currentPlugin As PlugInHost

		' A fresh collection is built before state is restored, so restored state only reaches
		' plug-ins that loaded in this call.
		Plugins = New PluginCollection()
		For Each pc In ServerHost.Plugins.Instances
			currentPlugin = New PlugInHost() With {._pluginConfig = pc}
			If currentPlugin.LoadPlugIn() Then
				Plugins.AddPlugin(currentPlugin)
			ElseIf ServerHost.Plugins.Instances.IndexOf(pc) < ServerHost.Plugins.LocalZoneCount Then
				Plugins.UnloadedInitialCount += 1
			End If
		Next

		' Rows whose id matches no loaded plug-in are skipped, so state for removed or failed
		' instances stays in the table until the next SavePluginStates.
		Database.Read("SELECT id,state FROM pluginstate", New Object() {}, Sub(r)
								currentPlugin = Plugins.FindPluginById(New Guid(CStr(r("id"))))
								If currentPlugin IsNot Nothing Then
									currentPlugin.RestoreState(CStr(r("state")))
								End If
							End Sub)

	End Sub
	Friend Shared Sub StartPlugins()
		For Each p In Plugins
			p.StartPlugInService()
		Next
	End Sub
	Friend Shared Sub StopPlugins()
		For Each p In Plugins
			p.StopPlugInService()
		Next
		' State is saved after the services stop, so it reflects each plug-in's final state.
		SavePluginStates()
	End Sub
	Friend Shared Sub RestartPlugins()
		If ServerHost.IsServing Then StopPlugins()
		LoadPlugins()
		If ServerHost.IsServing Then StartPlugins()
	End Sub

	Friend Shared Sub SavePluginStates()
		' The table is cleared first, so a plug-in without IState, or one returning an empty
		' string or throwing from SaveState, ends up with no stored row.
		Database.Modify("DELETE FROM pluginstate")
		For Each p In Plugins
			If TypeOf p.GetPlugIn() Is WelviLix.SimpleDNS.Plugin.IState Then
				Dim state = ""
				Try
					state = CType(p.GetPlugIn(), WelviLix.SimpleDNS.Plugin.IState).SaveState()
				Catch ex As Exception
					p.ReportError("SaveState", ex)
				End Try
				If Not String.IsNullOrEmpty(state) Then Database.Modify("INSERT INTO pluginstate (id,state) VALUES(@p1,@p2)", p._pluginConfig.Id.ToString, state)
			End If
		Next
	End Sub

	Friend Shared Async Function IsRecursionAllowedAsync(sourceAddress As SdnsIP) As Task(Of Boolean)
		Dim pluginIndex As Integer = 0
		' The first flagged plug-in that lists the address allows recursion. Any exception denies
		' it at once without asking the remaining plug-ins.
		While pluginIndex < Plugins.GetPluginCount()
			Dim currentPlugin = Plugins.GetPluginAt(pluginIndex)
			If currentPlugin._pluginConfig.IPListAllowRecursion Then
				Try
					If Await CType(currentPlugin.GetPlugIn(), IListsIPAddress).ListsIPAddress(sourceAddress) Then Return True
				Catch ex As Exception
					currentPlugin.ReportError("AllowRecursion", ex)
					Return False
				End Try
			End If
			pluginIndex += 1
		End While
		Return False
	End Function

	Friend Shared Async Function CheckDnsblWhitelistAsync(sourceAddress As SdnsIP, requestName As DomName) As Task(Of DnsMessage2)
		Dim pluginIndex As Integer = 0
		While pluginIndex < Plugins.GetPluginCount()
			Dim currentPlugin = Plugins.GetPluginAt(pluginIndex)
			If currentPlugin._pluginConfig.DNSBLWhiteList Then

				Try
					' The jump leaves pluginIndex on the matching plug-in, so the reply below can
					' name it.
					If Await CType(currentPlugin.GetPlugIn(), IListsIPAddress).ListsIPAddress(sourceAddress) Then GoTo whitelisted
				Catch ex As Exception
					currentPlugin.ReportError("DNSBLWhiteList", ex)
					' Rethrown rather than swallowed; ProcessRequestAsync turns it into a
					' server-failure reply.
					Throw ex
				End Try

			End If
			pluginIndex += 1
		End While
		' Nothing means no plug-in whitelists the address, and normal processing goes on.
		Return Nothing
whitelisted:
		' The whitelisted reply is an authoritative name error with a zero-valued SOA in section 2
		' and a TXT record in section 3 naming the plug-in.
		Dim pkt As New DnsMessage2 With {
			.IsAuthoritative = True,
			.ResponseCode = DnsConstants.DnsResponseCode.NameError
		}
		pkt.AddRecordToSection(2, New SoaRecord(requestName, 0, DomName.Root, DomName.Root, New SerialNumber(0), 0, 0, 0, 0, ""), False, True, Nothing)
		pkt.AddRecordToSection(3, New ResponseRecord(requestName, DNSRecType.TXT, 0, sourceAddress.ToString & " is whitelisted from all DNSBLs by plug-in '" & Plugins.GetPluginAt(pluginIndex)._pluginConfig.DisplayName & "'", ""), False, True, Nothing)
		Return pkt
	End Function

	Friend Shared Sub ForwardViewUIMessage(sid As Integer, plugid As Guid, data As Byte())
		' Messages for an unknown plug-in id are dropped, and plug-in exceptions are reported but
		' never passed to the caller.
		Dim pv = Plugins.FindPluginById(plugid)
		If pv IsNot Nothing Then
			Try
				CType(pv.GetPlugIn(), IViewUI).MsgFromViewUI(sid, data)
			Catch ex As Exception
				pv.ReportError("MsgFromViewUI", ex)
			End Try
		End If
	End Sub

	''' <summary>
	''' Pairs the built key with the plug-in that supplied its secret.
	''' </summary>
	Friend NotInheritable Class TsigKeyResult
		Public TsigKey As MasterKeyInfo
		Public KeyPlugin As PlugInHost
	End Class
	Friend Shared Async Function GetTsigKeySecretAsync(keyName As DomName, keyType As MasterKeyInfo.TsigStatus) As Task(Of TsigKeyResult)
		Dim keyAlgorithmName = MasterKeyInfo.GetAlgorithmName(keyType)
		' The first plug-in returning a non-null secret wins; a Nothing secret moves on to the
		' next plug-in. Exceptions and secrets shorter than 16 bytes are reported and thrown, so
		' later plug-ins are not tried.
		For Each currentPlugin In Plugins
			If TypeOf currentPlugin.GetPlugIn() Is ITSIGUpdateHost Then
				Dim secret As Byte()
				Try
					secret = Await CType(currentPlugin.GetPlugIn(), ITSIGUpdateHost).GetTSIGKeySecret(keyName, keyAlgorithmName)
				Catch ex As Exception
					currentPlugin.ReportError("GetTSIGKeySecret", ex)
					Throw ex
				End Try
				If secret IsNot Nothing Then
					If secret.Length < 16 Then
						Dim ex2 As New Exception("Returned TSIG secret too short (minimum 16)")
						currentPlugin.ReportError("GetTSIGKeySecret", ex2)
						Throw ex2
					End If
					Return New TsigKeyResult() With {.TsigKey = New MasterKeyInfo() With {.KeyName = keyName, .Algorithm = keyType, .Secret = secret}, .KeyPlugin = currentPlugin}
				End If
			End If
		Next
		' No plug-in knows the key.
		Return Nothing
	End Function

	Public Shared Async Function ProcessRequestAsync(request As Query, isInitialPass As Boolean, cancellationToken As CancellationToken) As Task(Of DnsMessage2)
		' Only A queries in the initial pass that carry a DNSBL address are checked, against the
		' parent of the query name. A failed check gives a server failure.
		If isInitialPass AndAlso request.QType = DNSRecType.A AndAlso request.qDNSBLIP IsNot Nothing Then
			Dim wl As DnsMessage2
			Try
				wl = Await CheckDnsblWhitelistAsync(request.qDNSBLIP, request.QName.Parent)
			Catch
				GoTo err
			End Try
			If wl IsNot Nothing Then
				Return wl
			End If
		End If

		Dim logPrefix As String
		Dim cloneResult As ICloneAnswer.Result
		Dim requestName As DomName

		' The initial pass covers the loaded plug-ins of the first LocalZoneCount instances, and the
		' later pass covers the rest, so each plug-in is asked in only one of the two passes.
		Dim pluginIndex As Integer = If(isInitialPass, 0, ServerHost.Plugins.LocalZoneCount - Plugins.UnloadedInitialCount)
		' The upper bound is recomputed on every iteration, and a skip that moves pluginIndex past
		' it simply ends the pass.
		While pluginIndex < If(isInitialPass, ServerHost.Plugins.LocalZoneCount - Plugins.UnloadedInitialCount, Plugins.GetPluginCount())
			Dim currentPlugin = Plugins.GetPluginAt(pluginIndex)
			' AskDNS False always skips the plug-in; UseDefault asks its AskDNSWhen condition; any
			' other value asks the plug-in directly.
			If currentPlugin._pluginConfig.AskDNS = TriState.False Then GoTo nextPlugin
			If currentPlugin._pluginConfig.AskDNS = TriState.UseDefault Then
				Try
					If Not Await currentPlugin._pluginConfig.AskDNSWhen.EvaluateAsync(request) Then GoTo nextPlugin
				Catch
					GoTo err
				End Try
			End If
			' A matching plug-in that is not ready fails the whole request instead of being
			' skipped.
			If currentPlugin._state <> PlugInHost.PlugInState.Ready Then
				DiagnosticLog.Write(0, "*** Plug-in """ & currentPlugin._pluginConfig.DisplayName & """ not ready", False)
				GoTo err
			End If

			' logPrefix is only built when logging is on, and is only read inside the same check.
			If DiagnosticLog.Enabled Then logPrefix = "Plug-in """ & Plugins.GetPluginAt(pluginIndex)._pluginConfig.DisplayName & """ matched "

			Select Case currentPlugin._pluginConfig.Info.Kind
				Case DomainName.LookupSkip
					Dim x As Integer
					Try
						x = Await CType(currentPlugin.GetPlugIn(), ISkip).LookupSkip(request)
					Catch ex As Exception
						currentPlugin.ReportError("LookupSkip", ex)
						GoTo err
					End Try
					If x <> 0 Then
						' Out-of-range values are clamped to 65535, which the log reports as
						' skipping the remaining instances.
						If x < 0 Or x > 65535 Then x = 65535
						If DiagnosticLog.Enabled Then
							DiagnosticLog.Write(0, logPrefix & ModuleDNSRecTypes.Name(request.QType) & "-record for " & request.QName.ToString(ServerHost.Settings.LogIdnNative) _
								  & " - Skipped " & If(x = 65535, "remaining", x.ToString) & " plug-in instance" & If(x <> 1, "s", ""), False)
						End If
						' Combined with the increment at nextPlugin, x plug-ins are passed over.
						' Example: x = 2 at index 4 asks index 7 next.
						pluginIndex += x
					End If

				Case DomainName.IgnoreRequest
					' Only requests with no parent request are offered to IgnoreRequest; the
					' others fall through to the next plug-in.
					If request.qParentReq Is Nothing Then
						Dim b As Boolean
						Try
							b = Await CType(currentPlugin.GetPlugIn(), IIgnoreRequest).IgnoreRequest(request)
						Catch ex As Exception
							currentPlugin.ReportError("IgnoreRequest", ex)
							GoTo err
						End Try
						If b Then
							If DiagnosticLog.Enabled Then
								DiagnosticLog.Write(0, logPrefix & "request from " & request.FromIP.ToString & " for " & ModuleDNSRecTypes.Name(request.QType) & "-record for " & request.QName.ToString(ServerHost.Settings.LogIdnNative) _
									  & " - Request ignored", False)
							End If
							Return IgnoredResult
						End If
					End If

				Case DomainName.CloneAnswer
					Try
						cloneResult = Await currentPlugin.LookupCloneAnswerAsync(request)
					Catch
						GoTo err
					End Try

					If cloneResult IsNot Nothing Then
						requestName = If(cloneResult.PrefixLabels = 0, request.QName, request.QName.GetSegments(cloneResult.PrefixLabels, request.QName.SegmentCount - cloneResult.PrefixLabels))
						Dim zcloneFrom As DomName = If(cloneResult.PrefixLabels = 0, cloneResult.CloneFromZone, request.QName.GetSegments(0, cloneResult.PrefixLabels) & cloneResult.CloneFromZone)
						If DiagnosticLog.Enabled Then
							DiagnosticLog.Write(0, logPrefix & "request for " & request.QName.ToString(ServerHost.Settings.LogIdnNative) & " - cloning from: " & zcloneFrom.ToString(ServerHost.Settings.LogIdnNative), True)
						End If

						Dim pk = Await Query.GetBestFromCache(Query.ResolutionKind.Internal, ServerHost.LocalhostIP, zcloneFrom, request.QType, True, True, False, False, Nothing, cancellationToken)
						' Nothing in the cache for the clone source gives a server failure rather
						' than trying later plug-ins.
						If pk Is Nothing Then GoTo err
						Return RebaseRecords(pk, cloneResult.CloneFromZone, requestName, cloneResult.ForceAA)
					End If

				Case DomainName.LookupHost, DomainName.LookupAnswer, DomainName.LookupRecord
					Dim pk As DnsMessage2
					Try
						If currentPlugin._pluginConfig.Info.Kind = DomainName.LookupAnswer Then
							pk = Await currentPlugin.LookupAnswerAsync(request)

						ElseIf currentPlugin._pluginConfig.Info.Kind = DomainName.LookupRecord Then
							pk = Await currentPlugin.LookupRecordAsync(request)

						Else
							pk = Await currentPlugin.LookupHostAsync(request)

						End If
					Catch
						GoTo err
					End Try
					' A Nothing answer lets the next plug-in try.
					If pk IsNot Nothing Then
						If DiagnosticLog.Enabled Then
							DiagnosticLog.Write(0, logPrefix & ModuleDNSRecTypes.Name(request.QType) & "-record for " & request.QName.ToString(ServerHost.Settings.LogIdnNative), True)
							If pk.ResponseCode = DnsConstants.DnsResponseCode.NotifReply Then
								If CByte(pk.ResponseCode) > 0 Then DiagnosticLog.Write(0, "-> Ignore request", False)

							Else
								If CByte(pk.ResponseCode) > 0 Then
									DiagnosticLog.Write(0, "-> Header: " & DnsConstants.ResponseCodeName(pk.ResponseCode), True)
								End If
								If ServerHost.Settings.LogRecords Then
									For s2 = 1 To 3
										For Each rs As RecordSet In pk._sections(s2)
											For Each t As DnsRecord In rs
												DiagnosticLog.Write(1, "-> " & DnsMessage2.SectionNames(s2) & ": " & t.ToString(ServerHost.Settings.LogIdnNative), True)
											Next
										Next
									Next
								End If
								DiagnosticLog.EndEntry()
							End If
						End If
						' NotifReply serves as the plug-in's signal to ignore the request, so it
						' is mapped to IgnoredResult instead of being sent.
						If pk.ResponseCode = DnsConstants.DnsResponseCode.NotifReply Then Return IgnoredResult
						Return pk
					End If

			End Select
nextPlugin:
			pluginIndex += 1
		End While
		' Nothing tells the caller that no plug-in in this pass answered.
		Return Nothing
err:
		' Every failure path in the loop ends here with a bare server-failure reply.
		Return New DnsMessage2() With {.ResponseCode = DnsConstants.DnsResponseCode.ServerFailure}
	End Function

	Friend Shared Function RebaseRecords(msg As DnsMessage2, fromSuffix As DomName, toSuffix As DomName, forceAA As Boolean) As DnsMessage2
		' Rewrites a name's fromSuffix into toSuffix. Example: fromSuffix b.example, toSuffix
		' a.example maps mail.b.example to mail.a.example and b.example to a.example. Names
		' outside the suffix stay unchanged.
		Dim rebase = Function(name As DomName) As DomName
						 If Not name.EndsWith(fromSuffix) Then
							 Return name
						 ElseIf name.Length = fromSuffix.Length Then
							 Return toSuffix
						 Else
							 Return name.GetSegments(0, name.SegmentCount - fromSuffix.SegmentCount) & toSuffix
						 End If
					 End Function
		Dim result As New DnsMessage2()
		' The result is authoritative when forced or when the source reply was.
		result.IsAuthoritative = forceAA OrElse msg.IsAuthoritative
		result.ResponseCode = msg.ResponseCode
		result.IsRecursive = msg.IsRecursive
		' Only sections 1 to 3 are copied; section 0 of the new message is left as created.
		For section = 1 To 3
			For Each rs As RecordSet In msg._sections(section)
				For Each rec As DnsRecord In rs
					Dim newRec As DnsRecord
					If TypeOf rec Is DomainRecord Then
						With CType(rec, DomainRecord)
							newRec = New DomainRecord(rebase(.Name), .RecType, .TTL, rebase(.Target), .Comment)
						End With
					ElseIf TypeOf rec Is NameRecord Then
						With CType(rec, NameRecord)
							newRec = New NameRecord(rebase(.Name), .RecType, .TTL, .Preference, rebase(.HostName), .Comment)
						End With
					ElseIf TypeOf rec Is SoaRecord Then
						With CType(rec, SoaRecord)
							newRec = New SoaRecord(rebase(.Name), .TTL, rebase(.PrimaryServer), rebase(.ResponsiblePerson), .Serial, .Refresh, .Retry, .Expire, .MinimumTTL, .Comment)
						End With
					ElseIf TypeOf rec Is MailboxRecord Then
						With CType(rec, MailboxRecord)
							' Only the owner name is rebased here, and the mailbox and target
							' names are kept as they are.
							newRec = New MailboxRecord(rebase(.Name), .RecType, .TTL, .MailboxName, .TargetName, .Comment)
						End With
					ElseIf TypeOf rec Is SrvRecord Then
						With CType(rec, SrvRecord)
							newRec = New SrvRecord(rebase(.Name), .TTL, .Priority, .Weight, .Port, rebase(.Target), .Comment)
						End With
					Else
						' For any other record type only the owner name is rebased, through
						' CloneWith.
						newRec = rec.CloneWith(rebase(rec.Name))
					End If
					result._sections(section).AddRecord(newRec)
				Next
			Next
		Next
		Return result
	End Function

End Class
