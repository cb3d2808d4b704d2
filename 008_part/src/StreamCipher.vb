' The GUI port's stream cipher, the same as GUIConnection.JHScrambler in the shared library, which
' the server uses; this copy is left out of the build.
Partial Friend NotInheritable Class Connection

    Public NotInheritable Class StreamCipher
        Private Pass() As Byte
        Private SPos As Integer = 0
        Private SWPos As Integer = 0
        Private BufB As Integer = 17
        Private BufA As Integer = 17

        Public Sub New(ByVal Pass() As Byte)
            Me.Pass = Pass
        End Sub

        Public Sub Encrypt(ByVal buf() As Byte, ByVal ofs As Integer, ByVal len As Integer)
            For i = ofs To ofs + len - 1
                BufB = (BufB + buf(i)) And 255
                buf(i) = CByte(BufB) Xor Pass(SPos)
                SPos += 1
                If SPos >= Pass.Length Then SPos = 0
            Next
        End Sub

        Public Sub Decrypt(ByVal buf() As Byte, ByVal ofs As Integer, ByVal len As Integer)
            For i = ofs To ofs + len - 1
                Dim b As Integer = buf(i) Xor Pass(SWPos)
                buf(i) = CByte((&H100 + b - BufA) And &HFF)
                BufA = b
                SWPos += 1
                If SWPos >= Pass.Length Then SWPos = 0
            Next
        End Sub
    End Class

End Class
