Imports System.Net

''' <summary>
''' A list of IPRange entries whose address lookup uses sorted, merged copies built on demand. Every
''' method that changes Items sets IPv4Ranges and IPv6Ranges to Nothing, and Contains(SdnsIP)
''' rebuilds both from Items on its next call.
''' </summary>
Friend Class IPRangeList
    Implements IList(Of IPRange)

    Private Items As New List(Of IPRange)
    Private IPv4Ranges As RangeList(Of UInt32)
    Private IPv6Ranges As RangeList(Of WelviLix.SimpleDNS.UInt128)

    ''' <summary>
    ''' The ACL holds this same list instance, so later changes made through either are seen by
    ''' both. State is None for an empty list and Some otherwise, never All.
    ''' </summary>
    Public Function ToIPACL() As IPACL
        Return New IPACL With {.Items = Me, .State = If(Items.Count = 0, IPACL.StateEnum.None, IPACL.StateEnum.Some)}
    End Function

#Region "IList(Of IPRange) Members"

    Default Public Property Item(ByVal index As Integer) As IPRange Implements System.Collections.Generic.IList(Of IPRange).Item
        Get
            Return Items(index)
        End Get
        Set(ByVal value As IPRange)
            ' Entries cannot be replaced in place; RemoveAt followed by Insert does that and also
            ' resets the lookup caches.
            Throw New NotSupportedException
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

    ''' <summary>
    ''' Writes each entry as its ToString text (a bare address, ip/size or first-last), the same
    ''' forms IPRange.Parse reads in DeSerialize.
    ''' </summary>
    Public Function Serialize() As Json.Array
        Return (From itm In Items
            Select New Json.String(itm.ToString)).ToJsonArray
    End Function
    Public Shared Function DeSerialize(ByVal v As Json.Array) As IPRangeList
        Dim l As New IPRangeList
        ' Every element must be a Json.String, or DirectCast throws. A parse error from
        ' IPRange.Parse propagates. Entries loaded here skip the mask size check in Add.
        l.Items = (From x In v
                   Select IPRange.Parse(DirectCast(x, Json.String).Value)).ToList
        Return l
    End Function
    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of IPRange).Clear
        IPv4Ranges = Nothing
        IPv6Ranges = Nothing
        Items = New List(Of IPRange)
    End Sub

    Public Sub Add(ByVal item As IPRange) Implements System.Collections.Generic.ICollection(Of IPRange).Add
        IPv4Ranges = Nothing
        IPv6Ranges = Nothing
        ' Rejects only mask size 0; explicit ranges carry MaskSize 255 and pass. The caches are
        ' cleared before this check, so a rejected item still forces a rebuild on the next lookup.
        If item.MaskSize < 1 Then Throw New ArgumentException("Invalid IP range mask size")
        Items.Add(item)
    End Sub

    ''' <summary>
    ''' The IPRange constructor takes the ends from MaskFirst and MaskLast of ip at subNetSize, and
    ''' throws when the size exceeds the address's bit size.
    ''' </summary>
    Public Sub Add(ByVal ip As WelviLix.SimpleDNS.SdnsIP, ByVal subNetSize As Byte)
        Add(New IPRange(ip, subNetSize))
    End Sub

    Public Sub Add(ByVal ip As WelviLix.SimpleDNS.SdnsIP)
        Add(If(ip.IsIPv4, New IPRange(ip, 32), New IPRange(ip, 128)))
    End Sub

    Public Sub Add(ByVal ip As Net.IPAddress)
        Add(WelviLix.SimpleDNS.SdnsIP.FromIPAddress(ip))
    End Sub

    Public Function Contains(ByVal ip As WelviLix.SimpleDNS.SdnsIP) As Boolean
        If Items.Count = 0 Then Return False
        If IPv4Ranges Is Nothing Then
            IPv4Ranges = New RangeList(Of UInt32)
            IPv6Ranges = New RangeList(Of WelviLix.SimpleDNS.UInt128)
            For Each ipR In Items
                If ipR.FirstIP.IsIPv4 Then
                    IPv4Ranges.Add(CType(ipR.FirstIP, WelviLix.SimpleDNS.SdnsIPv4).Data,
                                   CType(ipR.LastIP, WelviLix.SimpleDNS.SdnsIPv4).Data)
                Else
                    IPv6Ranges.Add(CType(ipR.FirstIP, WelviLix.SimpleDNS.SdnsIPv6).Data,
                                   CType(ipR.LastIP, WelviLix.SimpleDNS.SdnsIPv6).Data)
                End If
            Next
            IPv4Ranges.SortAndMerge()
            IPv6Ranges.SortAndMerge()
        End If
        ' IPv4 addresses are searched only among IPv4 entries and IPv6 addresses only among IPv6
        ' entries.
        If ip.IsIPv4 Then
            Return IPv4Ranges.Contains(CType(ip, WelviLix.SimpleDNS.SdnsIPv4).Data)
        Else
            Return IPv6Ranges.Contains(CType(ip, WelviLix.SimpleDNS.SdnsIPv6).Data)
        End If
    End Function

    ''' <summary>
    ''' True only for an entry that is exactly this address with a full-length mask. A covering
    ''' subnet does not count, and neither does a first-last range with equal ends, since its
    ''' MaskSize is 255.
    ''' </summary>
    Public Function ContainsSpecific(ByVal ip As WelviLix.SimpleDNS.SdnsIP) As Boolean
        Dim mb = ip.BitSize
        For Each ipr In Items
            If ipr.MaskSize = mb AndAlso ipr.FirstIP = ip Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Joins entries with single spaces and gives an empty string for an empty list; AddFromString
    ''' reads this text back.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim r As New System.Text.StringBuilder
        For Each item As IPRange In Items
            If r.Length > 0 Then r.Append(" "c)
            r.Append(item.ToString)
        Next
        Return r.ToString
    End Function

    Public Sub AddFromString(ByVal s As String)
        IPv4Ranges = Nothing
        IPv6Ranges = Nothing
        s = s.Trim
        Do While s.Length > 0
            Dim i = s.IndexOf(" "c)
            If i < 0 Then i = s.Length
            Dim ss = s.Substring(0, i)
            s = s.Substring(i).Trim
            Dim ipsn As IPRange = Nothing
            If IPRange.TryParse(ss, ipsn) Then
                Items.Add(ipsn)
            End If
        Loop
    End Sub

    Friend Shared Function FromString(ByVal s As String) As IPRangeList
        Dim ipl As New IPRangeList
        ipl.AddFromString(s)
        Return ipl
    End Function

    Public Function IndexOf(ByVal item As IPRange) As Integer Implements System.Collections.Generic.IList(Of IPRange).IndexOf
        Throw New NotSupportedException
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
    ''' IPRange does not override Equals here, so this finds the same instance, not an equal range.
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

#End Region

End Class

''' <summary>
''' An access list whose State can override its entries: None matches nothing, All matches
''' everything, and only Some consults Items.
''' </summary>
Friend Class IPACL
    Inherits JhJsonMappable
    Friend Items As New IPRangeList
    Friend State As StateEnum = StateEnum.Some

    Public Overrides Sub JsonMap(ByVal m As JsonMapX.Mapper)
        ' Stores State as its enum name; Enum.Parse throws on a name outside StateEnum.
        m.MapString("State", State, Function(v) v.ToString(), Function(s) CType([Enum].Parse(GetType(StateEnum), s), StateEnum))
        m.Map("IPs", Items)
    End Sub

    Friend Enum StateEnum As Integer
        None = 0
        Some = 1
        All = 2
    End Enum

    Public Sub Clear()
        Items = New IPRangeList
        State = StateEnum.Some
    End Sub

    Public ReadOnly Property AllIn As Boolean
        Get
            Return State = StateEnum.All
        End Get
    End Property

    ''' <summary>
    ''' All wins over an empty list, while Some with no entries counts as None.
    ''' </summary>
    Public ReadOnly Property None As Boolean
        Get
            Select Case State
                Case StateEnum.None : Return True
                Case StateEnum.All : Return False
            End Select
            Return Items.Count = 0
        End Get
    End Property

    ''' <summary>
    ''' A mask size 0 entry switches the ACL to All instead of being stored, which keeps
    ''' IPRangeList.Add, which rejects that size, from throwing. Other entries are stored whatever
    ''' the State, but Contains ignores them unless State is Some.
    ''' </summary>
    Public Sub Add(ByVal item As IPRange)
        If item.MaskSize = 0 Then
            State = StateEnum.All
        Else
            Items.Add(item)
        End If
    End Sub

    Public Sub Add(ByVal ip As WelviLix.SimpleDNS.SdnsIP, ByVal subNetSize As Byte)
        Add(New IPRange(ip, subNetSize))
    End Sub

    Public Sub Add(ByVal ip As WelviLix.SimpleDNS.SdnsIP)
        Add(If(ip.IsIPv4, New IPRange(ip, 32), New IPRange(ip, 128)))
    End Sub

    Public Sub Add(ByVal ip As Net.IPAddress)
        Add(WelviLix.SimpleDNS.SdnsIP.FromIPAddress(ip))
    End Sub

    Public Function Contains(ByVal ip As WelviLix.SimpleDNS.SdnsIP) As Boolean
        If State <> StateEnum.Some Then Return State = StateEnum.All
        Return Items.Contains(ip)
    End Function

    ''' <summary>
    ''' Looks at Items only and ignores State.
    ''' </summary>
    Public Function ContainsSpecific(ByVal ip As WelviLix.SimpleDNS.SdnsIP) As Boolean
        Dim mb = ip.BitSize
        For Each ipr In Items
            If ipr.MaskSize = mb AndAlso ipr.FirstIP = ip Then Return True
        Next
        Return False
    End Function

    Public Overrides Function ToString() As String
        Dim r As New Text.StringBuilder
        Select Case State
            Case StateEnum.All : r.Append("*")
            Case StateEnum.None : r.Append("!")
            Case StateEnum.Some
                If Items.Count = 0 Then r.Append("!")
        End Select
        For Each item In Items
            If r.Length > 0 Then r.Append(" "c)
            r.Append(item.ToString)
        Next
        Return r.ToString
    End Function

    ''' <summary>
    ''' The tokens "*" and "!" set State, and a later one overrides an earlier one. Other tokens go
    ''' through IPRange.TryParse and Add, so unparseable tokens are skipped and a mask size 0 token
    ''' sets All.
    ''' </summary>
    Public Sub AddFromString(ByVal s As String)
        s = s.Trim
        Do While s.Length > 0
            Dim i = s.IndexOf(" "c)
            If i < 0 Then i = s.Length
            Dim ss = s.Substring(0, i)
            s = s.Substring(i).Trim
            If ss = "*" Then State = StateEnum.All
            If ss = "!" Then State = StateEnum.None
            Dim ipsn As IPRange = Nothing
            If IPRange.TryParse(ss, ipsn) Then
                Add(ipsn)
            End If
        Loop
    End Sub

    Friend Shared Function FromString(ByVal s As String) As IPACL
        Dim ipl As New IPACL
        ipl.AddFromString(s)
        Return ipl
    End Function

    Friend Sub SaveToXML(ByVal elem As Xml.XmlElement)
        Select Case State
            Case StateEnum.All : XmlAttributeHelper.SetBoolAttribute(elem, "all", True)
            Case StateEnum.None : XmlAttributeHelper.SetBoolAttribute(elem, "none", True)
            Case StateEnum.Some
                If Items.Count = 0 Then XmlAttributeHelper.SetBoolAttribute(elem, "none", True)
        End Select
        For Each item In Items
            ' IsSingleIP is tested first, so a full-length subnet and a first-last range with
            ' equal ends are both written as an ip element.
            If item.IsSingleIP Then
                XmlAttributeHelper.AppendChildElement(elem, "ip").InnerText = item.FirstIP.ToString
            ElseIf item.IsRange Then
                Dim e As Xml.XmlElement = XmlAttributeHelper.AppendChildElement(elem, "range")
                e.SetAttribute("from", item.FirstIP.ToString)
                e.SetAttribute("to", item.LastIP.ToString)
            Else
                Dim e As Xml.XmlElement = XmlAttributeHelper.AppendChildElement(elem, "subnet")
                e.SetAttribute("ip", item.FirstIP.ToString)
                XmlAttributeHelper.SetIntAttribute(e, "masksize", item.MaskSize)
            End If
        Next
    End Sub

    ''' <summary>
    ''' A missing element yields an empty ACL in State Some. Unknown child names are ignored, and a
    ''' subnet without masksize reads as 0 and so sets All through Add. Any exception ends the
    ''' reading with the entries read so far and skips the all and none attributes.
    ''' </summary>
    Friend Shared Function FromXML(ByVal elem As Xml.XmlElement) As IPACL
        Dim acl As New IPACL
        If elem Is Nothing Then Return acl
        Try
            For Each childNode In elem.ChildNodes
                If TypeOf childNode Is Xml.XmlElement Then
                    Dim childElem As Xml.XmlElement = CType(childNode, Xml.XmlElement)
                    Select Case childElem.Name
                        Case "ip"
                            acl.Add(New IPRange(WelviLix.SimpleDNS.SdnsIP.Parse(childElem.InnerText)))
                        Case "range"
                            acl.Add(New IPRange(WelviLix.SimpleDNS.SdnsIP.Parse(childElem.GetAttribute("from")),
                                                WelviLix.SimpleDNS.SdnsIP.Parse(childElem.GetAttribute("to"))))
                        Case "subnet"
                            acl.Add(New IPRange(WelviLix.SimpleDNS.SdnsIP.Parse(childElem.GetAttribute("ip")),
                                                CByte(XmlAttributeHelper.GetIntAttribute(childElem, "masksize", 0))))
                    End Select
                End If
            Next
            If XmlAttributeHelper.GetBoolAttribute(elem, "all", False) Then acl.State = StateEnum.All
            ' Read after the entries, so this overrides a State set by a mask size 0 subnet; when
            ' both attributes are true, none wins.
            If XmlAttributeHelper.GetBoolAttribute(elem, "none", False) Then acl.State = StateEnum.None
        Catch
        End Try
        Return acl
    End Function
End Class

''' <summary>
''' An address range in one of two forms: a prefix whose MaskSize runs from 0 to the address bit
''' size, with ends derived from the first address, or an explicit first-last range marked by
''' MaskSize 255.
''' </summary>
Friend Class IPRange
    Implements IComparable(Of IPRange)

    Friend ReadOnly FirstIP As WelviLix.SimpleDNS.SdnsIP
    Friend ReadOnly LastIP As WelviLix.SimpleDNS.SdnsIP
    Friend ReadOnly MaskSize As Byte

    ''' <summary>
    ''' True for a full-length prefix and for an explicit range whose ends are equal.
    ''' </summary>
    Public Function IsSingleIP() As Boolean
        Return FirstIP = LastIP
    End Function

    Public Function IsRange() As Boolean
        Return MaskSize = 255
    End Function

    Public Sub New(ByVal IP As WelviLix.SimpleDNS.SdnsIP)
        FirstIP = IP
        LastIP = IP
        MaskSize = IP.BitSize
    End Sub

    ''' <summary>
    ''' Throws when MaskSize exceeds the address's bit size. The stored ends come from MaskFirst and
    ''' MaskLast of the given address, not from the address itself.
    ''' </summary>
    Public Sub New(ByVal FirstIP As WelviLix.SimpleDNS.SdnsIP, ByVal MaskSize As Byte)
        If MaskSize < 0 Or MaskSize > FirstIP.BitSize Then Throw New ArgumentException("Invalid mask size")
        Me.FirstIP = FirstIP.MaskFirst(MaskSize)
        Me.LastIP = FirstIP.MaskLast(MaskSize)
        Me.MaskSize = MaskSize
    End Sub

    Public Sub New(ByVal FirstIP As Net.IPAddress, ByVal MaskSize As Byte)
        Me.New(WelviLix.SimpleDNS.SdnsIP.FromIPAddress(FirstIP), MaskSize)
    End Sub

    ''' <summary>
    ''' Neither the family nor the order of the ends is checked here; TryParse checks both before
    ''' calling.
    ''' </summary>
    Public Sub New(ByVal FirstIP As WelviLix.SimpleDNS.SdnsIP, ByVal LastIP As WelviLix.SimpleDNS.SdnsIP)
        Me.FirstIP = FirstIP
        Me.LastIP = LastIP
        Me.MaskSize = 255 'invalid
    End Sub

    ''' <summary>
    ''' Prints a full-length prefix as the bare address and other prefixes as ip/size. Explicit
    ''' ranges print as first-last, or as the bare address when the ends match.
    ''' </summary>
    Public Overrides Function ToString() As String
        If MaskSize < 255 Then
            If MaskSize = FirstIP.BitSize Then Return FirstIP.ToString
            Return FirstIP.ToString & "/" & MaskSize
        ElseIf FirstIP = LastIP Then
            Return FirstIP.ToString
        Else
            Return FirstIP.ToString & "-" & LastIP.ToString
        End If
    End Function

    Public Function Contains(ByVal IP As WelviLix.SimpleDNS.SdnsIP) As Boolean
        If FirstIP.CompareTo(IP) > 0 Then Return False
        Return LastIP.CompareTo(IP) >= 0
    End Function

    ''' <summary>
    ''' Tries ip/size first, then first-last, then a single address, and the separator must not be
    ''' the first character. The size must be a Byte no larger than the address's bit size, and a
    ''' range needs both ends in one family with first not above last.
    ''' </summary>
    Public Shared Function TryParse(ByVal s As String, ByRef ipsn As IPRange) As Boolean
        Dim i As Integer = s.IndexOf("/")
        If i > 0 Then
            Dim ip As WelviLix.SimpleDNS.SdnsIP = Nothing
            If Not WelviLix.SimpleDNS.SdnsIP.TryParse(s.Substring(0, i), ip) Then Return False
            Dim sn As Byte
            If Not Byte.TryParse(s.Substring(i + 1), sn) Then Return False
            If sn > ip.BitSize Then Return False
            ipsn = New IPRange(ip, sn)
            Return True
        Else
            i = s.IndexOf("-")
            If i > 0 Then
                Dim ip1, ip2 As WelviLix.SimpleDNS.SdnsIP
                If Not WelviLix.SimpleDNS.SdnsIP.TryParse(s.Substring(0, i), ip1) Then Return False
                If Not WelviLix.SimpleDNS.SdnsIP.TryParse(s.Substring(i + 1), ip2) Then Return False
                If ip1.AddressFamily <> ip2.AddressFamily Then Return False
                If ip1.CompareTo(ip2) > 0 Then Return False
                ipsn = New IPRange(ip1, ip2)
                Return True
            Else
                Dim ip As WelviLix.SimpleDNS.SdnsIP = Nothing
                If Not WelviLix.SimpleDNS.SdnsIP.TryParse(s, ip) Then Return False
                ipsn = New IPRange(ip)
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Throws an ArgumentException without a message for any text that TryParse rejects.
    ''' </summary>
    Public Shared Function Parse(ByVal s As String) As IPRange
        Dim ipsn As IPRange = Nothing
        If Not TryParse(s, ipsn) Then
            Throw New ArgumentException
        End If
        Return ipsn
    End Function

    ''' <summary>
    ''' Returns 0 whenever the two ranges share any address, so partly overlapping ranges compare as
    ''' equal; -1 and 1 mean wholly below and wholly above.
    ''' </summary>
    Public Function CompareTo(ByVal other As IPRange) As Integer Implements System.IComparable(Of IPRange).CompareTo
        If LastIP.CompareTo(other.FirstIP) < 0 Then Return -1
        If FirstIP.CompareTo(other.LastIP) > 0 Then Return 1
        Return 0
    End Function

    Public Function CompareToIP(ByVal ip As WelviLix.SimpleDNS.SdnsIP) As Integer
        If LastIP.CompareTo(ip) < 0 Then Return -1
        If FirstIP.CompareTo(ip) > 0 Then Return 1
        Return 0
    End Function

    Public ReadOnly Property _Debugger() As String
        Get
            Return ToString()
        End Get
    End Property

    Public Function MaskToIP() As WelviLix.SimpleDNS.SdnsIP
        If TypeOf FirstIP Is WelviLix.SimpleDNS.SdnsIPv4 Then
            Return New WelviLix.SimpleDNS.SdnsIPv4(UInt32.MaxValue).MaskFirst(MaskSize)
        Else
            Return New WelviLix.SimpleDNS.SdnsIPv6(
                UInt32.MaxValue, UInt32.MaxValue, UInt32.MaxValue, UInt32.MaxValue).MaskFirst(MaskSize)
        End If
    End Function

    Public Function Length() As Double
        If MaskSize = 255 Then
            Dim fb = FirstIP.GetBytes(), lb = LastIP.GetBytes()
            Dim n As Double = 0
            For k = 0 To fb.Length - 1
                n = n * 256 + (CInt(lb(k)) - CInt(fb(k)))
            Next
            Return n + 1
        End If
        Return 2 ^ CByte(FirstIP.BitSize - MaskSize)
    End Function

    ''' <summary>
    ''' Spans from the lower first address to the higher last address as an explicit range, so any
    ''' gap between two non-touching inputs is included.
    ''' </summary>
    Friend Shared Function Merge(ByVal a As IPRange, ByVal b As IPRange) As IPRange
        Dim f, l As WelviLix.SimpleDNS.SdnsIP
        If a.FirstIP.CompareTo(b.FirstIP) < 0 Then f = a.FirstIP Else f = b.FirstIP
        If a.LastIP.CompareTo(b.LastIP) > 0 Then l = a.LastIP Else l = b.LastIP
        Return New IPRange(f, l)
    End Function
End Class

''' <summary>
''' Sorted intervals with binary search. Add only appends, so SortAndMerge must run after the last
''' Add before Contains gives correct answers, as IPRangeList.Contains does.
''' </summary>
Friend Class RangeList(Of T As IComparable(Of T))
    Private _List As New List(Of Range)

    Private Structure Range
        Implements IComparable(Of Range)
        Friend First, Last As T

        ''' <summary>
        ''' Orders by First, then Last, so after Sort any range that can overlap the last kept one
        ''' comes directly after it.
        ''' </summary>
        Public Function CompareTo(ByVal other As Range) As Integer Implements IComparable(Of Range).CompareTo
            Dim i As Integer = First.CompareTo(other.First)
            If i <> 0 Then Return i
            Return Last.CompareTo(other.Last)
        End Function

        ''' <summary>
        ''' Returns -1 when the whole range lies below value, 1 when it lies above, and 0 when value
        ''' lies between First and Last inclusive.
        ''' </summary>
        Public Function CompareToValue(ByVal value As T) As Integer
            If Last.CompareTo(value) < 0 Then Return -1
            If First.CompareTo(value) > 0 Then Return 1
            Return 0
        End Function

        Friend Shared Function Merge(ByVal a As Range, ByVal b As Range) As Range
            Dim r As Range
            If a.First.CompareTo(b.First) < 0 Then r.First = a.First Else r.First = b.First
            If a.Last.CompareTo(b.Last) > 0 Then r.Last = a.Last Else r.Last = b.Last
            Return r
        End Function
    End Structure

    Public Sub New()
    End Sub

    Friend Sub Add(ByVal valueFrom As T, ByVal valueTo As T)
        Dim r As Range
        r.First = valueFrom
        r.Last = valueTo
        _List.Add(r)
    End Sub

    ''' <summary>
    ''' Sorts the ranges and joins those that overlap, which Contains needs.
    ''' </summary>
    Friend Sub SortAndMerge()
        _List.Sort()
        Dim merged As New List(Of Range)
        For Each r In _List
            ' Only the last merged range can overlap r, because the list is sorted by First.
            ' Ranges join only when they share a value, not when merely adjacent, so [1,5], [3,8],
            ' [9,10] become [1,8], [9,10].
            If merged.Count > 0 AndAlso r.First.CompareTo(merged(merged.Count - 1).Last) <= 0 Then
                merged(merged.Count - 1) = Range.Merge(merged(merged.Count - 1), r)
            Else
                merged.Add(r)
            End If
        Next
        _List = merged
    End Sub

    Friend Function Contains(ByVal value As T) As Boolean
        Dim i As Integer
        If _List.Count = 0 Then Return False

        Dim low As Integer = 0
        Dim high As Integer = _List.Count - 1

        ' Narrows to the first range whose Last is not below value, or to the last range if there
        ' is none. For [1,8], [9,10], [12,15] and value 11, i = 1 is below, so low becomes 2, and
        ' [12,15] does not contain 11.
        Do While low < high
            i = low + (high - low) \ 2
            If _List(i).CompareToValue(value) < 0 Then
                low = i + 1
            Else
                high = i
            End If
        Loop
        ' This one candidate decides the answer, which holds only because the ranges are sorted
        ' and disjoint after SortAndMerge.
        Return (_List(low).CompareToValue(value) = 0)
    End Function

End Class
