Partial Class LicenseManager

    Partial Public NotInheritable Class LicenseData

        ''' <summary>The licence file in the data folder, Nothing when there is none or it does not read.</summary>
        Friend Shared Function LoadLicenseFile() As LicenseData
            Dim path = IO.Path.Combine(ServerHost.DataDirectory, "license.json")
            If Not IO.File.Exists(path) Then Return Nothing
            Try
                Return JsonMapX.DeSerialize(Of LicenseData)(IO.File.ReadAllText(path))
            Catch ex As Exception
                ServerHost.LogEvent(EventLogEntryType.Warning, 111, "Licence file could not be read: " & ex.Message, "")
                Return Nothing
            End Try
        End Function

    End Class

End Class
