' Exercises the FTP client against a local server on a non-default port: a full cycle of upload,
' listing, download, rename and delete, and the XML round trip of its settings. Each test instance
' gets a fresh, uniquely named temporary folder, whose name also names the remote file.
Imports torleRex

''' <summary>
''' Runs against the FTP server that .ci/run starts: user ftptest on 127.0.0.1:2121.
''' </summary>
Public Class FTPTests

    Private ReadOnly _FTP As New obj_FTP("127.0.0.1", "ftptest", "ftptest") With {.Port = 2121}
    Private ReadOnly _Folder As DirectoryInfo = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "ftp_" & Guid.NewGuid.ToString("N")))

    <Fact>
    Public Sub UploadListDownloadRenameAndDeleteOnItsPort()
        Dim lvName As String = _Folder.Name & ".bin"
        Dim lvLocal As New FileInfo(Path.Combine(_Folder.FullName, "up.bin"))
        Dim lvBytes As Byte() = Enumerable.Range(0, 256).Select(Function(lvi) CByte(lvi)).ToArray()
        File.WriteAllBytes(lvLocal.FullName, lvBytes)

        ' Null means success for each of these calls; a non-null value is the error.
        Assert.Null(_FTP.UploadFile(lvLocal, New Uri("ftp://127.0.0.1/" & lvName)))
        Assert.Contains(lvName, _FTP.PathList())
        Assert.Null(_FTP.DownloadFile(_Folder, New Uri("ftp://127.0.0.1/" & lvName)))
        ' A second download into the same folder must also succeed.
        Assert.Null(_FTP.DownloadFile(_Folder, New Uri("ftp://127.0.0.1/" & lvName)))
        Assert.Equal(lvBytes, File.ReadAllBytes(Path.Combine(_Folder.FullName, lvName)))

        Assert.Null(_FTP.RenameFile(lvName, "renamed_" & lvName))
        ' After the rename the old name no longer exists, so downloading it returns an error.
        Assert.NotNull(_FTP.DownloadFile(_Folder, New Uri("ftp://127.0.0.1/" & lvName)))
        Assert.Null(_FTP.DeleteFile(New Uri("ftp://127.0.0.1/renamed_" & lvName)))
        ' PathList can give Nothing, so If supplies an empty string to search.
        Assert.DoesNotContain(lvName, If(_FTP.PathList(), ""))
    End Sub

    <Fact>
    Public Sub SettingsRoundTripThroughXML()
        _FTP.Timeout = 5000
        Dim lvRead As obj_FTP = Nothing
        Assert.True(obj_FTP.ParseXML(_FTP.ToXML(), lvRead))
        Assert.Equal(_FTP.ToString(), lvRead.ToString())
        ' A major version of 6 is rejected, and the out parameter is left as Nothing.
        Assert.False(obj_FTP.ParseXML(_FTP.ToXML().Replace("<Version>7.", "<Version>6."), lvRead))
        Assert.Null(lvRead)
    End Sub

End Class
