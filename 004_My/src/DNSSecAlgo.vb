''' <summary>
''' 对DNS的DNSSEC算法j的取值进行编码和解码
''' </summary>
''' <remarks></remarks>
Friend Structure DNSSecAlgo

    ''' <summary>
    ''' 内部整数值
    ''' </summary>
    ''' <remarks></remarks>
    Private value As Byte

    ''' <summary>
    ''' Equality and inequality compare only the stored byte, so two instances built from the same
    ''' number are equal whatever text produced them.
    ''' </summary>
    Public Shared Operator =(a As DNSSecAlgo, b As DNSSecAlgo) As Boolean
        Return a.value = b.value
    End Operator
    Public Shared Operator <>(a As DNSSecAlgo, b As DNSSecAlgo) As Boolean
        Return a.value <> b.value
    End Operator

    ''' <summary>
    ''' 返回当前的算法数值的显示文本
    ''' </summary>
    ''' <returns></returns>
    Public Function DisplayString() As String
        ' Unlisted numbers, including the default 0 and 9, all give the fixed text DNSSECALGO, so
        ' this text cannot be parsed back to the number it came from.
        Select Case value
            Case 1 : Return "RSA/MD5"
            Case 2 : Return "DH"
            Case 3 : Return "DSA/SHA-1"
            Case 4 : Return "ECC"
            Case 5 : Return "RSA/SHA-1"
            Case 6 : Return "DSA-NSEC3-SHA1"
            Case 7 : Return "RSASHA1-NSEC3-SHA1"
            Case 8 : Return "RSA/SHA-256"
            Case 10 : Return "RSA/SHA-512"
            Case 252 : Return "INDIRECT"
            Case 253 : Return "PRIVATEDNS"
            Case 254 : Return "PRIVATEDNS"
            Case Else : Return "DNSSECALGO"
        End Select
    End Function

    Public Overrides Function ToString() As String
        ' Known numbers give the names that TryParse accepts, and any other number is written in
        ' decimal, which TryParse's fallback reads back; for example 9 gives "9", which parses to
        ' 9.
        Select Case value
            Case 1 : Return "RSA/MD5"
            Case 2 : Return "DH"
            Case 3 : Return "DSA/SHA-1"
            Case 4 : Return "ECC"
            Case 5 : Return "RSA/SHA-1"
            Case 6 : Return "DSA-NSEC3-SHA1"
            Case 7 : Return "RSASHA1-NSEC3-SHA1"
            Case 8 : Return "RSA/SHA-256"
            Case 10 : Return "RSA/SHA-512"
            Case 252 : Return "INDIRECT"
            Case 253 : Return "PRIVATEDNS"
            Case 254 : Return "PRIVATEDOID"
            Case Else : Return value.ToString
        End Select
    End Function

    Friend Shared Function TryParse(s As String, ByRef v As DNSSecAlgo) As Boolean
        ' Matching ignores case because the input is upper-cased first, so "rsa/md5" gives 1; s
        ' must not be Nothing, or the call throws.
        Select Case s.ToUpperInvariant
            Case "RSA/MD5" : v.value = 1 : Return True
            Case "DH" : v.value = 2 : Return True
            Case "DSA/SHA-1" : v.value = 3 : Return True
            Case "ECC" : v.value = 4 : Return True
            Case "RSA/SHA-1" : v.value = 5 : Return True
            Case "DSA-NSEC3-SHA1" : v.value = 6 : Return True
            Case "RSASHA1-NSEC3-SHA1" : v.value = 7 : Return True
            Case "RSA/SHA-256" : v.value = 8 : Return True
            Case "RSA/SHA-512" : v.value = 10 : Return True
            Case "INDIRECT" : v.value = 252 : Return True
            Case "PRIVATEDNS" : v.value = 253 : Return True
            Case "PRIVATEDOID" : v.value = 254 : Return True
        End Select
        ' Text that is no known name falls back to a decimal byte, so "0" to "255" succeed, while
        ' "256" or "-1" fail and leave v holding 0.
        Return Byte.TryParse(s, v.value)
    End Function

    Public Shared Widening Operator CType(v As DNSSecAlgo) As Byte
        Return v.value
    End Operator

    ''' <summary>
    ''' Any byte converts without a check, so numbers that have no name are kept as they are.
    ''' </summary>
    Public Shared Widening Operator CType(v As Byte) As DNSSecAlgo
        Dim r As DNSSecAlgo
        r.value = v
        Return r
    End Operator
End Structure
