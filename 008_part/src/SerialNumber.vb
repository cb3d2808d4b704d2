''' <summary>
''' Wraps a 32-bit DNS zone serial and orders values with serial-number arithmetic, so a serial that
''' has wrapped past UInteger.MaxValue still ranks as newer than the large values before it. Every
''' comparison operator goes through CompareTo. Values convert explicitly to and from UInteger and
''' are written as four bytes, most significant first.
''' </summary>
Friend Structure SerialNumber
    Implements IComparable(Of SerialNumber)

    Friend ReadOnly Value As UInteger

    Friend Sub New(ByVal u As UInteger)
        Value = u
    End Sub
    Friend Sub New(ByVal i As Integer)
        Value = CUInt(i)
    End Sub

    Public Shared Function FromPosition(ByVal oa As IWireWritable, ByVal at As Integer) As SerialNumber
        Return New SerialNumber(oa.GetUInt32(at))
    End Function

    Public Function NextDateSerial() As SerialNumber
        Dim dt As Date = Now
        ' Builds a date-style candidate YYYYMMDD01 from the local clock: year Y, month 7, day 4
        ' gives Y*1000000 + 70000 + 400 + 1, so the value ends in 070401.
        Dim gen As New SerialNumber(dt.Year * 1000000 + dt.Month * 10000 + dt.Day * 100 + 1)
        If gen > Me Then Return gen
        ' Otherwise the serial steps by one, and at MaxValue it wraps to 1, skipping 0.
        Return New SerialNumber(If(Value = UInteger.MaxValue, 1UI, Value + 1UI))
    End Function

    Public Shared Operator <(ByVal srs1 As SerialNumber, ByVal srs2 As SerialNumber) As Boolean
        Return srs1.CompareTo(srs2) < 0
    End Operator
    Public Shared Operator >(ByVal srs1 As SerialNumber, ByVal srs2 As SerialNumber) As Boolean
        Return srs1.CompareTo(srs2) > 0
    End Operator
    Public Shared Operator <=(ByVal srs1 As SerialNumber, ByVal srs2 As SerialNumber) As Boolean
        Return srs1.CompareTo(srs2) <= 0
    End Operator
    Public Shared Operator >=(ByVal srs1 As SerialNumber, ByVal srs2 As SerialNumber) As Boolean
        Return srs1.CompareTo(srs2) >= 0
    End Operator
    Public Shared Operator =(ByVal srs1 As SerialNumber, ByVal srs2 As SerialNumber) As Boolean
        Return srs1.CompareTo(srs2) = 0
    End Operator
    Public Shared Operator <>(ByVal srs1 As SerialNumber, ByVal srs2 As SerialNumber) As Boolean
        Return srs1.CompareTo(srs2) <> 0
    End Operator

    Public Function CompareTo(ByVal other As SerialNumber) As Integer Implements IComparable(Of SerialNumber).CompareTo
        If Value = other.Value Then Return 0
        If Value > other.Value Then
            ' A forward distance under 2^31 means this serial is ahead. When two serials are
            ' exactly 2^31 apart, the numerically smaller one ranks higher in both directions.
            Return If(Value - other.Value < &H80000000UI, 1, -1)
        End If
        ' Comparing Value 5 with 4294967290 gives a distance of 4294967285, which is not below
        ' 2^31, so 5 counts as the newer serial and 1 is returned.
        Return If(other.Value - Value < &H80000000UI, -1, 1)
    End Function
    Public Shared Narrowing Operator CType(ByVal u As UInteger) As SerialNumber
        Return New SerialNumber(u)
    End Operator
    Public Shared Narrowing Operator CType(ByVal sn As SerialNumber) As UInteger
        Return sn.Value
    End Operator
    Public Overrides Function ToString() As String
        Return Value.ToString
    End Function
    Public Shared Operator &(ByVal s As String, ByVal sn As SerialNumber) As String
        Return s & sn.Value.ToString
    End Operator

    Public Sub WriteTo(ByVal ab() As Byte, ByVal at As Integer)
        ab(at) = CByte(Value >> 24)
        ab(at + 1) = CByte((Value >> 16) And &HFFUI)
        ab(at + 2) = CByte((Value >> 8) And &HFFUI)
        ab(at + 3) = CByte(Value And &HFFUI)
    End Sub
    Public Function ToBytes() As Byte()
        Return {CByte(Value >> 24), CByte((Value >> 16) And &HFFUI), CByte((Value >> 8) And &HFFUI), CByte(Value And &HFFUI)}
    End Function
    Public Shared Function ReadFrom(ByVal ab() As Byte, ByVal at As Integer) As SerialNumber
        Return New SerialNumber(ArrayUtility.GetUInt32(ab, at))
    End Function
End Structure
