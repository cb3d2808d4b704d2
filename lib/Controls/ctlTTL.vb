''' <summary>A TTL box: seconds ("3600") or units ("1h30m"), with the value read out in units beside it.</summary>
Public Class ctlTTL
    Inherits UserControl

    Private ReadOnly tb As New TextBox() With {.Location = New Point(3, 1), .Width = 70}
    Private ReadOnly lblUnits As New Label() With {.AutoSize = True, .Location = New Point(76, 4)}

    Public Sub New()
        Controls.Add(tb)
        Controls.Add(lblUnits)
        AddHandler tb.TextChanged, AddressOf ShowUnits
        ShowUnits(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>The TTL in seconds; 0 when the text is not a TTL.</summary>
    Public Property Value As Integer
        Get
            Dim ttl As Integer
            If Not DNSUtil.TryParseTTL(tb.Text, ttl) Then Return 0
            Return ttl
        End Get
        Set(ByVal value As Integer)
            tb.Text = CStr(value)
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

    Private Sub ShowUnits(ByVal sender As Object, ByVal e As EventArgs)
        Dim ttl As Integer
        If DNSUtil.TryParseTTL(tb.Text, ttl) Then
            Dim s = DNSUtil.TTLToText(ttl)
            lblUnits.Text = s.Substring(s.IndexOf("("c))
        Else
            lblUnits.Text = "(invalid)"
        End If
    End Sub

End Class
