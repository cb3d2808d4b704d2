' Holds the license file contents and maps them to and from JSON in SerializeState, one method
' serving both directions as opts.DeSerialize selects. A trial file carries base64 TrialData, and
' a full license carries a License string passed through EncryptValue and DecryptValue.
' SaveLicenseFile overwrites license.json in the data directory as UTF-8.
Partial Class LicenseManager

    Partial Public NotInheritable Class LicenseData
        Inherits JsonSerializableBase

        Friend IsTrial As Boolean
        Friend LicenseText As String
        Friend TrialDataBytes() As Byte
        Friend SysData As String
        Friend SysKey As String
        Friend Signature As String

        Public Overrides Sub SerializeState(ByVal opts As JsonMapX.Mapper)
            If opts.DeSerialize Then
                ' When reading, the mere presence of a TrialData key marks a trial. When writing,
                ' the current IsTrial picks which key is emitted.
                IsTrial = opts.obj.Members.ContainsKey("TrialData")
            End If
            If IsTrial Then
                opts.MapString(Of Byte())("TrialData", TrialDataBytes, Function(b) Convert.ToBase64String(b), Function(s) Convert.FromBase64String(s))
            Else
                opts.MapString(Of String)("License", LicenseText, Function(s) EncryptValue(s), Function(s) DecryptValue(s))
            End If
            opts.Map("SysData", SysData)
            opts.Map("SysKey", SysKey)
            opts.Map("Signature", Signature)
        End Sub

        Public Sub SaveLicenseFile()
            My.Computer.FileSystem.WriteAllText(ServerHost.DataDirectory & "\license.json", JsonMapX.Serialize(Of LicenseData)(Me).EncodeJson(True, 0), False, System.Text.Encoding.UTF8)
        End Sub
    End Class

End Class
