Imports System.Runtime.CompilerServices
Imports WelviLix.SimpleDNS

''' <summary>The JSON mapping of this part's PascalString settings (as ASCII text).</summary>
Friend Module PascalStringMapping

    <Extension()>
    Friend Sub MapText(ByVal m As JsonMapX.Mapper, ByVal key As String, ByRef val As PascalString)
        m.MapString(key, val, Function(v) v.ToString(), Function(s) PascalString.FromAsciiTruncated(s))
    End Sub

    <Extension()>
    Friend Sub MapDef(ByVal m As JsonMapX.Mapper, ByVal key As String, ByRef val As PascalString, ByVal def As PascalString)
        m.MapString(key, val, Function(v) v.ToString(), Function(s) PascalString.FromAsciiTruncated(s), Function(v) v = def, Function() def)
    End Sub

End Module
