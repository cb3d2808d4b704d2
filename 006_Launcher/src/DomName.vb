''' <summary>
''' Holds a DNS domain name as its wire-format label bytes (a length byte followed by that many
''' characters, repeated) plus an offset into that array, so that Parent, Level and GetSegments can
''' return suffixes that share one array. The terminating zero byte is not stored; the output
''' methods append it. Names come from parsing text (TryParse, TryParseMFString, TryParseEmail)
''' through a per-thread scratch buffer, or from a DNS message through TryUnzip and its position
''' cache. The text parsers lowercase ASCII letters, and TryUnzip does too unless PreserveCase is
''' set; this matters because Equals1, GetHashCode and both orderings compare bytes exactly. Results
''' go back out as wire bytes, as display text with punycode labels decoded, or as zone-file text,
''' and further members recognise IPv4 and reverse-lookup names.
''' </summary>
<DebuggerDisplay("{DebuggerValue}")> _
Friend Structure DomName
    Implements IEquatable(Of DomName)
    Implements IComparable(Of DomName)

    ''' <summary>
    ''' Scratch space for TryParse and TryParseMFString, allocated on first use in each thread
    ''' because a ThreadStatic field gets no per-thread initializer. Its 321 bytes cover the worst
    ''' write: pp can reach 255 before the next label starts, and a label is only rejected after its
    ''' 64th character is stored, so the highest index written is 319.
    ''' </summary>
    <ThreadStatic()> Private Shared ParseBuf() As Byte

    Friend Shared ReadOnly Root As DomName
    Friend Shared ReadOnly InAddrArpa As DomName
    Friend Shared ReadOnly IP6Arpa As DomName
    Friend Shared ReadOnly Localhost As DomName
    Friend Shared ReadOnly VersionBind As DomName
    Friend Shared ReadOnly _zonelist As DomName
    Friend Shared ReadOnly master_zonelist As DomName

    ''' <summary>
    ''' Label bytes without the terminating zero; an empty array is the root. Views made by Parent,
    ''' Level and GetSegments point at the same array, so it must not be changed once shared.
    ''' </summary>
    Private OBytes() As Byte
    ''' <summary>
    ''' Index in OBytes where this name's first length byte sits; the name runs from here to the end
    ''' of the array.
    ''' </summary>
    Private OffSet As Integer

    Shared Sub New()
        Dim tba(0) As Byte
        tba(0) = 0
        ' FromBytes copies Length - 1 bytes, so this yields a zero-length array, which is the root
        ' form that IsRoot, ToString and ByteLength test for.
        Root = FromBytes(tba, 0, 1)
        InAddrArpa = Parse("", False)
        IP6Arpa = Parse("", False)
        Localhost = Parse("", False)
        VersionBind = Parse("", False)
        _zonelist = Parse("", False)
        master_zonelist = Parse("", False)
    End Sub
    ''' <summary>
    ''' Counts labels by hopping from one length byte to the next until the end of the array, so the
    ''' root gives 0 and a.b.c gives 3.
    ''' </summary>
    Friend Function SegmentCount() As Integer
        Dim ct As Integer = 0
        Dim p As Integer = OffSet
        While p < OBytes.Length
            ct += 1
            p += OBytes(p) + 1
        End While
        Return ct
    End Function

    ''' <summary>
    ''' Wire length without the terminator; 0 for the root.
    ''' </summary>
    Private ReadOnly Property ByteLength() As Integer
        Get
            Return OBytes.Length - OffSet
        End Get
    End Property

    ''' <summary>
    ''' Shows the punycode-decoded text and, when it differs, the raw ASCII form after a dash, so
    ''' IDN labels can be checked in the debugger.
    ''' </summary>
    Public ReadOnly Property DebuggerValue() As String
        Get
            Dim s As String = ToString(True)
            Dim sa As String = ToString(False)
            If s <> sa Then Return s & " - " & sa
            Return sa
        End Get
    End Property

    ''' <summary>
    ''' One-at-a-time hash over the stored bytes from OffSet onward, so two views with equal bytes
    ''' hash alike, in line with Equals1. Because the hash is case-sensitive, names must be
    ''' lowercased the same way before they are used as keys.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Dim num As UInteger = 0UI
        For i As Integer = OffSet To OBytes.Length - 1
            num += OBytes(i)
            num += num << 10
            num = num Xor (num >> 6)
        Next
        num += (num << 3)
        num = num Xor (num >> 11)
        num += (num << 15)
        ' Reinterprets the unsigned result as a signed Integer without overflow: for values of
        ' 2^31 and up it returns the low 31 bits minus 2^31, so &HFFFFFFFF gives -1.
        If num < &H80000000L Then
            Return CInt(num)
        Else
            Return -(&H7FFFFFFF - CInt(num And &H7FFFFFFF)) - 1
        End If
    End Function

    Public Overrides Function ToString() As String
        Return ToString(True)
    End Function

    ''' <summary>
    ''' With IDNAware, each label is built separately so that an xn-- label can be decoded; without
    ''' it, characters go straight into one array. Bytes outside 32 to 126 print as '?'. No trailing
    ''' dot is written, and the root prints as ".".
    ''' </summary>
    Public Overloads Function ToString(ByVal IDNAware As Boolean) As String
        Dim ByteLen As Integer = OBytes.Length - OffSet
        Dim p As Integer = OffSet

        If ByteLen = 0 Then Return "."
        If IDNAware Then
            Dim ToDd As System.Text.StringBuilder = New System.Text.StringBuilder()
            Dim ToDs As String = Nothing
            While True
                Dim L As Integer = OBytes(p)
                Dim ts(L - 1) As Char
                For i As Integer = 0 To L - 1
                    Dim ba As Integer = OBytes(p + i + 1)
                    If ba > 31 AndAlso ba < 127 Then
                        ts(i) = ChrW(ba)
                    Else
                        ts(i) = "?"c
                    End If
                Next
                p += (L + 1)
                ' Only labels longer than five characters that begin with xn-- are decoded; if
                ' decoding fails, the raw ASCII label is kept.
                If L > 5 AndAlso Left(New String(ts), 4) = "xn--" AndAlso TryPunyDecode(Mid(New String(ts), 5), ToDs) Then
                    ToDd.Append(ToDs)
                Else
                    ToDd.Append(ts)
                End If
                If p >= OBytes.Length Then Exit While
                ToDd.Append(".")
            End While
            Return ToDd.ToString
        Else
            Dim cs(ByteLen - 2) As Char
            Dim d As Integer = 0
            While True
                Dim L As Integer = OBytes(p)
                For i As Integer = 0 To L - 1
                    Dim ba As Integer = OBytes(p + i + 1)
                    If ba > 31 AndAlso ba < 127 Then
                        cs(d + i) = ChrW(ba)
                    Else
                        cs(d + i) = "?"c
                    End If
                Next
                p += (L + 1)
                If p >= OBytes.Length Then Return New String(cs)
                d += L
                cs(d) = "."c
                d += 1
            End While
        End If
    End Function

    'assume IDNAware
    Public Function ToEmail(Optional ByVal IDNAware As Boolean = True) As String
        Dim n As Integer = SegmentCount()
        If n < 2 Then Return ToString(IDNAware)
        Dim s1 As String = GetSegments(0, 1).ToString(IDNAware)
        Dim s2 As String = "@"
        Dim d2 As DomName = GetSegments(1, n - 1)
        Return s1 & s2 & d2.ToString(IDNAware)
    End Function

    ''' <summary>
    ''' True only for exactly four labels, each holding 1 to 3 decimal digits with a value of 255 or
    ''' less, as in 10.0.0.1.
    ''' </summary>
    Friend Function IsIPAddress() As Boolean
        Dim ByteLen As Integer = OBytes.Length - OffSet
        If ByteLen = 0 Then Return False
        Dim p As Integer = OffSet
        For oi As Integer = 1 To 4
            If p >= OBytes.Length Then Return False
            Dim L As Integer = OBytes(p)
            If L < 1 OrElse L > 3 Then Return False
            p += 1
            ' A label longer than one digit may not start with '0', so "01" and "00" are rejected
            ' while "0" is allowed.
            If L > 1 AndAlso OBytes(p) = 48 Then Return False
            Dim n As Integer = 0
            For i As Integer = 1 To L
                If OBytes(p) < 48 OrElse OBytes(p) > 57 Then Return False
                n = n * 10 + OBytes(p) - 48
                p += 1
            Next
            If n > 255 Then Return False
        Next
        ' Anything after the fourth label makes the name fail.
        Return (p = OBytes.Length)
    End Function

    ''' <summary>
    ''' Matches only a first label that is exactly the lowercase bytes www; "WWW" or "www1" fail.
    ''' </summary>
    Friend Function StartsWithWWW() As Boolean
        If OBytes.Length - OffSet = 0 Then Return False
        If OBytes(OffSet) <> 3 Then Return False
        If OBytes(OffSet + 1) <> Asc("w") Then Return False
        If OBytes(OffSet + 2) <> Asc("w") Then Return False
        If OBytes(OffSet + 3) <> Asc("w") Then Return False
        Return True
    End Function


    ''' <summary>
    ''' True when the first label is the single character '*'.
    ''' </summary>
    Friend Function IsWildcard() As Boolean
        If OBytes.Length - OffSet < 2 Then Return False
        If OBytes(OffSet) <> 1 Then Return False
        If OBytes(OffSet + 1) <> Asc("*") Then Return False
        Return True
    End Function
    Friend Function IsRoot() As Boolean
        ' Also treats a default-initialised DomName, whose OBytes is Nothing, as the root.
        Return ((OBytes Is Nothing OrElse OBytes.Length - OffSet = 0))
    End Function
    ''' <summary>
    ''' Matches any name strictly below the wildcard's parent, at any depth.
    ''' </summary>
    Friend Shared Function WildcardMatch(ByVal wcDom As DomName, ByVal other As DomName) As Boolean
        ' Same test as IsWildcard, repeated here because wcDom is another instance.
        If wcDom.OBytes.Length - wcDom.OffSet < 2 Then Return False
        If wcDom.OBytes(wcDom.OffSet) <> 1 Then Return False
        If wcDom.OBytes(wcDom.OffSet + 1) <> Asc("*") Then Return False
        Dim parentDom As DomName = wcDom.Parent
        ' The length test excludes the parent itself. For *.example.com: a.example.com and
        ' a.b.example.com match, but example.com does not.
        Return other.ByteLength > parentDom.ByteLength AndAlso other.EndsWith(parentDom)
    End Function
    ''' <summary>
    ''' Suffix test on whole labels. An empty ewDom (the root) matches any name, and bytes are
    ''' compared exactly, so case must already agree.
    ''' </summary>
    Friend Function EndsWith(ByVal ewDom As DomName) As Boolean
        Dim ewLen As Integer = ewDom.ByteLength
        If ewLen = 0 Then Return True
        Dim i As Integer = OffSet
        ' Skips leading labels until no more than ewLen bytes remain. If the remainder is shorter,
        ' the label boundary does not line up with ewDom, so the name cannot end with it.
        While OBytes.Length - i > ewLen
            i += OBytes(i) + 1
        End While
        If OBytes.Length - i < ewLen Then Return False
        ' Compares ewDom against a view over this array that starts at the label boundary, without
        ' copying.
        Return (ewDom = New DomName() With {.OBytes = OBytes, .OffSet = i})
    End Function
    ''' <summary>
    ''' Prefix test on whole labels: the first swDom.SegmentCount labels must equal swDom byte for
    ''' byte.
    ''' </summary>
    Friend Function StartsWith(ByVal swDom As DomName) As Boolean
        Dim swCt As Integer = swDom.SegmentCount
        If swCt > SegmentCount() Then Return False
        Return GetSegments(0, swCt) = swDom
    End Function

    ''' <summary>
    ''' Decodes a name that may use DNS compression pointers. It makes three passes: one to validate
    ''' and measure, one to copy bytes (lowercasing unless PreserveCase), and one to record every
    ''' label start in posCache. On success FromPos is moved past the name in the message, which is
    ''' after the zero byte or after the first 2-byte pointer. With PreserveCase the cache is never
    ''' read or written.
    ''' </summary>
    Friend Shared Function TryUnzip(ByVal MsgBA() As Byte, ByVal posCache As Dictionary(Of Integer, DomName), ByVal PreserveCase As Boolean, ByRef FromPos As Integer, ByRef rtDom As DomName) As Boolean
        If MsgBA(FromPos) = 0 Then
            FromPos += 1
            rtDom = Root
            Return True
        End If
        Dim v As Integer = FromPos
        Dim Position As Integer = v
        Dim PtrCt As Integer = 0
        Dim L As Integer = 0
        Dim tdp As DomName
        Dim tlc As Integer = 0
        While True
            ' Any position or pointer target past the end of the message fails instead of reading
            ' out of range.
            If Position >= MsgBA.Length Then Return False
            'a previous pointer was followed, check if the rest of the name already parsed
            If PtrCt > 0 AndAlso L = 0 AndAlso Not PreserveCase Then
                ' The cache is only consulted when the name so far is nothing but pointers (L =
                ' 0), because a cached DomName can stand for the whole result only when no label
                ' comes before it.
                If posCache.TryGetValue(Position, tdp) Then
                    rtDom = tdp
                    Return True
                End If
            End If
            Dim B As Integer = MsgBA(Position)
            Select Case B
                Case 0
                    ' FromPos is only set before the first pointer; bytes reached through pointers
                    ' belong to earlier parts of the message.
                    If PtrCt = 0 Then FromPos = Position + 1
                    Exit While
                Case Is >= 192
                    If Position + 1 >= MsgBA.Length Then Return False
                    If PtrCt = 0 Then FromPos = Position + 2
                    ' Pointer loops are cut off after 25 jumps.
                    PtrCt += 1 : If PtrCt >= 25 Then Return False
                    ' The low 6 bits of the first byte and all of the second byte form a 14-bit
                    ' offset from the message start.
                    Position = ((B And 63) << 8) + MsgBA(Position + 1)
                ' Length bytes from 64 to 191 are neither a label length (at most 63) nor a
                ' pointer.
                Case Is > 63
                    Return False
                Case Else
                    Position += (B + 1)
                    ' L counts wire bytes without the terminator. For www followed by a pointer to
                    ' example.com, L = 4 + 8 + 4 = 16; anything over 255 is rejected.
                    L += (B + 1) : If L > 255 Then Return False
                    tlc += 1
            End Select
        End While

        ' A name made only of pointers to a zero byte is the root.
        If L = 0 Then
            rtDom = Root
            Return True
        End If
        ' Second pass from the start; the first pass has already proved every step in range.
        Position = v
        Dim cp As Integer = 0
        rtDom = New DomName()
        rtDom.OBytes = New Byte(L - 1) {}
        While True
            Dim B As Integer = MsgBA(Position)
            If B = 0 Then
                Exit While
            ElseIf Not PreserveCase AndAlso posCache.TryGetValue(Position, tdp) Then 'check position cache
                If cp = 0 Then
                    rtDom = tdp
                    Return True
                Else
                    ' The copied bytes exactly fill the rest of the array, because the first pass
                    ' counted the same suffix.
                    System.Array.Copy(tdp.OBytes, tdp.OffSet, rtDom.OBytes, cp, tdp.ByteLength)
                    Exit While
                End If
            ElseIf B >= 192 Then
                Position = ((B And 63) << 8) + MsgBA(Position + 1)
            ElseIf PreserveCase Then
                System.Array.Copy(MsgBA, Position, rtDom.OBytes, cp, B + 1)
                Position += (B + 1)
                cp += (B + 1)
            Else
                rtDom.OBytes(cp) = MsgBA(Position)
                Dim tBy As Byte
                For tIdx As Integer = 1 To B
                    tBy = MsgBA(Position + tIdx)
                    ' Only ASCII A to Z are lowercased, by setting bit &H20; other bytes are kept
                    ' as they are.
                    If tBy <= 90 AndAlso tBy >= 65 Then
                        rtDom.OBytes(cp + tIdx) = tBy Or &H20
                    Else
                        rtDom.OBytes(cp + tIdx) = tBy
                    End If
                Next
                Position += (B + 1)
                cp += (B + 1)
            End If
        End While

        ' Maps each label start and each pointer target along the path to the suffix that begins
        ' there, so later names pointing into this one can reuse it.
        If Not PreserveCase Then
            Position = v
            tdp = rtDom
            While True
                Dim B As Integer = MsgBA(Position)
                ' Stops at the first position already cached, since every position after it was
                ' recorded when that entry was made.
                If B = 0 OrElse posCache.ContainsKey(Position) Then
                    Exit While
                End If
                posCache.Add(Position, tdp)
                ' A pointer moves to a new position without using up a label, so its target maps
                ' to the same suffix.
                If B >= 192 Then
                    Position = ((B And 63) << 8) + MsgBA(Position + 1)
                Else
                    ' Each label moves one step up through Parent, which shares rtDom's array, so
                    ' the cache entries are views without copies.
                    tdp = tdp.Parent
                    Position += (B + 1)
                End If
            End While
        End If

        Return True

    End Function

    ''' <summary>
    ''' Moves pos past one encoded name without decoding it or following pointers. It ends after a
    ''' zero byte or after the first 2-byte pointer, and fails on running past msgLen or on length
    ''' bytes from 64 to 191.
    ''' </summary>
    Friend Shared Function TrySkip(ByVal msgBA() As Byte, ByVal msgLen As Integer, ByRef pos As Integer) As Boolean
        While True
            If pos >= msgLen Then Return False
            Dim B As Integer = msgBA(pos)
            Select Case B
                Case 0
                    pos += 1
                    Return True
                Case Is >= 192
                    If pos + 1 >= msgLen Then Return False
                    pos += 2
                    Return True
                Case Is > 63
                    Return False
                Case Else
                    pos += (B + 1)
            End Select
        End While
    End Function

    ''' <summary>
    ''' Length includes the terminating zero, which is not copied; a Length of 1 gives the root.
    ''' </summary>
    Friend Shared Function FromBytes(ByVal ba() As Byte, ByVal FromPos As Integer, ByVal Length As Integer) As DomName
        Dim r As DomName
        r.OBytes = New Byte(Length - 2) {}
        Array.Copy(ba, FromPos, r.OBytes, 0, Length - 1)
        Return r
    End Function

    ''' <summary>
    ''' Reads an uncompressed name up to its zero byte, with no bounds or pointer checks, and moves
    ''' FromPos to just past the zero.
    ''' </summary>
    Friend Shared Function FromBytes(ByVal ba() As Byte, ByRef FromPos As Integer) As DomName
        Dim v As Integer = FromPos
        While ba(v) <> 0
            v += ba(v) + 1
        End While
        Dim r As DomName
        r.OBytes = New Byte(v - FromPos - 1) {}
        Array.Copy(ba, FromPos, r.OBytes, 0, v - FromPos)
        FromPos = v + 1
        Return r
    End Function

    ''' <summary>
    ''' Returns a lowercased copy, or Me with its shared array and offset unchanged when nothing was
    ''' uppercase, which saves an allocation. The copy always starts at OffSet 0.
    ''' </summary>
    Friend Function ToLower() As DomName
        Dim B As Byte
        Dim i As Integer
        Dim d As Integer
        Dim c As Boolean = False
        Dim dOBytes(OBytes.Length - OffSet - 1) As Byte
        i = OffSet : d = 0
        While i < OBytes.Length
            dOBytes(d) = OBytes(i)
            For j As Integer = 1 To OBytes(i)
                i += 1 : d += 1
                B = CByte(OBytes(i))
                If (B >= 65S And B <= 90S) Then
                    B = CByte(B + 32S)
                    c = True
                End If
                dOBytes(d) = B
            Next
            i += 1 : d += 1
        End While
        ' c records whether any byte changed, which decides between the new copy and the original.
        If c Then
            Dim newD As New DomName()
            newD.OBytes = dOBytes
            Return newD
        Else
            Return Me
        End If
    End Function

    ''' <summary>
    ''' Writes the wire form plus a terminating zero, so toBA needs Length() bytes free from toPos.
    ''' </summary>
    Friend Sub CopyBytesTo(ByVal toBA() As Byte, ByVal toPos As Integer)
        Dim L As Integer = OBytes.Length - OffSet
        Array.Copy(OBytes, OffSet, toBA, toPos, L)
        toBA(toPos + L) = 0
    End Sub

    ''' <summary>
    ''' When count exceeds the stored byte length, the whole name plus the zero is written;
    ''' otherwise exactly count bytes are written with no terminator, even when count equals that
    ''' length.
    ''' </summary>
    Friend Sub CopyBytesTo(ByVal toBA() As Byte, ByVal toPos As Integer, ByVal count As Integer)
        Dim L As Integer = OBytes.Length - OffSet
        If count > L Then
            Array.Copy(OBytes, OffSet, toBA, toPos, L)
            toBA(toPos + L) = 0
        Else
            Array.Copy(OBytes, OffSet, toBA, toPos, count)
        End If
    End Sub

    ''' <summary>
    ''' Fresh array in full wire form, zero included; the root gives a single 0.
    ''' </summary>
    Friend Function GetBytes() As Byte()
        Dim L As Integer = OBytes.Length - OffSet
        Dim b(L) As Byte
        Array.Copy(OBytes, OffSet, b, 0, L)
        b(L) = 0
        Return b
    End Function

    ''' <summary>
    ''' Wire length including the terminator, so the root is 1 and example.com is 13.
    ''' </summary>
    Friend Function Length() As Integer
        Return OBytes.Length - OffSet + 1
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If TypeOf obj Is DomName Then
            Return Equals1(CType(obj, DomName))
        End If
        Return False
    End Function
    ''' <summary>
    ''' Two views of the same array at the same offset are equal at once; otherwise the lengths are
    ''' compared and then each byte. The comparison is case-sensitive.
    ''' </summary>
    Public Function Equals1(ByVal d2 As DomName) As Boolean Implements IEquatable(Of DomName).Equals
        If OBytes Is d2.OBytes AndAlso OffSet = d2.OffSet Then Return True
        Dim L As Integer = OBytes.Length - OffSet
        If L <> d2.OBytes.Length - d2.OffSet Then Return False
        Dim j As Integer = d2.OffSet
        For i As Integer = OffSet To OBytes.Length - 1
            If OBytes(i) <> d2.OBytes(j) Then Return False
            j += 1
        Next
        Return True
    End Function
    Public Shared Operator =(ByVal d1 As DomName, ByVal d2 As DomName) As Boolean
        Return d1.Equals1(d2)
    End Operator
    Public Shared Operator <>(ByVal d1 As DomName, ByVal d2 As DomName) As Boolean
        Return Not (d1.Equals1(d2))
    End Operator

    ''' <summary>
    ''' Joins the stored bytes of d1 and d2 into a new array. There is no limit on length, and the
    ''' result of joining the root on either side equals the other name.
    ''' </summary>
    Public Shared Operator &(ByVal d1 As DomName, ByVal d2 As DomName) As DomName
        Dim BL1 As Integer = d1.OBytes.Length - d1.OffSet
        Dim BL2 As Integer = d2.OBytes.Length - d2.OffSet
        Dim nd As DomName
        nd.OBytes = New Byte(BL1 + BL2 - 1) {}
        Array.Copy(d1.OBytes, d1.OffSet, nd.OBytes, 0, BL1)
        Array.Copy(d2.OBytes, d2.OffSet, nd.OBytes, BL1, BL2)
        Return nd
    End Operator

    ''' <summary>
    ''' Reads a name in zone-file syntax. "@" gives Origin and "." gives Root. A trailing dot makes
    ''' the name absolute; otherwise Origin is appended. \DDD (three decimal digits) and \X escapes
    ''' are accepted, and ASCII uppercase is lowercased, escaped letters included. ToName is only
    ''' assigned on success.
    ''' </summary>
    Public Shared Function TryParseMFString(ByVal MFStr As String, ByVal Origin As DomName, ByRef ToName As DomName) As Boolean
        If MFStr.Length = 0 Then Return False
        If MFStr.Length = 1 Then
            If MFStr = "@" Then
                ToName = Origin : Return True
            ElseIf MFStr = "." Then
                ToName = Root : Return True
            End If
        End If

        If ParseBuf Is Nothing Then ReDim ParseBuf(320)
        Dim ts As Integer = 0
        Dim pp As Integer = 0
        Dim lp As Integer = 0
        Dim jj As Integer
        While ts < MFStr.Length
            jj = AscW(MFStr(ts))
            Select Case jj
                Case 46 'AscW(".")
                    ' A dot with an empty label before it, at the start or in "..", is rejected.
                    If lp = 0 Then Return False
                    ParseBuf(pp) = CByte(lp)
                    pp += (lp + 1) : lp = 0
                    If pp > 255 Then Return False
                    ' A dot as the last character ends parsing as an absolute name. FromBytes
                    ' copies pp bytes, so whatever sits in ParseBuf(pp) is never used.
                    If ts + 1 = MFStr.Length Then
                        ToName = FromBytes(ParseBuf, 0, pp + 1)
                        Return True
                    End If
                ' After a backslash, a digit starts a 3-digit decimal escape and any other
                ' character up to 126 is taken literally; this is how "\." puts a dot inside a
                ' label.
                Case 92S 'Asc("\")
                    ts += 1
                    If ts >= MFStr.Length Then Return False
                    jj = AscW(MFStr(ts))
                    If jj > 126 Then Return False
                    ' For \DDD the check ts + 2 < MFStr.Length makes sure all three digits exist;
                    ' for example \065 gives 65, which is then lowercased to 97.
                    If jj >= 48S And jj <= 57S Then 'Asc("0") - Asc("9")
                        If ts + 2 >= MFStr.Length Then Return False
                        Dim td As Integer = (jj - 48S) * 100S
                        ts += 1 : jj = AscW(MFStr(ts))
                        If jj < 48S Or jj > 57S Then Return False
                        td += (jj - 48S) * 10S
                        ts += 1 : jj = AscW(MFStr(ts))
                        If jj < 48S Or jj > 57S Then Return False
                        td += jj - 48S
                        If td > 255 Then Return False
                        lp += 1
                        If td >= 65 And td <= 90 Then td += 32
                        ParseBuf(pp + lp) = CByte(td)
                    Else
                        lp += 1
                        If jj >= 65S And jj <= 90S Then jj += 32S
                        ParseBuf(pp + lp) = CByte(jj)
                    End If
                Case 65S To 90S
                    lp += 1
                    ParseBuf(pp + lp) = CByte(jj + 32S)
                Case Is > 126S
                    Return False
                Case Else
                    lp += 1
                    ParseBuf(pp + lp) = CByte(jj)
            End Select
            ' The label is checked only after the character is stored, which is why ParseBuf needs
            ' room up to index 319.
            If lp > 63 Then Return False
            ts += 1
        End While
        ' A missing final label, such as a trailing backslash escape with nothing after it, is not
        ' possible here, but a name ending without characters in its last label is rejected.
        If lp = 0 Then Return False
        ParseBuf(pp) = CByte(lp)
        pp += (lp + 1)
        ' Origin.Length includes the origin's zero byte, so ts is the full wire length. For "www"
        ' under example.com: pp = 4, ts = 4 + 13 = 17, which is within the limit of 256.
        ts = pp + Origin.Length
        If ts > 256 Then Return False
        ' Writes the origin with its zero after the relative labels. FromBytes then copies ts - 1
        ' bytes and drops that zero.
        Origin.CopyBytesTo(ParseBuf, pp)
        ToName = FromBytes(ParseBuf, 0, ts)
        Return True
    End Function

    ''' <summary>
    ''' Writes the name for a zone file relative to Origin. It gives "@" when the name equals
    ''' Origin, only the leading labels when it lies below Origin, and the absolute form from
    ''' ToMFRecData otherwise, including when Origin is the root.
    ''' </summary>
    Friend Function ToMFRecName(ByVal Origin As DomName) As String
        Dim ByteLen As Integer = OBytes.Length - OffSet
        If ByteLen = 0 Then Return "."
        Dim OriginLen As Integer = Origin.OBytes.Length - Origin.OffSet
        If OriginLen = 0 OrElse Not EndsWith(Origin) Then
            Return ToMFRecData()
        End If
        If ByteLen = OriginLen Then Return "@"
        Dim ts As Integer = OffSet + ByteLen - OriginLen
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder(ts - 1)
        Dim tC As Byte
        Dim L As Integer
        Dim i As Integer = OffSet
        While True
            L = OBytes(i)
            For j As Integer = i + 1 To i + L
                tC = OBytes(j)
                ' Bytes outside 33 to 126, and the characters " ( ) ;, become \DDD with three
                ' digits. Dots and backslashes inside a label get a backslash, so TryParseMFString
                ' reads the text back to the same bytes apart from case.
                If tC < 33UI OrElse tC > 126UI OrElse tC = 34UI OrElse _
                  tC = 40UI OrElse tC = 41UI OrElse tC = 59UI Then
                    sb.Append("\"c) : sb.Append(OBytes(j).ToString("000"))
                ElseIf tC = 46UI Then
                    sb.Append("\.")
                ElseIf tC = 92UI Then
                    sb.Append("\\")
                Else
                    sb.Append(ChrW(OBytes(j)))
                End If
            Next
            i += L + 1
            If i >= ts Then Exit While
            sb.Append("."c)
        End While
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Absolute zone-file form with the same escaping as ToMFRecName. Every label, including the
    ''' last, is followed by a dot, so example.com becomes "example.com.".
    ''' </summary>
    Friend Function ToMFRecData() As String
        Dim ByteLen As Integer = OBytes.Length - OffSet
        If ByteLen = 0 Then Return "."
        Dim sb As New System.Text.StringBuilder(ByteLen)
        Dim tC As Byte
        Dim L As Integer
        Dim i As Integer = OffSet
        Do
            L = OBytes(i)
            For j As Integer = i + 1 To i + L
                tC = OBytes(j)
                If tC < 33UI OrElse tC > 126UI OrElse tC = 34UI OrElse _
                  tC = 40UI OrElse tC = 41UI OrElse tC = 59UI Then
                    sb.Append("\"c) : sb.Append(OBytes(j).ToString("000"))
                ElseIf tC = 46UI Then
                    sb.Append("\.")
                ElseIf tC = 92UI Then
                    sb.Append("\\")
                Else
                    sb.Append(ChrW(OBytes(j)))
                End If
            Next
            i += L + 1
            sb.Append("."c)
        Loop While i < OBytes.Length
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Orders labels from the left: bytes are compared unsigned; when one label is a prefix of the
    ''' other, the shorter one sorts first; then the next labels are compared, and at the end the
    ''' total byte length decides. This is not the right-to-left order of CompareCanonical.
    ''' </summary>
    Friend Function CompareTo(ByVal other As DomName) As Integer Implements IComparable(Of DomName).CompareTo
        ' Names on one array at the same offset are the same name.
        If OBytes Is other.OBytes AndAlso OffSet = other.OffSet Then Return 0
        Dim rp As Integer = OffSet
        Dim op As Integer = other.OffSet
        While rp < OBytes.Length AndAlso op < other.OBytes.Length
            Dim rL As Integer = OBytes(rp)
            Dim oL As Integer = other.OBytes(op)
            ' Compares only the common prefix of the two labels here; the difference in length is
            ' settled on the next line.
            For i As Integer = 1 To If(rL < oL, rL, oL)
                Dim c As Integer = OBytes(rp + i).CompareTo(other.OBytes(op + i))
                If c <> 0 Then Return c
            Next
            Dim c2 As Integer = rL.CompareTo(oL)
            If c2 <> 0 Then Return c2
            rp += rL + 1
            op += oL + 1
        End While
        ' When every shared label matches, the name with fewer bytes, and so fewer labels, sorts
        ' first.
        Return (OBytes.Length - OffSet).CompareTo(other.OBytes.Length - other.OffSet)
    End Function


    'assume IDNAware
    Friend Shared Function TryParseEmail(ByVal s As String, ByRef Result As DomName, Optional ByVal IDNAware As Boolean = True) As Boolean
        Dim i As Integer = s.IndexOf("@"c)
        If i < 0 Then Return TryParse(s, Result, IDNAware)
        If i = 0 Or i = s.Length - 1 Then Return False
        If s.IndexOf("@"c, i + 1) > 0 Then Return False
        Dim n, p As Integer
        Dim d1, d2 As DomName
        ' Dots in the local part are turned into '@' before parsing, so TryParse neither splits
        ' them into labels nor collapses or trims them. The result is therefore one label.
        If Not TryParse(s.Substring(0, i).Replace("."c, "@"c), d1, IDNAware) Then Return False
        If d1.OBytes.Length = 0 Then Return False
        For p = 1 To d1.OBytes.Length - 1
            If d1.OBytes(p) = 64UI Then d1.OBytes(p) = 46UI
        Next
        If Not TryParse(s.Substring(i + 1), d2, IDNAware) Then Return False
        If d2.OBytes.Length = 0 Then Return False
        ' The combined stored length may not exceed 255 bytes.
        If d1.OBytes.Length + d2.OBytes.Length > 255 Then Return False
        Result = d1 & d2
        Return True
    End Function
    ''' <summary>
    ''' Throwing version of TryParseEmail, for text that must be a valid address.
    ''' </summary>
    Friend Shared Function ParseEmail(ByVal s As String, Optional ByVal IDNAware As Boolean = True) As DomName
        Dim nd As DomName
        If Not TryParseEmail(s, nd, IDNAware) Then Throw New ArgumentException("Not a valid email address string")
        Return nd
    End Function

    'assume IDNAware
    Friend Shared Function TryParse(ByVal s As String, _
                                    ByRef Result As DomName, _
                                    Optional ByVal IDNAware As Boolean = True) As Boolean
        ' The input is lowercased and all spaces are removed before anything else. Both "." and ""
        ' give Root, and non-ASCII labels are punycode-encoded with an xn-- prefix when IDNAware
        ' is set.
        If s Is Nothing Then Return False
        s = s.ToLower.Replace(" ", String.Empty)
        If s = "." Or s = "" Then Result = Root : Return True
        ' Leading and trailing dots are dropped and runs of dots are collapsed, so "a..b." parses
        ' as a.b. Text made only of dots longer than one character ends up empty and is rejected.
        s = s.Trim("."c)
        While s.IndexOf("..") >= 0
            s = s.Replace("..", ".")
        End While

        If s.Length = 0 Then Return False
        If ParseBuf Is Nothing Then ReDim ParseBuf(320)
        Dim ts As Integer = 0
        Dim pp As Integer = 0
        Dim n As Integer
        Dim c1 As Integer
        While ts < s.Length
            n = 0
            Dim isIDN As Boolean = False
            While (ts + n) < s.Length
                c1 = AscW(s(ts + n))
                If c1 = 46S Then Exit While
                ' Control characters, space and DEL are rejected. Spaces were already removed
                ' above.
                If c1 < 33 OrElse c1 = 127 Then Return False
                ' Any character of 128 or more marks the whole label as IDN; without IDNAware that
                ' fails the parse.
                If c1 >= 128 Then
                    If Not IDNAware Then Return False
                    isIDN = True
                End If
                n += 1
            End While
            ' The limit of 63 applies to the encoded label, xn-- prefix included, not to the
            ' Unicode text.
            If isIDN Then
                Dim tLab As String = "xn--" & PunyEncode(s.Substring(ts, n))
                ts += n + 1
                n = tLab.Length
                If n > 63 Then Return False
                ' Rejects a name once its stored bytes would go past 255.
                If pp + n + 1 > 255 Then Return False
                ParseBuf(pp) = CByte(n)
                System.Text.Encoding.ASCII.GetBytes(tLab, 0, n, ParseBuf, pp + 1)
                pp += (n + 1)
            Else
                If n > 63 Then Return False
                If pp + n + 1 > 255 Then Return False
                ParseBuf(pp) = CByte(n)
                System.Text.Encoding.ASCII.GetBytes(s, ts, n, ParseBuf, pp + 1)
                ts += n + 1
                pp += (n + 1)
            End If

        End While

        ' Copies only the pp bytes used into a new array, since ParseBuf is reused by the next
        ' parse on this thread.
        Result = New DomName()
        Result.OBytes = New Byte(pp - 1) {}
        Array.Copy(ParseBuf, Result.OBytes, pp)
        Return True
    End Function
    ''' <summary>
    ''' Throwing version of TryParse; an ArgumentException is thrown when the text is not a valid
    ''' name.
    ''' </summary>
    Friend Shared Function Parse(ByVal s As String, Optional ByVal IDNAware As Boolean = True) As DomName
        Dim lb As DomName
        If Not TryParse(s, lb, IDNAware) Then Throw New ArgumentException("Not a valid string representing a domain name")
        Return lb
    End Function

    ''' <summary>
    ''' Bootstring (Punycode) decoding of a label with the xn-- already removed. The output is
    ''' limited to code points no higher than 65535, and uppercase digit letters are accepted as
    ''' well as lowercase.
    ''' </summary>
    Private Shared Function TryPunyDecode(ByVal s As String, ByRef Result As String) As Boolean
        'returns False if poorly formed punycode

        ' Extract the basic code points: Let h(b) be the number of
        '   basic code points before the last delimiter, or 0 if
        '   there is none, then copy the first h(b) code points to
        '   the output.

        Dim n As Integer
        Dim b As Integer = 0
        ' InStrRev returns 0 when there is no '-', giving n = -1 and an empty basic part. For
        ' "abc-de", n = 3, Result starts as "abc" and "de" is left to decode.
        n = InStrRev(s, "-") - 1
        If n >= 0 Then
            b = n
            Result = s.Substring(0, n)
            s = s.Substring(n + 1)
        Else
            Result = String.Empty
        End If

        ' Initialize the state Then go through the extended code
        '   points in order:

        Dim i As Integer = 0
        ' Decoder state begins at code point 128 with a bias of 72, and b tracks the output length
        ' used as the modulus below.
        Dim n2 As Integer = 128
        Dim bias As Integer = 72
        Dim ptS As Integer = 0

        Dim oldi, k, kbias, digit, t As Integer
        Dim c As Integer
        While ptS < s.Length

            ' Let oldi be the value of i.

            oldi = i

            ' Let w = 1, and then for k = base To base step base:
            '
            '      If position is now at end of input, return failure.
            '      Let c be the code point after incrementing position.
            '      If c is in the range a To z, let digit = c - 97.
            '      Else if c is in the range 0 To 9, let digit = c - 22.
            '      Else fail.
            '      Set i = i + digit * w.
            '      Let t = 1 if k <= bias, 26 if k >= bias + 26,
            '        else k - bias.
            '      If digit < t, break.
            '      Set w = w * (36 - t).
            '

            Dim w As Integer = 1
            k = 36
            While True
                If ptS >= s.Length Then Return False
                c = AscW(s(ptS)) : ptS += 1

                ' Digits map a to z to 0 to 25 and 0 to 9 to 26 to 35; c - 22 gives '0' (48) the
                ' value 26.
                If c >= 65 AndAlso c <= 90 Then
                    digit = c - 65
                ElseIf c >= 97 AndAlso c <= 122 Then
                    digit = c - 97
                ElseIf c >= 48 AndAlso c <= 57 Then
                    digit = c - 22
                Else
                    Return False
                End If

                ' Both this test and the one on w fail the decode instead of letting i or w
                ' overflow Integer.
                If digit > (Integer.MaxValue - i) \ w Then Return False
                i += (digit * w)

                If k <= bias Then
                    t = 1
                ElseIf k >= bias + 26 Then
                    t = 26
                Else
                    t = k - bias
                End If

                If digit < t Then Exit While
                If w > Integer.MaxValue \ (36 - t) Then Return False
                w *= (36 - t)
                k += 36
            End While

            ' Let bias = adapt(i - oldi, length(output) + 1,
            '    test oldi is 0).

            bias = PunyAdapt(i - oldi, b + 1, oldi = 0)

            ' i/(b+1) is necessarily an integer.  Let n = 
            '  n + i/(b+1), and i = i mod (b+1).

            n2 += (i \ (b + 1))
            ' Code points above 65535 would not fit in one ChrW character, so they fail the
            ' decode.
            If n2 < 0 Or n2 > 65535 Then Return False
            i = i Mod (b + 1)

            ' Insert n at position i of the output: 

            Result = Result.Insert(i, ChrW(n2))
            i += 1
            b += 1
        End While

        Return True
    End Function

    ''' <summary>
    ''' Bootstring encoding of one label, returned without the xn-- prefix, which TryParse adds.
    ''' Basic characters are copied lowercased, followed by '-' if there are any, and each non-ASCII
    ''' code point is then encoded in increasing order as a variable-length delta.
    ''' </summary>
    Private Shared Function PunyEncode(ByVal uc As String) As String

        ' Let n = initial_n = 128, delta = 0, bias = initial_bias,
        '   b = the number of basic code points in the input.
        ' Copy them to the output in order.

        Const base As Integer = 36
        Const tmin As Integer = 1
        Const tmax As Integer = 26
        Const initial_bias As Integer = 72

        Dim n, delta, b, bias, q, k, c, h As Integer, t As Integer
        Dim i As Integer

        Dim sb As New System.Text.StringBuilder

        n = 128
        delta = 0
        bias = initial_bias
        For i = 0 To uc.Length - 1
            ' h and b both count the basic characters; the main loop runs until h has covered
            ' every character in uc.
            If AscW(uc(i)) < 128 Then sb.Append(Char.ToLowerInvariant(uc(i)))
        Next
        h = sb.Length
        b = h
        If h > 0 Then sb.Append("-"c)

        ' Main loop: As long As the number of processed code points < 
        '   the number of all code points, do:
        While h < uc.Length

            ' Find the minimum code point >= n
            c = -1
            ' Picks the smallest code point not yet handled, which is at least n.
            For i = 0 To uc.Length - 1
                If AscW(uc(i)) >= n And (c = -1 Or AscW(uc(i)) < c) Then c = AscW(uc(i))
            Next

            ' Increase delta enough to advance the decoder's
            ' <n,i> state to <m,0>, but guard against overflow:
            'Assert: m - n <= (Int32.MaxValue - delta) / (h + 1) 
            delta += (c - n) * (h + 1)
            n = c

            For i = 0 To uc.Length - 1
                ' Output each code point < n
                If AscW(uc(i)) < n Then delta += 1
                'Assert delta <= MaxInt32

                If AscW(uc(i)) = n Then

                    ' Represent delta as a generalized variable-length integer:
                    q = delta

                    k = base
                    While True

                        If k <= bias Then
                            t = tmin
                        ElseIf k >= bias + tmax Then
                            t = tmax
                        Else
                            t = k - bias
                        End If

                        If q < t Then Exit While
                        sb.Append("".Chars(CByte(t + (q - t) Mod (36 - t))))
                        q = (q - t) \ (36 - t)

                        k += base
                    End While
                    sb.Append("".Chars(CByte(q)))
                    ' Adapts the bias after each encoded delta; the first delta is treated
                    ' differently because h equals b only then.
                    bias = PunyAdapt(delta, h + 1, h = b)
                    delta = 0
                    h += 1
                End If
            Next

            ' Moves past the code point just handled so the next loop looks for a larger one.
            delta += 1
            n += 1
        End While

        Return sb.ToString

    End Function

    ''' <summary>
    ''' Bootstring bias adaptation: the delta is scaled down (by 700 the first time, by 2 after
    ''' that) and then by the point count. It is divided by 35 until it falls to 455 or less, which
    ''' is 35 * 26 \ 2, and k gains 36 each step.
    ''' </summary>
    Private Shared Function PunyAdapt(ByVal delta As Integer, ByVal numpoints As Integer, ByVal firsttime As Boolean) As Integer
        Dim k As Integer

        delta = If(firsttime, delta \ 700, delta \ 2)
        delta += delta \ numpoints

        k = 0
        While delta > 455
            delta \= 35
            k += 36
        End While
        ' The final term puts the remainder in the range 0 to 35 with a skew of 38 before it is
        ' added to k.
        Return k + (36 * delta \ (delta + 38))

    End Function

    ''' <summary>
    ''' Returns the name without its first label, as a view over the same array. The root has no
    ''' parent and throws.
    ''' </summary>
    Friend Function Parent() As DomName
        Dim SegCt As Integer = SegmentCount()
        If SegCt = 0 Then Throw New Exception("Name has no parent")
        ' A one-label name gives the shared Root instead of a view at the end of the array; the
        ' two still compare equal because both have zero length.
        If SegCt = 1 Then Return Root
        Dim r As DomName
        r.OBytes = OBytes
        r.OffSet = OffSet + OBytes(OffSet) + 1
        Return r
    End Function

    ''' <summary>
    ''' Returns count labels starting at label index, counted from the left from 0; a count of zero
    ''' or less gives Root. For a.b.c, (1, 2) gives b.c and (0, 1) gives a.
    ''' </summary>
    Friend Function GetSegments(ByVal index As Integer, ByVal count As Integer) As DomName
        'index = 0 from left
        If count <= 0 Then Return Root
        Dim i As Integer = OffSet
        For o As Integer = 1 To index
            i += OBytes(i) + 1
        Next
        Dim ir As Integer = i
        For o As Integer = 1 To count
            ir += OBytes(ir) + 1
        Next
        ' A range that runs to the end of the name can share the array as a view; any other range
        ' is copied, because the stored form has no terminator that could mark an earlier end.
        If ir = OBytes.Length Then
            Dim r As New DomName
            r.OBytes = OBytes
            r.OffSet = i
            Return r
        Else
            Dim r As New DomName
            Dim BL As Integer = ir - i
            r.OBytes = New Byte(BL - 1) {}
            Array.Copy(OBytes, i, r.OBytes, 0, BL)
            Return r
        End If
    End Function

    'returns False if not an IPv4 dotted-decimal
    Friend Function TryGetIPBytes(ByRef ip() As Byte) As Boolean
        ' Reads the first four labels as IPv4 octets in written order, under the same digit,
        ' leading-zero and 255 rules as IsIPAddress. It does not require the name to end after the
        ' fourth label, and ip is only assigned on success.
        If OBytes.Length - OffSet = 0 Then Return False
        Dim p As Integer = OffSet
        Dim j As Integer
        Dim ipa(3) As Byte
        For i As Integer = 0 To 3
            If p >= OBytes.Length Then Return False
            j = OBytes(p)
            If j < 1 OrElse j > 3 Then Return False
            p += 1
            If j > 1 AndAlso OBytes(p) = 48 Then Return False
            Dim v As Int32 = 0
            For o As Integer = 1 To j
                If OBytes(p) < 48 OrElse OBytes(p) > 57 Then Return False
                v = v * 10 + OBytes(p) - 48
                p += 1
            Next
            If v > 255 Then Return False
            ipa(i) = CByte(v)
        Next
        ip = ipa
        Return True
    End Function

    ''' <summary>
    ''' Result of TryParseAsReversedIP: the decoded address, whether the name lay directly under the
    ''' standard reverse zone, and the labels that follow the address part.
    ''' </summary>
    Public NotInheritable Class ReversedIP
        Friend Address As IPAddr
        Friend IsStandardZone As Boolean
        Friend ParentName As DomName
        ''' <summary>
        ''' True only when an address was decoded and its parent is not the standard zone.
        ''' </summary>
        Friend Function HasCustomParent() As Boolean
            If Address Is Nothing OrElse IsStandardZone Then Return False
            Return True
        End Function
    End Class
    ''' <summary>
    ''' Recognises a reverse-lookup name. With 33 or more labels it first tries 32 single-hex-digit
    ''' labels as an IPv6 address, and falls back to IPv4 if that fails. The IPv4 form needs at
    ''' least 5 labels: four for the address and at least one more. It returns Nothing when neither
    ''' form fits.
    ''' </summary>
    Public Function TryParseAsReversedIP() As ReversedIP
        If SegmentCount() < 5 Then Return Nothing
        ' Hex digits must be lowercase a to f; any other byte or label length drops through to the
        ' IPv4 attempt.
        If SegmentCount() >= 33 Then
            Dim tba(15) As Byte
            Dim pos As Integer = OffSet
            For i As Integer = 31 To 0 Step -1
                If OBytes(pos) <> 1 Then GoTo TryIPv4
                pos += 1
                Dim b As Byte = OBytes(pos)
                Dim b4 As Integer
                If b >= 48 AndAlso b <= 57 Then
                    b4 = OBytes(pos) - 48 '0-9
                ElseIf b >= 97 AndAlso b <= 102 Then
                    b4 = OBytes(pos) - 87 'a-f
                Else
                    GoTo TryIPv4
                End If
                ' Labels run from the least significant nibble upward, so the first label is the
                ' low nibble of byte 15. Odd i comes first, going downward, and assigns the low
                ' nibble; the next even i then adds the high nibble, so nothing from the previous
                ' byte is carried over.
                If (i And 1) = 1 Then
                    tba(i >> 1) = CByte(b4)
                Else
                    tba(i >> 1) += CByte(b4 << 4)
                End If
                pos += 1
            Next
            Dim ip64 As ReversedIP = New ReversedIP()
            ip64.Address = IPAddr.FromBytes(tba)
            ' The standard case is exactly 32 nibble labels plus the two labels of IP6Arpa; any
            ' other parent becomes ParentName instead.
            If SegmentCount() = 34 AndAlso EndsWith(IP6Arpa) Then
                ip64.IsStandardZone = True
                ip64.ParentName = IP6Arpa
            Else
                ip64.IsStandardZone = False
                ip64.ParentName = GetSegments(32, SegmentCount() - 32)
            End If
            Return ip64
        End If
TryIPv4:
        Dim ba(3) As Byte
        Dim p As Integer = OffSet
        Dim j As Integer
        For i As Integer = 3 To 0 Step -1
            j = OBytes(p)
            If j < 1 OrElse j > 3 Then Return Nothing
            p += 1
            Dim n As Int32 = 0
            For k As Integer = 1 To j
                If OBytes(p) < 48 OrElse OBytes(p) > 57 Then Return Nothing
                n = n * 10 + OBytes(p) - 48
                p += 1
            Next
            If n > 255 Then Return Nothing
            ba(i) = CByte(n)
        Next
        Dim ip As ReversedIP = New ReversedIP()
        ip.Address = IPAddr.FromBytes(ba)
        ' Standard only with exactly six labels ending in InAddrArpa; otherwise ParentName holds
        ' everything after the four octet labels.
        If SegmentCount() = 6 AndAlso EndsWith(InAddrArpa) Then
            ip.IsStandardZone = True
            ip.ParentName = InAddrArpa
        Else
            ip.IsStandardZone = False
            ip.ParentName = GetSegments(4, SegmentCount - 4)
        End If
        Return ip
    End Function

    ''' <summary>
    ''' Appends the wire form and its terminating zero to the builder.
    ''' </summary>
    Friend Sub AppendToBABuilder(ByVal BAB As ByteBuilder)
        BAB.AppendBytes(OBytes, OffSet, OBytes.Length - OffSet)
        BAB.AppendByte(0)
    End Sub

    ''' <summary>
    ''' Canonical DNS order: labels are compared from the rightmost, bytes unsigned, with a shorter
    ''' label first when one is a prefix of the other, and the name with fewer labels first when all
    ''' shared labels match. For example, b.example sorts before a.c.example, because b is less than
    ''' c.
    ''' </summary>
    Friend Shared Function CompareCanonical(ByVal d1 As DomName, ByVal d2 As DomName) As Integer
        Dim r As Integer
        Dim d1p As List(Of Integer) = d1.GetSegStartList
        Dim d2p As List(Of Integer) = d2.GetSegStartList
        Dim s1, s2 As Integer, l1, l2 As Integer
        For i As Integer = 1 To Math.Min(d1p.Count, d2p.Count)
            s1 = d1p(d1p.Count - i)
            l1 = d1.OBytes(s1)
            s2 = d2p(d2p.Count - i)
            l2 = d2.OBytes(s2)
            For j As Integer = 1 To Math.Min(l1, l2)
                r = d1.OBytes(s1 + j).CompareTo(d2.OBytes(s2 + j))
                If r <> 0 Then Return r
            Next
            r = l1.CompareTo(l2)
            If r <> 0 Then Return r
        Next
        Return d1p.Count.CompareTo(d2p.Count)
    End Function
    ''' <summary>
    ''' Absolute indices in OBytes of each label's length byte, from left to right.
    ''' </summary>
    Private Function GetSegStartList() As List(Of Integer)
        Dim r As New List(Of Integer)
        Dim i As Integer = OffSet
        While i < OBytes.Length
            r.Add(i)
            i += OBytes(i) + 1
        End While
        Return r
    End Function

    ''' <summary>
    ''' Same labels in reverse order, each label's bytes unchanged. For 1a2bc (a.bc) it builds 2bc1a
    ''' (bc.a), filling the new array from its end.
    ''' </summary>
    Friend Function ReverseSegments() As DomName
        Dim r As DomName
        r.OBytes = New Byte(OBytes.Length - OffSet - 1) {}
        Dim i As Integer = OffSet
        Dim j As Integer = OBytes.Length - OffSet
        Dim l As Integer
        While i < OBytes.Length
            l = OBytes(i) + 1
            Array.Copy(OBytes, i, r.OBytes, j - l, l)
            i += l : j -= l
        End While
        Return r
    End Function

    Friend Function MakeCanonicalKey(ByVal dropTopSegments As Integer) As DomName
        Dim si, sn As Integer, r As DomName
        Dim keep As Integer = SegmentCount() - dropTopSegments
        If keep < 0 Then Throw New Exception("Attempt to drop more segments than present")
        si = OffSet
        For i As Integer = 1 To keep : si += OBytes(si) + 1 : Next
        sn = si - OffSet
        r.OBytes = New Byte(sn - 1) {}
        si = OffSet
        Dim l As Integer
        For i As Integer = 1 To keep
            l = OBytes(si) + 1
            Array.Copy(OBytes, si, r.OBytes, sn - l, l)
            si += l : sn -= l
        Next
        Return r
    End Function

    ''' <summary>
    ''' Yields this name, then each parent in turn, ending with the root, which is yielded once.
    ''' </summary>
    <Diagnostics.DebuggerStepThrough()> _
    Public Iterator Function UpToRoot() As Collections.Generic.IEnumerable(Of DomName)
        Dim dn As DomName = Me
        Do
            Yield dn
            If dn.IsRoot() Then Exit Do
            dn = dn.Parent
        Loop
    End Function

    ''' <summary>
    ''' Yields this name and its parents, stopping after the first one with toSegCt labels or fewer;
    ''' a name already that short yields only itself.
    ''' </summary>
    <Diagnostics.DebuggerStepThrough()> _
    Public Iterator Function UpToLevel(ByVal toSegCt As Integer) As Collections.Generic.IEnumerable(Of DomName)
        Dim dn As DomName = Me
        Do
            Yield dn
            If dn.SegmentCount <= toSegCt Then Exit Do
            dn = dn.Parent
        Loop
    End Function

    Public Function Level(ByVal lvl As Integer) As DomName
        Dim ul As Integer = SegmentCount()
        If lvl = ul Then Return Me
        If lvl > ul Then Throw New ArgumentException("Requested level is higher than supplied domain name", "lvl")
        Dim r As DomName, p As Integer = OffSet
        While ul > lvl
            p += OBytes(p) + 1
            ul -= 1
        End While
        r.OBytes = OBytes
        r.OffSet = p
        Return r
    End Function

    ''' <summary>
    ''' Passes this name's stored bytes, offset and length to the plug-in name type.
    ''' </summary>
    Public Function ToPlugInDom() As WelviLix.SimpleDNS.Plugin.DomainName
        Return WelviLix.SimpleDNS.Plugin.DomainName.FromBytesNT(OBytes, OffSet, OBytes.Length - OffSet)
    End Function

    ''' <summary>
    ''' Takes the plug-in name's bytes as the new array, with OffSet 0.
    ''' </summary>
    Public Shared Function FromPlugInDom(ByVal pidom As WelviLix.SimpleDNS.Plugin.DomainName) As DomName
        Dim r As DomName
        r.OBytes = pidom.GetBytesNT
        Return r
    End Function

End Structure
