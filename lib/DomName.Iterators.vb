' Walks a name's suffixes without copying labels: each step copies the structure, moves its offset
' past the first length-prefixed label and lowers the segment count by one. Expander instead
' builds one new buffer and rewrites it in place at each wildcard step.
<DebuggerDisplay("{DebuggerValue}")>
Partial Public Structure DomName
    Implements IEquatable(Of DomName)
    Implements IComparable(Of DomName)

    ''' <summary>
    ''' Enumerates parent sub domains.
    ''' www.920.sld.tld
    ''' .sld.tld
    ''' .tld
    ''' </summary>
    Iterator Function Descend(ByVal minSegments As Int32) As Generic.IEnumerable(Of DomName)
        Dim count As Int32 = Me.SegmentCount
        If count < minSegments Then Return
        Yield Me
        If count = minSegments Then Return
        Dim n As DomName = Me
        Do
            count -= 1
            n.OffSet += OBytes(n.OffSet) + 1
            n._SegmentCount = CByte(count)
            Yield n
        Loop Until count = minSegments
    End Function

    ''' <summary>
    ''' Wildcard Name Expansion
    ''' *.920.sld.tld
    ''' *.sld.tld
    ''' *.tld
    ''' </summary>
    Iterator Function Expander(ByVal minSegments As Int32) As Generic.IEnumerable(Of DomName)
        If Me.SegmentCount > minSegments Then
            Dim n As DomName = Me.Parent
            ' Two extra bytes hold a "*" label, length 1 then the star, ahead of the parent's
            ' bytes, so the first result keeps the original segment count.
            Dim b(n.ByteLength + 2 - 1) As Byte
            b(0) = 1
            b(1) = Asc("*")
            Array.Copy(n.OBytes, n.OffSet, b, 2, n.ByteLength)
            n.OBytes = b
            n.OffSet = 0
            n._SegmentCount = Me.SegmentCount
            Yield n
            While n.SegmentCount > minSegments + 1
                n.OffSet += n.OBytes(n.OffSet + 2) + 1
                n.OBytes(n.OffSet) = 1
                n.OBytes(n.OffSet + 1) = Asc("*")
                n._SegmentCount -= 1
                Yield n
            End While
        End If
    End Function

    Iterator Function Ascend() As Generic.IEnumerable(Of DomName)
        Dim count As Int32 = Me.SegmentCount
        Yield Me
        If count = 0 Then Return
        Dim current As DomName = Me
        Do
            count -= 1
            current.OffSet += OBytes(current.OffSet) + 1
            current._SegmentCount = CByte(count)
            Yield current
        Loop Until count = 0
    End Function

End Structure
