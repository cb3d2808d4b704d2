' Keeps a 32-bit unsigned value and orders it so that ordering wraps around: a value just past the
' wrap counts as later than one just below it. Every comparison operator goes through CompareTo.
' NextSerial produces the following value, either from today's date or by adding one. WriteTo,
' ToBytes and FromBytes move the value to and from four bytes.
Namespace SerialNumbers
''' <summary>
''' DNS Serial Number implementation with integer wrapping capabilities
''' </summary>
''' <remarks>
''' 
''' DNS Serial Number implementation defined in RFC 1982
''' 
''' Uses integer overflow/underflow to hide the 2^32 wrapping.
''' </remarks>
Friend Structure SerialNumber
    Implements IComparable(Of SerialNumber)
    Friend ReadOnly Value As UInteger
    Friend Sub New(ByVal v As UInteger)
        Value = v
    End Sub
    Friend Sub New(ByVal v As Integer)
        Value = CUInt(v)
    End Sub
    ''' <summary>
    ''' Uses a date-based serial shaped YYYYMMDD01 when that is ahead of the current value in
    ''' wrapping order. Otherwise it adds one, and UInt32.MaxValue steps to 1, so zero is skipped.
    ''' </summary>
    Public Function NextSerial() As SerialNumber
        Dim d As Date = Now
        Dim newo As New SerialNumber(d.Year * 1000000 + d.Month * 10000 + d.Day * 100 + 1)
        If newo > Me Then
            Return newo
        Else
            Return New SerialNumber(If(Value = UInt32.MaxValue, 1UI, Value + 1UI))
        End If
    End Function
    ''' <summary>
    ''' All six operators defer to CompareTo, so they share its wrapping order, and equality comes
    ''' down to equal Value.
    ''' </summary>
    Public Shared Operator <(ByVal serial1 As SerialNumber, ByVal serial2 As SerialNumber) As Boolean
        Return serial1.CompareTo(serial2) < 0
    End Operator
    Public Shared Operator >(ByVal serial1 As SerialNumber, ByVal serial2 As SerialNumber) As Boolean
        Return serial1.CompareTo(serial2) > 0
    End Operator
    Public Shared Operator <=(ByVal serial1 As SerialNumber, ByVal serial2 As SerialNumber) As Boolean
        Return serial1.CompareTo(serial2) <= 0
    End Operator
    Public Shared Operator >=(ByVal serial1 As SerialNumber, ByVal serial2 As SerialNumber) As Boolean
        Return serial1.CompareTo(serial2) >= 0
    End Operator
    Public Shared Operator =(ByVal serial1 As SerialNumber, ByVal serial2 As SerialNumber) As Boolean
        Return serial1.CompareTo(serial2) = 0
    End Operator
    Public Shared Operator <>(ByVal serial1 As SerialNumber, ByVal serial2 As SerialNumber) As Boolean
        Return serial1.CompareTo(serial2) <> 0
    End Operator
    ''' <summary>
    ''' The larger raw value wins only if it is less than 2^31 ahead. So 1 compares greater than
    ''' 4294967295, because the gap the other way is 4294967294. At a gap of exactly 2^31, the lower
    ''' raw value is reported as greater.
    ''' </summary>
    Public Function CompareTo(ByVal other As SerialNumber) As Integer Implements IComparable(Of SerialNumber).CompareTo
        If Value = other.Value Then
            Return 0
        ElseIf Value > other.Value Then
            If Value - other.Value < 2147483648UI Then
                Return 1
            Else
                Return -1
            End If
        Else
            If other.Value - Value < 2147483648UI Then
                Return -1
            Else
                Return 1
            End If
        End If
    End Function
    ''' <summary>
    ''' Both conversions are Narrowing, so callers must write an explicit CType.
    ''' </summary>
    Public Shared Narrowing Operator CType(ByVal v As UInteger) As SerialNumber
        Return New SerialNumber(v)
    End Operator
    Public Shared Narrowing Operator CType(ByVal v As SerialNumber) As UInteger
        Return v.Value
    End Operator
    Public Overrides Function ToString() As String
        Return Value.ToString
    End Function
    Public Shared Operator &(ByVal s As String, ByVal i As SerialNumber) As String
        Return s & i.Value.ToString()
    End Operator
    ''' <summary>
    ''' Writes the value big-endian at pos, in the same layout as ToBytes. pos is passed by value,
    ''' so the caller's position does not move.
    ''' </summary>
    Public Sub WriteTo(ByVal buf() As Byte, Optional ByVal pos As Integer = 0)
        buf(pos) = CByte(Value >> 24)
        buf(pos + 1) = CByte((Value >> 16) And 255UI)
        buf(pos + 2) = CByte((Value >> 8) And 255UI)
        buf(pos + 3) = CByte(Value And 255UI)
    End Sub
    Public Function ToBytes() As Byte()
        Return New Byte() {CByte(Value >> 24), CByte((Value >> 16) And 255UI), CByte((Value >> 8) And 255UI), CByte(Value And 255UI)}
    End Function
    Public Shared Function FromBytes(ByVal buf() As Byte, Optional ByVal pos As Integer = 0) As SerialNumber
        Return New SerialNumber(HexConverter.GetUInt32(buf, pos))
    End Function
End Structure
End Namespace
