Imports WelviLix.SimpleDNS

''' <summary>The commands the forms send under their own names: GUIConnection.ToServ codes, and the file types of UploadFile.</summary>
Friend NotInheritable Class Commands
    Friend Enum CommandId As Byte
        TrayStarted = GUIConnection.ToServ.ConnTray
        TrayRemoved = GUIConnection.ToServ.DiscTray
        TrayClosed = GUIConnection.ToServ.Disconnect
        ConnLog = GUIConnection.ToServ.ConnLog
        DiscLog = GUIConnection.ToServ.DiscLog
        BindSSLCert = GUIConnection.ToServ.BindSSLCert
    End Enum

    Friend Enum LogCategory As Byte
        MainOptions = GUIConnection.FileType.MainOptions
        IPBlocks = GUIConnection.FileType.IPBlocks
        PlugInsSettings = GUIConnection.FileType.PlugInsSettings
    End Enum
End Class
