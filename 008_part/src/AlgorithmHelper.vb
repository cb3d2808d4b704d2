''' <summary>DNSSEC algorithm facts the key code needs.</summary>
Friend Module AlgorithmHelper

    ''' <summary>Keys of the algorithm are DSA keys (else RSA).</summary>
    Friend Function IsDsa(ByVal a As DnssecUtil.DnssecAlgorithm) As Boolean
        Return a = DnssecUtil.DnssecAlgorithm.Dsa OrElse a = DnssecUtil.DnssecAlgorithm.DSA_NSEC3
    End Function

    ''' <summary>The algorithm's mnemonic, as DnssecUtil.TryParseAlgorithm reads it back.</summary>
    Friend Function GetName(ByVal a As DnssecUtil.DnssecAlgorithm) As String
        Return CType(CByte(a), DNSSecAlgo).ToString()
    End Function

End Module
