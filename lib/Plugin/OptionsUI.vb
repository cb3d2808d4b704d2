Namespace Plugin

    ''' <summary>A plug-in with its own options page in the GUI.</summary>
    Public Interface IOptionsUI
        Function GetOptionsUI(ByVal instanceID As Guid, ByVal server As Object) As OptionsUI
    End Interface

    ''' <summary>
    ''' The page a plug-in shows in the GUI's instance dialog. The GUI sets RemoteGUI and
    ''' GetServerIPs, then calls LoadData; on OK it calls ValidateData, then SaveData.
    ''' </summary>
    Public Class OptionsUI
        Inherits UserControl

        ''' <summary>True when the GUI manages a server on another computer.</summary>
        Public RemoteGUI As Boolean

        ''' <summary>The server's IP addresses with their subnet sizes.</summary>
        Public GetServerIPs As Func(Of List(Of IPandSubnet))

        ''' <summary>config is Nothing for a new instance.</summary>
        Public Overridable Sub LoadData(ByVal config As String)
        End Sub

        ''' <summary>The instance's config text.</summary>
        Public Overridable Function SaveData() As String
            Return String.Empty
        End Function

        ''' <summary>False keeps the dialog open; the page tells the user what is wrong.</summary>
        Public Overridable Function ValidateData() As Boolean
            Return True
        End Function

        ''' <summary>Whether an address lies in the subnet the page configures.</summary>
        Public Delegate Function IPinSubNetDG(ByVal ip As SdnsIPv4) As Boolean

        Public Class IPandSubnet
            Public IPAddr As SdnsIP
            Public SubnetMaskSize As Byte
        End Class

    End Class

End Namespace
