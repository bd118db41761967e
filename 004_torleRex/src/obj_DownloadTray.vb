' Runs one file download as a tray-only application context. The constructor shows a tray icon
' with a Cancel item, captures the current synchronization context and starts a BackgroundWorker.
' The worker creates a wf_DownloadFile, subscribes to its byte-count events and polls until a
' result is set, then writes the result name to the console. The progress handlers share the
' byte-count fields and post tooltip updates back to the captured context. Cancelling, an
' exception in the worker, and worker completion each call md_App.ExitApplication, and ThreadExit
' hides the icon.
Imports System.ComponentModel

Public NotInheritable Class obj_DownloadTray
    Inherits ApplicationContext

    Private _RemoteFile As String
    Private _LocalFolder As IO.DirectoryInfo
    Private _Dictionary As obj_Dictionary

    Private WithEvents _Tray As NotifyIcon
    Private WithEvents _MainMenu As ContextMenuStrip
    Private WithEvents _MainMenu_Cancel As ToolStripMenuItem

    Private _DownloadDialog As wf_DownloadFile
    Private _Worker As BackgroundWorker
    Private _UIContext As Threading.SynchronizationContext

    ''' <summary>
    ''' Last counts reported by the download events. They are written from the event threads and
    ''' read by both progress handlers.
    ''' </summary>
    Private _BytesReceived As Double
    Private _TotalBytes As Double

    ''' <summary>
    ''' Shows the tray icon with its Cancel menu and starts the download on a worker thread.
    ''' </summary>
    Public Sub New(ByVal ivRemoteFile As String, ByVal ivLocalFolder As IO.DirectoryInfo, ByVal ivDictionary As obj_Dictionary)
        _RemoteFile = ivRemoteFile
        _LocalFolder = ivLocalFolder
        _Dictionary = ivDictionary

        ' Menu and tooltip texts are looked up in _Dictionary by their English key.
        _MainMenu_Cancel = New ToolStripMenuItem(_Dictionary.Get("Cancel"))
        _MainMenu = New ContextMenuStrip()
        _MainMenu.Items.Add(_MainMenu_Cancel)
        _Tray = New NotifyIcon() With {.Icon = My.Resources.download, .Text = _Dictionary.Get("Download"), .ContextMenuStrip = _MainMenu, .Visible = True}
        AddHandler Me.ThreadExit, AddressOf AppContext_ThreadExit
        ' Both progress handlers post through this context, so it is captured before
        ' RunWorkerAsync can start any download.
        _UIContext = Threading.SynchronizationContext.Current

        _Worker = New BackgroundWorker() With {.WorkerSupportsCancellation = True}
        AddHandler _Worker.DoWork, AddressOf DoWork
        AddHandler _Worker.RunWorkerCompleted, AddressOf RunWorkerCompleted
        _Worker.RunWorkerAsync()
    End Sub

    Private Sub AppContext_ThreadExit(sender As Object, e As EventArgs)
        '> Ensure the NotifyIcon is removed
        _Tray.Visible = False
    End Sub

    Private Sub MainMenu_Cancel_Click(sender As Object, e As EventArgs) Handles _MainMenu_Cancel.Click
        md_App.pAppLog.Add("> MainMenu_Cancel_Click")
        ' Writes the Cancel result name, the same console output DoWork gives when the download
        ' reports its result.
        Console.WriteLine(lib_Web.eDownloadResult.Cancel.ToString)
        _Worker.CancelAsync()
        md_App.ExitApplication()
    End Sub
    Private Sub Tray_DoubleClick(sender As Object, e As EventArgs) Handles _Tray.DoubleClick
    End Sub
    Private Sub DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        ' lvTab indents this method's nested log lines by two spaces under its header line.
        Dim lvTab As String = ""
        md_App.pAppLog.Add(lvTab & "> obj_DownloadContext.DoWork")
        lvTab &= "  "

        Try
            '
            '> DownloadFile
            '
            _DownloadDialog = New wf_DownloadFile(_RemoteFile, _LocalFolder, _Dictionary)
            ' The handlers are attached before DownloadFile, so progress events raised during the
            ' download reach the tray.
            AddHandler _DownloadDialog.OnBytesReceivedChanged, AddressOf BytesReceivedChanged
            AddHandler _DownloadDialog.OnTotalBytesChanged, AddressOf TotalBytesChanged
            ' The outcome is read afterwards from Result, not from this call.
            _DownloadDialog.DownloadFile()
            ' Polls every 100 ms until the download sets a result other than Unset. Only this
            ' worker thread blocks, and the loop never ends if no result is set.
            Do
                Threading.Thread.Sleep(100)
            Loop While _DownloadDialog.Result = lib_Web.eDownloadResult.Unset
            md_App.pAppLog.Add(lvTab & "ErrorMessage=" & _DownloadDialog.ErrorMessage)
            ' LocalFile can be Nothing, so its path is logged only when it is set.
            If _DownloadDialog.LocalFile IsNot Nothing Then
                md_App.pAppLog.Add(lvTab & "LocalFile=" & _DownloadDialog.LocalFile.FullName)
            End If
            md_App.pAppLog.Add(lvTab & "Result=" & _DownloadDialog.Result.ToString)
            Console.WriteLine(_DownloadDialog.Result.ToString)
        Catch ex As Exception
            ' Any exception in setup or polling is logged and reported on the console as the Error
            ' result.
            md_App.pAppLog.Add(lvTab & "Error=" & ex.Message)
            Console.WriteLine(lib_Web.eDownloadResult.Error.ToString)
            ' Jumps to the exit call, skipping the Exit Sub that the normal path takes.
            GoTo SalirSinError
        End Try

        ' Normal completion returns here, and RunWorkerCompleted then calls ExitApplication.
        Exit Sub
SalirSinError:
        md_App.ExitApplication()
    End Sub
    ''' <summary>
    ''' Runs after DoWork returns on either path. On the exception path ExitApplication has already
    ''' been called once.
    ''' </summary>
    Private Sub RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        md_App.pAppLog.Add("> obj_DownloadContext.RunWorkerCompleted")
        md_App.ExitApplication()
    End Sub

    Private Sub BytesReceivedChanged(ivBytesReceived As Double)
        _BytesReceived = ivBytesReceived
        ' Both handlers rebuild the tooltip from both stored values, so the total shows as zero
        ' until it arrives. NotifyIcon.Text rejects text over 63 characters. The download raises
        ' these events on other threads, so the text is set on the tray's (UI) thread.
        _UIContext.Post(Sub(ivText) _Tray.Text = CStr(ivText), String.Format(_Dictionary.Get("Receibed {0} of {1}"), lib_Web.BytesToWord(_BytesReceived), lib_Web.BytesToWord(_TotalBytes)))
        ' The log line records the same received/total pair that the tooltip shows.
        md_App.pAppLog.Add(String.Format("> obj_DownloadContext.BytesReceivedChanged Event {0} of {1}", lib_Web.BytesToWord(_BytesReceived), lib_Web.BytesToWord(_TotalBytes)))
    End Sub
    Private Sub TotalBytesChanged(ivTotalBytes As Double)
        ' The total is stored first, so the tooltip built next shows the latest received count
        ' against it.
        _TotalBytes = ivTotalBytes
        _UIContext.Post(Sub(ivText) _Tray.Text = CStr(ivText), String.Format(_Dictionary.Get("Receibed {0} of {1}"), lib_Web.BytesToWord(_BytesReceived), lib_Web.BytesToWord(_TotalBytes)))
        md_App.pAppLog.Add(String.Format("> obj_DownloadContext.TotalBytesChanged Event {0} of {1}", lib_Web.BytesToWord(_BytesReceived), lib_Web.BytesToWord(_TotalBytes)))
    End Sub

End Class
