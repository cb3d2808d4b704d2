''' <summary>A number box: takes digits only (and a minus sign when <see cref="Minimum"/> is below 0) and gives a
''' value kept within Minimum to Maximum.</summary>
Public Class TextBoxInt
    Inherits TextBox

    Public Property Minimum As Integer = 0
    Public Property Maximum As Integer = Integer.MaxValue

    ''' <summary>The number entered, brought within Minimum to Maximum; Minimum when the text holds no number.</summary>
    Public Property Value As Integer
        Get
            Dim n As Long
            If Not Long.TryParse(Text.Trim(), n) Then Return Minimum
            Return CInt(Math.Max(Minimum, Math.Min(Maximum, n)))
        End Get
        Set(ByVal value As Integer)
            Text = CStr(value)
        End Set
    End Property

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        If Not (Char.IsDigit(e.KeyChar) OrElse Char.IsControl(e.KeyChar) OrElse (e.KeyChar = "-"c AndAlso Minimum < 0)) Then e.Handled = True
        MyBase.OnKeyPress(e)
    End Sub

    ''' <summary>On leaving, a number out of range is shown as the value it gives; a blank box stays blank.</summary>
    Protected Overrides Sub OnLeave(ByVal e As EventArgs)
        If Text.Trim().Length > 0 Then Text = CStr(Value)
        MyBase.OnLeave(e)
    End Sub

End Class
