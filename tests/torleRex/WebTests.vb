' Checks HTTP downloads against local sites. These are the shared site on port 8765, which each
' test instance starts and disposes; a hand-made listener that sends chunked or failing answers;
' and sites of their own for a large file and an update description. Downloads land in a per-test
' temporary folder. The update check is tried for an up-to-date version with a service release
' available, for a server failure, and for a service release older than the running version.
Imports System.Net
Imports torleRex

Public Class WebTests
    Implements IDisposable

    Private ReadOnly _Site As WebSite.obj_WebSite = StartSite()
    Private ReadOnly _Folder As New DirectoryInfo(Path.Combine(Path.GetTempPath(), "web_" & Guid.NewGuid.ToString("N")))

    ''' <summary>
    ''' xUnit calls this after each test, which frees the shared port for the next instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _Site.Dispose()
    End Sub

    <Fact>
    Public Sub HelperFetchesAServedFileAndAnswersFileNotFoundForAMissingOne()
        Assert.Equal(lib_Web.eDownloadResult.Success, lib_Web.DownloadFile("http://127.0.0.1:8765/news.html", _Folder, _Folder, New obj_Dictionary()))
        Assert.Contains("Import help", File.ReadAllText(Path.Combine(_Folder.FullName, "news.html")))
        Assert.Equal(lib_Web.eDownloadResult.FileNotFound, lib_Web.DownloadFile("http://127.0.0.1:8765/missing.html", _Folder, _Folder, New obj_Dictionary()))
        ' A license file the site does not hold also reports FileNotFound, not a general failure.
        Assert.Equal(lib_Web.eDownloadResult.FileNotFound, lib_Web.DownloadFile("http://127.0.0.1:8765/xpoints4rhinoimport/1/files/licenses/1234-abcd.xml", _Folder, _Folder, New obj_Dictionary()))
    End Sub

    <Fact>
    Public Sub HelperEndsWhenTheServerSendsNoLengthOrFails()
        Using lvServer As New HttpListener()
            lvServer.Prefixes.Add("http://127.0.0.1:8766/")
            lvServer.Start()
            Dim lvServe As New Threading.Thread(
                Sub()
                    ' GetContext throws once the listener is disposed at the end of the Using
                    ' block. Catching that ends the loop quietly, and as a background thread it
                    ' cannot keep the process alive.
                    Try
                        Do
                            Dim lvContext As HttpListenerContext = lvServer.GetContext()
                            Dim lvBytes As Byte() = Text.Encoding.ASCII.GetBytes("1,2,3")
                            ' HEAD requests are closed with no body and no length given.
                            If lvContext.Request.HttpMethod = "HEAD" Then
                                lvContext.Response.Close()
                            ElseIf lvContext.Request.Url.AbsolutePath = "/chunked.txt" Then
                                ' Chunked transfer sends no Content-Length, so the download must
                                ' run to the end of the stream rather than to a known size.
                                lvContext.Response.SendChunked = True
                                lvContext.Response.OutputStream.Write(lvBytes, 0, lvBytes.Length)
                                lvContext.Response.Close()
                            Else
                                ' Any other path fails with status 500, which the helper maps to
                                ' DownloadFailed.
                                lvContext.Response.StatusCode = 500
                                lvContext.Response.Close()
                            End If
                        Loop
                    Catch ex As Exception
                    End Try
                End Sub) With {.IsBackground = True}
            lvServe.Start()

            Assert.Equal(lib_Web.eDownloadResult.Success, lib_Web.DownloadFile("http://127.0.0.1:8766/chunked.txt", _Folder, _Folder, New obj_Dictionary()))
            Assert.Equal("1,2,3", File.ReadAllText(Path.Combine(_Folder.FullName, "chunked.txt")))
            Assert.Equal(lib_Web.eDownloadResult.DownloadFailed, lib_Web.DownloadFile("http://127.0.0.1:8766/broken.txt", _Folder, _Folder, New obj_Dictionary()))
            ' The download form shown, as its progress bar is then updated.
            Using lvForm As New wf_DownloadFile("http://127.0.0.1:8766/chunked.txt", _Folder, New obj_Dictionary())
                lvForm.Show()
                lvForm.DownloadFile()
                ' The form's download does not block this call, so the test waits until the form
                ' sets a result.
                Assert.True(WaitFor(Function() lvForm.Result <> lib_Web.eDownloadResult.Unset))
                Assert.Equal(lib_Web.eDownloadResult.Success, lvForm.Result)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub HelperFetchesALargeFileWholeEachTimeAlsoAfterAClientWentAway()
        ' Five MiB of bytes from a fixed seed, so every run serves the same content.
        Dim lvBytes(5 * 1024 * 1024 - 1) As Byte
        Call New Random(16).NextBytes(lvBytes)
        Dim lvServed As DirectoryInfo = _Folder.CreateSubdirectory("served")
        File.WriteAllBytes(Path.Combine(lvServed.FullName, "large.bin"), lvBytes)
        Using lvSite As New WebSite.obj_WebSite(lvServed.FullName, 8767)
            ' A client goes away mid-transfer; the site must still answer the downloads below.
            Dim lvRequest As WebRequest = WebRequest.Create("http://127.0.0.1:8767/large.bin")
            ' Reading one byte and aborting leaves the site with a broken transfer.
            lvRequest.GetResponse().GetResponseStream().ReadByte()
            lvRequest.Abort()
            ' The helper failed in about one run of three, so it downloads several times.
            For lvRun = 1 To 8
                Assert.Equal(lib_Web.eDownloadResult.Success, lib_Web.DownloadFile("http://127.0.0.1:8767/large.bin", _Folder, _Folder, New obj_Dictionary()))
                Assert.True(lvBytes.SequenceEqual(File.ReadAllBytes(Path.Combine(_Folder.FullName, "large.bin"))))
                ' Deleting the file makes each run download it anew rather than find the earlier
                ' copy.
                File.Delete(Path.Combine(_Folder.FullName, "large.bin"))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub UpdateCheckReadsTheServedDescription()
        Dim lvPlugIn = LoadCommon()
        Dim lvUpdates As New obj_Updates(lvPlugIn.AppInfo, lvPlugIn.d)
        ' Null means the check succeeded; the result flags combine the version state and the
        ' service release state.
        Assert.Null(lvUpdates.CheckUpdates())
        Assert.Equal(obj_Updates.eQueryResult.VersionUptodate Or obj_Updates.eQueryResult.SRAvailable, lvUpdates.QueryResult)
        Assert.Equal("http://127.0.0.1:8765/xpoints4rhinoimport/1/files/xpoints4rhinoimport_sr1.zip", lvUpdates.LastSRRemoteFile)

        Dim lvOther As New obj_AppInfo(New ApplicationServices.AssemblyInfo(GetType(obj_Updates).Assembly), lvPlugIn.AppInfo.RemoteServer, obj_AppInfo.eAppType.Unset)
        lvUpdates = New obj_Updates(lvOther, lvPlugIn.d)
        ' For the library's own app info with type Unset, the shared site gives no usable answer,
        ' which is reported as ServerFailure.
        lvUpdates.CheckUpdates()
        Assert.Equal(obj_Updates.eQueryResult.ServerFailure, lvUpdates.QueryResult)

        ' A service release older than the running 7.0.0.0, served on a site of its own.
        Dim lvServed As DirectoryInfo = _Folder.CreateSubdirectory("torlerex/7/files/updates")
        File.WriteAllText(Path.Combine(lvServed.FullName, "torlerex7.xml"), "<obj_Updates><Version>4.0.0.0</Version><LastSRVersion>6.0.5.0</LastSRVersion><LastSRRemoteFile>http://127.0.0.1:8768/sr.zip</LastSRRemoteFile>" &
                          "<LastVersion>7.0.0.0</LastVersion><LastVersionPage>http://127.0.0.1:8768/</LastVersionPage></obj_Updates>")
        ' This site serves the whole temporary folder, so the description is reached under the
        ' path torlerex/7/files/updates, and the app info points the check at the site's address.
        Using lvSite As New WebSite.obj_WebSite(_Folder.FullName, 8768)
            lvUpdates = New obj_Updates(New obj_AppInfo(lvOther.AssemblyInfo, lvSite.Address, obj_AppInfo.eAppType.Unset), lvPlugIn.d)
            Assert.Null(lvUpdates.CheckUpdates())
            ' The last version equals the running one and the last service release is older, so
            ' both report up to date.
            Assert.Equal(obj_Updates.eQueryResult.VersionUptodate Or obj_Updates.eQueryResult.SRUptodate, lvUpdates.QueryResult)
        End Using
    End Sub

End Class
