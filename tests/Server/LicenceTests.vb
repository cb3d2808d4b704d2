Imports Xunit

<Collection("Server")>
Public Class LicenceTests

    Private ReadOnly Server As ServerFixture

    Public Sub New(ByVal fixture As ServerFixture)
        Server = fixture
    End Sub

    <Fact>
    Public Sub LicenceFileIsNotActivatedAndNoZoneLimitApplies()
        ' The file holds well-formed fields with placeholder values, and LoadLicense must not
        ' treat them as an activated licence.
        Dim file = IO.Path.Combine(Server.DataDir, "license.json")
        IO.File.WriteAllText(file, "{""License"":""AAAAA-BBBBB-CCCCC-DDDDD-EEEEE"",""SysData"":""x"",""SysKey"":""y"",""Signature"":""z""}")
        Try
            LicenseManager.LoadLicense()
            Assert.Equal(LicenseState.None, LicenseManager._licenseState)
            ' An edition limit of 0 is taken as no limit on zones. The file is deleted in Finally
            ' so that later tests find no licence.
            Assert.Equal(0, LicenseManager.GetEditionLimit())
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

End Class
