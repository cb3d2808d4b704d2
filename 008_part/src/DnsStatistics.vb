''' <summary>
''' Holds the server-wide statistics as shared counters, together with a 60-slot ring of per-second
''' request counts and the performance counter handles fed from them. RecordPacket classifies a
''' message by the flag bytes of its DNS header. CountRequest first advances the ring through
''' AdvanceSecond and then counts the request. The history can be sent to a connection oldest second
''' first, and the performance counters are touched only while CountersEnabled is set.
''' </summary>
Public NotInheritable Class DnsStatistics
    ' Stats:
    Public Shared OpCodeCounts As Long() = New Long(0 To 15) {}
    Public Shared UdpRequests As Long
    Public Shared TcpRequests As Long
    Public Shared DotRequests As Long
    Public Shared DohRequests As Long
    Public Shared RecursiveRequests As Long
    Public Shared OtherQueryTypes As Long
    Public Shared InClassRequests As Long
    Public Shared ChaosClassRequests As Long
    Public Shared OtherQueryClasses As Long
    Public Shared RepeatRequests As Long
    Public Shared ResponsesSent As Long
    Public Shared AuthoritativeResponses As Long
    Public Shared TruncatedResponses As Long
    Public Shared RecursionAvailableResponses As Long
    ''' <summary>
    ''' One slot for each 4-bit RCODE value, filled by RecordPacket.
    ''' </summary>
    Public Shared ResponseCodeCounts As Long() = New Long(0 To 15) {}
    Public Shared RequestsSent As Long
    Public Shared IpBlockedRequests As Long
    Public Shared StealthDroppedRequests As Long
    Public Shared UnmatchedNotifyRequests As Long
    Public Shared MaxRecursionDrops As Long
    Public Shared IgnoredUdpRequests As Long
    Public Shared UnreportedDropCount As Long
    Public Shared IgnoredPluginRequests As Long
    ''' <summary>
    ''' Indexed by query type 0 to 255; the reports list types 1 to 255 only.
    ''' </summary>
    Public Shared QueryTypeCounts As Long() = New Long(0 To 255) {}
    Public Shared NotifyRequestsSent As Long
    Public Shared ZoneTransferRequests As Long
    Public Shared IncrementalTransferRequests As Long
    Public Shared SoaRefreshRequests As Long
    Public Shared ResponsesReceived As Long
    Friend Shared ClockSource As Timestamp
    ''' <summary>
    ''' Seconds added to the time elapsed since ClockSource while serving.
    ''' </summary>
    Public Shared UptimeBaseSeconds As Integer

    ' Per second info:
    Public Shared RequestsPerSecond(59) As UShort
    ''' <summary>
    ''' Wall-clock second (0 to 59) of the slot currently being counted. The 60 slots of
    ''' RequestsPerSecond form a ring indexed by it.
    ''' </summary>
    Public Shared CurrentSecondIndex As Integer

    ' Performance counters:
    Friend Shared CachedRecordsCounter As PerformanceCounter ' Number of DNS records cached
    Friend Shared TotalRequestsCounter As PerformanceCounter ' Number of DNS requests received - Total
    Friend Shared TotalRequestsPerSecCounter As PerformanceCounter ' Number of DNS requests received - Total - Per sec
    Friend Shared RecursiveRequestsCounter As PerformanceCounter ' Number of DNS requests received - Recursive
    Friend Shared RecursiveRequestsPerSecCounter As PerformanceCounter ' Number of DNS requests received - Recursive - Per sec
    Friend Shared TotalResponsesCounter As PerformanceCounter ' Number of DNS responses sent - Total
    Friend Shared TotalResponsesPerSecCounter As PerformanceCounter ' Number of DNS responses sent - Total - Per sec
    Friend Shared AuthoritativeResponsesCounter As PerformanceCounter ' Number of DNS responses sent - Authoritative
    Friend Shared AuthoritativeResponsesPerSecCounter As PerformanceCounter ' Number of DNS responses sent - Authoritative - Per sec
    ''' <summary>
    ''' Set by OpenCounters only after all counters open; RecordPacket checks it before touching
    ''' them.
    ''' </summary>
    Friend Shared CountersEnabled As Boolean = False
    ''' <summary>
    ''' Counts requests by transport only. The RD and opcode counts classify the same requests, so
    ''' they are not added.
    ''' </summary>
    Public Shared Function TotalRequests() As Long
        Return UdpRequests + TcpRequests + DotRequests + DohRequests
    End Function
    ''' <summary>
    ''' Classifies a DNS message by header bytes 2 and 3. With QR set it counts a response with AA,
    ''' TC, RA and RCODE tallies; otherwise it counts a request, also counted as notify when the
    ''' opcode is 4. For example, bytes 0x84 and 0x83 count a response that is authoritative with RA
    ''' set and RCODE 3. The segment must hold at least four bytes from Offset.
    ''' </summary>
    Public Shared Sub RecordPacket(ByVal raw As ArraySegment(Of Byte))
        Dim f1 = raw.Array(raw.Offset + 2)
        Dim f2 = raw.Array(raw.Offset + 3)
        If ((f1 And 128) = 128) Then
            ResponsesSent += 1
            If DnsStatistics.CountersEnabled Then
                TotalResponsesCounter.RawValue = DnsStatistics.ResponsesSent
                TotalResponsesPerSecCounter.Increment()
            End If
            If ((f1 And 4) = 4) Then
                AuthoritativeResponses += 1
                If DnsStatistics.CountersEnabled Then
                    AuthoritativeResponsesCounter.RawValue = DnsStatistics.AuthoritativeResponses
                    AuthoritativeResponsesPerSecCounter.Increment()
                End If
            End If
            If ((f1 And 2) = 2) Then
                TruncatedResponses += 1
            End If
            If ((f2 And 128) = 128) Then
                RecursionAvailableResponses += 1
            End If
            ' Masking the low four bits keeps the index within 0..15.
            ResponseCodeCounts(f2 And 15) += 1
        Else
            RequestsSent += 1
            ' Bits 3 to 6 of the flags byte hold the opcode.
            If (((f1 >> 3) And 15) = 4) Then
                NotifyRequestsSent += 1
            End If
        End If
    End Sub
    ''' <summary>
    ''' Moves the ring forward to the current wall-clock second, storing the finished count in each
    ''' passed slot and then zeroing the count, so skipped seconds record 0. At index 10 with count
    ''' 7 and clock second 13, slots 10, 11 and 12 become 7, 0 and 0, and the index becomes 13.
    ''' </summary>
    Public Shared Sub AdvanceSecond()
        Dim nowSec As Integer = Now.Second
        While nowSec <> CurrentSecondIndex
            RequestsPerSecond(CurrentSecondIndex) = CurrentSecondCount
            CurrentSecondIndex += 1
            If CurrentSecondIndex = 60 Then CurrentSecondIndex = 0
            CurrentSecondCount = 0
        End While
    End Sub
    ''' <summary>
    ''' Requests in the second in progress; the count enters the ring only when AdvanceSecond moves
    ''' past that second.
    ''' </summary>
    Public Shared CurrentSecondCount As UShort
    Public Shared Sub CountRequest()
        AdvanceSecond()
        ' Saturates at 65535 so the count fits the UShort slots.
        If CurrentSecondCount < UShort.MaxValue Then CurrentSecondCount += 1
    End Sub
    ''' <summary>
    ''' Sends a 125-byte message: type byte 3, the value 120 at offset 1, then the 60 per-second
    ''' counts as two-byte values, oldest first.
    ''' </summary>
    Friend Shared Sub SendRequestsPerSecondHistory(ByVal conn As Connection)
        Dim buf(124) As Byte
        buf(0) = 3
        ArrayUtility.SetInt(buf, 1, 120)
        ' BlockCopy works in bytes, so the slot index is doubled. At index 20, bytes 40..119
        ' (slots 20..59) go to 5..84 and bytes 0..39 (slots 0..19) go to 85..124.
        Dim offset As Integer = CurrentSecondIndex << 1
        Buffer.BlockCopy(RequestsPerSecond, offset, buf, 5, 120 - offset)
        If CurrentSecondIndex > 0 Then
            Buffer.BlockCopy(RequestsPerSecond, 0, buf, 125 - offset, offset)
        End If
        conn.SendBytes(buf)
    End Sub
    ''' <summary>
    ''' While serving, adds the seconds elapsed since ClockSource to the stored base, rounded by
    ''' CInt; otherwise returns the base alone.
    ''' </summary>
    Friend Shared Function GetUptimeSeconds() As Integer
        If ServerHost.IsServing Then
            Return UptimeBaseSeconds + CInt(Timestamp.Now.Subtract(ClockSource).TotalSeconds)
        Else
            Return UptimeBaseSeconds
        End If
    End Function

End Class
