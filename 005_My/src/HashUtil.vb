''' <summary>
''' Hashes a string FNV-1a style: each UTF-16 character code is XORed into the running value, which
''' is then multiplied by the prime; Nothing returns the offset basis.
''' </summary>
Friend NotInheritable Class HashUtil

    Private Const FNV_prime As UInteger = 16777619
    Private Const offset_basis As UInteger = 2166136261
    Friend Shared Function Fnv1aHash(ByVal s As String) As UInteger

        Dim ret As UInteger = offset_basis
        If s Is Nothing Then Return ret
        For index As Integer = 0 To s.Length - 1
            ret = (CUInt(AscW(s.Chars(index))) Xor ret) * FNV_prime
        Next
        Return ret
    End Function


End Class
