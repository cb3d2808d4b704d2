' Yields a domain name and then its shorter suffixes; each step moves OffSet past one
' length-prefixed label in OBytes and lowers the segment count by one.
Imports System.Diagnostics

''' <summary>
''' 使用内部标签划分存储的数组结构的域名
''' </summary>
''' <remarks></remarks>
<DebuggerDisplay("{DebuggerValue}")>
Partial Public Structure DomName : Implements IEquatable(Of DomName), IComparable(Of DomName)

    ''' <summary>
    ''' Yields SegmentCount + 1 values; with 3 segments it gives the full name, then suffixes of 2,
    ''' 1 and 0 segments.
    ''' </summary>
    Public Iterator Function SegmentEnumerator() As IEnumerable(Of DomName)
        ' 全部段数
        Dim count As Integer = SegmentCount
        Yield Me
        If count = 0 Then Return
        Dim current As DomName = Me
        Do
            count -= 1
            ' The byte at OffSet is the label length, so offset 0 with length 3 moves to 4; CByte
            ' throws if the sum exceeds 255.
            current.OffSet = CByte(current.OffSet + OBytes(current.OffSet) + 1)
            current._SegmentCount = CByte(count)
            Yield current
        Loop Until count = 0
    End Function

    ''' <param name="startIndex">起始段下标</param>
    Public Iterator Function BoundedSegmentEnumerator(startIndex As Integer) As IEnumerable(Of DomName)
        ' Stops once startIndex segments remain, yielding SegmentCount - startIndex + 1 values, or
        ' none when startIndex exceeds SegmentCount.
        Dim count As Integer = SegmentCount
        If count < startIndex Then Return
        Yield Me
        If count = startIndex Then Return
        Dim current As DomName = Me
        Do
            count -= 1
            current.OffSet = CByte(current.OffSet + OBytes(current.OffSet) + 1)
            current._SegmentCount = CByte(count)
            Yield current
        Loop Until count = startIndex
    End Function
End Structure
