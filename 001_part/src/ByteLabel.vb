Namespace WelviLix.SimpleDNS

    ''' <summary>
    ''' A short run of bytes (hardware address, client ID, transaction ID) that compares by value.
    ''' </summary>
    Friend NotInheritable Class ByteLabel
        Implements IComparable(Of ByteLabel)

        Private ReadOnly Data As Byte()

        Private Sub New(data As Byte())
            Me.Data = data
        End Sub

        ''' <summary>Hex digits without separators, e.g. "00155D0A0B0C" (empty for none); other text throws FormatException.</summary>
        Friend Shared Function FromHex(hex As String) As ByteLabel
            Dim b As Byte() = Nothing
            If hex.Contains(" ") OrElse Not DNSUtil.TryParseHex(hex, b) Then Throw New FormatException("Invalid hex value: " & hex)
            Return New ByteLabel(b)
        End Function

        Friend Shared Function FromBytes(ba As Byte(), offset As Integer, length As Integer) As ByteLabel
            Dim b(length - 1) As Byte
            Array.Copy(ba, offset, b, 0, length)
            Return New ByteLabel(b)
        End Function

        Friend Function ToHex() As String
            Return Data.ToHex()
        End Function

        Friend Function Length() As Integer
            Return Data.Length
        End Function

        Friend Sub CopyBytesTo(toBA As Byte(), toPos As Integer)
            Data.CopyTo(toBA, toPos)
        End Sub

        ''' <summary>Byte by byte; a shorter label that matches the start of a longer one sorts first.</summary>
        Public Function CompareTo(other As ByteLabel) As Integer Implements IComparable(Of ByteLabel).CompareTo
            For i = 0 To Math.Min(Data.Length, other.Data.Length) - 1
                If Data(i) <> other.Data(i) Then Return If(Data(i) < other.Data(i), -1, 1)
            Next
            Return Data.Length.CompareTo(other.Data.Length)
        End Function

        Public Shared Operator =(a As ByteLabel, b As ByteLabel) As Boolean
            If a Is Nothing OrElse b Is Nothing Then Return a Is b
            Return a.CompareTo(b) = 0
        End Operator

        Public Shared Operator <>(a As ByteLabel, b As ByteLabel) As Boolean
            Return Not a = b
        End Operator

    End Class

End Namespace
