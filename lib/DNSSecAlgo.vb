''' <summary>
''' DNSSEC Configured Algorithms
''' Internally Stored as 1 byte
''' </summary>
Friend Structure DNSSecAlgo
    ''' <summary>
    ''' The raw algorithm number; any byte is allowed, including numbers with no Algo member, and a
    ''' default structure holds 0.
    ''' </summary>
    Private value As Byte

    ''' <summary>
    ''' Equality looks only at the stored byte, so named and unnamed numbers compare the same way.
    ''' </summary>
    Public Shared Operator =(ByVal a As DNSSecAlgo, ByVal b As DNSSecAlgo) As Boolean
        Return a.value = b.value
    End Operator

    Public Shared Operator <>(ByVal a As DNSSecAlgo, ByVal b As DNSSecAlgo) As Boolean
        Return a.value <> b.value
    End Operator

    ''' <summary>
    ''' Readable label only: PRIVATEDNS and PRIVATEOID both give "Private" and every unnamed number
    ''' gives "Unknown", so TryParse cannot read this text back.
    ''' </summary>
    Function DisplayString() As String
        Select Case value
            Case Algo.RSAMD5
                Return "RSA/MD5"
            Case Algo.DH
                Return "Diffie-Hellman"
            Case Algo.DSA
                Return "DSA/SHA-1"
            Case Algo.ECC
                Return "Elliptic Curve"
            Case Algo.RSASHA1
                Return "RSA/SHA-1"
            Case Algo.DSA_NSEC3_SHA1
                Return "NSEC3 DSA/SHA-1"
            Case Algo.RSASHA1_NSEC3_SHA1
                Return "NSEC3 RSA/SHA-1"
            Case Algo.RSASHA256
                Return "RSA/SHA-256"
            Case Algo.RSASHA512
                Return "RSA/SHA-512"
            Case Algo.INDIRECT
                Return "Indirect"
            Case Algo.PRIVATEDNS
                Return "Private"
            Case Algo.PRIVATEOID
                Return "Private"
            Case Else
                Return "Unknown"
        End Select
    End Function

    ''' <summary>
    ''' Mnemonic form that TryParse reads back; an unnamed number such as 9 is written as "9", which
    ''' TryParse turns back into 9 through Byte.TryParse.
    ''' </summary>
    Overrides Function ToString() As String
        Select Case value
            Case Algo.RSAMD5
                Return "RSAMD5"
            Case Algo.DH
                Return "DH"
            Case Algo.DSA
                Return "DSA"
            Case Algo.ECC
                Return "ECC"
            Case Algo.RSASHA1
                Return "RSASHA1"
            Case Algo.DSA_NSEC3_SHA1
                Return "DSA-NSEC3-SHA1"
            Case Algo.RSASHA1_NSEC3_SHA1
                Return "RSASHA1-NSEC3-SHA1"
            Case Algo.RSASHA256
                Return "RSASHA256"
            Case Algo.RSASHA512
                Return "RSASHA512"
            Case Algo.INDIRECT
                Return "INDIRECT"
            Case Algo.PRIVATEDNS
                Return "PRIVATEDNS"
            Case Algo.PRIVATEOID
                Return "PRIVATEOID"
            Case Else
                Return value.ToString
        End Select
    End Function

    Friend Shared Function TryParse(ByVal s As String, ByRef v As DNSSecAlgo) As Boolean
        ' Mnemonics match case-insensitively, so "rsasha256" gives 8; any other string must be a
        ' decimal byte, so "300" fails.
        Select Case s.ToUpperInvariant
            Case "RSAMD5"
                v.value = Algo.RSAMD5
                Return True
            Case "DH"
                v.value = Algo.DH
                Return True
            Case "DSA"
                v.value = Algo.DSA
                Return True
            Case "ECC"
                v.value = Algo.ECC
                Return True
            Case "RSASHA1"
                v.value = Algo.RSASHA1
                Return True
            Case "DSA-NSEC3-SHA1"
                v.value = Algo.DSA_NSEC3_SHA1
                Return True
            Case "RSASHA1-NSEC3-SHA1"
                v.value = Algo.RSASHA1_NSEC3_SHA1
                Return True
            Case "RSASHA256"
                v.value = Algo.RSASHA256
                Return True
            Case "RSASHA512"
                v.value = Algo.RSASHA512
                Return True
            Case "INDIRECT"
                v.value = Algo.INDIRECT
                Return True
            Case "PRIVATEDNS"
                v.value = Algo.PRIVATEDNS
                Return True
            Case "PRIVATEOID"
                v.value = Algo.PRIVATEOID
                Return True
            Case Else
                ' Byte.TryParse writes straight into v.value, leaving 0 there when it returns
                ' False.
                Return Byte.TryParse(s, v.value)
        End Select
    End Function

    ''' <summary>
    ''' Both conversions are widening, so a Byte and a DNSSecAlgo convert implicitly either way and
    ''' no byte is rejected or changed.
    ''' </summary>
    Public Shared Widening Operator CType(ByVal v As DNSSecAlgo) As Byte
        Return v.value
    End Operator

    Public Shared Widening Operator CType(ByVal v As Byte) As DNSSecAlgo
        Dim a As DNSSecAlgo
        a.value = v
        Return a
    End Operator
End Structure
