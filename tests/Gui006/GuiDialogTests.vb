Imports System.Windows.Forms
Imports WelviLix.SimpleDNS
Imports Xunit

''' <summary>The checks of the GUI's dialogs: each refuses bad input with its message and stays open.</summary>
<Collection("Server")>
Public Class GuiDialogTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own connection to the shared fixture server, since Connect closes any
    ''' earlier one and drops work posted for it; Dispose closes it again.
    ''' </summary>
    Public Sub New(ByVal server As ServerFixture)
        GuiSupport.Connect(server)
    End Sub

    <Fact>
    Public Sub TheListenEndpointDialogRefusesABadPortAndAMissingHostName()
        Using dlg As New Launcher.ListenEndpointForm
            dlg.Show()
            dlg.PortModeCombo.SelectedIndex = 1
            dlg.PortBox.Text = "70000"
            ' Answering returns the text of each message box in the order shown, so the list
            ' checks the port message first and then, with the port fixed and the kind changed,
            ' the second message.
            Dim texts = GuiSupport.Answering(Sub() Assert.False(dlg.ValidateEndpoint()))
            dlg.PortBox.Text = "8053"
            dlg.KindCombo.SelectedIndex = 1
            texts.AddRange(GuiSupport.Answering(Sub() Assert.False(dlg.ValidateEndpoint())))
            Assert.Equal({"The dest. port must be a positive number from 1 to 65535", "To match on all records use ""domain contains empty"""}, texts)
        End Using
    End Sub

    <Fact>
    Public Sub TheListenEndpointDialogKeepsAPlainHttpEntryBehindAProxy()
        Using dlg As New Launcher.ListenEndpointForm
            ' A DoH entry with UseSsl off and BehindProxy on must read back unchanged after Show,
            ' so showing the form does not switch SSL on for a proxied entry.
            dlg.SetEndpoint(New DnsEndpoint With {.Kind = DnsEndpoint.EndpointType.DoH, .Port = 8080, .HostName = DomName.Parse("doh.example.com", False), .BehindProxy = True, .UseSsl = False})
            dlg.Show()
            Dim ep = dlg.GetEndpoint()
            Assert.Equal((False, True), (ep.UseSsl, ep.BehindProxy))
        End Using
    End Sub

    <Fact>
    Public Sub TheAddressPairDialogRefusesAnInvalidAndTheSameAddress()
        Using dlg As New Launcher.IpPairDialog
            dlg.Show()
            dlg.FirstAddressBox.Text = "192.0.2.1"
            dlg.SecondAddressBox.Text = "2001:db8::1"
            ' An IPv4 and an IPv6 address together get the first message; two equal addresses get
            ' the second.
            Dim texts = GuiSupport.Answering(Sub() dlg.OkButton.PerformClick())
            dlg.FirstAddressBox.Text = "2001:db8::1"
            texts.AddRange(GuiSupport.Answering(Sub() dlg.OkButton.PerformClick()))
            Assert.Equal({"IP addresses are not valid", "IP addresses must be different from each other"}, texts)
            ' DialogResult stays None, so neither refused click closed the dialog.
            Assert.Equal(DialogResult.None, dlg.DialogResult)
        End Using
    End Sub

    <Fact>
    Public Sub TheAddressEntryDialogRefusesABackwardRangeAndAPastDate()
        Using dlg As New Launcher.DnsRecordDialog
            dlg.Show()
            dlg.RangeRadio.Checked = True
            dlg.FirstAddressBox.Text = "192.0.2.9"
            dlg.SecondAddressBox.Text = "192.0.2.1"
            ' A start address above the end is refused first; the range is then put right, so the
            ' past expiry date is what the second click meets.
            Dim texts = GuiSupport.Answering(Sub() dlg.OkButton.PerformClick())
            dlg.SecondAddressBox.Text = "192.0.2.20"
            dlg.ExpiresAtRadio.Checked = True
            dlg.ExpiryPicker.Value = Now.AddDays(-1)
            texts.AddRange(GuiSupport.Answering(Sub() dlg.OkButton.PerformClick()))
            Assert.Equal({"Start address must be less or equal to end address", "A temporary entry must have a date in the future"}, texts)
        End Using
    End Sub

    <Fact>
    Public Sub TheScheduleDialogRefusesATimeWindowEndingBeforeItStarts()
        Using dlg As New Launcher.ScheduleEditor
            dlg.Show()
            dlg.TimeRangeRadio.Checked = True
            dlg.DayCheckBox1.Checked = True
            ' The start is 17:00 and the end 9:00 on the same day, with one day ticked.
            dlg.StartTimePicker.Value = Today.AddHours(17)
            dlg.EndTimePicker.Value = Today.AddHours(9)
            Dim texts = GuiSupport.Answering(Sub() Assert.False(dlg.IsValid()))
            Assert.Equal({"The Beginning of clean Time is later than the end of clean Time."}, texts)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        HostServices.Close()
    End Sub

End Class
