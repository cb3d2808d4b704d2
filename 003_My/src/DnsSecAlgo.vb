''' <summary>
''' Wraps a single byte algorithm code and converts it to and from text, with value-based equality
''' and implicit conversions to and from Byte. ToString gives a short name for each recognized code
''' and the plain number otherwise, and TryParse matches against those same names before falling
''' back to numeric parsing. Strings written by ToString therefore parse back to the same byte,
''' including unrecognized codes. DisplayString gives a separate descriptive text and is never read
''' by TryParse.
''' </summary>
Friend Structure DNSSecAlgo
    ''' <summary>
    ''' The only state. A default instance holds 0, which no case names, so it displays with the
    ''' fallback text and formats as "0".
    ''' </summary>
    Private value As Byte
    ''' <summary>
    ''' Equality compares only the byte, so two instances built from the same code are equal however
    ''' they were created.
    ''' </summary>
    Public Shared Operator =(a As DNSSecAlgo, b As DNSSecAlgo) As Boolean
        Return a.value = b.value
    End Operator
    Public Shared Operator <>(a As DNSSecAlgo, b As DNSSecAlgo) As Boolean
        Return Not a.value = b.value
    End Operator
    ''' <summary>
    ''' Recognizes codes 1 to 8, 10 and 252 to 254. Codes 253 and 254 look up the same table entry,
    ''' so they display identically, while ToString still tells them apart.
    ''' </summary>
    Public Function DisplayString() As String
        Select Case value
            Case 1
                Return StringTable.GetString(1066830710)
            Case 2
                Return StringTable.GetString(1066830688)
            Case 3
                Return StringTable.GetString(1066830677)
            Case 4
                Return StringTable.GetString(1066830661)
            Case 5
                Return StringTable.GetString(1066830654)
            Case 6
                Return StringTable.GetString(1066830638)
            Case 7
                Return StringTable.GetString(1066830592)
            Case 8
                Return StringTable.GetString(1066830586)
            Case 10
                Return StringTable.GetString(1066830568)
            Case 252
                Return StringTable.GetString(1066830558)
            Case 253
                Return StringTable.GetString(1066830537)
            Case 254
                Return StringTable.GetString(1066830537)
            ' Every other code, including 0 and 9, shares this single fallback text. The code
            ' cannot be recovered from it.
            Case Else
                Return StringTable.GetString(1066830523)
        End Select
    End Function
    Public Overrides Function ToString() As String
        Select Case value
            Case 1
                Return StringTable.GetString(1066830501)
            Case 2
                Return StringTable.GetString(1066830486)
            Case 3
                Return StringTable.GetString(1066830495)
            Case 4
                Return StringTable.GetString(1066830469)
            Case 5
                Return StringTable.GetString(1066830451)
            Case 6
                Return StringTable.GetString(1066830461)
            Case 7
                Return StringTable.GetString(1066830422)
            Case 8
                Return StringTable.GetString(1066830415)
            Case 10
                Return StringTable.GetString(1066830399)
            Case 252
                Return StringTable.GetString(1066830383)
            Case 253
                Return StringTable.GetString(1066830366)
            Case 254
                Return StringTable.GetString(1066830351)
            ' Falling back to the decimal number lets TryParse read the result back through
            ' Byte.TryParse. For example, 9 formats as "9" and parses back to 9.
            Case Else
                Return value.ToString
        End Select
    End Function
    ''' <summary>
    ''' Upper-cases the input with the invariant culture and compares it against the same table
    ''' entries ToString uses. A Nothing string throws at this call instead of returning False.
    ''' </summary>
    Friend Shared Function TryParse(ByVal s As String, ByRef v As DNSSecAlgo) As Boolean
        Select Case s.ToUpperInvariant
            Case StringTable.GetString(1066830501)
                v.value = 1
                Return True
            Case StringTable.GetString(1066830486)
                v.value = 2
                Return True
            Case StringTable.GetString(1066830495)
                v.value = 3
                Return True
            Case StringTable.GetString(1066830469)
                v.value = 4
                Return True
            Case StringTable.GetString(1066830451)
                v.value = 5
                Return True
            Case StringTable.GetString(1066830461)
                v.value = 6
                Return True
            Case StringTable.GetString(1066830422)
                v.value = 7
                Return True
            Case StringTable.GetString(1066830415)
                v.value = 8
                Return True
            Case StringTable.GetString(1066830399)
                v.value = 10
                Return True
            Case StringTable.GetString(1066830383)
                v.value = 252
                Return True
            Case StringTable.GetString(1066830366)
                v.value = 253
                Return True
            Case StringTable.GetString(1066830351)
                v.value = 254
                Return True
            Case Else
                ' Numeric fallback, for example "200" gives 200. Text outside 0 to 255 or
                ' non-numeric text returns False and leaves v holding 0.
                Return Byte.TryParse(s, v.value)
        End Select
    End Function
    ''' <summary>
    ''' Widening is allowed both ways because every byte is a valid value, so no conversion can lose
    ''' data or fail.
    ''' </summary>
    Public Shared Widening Operator CType(v As DNSSecAlgo) As Byte
        Return v.value
    End Operator
    Public Shared Widening Operator CType(v As Byte) As DNSSecAlgo
        Return New DNSSecAlgo With {.value = v}
    End Operator
End Structure
