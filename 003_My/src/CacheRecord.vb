''' <summary>
''' Cached record held by a CacheNode; NextRecord links to that node's older records.
''' </summary>
Public Class CacheRecord
    Friend TTL As Integer
    Friend Type As Integer
    Friend NX As Boolean
    Friend Data As Byte()
    Friend NextRecord As CacheRecord
End Class
