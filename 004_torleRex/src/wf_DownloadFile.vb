''' <summary>Form to download a file from internet.</summary>
Public NotInheritable Class wf_DownloadFile
    ''' <summary>The remote file to download.</summary>
    Private _RemoteFile As String
    ''' <summary>The local folder to save the file.</summary>
    Private _LocalFolder As System.IO.DirectoryInfo
    ''' <summary>The dictionary to translate the form.</summary>
    Private _Dictionary As obj_Dictionary
    ''' <summary>The webservice to download the file.</summary>
    Private _Downloader As System.Net.WebClient
    ''' <summary>The result when the downloading was complete.</summary>
    Private _DownloaderResult As String
    ''' <summary>The form errormessage when your result is Error.</summary>
    Friend ReadOnly Property ErrorMessage As String = Nothing
    ''' <summary>The result of file downloading.</summary>
    Public ReadOnly Property Result As eDownloadResult = eDownloadResult.Unset
    ''' <summary>The local file downloaded when the result is Success.</summary>
    Public ReadOnly Property LocalFile As System.IO.FileInfo = Nothing
    ''' <summary>The timeout of the file downloading.</summary>
    ''' <remarks>The default value is 5 seconds.</remarks>
    Public Property Timeout As Integer = 5000
    Public Sub New(ByVal ivRemoteFile As String, ByVal ivLocalFolder As System.IO.DirectoryInfo, ByVal ivDictionary As obj_Dictionary)
        Try
            Me.InitializeComponent()
            Me.SuspendLayout()
            Me._RemoteFile = ivRemoteFile
            ' A Nothing folder or dictionary fails here or below. The Catch then sets Result to
            ' Error and keeps the message.
            Me._LocalFolder = New System.IO.DirectoryInfo(ivLocalFolder.FullName)
            Me._Dictionary = ivDictionary
            '
            Me.Text = Me._Dictionary.Get("Download")
            Me.lbProgress.Text = Me._Dictionary.Get("Waiting for server response...")
            Me.btCancel.Text = Me._Dictionary.Get("Cancel")
            '
            Me._Downloader = New System.Net.WebClient()
            AddHandler Me._Downloader.DownloadProgressChanged, AddressOf Downloader_ProgressChanged
            AddHandler Me._Downloader.DownloadFileCompleted, AddressOf Downloader_Completed
        Catch ex As Exception
            Me._ErrorMessage = ex.Message
            Me._Result = eDownloadResult.Error
            Me.Close()
        End Try
        ' This runs after the Catch too, so SuspendLayout is always balanced.
        Me.ResumeLayout()
    End Sub
    ''' <summary>Some components need to be finished before close this form.</summary>
    Private Sub wf_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Me._Downloader IsNot Nothing Then
            Me._Downloader.Dispose()
        End If
    End Sub
    ''' <summary>Start the file downloading.</summary>
    Public Sub DownloadFile()
        Me.bkDownloadWorker.RunWorkerAsync()
    End Sub
    ''' <summary>Cancel the file downloading.</summary>
    Private Sub btCancel_Click(sender As System.Object, e As System.EventArgs) Handles btCancel.Click
        Try
            ' Result is set to Cancel before the worker is asked to stop. The form closes whether
            ' or not a download was running.
            Me._Result = eDownloadResult.Cancel
            If Me.bkDownloadWorker.IsBusy Then
                Me.bkDownloadWorker.CancelAsync()
            End If
        Catch ex As Exception
        End Try
        Me.Close()
    End Sub
    ''' <summary>Update the form label text.</summary>
    Private Sub lbProgress_Text(ByVal iText As String)
        Me.lbProgress.Text = iText
        Me.Refresh()
    End Sub
    ''' <summary>Update the form progress-max value.</summary>
    Private Sub pbProgress_Maximum(ByVal iMaximum As Integer)
        Me.pbProgress.Maximum = iMaximum
    End Sub
    ''' <summary>Update the form progress-bar value.</summary>
    Private Sub pbProgress_Value(ByVal iValue As Integer)
        Me.pbProgress.Value = iValue
        Me.Refresh()
    End Sub
    ''' <summary>Update the form progress-bar style.</summary>
    Private Sub pbProgress_Style(ByVal iProgressBarStyle As ProgressBarStyle)
        Me.pbProgress.Style = iProgressBarStyle
        Me.Refresh()
    End Sub
    ''' <summary>Start the file downloading.</summary>
    Private Sub bkWorker_DoWork(sender As System.Object, e As System.ComponentModel.DoWorkEventArgs) Handles bkDownloadWorker.DoWork
        ' Each run starts from Unset with no message, so no earlier outcome is kept.
        Me._Result = eDownloadResult.Unset
        Me._ErrorMessage = Nothing
        Try
            If Not NetworkPing("www.google.com") Then
                Me._Result = eDownloadResult.NoConnection
                Me._ErrorMessage = Me._Dictionary.Get("No internet connection.")
                Exit Sub
            End If
            ' Cancellation is checked between the connection check and the remote existence check.
            If Me.bkDownloadWorker.CancellationPending = True Then
                Me._Result = eDownloadResult.Cancel
                Exit Sub
            End If
            ' Timeout is in milliseconds, 5000 by default.
            If Not RemoteFileExists(Me._RemoteFile, Me._Timeout) Then
                Me._Result = eDownloadResult.FileNotFound
                Me._ErrorMessage = String.Format(Me._Dictionary.Get("File not found {0}."), Me._RemoteFile)
                Exit Sub
            End If
            '
            Dim ltRemoteUri As System.Uri = New System.Uri(Me._RemoteFile)
            ' The local file takes the last URI segment as its name. For example, a URI ending in
            ' /a/b.zip with folder C:\Tmp gives C:\Tmp\b.zip.
            Dim ltLocalFileName As String = Me._LocalFolder.FullName & "\" & ltRemoteUri.Segments(ltRemoteUri.Segments.Length - 1)
            Me._Downloader.DownloadFileAsync(ltRemoteUri, ltLocalFileName)
            ' The loop ends once _DownloaderResult is set: "OK" at 100 percent or at the end of the
            ' transfer, or an error message. A cancel request is checked every 500 ms while waiting.
            Do
                If Me.bkDownloadWorker.CancellationPending = True Then
                    Me._Result = eDownloadResult.Cancel
                    Exit Sub
                End If
                System.Threading.Thread.Sleep(500)
            Loop Until Not Me._DownloaderResult Is Nothing
            '
            Me._Downloader.Dispose()
            If Not Me._DownloaderResult = "OK" Then
                Me._Result = eDownloadResult.DownloadFailed
                Me._ErrorMessage = Me._DownloaderResult
                Exit Sub
            End If
            '
            Me._LocalFile = New System.IO.FileInfo(ltLocalFileName)
            ' Even after an "OK" result, a missing local file is reported as DownloadFailed.
            If Not Me._LocalFile.Exists Then
                Me._Result = eDownloadResult.DownloadFailed
                Me._ErrorMessage = String.Format(Me._Dictionary.Get("Failed to download {0}."), ltLocalFileName)
                Exit Sub
            End If
            '
            Me._Result = eDownloadResult.Success
        Catch ex As Exception
            Me._Result = eDownloadResult.Error
            Me._ErrorMessage = ex.Message
        End Try
    End Sub
    ''' <summary>Close the form when the downloading is finished.</summary>
    Private Sub bkWorker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bkDownloadWorker.RunWorkerCompleted
        Try
            ' The form closes as soon as the worker ends, whatever Result it left.
            Me.Close()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>Update the form progress-bar based on the downloading bytes downloaded.</summary>
    Private Sub Downloader_ProgressChanged(sender As Object, e As System.Net.DownloadProgressChangedEventArgs)
        Try
            Dim lvBytesReceived As Double = CDbl(e.BytesReceived.ToString())
            Dim lvTotalBytes As Double = CDbl(e.TotalBytesToReceive.ToString())

            ' Gives a percentage. For example, 512 of 2048 bytes gives 25, which is truncated to
            ' an Integer for the progress bar.
            Dim lvProgress As Double = (lvBytesReceived) / (lvTotalBytes) * 100

            ' The label, the bar and the events are updated only when a byte count has changed
            ' since the last call.
            If Me._BytesReceived <> lvBytesReceived Or Me._TotalBytes <> lvTotalBytes Then
                If Me.Visible = True Then
                    ' Invoke runs the update on the form's thread. The update is skipped while the
                    ' form is not visible.
                    ' Without a content length (total -1) there is no percentage for the bar.
                    If lvTotalBytes > 0 Then Me.pbProgress.Invoke(New pbProgress_Value_Delegate(AddressOf pbProgress_Value), CInt(Math.Truncate(lvProgress).ToString()))
                    Me.lbProgress.Invoke(New lbProgress_Text_Delegate(AddressOf lbProgress_Text), String.Format(Me._Dictionary.Get("Receibed {0} of {1}"), BytesToWord(lvBytesReceived), BytesToWord(lvTotalBytes)))
                End If
                ' Each event is raised only for the count that actually changed, after its field
                ' has been updated.
                If Not Me._BytesReceived = lvBytesReceived Then
                    Me._BytesReceived = lvBytesReceived
                    RaiseEvent OnBytesReceivedChanged(Me._BytesReceived)
                End If
                If Not Me._TotalBytes = lvTotalBytes Then
                    Me._TotalBytes = lvTotalBytes
                    RaiseEvent OnTotalBytesChanged(Me._TotalBytes)
                End If
            End If
            '
            If e.ProgressPercentage = 100 Then
                Me._DownloaderResult = "OK"
            End If
        Catch ex As Exception
            Me._Downloader.CancelAsync()
            ' A failure while handling progress stops the transfer. Its message ends the wait loop
            ' in bkWorker_DoWork and becomes ErrorMessage.
            Me._DownloaderResult = ex.Message
        End Try
    End Sub
    ''' <summary>Ends the wait when the transfer ends, also when the server sends no length.</summary>
    Private Sub Downloader_Completed(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs)
        If e.Error IsNot Nothing Then
            Me._DownloaderResult = e.Error.Message
        ElseIf Me._DownloaderResult Is Nothing Then
            Me._DownloaderResult = "OK"
        End If
    End Sub
    ''' <summary>Raised when the number of bytes received changes.</summary>
    Public Event OnBytesReceivedChanged(ByVal ovBytesReceived As Double)
    ''' <summary>Raised when the total number of bytes to receive changes.</summary>
    Public Event OnTotalBytesChanged(ByVal ovTotalBytes As Double)
    Private _BytesReceived As Double = 0
    Private _TotalBytes As Double = 0
    '
    Public Delegate Sub lbProgress_Text_Delegate(ByVal iText As String)
    Public Delegate Sub pbProgress_Maximum_Delegate(ByVal iMaximum As Integer)
    Public Delegate Sub pbProgress_Style_Delegate(ByVal iProgressBarStyle As ProgressBarStyle)
    Public Delegate Sub pbProgress_Value_Delegate(ByVal iValue As Integer)

End Class
