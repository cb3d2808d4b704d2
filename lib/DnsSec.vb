Imports System.Runtime.CompilerServices

''' <summary>DNSSEC algorithm and digest numbers, and the key tag of a DNSKEY.</summary>
Public Module DnsSec

    Public Enum Algo As Byte
        RSAMD5 = 1
        DH = 2
        DSA = 3
        ECC = 4
        RSASHA1 = 5
        DSA_NSEC3_SHA1 = 6
        RSASHA1_NSEC3_SHA1 = 7
        RSASHA256 = 8
        RSASHA512 = 10
        INDIRECT = 252
        PRIVATEDNS = 253
        PRIVATEOID = 254
    End Enum

    Public Enum DsDigest As Byte
        SHA1 = 1
        SHA256 = 2
        GOST = 3
        SHA384 = 4
    End Enum

    <Extension()>
    Public Function ToDisplay(ByVal a As Algo) As String
        Return CType(CByte(a), DNSSecAlgo).DisplayString()
    End Function

    <Extension()>
    Public Function ToDisplay(ByVal d As DsDigest) As String
        Select Case d
            Case DsDigest.SHA1 : Return "SHA-1"
            Case DsDigest.SHA256 : Return "SHA-256"
            Case DsDigest.GOST : Return "GOST R 34.11-94"
            Case DsDigest.SHA384 : Return "SHA-384"
            Case Else : Return "Unknown"
        End Select
    End Function

    ''' <summary>The key tag of DNSKEY record data (RFC 4034 appendix B).</summary>
    Public Function CalcKeyTag(ByVal rdata As Byte()) As UShort
        If rdata.Length > 3 AndAlso rdata(3) = Algo.RSAMD5 Then
            ' Algorithm 1: the third- and second-last bytes of the public key modulus.
            Return CUShort((CInt(rdata(rdata.Length - 3)) << 8) Or rdata(rdata.Length - 2))
        End If
        Dim ac As UInteger = 0
        For i = 0 To rdata.Length - 1
            ac += If((i And 1) = 0, CUInt(rdata(i)) << 8, CUInt(rdata(i)))
        Next
        ac += (ac >> 16) And &HFFFFUI
        Return CUShort(ac And &HFFFFUI)
    End Function

End Module
