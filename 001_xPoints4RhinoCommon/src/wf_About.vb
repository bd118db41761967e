' Shows an about box for the plug-in with the version and app type, license details and a list of
' news links read from a cached news.html under the app data folder. The constructor translates
' captions through _Plugin.d and creates two worker threads. Me_Shown fills the version and news
' data on the UI thread and only then starts both threads. GetLicense validates the license off
' the UI thread and raises GetLicense_Complete, whose handler switches back to the UI thread to
' fill the license labels and buttons. NewsUpdate refreshes the cached news.html on its own
' thread, and this form instance does not reload it afterwards.
Imports System.ComponentModel
Imports System.Threading
Imports torleRex
Imports lanbeRex
Imports System.IO

Public NotInheritable Class wf_About

    ''' <summary>
    ''' Raised by GetLicense on the license worker thread, so its handler cannot touch controls
    ''' directly and has to marshal to the UI thread first.
    ''' </summary>
    Private Delegate Sub GetLicense_CompleteEventHandler()
    Private Event GetLicense_Complete As GetLicense_CompleteEventHandler
    ''' <summary>
    ''' Text for the context menu Copy item, taken from the license object in Menu_ShowData; it
    ''' stays unset if that step throws first.
    ''' </summary>
    Private _Clipboard As String
    ''' <summary>
    ''' Both threads are created in the constructor and started in Me_Shown; Shown is raised only on
    ''' the first display, so each Thread is started only once.
    ''' </summary>
    Private _ThreadGetLicense As Thread
    Private _ThreadNewsUpdate As Thread
    Private _Plugin As obj_PlugIn

    Public Sub New(ivPlugin As obj_PlugIn)

        Try
            ' Dieser Aufruf ist für den Designer erforderlich.
            InitializeComponent()

            ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
            Me.SuspendLayout()

            _Plugin = ivPlugin
            '... Menu translation
            Me.Text = _Plugin.d.Get("About")
            Me.lbAppVersion.Text = _Plugin.d.Get("Version")
            Me.lbAppType.Visible = False
            ' Placeholder texts stay until GetLicense_Event replaces them with the result of the
            ' license validation.
            Me.lbLicenseCompany.Text = ""
            Me.lbLicenseSerialNumber.Text = ""
            Me.lbLicenseType.Text = _Plugin.d.Get("Searching for a license.")
            Me.lbLicenseInfo.Text = _Plugin.d.Get("Please wait...")
            Me.btEvaluation.Text = _Plugin.d.Get("Evaluation")
            Me.btBuyLicense.Text = _Plugin.d.Get("Buy License")
            Me.cmsContext_Copy.Text = _Plugin.d.Get("Copy")
            Me.lbNews.Text = _Plugin.d.Get("News")

            ' Only direct Label and PictureBox children of Panel1 get the handler, so clicking
            ' them acts like clicking the form, while buttons and other controls keep their own
            ' behaviour.
            For Each objControl In Me.scMain.Panel1.Controls
                If TypeOf objControl Is Label Then
                    AddHandler CType(objControl, Label).MouseDown, AddressOf Me_MouseDown
                ElseIf TypeOf objControl Is PictureBox Then
                    AddHandler CType(objControl, PictureBox).MouseDown, AddressOf Me_MouseDown
                End If
            Next objControl
            AddHandler Me.MouseDown, AddressOf Me_MouseDown
            AddHandler Me.scMain.Panel1.MouseDown, AddressOf Me_MouseDown

            ' Priorities favour the license check over the news download, which only refreshes a
            ' cache file.
            _ThreadGetLicense = New Thread(AddressOf Me.GetLicense) With {
                .Priority = ThreadPriority.Highest
            }
            _ThreadNewsUpdate = New Thread(AddressOf Me.NewsUpdate) With {
                .Priority = ThreadPriority.Lowest
            }
        Catch xErr As Exception
            MessageBox.Show(xErr.Message & Environment.NewLine & xErr.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Me.ResumeLayout()
    End Sub
    Private Sub Me_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            ' News links are built from the file already on disk before the news thread starts, so
            ' a download made by that thread is not listed in this form.
            Me.Menu_ShowData()
            _ThreadGetLicense.Start()
            _ThreadNewsUpdate.Start()
            Me.Focus()
        Catch xErr As Exception
            MessageBox.Show(xErr.Message & Environment.NewLine & xErr.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    Private Sub Me_MouseDown(sender As Object, e As MouseEventArgs)
        Try
            ' A right click opens the Copy menu; any other button closes the form, which makes the
            ' about box close on a plain click.
            If e.Button = MouseButtons.Right Then
                ' e.Location is relative to the clicked control, which is why the sender is passed
                ' as the menu's owner.
                Me.cmsContext.Show(CType(sender, Control), e.Location)
            Else
                Me.Close()
            End If
        Catch xErr As Exception
            MessageBox.Show(xErr.Message & Environment.NewLine & xErr.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    Private Sub Me_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
        Try
            Me.RequestHelp()
        Catch xErr As Exception
            MessageBox.Show(xErr.Message & Environment.NewLine & xErr.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    Private Sub Me_HelpButtonClicked(sender As Object, e As CancelEventArgs) Handles Me.HelpButtonClicked
        Try
            ' Cancelling stops the default help-cursor mode, so the title bar help button opens
            ' the web help page directly.
            e.Cancel = True
            Me.RequestHelp()
        Catch xErr As Exception
            MessageBox.Show(xErr.Message & Environment.NewLine & xErr.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    Private Sub RequestHelp()
        Try
            ' Process.Start opens the combined address with the system's default handler.
            Process.Start(_Plugin.AppInfo.RemoteVersionHelp() & "system/about.php")
        Catch xErr As Exception
            MessageBox.Show(xErr.Message & Environment.NewLine & xErr.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    Private Sub Menu_ShowData()
        Dim strContent As String
        Dim strError As String

        Try
            _Clipboard = _Plugin.License.AppAndLicenseData()
            Me.lbAppVersion.Text = _Plugin.d.Get("Version") & " " & _Plugin.AppInfo.AssemblyInfo.Version.ToString()
            If _Plugin.AppInfo.Type = obj_AppInfo.eAppType.Unset Then
                Me.lbAppType.Visible = False
            Else
                Me.lbAppType.Text = _Plugin.d.Get(_Plugin.AppInfo.Type.ToString())
            End If

            ' A missing or unreadable news file just leaves Panel2 without links; ReadTextFile
            ' reports failure through strError.
            Dim objFileInfo As New FileInfo(_Plugin.AppInfo.AppData.FullName & "\Web\news.html")
            If objFileInfo.Exists Then
                strError = Nothing
                strContent = lib_IO.ReadTextFile(objFileInfo.FullName, strError)
                If Not strContent Is Nothing Then
                    If strError Is Nothing Then
                        Dim objlbNews As List(Of LinkLabel) = ExtractNewsFromHTML(strContent)
                        If Not objlbNews Is Nothing Then
                            ' Labels are stacked 20 pixels apart from y = 30 and added only while
                            ' y < 350, so at most 16 are shown (y = 30, 50, ..., 330); the rest
                            ' are built but dropped.
                            Dim y = 30
                            For i As Integer = 0 To objlbNews.Count - 1
                                If y < 350 Then
                                    objlbNews(i).Location = New Point(20, y)
                                    y = y + 20
                                    AddHandler objlbNews(i).LinkClicked, AddressOf LinkLabel_LinkClicked
                                    Me.scMain.Panel2.Controls.Add(objlbNews(i))
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        Catch xErr As Exception
            MessageBox.Show(xErr.Message & Environment.NewLine & xErr.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    ''' <summary>
    ''' Scans the HTML as plain text in three passes: table blocks, then href-to-&lt;/a&gt;
    ''' fragments inside them, then each fragment split into target and caption. It returns Nothing
    ''' when nothing is found or any step throws.
    ''' </summary>
    Private Function ExtractNewsFromHTML(ByVal ivHTMLContent As String) As List(Of LinkLabel)
        Dim strTmp As String

        Try
            strTmp = Nothing
            Dim bolGetTable As Boolean = False
            Dim lstTables As New List(Of String)
            ' Get the tables
            For i As Integer = 0 To ivHTMLContent.Length - "<table".Length - 1
                If ivHTMLContent.Substring(i, "<table".Length) = "<table" Then
                    bolGetTable = True
                    strTmp = Nothing
                ElseIf ivHTMLContent.Substring(i, "</table".Length) = "</table" Then
                    If Not strTmp Is Nothing Then
                        If strTmp.Length > 0 Then
                            strTmp += "</table>"
                            lstTables.Add(strTmp)
                            strTmp = Nothing
                            bolGetTable = False
                        End If
                    End If
                End If
                If bolGetTable = True Then
                    strTmp += ivHTMLContent.Substring(i, 1)
                End If
            Next
            If lstTables.Count = 0 Then GoTo gExit

            ' Get the hyperlinks
            strTmp = Nothing
            Dim bolGetHyperlink As Boolean = False
            Dim lstHyperlinks As New List(Of String)
            ' Capture starts right after "href=" and ends before "</a>", so a fragment such as
            ' href=/n/1.html target=x>Title</a> yields "/n/1.html target=x>Title".
            For i As Integer = 0 To lstTables.Count - 1
                For j As Integer = 0 To lstTables(i).Length - "</a>".Length - 1
                    If lstTables(i).Substring(j, "href=".Length) = "href=" Then
                        bolGetHyperlink = True
                        strTmp = Nothing
                        ' Adding 5 to the loop variable skips the rest of "href=", so the first
                        ' captured character is the one after the equals sign.
                        j = j + 5
                    ElseIf lstTables(i).Substring(j, "</a>".Length) = "</a>" Then
                        If Not strTmp Is Nothing Then
                            If strTmp.Length > 0 Then
                                lstHyperlinks.Add(strTmp)
                                strTmp = Nothing
                                bolGetHyperlink = False
                            End If
                        End If
                    End If
                    If bolGetHyperlink = True Then
                        strTmp += lstTables(i).Substring(j, 1)
                    End If
                Next
            Next

            ' Split the href and the link text
            Dim objLinkLabels As New List(Of LinkLabel)
            ' The target is the leading run of characters that are neither whitespace nor invalid
            ' path characters; for "/n/1.html target=x>Title" it stops at the space, giving
            ' "/n/1.html".
            For i As Integer = 0 To lstHyperlinks.Count - 1
                Dim strHREF As String = Nothing
                For j As Integer = 0 To lstHyperlinks(i).Length - 1
                    If Not ((strHREF & lstHyperlinks(i).Substring(j, 1)).IndexOfAny(Path.GetInvalidPathChars()) >= 0 OrElse Char.IsWhiteSpace(lstHyperlinks(i).Substring(j, 1).ToCharArray()(0))) Then
                        strHREF += lstHyperlinks(i).Substring(j, 1)
                    Else
                        Exit For
                    End If
                Next

                Dim strLinkText As String = Nothing
                ' The caption is everything after the last ">" read backwards, so the same
                ' fragment gives "Title".
                For j As Integer = lstHyperlinks(i).Length - 1 To 0 Step -1
                    If lstHyperlinks(i).Substring(j, 1) = ">" Then
                        Exit For
                    Else
                        strLinkText = lstHyperlinks(i).Substring(j, 1) & strLinkText
                    End If
                Next

                If Not strHREF Is Nothing AndAlso strHREF.Length > 0 AndAlso
                    Not strLinkText Is Nothing AndAlso strLinkText.Length > 0 Then

                    ' A leading slash marks a server-relative link; "/n/1.html" becomes
                    ' RemoteServer followed by "n/1.html".
                    If strHREF.StartsWith("/") Then strHREF = _Plugin.AppInfo.RemoteServer & strHREF.Substring(1)

                    ' Names and tab indexes count up from 10 (LinkLabel10, LinkLabel11, ...), and
                    ' Tag holds the target that LinkLabel_LinkClicked opens.
                    Dim objLinkLabel As New LinkLabel With {
                        .Name = "LinkLabel" & (10 + (objLinkLabels.Count)).ToString(),
                        .Size = New System.Drawing.Size(200, 20),
                        .TabIndex = (10 + objLinkLabels.Count),
                        .TabStop = True,
                        .Text = strLinkText,
                        .TextAlign = System.Drawing.ContentAlignment.MiddleLeft,
                        .LinkColor = Color.FromArgb(170, 40, 40),
                        .Tag = strHREF
                    }
                    objLinkLabels.Add(objLinkLabel)
                End If
            Next

            If objLinkLabels.Count = 0 Then GoTo gExit

            Return objLinkLabels
        Catch
        End Try
gExit:
        Return Nothing
    End Function
    Private Sub LinkLabel_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
        Try
            Dim objUri As Uri = Nothing
            ' Only absolute http or https addresses are opened; other targets and any errors are
            ' silently ignored. sender.tag is late-bound on the clicked LinkLabel.
            If Uri.TryCreate(CStr(sender.tag), UriKind.Absolute, objUri) AndAlso
                (objUri.Scheme = Uri.UriSchemeHttp OrElse objUri.Scheme = Uri.UriSchemeHttps) Then
                Process.Start(objUri.AbsoluteUri)
            End If
        Catch
        End Try
    End Sub
    Private Sub cmsContext_Copy_Click(sender As Object, e As EventArgs) Handles cmsContext_Copy.Click
        Clipboard.SetText(_Clipboard)
    End Sub
    Private Sub btEvaluation_Click(sender As Object, e As EventArgs) Handles btEvaluation.Click
        Try
            ' Both license dialogs are shown modally and disposed afterwards; errors are swallowed
            ' so the about box stays open.
            Dim mfReqEval As New torleRex.wf_LicenseRequest_Evaluation(_Plugin.License, obj_PlugIn.UsageList())
            mfReqEval.ShowDialog()
            mfReqEval.Dispose()
        Catch
        End Try
    End Sub
    Private Sub btBuyLicense_Click(sender As Object, e As EventArgs) Handles btBuyLicense.Click
        Try
            Dim mfReqEval As New torleRex.wf_LicenseRequest_Commercial(_Plugin.License)
            mfReqEval.ShowDialog()
            mfReqEval.Dispose()
        Catch
        End Try
    End Sub
    Private Sub GetLicense()

        Try
            ' Validation errors are swallowed and the event is raised anyway, so the labels always
            ' leave the "Please wait" state and show whatever the license object holds.
            _Plugin.License.ValidateLicense(obj_LicenseLocation.All)
        Catch xErr As Exception
        End Try
        RaiseEvent GetLicense_Complete()
    End Sub
    Private Sub GetLicense_Event() Handles Me.GetLicense_Complete
        ' On the worker thread this queues the same method on the UI thread with BeginInvoke and
        ' returns without waiting; the second call takes the Else branch.
        If Me.lbLicenseCompany.InvokeRequired Then
            Me.lbLicenseCompany.BeginInvoke(New MethodInvoker(AddressOf Me.GetLicense_Event))
        Else
            Me.lbLicenseCompany.Text = _Plugin.License.Properties.Company
            Me.lbLicenseType.Text = _Plugin.d.Get(_Plugin.License.Properties.Type.ToString())
            Me.lbLicenseSerialNumber.Text = _Plugin.License.SerialNumber()
            Me.lbLicenseInfo.Text = _Plugin.License.LicenseInfo
            ' Commercial and Not_For_Resale licenses hide both buttons, since btEvaluation is hidden by
            ' the designer. All other types show Buy, and show Evaluation only if AcceptEvaluation
            ' allows it.
            If _Plugin.License.Properties.Type = obj_LicenseProperties.eLicenseType.Commercial Or _Plugin.License.Properties.Type = obj_LicenseProperties.eLicenseType.Not_For_Resale Then
                Me.btBuyLicense.Visible = False
            Else
                If _Plugin.License.AcceptEvaluation Then
                    Me.btEvaluation.Visible = True
                Else
                    Me.btEvaluation.Visible = False
                End If
                Me.btBuyLicense.Visible = True
            End If
        End If
    End Sub
    Private Sub NewsUpdate()

        Try
            Dim objDirInfo_Web As New DirectoryInfo(_Plugin.AppInfo.AppData.FullName & "\Web\")
            ' If the folder still does not exist after Create, the update is abandoned without a
            ' download.
            If Not objDirInfo_Web.Exists Then objDirInfo_Web.Create()
            If objDirInfo_Web.Exists = False Then Exit Try
            Dim objFileInfo_NewsHTML As New FileInfo(objDirInfo_Web.FullName & "\news.html")

            Dim dtmLastUpdate As Date = Nothing
            ' If the stored setting does not parse, dtmLastUpdate keeps the minimum Date value, so
            ' the day difference is far above 15 and a download is made.
            Date.TryParse(My.Settings.wf_About_LastNewsUpdate, dtmLastUpdate)
            ' A download happens when more than 15 whole days have passed since the last
            ' successful one, or when news.html is missing.
            If DateAndTime.DateDiff(DateInterval.Day, dtmLastUpdate, DateAndTime.Now) > 15 OrElse objFileInfo_NewsHTML.Exists = False Then
                Dim strNewsURL As String = _Plugin.AppInfo.RemoteServer & "news.html"
                Dim objDirInfo_Web_download As New DirectoryInfo(_Plugin.AppInfo.AppData.FullName & "\Web")
                Dim objDirInfo_Telemetry_download As New DirectoryInfo(_Plugin.AppInfo.AppData.FullName & "\Telemetry")
                Dim eDownloadResult = lib_Web.DownloadFile(strNewsURL, objDirInfo_Web_download, objDirInfo_Telemetry_download, _Plugin.d)
                ' The timestamp is saved only on success, so a failed download is retried the next
                ' time the form is shown.
                If eDownloadResult = lib_Web.eDownloadResult.Success Then
                    My.Settings.wf_About_LastNewsUpdate = DateAndTime.Now.ToString()
                    My.Settings.Save()
                End If
            End If
        Catch xErr As Exception
        End Try
    End Sub
End Class
