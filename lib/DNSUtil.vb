Imports System.Globalization

''' <summary>DNS header codes and text helpers for look-ups.</summary>
Public Module DNSUtil

    Public Enum DNSOpCode As Byte
        Query = 0
        IQuery = 1
        Status = 2
        Notify = 4
        Update = 5
    End Enum

    Public Enum DNSRCode As Byte
        NoError = 0
        FormErr = 1
        ServFail = 2
        NXDomain = 3
        NotImp = 4
        Refused = 5
        YXDomain = 6
        YXRRSet = 7
        NXRRSet = 8
        NotAuth = 9
        NotZone = 10
    End Enum

    ''' <summary>
    ''' The parameter takes a raw byte, not a DNSRCode, so every code above 10 maps to "Unknown".
    ''' For example, 3 gives the name-error text.
    ''' </summary>
    Public Function RCodeDesc(ByVal rcode As Byte) As String
        Select Case rcode
            Case DNSRCode.NoError : Return "No error"
            Case DNSRCode.FormErr : Return "Format error"
            Case DNSRCode.ServFail : Return "Server failure"
            Case DNSRCode.NXDomain : Return "Name error (domain does not exist)"
            Case DNSRCode.NotImp : Return "Not implemented"
            Case DNSRCode.Refused : Return "Refused"
            Case DNSRCode.YXDomain : Return "Name exists when it should not"
            Case DNSRCode.YXRRSet : Return "RR set exists when it should not"
            Case DNSRCode.NXRRSet : Return "RR set that should exist does not"
            Case DNSRCode.NotAuth : Return "Not authoritative"
            Case DNSRCode.NotZone : Return "Name not in zone"
            Case Else : Return "Unknown"
        End Select
    End Function

    ''' <summary>Hex digits, with or without spaces between them; an empty text gives an empty array.</summary>
    Public Function TryParseHex(ByVal s As String, ByRef result As Byte()) As Boolean
        ' Only spaces are removed, so tabs or other separators make a byte fail to parse.
        s = s.Replace(" ", "")
        If s.Length Mod 2 <> 0 Then Return False
        ' Example: "0a ff" becomes "0aff", giving the array {10, 255}. An empty text makes b(-1),
        ' an empty array, and the loop is skipped.
        Dim b(s.Length \ 2 - 1) As Byte
        For i = 0 To b.Length - 1
            If Not Byte.TryParse(s.Substring(i * 2, 2), NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture, b(i)) Then Return False
        Next
        ' result is set only on success, so on failure the caller's array is left unchanged.
        result = b
        Return True
    End Function

    ''' <summary>
    ''' These are the seconds in a week, day, hour, minute and second. The order must match both
    ''' TTLUnitChars and the names array in TTLToText.
    ''' </summary>
    Private ReadOnly TTLUnits As Integer() = {604800, 86400, 3600, 60, 1}
    Private ReadOnly TTLUnitChars As String = "wdhms"

    ''' <summary>A TTL in seconds ("3600") or in units ("1h30m", "2d"), 0 to 2147483647.</summary>
    Public Function TryParseTTL(ByVal s As String, ByRef ttl As Integer) As Boolean
        s = s.Trim().ToLowerInvariant()
        If s.Length = 0 Then Return False
        ' num = -1 means "no digits since the last unit". A unit with no number before it, such as
        ' "h" or "1hh", therefore fails.
        Dim total As Long = 0, num As Long = -1
        For Each c In s
            If Char.IsDigit(c) Then
                num = Math.Max(num, 0) * 10 + AscW(c) - 48
                ' Each digit is checked as it arrives, so one number longer than Integer.MaxValue
                ' fails before num can grow without limit.
                If num > Integer.MaxValue Then Return False
            Else
                Dim u = TTLUnitChars.IndexOf(c)
                If u < 0 OrElse num < 0 Then Return False
                ' Example: "1h30m" gives 1*3600 + 30*60 = 5400.
                total += num * TTLUnits(u)
                num = -1
            End If
        Next
        ' Digits at the end with no unit count as seconds, so "1h30" gives 3630.
        If num >= 0 Then total += num
        ' Example: "4000w" gives 2,419,200,000, which is above Integer.MaxValue, so it fails.
        If total > Integer.MaxValue Then Return False
        ttl = CInt(total)
        Return True
    End Function

    ''' <summary>Seconds and their reading in units: "3600 (1 hour)".</summary>
    Public Function TTLToText(ByVal ttl As Integer) As String
        Dim names = {"week", "day", "hour", "minute", "second"}
        Dim parts As New List(Of String)
        Dim rest As Long = ttl
        For i = 0 To TTLUnits.Length - 1
            ' Each unit takes as many whole units as it can, largest first. Example: 5400 gives 1
            ' hour, leaves 1800, and then gives 30 minutes, so the text is "5400 (1 hour 30
            ' minutes)".
            Dim n = rest \ TTLUnits(i)
            If n > 0 Then parts.Add(n & " " & names(i) & If(n > 1, "s", ""))
            rest -= n * TTLUnits(i)
        Next
        ' A zero TTL reads "0 (0 seconds)". ctlTTL shows everything from the "(" on, so the text
        ' must always keep the parenthesis.
        If parts.Count = 0 Then parts.Add("0 seconds")
        Return ttl & " (" & String.Join(" ", parts) & ")"
    End Function

End Module
