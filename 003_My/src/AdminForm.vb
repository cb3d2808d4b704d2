' Builds IP allow and deny lists from address ranges. IPRangeList stores IPRange items and answers
' address lookups, and IPACL wraps such a list with a State that can match every address or no
' address regardless of the items. A lookup goes from IPACL.Contains to IPRangeList.Contains,
' which lazily turns the items into per-family numeric RangeLists, runs SortAndMerge on them and
' binary-searches. Every mutating list method clears those tables so the next lookup rebuilds
' them. Both classes read and write a space-separated text form through AddFromString and
' ToString, and IPACL also saves to and loads from an XML element with all and none flags and ip,
' range and subnet children.
Imports WelviLix.SimpleDNS

Friend Class IPRangeList
    Implements IList(Of IPRange)

    ''' <summary>
    ''' Holds ranges in insertion order; duplicates and overlapping ranges are kept as given.
    ''' </summary>
    Private Items As New List(Of IPRange)

    Public Function ToIPACL() As IPACL
        ' The ACL receives this very list, not a copy, so later changes to the list show through
        ' the ACL. Its State is fixed from the count at this moment, so an empty list gives None,
        ' and the ACL keeps matching nothing even if items are added afterwards.
        Return New IPACL With {.Items = Me, .State = If(Items.Count = 0, IPACL.StateEnum.None, IPACL.StateEnum.Some)}
    End Function

    Public Property Item(index As Integer) As IPRange Implements IList(Of IPRange).Item
        Get
            Return Items(index)
        End Get
        Set(value As IPRange)
            Throw New NotImplementedException
        End Set
    End Property

    Public ReadOnly Property Count As Integer Implements ICollection(Of IPRange).Count
        Get
            Return Items.Count
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of IPRange).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Public Sub Clear() Implements ICollection(Of IPRange).Clear
        ' Drops the lookup tables so the next Contains rebuilds them from the new, empty Items.
        IPv4Ranges = Nothing
        IPv6Ranges = Nothing
        Items = New List(Of IPRange)
    End Sub

    Public Sub Add(item As IPRange) Implements ICollection(Of IPRange).Add
        IPv4Ranges = Nothing
        IPv6Ranges = Nothing
        ' A zero-length mask is refused here. IPACL.Add catches mask 0 first and turns it into its
        ' All state.
        If item.MaskSize < 1 Then Throw New ArgumentException("Invalid IP range mask size")
        Items.Add(item)
    End Sub

    Public Sub Add(ip As SdnsIP, subNetSize As Byte)
        Add(New IPRange(ip, subNetSize))
    End Sub

    ''' <summary>
    ''' A single address is stored as a full-width subnet (/32 or /128), which is the shape
    ''' ContainsSpecific looks for.
    ''' </summary>
    Public Sub Add(ip As SdnsIP)
        If ip.IsIPv4 Then
            Add(New IPRange(ip, 32))
        Else
            Add(New IPRange(ip, 128))
        End If
    End Sub

    Public Sub Add(ip As Net.IPAddress)
        Add(SdnsIP.FromIPAddress(ip))
    End Sub

    ''' <summary>
    ''' Lookup tables derived from Items, where Nothing means stale. Every mutator resets both
    ''' together, and Contains tests only IPv4Ranges to decide whether to rebuild.
    ''' </summary>
    Private IPv4Ranges As RangeList(Of UInt32)
    Private IPv6Ranges As RangeList(Of UInt128)

    Public Function Contains(ip As SdnsIP) As Boolean
        ' An empty list answers False without building the tables.
        If Items.Count = 0 Then Return False
        If IPv4Ranges Is Nothing Then
            IPv4Ranges = New RangeList(Of UInt32)
            IPv6Ranges = New RangeList(Of UInt128)
            For Each item As IPRange In Items
                ' Each item goes into the table for its own family. The casts rely on IPv4
                ' addresses being SdnsIPv4 and all others SdnsIPv6, whose Data holds the numeric
                ' address.
                If item.FirstIP.IsIPv4 Then
                    IPv4Ranges.Add(DirectCast(item.FirstIP, SdnsIPv4).Data, DirectCast(item.LastIP, SdnsIPv4).Data)
                Else
                    IPv6Ranges.Add(DirectCast(item.FirstIP, SdnsIPv6).Data, DirectCast(item.LastIP, SdnsIPv6).Data)
                End If
            Next
            ' SortAndMerge runs once after the build, before any search, because the binary search
            ' in RangeList.Contains needs ordered input.
            IPv4Ranges.SortAndMerge()
            IPv6Ranges.SortAndMerge()
        End If
        If ip.IsIPv4 Then
            Return IPv4Ranges.Contains(DirectCast(ip, SdnsIPv4).Data)
        Else
            Return IPv6Ranges.Contains(DirectCast(ip, SdnsIPv6).Data)
        End If
    End Function

    ''' <summary>
    ''' Matches only an entry that is exactly this one address: its mask equals the address width
    ''' (32 or 128) and it has the same first address. A subnet or range that merely covers the
    ''' address does not count, and a first-to-last range has MaskSize 255, so it never matches.
    ''' </summary>
    Public Function ContainsSpecific(ip As SdnsIP) As Boolean
        Dim mask As Byte = ip.BitSize
        For Each item As IPRange In Items
            If item.MaskSize = mask AndAlso item.FirstIP = ip Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Joins items with single spaces, which is the format AddFromString reads back.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sb As New Text.StringBuilder
        For Each it In Items
            If sb.Length > 0 Then sb.Append(" "c)
            sb.Append(it.ToString)
        Next
        Return sb.ToString
    End Function

    Public Sub AddFromString(s As String)
        IPv4Ranges = Nothing
        IPv6Ranges = Nothing
        s = s.Trim
        While s.Length > 0
            Dim i As Integer = s.IndexOf(" "c)
            If i < 0 Then i = s.Length
            Dim st As String = s.Substring(0, i)
            s = s.Substring(i).Trim
            Dim item As IPRange
            If IPRange.TryParse(st, item) Then
                Items.Add(item)
            End If
        End While
    End Sub

    Friend Shared Function FromString(s As String) As IPRangeList
        Dim rv As New IPRangeList
        rv.AddFromString(s)
        Return rv
    End Function

    Public Function IndexOf(item As IPRange) As Integer Implements IList(Of IPRange).IndexOf
        Throw New NotImplementedException
    End Function

    Public Sub Insert(index As Integer, item As IPRange) Implements IList(Of IPRange).Insert
        IPv4Ranges = Nothing
        IPv6Ranges = Nothing
        Items.Insert(index, item)
    End Sub

    Public Sub RemoveAt(index As Integer) Implements IList(Of IPRange).RemoveAt
        IPv4Ranges = Nothing
        IPv6Ranges = Nothing
        Items.RemoveAt(index)
    End Sub

    ''' <summary>
    ''' Unlike Contains(SdnsIP), this looks for an equal IPRange object. IPRange does not override
    ''' Equals, so equality here means the same instance.
    ''' </summary>
    Public Function Contains(item As IPRange) As Boolean Implements ICollection(Of IPRange).Contains
        Return Items.Contains(item)
    End Function

    Public Sub CopyTo(array() As IPRange, arrayIndex As Integer) Implements ICollection(Of IPRange).CopyTo
        Items.CopyTo(array, arrayIndex)
    End Sub

    Public Function Remove(item As IPRange) As Boolean Implements ICollection(Of IPRange).Remove
        IPv4Ranges = Nothing
        IPv6Ranges = Nothing
        Return Items.Remove(item)
    End Function

    Public Function GetEnumerator() As IEnumerator(Of IPRange) Implements IEnumerable(Of IPRange).GetEnumerator
        Return Items.GetEnumerator()
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Items.GetEnumerator()
    End Function

End Class

''' <summary>
''' State decides first: All matches every address, None matches none, and Some defers to Items.
''' </summary>
Friend Class IPACL
    Friend Items As IPRangeList
    Friend State As StateEnum

    Friend Enum StateEnum
        None
        Some
        All
    End Enum

    ''' <summary>
    ''' A new ACL starts as Some with no items, which the None property and ToString both treat as
    ''' matching nothing.
    ''' </summary>
    Public Sub New()
        Items = New IPRangeList
        State = StateEnum.Some
    End Sub

    Public Sub Clear()
        Items = New IPRangeList
        State = StateEnum.Some
    End Sub

    Public ReadOnly Property AllIn As Boolean
        Get
            Return (State = StateEnum.All)
        End Get
    End Property

    ''' <summary>
    ''' Some with an empty Items also reports None, so an explicit None and an empty list look the
    ''' same to callers.
    ''' </summary>
    Public ReadOnly Property None As Boolean
        Get
            Select Case State
                Case StateEnum.None
                    Return True
                Case StateEnum.All
                    Return False
                Case Else
                    Return (Items.Count = 0)
            End Select
        End Get
    End Property

    Public Sub Add(item As IPRange)
        ' A /0 mask covers every address, so it switches the ACL to All instead of being stored.
        ' This also keeps it away from IPRangeList.Add, which rejects masks below 1.
        If item.MaskSize = 0 Then
            State = StateEnum.All
        Else
            Items.Add(item)
        End If
    End Sub

    Public Sub Add(ip As SdnsIP, subNetSize As Byte)
        Add(New IPRange(ip, subNetSize))
    End Sub

    Public Sub Add(ip As SdnsIP)
        If ip.IsIPv4 Then
            Add(New IPRange(ip, 32))
        Else
            Add(New IPRange(ip, 128))
        End If
    End Sub

    Public Sub Add(ip As Net.IPAddress)
        Add(SdnsIP.FromIPAddress(ip))
    End Sub

    Public Function Contains(ip As SdnsIP) As Boolean
        Select Case State
            Case StateEnum.All
                Return True
            Case StateEnum.None
                Return False
            Case Else
                Return Items.Contains(ip)
        End Select
    End Function

    ''' <summary>
    ''' Same exact-address rule as IPRangeList.ContainsSpecific, and it ignores State.
    ''' </summary>
    Public Function ContainsSpecific(ip As SdnsIP) As Boolean
        Dim mask As Byte = ip.BitSize
        For Each item In Items
            If item.MaskSize = mask AndAlso item.FirstIP = ip Then Return True
        Next
        Return False
    End Function

    Public Overrides Function ToString() As String
        Dim sb As New Text.StringBuilder
        Select Case State
            Case StateEnum.All
                sb.Append("*"c)
            Case StateEnum.None
                sb.Append("!"c)
            Case StateEnum.Some
                If Items.Count = 0 Then sb.Append("!"c)
        End Select
        For Each it In Items
            If sb.Length > 0 Then sb.Append(" "c)
            sb.Append(it.ToString)
        Next
        Return sb.ToString
    End Function

    Public Sub AddFromString(s As String)
        s = s.Trim
        While s.Length > 0
            Dim i As Integer = s.IndexOf(" "c)
            If i < 0 Then i = s.Length
            Dim st As String = s.Substring(0, i)
            s = s.Substring(i).Trim
            ' Markers set State, and the last marker in the string wins. Items are added whatever
            ' the State is.
            If st = "*" Then State = StateEnum.All
            If st = "!" Then State = StateEnum.None
            Dim item As IPRange
            If IPRange.TryParse(st, item) Then
                Add(item)
            End If
        End While
    End Sub

    Friend Shared Function FromString(s As String) As IPACL
        Dim rv As New IPACL
        rv.AddFromString(s)
        Return rv
    End Function

    ''' <summary>
    ''' Writes the state as an all or none attribute, using the same empty-Some-means-none rule as
    ''' ToString, then one child element per item.
    ''' </summary>
    Friend Sub SaveToXML(elem As Xml.XmlElement)
        Select Case State
            Case StateEnum.All
                XmlAttributeHelper.SetBoolAttribute(elem, "all", True)
            Case StateEnum.None
                XmlAttributeHelper.SetBoolAttribute(elem, "none", True)
            Case StateEnum.Some
                If Items.Count = 0 Then XmlAttributeHelper.SetBoolAttribute(elem, "none", True)
        End Select
        For Each item In Items
            ' Single addresses are tested first, so a range or subnet that covers one address is
            ' written as a plain ip element.
            If item.IsSingleIP Then
                XmlAttributeHelper.AppendChildElement(elem, "ip").InnerText = item.FirstIP.ToString
            Else
                If item.IsRange Then
                    Dim child As Xml.XmlElement = XmlAttributeHelper.AppendChildElement(elem, "range")
                    child.SetAttribute("from", item.FirstIP.ToString)
                    child.SetAttribute("to", item.LastIP.ToString)
                Else
                    Dim child As Xml.XmlElement = XmlAttributeHelper.AppendChildElement(elem, "subnet")
                    child.SetAttribute("ip", item.FirstIP.ToString)
                    XmlAttributeHelper.SetIntAttribute(child, "masksize", item.MaskSize)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Children are read before the flags. If both all and none are set, none wins because it is
    ''' applied last.
    ''' </summary>
    Friend Shared Function FromXML(elem As Xml.XmlElement) As IPACL
        Dim rv As New IPACL
        If elem IsNot Nothing Then
            ' Any exception ends the reading, for example an address that fails to parse or a
            ' masksize above 255 in CByte. Items already added are kept, the all and none flags
            ' are not applied, and the partly filled ACL is returned.
            Try
                For Each c In elem.ChildNodes
                    If TypeOf c Is Xml.XmlElement Then
                        Dim ce As Xml.XmlElement = DirectCast(c, Xml.XmlElement)
                        Select Case ce.Name
                            Case "ip"
                                rv.Add(New IPRange(SdnsIP.Parse(ce.InnerText)))
                            Case "range"
                                rv.Add(New IPRange(SdnsIP.Parse(ce.GetAttribute("from")), SdnsIP.Parse(ce.GetAttribute("to"))))
                            Case "subnet"
                                ' A missing masksize reads as 0, which Add turns into the All
                                ' state.
                                rv.Add(New IPRange(SdnsIP.Parse(ce.GetAttribute("ip")), CByte(XmlAttributeHelper.GetIntAttribute(ce, "masksize", 0))))
                        End Select
                    End If
                Next

                If XmlAttributeHelper.GetBoolAttribute(elem, "all", False) Then rv.State = StateEnum.All
                If XmlAttributeHelper.GetBoolAttribute(elem, "none", False) Then rv.State = StateEnum.None
            Catch
            End Try
        End If
        Return rv
    End Function

End Class
