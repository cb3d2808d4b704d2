' Keeps a list of address prefixes and answers whether an IP address falls inside any of them.
' Lookups use two range indexes, one for IPv4 and one for IPv6, built from the list on the first
' ContainsAddress call. Each method that changes the list sets both indexes to Nothing, so the
' next lookup rebuilds them. Entries can be added one at a time, as host entries with full-length
' masks, or parsed from space-separated text. A module at the end exposes the application's
' default settings object.
Imports WelviLix.SimpleDNS

#Region " IpRangeList "

Friend NotInheritable Class IpRangeList
    Implements IList(Of AddressSpec)

    ''' <summary>
    ''' The list is the only source of truth; the two indexes below are caches derived from it.
    ''' </summary>
    Private vals As New List(Of AddressSpec)
    ''' <summary>
    ''' Nothing here means the cache is stale. Both fields are always cleared together, so
    ''' ContainsAddress only needs to test this one.
    ''' </summary>
    Private ip4map As RangeIndex(Of UInt32)
    Private ip6map As RangeIndex(Of UInt128)

    Public Function ToRangeSpec() As RangeSpec
        Return New RangeSpec() With {
            .RV = Me,
            .Mode = If(vals.Count = 0, RangeSpec.RangeSpecState.Single, RangeSpec.RangeSpecState.Multi)
        }
    End Function

    Public Property Item(ByVal index As Integer) As AddressSpec Implements IList(Of AddressSpec).Item
        Get
            Return vals(index)
        End Get
        Set(ByVal value As AddressSpec)
            Throw New NotImplementedException
        End Set
    End Property

    Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of AddressSpec).Count
        Get
            Return vals.Count
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of AddressSpec).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Public Sub Clear() Implements ICollection(Of AddressSpec).Clear
        ip4map = Nothing
        ip6map = Nothing
        vals = New List(Of AddressSpec)
    End Sub

    Public Sub Add(ByVal Item As AddressSpec) Implements System.Collections.Generic.ICollection(Of AddressSpec).Add
        ip4map = Nothing
        ip6map = Nothing
        ' The caches are cleared before the check, so a rejected item still forces a rebuild on
        ' the next lookup.
        If Item.BitLen < 1 Then Throw New ArgumentException(StringTable.Get(-1683171633))
        vals.Add(Item)
    End Sub

    Public Sub AddPrefix(ByVal IPAddr As SdnsIP, ByVal MaskLen As Byte)
        Add(New AddressSpec(IPAddr, MaskLen))
    End Sub

    ''' <summary>
    ''' A host entry is a full-length prefix, 32 bits for IPv4 and 128 otherwise, so it matches
    ''' exactly one address.
    ''' </summary>
    Public Sub AddHost(ByVal IPAddr As SdnsIP)
        If IPAddr.IsIPv4() Then
            Add(New AddressSpec(IPAddr, 32))
        Else
            Add(New AddressSpec(IPAddr, 128))
        End If
    End Sub

    Public Sub AddHost(ByVal System_NetIP As System.Net.IPAddress)
        AddHost(SdnsIP.FromIPAddress(System_NetIP))
    End Sub

    ''' <summary>
    ''' An empty list answers False without building anything. Otherwise both indexes are rebuilt
    ''' from every entry if the cache was cleared, and then the query is answered.
    ''' </summary>
    Public Function ContainsAddress(ByVal IPAddr As SdnsIP) As Boolean
        If vals.Count = 0 Then Return False
        If ip4map Is Nothing Then
            ip4map = New RangeIndex(Of UInt32)
            ip6map = New RangeIndex(Of UInt128)
            For Each rv As AddressSpec In vals
                If rv.IPAddr.IsIPv4() Then
                    ' Entries are split by the family of their address, and the address and mask
                    ' are passed as raw integer data. The DirectCast assumes an IPv4 entry holds
                    ' SdnsIPv4 values for both address and mask.
                    ip4map.Add(DirectCast(rv.IPAddr, SdnsIPv4).Data, DirectCast(rv.Mask, SdnsIPv4).Data)
                Else
                    ip6map.Add(DirectCast(rv.IPAddr, SdnsIPv6).Data, DirectCast(rv.Mask, SdnsIPv6).Data)
                End If
            Next
            ' Compute runs once, after all entries are added and before any ContainsIP call.
            ip4map.Compute()
            ip6map.Compute()
        End If
        ' The query goes only to the index for its own family, so an IPv4 address can never match
        ' an IPv6 prefix.
        If IPAddr.IsIPv4() Then
            Return ip4map.ContainsIP(DirectCast(IPAddr, SdnsIPv4).Data)
        Else
            Return ip6map.ContainsIP(DirectCast(IPAddr, SdnsIPv6).Data)
        End If
    End Function

    ''' <summary>
    ''' An entry counts only if its prefix length equals spec.BitSize() and its address equals spec.
    ''' A shorter prefix that merely covers the address is not a match; ContainsAddress answers
    ''' coverage.
    ''' </summary>
    Public Function ContainsExact(ByVal spec As SdnsIP) As Boolean
        Dim specType As Byte = spec.BitSize()
        For Each val As AddressSpec In vals
            If val.BitLen = specType AndAlso val.IPAddr = spec Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Entries are joined with single spaces, the same separator ParseRanges splits on.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sb As New System.Text.StringBuilder
        For Each v As AddressSpec In vals
            If sb.Length > 0 Then sb.Append(" "c)
            sb.Append(v.ToString)
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' New entries are appended to the ones already present. Tokens that AddressSpec.TryParse
    ''' rejects are skipped. Trimming the remainder after each cut lets runs of spaces act as one
    ''' separator.
    ''' </summary>
    Public Sub ParseRanges(ByVal str As String)
        ip4map = Nothing
        ip6map = Nothing
        str = str.Trim()
        While str.Length > 0
            Dim spc As Integer = str.IndexOf(" "c)
            ' With no space left, the whole remainder is the last token, and the remainder becomes
            ' empty, which ends the loop.
            If spc < 0 Then spc = str.Length
            Dim sub1 As String = str.Substring(0, spc)
            str = str.Substring(spc).Trim()
            Dim v As AddressSpec
            If AddressSpec.TryParse(sub1, v) Then
                vals.Add(v)
            End If
        End While
    End Sub

    Friend Shared Function Parse(ByVal str As String) As IpRangeList
        Dim rv As New IpRangeList
        rv.ParseRanges(str)
        Return rv
    End Function

    Public Function IndexOf(ByVal item As AddressSpec) As Integer Implements System.Collections.Generic.IList(Of AddressSpec).IndexOf
        Throw New NotImplementedException
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal item As AddressSpec) Implements System.Collections.Generic.IList(Of AddressSpec).Insert
        ' Like every other change to the list, this drops both indexes so the next lookup rebuilds
        ' them.
        ip4map = Nothing
        ip6map = Nothing
        vals.Insert(index, item)
    End Sub

    Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.Generic.IList(Of AddressSpec).RemoveAt
        ip4map = Nothing
        ip6map = Nothing
        vals.RemoveAt(index)
    End Sub

    Public Function Contains(ByVal item As AddressSpec) As Boolean Implements System.Collections.Generic.ICollection(Of AddressSpec).Contains
        Return vals.Contains(item)
    End Function

    Public Sub CopyTo(ByVal array() As AddressSpec, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of AddressSpec).CopyTo
        vals.CopyTo(array, arrayIndex)
    End Sub

    Public Function Remove(ByVal item As AddressSpec) As Boolean Implements System.Collections.Generic.ICollection(Of AddressSpec).Remove
        ip4map = Nothing
        ip6map = Nothing
        Return vals.Remove(item)
    End Function

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of AddressSpec) Implements System.Collections.Generic.IEnumerable(Of AddressSpec).GetEnumerator
        Return vals.GetEnumerator()
    End Function

    Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return vals.GetEnumerator()
    End Function

End Class

#End Region

''' <summary>
''' HideModuleName lets callers write Settings without the module name. The property returns
''' My.MySettings.GetDefault().
''' </summary>
<Global.System.Diagnostics.DebuggerNonUserCode()> _
<HideModuleName()> _
Friend Module SettingsAccessor

    <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
    Friend ReadOnly Property Settings() As Global.My.MySettings
        Get
            Return Global.My.MySettings.GetDefault()
        End Get
    End Property

End Module
