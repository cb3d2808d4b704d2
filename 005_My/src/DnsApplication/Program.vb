' Starts the record editor and holds the state the rest of the program reads. It chooses between
' remote and local mode, picks a per-instance data folder and connects, then loads the zone name,
' the zone list and the editor defaults before running the main form. The shared properties read
' State, so they only hold server values once RunMainForm has filled it. The module also supplies
' message-box helpers, a local-time RFC 822 date string, a name prompt and two small enumerable
' helpers. An interface at the end declares Boolean checks on a query name, a packet, an opcode
' and a transaction id.
Option Strict On

Namespace DnsApplication
Module Program
    Friend ZoneName As WelviLix.SimpleDNS.DomName
    Friend Zones As List(Of ZoneListEntry)
    Friend IsClosing As Boolean
    Friend DataFolder As String
    Friend Options As Json.Object
    Friend State As New EditorState
    Friend InstanceName As String = ""

    ''' <summary>
    ''' Record types in alphabetical order, except ALIAS, which is appended last.
    ''' </summary>
    Public ReadOnly RecordTypes() As WelviLix.SimpleDNS.DNSRecType = {WelviLix.SimpleDNS.DNSRecType.A, WelviLix.SimpleDNS.DNSRecType.AAAA, WelviLix.SimpleDNS.DNSRecType.AFSDB, WelviLix.SimpleDNS.DNSRecType.CAA, WelviLix.SimpleDNS.DNSRecType.CERT, WelviLix.SimpleDNS.DNSRecType.CNAME, WelviLix.SimpleDNS.DNSRecType.DNAME, WelviLix.SimpleDNS.DNSRecType.DS, WelviLix.SimpleDNS.DNSRecType.HINFO, WelviLix.SimpleDNS.DNSRecType.HTTPS, WelviLix.SimpleDNS.DNSRecType.LOC, WelviLix.SimpleDNS.DNSRecType.MX, WelviLix.SimpleDNS.DNSRecType.NAPTR, WelviLix.SimpleDNS.DNSRecType.NS, WelviLix.SimpleDNS.DNSRecType.PTR, WelviLix.SimpleDNS.DNSRecType.RP, WelviLix.SimpleDNS.DNSRecType.SOA, WelviLix.SimpleDNS.DNSRecType.SRV, WelviLix.SimpleDNS.DNSRecType.TLSA, WelviLix.SimpleDNS.DNSRecType.TXT, WelviLix.SimpleDNS.DNSRecType.ALIAS}

    Friend Hasher As New Security.Cryptography.SHA1Managed

    ''' <summary>
    ''' Becomes true just before Application.Run, so OnNewInstance never touches frmMain before the
    ''' form exists.
    ''' </summary>
    Private MainFormStarted As Boolean = False

    ''' <summary>
    ''' Handed to SingleInstanceGuard as its callback. If the form is minimized, it is restored to
    ''' RestoreWindowState before being activated.
    ''' </summary>
    Private Sub OnNewInstance() 'New Instance
        If MainFormStarted Then
            If My.Forms.frmMain.WindowState = FormWindowState.Minimized Then My.Forms.frmMain.WindowState = My.Forms.frmMain.RestoreWindowState
            My.Forms.frmMain.Activate()
        End If
    End Sub

    <STAThread()>
    Public Sub Main()
        ' ThrowException keeps UI-thread exceptions out of the built-in WinForms dialog, so they
        ' reach the AppDomain handler registered next.
        Application.SetUnhandledExceptionMode(UnhandledExceptionMode.ThrowException)
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf OnUnhandledException
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)

        Randomize()

        ' AndAlso binds tighter than OrElse, so remote mode applies when the first argument is
        ' "-remote" or when sdnsmain.exe is not beside this executable.
        PayloadDecoder.IsRemote = My.Application.CommandLineArgs.Count > 0 AndAlso My.Application.CommandLineArgs(0) = "-remote" OrElse Not My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath & "\sdnsmain.exe")

        If Not PayloadDecoder.IsRemote Then
            Try
                ' A missing or unreadable instance.txt is ignored, which leaves InstanceName
                ' empty, so the default folder and guard name are used.
                InstanceName = My.Computer.FileSystem.ReadAllText(My.Application.Info.DirectoryPath & "\instance.txt").Trim
            Catch
            End Try
        End If

        DataFolder = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\WelviLix\Simple DNS Plus"
        ' With instance "B", data goes to the "B" subfolder, keeping each instance's files apart.
        If InstanceName.Length > 0 Then DataFolder &= "\" & InstanceName
        If Not My.Computer.FileSystem.DirectoryExists(DataFolder) Then My.Computer.FileSystem.CreateDirectory(DataFolder)

        Dim connectError As String = Nothing
        ' In remote mode the main form runs only if the connect dialog returns OK. In local mode a
        ' failed loopback connection on the default port shows the error and ends the program.
        If PayloadDecoder.IsRemote Then
            If (New frmRemoteConnect).ShowDialog = DialogResult.OK Then RunMainForm()
        ElseIf Not PayloadDecoder.Connect(System.Net.IPAddress.Loopback, CodeTables.GetDefaultPort(), connectError) Then
            ShowError(connectError)
        Else
            ' The guard name carries the instance, e.g. "sdnseditrecs_B", so different instances
            ' can each run an editor. A second launch of the same instance runs no form.
            Using inst As New SingleInstanceGuard("sdnseditrecs" & If(InstanceName.Length > 0, "_" & InstanceName, ""), AddressOf OnNewInstance)
                If inst.IsFirstInstance Then
                    RunMainForm()
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' All three requests must finish before the form opens. State is replaced here, so the initial
    ''' New EditorState only serves until now.
    ''' </summary>
    Private Sub RunMainForm()
        ZoneName = ZoneRequests.GetZoneName()
        Zones = ZoneRequests.GetZoneList()
        State = ZoneRequests.GetZoneDefaults()

        MainFormStarted = True
        Application.Run(My.Forms.frmMain)
    End Sub

    Private Sub OnUnhandledException(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        Dim errorDialog As New frmError
        ' A non-Exception object is wrapped, with its type and text, so frmError always receives
        ' an Exception.
        errorDialog.ex = If(TypeOf e.ExceptionObject Is Exception, DirectCast(e.ExceptionObject, Exception), New Exception("Non-Exception exception object: " & e.ExceptionObject.GetType.ToString & " / " & e.ExceptionObject.ToString))
        errorDialog.ShowDialog()
    End Sub

    Friend Function GetRfc822Date() As String
        ' The month abbreviation is taken by Substring(month*3-3, 3), so month 3 starts at index
        ' 6, giving "Mar". The result has the shape "dd Mon yyyy HH:mm:ss " followed by the zone
        ' offset.
        Dim result As String = Now.Day.ToString("00") & " " & "JanFebMarAprMayJunJulAugSepOctNovDec".Substring(Now.Month * 3 - 3, 3) & " " & Now.ToString("yyyy HH:mm:ss") & " "
        Dim offset As TimeSpan = TimeZone.CurrentTimeZone.GetUtcOffset(Now)
        If offset.TotalMinutes < 0 Then
            result &= "-"
            ' The offset is negated so only its magnitude is printed after the sign. For -5:30,
            ' TotalHours -5.5 becomes 5.5, Int gives 5 and 330 Mod 60 gives 30, producing "-0530".
            offset = offset.Negate
        Else
            result &= "+"
        End If
        result &= Int(offset.TotalHours).ToString("00") & (Int(offset.TotalMinutes) Mod 60).ToString("00")
        Return result
    End Function

    ''' <summary>
    ''' On cancel it returns False and name is left unchanged. On OK the entered value is written
    ''' back through ByRef. The field is preset only when isNew is False.
    ''' </summary>
    Friend Function PromptName(ByVal title As String, ByVal prompt As String, ByRef name As WelviLix.SimpleDNS.DomName, Optional ByVal isNew As Boolean = True, Optional ByVal validator As DomainValidatingHandler = Nothing) As Boolean
        Dim dialog As New PlaceholderSuffixDialog
        dialog.Text = title
        dialog.Label1.Text = prompt
        If Not isNew Then dialog.txtName.Value = name
        dialog.Validator = validator
        If dialog.ShowDialog <> DialogResult.OK Then Return False
        name = dialog.txtName.Value
        Return True
    End Function

    ''' <summary>The zone groups (from the server) that bulk updates can be limited to.</summary>
    Friend ReadOnly Property ZoneGroups As List(Of NamedItem)
        Get
            Return State.Groups
        End Get
    End Property

    ''' <summary>The primary name server a new zone's SOA gets (the server's zone defaults).</summary>
    Friend ReadOnly Property DefaultPrimaryServer As WelviLix.SimpleDNS.DomName
        Get
            Return State.Soa.PrimaryServer
        End Get
    End Property

    ''' <summary>The other SOA values of a new zone; RecordTtl is the record TTL.</summary>
    Friend ReadOnly Property DefaultSoa As SoaDefaults
        Get
            ' Times indexes 1 to 4 map to refresh, retry, expire and minimum TTL, while soa.TTL
            ' becomes the record TTL.
            Dim soa = State.Soa
            Return New SoaDefaults With {.ResponsiblePerson = soa.ResponsiblePerson, .Refresh = soa.Times(1), .Retry = soa.Times(2), .Expire = soa.Times(3), .MinimumTtl = soa.Times(4), .RecordTtl = soa.TTL}
        End Get
    End Property

    Friend Sub ShowError(ByVal message As String)
        MessageBox.Show(message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Friend Sub ShowWarning(ByVal message As String)
        MessageBox.Show(message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    Friend Sub ShowInfo(ByVal message As String)
        MessageBox.Show(message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Friend Sub ShowRemoteUnavailable(ByVal title As String)
        MessageBox.Show("This function is not available during remote management", title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    Public Sub ShowHelpTopic(ByVal topic As String)
        Help.ShowHelp(Nothing, My.Application.Info.DirectoryPath & "\sdnsplus.chm", HelpNavigator.Topic, topic & ".htm")
    End Sub

    Friend Sub OpenUrl(ByVal url As String)
        Try
            Process.Start(url)
        Catch ex As Exception
            ShowError("Could not open the following Internet address in your default Internet browser:" & vbCrLf & url & vbCrLf & vbCrLf & "Error: " & ex.Message)
        End Try
    End Sub

    Friend Sub CloseMainForm()
        ' The flag is set before Close, so it is already true while the form's closing events run.
        IsClosing = True
        My.Forms.frmMain.Close()
    End Sub

    Public Sub ForEach(Of T)(items As IEnumerable(Of T), ByVal action As Action(Of T))
        For Each itm In items
            action(itm)
        Next
    End Sub

    ''' <summary>
    ''' This is lazy: projector runs only as the result is enumerated, and again on each
    ''' enumeration.
    ''' </summary>
    Public Iterator Function SelectAs(Of TResult)(ByVal items As IEnumerable, ByVal projector As Func(Of Object, TResult)) As IEnumerable(Of TResult)
        For Each itm In items
            Yield projector(itm)
        Next
    End Function
End Module
End Namespace

Namespace DnsPacketHandling
''' <summary>
''' Members take a query name with a flag, a raw packet, an opcode or a transaction id, and each
''' returns a Boolean.
''' </summary>
Friend Interface IDnsPacketSink
    Function ValidateQuery(ByVal name As WelviLix.SimpleDNS.DomName, ByVal flag As Boolean) As Boolean
    Function ProcessPacket(ByVal packet As Byte()) As Boolean
    Function HandleOpCode(ByVal opCode As Byte) As Boolean
    Function HandleTransactionId(ByVal transactionId As UInt16) As Boolean
End Interface
End Namespace
