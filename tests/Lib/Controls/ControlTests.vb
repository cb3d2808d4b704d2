Imports System.Reflection
Imports System.Windows.Forms
Imports WelviLix.SimpleDNS
Imports Xunit

' The message box test runs alone: a modal box shown while other tests' forms run would block them.
<CollectionDefinition("Controls", DisableParallelization:=True)>
Public Class ControlsCollection
End Class

''' <summary>
''' Joining the Controls collection keeps these tests from running alongside others in it.
''' </summary>
<Collection("Controls")>
Public Class ControlTests

    <Fact>
    Public Sub IpBoxHonoursIPVersion()
        Using box As New ctlIP()
            ' A lone space counts as blank, and a blank box is not valid and has no Value.
            box.Text = " "
            Assert.True(box.IsBlank())
            Assert.False(box.IsValid())
            Assert.Null(box.Value)
            box.Text = "1.2.3"
            Assert.False(box.IsValid())

            box.Value = SdnsIP.Parse("192.0.2.1")
            Assert.Equal("192.0.2.1", box.Text)
            Assert.True(box.IsValid())
            ' Changing IPVersion re-checks the current text, so the IPv4 address turns invalid and
            ' Value turns Nothing.
            box.IPVersion = IPVersionEnum.IPv6
            Assert.False(box.IsValid())
            Assert.Null(box.Value)

            box.Text = "2001:db8::1"
            Assert.IsType(Of SdnsIPv6)(box.Value)
            box.IPVersion = IPVersionEnum.UseV4Only
            Assert.False(box.IsValid())
            box.IPVersion = IPVersionEnum.Any
            Assert.True(box.IsValid())
        End Using
    End Sub

    <Fact>
    Public Sub TtlBoxTakesSecondsOrUnits()
        Using box As New ctlTTL()
            ' Controls(1) is the label giving the value in units: 10800 seconds shows as 3 hours.
            Dim units = box.Controls(1)
            box.Value = 10800
            Assert.Equal("(3 hours)", units.Text)
            ' Unit text is parsed, so 1h30m is 3600 + 1800 = 5400 seconds; text starting with a
            ' unit letter gives 0 and the label reads invalid.
            box.Controls(0).Text = "1h30m"
            Assert.Equal(5400, box.Value)
            Assert.Equal("(1 hour 30 minutes)", units.Text)
            box.Controls(0).Text = "h1"
            Assert.Equal(0, box.Value)
            Assert.Equal("(invalid)", units.Text)
        End Using
    End Sub

    <Fact>
    Public Sub IntBoxKeepsValueInRange()
        Using box As New TextBoxInt() With {.Minimum = 1, .Maximum = 65535}
            ' Value clamps to Minimum..Maximum: 70000 gives 65535, while 0 and blank both give 1.
            box.Text = "70000"
            Assert.Equal(65535, box.Value)
            box.Text = "0"
            Assert.Equal(1, box.Value)
            box.Text = ""
            Assert.Equal(1, box.Value)

            ' OnLeave and OnKeyPress are protected, so reflection calls them to act out leaving
            ' the box and typing.
            Dim onLeave = GetType(TextBoxInt).GetMethod("OnLeave", BindingFlags.NonPublic Or BindingFlags.Instance)
            box.Text = "99999"
            ' On leave, the text is rewritten to the clamped value, but a blank box stays blank.
            onLeave.Invoke(box, {EventArgs.Empty})
            Assert.Equal("65535", box.Text)
            box.Text = ""
            onLeave.Invoke(box, {EventArgs.Empty})
            Assert.Equal("", box.Text)

            Dim onKeyPress = GetType(TextBoxInt).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance)
            ' Handled set to true means the key was refused: digits pass, letters do not, and a
            ' minus sign passes only once Minimum is below zero.
            Dim refused = Function(c As Char)
                              Dim e As New KeyPressEventArgs(c)
                              onKeyPress.Invoke(box, {e})
                              Return e.Handled
                          End Function
            Assert.False(refused("7"c))
            Assert.True(refused("x"c))
            Assert.True(refused("-"c))
            box.Minimum = -5
            Assert.False(refused("-"c))
        End Using
    End Sub

    <Fact>
    Public Sub DomainBoxValidatesNamesWildcardsAndEmail()
        Using box As New TextBoxDomain()
            box.Text = "WWW.Example.com."
            Assert.True(box.IsValid())
            Assert.Equal("www.example.com", box.Value.ToString())
            ' A 64-character label is over the 63-character limit for DNS labels, so the name is
            ' refused.
            box.Text = New String("a"c, 64) & ".com"
            Assert.False(box.IsValid())
            box.Text = "*.example.com"
            Assert.False(box.IsValid())
            box.WildcardIsValid = True
            Assert.True(box.IsValid())

            ' In Email mode, the first @ becomes a dot in Value and an @ again in Text; a second @
            ' makes the text invalid.
            box.Email = True
            box.Text = "hostmaster@example.com"
            Assert.Equal("hostmaster.example.com", box.Value.ToString())
            box.Text = "a@b@example.com"
            Assert.False(box.IsValid())
            box.Value = DomName.Parse("admin.example.com")
            Assert.Equal("admin@example.com", box.Text)
        End Using
    End Sub

    <Fact>
    Public Sub DomainBoxShowsIdnPerSetting()
        ' The shared setting is saved here and restored at the end. It decides whether Text shows
        ' the ACE or the native form, while Value stays equal to the name either way.
        Dim keep = ModuleCommon.ShowNativeIDNs
        Using box As New TextBoxDomain()
            Dim name = DomName.Parse("bücher.example")
            ModuleCommon.ShowNativeIDNs = False
            box.Value = name
            Assert.Equal("xn--bcher-kva.example", box.Text)
            ModuleCommon.ShowNativeIDNs = True
            box.Value = name
            Assert.Equal("bücher.example", box.Text)
            Assert.True(box.Value = name)
        End Using
        ModuleCommon.ShowNativeIDNs = keep
    End Sub

    <Fact>
    Public Sub DomainBoxValidateReportsBlankInvalidAndIP()
        Using box As New TextBoxDomain()
            Assert.True(box.Validate("Mail server", True, True))
            box.Text = "mail.example.com"
            Assert.True(box.Validate("Mail server", False, True))
            box.Text = "192.0.2.1"
            Assert.True(box.Validate("Replacement", False, False))
            ' An IP address passes when noIP is False but is refused with a message when it is
            ' True; a blank text is refused when blanks are not allowed.
            Assert.False(ValidateClosingMessage(box, False, True))
            box.Text = ""
            Assert.False(ValidateClosingMessage(box, False, False))
        End Using
    End Sub

    ' Runs Validate with a timer that closes the message box it shows (a form nested in MessageBox under Mono).
    Private Shared Function ValidateClosingMessage(box As TextBoxDomain, allowBlank As Boolean, noIP As Boolean) As Boolean
        Dim ok As Boolean
        ' Answering's timer closes the box while Validate's modal call is still running, so the
        ' result can be read afterwards.
        GuiSupport.Answering(Sub() ok = box.Validate("Mail server", allowBlank, noIP))
        Return ok
    End Function

End Class
