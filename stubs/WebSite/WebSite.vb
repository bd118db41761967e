' Stand-in of the product's web site (licences, updates, news), which can't be had here: it serves
' the files of one folder on 127.0.0.1 and refuses every licence request (the licence folders and
' the request page answer 403 Forbidden). Start: WebSite.exe <folder> <port>; it serves until stopped.
Imports System.IO
Imports System.Net

Public Module md_WebSite

    Public Sub Main(ByVal ivArgs() As String)
        Using lvSite As New obj_WebSite(ivArgs(0), CInt(ivArgs(1)))
            Console.WriteLine("Serving " & Path.GetFullPath(ivArgs(0)) & " at " & lvSite.Address)
            Threading.Thread.Sleep(Threading.Timeout.Infinite)
        End Using
    End Sub

End Module

Public NotInheritable Class obj_WebSite
    Implements IDisposable

    Private ReadOnly _Folder As String
    Private ReadOnly _Listener As New HttpListener()

    Public ReadOnly Property Address As String

    Public Sub New(ByVal ivFolder As String, ByVal ivPort As Integer)
        _Folder = Path.GetFullPath(ivFolder)
        Address = "http://127.0.0.1:" & ivPort & "/"
        _Listener.Prefixes.Add(Address)
        _Listener.Start()
        Dim lvThread As New Threading.Thread(AddressOf Listen) With {.IsBackground = True}
        lvThread.Start()
    End Sub

    Private Sub Listen()
        Try
            Do
                Dim lvContext As HttpListenerContext = _Listener.GetContext()
                Try
                    Answer(lvContext)
                Catch ex As Exception
                    ' One failed answer (e.g. its client went away) does not end the loop.
                End Try
            Loop
        Catch ex As Exception
            ' The listener was stopped.
        End Try
    End Sub

    Private Sub Answer(ByVal ivContext As HttpListenerContext)
        Dim lvPath As String = Uri.UnescapeDataString(ivContext.Request.Url.AbsolutePath).ToLower
        Dim lvFile As New FileInfo(Path.Combine(_Folder, lvPath.TrimStart("/"c)))
        Using lvResponse As HttpListenerResponse = ivContext.Response
            If lvPath.Contains("/files/licenses/") OrElse lvPath.EndsWith("/action.php") Then
                lvResponse.StatusCode = 403
            ElseIf Not lvFile.FullName.StartsWith(_Folder) OrElse Not lvFile.Exists Then
                lvResponse.StatusCode = 404
            Else
                Dim lvBytes As Byte() = File.ReadAllBytes(lvFile.FullName)
                lvResponse.ContentLength64 = lvBytes.Length
                If ivContext.Request.HttpMethod <> "HEAD" Then lvResponse.OutputStream.Write(lvBytes, 0, lvBytes.Length)
            End If
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Listener.Close()
    End Sub

End Class
