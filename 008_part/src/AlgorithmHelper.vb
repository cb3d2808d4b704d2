''' <summary>DNSSEC algorithm facts the key code needs.</summary>
Friend Module AlgorithmHelper

    ''' <summary>Keys of the algorithm are DSA keys (else RSA).</summary>
    Friend Function IsDsa(ByVal a As DnssecUtil.DnssecAlgorithm) As Boolean
        Return a = DnssecUtil.DnssecAlgorithm.Dsa OrElse a = DnssecUtil.DnssecAlgorithm.DSA_NSEC3
    End Function

    ''' <summary>The algorithm's mnemonic, as DnssecUtil.TryParseAlgorithm reads it back.</summary>
    Friend Function GetName(ByVal a As DnssecUtil.DnssecAlgorithm) As String
        Select Case a
            Case DnssecUtil.DnssecAlgorithm.RSAMD5 : Return "RSAMD5"
            Case DnssecUtil.DnssecAlgorithm.DiffieHellman : Return "DH"
            Case DnssecUtil.DnssecAlgorithm.Dsa : Return "DSA"
            Case DnssecUtil.DnssecAlgorithm.EllipticCurve : Return "ECC"
            Case DnssecUtil.DnssecAlgorithm.Rsa : Return "RSASHA1"
            Case DnssecUtil.DnssecAlgorithm.DSA_NSEC3 : Return "DSA-NSEC3-SHA1"
            Case DnssecUtil.DnssecAlgorithm.RSA_NSEC3 : Return "RSASHA1-NSEC3-SHA1"
            Case DnssecUtil.DnssecAlgorithm.RSASHA256 : Return "RSASHA256"
            Case DnssecUtil.DnssecAlgorithm.RSASHA512 : Return "RSASHA512"
            Case DnssecUtil.DnssecAlgorithm.INDIRECT : Return "INDIRECT"
            Case DnssecUtil.DnssecAlgorithm.PRIVATEDNS : Return "PRIVATEDNS"
            Case DnssecUtil.DnssecAlgorithm.PRIVATEOID : Return "PRIVATEOID"
            Case Else : Return CByte(a).ToString()
        End Select
    End Function

End Module
