Namespace DnsTsig
Partial Class TsigRecord
    ''' <summary>The HMAC of a TSIG key; 0 stands for a name that is not one of these.</summary>
    Friend Enum Algorithm
        HMAC_MD5 = 1
        HMAC_SHA1 = 2
        HMAC_SHA256 = 3
        HMAC_SHA384 = 4
        HMAC_SHA512 = 5
    End Enum
End Class
End Namespace
