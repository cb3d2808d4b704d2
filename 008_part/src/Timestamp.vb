''' <summary>
''' A point on the server's monotonic clock (a Stopwatch), for due times and ages that must not jump
''' when the wall clock is set.
''' </summary>
Friend Structure Timestamp

    ''' <summary>
    ''' Shared by every Timestamp: all values count from when this type was first used. They compare
    ''' and subtract only with each other and carry no meaning outside this process.
    ''' </summary>
    Private Shared ReadOnly Clock As Stopwatch = Stopwatch.StartNew()
    Private ReadOnly Ticks As Long

    Private Sub New(ByVal t As Long)
        Ticks = t
    End Sub

    Friend Shared Function Now() As Timestamp
        ' These are TimeSpan ticks of 100 ns, read from Elapsed rather than raw Stopwatch ticks,
        ' so Add and Subtract can mix them with TimeSpan values directly.
        Return New Timestamp(Clock.Elapsed.Ticks)
    End Function

    Friend Function Add(ByVal ts As TimeSpan) As Timestamp
        Return New Timestamp(Ticks + ts.Ticks)
    End Function
    Friend Function AddSeconds(ByVal v As Double) As Timestamp
        Return Add(TimeSpan.FromSeconds(v))
    End Function
    Friend Function AddHours(ByVal v As Double) As Timestamp
        Return Add(TimeSpan.FromHours(v))
    End Function
    Friend Function AddDays(ByVal v As Double) As Timestamp
        Return Add(TimeSpan.FromDays(v))
    End Function

    ''' <summary>
    ''' Negative when other is the later point.
    ''' </summary>
    Friend Function Subtract(ByVal other As Timestamp) As TimeSpan
        Return New TimeSpan(Ticks - other.Ticks)
    End Function

    Public Shared Operator <(ByVal a As Timestamp, ByVal b As Timestamp) As Boolean
        Return a.Ticks < b.Ticks
    End Operator
    Public Shared Operator >(ByVal a As Timestamp, ByVal b As Timestamp) As Boolean
        Return a.Ticks > b.Ticks
    End Operator
    Public Shared Operator <=(ByVal a As Timestamp, ByVal b As Timestamp) As Boolean
        Return a.Ticks <= b.Ticks
    End Operator
    Public Shared Operator >=(ByVal a As Timestamp, ByVal b As Timestamp) As Boolean
        Return a.Ticks >= b.Ticks
    End Operator

End Structure
