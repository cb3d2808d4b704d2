''' <summary>
''' Wraps a 32-bit zone serial and orders values with wrap-around comparison: when two values differ
''' by less than 2^31, the larger one counts as greater. For example, comparing 4294967295 with 5
''' gives a difference of 4294967290, which is at least &amp;H80000000, so 4294967295 counts as less
''' than 5. All six comparison operators go through CompareTo. Increment first tries today's date as
''' year×1000000 + month×10000 + day×100 + 1 and uses it if it compares greater than the current
''' value. Otherwise it adds one, and from UInt32.MaxValue it moves to 1 rather than 0. CopyBytesTo
''' and GetBytes write the value as four big-endian bytes, most significant byte first. FromBytes
''' reads four bytes back through GetUInt32 at the given offset.
''' </summary>
Friend Structure ZoneSerial
    Implements IComparable(Of ZoneSerial)

    Friend ReadOnly val As UInt32
    Friend Sub New(ByVal v As UInt32)
        val = v
    End Sub
    Friend Sub New(ByVal v As Integer)
        val = v
    End Sub

    Function Increment() As ZoneSerial
        Dim d = Now
        Dim sd = New ZoneSerial(d.Year * 1000000 + d.Month * 10000 + d.Day * 100 + 1)
        If sd > Me Then
            Return sd
        Else
            Return New ZoneSerial(If(val = UInt32.MaxValue, 1UI, val + 1UI))
        End If
    End Function

    Public Shared Operator <(ByVal v1 As ZoneSerial, ByVal v2 As ZoneSerial) As Boolean
        Return v1.CompareTo(v2) < 0
    End Operator

    Public Shared Operator >(ByVal v1 As ZoneSerial, ByVal v2 As ZoneSerial) As Boolean
        Return v1.CompareTo(v2) > 0
    End Operator

    Public Shared Operator <=(ByVal v1 As ZoneSerial, ByVal v2 As ZoneSerial) As Boolean
        Return v1.CompareTo(v2) <= 0
    End Operator

    Public Shared Operator >=(ByVal v1 As ZoneSerial, ByVal v2 As ZoneSerial) As Boolean
        Return v1.CompareTo(v2) >= 0
    End Operator

    Public Shared Operator =(ByVal v1 As ZoneSerial, ByVal v2 As ZoneSerial) As Boolean
        Return v1.CompareTo(v2) = 0
    End Operator

    Public Shared Operator <>(ByVal v1 As ZoneSerial, ByVal v2 As ZoneSerial) As Boolean
        Return v1.CompareTo(v2) <> 0
    End Operator

    Public Function CompareTo(ByVal other As ZoneSerial) As Integer Implements IComparable(Of ZoneSerial).CompareTo
        If val = other.val Then
            Return 0
        ElseIf val > other.val Then
            If val - other.val < &H80000000UI Then Return 1 Else Return -1
        Else
            If other.val - val < &H80000000UI Then Return -1 Else Return 1
        End If
    End Function

    Public Shared Narrowing Operator CType(ByVal v As UInt32) As ZoneSerial
        Return New ZoneSerial(v)
    End Operator
    Public Shared Narrowing Operator CType(ByVal v As ZoneSerial) As UInt32
        Return v.val
    End Operator

    Public Overrides Function ToString() As String
        Return val.ToString
    End Function

    Public Shared Operator &(ByVal s As String, ByVal zs As ZoneSerial) As String
        Return s & zs.val.ToString()
    End Operator

    Public Sub CopyBytesTo(ByVal toBA() As Byte, Optional ByVal toPos As Integer = 0)
        toBA(toPos) = CType(val >> 24, Byte)
        toBA(toPos + 1) = CType((val >> 16) And &HFFUI, Byte)
        toBA(toPos + 2) = CType((val >> 8) And &HFFUI, Byte)
        toBA(toPos + 3) = CType(val And &HFFUI, Byte)
    End Sub

    Function GetBytes() As Byte()
        Return {CType(val >> 24, Byte), CType((val >> 16) And &HFFUI, Byte), CType((val >> 8) And &HFFUI, Byte), CType(val And &HFFUI, Byte)}
    End Function

    Public Shared Function FromBytes(ByVal fromBA() As Byte, Optional ByVal fromPos As Integer = 0) As ZoneSerial
        Return New ZoneSerial(fromBA.GetUInt32(fromPos))
    End Function
End Structure
