' Base for record types whose data is a single byte array: length, equality, cloning, packing and
' canonical form all work directly on Data. Subclasses supply the record type and the parsing and
' text conversions.
Imports WelviLix.SimpleDNS

Friend MustInherit Class DNSRec_BinData
    Inherits DNSRecord

    Friend Data As Byte()

    Public Sub New(recType As DNSRecType)
        Type = recType
    End Sub

    Friend NotOverridable Overrides Function DataLength() As Integer
        Return Data.Length
    End Function

    Protected NotOverridable Overrides Function DataEquals(other As DNSRecord) As Boolean
        Dim otherData = DirectCast(other, DNSRec_BinData).Data
        If Data.Length <> otherData.Length Then Return False
        For i = 0 To Data.Length - 1
            If Data(i) <> otherData(i) Then Return False
        Next
        Return True
    End Function

    Friend Overrides Function Clone() As Object
        Dim rv As Object = MemberwiseClone()
        ' MemberwiseClone alone would share Data with the original, so the array is copied to keep
        ' the clone independent.
        DirectCast(rv, DNSRec_BinData).Data = DirectCast(Data.Clone(), Byte())
        Return rv
    End Function

    Friend Overrides Function PackData(packer As IDNSDataPacker) As Boolean
        Return packer.AppendBytes(Data)
    End Function

    Friend Overrides Function GetDataCanonical() As Byte()
        Return Data
    End Function

End Class
