' Represents an SRV record: three 16-bit numbers (priority, weight and port) followed by a target
' name. The same data moves to and from wire buffers (ReadFrom, WriteTo, GetDataBytes) and
' master-file text (ParseFromText, ToMasterFileData), always in that field order.
Imports WelviLix.SimpleDNS

NotInheritable Class SrvRecord
    Inherits DnsRecord

    Friend ReadOnly Priority, Weight, Port As UShort
    Friend ReadOnly Target As DomName
    Friend Sub New(ByVal owner As DomName, ByVal ttl As Integer, ByVal priority As UShort, ByVal weight As UShort, ByVal port As UShort, ByVal target As DomName, Optional ByVal comment As String = "")
        MyBase.New(owner, DNSRecType.SRV, ttl, comment)
        Me.Priority = priority
        Me.Weight = weight
        Me.Port = port
        Me.Target = target
    End Sub

    ''' <summary>
    ''' Copies the SRV data unchanged under a new owner, TTL and comment.
    ''' </summary>
    Friend Overrides Function CloneWith(ByVal owner As DomName, ByVal ttl As Integer, ByVal comm As String) As DnsRecord
        Return New SrvRecord(owner, ttl, Priority, Weight, Port, Target, comm)
    End Function

    Friend Overrides Function ToDisplayString(ByVal Formatt As Boolean) As String
        Return "[" & Priority & ", " & Weight & ", " & Port & "] " & Target.ToString(Formatt)
    End Function

    ''' <summary>
    ''' Six bytes for the three 16-bit fields plus the target's encoded length. GetDataBytes
    ''' allocates exactly this many, with upper bound Length + 5.
    ''' </summary>
    Friend Overrides Function GetDataLength() As Integer
        Return Target.Length + 6
    End Function

    Friend Overrides Function GetDataBytes() As Byte()
        Dim d(Target.Length + 5) As Byte
        ArrayUtility.SetInt(d, 0, Priority)
        ArrayUtility.SetInt(d, 2, Weight)
        ArrayUtility.SetInt(d, 4, Port)
        Target.CopyBytesTo(d, 6)
        Return d
    End Function

    Protected Overrides Function ContentEquals(ByVal other As DnsRecord) As Boolean
        Dim x As SrvRecord = other
        If Priority <> x.Priority Then Return False
        If Weight <> x.Weight Then Return False
        If Port <> x.Port Then Return False
        Return Target = x.Target
    End Function

    Friend Shared Function ReadFrom(ByVal owner As DomName, ByVal ttl As Integer, ByVal buf As RecordReader, ByVal comm As String) As SrvRecord
        ' Seven bytes is the least that can hold three 16-bit fields and a name, since even the
        ' root name takes one byte.
        If buf.Remaining() < 7 Then Return Nothing
        Dim pri(2) As UShort
        For i = 0 To 2
            pri(i) = buf.ReadUInt16()
        Next
        Dim ta As DomName = Nothing
        If Not buf.TryReadDomain(ta, False) Then Return Nothing
        Return New SrvRecord(owner, ttl, pri(0), pri(1), pri(2), ta, comm)
    End Function

    Friend Overrides Function WriteTo(ByVal b As MessageBase) As Boolean
        Return b.TryWriteUInt16(Priority) AndAlso _
        b.TryWriteUInt16(Weight) AndAlso _
        b.TryWriteUInt16(Port) AndAlso _
        b.TryWriteName(Target, False)
    End Function

    Friend Shared Function ParseFromText(ByVal owner As DomName, ByVal ttl As Integer, ByVal args As RecordTools.LookupResult2, ByVal root As DomName) As SrvRecord
        Dim targ As DomName = Nothing
        Dim nn(2) As Integer
        For i = 0 To 2
            If Not args.NextInteger(nn(i)) Then Return Nothing
            ' Each number must fit a UShort before being narrowed in the constructor call. A
            ' failed read or an out-of-range value makes the whole result Nothing.
            If nn(i) < 0 OrElse nn(i) > 65535 Then Return Nothing
        Next
        If Not args.NextDomName(root, targ) Then Return Nothing
        Return New SrvRecord(owner, ttl, nn(0), nn(1), nn(2), targ, args.Comment())
    End Function

    Friend Overrides Function ToMasterFileData() As String
        ' Uses the same field order as the display form: "10 5 5060" followed by the target,
        ' against "[10, 5, 5060]" from ToDisplayString.
        Return Priority & " " & Weight & " " & Port & " " & Target.ToMFRecData()
    End Function
End Class
