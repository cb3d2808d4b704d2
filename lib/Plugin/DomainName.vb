Namespace Plugin

    ''' <summary>
    ''' A domain name as plug-ins see it: the wire form (length-prefixed labels) without the
    ''' terminating zero byte.
    ''' </summary>
    Public NotInheritable Class DomainName

        Private ReadOnly Bytes() As Byte

        Private Sub New(ByVal bytes() As Byte)
            Me.Bytes = bytes
        End Sub

        Public Shared Function FromBytesNT(ByVal ba() As Byte, ByVal pos As Integer, ByVal length As Integer) As DomainName
            Dim b(length - 1) As Byte
            Array.Copy(ba, pos, b, 0, length)
            Return New DomainName(b)
        End Function

        Public Function GetBytesNT() As Byte()
            Return DirectCast(Bytes.Clone(), Byte())
        End Function

        Public Overrides Function ToString() As String
            Return DomName.FromPlugInDom(Me).ToString()
        End Function

    End Class

End Namespace
