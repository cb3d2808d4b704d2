' Declares the controls of a form as private fields, together with a load flag, lists of domain
' names and record entries, a controller and a shared default set of DNS record types. The
' controller is built by a field initializer, so it exists before the constructor calls
' InitializeComponent. Dispose releases the component container only on an explicit dispose, and
' always passes the call on to the base form.
Option Strict On

Imports WelviLix.SimpleDNS

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public NotInheritable Class RecordOptionsForm
    Inherits FormBase

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' None of the control fields has an initializer, so each one is Nothing until it is assigned,
    ''' and code that uses them must run after that.
    ''' </summary>
    Private _mainLayout As System.Windows.Forms.TableLayoutPanel
    Private _typeLabel As System.Windows.Forms.Label
    Private _anyTypeRadio As System.Windows.Forms.RadioButton
    Private _ttlLayout As System.Windows.Forms.TableLayoutPanel
    Private _nameLayout As System.Windows.Forms.TableLayoutPanel
    Private _valueLayout As System.Windows.Forms.TableLayoutPanel
    Private _priorityLayout As System.Windows.Forms.TableLayoutPanel
    Private _optionsLayout As System.Windows.Forms.TableLayoutPanel
    Private _firstOptionRadio As System.Windows.Forms.RadioButton
    Private _secondOptionRadio As System.Windows.Forms.RadioButton
    Private _thirdOptionRadio As System.Windows.Forms.RadioButton
    Private _fourthOptionRadio As System.Windows.Forms.RadioButton
    Private _ownerLabel As System.Windows.Forms.Label
    Private _targetLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' This and the four TTL inputs below, together with the domain text boxes, come from the
    ''' imported SimpleDNS namespace rather than from Windows Forms.
    ''' </summary>
    Private _defaultTtl As WelviLix.SimpleDNS.ctlTTL
    Private _ownerDomain As WelviLix.SimpleDNS.TextBoxDomain
    Private _targetDomain As WelviLix.SimpleDNS.TextBoxDomain
    Private _aliasDomain As WelviLix.SimpleDNS.TextBoxDomain
    Private _mailDomain As WelviLix.SimpleDNS.TextBoxDomain
    Private _modeRadioA As System.Windows.Forms.RadioButton
    Private _modeRadioB As System.Windows.Forms.RadioButton
    Private _modeRadioC As System.Windows.Forms.RadioButton
    Private _modeLabel As System.Windows.Forms.Label
    Private _referenceDomain As WelviLix.SimpleDNS.TextBoxDomain
    Private _enableCheck As System.Windows.Forms.CheckBox
    Private _recursiveCheck As System.Windows.Forms.CheckBox
    Private _nameServerDomain As WelviLix.SimpleDNS.TextBoxDomain
    Private _ttlOne As WelviLix.SimpleDNS.ctlTTL
    Private _ttlTwo As WelviLix.SimpleDNS.ctlTTL
    Private _ttlThree As WelviLix.SimpleDNS.ctlTTL
    Private _ttlFour As WelviLix.SimpleDNS.ctlTTL
    Private _checkOne As System.Windows.Forms.CheckBox
    Private _checkTwo As System.Windows.Forms.CheckBox
    Private _checkThree As System.Windows.Forms.CheckBox
    Private _checkFour As System.Windows.Forms.CheckBox
    Private _groupLayoutA As System.Windows.Forms.TableLayoutPanel
    Private _groupLayoutB As System.Windows.Forms.TableLayoutPanel
    Private _groupLayoutC As System.Windows.Forms.TableLayoutPanel
    Private _groupLayoutD As System.Windows.Forms.TableLayoutPanel
    Private _listLabel As System.Windows.Forms.Label
    Private _typeList As System.Windows.Forms.CheckedListBox
    Private _typeListLayout As System.Windows.Forms.TableLayoutPanel
    Private _addTypeButton As System.Windows.Forms.Button
    Private _removeTypeButton As System.Windows.Forms.Button
    Private _firstHintLabel As System.Windows.Forms.Label
    Private _secondHintLabel As System.Windows.Forms.Label
    Private _thirdHintLabel As System.Windows.Forms.Label
    Private _secondList As System.Windows.Forms.CheckedListBox
    Private _secondAddButton As System.Windows.Forms.Button
    Private _secondRemoveButton As System.Windows.Forms.Button
    Private _secondListLayout As System.Windows.Forms.TableLayoutPanel
    Private _thirdListLayout As System.Windows.Forms.TableLayoutPanel
    Private _thirdDomain As WelviLix.SimpleDNS.TextBoxDomain
    Private _fourthDomain As WelviLix.SimpleDNS.TextBoxDomain
    Private _thirdList As System.Windows.Forms.CheckedListBox
    Private _thirdAddButton As System.Windows.Forms.Button
    Private _thirdRemoveButton As System.Windows.Forms.Button
    Private _selectOneRadio As System.Windows.Forms.RadioButton
    Private _selectTwoRadio As System.Windows.Forms.RadioButton
    Private _selectLabel As System.Windows.Forms.Label
    Private _selectThreeRadio As System.Windows.Forms.RadioButton
    Private _selectFourRadio As System.Windows.Forms.RadioButton
    Private _selectFiveRadio As System.Windows.Forms.RadioButton
    Private _selectSixRadio As System.Windows.Forms.RadioButton
    Private _hostDomainOne As WelviLix.SimpleDNS.TextBoxDomain
    Private _hostDomainTwo As WelviLix.SimpleDNS.TextBoxDomain
    Private _hostDomainThree As WelviLix.SimpleDNS.TextBoxDomain
    Private _hostDomainFour As WelviLix.SimpleDNS.TextBoxDomain
    Private _hostDomainFive As WelviLix.SimpleDNS.TextBoxDomain
    ''' <summary>
    ''' A NumericUpDown holds a Decimal Value kept between its Minimum and Maximum, so reading it as
    ''' an integer needs an explicit conversion under Option Strict On.
    ''' </summary>
    Private _weightUpDown As System.Windows.Forms.NumericUpDown
    Private _portUpDown As System.Windows.Forms.NumericUpDown
    Private _ttlUpDown As System.Windows.Forms.NumericUpDown
    Private _countUpDown As System.Windows.Forms.NumericUpDown

    ''' <summary>
    ''' A Visual Basic Boolean field starts as False.
    ''' </summary>
    Private _isLoaded As Boolean

    ''' <summary>
    ''' Both lists have no initializer and stay Nothing until they are assigned, so calling a member
    ''' on either one before then raises a NullReferenceException.
    ''' </summary>
    Private _domainNames As List(Of DomName)
    Private _recordEntries As List(Of DnsRecordItem)

    ''' <summary>
    ''' Field initializers run after the base constructor and before the body of New, so this
    ''' controller receives Me while the control fields are still Nothing. It is also given a value
    ''' from StringTable.op.
    ''' </summary>
    Private _controller As RecordController = New RecordController(Me, StringTable.op(-1683169112))
    ''' <summary>
    ''' ReadOnly fixes only the array reference, not its seven elements, CNAME through SRV. Because
    ''' the field is Shared, any change to an element is seen by every instance of the form.
    ''' </summary>
    Private Shared ReadOnly _defaultRecTypes() As WelviLix.SimpleDNS.DNSRecType =
       {DNSRecType.CNAME, DNSRecType.MX, DNSRecType.NS, DNSRecType.PTR, DNSRecType.RT, DNSRecType.SOA, DNSRecType.SRV}

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is False when the call comes from a finalizer, and other managed objects must
        ' not be touched then. The Nothing check covers a form whose container was never created.
        If disposing AndAlso _components IsNot Nothing Then
            _components.Dispose()
        End If
        ' This runs in both cases and comes last, so the base form frees its own resources after
        ' the components have been released.
        MyBase.Dispose(disposing)
    End Sub

End Class
