''' <summary>An IP address box: the text must be an IP address of the version <see cref="IPVersion"/> allows.</summary>
Public Class ctlIP
    Inherits UserControl

    Private ReadOnly tb As New TextBox() With {.Location = New Point(3, 1)}
    Private ipVer As IPVersionEnum

    Public Sub New()
        Controls.Add(tb)
        IPVersion = IPVersionEnum.Any
    End Sub

    ''' <summary>The addresses accepted: any, IPv4 only or IPv6 only. An IPv4 box is drawn narrower.</summary>
    Public Property IPVersion As IPVersionEnum
        Get
            Return ipVer
        End Get
        Set(ByVal value As IPVersionEnum)
            ipVer = value
            tb.Width = If(value = IPVersionEnum.V4, 168, 275)
        End Set
    End Property

    ''' <summary>The address entered; Nothing when the box is blank or holds no address of the allowed version.</summary>
    Public Property Value As SdnsIP
        Get
            Dim ip As SdnsIP = Nothing
            If Not SdnsIP.TryParse(tb.Text, ip) Then Return Nothing
            If (ipVer = IPVersionEnum.V4 AndAlso Not ip.IsIPv4) OrElse (ipVer = IPVersionEnum.V6 AndAlso ip.IsIPv4) Then Return Nothing
            Return ip
        End Get
        Set(ByVal value As SdnsIP)
            tb.Text = If(value Is Nothing, String.Empty, value.ToString())
        End Set
    End Property

    Public Overrides Property Text As String
        Get
            Return tb.Text
        End Get
        Set(ByVal value As String)
            tb.Text = value
        End Set
    End Property

    Public Property [ReadOnly] As Boolean
        Get
            Return tb.ReadOnly
        End Get
        Set(ByVal value As Boolean)
            tb.ReadOnly = value
        End Set
    End Property

    Public Function IsBlank() As Boolean
        Return tb.Text.Trim().Length = 0
    End Function

    Public Function IsValid() As Boolean
        Return Value IsNot Nothing
    End Function

End Class
