' Checks licensing: validation when no license is found, the XML round trip of license properties,
' how the license tools form saves a picked expiration date, and encrypted storage in the
' application settings. Licenses are built on app info for this library's own assembly, with an
' evaluation type and a remote server on the loopback address.
Imports System.Security.Cryptography
Imports Microsoft.VisualBasic.ApplicationServices
Imports torleRex

Public Class LicenseTests

    Private Shared Function NewLicense() As obj_License
        Dim lvAppInfo As New obj_AppInfo(New AssemblyInfo(GetType(obj_License).Assembly), "http://127.0.0.1:1/", obj_AppInfo.eAppType.Evaluation)
        Return New obj_License(lvAppInfo, New obj_Dictionary())
    End Function

    <Fact>
    Public Sub NoLicenseAnywhereStaysUnvalidatedAndSaysWhy()
        Dim lvLicense As obj_License = NewLicense()
        ' Searching every location finds no license, and the reported reason is the failed clock
        ' check.
        lvLicense.ValidateLicense(obj_LicenseLocation.All)
        Assert.False(lvLicense.Validated)
        Assert.Equal("Unable to validate local clock", lvLicense.LicenseInfo)
    End Sub

    <Fact>
    Public Sub PropertiesRoundTripThroughXML()
        Dim lvProperties As New obj_LicenseProperties()
        lvProperties.SetApp("torleRex")
        lvProperties.SetMajorVersion(7)
        lvProperties.SetType(obj_LicenseProperties.eLicenseType.Commercial)
        lvProperties.SetCompany("ACME")
        lvProperties.VolumeInfo = "1234-ABCD"
        lvProperties.ExpirationDate = New Date(2030, 1, 2, 3, 4, 5, DateTimeKind.Utc)

        Dim lvRead As obj_LicenseProperties = Nothing
        Assert.True(obj_LicenseProperties.ParseXML(lvProperties.ToXML(), lvRead))
        Assert.Equal("torleRex", lvRead.App)
        Assert.Equal(7, lvRead.MajorVersion)
        Assert.Equal(obj_LicenseProperties.eLicenseType.Commercial, lvRead.Type)
        Assert.Equal("ACME", lvRead.Company)
        Assert.Equal("1234-ABCD", lvRead.VolumeInfo)
        Assert.Equal(lvProperties.ExpirationDate, lvRead.ExpirationDate)
        Assert.True(lvRead.IsValid())
        ' XML holding only a version lacks the other fields and fails to parse.
        Assert.False(obj_LicenseProperties.ParseXML("<Version>7.0</Version>", lvRead))
    End Sub

    <Fact>
    Public Sub LicenceToolsSaveThePickedDatesOutsideUTC()
        Dim lvLicense As obj_License = NewLicense()
        ' Saving to the local drive writes this file into the app data folder, which may not exist
        ' yet.
        Dim lvFile As New FileInfo(Path.Combine(lvLicense.AppInfo.AppData.FullName, "torleRex.lic"))
        lvFile.Directory.Create()
        ' Where the runtime reads TZ, setting it and clearing the cached zone data moves the local
        ' zone nine hours ahead of UTC, so any conversion of the picked date would shift it.
        Environment.SetEnvironmentVariable("TZ", "Asia/Tokyo")
        TimeZoneInfo.ClearCachedData()
        Try
            Using lvTools As New wf_LicenseTools(lvLicense.AppInfo, New obj_Dictionary())
                lvTools.Show()
                lvTools.cbType.SelectedIndex = lvTools.cbType.FindString(obj_LicenseProperties.eLicenseType.Evaluation.ToString)
                lvTools.dtpExpirationDate.Value = New Date(2030, 1, 2, 12, 0, 0)
                lvTools.msMainLicense_Save_LocalDrive.PerformClick()
            End Using
            Dim lvRead As obj_LicenseProperties = Nothing
            ' The file holds the encoded property XML, which TryDecode turns back into text.
            Assert.True(obj_LicenseProperties.ParseXML(lvLicense.TryDecode(File.ReadAllText(lvFile.FullName)), lvRead))
            Assert.Equal(New Date(2030, 1, 2, 12, 0, 0), lvRead.ExpirationDate)
        Finally
            ' Restores the default zone and removes the file so that later tests see neither.
            Environment.SetEnvironmentVariable("TZ", Nothing)
            TimeZoneInfo.ClearCachedData()
            lvFile.Delete()
        End Try
    End Sub

    <Fact>
    Public Sub LicenseStoredInSettingsReadsBackOnlyUnderItsKey()
        Dim lvLicense As obj_License = NewLicense()
        lvLicense.Properties.SetApp("torleRex")
        lvLicense.Properties.SetType(obj_LicenseProperties.eLicenseType.Evaluation)
        lvLicense.Properties.VolumeInfo = "1234-ABCD"
        ' Writes the encrypted properties into the sys_License setting.
        Assert.True(lvLicense.SaveLicenseToSettings(lvLicense))

        Dim lvStored As String = torleRex.My.MySettings.Default.sys_License
        ' The stored text is encrypted, so the volume info cannot be read from it.
        Assert.DoesNotContain("1234-ABCD", lvStored)
        Assert.Equal(lvLicense.Properties.ToXML(), lvLicense.TryDecode(lvStored))
        Using lvOtherKey As New obj_CryptoService("another key")
            ' Decrypting with a different key throws instead of returning wrong text.
            Assert.Throws(Of CryptographicException)(Function() lvOtherKey.DecryptData(lvStored))
        End Using
    End Sub

End Class
