' Stand-in for the obfuscator's remote bridge, through which the server's licence code calls its
' hidden methods (key activation, licence encryption, signature and shutdown checks). Those methods
' are not part of this code base. This stand-in refuses every call: calls that return a value get
' Nothing (so no key is ever activated and no licence decrypts), calls without one do nothing.

''' <summary>The obfuscator's hidden-method bridge (stand-in: refuses everything).</summary>
Friend NotInheritable Class RemoteBridge

    Private Shared ReadOnly Instance As New RemoteBridge

    Friend Shared Function gey() As RemoteBridge
        Return Instance
    End Function

    ''' <summary>The token naming the hidden method to call.</summary>
    Friend Shared Function gfa() As Object
        Return Nothing
    End Function

    ''' <summary>A call with a result: refused, so Nothing.</summary>
    Friend Function bdv(ByVal method As Object, ByVal name As String, ByVal args As Object()) As Object
        Return Nothing
    End Function

    ''' <summary>A call without a result: refused, so nothing is done.</summary>
    Friend Sub aym(ByVal method As Object, ByVal name As String, ByVal args As Object())
    End Sub

End Class
