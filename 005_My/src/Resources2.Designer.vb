Option Strict On
Option Explicit On

Imports System

'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
Friend Module Resources2

    Private resourceMan As Global.System.Resources.ResourceManager

    Private resourceCulture As Global.System.Globalization.CultureInfo

    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    Friend Function GetResourceManager() As Global.System.Resources.ResourceManager
        If Object.ReferenceEquals(resourceMan, Nothing) Then
            Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("editrecs.Resources", GetType(Resources2).Assembly)
            resourceMan = temp
        End If
        Return resourceMan
    End Function

    '''<summary>
    '''  Returns the culture used for all resource lookups using this strongly typed resource class.
    '''</summary>
    Friend Function GetResourceCulture() As Global.System.Globalization.CultureInfo
        Return resourceCulture
    End Function

    '''<summary>
    '''  Overrides the current thread's CurrentUICulture property for all
    '''  resource lookups using this strongly typed resource class.
    '''</summary>
    Friend Sub SetResourceCulture(ByVal value As Global.System.Globalization.CultureInfo)
        resourceCulture = value
    End Sub

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Friend Function GetBitmapPrimary() As System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject("accept", resourceCulture)
        Return CType(obj,System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Byte[].
    '''</summary>
    Friend Function GetBinaryData() As Byte()
        Dim obj As Object = GetResourceManager().GetObject("selfsignicon", resourceCulture)
        Return CType(obj,Byte())
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Friend Function GetBitmapSecondary() As System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject("tick", resourceCulture)
        Return CType(obj,System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Friend Function GetBitmapTertiary() As System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject("edit", resourceCulture)
        Return CType(obj,System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Friend Function GetBitmapQuaternary() As System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject("pencil", resourceCulture)
        Return CType(obj,System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Friend Function GetBitmapQuinary() As System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject("stamp", resourceCulture)
        Return CType(obj,System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Friend Function GetBitmapSenary() As System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject("check", resourceCulture)
        Return CType(obj,System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Friend Function GetBitmapSeptenary() As System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject("script_add", resourceCulture)
        Return CType(obj,System.Drawing.Bitmap)
    End Function
End Module
