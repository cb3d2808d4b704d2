' Keeps an editable list of IP ranges and answers whether an address falls inside any of them. The
' list is the source of truth; Contains(SdnsIP) builds two lookup caches from it on first use, one
' for IPv4 and one for IPv6. Each member that changes the list sets both caches to Nothing, so the
' next lookup rebuilds them. ToIPACL wraps the list in an access-control object, and ToString and
' AddFromString share a space-separated text form.
Imports WelviLix.SimpleDNS

Class IPRangeList
    Implements IList(Of IPRange)
    Private Items As New List(Of IPRange)
    Public Function ToIPACL() As IPACL
        ' The state depends only on the count: an empty list gives AccessAll, so no ranges means
        ' no restriction rather than blocking everything.
        Return New IPACL() With {.Items = Me, .State = If(Items.Count = 0, IPACL.StateEnum.AccessAll, IPACL.StateEnum.AccessRanges)}
    End Function
    Default Public Property Item(ByVal index As Integer) As IPRange Implements System.Collections.Generic.IList(Of IPRange).Item
        Get
            Return Items(index)
        End Get
        Set(ByVal value As IPRange)
            ' Clears the caches before the change so a later Contains(SdnsIP) cannot answer from
            ' stale data.
            IPv4Ranges = Nothing
            IPv6Ranges = Nothing
            Items(index) = value
        End Set
    End Property
    Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of IPRange).Count
        Get
            Return Items.Count
        End Get
    End Property
    Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of IPRange).IsReadOnly
        Get
            Return False
        End Get
    End Property
    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of IPRange).Clear
        IPv4Ranges = Nothing
        IPv6Ranges = Nothing
        Items = New List(Of IPRange)
    End Sub
    Public Sub Add(ByVal item As IPRange) Implements System.Collections.Generic.ICollection(Of IPRange).Add
        IPv4Ranges = Nothing
        IPv6Ranges = Nothing
        ' The caches are already cleared when this check throws, which only means an extra
        ' rebuild. The other Add overloads all end here, so they get the same check.
        If item.MaskSize < 1 Then Throw New ArgumentException("Invalid IP range mask size")
        Items.Add(item)
    End Sub
    Public Sub Add(ByVal ip As SdnsIP, ByVal subNetSize As Byte)
        Call Add(New IPRange(ip, subNetSize))
    End Sub
    Public Sub Add(ByVal ip As SdnsIP)
        If ip.IsIPv4() Then
            Add(New IPRange(ip, 32))
        Else
            Add(New IPRange(ip, 128))
        End If
    End Sub
    Public Sub Add(ByVal ip As System.Net.IPAddress)
        Add(SdnsIP.FromIPAddress(ip))
    End Sub

    ''' <summary>
    ''' Lookup caches built from Items by Contains(SdnsIP); Nothing means they must be rebuilt. Both
    ''' are always set or cleared together.
    ''' </summary>
    Dim IPv4Ranges As RangeList(Of UInt32)
    Dim IPv6Ranges As RangeList(Of UInt128)

    Public Function Contains(ByVal ip As SdnsIP) As Boolean
        ' An empty list answers False without building caches, unlike ToIPACL, which treats an
        ' empty list as allowing all.
        If Items.Count = 0 Then Return False
        ' Checking only IPv4Ranges is enough because both caches are created and cleared as a
        ' pair.
        If IPv4Ranges Is Nothing Then
            IPv4Ranges = New RangeList(Of UInt32)
            IPv6Ranges = New RangeList(Of UInt128)
            For Each itm In Items
                ' FirstIP decides the family, and LastIP is cast to the same family.
                If itm.FirstIP.IsIPv4 Then
                    IPv4Ranges.Add(DirectCast(itm.FirstIP, SdnsIPv4).Data, DirectCast(itm.LastIP, SdnsIPv4).Data)
                Else
                    IPv6Ranges.Add(DirectCast(itm.FirstIP, SdnsIPv6).Data, DirectCast(itm.LastIP, SdnsIPv6).Data)
                End If
            Next
            IPv4Ranges.SortAndMerge()
            IPv6Ranges.SortAndMerge()
        End If
        If ip.IsIPv4 Then
            Return IPv4Ranges.Contains(DirectCast(ip, SdnsIPv4).Data)
        Else
            Return IPv6Ranges.Contains(DirectCast(ip, SdnsIPv6).Data)
        End If
    End Function
    Public Function ContainsSpecific(ByVal ip As SdnsIP) As Boolean
        Dim bs As Byte = ip.BitSize
        For Each itm In Items
            If itm.MaskSize = bs AndAlso itm.FirstIP = ip Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Writes entries separated by single spaces, the form AddFromString reads back.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sb As New System.Text.StringBuilder
        For Each itm In Items
            If sb.Length > 0 Then sb.Append(" "c)
            sb.Append(itm.ToString)
        Next
        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Splits on spaces and adds each token straight to Items. Tokens rejected by IPRange.TryParse
    ''' are skipped without error.
    ''' </summary>
    Public Sub AddFromString(ByVal s As String)
        IPv4Ranges = Nothing
        IPv6Ranges = Nothing
        s = s.Trim
        While s.Length > 0
            Dim i As Integer = s.IndexOf(" "c)
            ' The last token has no trailing space, so it takes the rest of the string.
            If i < 0 Then i = s.Length
            Dim ps As String = s.Substring(0, i)
            ' The Trim also swallows runs of spaces, so "a   b" yields the tokens "a" and "b" and
            ' never an empty one.
            s = s.Substring(i).Trim
            Dim r As IPRange
            If IPRange.TryParse(ps, r) Then Items.Add(r)
        End While
    End Sub
    Friend Shared Function FromString(ByVal s As String) As IPRangeList
        Dim l As New IPRangeList
        l.AddFromString(s)
        Return l
    End Function
    Public Function IndexOf(ByVal item As IPRange) As Integer Implements System.Collections.Generic.IList(Of IPRange).IndexOf
        Return Items.IndexOf(item)
    End Function
    Public Sub Insert(ByVal index As Integer, ByVal item As IPRange) Implements System.Collections.Generic.IList(Of IPRange).Insert
        IPv4Ranges = Nothing
        IPv6Ranges = Nothing
        Items.Insert(index, item)
    End Sub
    Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.Generic.IList(Of IPRange).RemoveAt
        IPv4Ranges = Nothing
        IPv6Ranges = Nothing
        Items.RemoveAt(index)
    End Sub
    ''' <summary>
    ''' Tests whether this exact range is an entry in the list, not whether it lies inside the
    ''' covered addresses.
    ''' </summary>
    Public Function Contains(ByVal item As IPRange) As Boolean Implements System.Collections.Generic.ICollection(Of IPRange).Contains
        Return Items.Contains(item)
    End Function
    Public Sub CopyTo(ByVal array() As IPRange, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of IPRange).CopyTo
        Items.CopyTo(array, arrayIndex)
    End Sub
    Public Function Remove(ByVal item As IPRange) As Boolean Implements System.Collections.Generic.ICollection(Of IPRange).Remove
        IPv4Ranges = Nothing
        IPv6Ranges = Nothing
        Return Items.Remove(item)
    End Function
    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of IPRange) Implements System.Collections.Generic.IEnumerable(Of IPRange).GetEnumerator
        Return Items.GetEnumerator
    End Function
    Private Function System_Collections_IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Items.GetEnumerator
    End Function
End Class
