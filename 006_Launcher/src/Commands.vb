Imports WelviLix.SimpleDNS

''' <summary>The commands the forms send under their own names: GUIConnection.ToServ codes, and the file types of UploadFile.</summary>
Friend NotInheritable Class Commands
    Friend Enum CommandId As Byte
        TrayStarted = GUIConnection.ToServ.ConnTray
        TrayRemoved = GUIConnection.ToServ.DiscTray
        TrayClosed = GUIConnection.ToServ.Disconnect
        Started = GUIConnection.ToServ.ConnLog
        Stopped = GUIConnection.ToServ.DiscLog
        AddAutoHKSchedule = GUIConnection.ToServ.BindSSLCert
    End Enum

    Friend Enum LogCategory As Byte
        SetConfig = GUIConnection.FileType.MainOptions
        General = GUIConnection.FileType.IPBlocks
        SettingsChanged = GUIConnection.FileType.PlugInsSettings
    End Enum
End Class
