' Keeps DHCP leases in memory and turns each one into a compact byte message and back. GetViewMsg
' and FromServiceMsg share one layout: a type byte of 2, the IPv4 address, a big-endian expiry in
' seconds since 1970, an alias flag, the hardware address with its length, then the ASCII client
' name. ClientID and Declined are not carried in the message. dhcpLeaseCol indexes the same lease
' objects twice: by IP in a SortedList and by client name in a sorted List. Add and RemoveAt must
' keep both indexes in step.
Imports WelviLix.SimpleDNS, System.Text

Friend Class dhcpLease
    Friend IPAddr As SdnsIPv4
    Friend Expires As DateTime  'UtcNow
    Public ClientName As String
    Public ClientID As ByteLabel
    Public HWAddr As ByteLabel
    Public IsAlias As Boolean
    Public Declined As Boolean

    Class CompareExpire
        Implements IComparer(Of dhcpLease)
        Public Function Compare(x As dhcpLease, y As dhcpLease) As Integer Implements System.Collections.Generic.IComparer(Of dhcpLease).Compare
            Return x.Expires.CompareTo(y.Expires)
        End Function
    End Class

    Public Function HasExpired() As Boolean
        Return Expires <= DateTime.UtcNow
    End Function

    Friend Function GetViewMsg() As Byte()
        Dim bName = Encoding.ASCII.GetBytes(ClientName)
        ' VB sizes arrays by upper bound, so this holds exactly 11 + hardware + name bytes. For
        ' example, a 6-byte hardware address and the name "pc1" give 20 bytes, with the name
        ' starting at offset 17.
        Dim res(10 + bName.Length + HWAddr.Length()) As Byte
        res(0) = 2
        IPAddr.GetBytes().CopyTo(res, 1)
        Dim sec As UInt32
        ' DateTime.MaxValue marks a lease that never expires and is sent as all ones, which
        ' FromServiceMsg maps back.
        If Expires = DateTime.MaxValue Then
            sec = &HFFFFFFFFUI
        Else
            sec = CUInt(Expires.Subtract(#1/1/1970#).TotalSeconds)
        End If
        res(5) = CType(sec >> 24, Byte)
        res(6) = CType((sec >> 16) And 255, Byte)
        res(7) = CType((sec >> 8) And 255, Byte)
        res(8) = CType(sec And 255, Byte)
        res(9) = CType(If(IsAlias, 1, 0), Byte)
        res(10) = CType(HWAddr.Length, Byte)
        HWAddr.CopyBytesTo(res, 11)
        bName.CopyTo(res, 11 + HWAddr.Length)
        Return res
    End Function

    Public Shared Function FromServiceMsg(msg() As Byte) As dhcpLease
        Dim Lease As New dhcpLease
        Lease.IPAddr = CType(SdnsIP.FromBytes(msg, 1, 4), SdnsIPv4)
        ' The four expiry bytes are rebuilt most significant first, matching how GetViewMsg wrote
        ' them.
        Dim sec As UInt32 = CType(msg(5), UInt32) << 24 Or CUInt(msg(6)) << 16 Or CUInt(msg(7)) << 8 Or CUInt(msg(8))
        If sec = &HFFFFFFFFUI Then
            Lease.Expires = DateTime.MaxValue
        Else
            Lease.Expires = #1/1/1970#.AddSeconds(sec)
        End If
        Lease.IsAlias = (msg(9) = 1)
        Lease.HWAddr = ByteLabel.FromBytes(msg, 11, CInt(msg(10)))
        ' The name takes every byte after the hardware address, so the message length alone sets
        ' where it ends.
        Lease.ClientName = Encoding.ASCII.GetString(msg, 11 + CInt(msg(10)), msg.Length - 11 - CInt(msg(10)))
        Return Lease
    End Function

End Class

Friend Class dhcpLeaseCol
    Implements IEnumerable(Of dhcpLease)

    ''' <summary>
    ''' SortedList.Add throws on a duplicate IP, so one address holds at most one lease.
    ''' </summary>
    Dim byIP As New SortedList(Of SdnsIPv4, dhcpLease)
    Dim byName As New List(Of dhcpLease)

    Public Sub Add(lease As dhcpLease)
        byIP.Add(lease.IPAddr, lease)
        If byName.Count = 0 Then
            byName.Add(lease)
            Return
        End If
        'find insertion point to keep byName sorted by name
        Dim lo As Integer = 0
        Dim hi As Integer = byName.Count - 1
        ' Upper-bound search: equal names are inserted after existing ones. For [a,b,b,c],
        ' inserting b lands at index 3, while inserting d ends with lo=3, passes the check below,
        ' and appends at 4.
        While (lo < hi)
            Dim med As Integer = lo + ((hi - lo) >> 1)
            If lease.ClientName.CompareTo(byName(med).ClientName) < 0 Then
                hi = med
            Else
                lo = med + 1
            End If
        End While
        If lease.ClientName.CompareTo(byName(lo).ClientName) >= 0 Then
            lo += 1
        End If
        byName.Insert(lo, lease)
    End Sub

    Public Sub Remove(ip As SdnsIPv4)
        Dim idx = byIP.IndexOfKey(ip)
        If idx >= 0 Then RemoveAt(idx)
    End Sub

    Public Sub RemoveAt(index As Integer)
        Dim name = byIP.Values(index).ClientName
        Dim idx = FindFirstNamed(name)
        ' Several leases may share a name, so the scan moves forward from the first match to this
        ' exact object by reference.
        While byName(idx) IsNot byIP.Values(index)
            idx += 1
        End While
        byName.RemoveAt(idx)
        byIP.RemoveAt(index)
    End Sub

    Public Function TryGetValue(ip As SdnsIPv4, ByRef lease As dhcpLease) As Boolean
        Return byIP.TryGetValue(ip, lease)
    End Function

    Public Function FindFirstNamed(Name As String) As Integer
        If byName.Count = 0 Then Return -1
        Dim lo As Integer = 0
        Dim hi As Integer = byName.Count - 1
        ' Lower-bound search, so the first of several equal names is returned.
        While (lo < hi)
            Dim med As Integer = lo + ((hi - lo) >> 1)
            If Name.CompareTo(byName(med).ClientName) <= 0 Then
                hi = med
            Else
                lo = med + 1
            End If
        End While
        If Name.CompareTo(byName(lo).ClientName) = 0 Then
            Return lo
        Else
            Return -1
        End If
    End Function

    Public Function Count() As Integer
        Return byIP.Count
    End Function

    ''' <summary>
    ''' Index follows IP order, not name order.
    ''' </summary>
    Public Function Item(index As Integer) As dhcpLease
        Return byIP.Values(index)
    End Function

    Public Function ItemByNameIdx(index As Integer) As dhcpLease
        Return byName(index)
    End Function

    Public Function GetEnumerator1() As IEnumerator Implements Collections.IEnumerable.GetEnumerator
        Return byIP.Values.GetEnumerator
    End Function

    ''' <summary>
    ''' Enumeration yields leases in IP order.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of dhcpLease) Implements System.Collections.Generic.IEnumerable(Of dhcpLease).GetEnumerator
        Return byIP.Values.GetEnumerator
    End Function

End Class
