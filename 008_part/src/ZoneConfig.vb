' Holds one zone's settings and moves them between JSON and the comment directives of a zone
' master file. SerializeState serves both JSON reading and JSON writing through the mapper's
' DeSerialize flag. WriteFile and ParseFile write and read ";$" directive lines and plain ";"
' comment lines. A zone is secondary exactly when PrimaryIP is set, and the TTL, update, notify,
' reverse-range and DNSSEC settings go through JSON only for primaries. The reverse range is taken
' from the zone name when that name is a reverse zone and then cannot be replaced; otherwise
' configuration may supply it.
Imports WelviLix.SimpleDNS
Imports System.IO

Friend NotInheritable Class ZoneConfig
    Inherits JsonSerializableBase

    Friend Group As Integer = 0
    Friend Suspended As Boolean = False
    Friend AllowZT As New AccessList
    Friend AllowZTKeys As Dictionary(Of DomName, MasterKeyInfo) = Nothing
    Friend Comments As String = ""
    Friend Account As String = ""
    Friend PrimaryIP As SdnsIP = Nothing
    Friend ZTKey As MasterKeyInfo = Nothing
    Friend NotifyNS As Boolean = True
    Friend AlsoNotify As New List(Of SdnsIP)
    Friend DefaultTTL As Integer = 3600
    Friend AllowUpdate As New AccessList
    ''' <summary>
    ''' Reverse address range of the zone; the constructor sets it from the name, and afterwards
    ''' only SetReverseSn can replace it.
    ''' </summary>
    Private ReversePart As IpRange = Nothing

    ''' <summary>
    ''' True when the zone name itself yielded a reverse range, which locks ReversePart against
    ''' later changes.
    ''' </summary>
    Private ReadOnly IsReverseByName As Boolean

    Friend AutoSign As Boolean
    Friend AutoSignRepeatDays As Integer = 15
    Friend AutoSignValidDays As Integer = 45
    Friend GenZSK As Boolean
    Friend GenZSKDays As Integer = 30
    Friend GenZSKAlgo As DnssecUtil.DnssecAlgorithm = DnssecUtil.DnssecAlgorithm.RSASHA256
    Friend GenZSKKeySize As Integer = 1024
    Friend GenZSKRemoveDays As Integer = 15
    Friend NSEC3 As Boolean
    Friend NSEC3SaltLength As Integer = 8
    Friend NSEC3Iterations As Integer = 0
    Friend DNSSECKeyFile As String = Nothing
    Friend DefaultKSKDays As Integer = 180
    Friend DefaultZSKDays As Integer = 45

    Friend Sub New(ByVal name As DomName)
        ReversePart = DnsConstants.ReverseZoneRange(name)
        IsReverseByName = (ReversePart IsNot Nothing)
    End Sub


#Region " zts manager "

    Friend Function GetReverseSn() As IpRange
        Return ReversePart
    End Function

    Friend Sub SetReverseSn(ByVal ipn As IpRange)
        ' Calls are ignored for zones whose range comes from their name, so a name-derived range
        ' always wins.
        If Not IsReverseByName Then
            ReversePart = ipn
        End If
    End Sub

    Public Function IsPrimary() As Boolean
        ' No primary address means this server holds the master copy; IsSecondary is always the
        ' negation of this.
        Return PrimaryIP Is Nothing
    End Function

    Public Function IsSecondary() As Boolean
        Return PrimaryIP IsNot Nothing
    End Function

    Public Function HasReverseSn() As Boolean
        Return GetReverseSn() IsNot Nothing
    End Function


#End Region


    Friend Shared Function FromJson(ByVal name As DomName, ByVal jsonObj As Json.[Object]) As ZoneConfig
        Dim zone As New ZoneConfig(name)
        ' The zone is built first so that the name-derived reverse range is in place before any
        ' key is mapped.
        zone.SerializeState(New JsonMapX.Mapper With {.DeSerialize = True, .obj = jsonObj})
        Return zone
    End Function
    Friend Shared Function FromText(ByVal name As DomName, ByVal text As String) As ZoneConfig
        Return FromJson(name, DirectCast(Json.Parse(text, 0), Json.[Object]))
    End Function
    Public Overrides Sub SerializeState(ByVal f As JsonMapX.Mapper)
        Dim isSec = IsSecondary()
        ' The mapper receives the current secondary flag, converters between that flag and
        ' "Secondary"/"Primary", a predicate that returns False for every value, and a check for a
        ' PrimaryIP member in the JSON object; isSec is then tested to choose which keys are
        ' mapped.
        f.MapString("Type", isSec, CType(Function(is_sec As Boolean)
                                       Return If(is_sec, "Secondary", "Primary")
                                   End Function, Func(Of Boolean, String)),
            CType(Function(s As String)
                      ' Type is matched without regard to case, and any value other than secondary
                      ' or primary throws.
                      s = s.ToLower
                      If s = "secondary" Then
                          Return True
                      ElseIf s = "primary" Then
                          Return False
                      Else
                          Throw New Exception("Invalid Type value")
                      End If
                  End Function, Func(Of String, Boolean)),
            CType(Function(b As Boolean) False, Func(Of Boolean, Boolean)),
            CType(Function() f.obj.Members.ContainsKey("PrimaryIP"), Func(Of Boolean)))
        If isSec Then
            f.Map("PrimaryIP", PrimaryIP)
            f.MapDefNull("ZTKey", ZTKey)
        Else
            ' 3600 matches both the field initializer and the reset in ParseFile.
            f.MapDef("DefaultTTL", DefaultTTL, 3600)
            f.Map("AllowUpdate", AllowUpdate,
                  CType(Function(ai As AccessList) ai.None, Func(Of AccessList, Boolean)),
                  CType(Function() (New AccessList), Func(Of AccessList)))
            f.MapDef("NotifyNS", NotifyNS, True)
            f.MapStringArray("AlsoNotify", AlsoNotify,
                  CType(Function(l As List(Of SdnsIP)) l, Func(Of List(Of SdnsIP), IEnumerable)),
                  CType(Function(jarr As IEnumerable(Of String)) New List(Of SdnsIP)(jarr.Select(New Func(Of String, SdnsIP)(AddressOf SdnsIP.Parse))), Func(Of IEnumerable(Of String), List(Of SdnsIP))),
                  CType(Function(l As List(Of SdnsIP)) l.Count = 0, Func(Of List(Of SdnsIP), Boolean)),
                  CType(Function() (New List(Of SdnsIP)), Func(Of List(Of SdnsIP))))
            Dim reverseSn As IpRange = GetReverseSn()
            f.MapStringDefNull("ReverseSN", reverseSn,
                  CType(Function(v As IpRange) v.ToString(), Func(Of IpRange, String)),
                  CType(Function(s As String) IpRange.Parse(s), Func(Of String, IpRange)))
            ' The range is stored back after mapping, so a ReverseSN read from JSON takes effect
            ' only when the zone name did not fix the range.
            SetReverseSn(reverseSn)
            f.MapDef("AutoSign", AutoSign, False)
            ' The signing sub-settings are mapped only when AutoSign is on after being mapped
            ' itself, so on reading they keep their initializers otherwise; GenZSK nests its own
            ' settings the same way.
            If AutoSign Then
                f.Map("AutoSignRepeatDays", AutoSignRepeatDays)
                f.Map("AutoSignValidDays", AutoSignValidDays)
                f.MapDef("GenZSK", GenZSK, False)
                If GenZSK Then
                    f.Map("GenZSKDays", GenZSKDays)
                    f.MapString(Of DnssecUtil.DnssecAlgorithm)("GenZSKAlgo", GenZSKAlgo,
                          New Func(Of DnssecUtil.DnssecAlgorithm, String)(AddressOf AlgorithmHelper.GetName),
                          New Func(Of String, DnssecUtil.DnssecAlgorithm)(AddressOf DnssecUtil.ParseAlgorithm))
                    f.Map("GenZSKKeySize", GenZSKKeySize)
                    f.Map("GenZSKRemoveDays", GenZSKRemoveDays)
                End If
            End If
            f.MapDef("NSEC3", NSEC3, False)
            If NSEC3 Then
                f.Map("NSEC3SaltLength", NSEC3SaltLength)
                f.Map("NSEC3Iterations", NSEC3Iterations)
            End If
            ' Nothing and the empty string both count as no key file, and the factory yields
            ' Nothing.
            f.Map("DNSSECKeyFile", DNSSECKeyFile,
                  CType(Function(s As String) String.IsNullOrEmpty(s), Func(Of String, Boolean)),
                  CType(Function() Nothing, Func(Of String)))
            f.MapDef("DefaultKSKDays", DefaultKSKDays, 180)
            f.MapDef("DefaultZSKDays", DefaultZSKDays, 45)
        End If
        f.MapDef("Group", Group, 0)
        f.MapDef("Suspended", Suspended, False)
        f.Map("AllowZT", AllowZT,
              CType(Function(ai As AccessList) ai.None, Func(Of AccessList, Boolean)),
              CType(Function() (New AccessList), Func(Of AccessList)))
        ' Entries are keyed by each MasterKeyInfo's KeyName; a dictionary that is Nothing or empty
        ' counts as unset, and Nothing is the fresh value.
        f.Map("AllowZTKeys", AllowZTKeys,
              CType(Function(v As MasterKeyInfo) v.KeyName, Func(Of MasterKeyInfo, DomName)),
              CType(Function(d As Dictionary(Of DomName, MasterKeyInfo)) d Is Nothing OrElse d.Count = 0, Func(Of Dictionary(Of DomName, MasterKeyInfo), Boolean)),
              CType(Function() Nothing, Func(Of Dictionary(Of DomName, MasterKeyInfo))))
        f.MapDef("Comments", Comments, "")
        f.MapDef("Account", Account, "")
    End Sub

    Public Sub WriteFile(ByVal tw As TextWriter)
        Dim s = Comments

        ' Comments is split at CRLF and each piece is written as a "; " line, which ParseFile
        ' joins back together with CRLF.
        While s.Length > 0
            Dim i = s.IndexOf(vbCrLf)
            If i < 0 Then i = s.Length
            ' Pieces of zero or one character are not written: "ab" CRLF "c" CRLF "xyz" produces
            ' only "; ab" and "; xyz".
            If i > 1 Then
                tw.WriteLine("; " & s.Substring(0, i))
            End If
            If i < s.Length Then
                s = s.Substring(i + 2)
            Else
                s = ""
            End If
        End While
        If Not AllowZT.None Then
            tw.WriteLine(";$AllowZT " & AllowZT.ToString)
        End If
        If AllowZTKeys IsNot Nothing Then
            For Each ztk As MasterKeyInfo In AllowZTKeys.Values
                tw.WriteLine(";$AllowZTKey " & ztk.ToFileText())
            Next
        End If
        If Not AllowUpdate.None Then
            tw.WriteLine(";$AllowUpdate " & AllowUpdate.ToString)
        End If
        If Not NotifyNS Then
            tw.WriteLine(";$NoNotify")
        End If
        ' The addresses are gathered into an AccessList to reuse its text form; ParseFile reads
        ' them back as the first IP of each listed range.
        If AlsoNotify.Count > 0 Then
            Dim v As New AccessList
            AlsoNotify.ForEach(Sub(an As SdnsIP) v.Add(an))
            tw.WriteLine(";$AlsoNotify " & v.ToString)
        End If
        If Not String.IsNullOrEmpty(DNSSECKeyFile) Then
            tw.WriteLine(";$DNSSECKeyFile " & DNSSECKeyFile)
        End If
        ' The transfer key is written only for secondary zones, which are the ones with a
        ' PrimaryIP.
        If PrimaryIP IsNot Nothing AndAlso ZTKey IsNot Nothing Then
            tw.WriteLine(";$ZTKey " & ZTKey.ToFileText())
        End If
    End Sub
    Friend Sub ParseFile(ByVal txt As String)
        ' Every field this parser can set is reset first, so a directive absent from the text
        ' leaves its default rather than an earlier value.
        Dim ztk As MasterKeyInfo = Nothing
        ZTKey = Nothing
        NotifyNS = True
        AlsoNotify = New List(Of SdnsIP)
        DNSSECKeyFile = Nothing
        AllowUpdate = New AccessList
        AllowZT = New AccessList
        AllowZTKeys = Nothing
        Comments = ""
        DefaultTTL = 3600

        Dim sr As New StringReader(txt)
        Do
            Dim line = sr.ReadLine
            If line Is Nothing Then Exit Do
            line = line.Trim
            If line.StartsWith("$TTL ", StringComparison.InvariantCultureIgnoreCase) Then
                line = line.Substring(5).Trim
                ' A trailing ";" comment is cut off the TTL text; if the value does not parse,
                ' DefaultTTL keeps 3600.
                Dim i = line.IndexOf(";")
                If i >= 0 Then line = line.Substring(0, i).Trim
                Dim ttl As Integer
                If DNSUtil.TryParseTTL(line, ttl) Then DefaultTTL = ttl
            ElseIf line.Length < 2 Then
            ElseIf Not line.StartsWith(";") Then
            Else
                ' Only lines of at least two characters starting with ";" reach here. Because the
                ' line was trimmed, the text after ";" ends in a non-space and stays non-empty
                ' after Trim, so reading its first character is always in range.
                line = line.Substring(1).Trim
                If line(0) <> "$"c Then
                    ' Plain comment lines are joined with CRLF, the same separator WriteFile
                    ' splits on.
                    Comments &= If(Comments.Length > 0, vbCrLf, "") & line
                Else
                    ' The directive name runs from after "$" to the first space, so
                    ' "$DNSSECKeyFile keys.txt" gives the name DNSSECKEYFILE and the args
                    ' "keys.txt".
                    Dim i = line.IndexOf(" "c)
                    If i < 0 Then i = line.Length
                    Dim args As String
                    If i < line.Length Then
                        args = line.Substring(i + 1).Trim
                    Else
                        args = ""
                    End If
                    ' Names match without regard to case, and unknown directives are ignored.
                    Select Case line.Substring(1, i - 1).ToUpperInvariant
                        Case "ALLOWZT"
                            If args.Length > 0 Then AllowZT = AccessList.FromString(args) ' ZT allowed for this zone from these ips
                        Case "ALLOWZTKEY"
                            If MasterKeyInfo.TryParseFileText(args, ztk) Then
                                If AllowZTKeys Is Nothing Then AllowZTKeys = New Dictionary(Of DomName, MasterKeyInfo)
                                ' Dictionary.Add throws when two ALLOWZTKEY lines carry the same
                                ' key name.
                                AllowZTKeys.Add(ztk.KeyName, ztk)
                            End If
                        Case "NONOTIFY"
                            NotifyNS = False
                        Case "ALSONOTIFY"
                            If args.Length > 0 Then
                                Dim ai As AccessList = AccessList.FromString(args)
                                ' Only a list in the Some state contributes, with one address
                                ' taken from each range.
                                If ai.State = AccessList.StateEnum.Some Then
                                    NotifyIterator.ForEach(ai.Items, Sub(x As IpRange) AlsoNotify.Add(x.FirstIP))
                                End If
                            End If
                        Case "ALLOWUPDATE"
                            If args.Length > 0 Then AllowUpdate = AccessList.FromString(args)
                        Case "DNSSECKEYFILE"
                            If args.Length > 0 Then DNSSECKeyFile = args
                        Case "ZTKEY"
                            MasterKeyInfo.TryParseFileText(args, ZTKey)
                    End Select
                End If
            End If
        Loop
    End Sub
End Class
