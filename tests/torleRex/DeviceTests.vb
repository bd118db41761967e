' Checks device and environment helpers on a machine with no hardware attached: a serial reader
' given a port that doesn't exist, the drive lookup for the temp folder, and application info that
' lays out its data folder and remote addresses. The drive expectations ("/" and no fixed drives)
' hold only on a Unix-like system.
Imports Microsoft.VisualBasic.ApplicationServices
Imports torleRex

Public Class DeviceTests

    <Fact>
    Public Sub SerialReaderReportsAPortItCannotOpen()
        Dim lvReader As New obj_COMReader("/dev/no-such-port")
        Dim lvError As String = Nothing
        ' Errors come back through OnDataError, so the handler captures them and WaitFor polls
        ' until one arrives.
        AddHandler lvReader.OnDataError, Sub(ivError) lvError = ivError
        lvReader.ReadCOM()
        Assert.True(WaitFor(Function() lvError IsNot Nothing))
        ' A blank port name is invalid.
        Assert.False(New obj_COMReader(" ").IsValid())
    End Sub

    <Fact>
    Public Sub DrivesAnswerWhatThisSystemHas()
        ' On this system the temp folder's drive is "/" with no volume info, so it is invalid and
        ' no fixed drives are listed.
        Dim lvDrive As obj_DiskInfo = lib_DiskInfo.DriveInfo(New DirectoryInfo(Path.GetTempPath()))
        Assert.Equal("/", lvDrive.DriveLetter)
        Assert.Null(lvDrive.VolumeInfo)
        Assert.False(lvDrive.IsValid)
        Assert.Empty(lib_DiskInfo.ListFixedDrives())
    End Sub

    <Fact>
    Public Sub AppInfoLaysOutTheDataFolderAndTheRemoteAddresses()
        Dim lvInfo As New obj_AppInfo(New AssemblyInfo(GetType(xPoints4Rhino_Import.xPoints4RhinoPlugin).Assembly), "http://127.0.0.1:8765/", obj_AppInfo.eAppType.Unset)
        Assert.True(lvInfo.IsValid())
        ' The data folder sits under application data, at two name levels and then the major
        ' version. Backslashes are normalised before comparing.
        Assert.Equal(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "xPoints4Rhino", "xPoints4RhinoImport", "1"), lvInfo.AppData.FullName.Replace("\", "/"))
        ' Each remote address is the base address followed by the lower-cased app name, the
        ' version, and a fixed path.
        Assert.Equal("http://127.0.0.1:8765/xpoints4rhinoimport/1/help/", lvInfo.RemoteVersionHelp())
        Assert.Equal("http://127.0.0.1:8765/xpoints4rhinoimport/1/files/updates/xpoints4rhinoimport1.xml", lvInfo.RemoteVersionUpdateInfo())
        Assert.Equal("http://127.0.0.1:8765/xpoints4rhinoimport/1/files/licenses/", lvInfo.RemoteVersionLicenses())
        Assert.Null(lvInfo.DiskVolume)
        ' A blank base address makes the info invalid.
        Assert.False(New obj_AppInfo(lvInfo.AssemblyInfo, " ", obj_AppInfo.eAppType.Unset).IsValid())
    End Sub

End Class
