''' <summary>
''' Wraps a 32-bit unsigned serial number whose ordering wraps around. CompareTo ranks a value
''' greater when it is ahead by less than 2^31 going round the 32-bit circle, and every comparison
''' operator is built on that. NextSerial jumps to a date-based number when that is ahead and
''' otherwise increments. WriteTo and ToBytes emit the value as four big-endian bytes.
''' </summary>
Friend Structure SerialNumber
    Implements IComparable(Of SerialNumber)

    Friend ReadOnly Value As UInteger

    Friend Sub New(ByVal num As UInteger)
        Value = num
    End Sub

    Friend Sub New(ByVal num As Integer)
        Value = CUInt(num)
    End Sub

    Public Function NextSerial() As SerialNumber
        Dim dt As DateTime = Now
        ' Year, month and day are packed into decimal digits with 01 appended. For example, year
        ' Y, month 3, day 5 gives Y*1000000 + 30000 + 500 + 1, that is Y followed by 030501.
        Dim today As New SerialNumber(dt.Year * 1000000 + dt.Month * 10000 + dt.Day * 100 + 1)
        ' Uses the wraparound comparison. If the date-based number is not ahead, as on a second
        ' change in the same day, the current value is incremented instead.
        If today > Me Then
            Return today
        Else
            ' At MaxValue the next serial is 1, so 0 is skipped.
            Return New SerialNumber(If(Value = UInteger.MaxValue, 1UI, Value + 1UI))
        End If
    End Function

    Public Shared Operator <(ByVal a As SerialNumber, ByVal b As SerialNumber) As Boolean
        Return a.CompareTo(b) < 0
    End Operator

    Public Shared Operator >(ByVal a As SerialNumber, ByVal b As SerialNumber) As Boolean
        Return a.CompareTo(b) > 0
    End Operator

    Public Shared Operator <=(ByVal a As SerialNumber, ByVal b As SerialNumber) As Boolean
        Return a.CompareTo(b) <= 0
    End Operator

    Public Shared Operator >=(ByVal a As SerialNumber, ByVal b As SerialNumber) As Boolean
        Return a.CompareTo(b) >= 0
    End Operator

    Public Shared Operator =(ByVal a As SerialNumber, ByVal b As SerialNumber) As Boolean
        Return a.CompareTo(b) = 0
    End Operator

    Public Shared Operator <>(ByVal a As SerialNumber, ByVal b As SerialNumber) As Boolean
        Return a.CompareTo(b) <> 0
    End Operator

    Public Function CompareTo(ByVal other As SerialNumber) As Integer Implements IComparable(Of SerialNumber).CompareTo
        Dim result As Integer
        If Value = other.Value Then
            result = 0
        ElseIf Value > other.Value Then
            ' Example: 4294967295 against 1 gives a difference of 4294967294, which is not below
            ' 2147483648. The result is -1 because 1 is 2 steps ahead across the wrap.
            If Value - other.Value < 2147483648UI Then
                result = 1
            Else
                result = -1
            End If
        ElseIf other.Value - Value < 2147483648UI Then
            result = -1
        Else
            result = 1
        End If
        Return result
    End Function

    Public Shared Narrowing Operator CType(ByVal num As UInteger) As SerialNumber
        Return New SerialNumber(num)
    End Operator

    Public Shared Narrowing Operator CType(ByVal serial As SerialNumber) As UInteger
        Return serial.Value
    End Operator

    Public Overrides Function ToString() As String
        Return Value.ToString
    End Function

    ''' <summary>
    ''' Lets a String be joined to a serial directly, giving its decimal digits.
    ''' </summary>
    Public Shared Operator &(ByVal text As String, ByVal serial As SerialNumber) As String
        Return text & serial.Value.ToString
    End Operator

    ''' <summary>
    ''' Writes the most significant byte first. The array needs four slots from offset, and a short
    ''' array throws only after the earlier bytes were already written.
    ''' </summary>
    Public Sub WriteTo(ByVal bytes As Byte(), ByVal offset As Integer)
        bytes(offset) = CByte(Value >> 24)
        bytes(offset + 1) = CByte((Value >> 16) And &HFFUI)
        bytes(offset + 2) = CByte((Value >> 8) And &HFFUI)
        bytes(offset + 3) = CByte(Value And &HFFUI)
    End Sub

    Public Function ToBytes() As Byte()
        Return New Byte() {CByte(Value >> 24), CByte((Value >> 16) And &HFFUI), CByte((Value >> 8) And &HFFUI), CByte(Value And &HFFUI)}
    End Function

    Public Shared Function FromBytes(ByVal bytes As Byte(), ByVal offset As Integer) As SerialNumber
        Return New SerialNumber(ByteReader.oz(bytes, offset))
    End Function
End Structure
