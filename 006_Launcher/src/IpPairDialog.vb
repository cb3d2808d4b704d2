' Collects two IP addresses that must be valid, distinct and of the same family, and hands them to
' any subscriber before closing. A caller may prefill both boxes through SetAddresses, which marks
' the pair as an edit. On OK the checks run in order and the first failure focuses the offending
' box. Otherwise the Accepted event carries the pair out, and the handler can keep the dialog open
' by setting Cancel.
Imports WelviLix.SimpleDNS

Public Class IpPairDialog
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Stays True unless SetAddresses ran, and is passed to handlers as IsNew.
    ''' </summary>
    Private isNew As Boolean = True

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Event Accepted As AddressPairHandler

    Friend Sub SetAddresses(ByVal first As SdnsIP, ByVal second As SdnsIP)
        FirstAddressBox.Value = first
        SecondAddressBox.Value = second
        Me.isNew = False
    End Sub

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        If Not FirstAddressBox.IsValid() Then
            AppState.ShowWarning("IP addresses are not valid")
            FirstAddressBox.Focus()
        ElseIf Not SecondAddressBox.IsValid() Then
            AppState.ShowWarning("IP addresses are not valid")
            SecondAddressBox.Focus()
        ElseIf FirstAddressBox.Value.AddressFamily <> SecondAddressBox.Value.AddressFamily Then
            AppState.ShowWarning("IP addresses must both be IPv4 or both be IPv6")
            FirstAddressBox.Focus()
        ElseIf FirstAddressBox.Value = SecondAddressBox.Value Then
            AppState.ShowWarning("IP addresses must be different from each other")
            SecondAddressBox.Focus()
        Else
            Dim args As New AddressPairEventArgs
            args.First = FirstAddressBox.Value
            args.Second = SecondAddressBox.Value
            args.IsNew = Me.isNew
            RaiseEvent Accepted(Me, args)
            ' When a handler sets Cancel, DialogResult is left unset, so the dialog stays open
            ' with its entries intact.
            If Not args.Cancel Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
        End If
    End Sub

    Public NotInheritable Class AddressPairEventArgs
        Friend First As SdnsIP
        Friend Second As SdnsIP
        Friend IsNew As Boolean
        Friend Cancel As Boolean
        Public Sub New()
        End Sub
    End Class

    Public Delegate Sub AddressPairHandler(ByVal sender As Object, ByVal e As AddressPairEventArgs)

End Class
