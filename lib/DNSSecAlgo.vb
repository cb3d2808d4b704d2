''' <summary>
''' DNSSEC Configured Algorithms
''' Internally Stored as 1 byte
''' </summary>
Friend Structure DNSSecAlgo
    ''' <summary>
    ''' The default value is 0, which DisplayString shows as "Unknown" and ToString shows as "0".
    ''' </summary>
    Private value As Byte

    ''' <summary>
    ''' Equality compares only the stored byte.
    ''' </summary>
    Public Shared Operator =(ByVal a As DNSSecAlgo, ByVal b As DNSSecAlgo) As Boolean
        Return a.value = b.value
    End Operator

    Public Shared Operator <>(ByVal a As DNSSecAlgo, ByVal b As DNSSecAlgo) As Boolean
        Return a.value <> b.value
    End Operator

    ''' <summary>
    ''' Gives labels for people to read. 253 and 254 both show "Private", so this text cannot be
    ''' parsed back. Use ToString for text that TryParse accepts.
    ''' </summary>
    Function DisplayString() As String
        Select Case value
            Case 1
                Return "RSA/MD5"
            Case 2
                Return "Diffie-Hellman"
            Case 3
                Return "DSA/SHA-1"
            Case 4
                Return "Elliptic Curve"
            Case 5
                Return "RSA/SHA-1"
            Case 6
                Return "NSEC3 DSA/SHA-1"
            Case 7
                Return "NSEC3 RSA/SHA-1"
            Case 8
                Return "RSA/SHA-256"
            Case 10
                Return "RSA/SHA-512"
            Case 252
                Return "Indirect"
            Case 253
                Return "Private"
            Case 254
                Return "Private"
            Case Else
                Return "Unknown"
        End Select
    End Function

    ''' <summary>
    ''' Every mnemonic here is accepted by TryParse. Unnamed codes fall back to decimal text, which
    ''' TryParse also accepts, so any byte value round-trips.
    ''' </summary>
    Overrides Function ToString() As String
        Select Case value
            Case 1
                Return "RSAMD5"
            Case 2
                Return "DH"
            Case 3
                Return "DSA"
            Case 4
                Return "ECC"
            Case 5
                Return "RSASHA1"
            Case 6
                Return "DSA-NSEC3-SHA1"
            Case 7
                Return "RSASHA1-NSEC3-SHA1"
            Case 8
                Return "RSASHA256"
            Case 10
                Return "RSASHA512"
            Case 252
                Return "INDIRECT"
            Case 253
                Return "PRIVATEDNS"
            Case 254
                Return "PRIVATEOID"
            Case Else
                Return value.ToString
        End Select
    End Function

    ''' <summary>
    ''' Matching ignores case through ToUpperInvariant. A Nothing string throws instead of returning
    ''' False.
    ''' </summary>
    Friend Shared Function TryParse(ByVal s As String, ByRef v As DNSSecAlgo) As Boolean
        Select Case s.ToUpperInvariant
            Case "RSAMD5"
                v.value = 1
                Return True
            Case "DH"
                v.value = 2
                Return True
            Case "DSA"
                v.value = 3
                Return True
            Case "ECC"
                v.value = 4
                Return True
            Case "RSASHA1"
                v.value = 5
                Return True
            Case "DSA-NSEC3-SHA1"
                v.value = 6
                Return True
            Case "RSASHA1-NSEC3-SHA1"
                v.value = 7
                Return True
            Case "RSASHA256"
                v.value = 8
                Return True
            Case "RSASHA512"
                v.value = 10
                Return True
            Case "INDIRECT"
                v.value = 252
                Return True
            Case "PRIVATEDNS"
                v.value = 253
                Return True
            Case "PRIVATEOID"
                v.value = 254
                Return True
            Case Else
                ' Any other text must parse as a number from 0 to 255. Values outside that range,
                ' or words, return False.
                Return Byte.TryParse(s, v.value)
        End Select
    End Function

    ''' <summary>
    ''' Both conversions are widening and do no checks, so any byte, including one with no name,
    ''' becomes a DNSSecAlgo silently.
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
