Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography

''' <summary>
''' Represents a fully qualified DNS domain name
''' </summary>
''' <remarks>
''' The empty domain (ie. root) doesn't have a bytearray of size 0 - it is zero bytes (only a 0x00 terminator)<br/>
''' If there is no terminating 0x00 then the name is in memory and hasn't been validated <br/>
''' </remarks>
<DebuggerDisplay("{DebuggerValue}")> _
Partial Public Structure DomName
    Implements IEquatable(Of DomName)
    Implements IComparable(Of DomName)

    ''' <summary>
    ''' Scratch buffer, one per thread, so parses on different threads never share it. ThreadStatic
    ''' initialisers would run only on the first thread, so it is allocated lazily. The 321 bytes
    ''' cover the highest index written: offset 255 plus a 64-byte label, written before that label
    ''' is rejected, gives 319.
    ''' </summary>
    <ThreadStatic()> _
    Private Shared ParseBuf() As Byte

    ''' <summary>
    ''' FromBytes drops the terminator, so Root is a zero-length array.
    ''' </summary>
    Friend Shared ReadOnly Root As DomName = DomName.FromBytes(New Byte() {0}, 0, 1)
    Friend Shared ReadOnly InAddrArpa As DomName = DomName.Parse("in-addr.arpa", False)
    Friend Shared ReadOnly IP6Arpa As DomName = DomName.Parse("ip6.arpa", False)
    Friend Shared ReadOnly Localhost As DomName = DomName.Parse("localhost", False)
    Friend Shared ReadOnly VersionBind As DomName = DomName.Parse("version.bind", False)
    Friend Shared ReadOnly _zonelist As DomName = DomName.Parse("_zonelist", False)
    Friend Shared ReadOnly master_zonelist As DomName = DomName.Parse("master._zonelist", False)

    ''' <summary>
    ''' Length-prefixed labels with no terminating zero byte. OffSet marks where this name starts,
    ''' so views made by Parent, GetSegments and Level share one array. A default DomName has no
    ''' array, and only IsRoot accepts that.
    ''' </summary>
    Private OBytes() As Byte
    Private OffSet As Integer
    ' Set by the segment iterators; SegmentCount() always counts.
    Private _SegmentCount As Byte

    Friend Function SegmentCount() As Integer
        Dim pos As Integer
        Dim ct As Integer

        ct = 0
        pos = OffSet
        Do While (pos < OBytes.Length)
            ct += 1
            pos += OBytes(pos) + 1
        Loop

        Return ct
    End Function

    Private ReadOnly Property ByteLength() As Integer
        Get
            Return (OBytes.Length - OffSet)
        End Get
    End Property

    Friend Function DebugOutput() As String
        Return DebuggerValue
    End Function

    Public ReadOnly Property DebuggerValue() As String
        Get
            Dim idnaS As String, s As String

            idnaS = ToString(True)
            s = ToString(False)
            ' Shows the raw form in brackets when Punycode decoding changed the text.
            If idnaS <> s Then
                Return idnaS + " [" + s + "]"
            Else
                Return s
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns a jenkins hash of the fqdn
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        ' Jenkins one-at-a-time hash over the same bytes Equals compares, so it is case-sensitive
        ' and ignores the rest of a shared array.
        Dim i As Integer
        Dim hash As UInt32 = 0

        For i = OffSet To OBytes.Length - 1
            hash += OBytes(i)
            hash += (hash << 10)
            hash = hash Xor (hash >> 6)
        Next
        hash += (hash << 3)
        hash = hash Xor (hash >> 11)
        hash += (hash << 15)

        Dim val As UInt32 = hash

        ' Reinterprets the 32 bits as a signed value. For example, 0x80000000 gives -(2147483647 -
        ' 0) - 1 = Int32.MinValue, and 0xFFFFFFFF gives -1.
        If val < 2147483648L Then
            Return CInt(val)
        Else
            Return -(Int32.MaxValue - CInt(val And Int32.MaxValue)) - 1I
        End If
    End Function

    ''' <summary>
    ''' Converts a domain name to its string representation in ASCII form.
    ''' </summary>
    ''' <remarks>
    ''' PunyCode characters will be converted to Unicode if appropriate.<br/>
    ''' Does not try to convert IDNA labels to Unicode - for certain characters
    ''' the conversion is not reversible and only idnaToFQDN or PunyDecode give the correct result.
    ''' </remarks>
    ''' <returns></returns>
    Public Overrides Function ToString() As String
        Return ToString(True)
    End Function

    ''' <summary>
    ''' Converts a domain name to its string representation 
    ''' </summary>
    ''' <remarks>
    ''' If IDNAware, then PunyCode characters will be converted to Unicode if appropriate.<br/>
    ''' Does not try to convert IDNA labels to Unicode - for certain characters
    ''' the conversion is not reversible and only idnaToFQDN or PunyDecode give the correct result.
    ''' </remarks>
    ''' <returns></returns>
    Public Overloads Function ToString(ByVal IDNAware As Boolean) As String
        ' Bytes outside 32-126 are shown as '?', so the text cannot always be parsed back to the
        ' same name.
        If OBytes.Length - OffSet = 0 Then Return "<root>"

        Dim pos As Integer = OffSet
        If IDNAware Then
            Dim sb As New System.Text.StringBuilder
            Dim i As Integer
            Do
                Dim segLen As Integer = OBytes(pos)
                Dim ch2(segLen - 1) As Char

                For i = 0 To segLen - 1
                    Dim c As Integer = OBytes(pos + i + 1)
                    If c > 31 AndAlso c < 127 Then
                        ch2(i) = ChrW(c)
                    Else
                        ch2(i) = "?"c
                    End If
                Next
                pos += segLen + 1

                Dim punydecoded As String = Nothing
                ' Only labels longer than five bytes that start with "xn--" are decoded. If
                ' decoding fails, the raw label is kept.
                If segLen > 5 AndAlso Left(New String(ch2), 4) = "xn--" AndAlso TryPunyDecode(Mid(New String(ch2), 5), punydecoded) Then
                    sb.Append(punydecoded)
                Else
                    sb.Append(ch2)
                End If

                If pos >= OBytes.Length Then Exit Do
                sb.Append(".")
            Loop
            Return sb.ToString
        Else
            Dim resultBytes(OBytes.Length - OffSet - 2) As Char
            Dim i As Integer
            Dim p As Integer

            p = 0
            Do
                Dim segLen As Integer = OBytes(pos)
                For i = 0 To segLen - 1
                    Dim c As Integer = OBytes(pos + i + 1)
                    If c > 31 AndAlso c < 127 Then
                        resultBytes(p + i) = ChrW(c)
                    Else
                        resultBytes(p + i) = "?"c
                    End If
                Next
                pos += segLen + 1
                If pos >= OBytes.Length Then Return New String(resultBytes)

                p += segLen
                resultBytes(p) = "."c
                p += 1
            Loop
        End If
    End Function

    ''' <summary>
    ''' Converts a domain name to its string representation interpreting it as an e-mail address
    ''' </summary>
    ''' <remarks>
    ''' PunyCode characters will be converted to Unicode if appropriate.<br/>
    ''' Does not try to convert IDNA labels to Unicode - for certain characters
    ''' the conversion is not reversible and only idnaToFQDN or PunyDecode give the correct result.
    ''' </remarks>
    ''' <returns></returns>
    Public Function ToEmail(Optional ByVal IDNAware As Boolean = True) As String
        Dim segCt As Integer = SegmentCount()
        If segCt < 2 Then Return ToString(IDNAware)

        Return GetSegments(0, 1).ToString(IDNAware) & "@" & GetSegments(1, segCt - 1).ToString(IDNAware)
    End Function

    ''' <summary>
    ''' Check if the domain name is an IP address in dotted notation (A.B.C.D)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsIPAddress() As Boolean
        If OBytes.Length - OffSet = 0 Then Return False
        Dim pos As Integer = OffSet
        For i As Integer = 1 To 4
            If pos >= OBytes.Length Then Return False
            Dim l As Integer = OBytes(pos)
            If l < 1 OrElse l > 3 Then Return False
            pos += 1
            If l > 1 AndAlso OBytes(pos) = 48 Then Return False

            Dim n As Integer = 0
            For k As Integer = 1 To l
                If OBytes(pos) < 48 OrElse OBytes(pos) > 57 Then Return False
                n = n * 10 + OBytes(pos) - 48
                pos += 1
            Next
            If n > 255 Then Return False
        Next

        ' Exactly four labels are required, so 1.2.3.4.example is not an address.
        If pos = OBytes.Length Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Check if the domain name is a subdomain of www
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function StartsWithWWW() As Boolean
        If (OBytes.Length - OffSet) = 0 Then Return False
        ' Matches only a first label of exactly lowercase "www".
        If OBytes(OffSet) <> 3 Then Return False
        If OBytes(OffSet + 1) <> &H77 Then Return False
        If OBytes(OffSet + 2) <> &H77 Then Return False
        If OBytes(OffSet + 3) <> &H77 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Check if the domain name is a wildcard (IE. 1 character = *)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsWildcard() As Boolean
        If (OBytes.Length - OffSet) < 2 Then Return False
        If OBytes(OffSet) <> 1 Then Return False
        If OBytes(OffSet + 1) <> &H2A Then Return False
        Return True
    End Function

    Friend Function IsRoot() As Boolean
        ' A default DomName with no array also counts as root.
        If OBytes IsNot Nothing AndAlso OBytes.Length - OffSet <> 0 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Check wildcard name matching (RFC 1034 4.3.3)
    ''' </summary>
    ''' <param name="wcDom"></param>
    ''' <param name="other"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function WildcardMatch(ByVal wcDom As DomName, ByVal other As DomName) As Boolean
        If (wcDom.OBytes.Length - wcDom.OffSet) < 2 Then Return False
        If wcDom.OBytes(wcDom.OffSet) <> 1 Then Return False
        If wcDom.OBytes(wcDom.OffSet + 1) <> &H2A Then Return False

        Dim parentDom As DomName = wcDom.Parent
        ' Any name that lies strictly below the parent, at any depth, matches.
        Return other.ByteLength > parentDom.ByteLength AndAlso other.EndsWith(parentDom)
    End Function

    ''' <summary>
    ''' Check if the domain name ends with the specified domain name
    ''' </summary>
    ''' <param name="ewDom"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function EndsWith(ByVal ewDom As DomName) As Boolean
        Dim pos As Integer
        Dim ewlen As Integer = ewDom.ByteLength

        ' Every name ends with root.
        If ewlen = 0 Then Return True

        pos = OffSet
        ' Skips whole labels from the left, so a match can only start on a label boundary; for
        ' example badexample.com does not end with example.com.
        While OBytes.Length - pos > ewlen
            pos += OBytes(pos) + 1
        End While
        ' Skipping overshot the length, so no label starts exactly there.
        If OBytes.Length - pos < ewlen Then Return False

        Dim tmp As DomName
        tmp.OBytes = OBytes
        tmp.OffSet = pos
        Return (ewDom = tmp)
    End Function

    ''' <summary>
    ''' Check if the domain name starts with the specified domain name
    ''' </summary>
    ''' <param name="swDom"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function StartsWith(ByVal swDom As DomName) As Boolean
        If swDom.SegmentCount > SegmentCount() Then Return False
        Return GetSegments(0, swDom.SegmentCount) = swDom
    End Function

    ''' <summary>
    ''' Decompress a fqdn from a message and get a cached parent domain name if available
    ''' </summary>
    ''' <param name="MsgBA">The data to unzip from</param>
    ''' <param name="posCache">A cache of domain names keyed by their offset within the message data</param>
    ''' <param name="PreserveCase">If true, then preserve case in names, otherwise convert everything to lower case for better compression</param>
    ''' <param name="FromPos">Updated to position of terminating byte if unzipping succeeded, or unchanged if it failed</param>
    ''' <param name="rtDom">Returns the decompressed domain name</param>
    ''' <returns>True if successful, otherwise false</returns>
    ''' <remarks></remarks>
    Friend Shared Function TryUnzip(ByVal MsgBA() As Byte, ByVal posCache As Dictionary(Of Integer, DomName), ByVal PreserveCase As Boolean, _
                                    ByRef FromPos As Integer, ByRef rtDom As DomName) As Boolean
        If MsgBA(FromPos) = 0 Then
            FromPos += 1
            rtDom = Root
            Return True
        End If

        Dim msgPos As Integer = FromPos 'position in MsgBA
        Dim startPos As Integer = msgPos 'start of the name in MsgBA
        Dim domPos As Integer = 0 'position in new domain byte array
        Dim ptrCt As Integer = 0 'number of pointers we've followed
        Dim outLen As Integer = 0 'length of output byte array

        Dim segCt As Integer = 0
        Dim b As Integer
        Dim itmp As DomName
        Dim blen As Integer

        'check pointers and get output length and count of segments
        Do
            If msgPos >= MsgBA.Length Then Return False 'out of range of message
            ' A cached name can only be returned whole after a pointer has been followed and
            ' before any label has been counted. Cached names are lowercased, so the cache is
            ' never used when case must be preserved.
            If ptrCt > 0 AndAlso outLen = 0 AndAlso Not PreserveCase AndAlso posCache.TryGetValue(msgPos, itmp) Then
                rtDom = itmp
                Return True
            End If

            b = MsgBA(msgPos)
            Select Case b
                Case 0 'end
                    ' FromPos always ends up just after the name's first terminator or first
                    ' pointer in the message, however many pointers are then followed.
                    If ptrCt = 0 Then FromPos = msgPos + 1
                    Exit Do
                Case Is >= 192 'pointer
                    If msgPos + 1 >= MsgBA.Length Then Return False 'missing second byte of pointer
                    ' A pointer ends the name in place, so the next field starts two bytes later.
                    If ptrCt = 0 Then FromPos = msgPos + 2
                    ptrCt += 1
                    ' Caps the number of pointer hops at 24, so a pointer loop in the message
                    ' fails instead of spinning forever.
                    If ptrCt >= 25 Then Return False 'too many pointers
                    ' A pointer's low 14 bits are an offset from the start of the message; for
                    ' example the bytes C0 0C point to offset 12.
                    msgPos = ((CInt(b) And &H3F) << 8) + MsgBA(msgPos + 1)
                Case Is <= 63 'label
                    msgPos += b + 1
                    outLen += b + 1
                    ' outLen counts length bytes and label bytes but not the terminator.
                    If outLen > 255 Then Return False 'name more than 255 bytes
                    segCt += 1
                ' Values 64 to 191 have top bits 01 or 10, so they are neither plain labels nor
                ' pointers.
                Case Else
                    Return False   'invalid label type
            End Select
        Loop

        ' Only reached when the name was nothing but pointers leading to a terminator.
        If outLen = 0 Then
            rtDom = Root
            Return True
        End If

        'copy data from original to new byte array
        msgPos = startPos
        domPos = 0
        rtDom = Nothing
        ' The first pass worked out the exact size and checked every bound, so the copy pass reads
        ' without rechecking.
        ReDim rtDom.OBytes(outLen - 1)
        Do
            b = MsgBA(msgPos)
            If b = 0 Then Exit Do

            ' If a cached suffix is met partway through, its bytes finish the name. If it is met
            ' at the start, the cached instance is returned and shares its array.
            If Not PreserveCase AndAlso posCache.TryGetValue(msgPos, itmp) Then
                If domPos = 0 Then
                    rtDom = itmp
                    Return True
                End If
                Array.Copy(itmp.OBytes, itmp.OffSet, rtDom.OBytes, domPos, itmp.ByteLength)
                Exit Do
            End If

            If b >= 192 Then
                msgPos = ((CInt(b) And &H3F) << 8) + MsgBA(msgPos + 1)
            Else
                If PreserveCase Then
                    Array.Copy(MsgBA, msgPos, rtDom.OBytes, domPos, b + 1)
                Else
                    Dim c As Byte

                    rtDom.OBytes(domPos) = MsgBA(msgPos)
                    For j As Integer = 1 To b
                        c = MsgBA(msgPos + j)
                        ' Lowercases ASCII A-Z by setting bit 0x20, for example 0x51 'Q' becomes
                        ' 0x71 'q'. All other bytes are kept as they are.
                        If c <= &H5A AndAlso c >= &H41 Then
                            rtDom.OBytes(domPos + j) = c Or CByte(32)
                        Else
                            rtDom.OBytes(domPos + j) = c
                        End If
                    Next
                End If
                msgPos += b + 1
                domPos += b + 1
            End If
        Loop

        'add cache entries for parents of this name
        If Not PreserveCase Then
            msgPos = startPos
            itmp = rtDom
            Do
                b = MsgBA(msgPos)
                If b = 0 Then Exit Do
                ' Everything beyond an offset that is already cached is cached too, so the walk
                ' can stop here.
                If posCache.ContainsKey(msgPos) Then Exit Do 'parent already in cache
                posCache.Add(msgPos, itmp)

                If b >= 192 Then
                    msgPos = ((CInt(b) And &H3F) << 8) + MsgBA(msgPos + 1)
                Else
                    ' Parent returns a view on the same array, so the cache entries share one
                    ' allocation.
                    itmp = itmp.Parent 'can't fail here because we've already checked domain name meets length requirements
                    msgPos += b + 1
                End If
            Loop
        End If

        Return True
    End Function

    ''' <summary>
    ''' Skips the name in a message data array
    ''' </summary>
    ''' <param name="msgBA">The data to skip within</param>
    ''' <param name="msgLen">FileLength of message data</param>
    ''' <param name="pos">Updated to position after name if skip succeeded, or unchanged if it failed</param>
    ''' <returns>True if successful, otherwise false</returns>
    ''' <remarks></remarks>
    Friend Shared Function TrySkip(ByVal msgBA() As Byte, ByVal msgLen As Integer, ByRef pos As Integer) As Boolean
        Dim b As Integer
        Dim segLen As Integer

        Do
            If pos >= msgLen Then Return False
            b = msgBA(pos)
            Select Case b
                Case 0
                    pos += 1
                    Return True
                Case Is >= 192  'pointer
                    If pos + 1 >= msgLen Then Return False 'missing second byte of pointer
                    pos += 2
                    Return True
                Case Is <= 63   'label
                    segLen = msgBA(pos)
                    pos += segLen + 1
                Case Else
                    Return False 'invalid label
            End Select
        Loop
    End Function

    ''' <summary>
    ''' Create a domain name from a region of a byte array
    ''' </summary>
    ''' <param name="ba">The array containing the domain name</param>
    ''' <param name="FromPos">The start of the region</param>
    ''' <param name="Length">The length of the region (at least the first byte of the terminating byte of the name)</param>
    ''' <returns>The domain name</returns>
    ''' <remarks></remarks>
    Friend Shared Function FromBytes(ByVal ba() As Byte, ByVal FromPos As Integer, ByVal Length As Integer) As DomName
        Dim rt As New DomName
        ' Length includes the terminator, which is dropped. Length 1 gives a zero-length array,
        ' which is root.
        ReDim rt.OBytes(Length - 2)
        Array.Copy(ba, FromPos, rt.OBytes, 0, Length - 1)
        Return rt
    End Function

    ''' <summary>
    ''' Extract a domain name and update a position in the byte array
    ''' </summary>
    ''' <param name="ba">The byte array to extract from</param>
    ''' <param name="FromPos">On entry, the start of the name. On exit, the position after the name.</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' This method assumes well formed input, so only use it with trusted data that has already been validated
    ''' </remarks>
    Friend Shared Function FromBytes(ByVal ba() As Byte, ByRef FromPos As Integer) As DomName
        Dim pos As Integer
        pos = FromPos
        ' Handles uncompressed names only; a pointer byte would be read as a length. For example,
        ' a 17-byte name starting at 10 leaves FromPos at 27.
        Do While ba(pos) <> 0
            pos += ba(pos) + 1
        Loop
        Dim rt As New DomName
        ReDim rt.OBytes(pos - FromPos - 1)
        Array.Copy(ba, FromPos, rt.OBytes, 0, pos - FromPos)
        FromPos = pos + 1
        Return rt
    End Function

    ''' <summary>
    ''' Returns a new domain name with all labels converted to lowercase.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ToLower() As DomName
        Dim pos As Integer
        Dim segLen As Byte
        Dim b As Byte
        Dim copied As Boolean = False
        Dim outBytes() As Byte

        ReDim outBytes(OBytes.Length - OffSet - 1)

        pos = OffSet
        Dim pos2 As Integer = 0
        While (pos < OBytes.Length)
            outBytes(pos2) = OBytes(pos)
            For i As Integer = 1 To OBytes(pos)
                pos += 1
                pos2 += 1
                b = OBytes(pos)
                If b >= &H41 And b <= &H5A Then
                    b += &H20
                    copied = True
                End If
                outBytes(pos2) = b
            Next
            pos += 1
            pos2 += 1
        End While

        ' Returns this same value when nothing changed, so the result may share the array and
        ' offset.
        If copied Then
            Dim rv As New DomName
            rv.OBytes = outBytes
            Return rv
        Else
            Return Me
        End If
    End Function

    ''' <summary>
    ''' Copies the unzipped domain name to the specified byte array
    ''' </summary>
    ''' <param name="toBA"></param>
    ''' <param name="toPos"></param>
    ''' <remarks></remarks>
    Friend Sub CopyBytesTo(ByVal toBA() As Byte, ByVal toPos As Integer)
        ' Writes ByteLength + 1 bytes including the terminator, so toBA needs room for Length().
        Dim c As Integer = OBytes.Length - OffSet
        Array.Copy(OBytes, OffSet, toBA, toPos, c)
        toBA(toPos + c) = 0
    End Sub

    ''' <summary>
    ''' Copies a number of bytes of the domain name to the specified byte array
    ''' </summary>
    ''' <param name="toBA">The array to copy to</param>
    ''' <param name="toPos">The starting position in the byte array to copy to</param>
    ''' <param name="count">The number of bytes to copy</param>
    ''' <remarks></remarks>
    Friend Sub CopyBytesTo(ByVal toBA() As Byte, ByVal toPos As Integer, ByVal count As Integer)
        Dim bloffset As Integer = OBytes.Length - OffSet
        ' A count beyond the label bytes writes the whole name plus its terminator. A smaller
        ' count writes only that many bytes, with no terminator.
        If count > bloffset Then
            Array.Copy(OBytes, OffSet, toBA, toPos, bloffset)
            toBA(toPos + bloffset) = 0
        Else
            Array.Copy(OBytes, OffSet, toBA, toPos, count)
        End If
    End Sub

    ''' <summary>
    ''' Get the domain name's byte data as a standalone array
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetBytes() As Byte()
        Dim tmpLen As Integer = OBytes.Length - OffSet
        Dim rtBA(tmpLen) As Byte
        Array.Copy(OBytes, OffSet, rtBA, 0, tmpLen)
        rtBA(tmpLen) = 0
        Return rtBA
    End Function

    ''' <summary>
    ''' Get the length of the unzipped domain name (including terminating byte)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function Length() As Integer
        ' Wire length including the terminator; root gives 1.
        Return (OBytes.Length - OffSet) + 1
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If Not TypeOf obj Is DomName Then Return False
        Return Equals1(DirectCast(obj, DomName))
    End Function

    ''' <summary>
    ''' Compares two domain names
    ''' </summary>
    ''' <param name="d2"></param>
    ''' <returns></returns>
    ''' <remarks>Could probably make this faster by running 32 or 64 bit instead of byte</remarks>
    Public Function Equals1(ByVal d2 As DomName) As Boolean Implements IEquatable(Of DomName).Equals 'Return True if equal
        Dim i As Integer
        ' Views on the same array at the same offset are equal. Otherwise bytes are compared
        ' exactly, so case matters.
        If OBytes Is d2.OBytes AndAlso OffSet = d2.OffSet Then Return True
        Dim Len As Integer = OBytes.Length - OffSet
        If Len <> d2.OBytes.Length - d2.OffSet Then Return False
        i = d2.OffSet
        For j As Integer = OffSet To OBytes.Length - 1
            If OBytes(j) <> d2.OBytes(i) Then Return False
            i += 1
        Next
        Return True
    End Function

    ''' <summary>
    ''' Compares two domain names
    ''' </summary>
    ''' <param name="d1"></param>
    ''' <param name="d2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator =(ByVal d1 As DomName, ByVal d2 As DomName) As Boolean 'Return True if equal
        Return d1.Equals1(d2)
    End Operator
    ''' <summary>
    ''' Compares two domain names
    ''' </summary>
    ''' <param name="d1"></param>
    ''' <param name="d2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator <>(ByVal d1 As DomName, ByVal d2 As DomName) As Boolean 'Return True if not equal
        Return Not d1.Equals1(d2)
    End Operator

    ''' <summary>
    ''' Joins two domain names
    ''' </summary>
    ''' <param name="d1"></param>
    ''' <param name="d2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator &(ByVal d1 As DomName, ByVal d2 As DomName) As DomName
        Dim rt As New DomName
        Dim l1, l2 As Integer

        ' Lengths are not checked here; callers must keep the result within 255 bytes.
        l1 = d1.OBytes.Length - d1.OffSet
        l2 = d2.OBytes.Length - d2.OffSet
        ReDim rt.OBytes(l1 + l2 - 1)
        Array.Copy(d1.OBytes, d1.OffSet, rt.OBytes, 0, l1)
        Array.Copy(d2.OBytes, d2.OffSet, rt.OBytes, l1, l2)

        Return rt
    End Operator

    ''' <summary>
    ''' Parse a domain name in master file format relative to an origin
    ''' </summary>
    ''' <param name="MFStr">Domain name in master file format, eg. "example.com." or just "example"</param>
    ''' <param name="Origin">Domain to use as origin</param>
    ''' <param name="ToName">Updated with result if the parse succeeded</param>
    ''' <returns>True if parse succeeded, otherwise false</returns>
    ''' <remarks>Presumes any domain name not ending in a dot is relative to the origin</remarks>
    Public Shared Function TryParseMFString(ByVal MFStr As String, ByVal Origin As DomName, ByRef ToName As DomName) As Boolean
        If MFStr.Length = 0 Then Return False

        If MFStr.Length = 1 Then
            If MFStr = "@" Then
                ToName = Origin
                Return True
            ElseIf MFStr = "." Then
                ToName = DomName.Root
                Return True
            End If
        End If

        'allocate static parsebuf 
        If ParseBuf Is Nothing Then ReDim ParseBuf(320)

        Dim segLen As Integer = 0

        Dim offs As Integer = 0
        Dim outpos As Integer = 0
        Dim charcode As Integer

        'parse string into ParseBuffer
        While offs < MFStr.Length
            Dim c As Integer = AscW(MFStr(offs))
            Select Case c
                Case 46 'dot
                    ' Empty labels from a leading dot or ".." are rejected, unlike in TryParse.
                    If segLen = 0 Then Return False
                    ParseBuf(outpos) = segLen
                    outpos += segLen + 1
                    segLen = 0
                    If outpos > 255 Then Return False
                    ' A trailing dot makes the name absolute, so the origin is not appended.
                    If offs + 1 = MFStr.Length Then
                        ToName = DomName.FromBytes(ParseBuf, 0, outpos + 1)
                        Return True
                    End If
                Case 92  'backslash
                    offs += 1
                    If offs >= MFStr.Length Then Return False
                    c = AscW(MFStr(offs))
                    If c > 126 Then Return False
                    If c >= 48 And c <= 57 Then 'digits
                        ' A \DDD escape needs two more characters after this digit.
                        If offs + 2 >= MFStr.Length Then Return False
                        charcode = (c - 48) * 100
                        offs += 1
                        c = AscW(MFStr(offs))
                        If c < 48 Or c > 57 Then Return False
                        charcode += (c - 48) * 10
                        offs += 1
                        c = AscW(MFStr(offs))
                        If c < 48 Or c > 57 Then Return False
                        charcode += (c - 48)

                        If charcode > 255 Then Return False
                        segLen += 1
                        ' Escaped letters are lowercased too, so \065 stores 'a'.
                        If charcode >= 65 And charcode <= 90 Then charcode += 32 'convert to lower case
                        ParseBuf(outpos + segLen) = charcode
                    Else
                        segLen += 1
                        If c >= 65 And c <= 90 Then c += 32 'convert to lower case
                        ParseBuf(outpos + segLen) = c
                    End If
                Case 65 To 90 'uppercase
                    segLen += 1
                    ParseBuf(outpos + segLen) = c + 32
                Case Is > 126 'other unusable characters
                    Return False
                ' Space and control characters are kept as label bytes here; only code points
                ' above 126 are rejected.
                Case Else 'default (lowercase, numeric, hyphen, etc)
                    segLen += 1
                    ParseBuf(outpos + segLen) = c
            End Select
            If segLen > 63 Then Return False

            offs += 1
        End While

        If segLen = 0 Then Return False

        ParseBuf(outpos) = segLen
        outpos += segLen + 1
        ' Origin.Length includes its terminator. For example, "www" under example.com gives 4 + 13
        ' = 17 bytes, and FromBytes keeps 16.
        offs = outpos + Origin.Length
        If offs > 256 Then Return False
        Origin.CopyBytesTo(ParseBuf, outpos)
        ToName = DomName.FromBytes(ParseBuf, 0, offs)
        Return True
    End Function

    ''' <summary>
    ''' Convert a domain name to master file format
    ''' </summary>
    ''' <param name="Origin">The origin used for converting the fqdn</param>
    ''' <returns></returns>
    ''' <remarks>Origin is used to convert domains end in the origin and in the master file they don't end in a dot</remarks>
    Friend Function ToMFRecName(ByVal Origin As DomName) As String
        Dim c As Byte
        Dim sb As System.Text.StringBuilder
        Dim end1, end2 As Integer
        Dim idx As Integer

        end1 = OBytes.Length - OffSet


        If end1 = 0 Then Return "."
        end2 = Origin.OBytes.Length - Origin.OffSet
        ' Names outside the origin, or any name when the origin is root, are written absolute with
        ' a trailing dot.
        If end2 = 0 OrElse Not EndsWith(Origin) Then Return ToMFRecData()
        If end1 = end2 Then Return "@"

        end2 = OffSet + end1 - end2

        sb = New System.Text.StringBuilder(end2 - 1)
        idx = OffSet
        Do
            For j As Integer = 1 To OBytes(idx)
                c = OBytes(idx + j)
                ' Space, control and non-ASCII bytes, and the master-file specials " ( ) ;, are
                ' written as three-digit decimal escapes.
                If c < 33 OrElse c > 126 OrElse c = 34 OrElse c = 40 OrElse c = 41 OrElse c = 59 Then
                    sb.Append("\"c)
                    sb.Append(OBytes(idx + j).ToString("000"))
                ElseIf c = 46 Then 'dot
                    sb.Append("\.")
                ElseIf c = 92 Then 'backslash
                    sb.Append("\\")
                Else
                    sb.Append(ChrW(OBytes(idx + j)))
                End If
            Next

            idx += OBytes(idx) + 1
            If idx >= end2 Then Exit Do
            sb.Append("."c)
        Loop

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Convert a domain name to master file format
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ToMFRecData() As String
        Dim c As Byte
        Dim sb As System.Text.StringBuilder
        Dim end1 As Integer
        Dim idx As Integer

        end1 = OBytes.Length - OffSet


        If end1 = 0 Then Return "."
        sb = New System.Text.StringBuilder(end1)
        idx = OffSet
        Do
            For j As Integer = 1 To OBytes(idx)
                c = OBytes(idx + j)
                If c < 33 OrElse c > 126 OrElse c = 34 OrElse c = 40 OrElse c = 41 OrElse c = 59 Then
                    sb.Append("\"c)
                    sb.Append(OBytes(idx + j).ToString("000"))
                ElseIf c = 46 Then 'dot
                    sb.Append("\.")
                ElseIf c = 92 Then 'backslash
                    sb.Append("\\")
                Else
                    sb.Append(ChrW(OBytes(idx + j)))
                End If
            Next

            idx += OBytes(idx) + 1
            ' Always ends with a dot, so the text is absolute.
            sb.Append("."c)
        Loop Until idx >= OBytes.Length

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Compares two domain names
    ''' </summary>
    ''' <param name="other"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function CompareTo(ByVal other As DomName) As Integer Implements IComparable(Of DomName).CompareTo
        ' Orders names label by label from the leftmost label, with bytes compared unsigned and
        ' case-sensitive. CompareCanonical gives DNS hierarchy order.
        If OBytes Is other.OBytes AndAlso OffSet = other.OffSet Then
            ' Two views on one array at the same offset are the same name.
            Return 0
        End If

        Dim i As Integer
        Dim v As Integer
        Dim l1, l2, c, m As Integer

        i = OffSet
        v = other.OffSet
        Do While (i < OBytes.Length AndAlso v < other.OBytes.Length)
            l1 = OBytes(i)
            l2 = other.OBytes(v)

            'compare to length of shortest octet
            m = If(l1 < l2, l1, l2)
            For c = 1 To m
                Dim cmp As Integer = OBytes(i + c).CompareTo(other.OBytes(v + c))
                If cmp <> 0 Then Return cmp
            Next

            'same so far - compare lengths
            c = l1.CompareTo(l2)
            If c <> 0 Then Return c

            'one octet ends the same, compare the next one
            i += l1 + 1
            v += l2 + 1
        Loop

        Return (OBytes.Length - OffSet).CompareTo(other.OBytes.Length - other.OffSet)
    End Function

    ''' <summary>
    ''' Parses a string into a domain name object 
    ''' </summary>
    ''' <param name="s">A string containing the domain name</param>
    ''' <returns>The parsed domain name object</returns>
    ''' <remarks></remarks>
    Friend Shared Function TryParseEmail(ByVal s As String, ByRef Result As DomName, Optional ByVal IDNAware As Boolean = True) As Boolean
        Dim i As Integer

        i = s.IndexOf("@"c)
        If i < 0 Then Return TryParse(s, Result, IDNAware)
        If i = 0 Or i = s.Length - 1 Then Return False 'illegal @ at start or end
        If s.IndexOf("@"c, i + 1) > 0 Then Return False 'more than one @

        Dim d1 As DomName, d2 As DomName
        If Not TryParse(s.Substring(0, i).Replace("."c, "@"c), d1, IDNAware) Then Return False 'invalid chars or other parse error
        If d1.OBytes.Length = 0 Then Return False 'ends in @                
        ' Starts at 1 because index 0 is the length byte. Labels are at most 63 bytes long, so
        ' that byte can never be 0x40.
        For j As Integer = 1 To d1.OBytes.Length - 1
            If d1.OBytes(j) = &H40 Then 'convert email @ to dot
                d1.OBytes(j) = &H2E
            End If
        Next

        If Not TryParse(s.Substring(i + 1), d2, IDNAware) Then Return False
        If d2.OBytes.Length = 0 Then Return False 'ends in @                

        ' Combined label bytes must not exceed 255; the terminator is not counted. The & operator
        ' does not check length.
        If d1.OBytes.Length + d2.OBytes.Length > 255 Then Return False 'overflow
        Result = d1 & d2
        Return True
    End Function

    ''' <summary>
    ''' Parses a string into a domain name object 
    ''' </summary>
    ''' <param name="s">A string containing the domain name</param>
    ''' <returns>The parsed domain name object</returns>
    ''' <remarks></remarks>
    Friend Shared Function ParseEmail(ByVal s As String, Optional ByVal IDNAware As Boolean = True) As DomName
        Dim rv As DomName
        If Not TryParseEmail(s, rv, IDNAware) Then Throw New ArgumentException("Invalid e-mail address")
        Return rv
    End Function

    ''' <summary>
    ''' <para>Parses a string into a domain name object. The string can contain international characters (unicode),
    ''' and will be converted into a Punycode representation.</para>
    ''' <para>Upper case ASCII characters (A-Z) will be converted to lower case.</para>
    ''' </summary>
    ''' <param name="s">A string containing the domain name</param>
    ''' <returns>The parsed domain name object</returns>
    ''' <remarks></remarks>
    Friend Shared Function TryParse(ByVal s As String, ByRef Result As DomName, Optional ByVal IDNAware As Boolean = True) As Boolean
        Dim c As Integer
        Dim i, segLen, outPos As Integer
        Dim IDNDom As Boolean
        Dim tmps As String

        If s Is Nothing Then Return False
        ' All spaces are removed and the text is lowercased before parsing. Leading, trailing and
        ' doubled dots are dropped below, so "example..com." parses.
        s = s.ToLower.Replace(" ", "")

        ' "<root>" is accepted so that the output of ToString can be parsed back.
        If s = "." Or s = "<root>" Then
            Result = DomName.Root
            Return True
        End If

        s = s.Trim("."c)
        Do While s.IndexOf("..") >= 0
            s = s.Replace("..", ".")
        Loop
        If s.Length = 0 Then Return False

        'allocate static parsebuf 
        If ParseBuf Is Nothing Then ReDim ParseBuf(320)

        outPos = 0
        i = 0
        While i < s.Length
            segLen = 0
            IDNDom = False
            While i + segLen < s.Length
                c = AscW(s.Chars(i + segLen))
                If c = 46 Then Exit While 'dot
                If c < 33 OrElse c = 127 Then Return False
                If c >= 128 Then 'unicode character
                    If IDNAware = False Then Return False
                    IDNDom = True
                End If
                segLen += 1
            End While

            If IDNDom Then
                ' The whole label is encoded, with its ASCII characters kept as Punycode basic
                ' characters.
                tmps = "xn--" & PunyEncode(s.Substring(i, segLen))
                i += segLen + 1

                segLen = tmps.Length
                If segLen > 63 Then Return False
                ' Total label bytes must stay within 255, not counting the terminator; this also
                ' keeps ParseBuf writes inside its bounds.
                If outPos + segLen + 1 > 255 Then Return False
                ParseBuf(outPos) = segLen
                System.Text.Encoding.ASCII.GetBytes(tmps, 0, segLen, ParseBuf, outPos + 1)
                outPos += segLen + 1
            Else
                If segLen > 63 Then Return False
                If outPos + segLen + 1 > 255 Then Return False
                ParseBuf(outPos) = segLen
                System.Text.Encoding.ASCII.GetBytes(s, i, segLen, ParseBuf, outPos + 1)
                i += segLen + 1
                outPos += segLen + 1
            End If
        End While

        Result = Nothing
        ReDim Result.OBytes(outPos - 1)

        Array.Copy(ParseBuf, Result.OBytes, outPos)

        Return True
    End Function

    ''' <summary>
    ''' <para>Parses a string into a domain name object. The string can contain international characters (unicode),
    ''' and will be converted into a Punycode representation.</para>
    ''' <para>Upper case ASCII characters (A-Z) will be converted to lower case.</para>
    ''' </summary>
    ''' <param name="s">A string containing the domain name</param>
    ''' <returns>The parsed domain name object</returns>
    ''' <remarks></remarks>
    Friend Shared Function Parse(ByVal s As String, Optional ByVal IDNAware As Boolean = True) As DomName
        Dim rv As DomName
        If Not TryParse(s, rv, IDNAware) Then Throw New ArgumentException("Invalid domain name")
        Return rv
    End Function

    ''' <summary>
    ''' PunyCode decoder
    ''' </summary>
    ''' <param name="s"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function TryPunyDecode(ByVal s As String, ByRef Result As String) As Boolean
        Dim i As Integer
        Dim b As Integer
        Dim c As Integer

        'initialize vars
        b = 0
        ' Everything before the last hyphen is basic characters, copied as they are. b counts the
        ' characters decoded so far.
        c = InStrRev(s, "-") - 1
        If c >= 0 Then
            b = c
            Result = s.Substring(0, c)
            s = s.Substring(c + 1)
        Else : Result = ""
        End If

        i = 0
        Dim bias As Integer = 72
        Dim n As Integer = 128
        Dim pos As Integer = 0

        'decode remainder of string
        While pos < s.Length
            Dim oldi As Integer = i
            Dim achr As Integer
            Dim digit As Integer
            Dim w As Integer = 1
            Dim t As Integer
            Dim k As Integer = 36
            Do
                If pos >= s.Length Then Return False
                achr = AscW(s.Chars(pos))
                If achr >= 65 AndAlso achr <= 90 Then 'uppercase letter
                    digit = achr - 65
                ElseIf achr >= 97 AndAlso achr <= 122 Then 'lowercase letter
                    digit = achr - 97
                ElseIf achr >= 48 AndAlso achr <= 57 Then 'numeric digit
                    ' Digits 0-9 stand for 26-35, for example '0' is 48 - 22 = 26.
                    digit = achr - 22
                Else
                    Return False
                End If
                pos += 1

                If digit > (Integer.MaxValue - i) \ w Then Return False
                i += digit * w

                If k <= bias Then
                    t = 1
                ElseIf k >= bias + 26 Then
                    t = 26
                Else
                    t = k - bias
                End If
                If digit < t Then Exit Do
                If w > Integer.MaxValue \ (36 - t) Then Return False
                w *= 36 - t
                k += 36
            Loop
            bias = PunyAdapt(i - oldi, b + 1, oldi = 0)
            If i \ (b + 1) > 65535 - n Then Return False
            n += i \ (b + 1)
            ' The result is built with ChrW, so only code points up to 65535 are accepted.
            If n < 0 Or n > 65535 Then Return False
            ' i is the insertion index within the characters decoded so far.
            i = i Mod (b + 1)
            Result = Result.Insert(i, ChrW(n))
            i += 1
            b += 1
        End While

        Return True
    End Function

    ''' <summary>
    ''' PunyCode encoder
    ''' </summary>
    ''' <param name="uc"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function PunyEncode(ByVal uc As String) As String
        ' Punycode encoder that works on UTF-16 code units. For example, "bücher" encodes to
        ' "bcher-kva".
        Dim i, h, b As Integer
        Dim bf As Integer

        Dim sb As New System.Text.StringBuilder

        Dim n As Integer = 128
        Dim delta As Integer = 0
        Dim bias As Integer = 72
        ' Basic ASCII characters go first, lowercased, followed by a hyphen if there are any.
        For i = 0 To uc.Length - 1
            If AscW(uc.Chars(i)) < 128 Then
                sb.Append(System.Char.ToLowerInvariant(uc.Chars(i)))
            End If
        Next
        b = sb.Length
        h = b
        If h > 0 Then sb.Append("-"c)

        Do While h < uc.Length
            'Find minimum n not processed
            bf = -1
            For i = 0 To uc.Length - 1
                ' Finds the smallest code point not yet handled, at or above n.
                If AscW(uc(i)) >= n And (bf = -1 Or AscW(uc(i)) < bf) Then bf = AscW(uc(i))
            Next

            'Increase delta enough to advance the decoder's fqdn to <m,0>
            delta += (bf - n) * (h + 1)
            n = bf

            For j As Integer = 0 To uc.Length - 1
                If AscW(uc(j)) < n Then delta += 1
                If AscW(uc(j)) = n Then
                    Dim g As Integer = delta
                    Dim k As Integer = 36
                    Do
                        Dim t As Integer
                        If k <= bias Then
                            t = 1
                        ElseIf k >= bias + 26 Then
                            t = 26
                        Else
                            t = k - bias
                        End If
                        If g < t Then Exit Do
                        ' Digit alphabet: a-z stand for 0-25 and 0-9 stand for 26-35.
                        sb.Append("abcdefghijklmnopqrstuvwxyz0123456789"(t + (g - t) Mod (36 - t)))
                        g = (g - t) \ (36 - t)
                        k += 36
                    Loop
                    sb.Append("abcdefghijklmnopqrstuvwxyz0123456789"(g))

                    bias = PunyAdapt(delta, h + 1, h = b)
                    delta = 0
                    h += 1
                End If
            Next
            delta += 1
            n += 1
        Loop

        Return sb.ToString
    End Function

    ''' <summary>
    ''' PunyCode adaption function
    ''' </summary>
    ''' <param name="delta"></param>
    ''' <param name="numpoints"></param>
    ''' <param name="firsttime"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function PunyAdapt(ByVal delta As Integer, ByVal numpoints As Integer, ByVal firsttime As Boolean) As Integer
        Dim k As Integer
        ' Standard Punycode bias adaptation: damp 700 for the first delta, otherwise halve. The
        ' loop limit 455 is (36 - 1) * 26 / 2, and 38 is the skew.
        delta = If(firsttime, delta \ 700, delta \ 2)
        delta += delta \ numpoints
        k = 0
        While delta > 455
            delta \= 35
            k += 36
        End While
        Return k + (36 * delta \ (delta + 38))
    End Function

    ''' <summary>
    ''' Gets the parent domain name object
    ''' </summary>
    ''' <returns>The parent domain name object</returns>
    ''' <remarks></remarks>
    Friend Function Parent() As DomName
        Dim rv As DomName
        Dim segCt As Integer = SegmentCount()

        ' Only root has zero labels. A one-label name returns the shared Root, and anything longer
        ' returns a view on the same array without copying.
        If segCt = 0 Then Throw New Exception("Root domain has no parent")
        If segCt = 1 Then Return Root
        rv.OBytes = OBytes
        rv.OffSet = OffSet + OBytes(OffSet) + 1
        Return rv
    End Function

    ''' <summary>
    ''' Returns a dot-seperated range of segments (for hostnames retrieval)
    ''' </summary>
    ''' <param name="index">Starting segment</param>
    ''' <param name="count">Number of segments to get</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetSegments(ByVal index As Integer, ByVal count As Integer) As DomName
        ' A count of zero or less gives root.
        If count <= 0 Then Return Root

        'move forward to the start of the segment that we want
        Dim i, segStart As Integer
        segStart = OffSet
        For i = 1 To index
            segStart += OBytes(segStart) + 1
        Next

        'Move forward the required count of segments
        Dim pos As Integer
        pos = segStart
        For i = 1 To count
            pos += OBytes(pos) + 1
        Next

        'we're calculating a clone that refers to the original bytearray
        If pos = OBytes.Length Then
            Dim tmp As DomName
            tmp.OBytes = OBytes
            tmp.OffSet = segStart
            Return tmp
        End If

        'Copy the segments to a new byte array
        Dim rt As DomName
        Dim newLen As Integer

        newLen = pos - segStart
        ReDim rt.OBytes(newLen - 1)
        Array.Copy(OBytes, segStart, rt.OBytes, 0, newLen)

        Return rt
    End Function

    ''' <summary>
    ''' Tries to treat the domain name as an IP address in dotted notation (A.B.C.D), 
    ''' and extract the four octets as bytes.
    ''' </summary>
    ''' <param name="ip">On success is updated with the 4 byte IP address array</param>
    ''' <returns>Returns true on success, or false on failure</returns>
    ''' <remarks></remarks>
    Friend Function TryGetIPBytes(ByRef ip As Byte()) As Boolean
        If OBytes.Length - OffSet = 0 Then Return False
        Dim pos As Integer = OffSet
        Dim l, n, j As Integer
        Dim b(3) As Byte
        ' Same octet rules as IsIPAddress, but any labels after the fourth are ignored.
        For i As Integer = 0 To 3
            If pos >= OBytes.Length Then Return False
            l = OBytes(pos)
            If l < 1 OrElse l > 3 Then Return False
            pos += 1
            If l > 1 AndAlso OBytes(pos) = 48 Then Return False

            n = 0
            For j = 1 To l
                If OBytes(pos) < 48 OrElse OBytes(pos) > 57 Then Return False
                n = n * 10 + OBytes(pos) - 48
                pos += 1
            Next
            If n > 255 Then Return False
            b(i) = n
        Next

        ip = b
        Return True
    End Function

    ''' <summary>
    ''' Tries to parse name as a reversed IP address, either x.x.x.x.in-addr.arpa or 32 nibbles(hex characters) + ip6.arpa
    ''' </summary>
    ''' <returns>A ReversedIPResult object on success, or Nothing on failure</returns>
    ''' <remarks></remarks>
    Public Function TryParseAsReversedIP() As ReversedIPResult
        ' An IPv4 reverse name needs four octet labels plus at least one more. Four labels are
        ' then known to exist, so the IPv4 loop needs no bounds check.
        If SegmentCount() < 5 Then Return Nothing

        If SegmentCount() >= 33 Then
            Dim ipBytes(15) As Byte
            Dim pos As Integer
            pos = OffSet
            ' Nibbles appear lowest first, so the first label is the low nibble of byte 15. For
            ' example, a name starting b.a gives byte 15 = 0xAB. Only lowercase hex is accepted;
            ' anything else falls back to the IPv4 parse.
            For i As Integer = 31 To 0 Step -1
                'check first segment byte == 1
                If OBytes(pos) <> 1 Then GoTo nv6
                pos += 1
                Dim oBytePart As Byte = OBytes(pos)
                Dim v As Integer
                If oBytePart >= 48 AndAlso oBytePart <= 57 Then
                    v = OBytes(pos) - 48
                ElseIf oBytePart >= 97 AndAlso oBytePart <= 102 Then
                    v = OBytes(pos) - 87
                Else : GoTo nv6
                End If
                If (i And 1) = 1 Then
                    ipBytes(i >> 1) = v
                Else
                    ipBytes(i >> 1) += v << 4
                End If
                pos += 1
            Next
            Dim rIP6 As New ReversedIPResult
            rIP6.ReversedIP = SdnsIP.FromBytes(ipBytes)
            ' Flagged as arpa only when exactly ip6.arpa follows the 32 nibbles. Otherwise the
            ' remaining labels are returned.
            If SegmentCount() = 34 AndAlso EndsWith(IP6Arpa) Then
                rIP6.RemainderOfNameIsArpa = True
                rIP6.RemainderOfName = IP6Arpa 'reuse this for the return name, so we don't reallocate it
            Else
                rIP6.RemainderOfNameIsArpa = False
                rIP6.RemainderOfName = GetSegments(32, SegmentCount() - 32)
            End If
            Return rIP6
        End If
nv6:
        Dim ip(3) As Byte
        Dim l, n, j As Integer
        Dim pos2 As Integer

        pos2 = OffSet
        ' The first label is the last octet, so 4.3.2.1.in-addr.arpa gives 1.2.3.4. Leading zeros
        ' are accepted here, unlike in IsIPAddress.
        For i As Integer = 3 To 0 Step -1
            l = OBytes(pos2)
            If l < 1 OrElse l > 3 Then Return Nothing
            pos2 += 1

            n = 0
            For j = 1 To l
                If OBytes(pos2) < 48 OrElse OBytes(pos2) > 57 Then Return Nothing
                n = n * 10 + OBytes(pos2) - 48
                pos2 += 1
            Next
            If n > 255 Then Return Nothing
            ip(i) = n
        Next
        Dim rIP As New ReversedIPResult
        rIP.ReversedIP = SdnsIP.FromBytes(ip)
        If SegmentCount() = 6 AndAlso EndsWith(InAddrArpa) Then
            rIP.RemainderOfNameIsArpa = True
            rIP.RemainderOfName = InAddrArpa 'reuse this for the return name, so we don't reallocate it
        Else
            rIP.RemainderOfNameIsArpa = False
            rIP.RemainderOfName = GetSegments(4, SegmentCount() - 4)
        End If
        Return rIP
    End Function

    Public NotInheritable Class ReversedIPResult
        Friend ReversedIP As SdnsIP
        Friend RemainderOfNameIsArpa As Boolean
        Friend RemainderOfName As DomName

        Friend Function IsValid() As Boolean
            ' True only when an address was read and the remainder is not the arpa suffix.
            If ReversedIP Is Nothing OrElse RemainderOfNameIsArpa Then Return False
            Return True
        End Function
    End Class

    ''' <summary>
    '''  Appends (adds bytes to the end of) the list
    ''' </summary>
    ''' <param name="BAB"></param>
    ''' <remarks></remarks>
    Friend Sub AppendToBABuilder(ByVal BAB As BABuilder)
        BAB.Append(OBytes, OffSet, OBytes.Length - OffSet)
        BAB.Append(CByte(0))
    End Sub

    ''' <summary>
    ''' Compares domain names in canonical order
    ''' </summary>
    ''' <param name="d1">The first domain name to compare</param>
    ''' <param name="d2">The second domain name to compare</param>
    ''' <returns>Returns a negative value if d1 is before d2, 0 if they are equal, or a positive value if d1 is after d2</returns>
    ''' <remarks>
    ''' Labels are compared from the rightmost to the leftmost as unsigned octet strings;
    ''' a shorter label sorts before a longer label with the same start, and a name with fewer labels sorts first.
    ''' </remarks>
    Friend Shared Function CompareCanonical(ByVal d1 As DomName, ByVal d2 As DomName) As Integer
        Dim i, j, l1, l2, c As Integer

        ' Labels are compared right to left with bytes taken as stored, so case differences count.
        ' For example, example.com sorts before a.example.com because it runs out of labels first.
        Dim d1sl As List(Of Integer) = d1.GetSegStartList
        Dim d2sl As List(Of Integer) = d2.GetSegStartList

        'note: we have to compare from the end of the lists to the start
        For i = 1 To Math.Min(d1sl.Count, d2sl.Count)
            Dim s1 As Integer = d1sl(d1sl.Count - i)
            l1 = d1.OBytes(s1)
            Dim s2 As Integer = d2sl(d2sl.Count - i)
            l2 = d2.OBytes(s2)

            'compare to length of shortest octet
            For j = 1 To Math.Min(l1, l2)
                c = d1.OBytes(s1 + j).CompareTo(d2.OBytes(s2 + j))
                If c <> 0 Then Return c
            Next

            'same so far - compare lengths
            c = l1.CompareTo(l2)
            If c <> 0 Then Return c
        Next

        Return d1sl.Count.CompareTo(d2sl.Count)
    End Function

    Private Function GetSegStartList() As List(Of Integer)
        Dim rv As New List(Of Integer)

        Dim i As Integer = OffSet
        Do While i < OBytes.Length
            rv.Add(i)
            i += OBytes(i) + 1
        Loop

        Return rv
    End Function

    ''' <summary>
    ''' Creates a new domain name with the order of segments reversed
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ReverseSegments() As DomName
        Dim rv As New DomName
        ReDim rv.OBytes(OBytes.Length - OffSet - 1)
        Dim c As Integer = OffSet
        Dim l As Integer
        Dim c2 As Integer = OBytes.Length - OffSet
        While c < OBytes.Length
            l = OBytes(c) + 1
            Array.Copy(OBytes, c, rv.OBytes, c2 - l, l)
            c += l
            c2 -= l
        End While
        Return rv
    End Function

    ''' <summary>
    ''' Create a key for grouping labels by hierarchy (drops first x labels)
    ''' </summary>
    ''' <param name="dropTopSegments">Number of segments to drop from the start</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function MakeCanonicalKey(ByVal dropTopSegments As Integer) As DomName
        Dim tlCt As Integer = SegmentCount() - dropTopSegments
        If tlCt < 0 Then Throw New Exception("dropTopSegments > SegmentCount")

        Dim newOffset As Integer = OffSet
        For i As Integer = 1 To tlCt
            newOffset += OBytes(newOffset) + 1
        Next

        Dim newLen As Integer = newOffset - OffSet
        Dim rv As DomName
        ReDim rv.OBytes(newLen - 1)

        newOffset = OffSet
        Dim pos As Integer = newLen
        Dim l As Integer
        For i As Integer = 1 To tlCt
            l = OBytes(newOffset) + 1
            Array.Copy(OBytes, newOffset, rv.OBytes, pos - l, l)
            newOffset += l
            pos -= l
        Next

        Return rv
    End Function

    <DebuggerStepThrough()> _
    Public Iterator Function UpToRoot() As IEnumerable(Of DomName)
        Dim cur As DomName = Me
        Yield cur
        ' Yields this name, each ancestor in turn, and finally root. Root yields only itself.
        Do While Not cur.IsRoot()
            cur = cur.Parent()
            Yield cur
        Loop
    End Function

    <DebuggerStepThrough()> _
    Public Iterator Function UpToLevel(ByVal toSegCt As Integer) As IEnumerable(Of DomName)
        Dim segCt As Integer = SegmentCount()
        Dim cur As DomName = Me
        ' Yields names from this one up to the ancestor with toSegCt labels. It yields nothing if
        ' toSegCt exceeds the label count, and stops at root if toSegCt is 0 or less.
        Do While segCt >= toSegCt
            Yield cur
            If segCt = 0 Then Exit Do
            cur = cur.Parent()
            segCt -= 1
        Loop
    End Function

    ''' <summary>
    ''' Calculates the parent domain name that has a level = lvl
    ''' </summary>
    ''' <param name="lvl"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Level(ByVal lvl As Integer) As DomName
        Dim segCt As Integer = SegmentCount()

        If lvl = segCt Then Return Me
        If lvl > segCt Then Throw New ArgumentException("Level > segment count", "lvl")

        Dim cOffset As Integer = OffSet
        For i As Integer = segCt To lvl + 1 Step -1
            cOffset += OBytes(cOffset) + 1
        Next
        Dim rv As DomName
        rv.OBytes = OBytes
        rv.OffSet = cOffset
        Return rv
    End Function

    Friend Function ToRandom0x20() As DomName
        Dim c As Integer = OffSet
        Dim c2 As Integer = 0
        Dim b As Byte
        Dim rv As New DomName
        ReDim rv.OBytes(ByteLength - 1)
        Dim rnd(ByteLength - 1) As Byte
        CaseRng.GetBytes(rnd)
        While c < OBytes.Length
            rv.OBytes(c2) = OBytes(c)
            For i As Integer = 1 To OBytes(c)
                c += 1
                c2 += 1
                b = OBytes(c)
                ' AndAlso binds tighter than OrElse, so this tests A-Z or a-z. Length bytes and
                ' other bytes are never changed.
                If b >= 65 AndAlso b <= 90 OrElse b >= 97 AndAlso b <= 122 Then
                    ' Each letter's case is flipped by bit 0x20 when its random byte is even. rnd
                    ' is indexed by output position, which never goes past ByteLength - 1.
                    If (rnd(c2) And 1) = 0 Then b = b Xor XORByte
                End If
                rv.OBytes(c2) = b
            Next
            c += 1 : c2 += 1
        End While
        Return rv
    End Function

    Private Shared XORByte As Byte = &H20

    Private Shared ReadOnly CaseRng As RandomNumberGenerator = RandomNumberGenerator.Create()

    <DebuggerStepThrough()> _
    Public Iterator Function WcMatchNames(ByVal toSegCt As Integer) As IEnumerable(Of DomName)
        ' Built from wire bytes; FromBytes drops the terminator.
        Dim wcLabel As DomName = FromBytes(New Byte() {1, &H2A, 0}, 0, 3)
        Dim segCt As Integer = SegmentCount()
        Dim cur As DomName = Me
        ' For example, a.b.example.com with toSegCt 2 yields *.b.example.com and then
        ' *.example.com.
        Do While segCt > toSegCt AndAlso segCt > 0
            cur = cur.Parent()
            segCt -= 1
            Yield wcLabel & cur
        Loop
    End Function

    Public Function ToPlugInDom() As WelviLix.SimpleDNS.Plugin.DomainName
        ' Passes only the bytes from OffSet, so the rest of a shared array is never handed over.
        Return WelviLix.SimpleDNS.Plugin.DomainName.FromBytesNT(OBytes, OffSet, OBytes.Length - OffSet)
    End Function

    Public Shared Function FromPlugInDom(ByVal pidom As WelviLix.SimpleDNS.Plugin.DomainName) As DomName
        Dim rv As DomName
        ' OffSet stays 0 for the new array.
        rv.OBytes = pidom.GetBytesNT
        Return rv
    End Function

End Structure
