' Keeps a CERT record as one byte array: a 2-byte big-endian certificate type, a 2-byte key tag, a
' 1-byte algorithm, and the certificate or CRL from byte 5 on. CertRecDataType turns the type
' number into a mnemonic and back for master-file text.
Imports WelviLix.SimpleDNS

Class DNSRec_CERT
Inherits DNSRec_BinData

Sub New()
    MyBase.New(DNSRecType.CERT)
    ' Upper bound 4 allocates the five header bytes, so the typed setters work on a fresh record.
    ReDim Data(4)
End Sub

Public Property DataType As CertRecDataType
    Get
        Return CUShort(Data(0) * 256 + Data(1))
    End Get
    Set(value As CertRecDataType)
        Data(0) = value.Value >> 8
        Data(1) = value.Value And 255
    End Set
End Property

Public Property KeyTag As UInt16
    Get
        Return Data(2) * 256 + Data(3)
    End Get
    Set(value As UInt16)
        Data(2) = value >> 8
        Data(3) = value And 255
    End Set
End Property

Public Property Algorithm As DnsSec.Algo
    Get
        Return Data(4)
    End Get
    Set(value As DnsSec.Algo)
        Data(4) = value
    End Set
End Property

Public Property CertCrl As Byte()
    Get
        Return Data.SubBuf(5, Data.Length - 5)
    End Get
    Set(value As Byte())
        ' ReDim Preserve keeps the five header bytes and sizes the tail to the value, so a
        ' 300-byte certificate gives a 305-byte Data.
        ReDim Preserve Data(value.Length + 5 - 1)
        value.CopyTo(Data, 5)
    End Set
End Property

Friend Overrides Function DataToListFormat(IDNAware As Boolean) As String
    Return DataToMF()
End Function
Friend Overrides Function DataToMF() As String
    Return DataType.ToString() & " " & KeyTag.ToString() & " " & Algorithm.ToString() & " " & Convert.ToBase64String(CertCrl)
End Function
Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
    ' Five bytes covers the fixed header, and the certificate part may be empty.
    If rdr.Remaining() < 5 Then Return False
    Data = rdr.ReadBytes(rdr.Remaining())
    Return True
End Function

End Class


Structure CertRecDataType
    Public Value As UInt16

    Public Shared TypeIDs() As String = {"", "PKIX", "SPKI", "PGP", "IPKIX", "ISPKI", "IPGP", "ACPKIX", "IACPKIX"}
    Public Overrides Function ToString() As String
        ' Values 1 to 8 index TypeIDs, 253 and 254 have names, and anything else prints as a
        ' number.
        If Value >= 1 And Value < 9 Then Return TypeIDs(Value)
        If Value = 253 Then Return "URI"
        If Value = 254 Then Return "OID"
        Return Value.ToString()
    End Function

    Public Shared Function TryParse(x As String, ByRef v As CertRecDataType) As Boolean
        ' Upper-casing makes the match case-insensitive, so "pgp" yields 3. The loop starts at 1
        ' to skip the empty entry, and unknown words fall back to a decimal number.
        x = x.ToUpper()
        For n = 1 To 8
            If x = TypeIDs(n) Then
                v = CType(n, UInt16)
                Return True
            End If
        Next
        If x = "URI" Then
            v = CUShort(253)
            Return True
        End If
        If x = "OID" Then
            v = CUShort(254)
            Return True
        End If
        If UInt16.TryParse(x, v) Then Return True
        Return False
    End Function

    Public Shared Widening Operator CType(v As CertRecDataType) As UInt16
        Return v.Value
    End Operator

    Public Shared Widening Operator CType(v As UInt16) As CertRecDataType
        Return New CertRecDataType With {.Value = v}
    End Operator
End Structure
