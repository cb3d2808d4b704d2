' Keeps an SRV record as one byte array: priority, weight and port as 16-bit values at offsets 0,
' 2 and 4, then the target name from offset 6.
Imports WelviLix.SimpleDNS

Class DNSRec_SRV
Inherits DNSRec_BinData

Friend Sub New()
    MyBase.New(DNSRecType.SRV)
End Sub

Friend Overrides Function DataToListFormat(IDNAware As Boolean) As String
    Return "[" & Data.GetUInt16(0) & ", " & Data.GetUInt16(2) & ", " & Data.GetUInt16(4) & "] " & DomName.FromBytes(Data, 6, Data.Length - 6).ToString(IDNAware)
End Function

Public Property Data_Priority As UInt16
    Get
        Return Data.GetUInt16(0)
    End Get
    Set(value As UInt16)
        ' A missing or too-short array is replaced by 7 zero bytes, discarding anything in it. The
        ' seventh byte is zero, which is the wire form of the root name, so the target stays
        ' readable.
        If Data Is Nothing OrElse Data.Length < 7 Then ReDim Data(6)
        Data.SetInt(0, value)
    End Set
End Property

Public Property Data_Weight As UInt16
    Get
        Return Data.GetUInt16(2)
    End Get
    Set(value As UInt16)
        If Data Is Nothing OrElse Data.Length < 7 Then ReDim Data(6)
        Data.SetInt(2, value)
    End Set
End Property

Public Property Data_Port As UInt16
    Get
        Return Data.GetUInt16(4)
    End Get
    Set(value As UInt16)
        If Data Is Nothing OrElse Data.Length < 7 Then ReDim Data(6)
        Data.SetInt(4, value)
    End Set
End Property

Public Property Data_Target As DomName
    Get
        Return DomName.FromBytes(Data, 6, Data.Length - 6)
    End Get
    Set(value As DomName)
        ' ReDim Preserve keeps the three 16-bit fields and resizes the tail to fit the new name.
        ReDim Preserve Data(6 + value.Length() - 1)
        value.CopyBytesTo(Data, 6)
    End Set
End Property

Friend Overrides Function DataToMF() As String
    Dim s = ""
    For i = 0 To 4 Step 2
        s &= Data.GetUInt16(i) & " "
    Next
    s &= DomName.FromBytes(Data, 6, Data.Length - 6).ToMFRecData()
    Return s
End Function

Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
    ' Seven bytes is the three fields plus at least one name byte, and Data is rebuilt as 6 + name
    ' length.
    If rdr.Remaining() < 7 Then Return False
    Dim buf = rdr.ReadBytes(6)
    Dim d As DomName
    If rdr.TryReadDomain(d, False) = False Then Return False
    ReDim Data(5 + d.Length())
    buf.CopyTo(Data, 0)
    d.CopyBytesTo(Data, 6)
    Return True
End Function

End Class
