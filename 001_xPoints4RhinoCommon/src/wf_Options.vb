' Runs a modal options dialog that edits a description and a list of file extensions held in an
' obj_Options, and offers restore-defaults, update checking, an about box and a hidden
' administrator login. New builds _d from the caller's options and translates every caption. Load
' fills the controls through Menu_ShowData. From then on, Menu_CheckData copies the controls back
' into _d on every edit and validates them. The shared _IsUpdating flag stops that copy-back while
' the controls are being filled. The update check runs on a BackgroundWorker, and its result is
' handled back on the UI thread in RunWorkerCompleted.
Imports System.IO
Imports torleRex

Public NotInheritable Class wf_Options
    ''' <summary>
    ''' Holds the options being edited; Menu_CheckData overwrites its Description and Extensions
    ''' from the controls, and Restore Defaults replaces it entirely, so Data reflects the controls
    ''' as of the last validation.
    ''' </summary>
    Private _d As obj_Options
    Private _PlugIn As obj_PlugIn
    ''' <summary>
    ''' While True, Menu_CheckData returns at once without reading the controls, so change events
    ''' raised while controls are being filled cannot push half-loaded values into _d.
    ''' </summary>
    Private _IsUpdating As Boolean


#Region " Properties "
    Public ReadOnly Property Data() As obj_Options
        Get
            Return _d
        End Get
    End Property
#End Region


#Region " Initialize "
    Public Sub New(ByVal ivPlugIn As obj_PlugIn, ByVal ivData As obj_Options)

        ' Raised before anything else so any handler that reaches Menu_CheckData during
        ' construction returns early.
        _IsUpdating = True
        Try
            _IsUpdating = True

            InitializeComponent()
            ' Any other initialisation code can go here.
            Me.SuspendLayout()

            '  Load Data
            _PlugIn = ivPlugIn
            _d = New obj_Options(ivData)

            ' Positions the form from the location stored when the dialog was last closed with OK
            ' (see Me_FormClosing), passed through lib_Forms.FormToScreen together with the form
            ' size.
            Me.Location = lib_Forms.FormToScreen(My.Settings.wf_Options_DefaultLocation, Me.Size)

            'Translate
            Me.Text = _PlugIn.d.Get("Options")

            ' Every caption is looked up through _PlugIn.d.Get with the English text as key, so
            ' keys here must match the plugin's translation entries.
            btOK.Text = _PlugIn.d.Get("OK")
            btCancel.Text = _PlugIn.d.Get("Cancel")

            tpOptions.Text = _PlugIn.d.Get("Options")
            gbFileExtensions.Text = _PlugIn.d.Get("File Extensions")
            lbDescription.Text = _PlugIn.d.Get("Description")
            lbExtensions.Text = _PlugIn.d.Get("Extensions")
            chExtensions_Extension.Text = _PlugIn.d.Get("*.")

            tsExtensions_Add.Text = _PlugIn.d.Get("Add")
            tsExtensions_Edit.Text = _PlugIn.d.Get("Edit")
            tsExtensions_Delete.Text = _PlugIn.d.Get("Delete")


            gbPlugin.Text = _PlugIn.d.Get("Plugin")
            btRestoreDefaults.Text = _PlugIn.d.Get("Restore Defaults")
            btCheckUpdates.Text = _PlugIn.d.Get("Check Updates")
            btAbout.Text = _PlugIn.d.Get("About")


        Catch ex As Exception
            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        ' Placed after the Try so layout resumes and the flag clears even when loading or
        ' translating throws.
        Me.ResumeLayout()
        _IsUpdating = False
    End Sub
#End Region


#Region " Form Events "
    ''' <summary>
    ''' Load is where the list is first filled; Menu_ShowData ends with a validation pass that sets
    ''' the OK button and red markers.
    ''' </summary>
    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Show data
        Menu_ShowData()
    End Sub

    Private Sub Me_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Me.wCheckUpdates IsNot Nothing Then Me.wCheckUpdates.Dispose()

        ' The position is remembered only on OK; Cancel or closing the window keeps the previously
        ' saved location.
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            My.Settings.wf_Options_DefaultLocation = Me.Location
            My.Settings.Save()
        End If
    End Sub

    Private Sub Me_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Shift+Ctrl+Z is the keyboard route to the administrator login; pbAdminLogin gives a
        ' mouse route.
        If e.Shift And e.Control And e.KeyCode = Keys.Z Then
            AdminLogin()
        End If
    End Sub

    Private Sub Me_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        RequestHelp()
    End Sub

    Private Sub Me_HelpButtonClicked(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.HelpButtonClicked
        ' Cancelling the event suppresses the standard help mode so the button behaves like F1 and
        ' opens the help page instead.
        e.Cancel = True
        RequestHelp()
    End Sub

    Private Sub RequestHelp()
        Try
            ' The help address is the result of RemoteVersionHelp() with "system/options.php"
            ' appended, opened by the shell's default handler; a failure is shown as a warning.
            System.Diagnostics.Process.Start(_PlugIn.AppInfo.RemoteVersionHelp() & "system/options.php")
        Catch ex As Exception
            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
#End Region


#Region " Buttons "
    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
        ' The dialog closes only when validation passes; otherwise it stays open with the failing
        ' fields shown in red.
        If Menu_CheckData() Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub
#End Region


#Region " Menu Console "
    Private Sub Menu_ShowData()
        'Load Menu Items
        Try
            _IsUpdating = True

            tbDescription.Text = _d.Description

            ' The list is rebuilt from _d.Extensions; a Nothing or empty collection leaves it
            ' empty, which the following validation counts as an error.
            lvExtensions.Items.Clear()
            If _d.Extensions IsNot Nothing AndAlso _d.Extensions.Count > 0 Then
                For I As Integer = 0 To _d.Extensions.Count - 1
                    Dim ListItem As New ListViewItem(_d.Extensions.Item(I))
                    lvExtensions.Items.Add(ListItem)
                Next
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        ' Cleared outside the Try so validation still runs after a failed fill; Menu_CheckData
        ' then writes the controls back into _d.
        _IsUpdating = False
        Menu_CheckData()
    End Sub

    ''' <summary>
    ''' Validates and synchronizes in one pass, counting problems in Msg and enabling OK only at
    ''' zero. Example: a blank description plus two extensions of which one fails IsValidFileName
    ''' gives Msg = 2, so OK is disabled and False is returned. When _IsUpdating is set, the Return
    ''' inside the Try leaves btOK.Enabled unchanged.
    ''' </summary>
    Private Function Menu_CheckData() As Boolean
        Dim Msg As Integer = 0
        Try
            If _IsUpdating Then Return False

            _d.Description = tbDescription.Text
            lbDescription.ForeColor = SystemColors.ControlText
            ' Whitespace-only text counts as missing and turns the label red.
            If String.IsNullOrWhiteSpace(_d.Description) Then
                lbDescription.ForeColor = Color.Red
                Msg += 1
            End If

            ' The list view is the source of truth, so _d.Extensions is rebuilt from it; invalid
            ' entries are still stored, only marked red and counted.
            _d.Extensions.Clear()

            For I As Integer = 0 To lvExtensions.Items.Count - 1
                _d.Extensions.Add(lvExtensions.Items(I).Text)
                If Not lib_IO.IsValidFileName(lvExtensions.Items(I).Text) Then
                    lvExtensions.Items(I).ForeColor = Color.Red
                    Msg += 1
                Else
                    lvExtensions.Items(I).ForeColor = SystemColors.ControlText
                End If
            Next
            ' An empty list is an error even though nothing is coloured, so OK stays disabled with
            ' no visible marker.
            If _d.Extensions.Count = 0 Then
                Msg += 1
            End If

            ' Edit and Delete follow the selection, which is why selection changes also run this
            ' function.
            tsExtensions_Edit.Enabled = lvExtensions.SelectedItems.Count > 0
            tsExtensions_Delete.Enabled = lvExtensions.SelectedItems.Count > 0

        Catch ex As Exception
            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Msg += 1
        End Try

        btOK.Enabled = (Msg = 0)
        Return (Msg = 0)
    End Function

    Private Sub tbDescription_TextChanged(sender As System.Object, e As System.EventArgs) Handles tbDescription.TextChanged
        Menu_CheckData()
    End Sub

    Private Sub lvExtensions_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles lvExtensions.KeyDown
        ' Insert, F2 and Delete are routed through the toolbar buttons so keyboard and toolbar
        ' share one code path.
        If e.KeyCode = Keys.Insert Then tsExtensions_Add.PerformClick() : Exit Sub
        If e.KeyCode = Keys.F2 Then tsExtensions_Edit.PerformClick() : Exit Sub
        If e.KeyCode = Keys.Delete Then tsExtensions_Delete.PerformClick() : Exit Sub
    End Sub

    Private Sub lvExtensions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvExtensions.DoubleClick
        tsExtensions_Edit.PerformClick()
    End Sub

    ''' <summary>
    ''' Bound to lvExtensions; re-running validation here keeps Edit and Delete in step with the
    ''' selection.
    ''' </summary>
    Private Sub lvScaleUnits_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvExtensions.SelectedIndexChanged
        Menu_CheckData()
    End Sub


#Region " Grading "
    Private Sub tsExtensions_Add_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsExtensions_Add.Click
        ' Clearing the selection makes ExtensionItem_Edit take its append branch rather than
        ' overwrite the selected item.
        lvExtensions.SelectedItems.Clear()
        GradingItem_Add()
    End Sub

    Private Sub tsExtensions_Edit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsExtensions_Edit.Click
        If lvExtensions.SelectedItems.Count > 0 Then
            ExtensionItem_Edit(lvExtensions.SelectedItems.Item(0).Text)
        End If
    End Sub

    Private Sub tsExtensions_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsExtensions_Delete.Click
        If lvExtensions.SelectedItems.Count > 0 Then
            lib_Forms.ListView_ItemDelete(lvExtensions)
            Menu_CheckData()
        End If
    End Sub


    ''' <summary>
    ''' Shared by add and edit. After OK, the presence of a selection decides the action: the first
    ''' selected item's text is replaced, otherwise a new item is appended and selected. The edit
    ''' dialog also receives the current _d.Extensions. The dialog is disposed after the Try whether
    ''' or not it failed, and focus returns to the list.
    ''' </summary>
    Private Sub ExtensionItem_Edit(ByVal ivExtension As String)
        Dim fEdit As wf_Options_EditExtension = Nothing

        Try
            fEdit = New wf_Options_EditExtension(_PlugIn, ivExtension, _d.Extensions)
            fEdit.ShowDialog()
            If fEdit.DialogResult = Windows.Forms.DialogResult.OK Then
                If lvExtensions.SelectedItems.Count > 0 Then
                    lvExtensions.SelectedItems.Item(0).Text = fEdit.Data
                    lvExtensions.SelectedItems.Item(0).EnsureVisible()
                    lvExtensions.SelectedItems.Item(0).Selected = True
                Else
                    Dim ListItem As ListViewItem = New ListViewItem(fEdit.Data)
                    lvExtensions.Items.Add(ListItem)
                    ListItem.EnsureVisible()
                    ListItem.Selected = True
                End If
                Menu_CheckData()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        If Not fEdit Is Nothing Then
            fEdit.Dispose()
        End If
        lvExtensions.Focus()
    End Sub

    Private Sub GradingItem_Add()
        ' An empty string is the value handed to the edit dialog for a new entry.
        ExtensionItem_Edit("")
    End Sub
#End Region
#End Region


#Region " Plugin "
    Private Sub btRestoreDefaults_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btRestoreDefaults.Click
        ' Resetting and saving the settings also discards the stored dialog location.
        My.Settings.Reset()
        My.Settings.Save()

        ' DirectoryInfo keeps the state it read before obj_PlugIn created the folder.
        _PlugIn.AppInfo.AppData.Refresh()
        If _PlugIn.AppInfo.AppData.Exists Then
            ' The AppData folder is deleted recursively and then rebuilt empty by
            ' CreateAppDataFolders.
            _PlugIn.AppInfo.AppData.Delete(True)
        End If

        _PlugIn.CreateAppDataFolders()

        'ENG: Fill with default data
        _d = obj_Options.DefaultProperties()

        ' _d now refers to the default options, so refilling the controls and the closing
        ' validation show and check the defaults, and Data returns them.
        Menu_ShowData()
    End Sub

    Private Sub btCheckUpdates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCheckUpdates.Click
        ' The same button either requests cancellation of a running check or starts a new one,
        ' disabling itself until RunWorkerCompleted re-enables it.
        If wCheckUpdates.IsBusy Then
            wCheckUpdates.CancelAsync()
        Else
            btCheckUpdates.Enabled = False
            wCheckUpdates.RunWorkerAsync()
        End If
    End Sub

    Private Sub btAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btAbout.Click
        go_About.ShowLicenseInfo(_PlugIn)
    End Sub

    ''' <summary>
    ''' Runs off the UI thread and touches no controls. It returns either the finished obj_Updates
    ''' or, on failure, the exception message as a String, and RunWorkerCompleted tells the two
    ''' apart by type.
    ''' </summary>
    Private Sub wCheckUpdates_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles wCheckUpdates.DoWork
        Try
            Dim Cfg As New obj_Updates(_PlugIn.AppInfo, _PlugIn.d)
            Cfg.CheckUpdates()
            'ENG: Save input data into the argument
            e.Result = Cfg
        Catch ex As Exception
            e.Result = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' The flags are tested in a fixed order: no connection, download or server failure, SR, then
    ''' new version, otherwise "no updates". The first match wins, so a result flagging both
    ''' SRAvailable and VersionAvailable only offers the SR download.
    ''' </summary>
    Private Sub wCheckUpdates_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles wCheckUpdates.RunWorkerCompleted
        Try
            If TypeOf e.Result Is String Then
                'ENG: There was an error while working
                MessageBox.Show(_PlugIn.d.Get(e.Result), My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ElseIf TypeOf e.Result Is obj_Updates Then
                Dim Cfg As obj_Updates = e.Result
                If Cfg.QueryResult.HasFlag(obj_Updates.eQueryResult.NoConnection) Then
                    MessageBox.Show(_PlugIn.d.Get("No internet connection."), My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                ElseIf Cfg.QueryResult.HasFlag(obj_Updates.eQueryResult.DownloadFailed) Or Cfg.QueryResult.HasFlag(obj_Updates.eQueryResult.ServerFailure) Or Cfg.QueryResult.HasFlag(obj_Updates.eQueryResult.DownloadFailed) Then
                    MessageBox.Show(_PlugIn.d.Get(String.Format(_PlugIn.d.Get("Failed to download {0}."), "update info")), My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                ElseIf Cfg.QueryResult.HasFlag(obj_Updates.eQueryResult.SRAvailable) Then
                    If MessageBox.Show(_PlugIn.d.Get("There is a new SR available.") & Environment.NewLine & _PlugIn.d.Get("Do you want to download it?"), My.Application.Info.CompanyName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        Dim fbd As New FolderBrowserDialog
                        If fbd.ShowDialog = Windows.Forms.DialogResult.OK Then
                            ' erase previous file (if any)
                            Dim RemoteFile As Uri = New Uri(Cfg.LastSRRemoteFile)
                            Dim LocalFolder As DirectoryInfo = New DirectoryInfo(fbd.SelectedPath)
                            ' The local name is the last URI segment appended to the chosen
                            ' folder; for a remote path ending in /a/b.zip, any existing b.zip
                            ' there is deleted first.
                            Dim LocalFileTmp As FileInfo = New FileInfo(LocalFolder.FullName & "\" & RemoteFile.Segments(RemoteFile.Segments.Length - 1))
                            If LocalFileTmp.Exists Then LocalFileTmp.Delete()
                            ' The download gets the target folder and a Telemetry folder under
                            ' AppData; any result other than Success is reported using the local
                            ' file name.
                            Dim Result As lib_Web.eDownloadResult = lib_Web.DownloadFile(Cfg.LastSRRemoteFile, LocalFolder, New DirectoryInfo(_PlugIn.AppInfo.AppData.FullName & "\Telemetry"), _PlugIn.d)
                            If Result <> lib_Web.eDownloadResult.Success Then
                                MessageBox.Show(_PlugIn.d.Get(String.Format(_PlugIn.d.Get("Failed to download {0}."), LocalFileTmp.Name)), My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                        End If
                    End If
                ElseIf Cfg.QueryResult.HasFlag(obj_Updates.eQueryResult.VersionAvailable) Then
                    If MessageBox.Show(_PlugIn.d.Get("There is a new version available.") & Environment.NewLine & _PlugIn.d.Get("Do you want to visit the product page?"), My.Application.Info.CompanyName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        System.Diagnostics.Process.Start(Cfg.LastVersionPage)
                    End If
                Else
                    MessageBox.Show(_PlugIn.d.Get("There are no updates available."), My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(_PlugIn.d.Get(ex.Message), My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

        ' Runs after every outcome, including errors, and reloads the controls from _d, which
        ' Menu_CheckData has kept in sync with them.
        btCheckUpdates.Enabled = True
        Menu_ShowData()
    End Sub
#End Region


#Region " Admin "
    ''' <summary>
    ''' Shows the login dialog and, only on OK, passes the entered user and password to the
    ''' licence's AdministratorTools; the dialog is then disposed.
    ''' </summary>
    Private Sub AdminLogin()
        Try
            Dim fALogin As New wf_AdministratorLogin
            fALogin.ShowDialog()
            If fALogin.DialogResult = Windows.Forms.DialogResult.OK Then
                _PlugIn.License.AdministratorTools(fALogin.User, fALogin.Password)
            End If
            fALogin.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub pAdminTools_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbAdminLogin.Click
        AdminLogin()
    End Sub
#End Region

End Class
