Imports System.Reflection
Imports System.Windows.Forms
Imports WelviLix.SimpleDNS

' Helpers for the client parts' tests: record data and DNS messages made with the clients' own
' record classes and builder, cache snapshots, and access to the two parts' forms (both parts
' have a frmMain, so the tests reach each through its assembly).
Friend Module ClientTestKit

    Friend Const Flags As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static

    ''' <summary>RDATA of a record given in its text fields, through the record class's own parser.</summary>
    Friend Function RData(type As DNSRecType, ParamArray fields As String()) As Byte()
        ' The tests also see the server's DnsRecord (VB names ignore case), so DNSRecord.CreateNew is
        ' reached through a subclass of the client's record base.
        Dim r = DNSRec_Unknown.CreateNew(DomName.Root, type)
        Xunit.Assert.True(r.TryParseStringData(fields))
        Return r.GetDataCanonical()
    End Function

    Friend Function Hex(s As String) As Byte()
        Dim b As Byte() = Nothing
        Xunit.Assert.True(DNSUtil.TryParseHex(s, b))
        Return b
    End Function

    ''' <summary>One resource record: name, type, class IN, TTL, RDATA.</summary>
    Friend Function RR(name As String, type As DNSRecType, ttl As Integer, data As Byte()) As Byte()
        Dim b As New BABuilder
        b.AppendDomName(DomName.Parse(name))
        b.AppendNum(CUShort(type))
        b.AppendNum(CUShort(1))
        b.AppendNum(ttl)
        b.AppendNum(CUShort(data.Length))
        b.Append(data)
        Return b.ToBytes()
    End Function

    ''' <summary>
    ''' A response to a query made by DNSPacketBuilder: the builder's header and question with the
    ''' response flags and section counts set, then the records.
    ''' </summary>
    Friend Function Response(id As Integer, qName As String, qType As DNSRecType, rcode As DNSUtil.DNSRCode,
                             answers As Byte()(), Optional authority As Byte()() = Nothing, Optional additional As Byte()() = Nothing) As Byte()
        DNSPacketBuilder.Prep(CUShort(id), DomName.Parse(qName), qType, 1,
                              DNSPacketBuilder.HdrFlag.Response Or DNSPacketBuilder.HdrFlag.AA Or DNSPacketBuilder.HdrFlag.RD Or DNSPacketBuilder.HdrFlag.RA,
                              DNSUtil.DNSOpCode.Query, rcode)
        Dim b As New BABuilder
        b.Append(DNSPacketBuilder.GetBytes())
        Dim secs = {answers, If(authority, {}), If(additional, {})}
        For Each sec In secs
            For Each r In sec
                b.Append(r)
            Next
        Next
        Dim msg = b.ToBytes()
        For i = 0 To 2
            msg(6 + i * 2) = CByte(secs(i).Length >> 8)
            msg(7 + i * 2) = CByte(secs(i).Length And 255)
        Next
        Return msg
    End Function

    ''' <summary>The OPT record of an EDNS0 response (payload size, DO flag).</summary>
    Friend Function Opt(payload As Integer, dnssecOk As Boolean) As Byte()
        Return {0, 0, 41, CByte(payload >> 8), CByte(payload And 255), 0, 0, If(dnssecOk, CByte(128), CByte(0)), 0, 0, 0}
    End Function

    Friend Function GetMember(obj As Object, t As Type, name As String) As Object
        Dim p = t.GetProperty(name, Flags)
        If p IsNot Nothing Then Return p.GetValue(obj)
        Return t.GetField(name, Flags).GetValue(obj)
    End Function

    Friend Sub SetField(obj As Object, t As Type, name As String, value As Object)
        t.GetField(name, Flags).SetValue(obj, value)
    End Sub

    Friend Function Invoke(obj As Object, t As Type, name As String, ParamArray args As Object()) As Object
        Return t.GetMethod(name, Flags).Invoke(obj, args)
    End Function

    ''' <summary>Runs the message loop until cond holds (at most ms).</summary>
    Friend Function PumpUntil(cond As Func(Of Boolean), Optional ms As Integer = 10000) As Boolean
        Dim sw = Stopwatch.StartNew()
        While Not cond()
            If sw.ElapsedMilliseconds > ms Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Return True
    End Function

End Module
