'================================================================================================
'================================================================================================

Friend Structure CertRecDataType
    Public Value As UInt16
    Public Shared TypeIDs() As String = {String.Empty, DTS(2084705492), DTS(2084705483), DTS(2084705470), DTS(2084705460), DTS(2084705448), DTS(2084705436), DTS(2084705427), DTS(2084705412)}

    Public Overrides Function ToString() As String
        ' Values 1 to 8 index TypeIDs directly, since slot 0 is left empty. 253 and 254 get their
        ' own names, and any other value, including 0, prints as its decimal number.
        If (Value >= 1 And Value < &H9) Then
            Return TypeIDs(Value)
        End If
        If (Value = 253) Then Return DTS(2084705654)
        If (Value = 254) Then Return DTS(2084705644)
        Return Value.ToString()
    End Function

    Public Shared Function TryParse(ByVal x As String, ByRef v As CertRecDataType) As Boolean
        ' The input is upper-cased before matching, so "abc" and "ABC" compare alike against the
        ' table entries.
        x = x.ToUpper
        Dim i As Integer
        For i = 1 To 8
            If (x = TypeIDs(i)) Then
                v = i
                Return True
            End If
        Next i
        If (x = DTS(2084705654)) Then
            v = 253
            Return True
        End If
        If (x = DTS(2084705644)) Then
            v = 254
            Return True
        End If
        ' As a last resort the text is read as a plain number, so "300" gives Value 300; a failed
        ' parse returns False.
        If (UInt16.TryParse(x, v)) Then Return True
        Return False
    End Function

    Public Shared Widening Operator CType(ByVal v As CertRecDataType) As UInt16
        Return v.Value
    End Operator

    Public Shared Widening Operator CType(ByVal v As UInt16) As CertRecDataType
        Return New CertRecDataType With {.Value = v}
    End Operator
End Structure
