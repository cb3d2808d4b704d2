''' <summary>Settings the GUIs share.</summary>
Public Module ModuleCommon

    ''' <summary>Whether domain names are shown in their native (Unicode) form rather than as Punycode.</summary>
    Public ShowNativeIDNs As Boolean

End Module
