' Converts numeric DNS codes (class, response code, opcode) into display text, formats and parses
' durations counted in seconds, reads and writes big-endian integers and hex text, turns
' reverse-lookup names into address ranges, and hashes byte arrays. The routines do not depend on
' each other, with two exceptions: FormatDuration uses the two parallel unit tables, and
' ParseArpaNetwork uses TryParseInAddrArpa to get the IPv4 octets. The integer read and write
' routines move the caller's ByRef position forward. Because of this, consecutive calls step
' through a buffer one field after another.
Imports WelviLix.SimpleDNS
Imports System.Text

Namespace DnsUtilities
Module DnsHelpers
    ''' <summary>
    ''' Runs in parallel with unitSeconds: entry i names the unit whose length in seconds is
    ''' unitSeconds(i). Both run from the largest unit to the smallest, which the greedy loop in
    ''' FormatDuration depends on.
    ''' </summary>
    Private unitNames() As String = {"day", "hour", "minute", "second"}
    Private unitSeconds() As Integer = {86400, 3600, 60, 1}


    <Obsolete("Use <global>.TryParseDNSRecType")>
    Friend Function TryParseRecType(ByVal s As String, ByRef t As DNSRecType) As Boolean
        Return ModuleDNSRecTypes.TryParseDNSRecType(s, t)
    End Function

    ''' <summary>
    ''' Returns True for codes 1 to 127 other than OPT, and for any code above 255. Code 0 and the
    ''' range 128 to 255 return False.
    ''' </summary>
    Friend Function IsNonStandardRecType(ByVal t As DNSRecType) As Boolean
        Return (t > 0 AndAlso
             t < 128 AndAlso
             t <> DNSRecType.OPT) OrElse
             t > 255
    End Function

    ''' <summary>
    ''' Unlisted values, such as 5, fall through to a text that includes the number, so the result
    ''' is never empty.
    ''' </summary>
    Friend Function ClassToString(ByVal n As Integer) As String
        Select Case n
            Case 1 : Return "IN/Internet"
            Case 2 : Return "CS/CSNet"
            Case 3 : Return "CH/Chaos"
            Case 4 : Return "HS/Hesiod"
            Case 254 : Return "None"
            Case 255 : Return "Any"
            Case Else : Return "Unknown (" & n & ")"
        End Select
    End Function

    ''' <summary>
    ''' Codes 11 to 15 and every code above 22 share the generic fallback text.
    ''' </summary>
    Friend Function ResponseCodeText(ByVal code As Integer) As String
        Select Case code
            Case 0 : Return "No Error"
            Case 1 : Return "Format Error"
            Case 2 : Return "Server Failure"
            Case 3 : Return "Non-Existent Domain"
            Case 4 : Return "Not implemented"
            Case 5 : Return "Query Refused"
            Case 6 : Return "Name Exists when it should not"
            Case 7 : Return "RR Set Exists when it should not"
            Case 8 : Return "RR Set that should exist does not"
            Case 9 : Return "Server Not Authoritative for zone"
            Case 10 : Return "Name not contained in zone"
            Case 16 : Return "TSIG Signature Failure"
            Case 17 : Return "Key not recognized"
            Case 18 : Return "Signature out of time window"
            Case 19 : Return "Bad TKEY Mode"
            Case 20 : Return "Duplicate key name"
            Case 21 : Return "Algorithm not supported"
            Case 22 : Return "Signature truncation not acceptable"
            Case Else : Return "Unknown error"
        End Select
    End Function

    ''' <summary>
    ''' Writes a count of seconds followed by its breakdown. For example, 90061 gives "90061 (1 day,
    ''' 1 hour, 1 minute, 1 second)" and 7200 gives "7200 (2 hours)". Zero returns "0" at once.
    ''' </summary>
    Friend Function FormatDuration(ByVal n As Integer) As String
        Dim first As Boolean
        Dim n2 As Integer

        If n = 0 Then Return "0"

        Dim result As New StringBuilder(n & " (")

        first = True
        For i As Integer = 0 To unitSeconds.Length - 1
            ' Greedy split: each unit takes as many whole units as fit, and the remainder passes
            ' to the next smaller unit. A unit that fits zero times is left out, and a negative n
            ' never matches any unit, so the parentheses stay empty.
            n2 = n \ unitSeconds(i)
            If n2 > 0 Then
                If Not first Then result.Append(", ")
                result.Append(n2 & " " & unitNames(i))
                ' The plural "s" is added only when the count is greater than one.
                If n2 > 1 Then result.Append("s"c)
                n -= n2 * unitSeconds(i)
                first = False
            End If
        Next
        result.Append(")")

        Return result.ToString
    End Function

    <Obsolete("Use buffer().SetInt extension method instead. BUT REMEMBER TO ADVANCE POSITION")>
    Friend Sub WriteUInt32(ByVal n As UInteger, ByVal buf() As Byte, ByRef pos As Integer)
        buf(pos) = CByte(n >> 24)
        buf(pos + 1) = CByte((n >> 16) And 255UI)
        buf(pos + 2) = CByte((n >> 8) And 255UI)
        buf(pos + 3) = CByte(n And 255UI)
        pos += 4
    End Sub

    <Obsolete("Use buffer().SetInt extension method instead. BUT REMEMBER TO ADVANCE POSITION")>
    Friend Sub WriteInt32(ByVal n As Integer, ByVal buf() As Byte, ByRef pos As Integer)
        ' The top byte is masked with 127, so bit 31 is written as zero whatever the sign of n.
        buf(pos) = CByte((n >> 24) And 127)
        buf(pos + 1) = CByte(n >> 16 And 255)
        buf(pos + 2) = CByte(n >> 8 And 255)
        buf(pos + 3) = CByte(n And 255)
        pos += 4
    End Sub

    <Obsolete("Use buffer().SetInt extension method instead. BUT REMEMBER TO ADVANCE POSITION")>
    Friend Sub WriteUInt16(ByVal n As UInt16, ByVal buf() As Byte, ByRef pos As Integer)
        buf(pos) = CByte(n >> 8)
        buf(pos + 1) = CByte(n And 255)
        pos += 2
    End Sub

    <Obsolete("Use buffer().SetInt extension method instead. BUT REMEMBER TO ADVANCE POSITION")>
    Friend Sub WriteInt16(ByVal n As Int16, ByVal buf() As Byte, ByRef pos As Integer)
        ' The 127 mask on the high byte means bit 15 is always written as zero.
        buf(pos) = CByte((n >> 8) And 127)
        buf(pos + 1) = CByte(n And 255)
        pos += 2
    End Sub

    <Obsolete("Use buffer().GetUInt32 extension method instead. BUT REMEMBER TO ADVANCE POSITION")>
    Friend Function ReadUInt32(ByVal buf() As Byte, ByRef pos As Integer) As UInteger
        ' Builds the value from four bytes, most significant first, then advances pos by 4. For
        ' example, the bytes 00 00 01 02 give 258.
        ReadUInt32 = (CUInt(buf(pos)) << 24 _
                  Or CUInt(buf(pos + 1)) << 16 _
                  Or CUInt(buf(pos + 2)) << 8 _
                  Or CUInt(buf(pos + 3)))
        pos += 4
    End Function

    <Obsolete("Use buffer().GetInt32 extension method instead. BUT REMEMBER TO ADVANCE POSITION")>
    Friend Function ReadInt32(ByVal buf() As Byte, ByRef pos As Integer) As Integer
        ' The 127 mask clears the top bit of the first byte, so the result is never negative. This
        ' matches what WriteInt32 writes.
        ReadInt32 = ((CInt(buf(pos)) And 127) << 24 _
                  Or CInt(buf(pos + 1)) << 16 _
                  Or CInt(buf(pos + 2)) << 8 _
                  Or CInt(buf(pos + 3)))
        pos += 4
    End Function

    <Obsolete("Use buffer().GetUInt16 extension method instead. BUT REMEMBER TO ADVANCE POSITION")>
    Friend Function ReadUInt16(ByVal buf() As Byte, ByRef pos As Integer) As UInt16
        ReadUInt16 = CUShort(CUInt(CUShort(buf(pos)) << 8) _
                  Or CUInt(buf(pos + 1)))
        pos += 2
    End Function

    <Obsolete("Use buffer().GetInt16 extension method instead. BUT REMEMBER TO ADVANCE POSITION")>
    Friend Function ReadInt16(ByVal buf() As Byte, ByRef pos As Integer) As Int16
        ' The 127 mask clears bit 15, so the result lies between 0 and 32767.
        ReadInt16 = CShort(CShort((CInt(buf(pos)) And 127) << 8) _
                Or buf(pos + 1))
        pos += 2
    End Function

    <Obsolete("Use buffer().ToHex extension method instead. BUT REMEMBER TO ADVANCE POSITION")>
    Friend Function ToHexString(ByVal buf() As Byte, ByRef pos As Integer, ByRef len As Integer) As String
        Dim hex(len * 2 - 1) As Char
        Dim b As Byte

        For i As Integer = 0 To len - 1
            b = buf(pos + i)
            hex(i << 1) = "0123456789ABCDEF"(CInt(b >> 4))
            hex((i << 1) + 1) = "0123456789ABCDEF"(CInt(b And &HF))
        Next

        Return New String(hex)
    End Function

    <Obsolete("Use buffer().ToHex extension method instead. BUT REMEMBER TO ADVANCE POSITION")>
    Friend Function ToHex(ByVal buf() As Byte) As String
        Return HexConverter.ToHex(buf, 0, buf.Length)
    End Function

    ''' <summary>
    ''' Accepts an optional lower-case "0x" prefix and dots as separators. For example, "0x0A.FF"
    ''' becomes {&amp;H0A, &amp;HFF}. An empty string after the prefix, or an odd number of digits
    ''' once dots are removed, returns False.
    ''' </summary>
    Friend Function TryParseHex(ByVal s As String, ByRef buf() As Byte) As Boolean
        If Left(s, 2) = "0x" Then s = s.Substring(2)
        If s.Length = 0 Then Return False

        s = s.Replace(".", "")

        If (s.Length Mod 2) = 1 Then Return False

        ' Each pair of characters becomes one byte, high nibble first. buf is reallocated here, so
        ' if a later digit is invalid, False is returned while buf holds a partly filled array.
        ReDim buf((s.Length >> 1) - 1)
        Dim i As Integer
        For j As Integer = 0 To buf.Length - 1
            If Not TryParseHexDigit(s(j << 1), i) Then Return False
            Dim k As Integer
            If Not TryParseHexDigit(s((j << 1) + 1), k) Then Return False
            buf(j) = CByte((i << 4) Or k)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Accepts both letter cases. val is left untouched when False is returned.
    ''' </summary>
    Friend Function TryParseHexDigit(ByVal ch As Char, ByRef val As Integer) As Boolean
        Select Case ch
            Case "0"c To "9"c : val = AscW(ch) - AscW("0"c) : Return True
            Case "A"c To "F"c : val = AscW(ch) - AscW("A"c) + 10 : Return True
            Case "a"c To "f"c : val = AscW(ch) - AscW("a"c) + 10 : Return True
            Case Else : Return False
        End Select
    End Function

    ''' <summary>
    ''' Adds up number-and-unit pairs into seconds. The letters s, m, h, d and w (either case)
    ''' multiply the digits before them by 1, 60, 3600, 86400 and 604800. For example, "1h30m" gives
    ''' 5400 and "1w" gives 604800.
    ''' </summary>
    Friend Function TryParseDuration(ByVal s As String, ByRef n As Integer) As Boolean
        If s.Length = 0 Then Return False
        n = 0
        Dim tmp As Integer = 0
        Dim anyDigits As Boolean = False

        Try
            For i As Integer = 0 To s.Length - 1
                Select Case s.Chars(i)
                    Case "0"c To "9"c
                        anyDigits = True
                        tmp = tmp * 10 + AscW(s.Chars(i)) - AscW("0"c)
                    Case "s"c, "S"c
                        ' A unit letter with no digits before it, as in "h" or "1hm", rejects the
                        ' whole string.
                        If Not anyDigits Then Return False
                        n += tmp : tmp = 0 : anyDigits = False
                    Case "m"c, "M"c
                        If Not anyDigits Then Return False
                        n += tmp * 60 : tmp = 0 : anyDigits = False
                    Case "h"c, "H"c
                        If Not anyDigits Then Return False
                        n += tmp * 3600 : tmp = 0 : anyDigits = False
                    Case "d"c, "D"c
                        If Not anyDigits Then Return False
                        n += tmp * 86400 : tmp = 0 : anyDigits = False
                    Case "w"c, "W"c
                        If Not anyDigits Then Return False
                        n += tmp * 604800 : tmp = 0 : anyDigits = False
                    Case Else
                        Return False
                End Select
            Next
            ' Digits left without a unit count as seconds, so "90" gives 90 and "1h30" gives 3630.
            If tmp > 0 Then n += tmp
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function


    ''' <summary>
    ''' Opcode 3 and any value above 5 use the fallback text with the number.
    ''' </summary>
    Friend Function OpCodeToString(ByVal n As Integer) As String
        Select Case n
            Case 0 : Return "Request"
            Case 1 : Return "Inverse Query Request"
            Case 2 : Return "Server Status Request"
            Case 4 : Return "Notify Request"
            Case 5 : Return "Update Request"
            Case Else : Return "Unknown Request OpCode (" & n & ")"
        End Select
    End Function

    ''' <summary>
    ''' Turns a reverse-lookup name into the network it stands for. It returns Nothing unless the
    ''' name has one of three shapes: nibble labels under the IPv6 suffix, one to four octet labels
    ''' under the IPv4 suffix, or a "first/prefix" label followed by three octet labels.
    ''' </summary>
    Friend Function ParseArpaNetwork(ByVal d As DomName) As IpAddressRange
        Dim i, j As Integer
        Dim l As Integer = d.SegmentCount
        If d.EndsWith(DomName.IP6Arpa) Then
            ' The two suffix labels are not counted, so the a = l - 2 nibble labels must number
            ' between 1 and 32.
            If l < 3 Or l > 34 Then Return Nothing
            Dim buf() As Byte = d.GetBytes
            Dim a As Integer = l - 2
            Dim x As Integer
            Dim s As String = ""
            For i = 0 To a - 1
                ' In the wire bytes, each nibble label is a length byte of 1 followed by one
                ' character. That character must be a digit or a lower-case letter from a to f.
                If buf(i * 2) <> 1 Then Return Nothing
                x = buf(i * 2 + 1)
                If (x < 48 Or x > 57) And (x < 97 Or x > 102) Then Return Nothing
                ' Adding each character to the front reverses the label order, because the name
                ' lists the least significant nibble first.
                s = ChrW(x) & s
            Next
            ' Pads to 32 nibbles and inserts a colon every four. For example, 8.b.d.0.1.0.0.2
            ' gives 2001:0db8:0000:... with prefix 8 * 4 = 32.
            s &= New String("0"c, 32 - a)
            s = s.Substring(0, 4) & ":" & s.Substring(4, 4) & ":" & s.Substring(8, 4) & ":" & s.Substring(12, 4) & ":" & s.Substring(16, 4) & ":" & s.Substring(20, 4) & ":" & s.Substring(24, 4) & ":" & s.Substring(28, 4)
            Return New IpAddressRange(Net.IPAddress.Parse(s), CByte(a * 4))
        Else
            If l < 3 OrElse l > 6 Then Return Nothing
            Dim buf(3) As Byte
            If l < 6 Then
                If TryParseInAddrArpa(d, buf) Then
                    Return New IpAddressRange(New SdnsIPv4(buf), CByte((l - 2) * 8))
                Else
                    Return Nothing
                End If
            Else
                ' With six segments, the first label holds "first/prefix" and the three labels
                ' after it give the leading octets.
                If Not TryParseInAddrArpa(d.Parent, buf) Then Return Nothing
                Dim b() As Byte = d.GetBytes
                ' Label lengths 4 to 6 allow the forms "0/25" up to "255/32".
                If b(0) < 4 Or b(0) > 6 Then Return Nothing
                i = 1
                j = 0
                ' Reads the digits of the last octet up to the slash. The i = 1 clause forces one
                ' digit to be read, so a leading slash fails the digit check. Reaching i = 4 means
                ' there were more than three digits.
                While i = 1 Or b(i) <> &H2F
                    If i = 4 Then Return Nothing
                    If b(i) < &H30 Or b(i) > &H39 Then Return Nothing
                    j = j * 10 + b(i) - &H30
                    i += 1
                End While
                If j > 255 Then
                    Return Nothing
                Else
                    buf(3) = CByte(j)
                End If
                i += 1
                j = 0
                While i <= b(0)
                    If b(i) < &H30 Or b(i) > &H39 Then Return Nothing
                    j = j * 10 + b(i) - &H30
                    i += 1
                End While
                ' Prefix lengths outside 25 to 32 are rejected. An empty prefix after the slash
                ' leaves j at 0 and fails here.
                If j < 25 Or j > 32 Then
                    Return Nothing
                Else
                    If buf(3) <> (buf(3) And (255 << (32 - j))) Then Return Nothing
                End If
                Return New IpAddressRange(New SdnsIPv4(buf), CByte(j))
            End If
        End If
    End Function

    ''' <summary>
    ''' Fills buf from the octet labels in front of the IPv4 suffix. The first label goes into the
    ''' last used slot, so the reversed order comes out forward. Slots from segc to 3 are zeroed.
    ''' </summary>
    Private Function TryParseInAddrArpa(ByVal d As DomName, ByVal buf() As Byte) As Boolean
        If Not d.EndsWith(DomName.InAddrArpa) Then Return False
        Dim segc As Integer = d.SegmentCount - 2

        Dim d2() As Byte = d.GetBytes
        For i As Integer = segc To 3
            buf(i) = 0
        Next
        Dim pos As Integer = 0
        For i As Integer = segc - 1 To 0 Step -1
            Dim len As Integer = d2(pos)
            ' A label longer than three characters, a non-digit character, or a value above 255
            ' fails the parse, and buf may be left partly written.
            If len > 3 Then Return False
            pos += 1
            Dim v As Integer = 0
            For j As Integer = 1 To len
                If d2(pos) < &H30 Or d2(pos) > &H39 Then Return False
                v = v * 10 + d2(pos) - &H30
                pos += 1
            Next
            If v > 255 Then Return False
            buf(i) = CByte(v)
        Next
        Return True
    End Function

    <Obsolete("Use buffer().GetHashCodeJH extension method instead")>
    Public Function OneAtATimeHash(ByVal key() As Byte) As Integer
        Dim h As UInteger
        Dim i As Integer

        h = 0
        For i = 0 To key.Length - 1
            h += key(i)
            h += (h << 10)
            h = h Xor (h >> 6)
        Next

        h += (h << 3)
        h = h Xor (h >> 11)
        h += (h << 15)

        ' Reads the 32-bit pattern as a signed Integer: any value from 2^31 up maps to h - 2^32.
        ' For example, &HFFFFFFFF gives -1.
        If h < 2147483648L Then
            Return CInt(h)
        Else
            Return -(Int32.MaxValue - CInt(h And Int32.MaxValue)) - 1
        End If
    End Function
End Module
End Namespace
