' Provides a Windows Forms tool for loading, editing, saving and deleting application licenses in
' five kinds of location: user settings, a .lic file in the AppData folder or on a removable
' drive, and an XML file on an FTP server named after a drive's volume info or serial number.
' Every action works on the single obj_License held in _SessionLicense. Load handlers replace it
' and validate it at one location, Menu_ShowData copies it into the controls, and Menu_CheckData
' copies control values back into its Properties after each edit. The _IsUpdating flag keeps these
' two from feeding each other while the form is being filled. Drive menus are rebuilt at run time,
' with each item carrying its obj_DiskInfo in Tag, and a timer recomputes the expiry texts from
' the date pickers.
Imports System.IO
Imports torleRex.lib_IO
Imports torleRex.lib_DiskInfo
'''<summary>
'''Manage apps licenses (lic)
'''</summary>
Friend Class wf_LicenseTools

    ''' <summary>
    ''' Supplies the AppData folder, the assembly directory used to find the local drive, and the
    ''' remote base path from which every file path and URI here is built.
    ''' </summary>
    Private _AppInfo As obj_AppInfo
    Private _Dictionary As obj_Dictionary
    ''' <summary>
    ''' The license every handler reads or writes. Each load handler replaces it with a new instance
    ''' rather than updating the old one. Menu_ShowData, Menu_CheckData and the timer check it for
    ''' Nothing before using it.
    ''' </summary>
    Private _SessionLicense As obj_License
    Private _FTP As obj_FTP

    ''' <summary>
    ''' Re-entrancy guard. While it is True, Menu_CheckData returns at once, so the change events
    ''' raised while Menu_ShowData fills the controls don't write half-filled values into the
    ''' license. The save handlers force it to False so that their own Menu_CheckData call is not
    ''' skipped.
    ''' </summary>
    Private _IsUpdating As Boolean = False

    ''' <summary>
    ''' Builds the form and fills the fixed choice lists; the session license itself is only created
    ''' in Me_Load.
    ''' </summary>
    Friend Sub New(ivAppInfo As obj_AppInfo, ivDictionary As obj_Dictionary)

        Try

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            Me.SuspendLayout()

            ' A new obj_AppInfo is constructed from the argument, whereas the dictionary is kept
            ' by reference and shared with the caller.
            _AppInfo = New obj_AppInfo(ivAppInfo)
            _Dictionary = ivDictionary

            ' One FTP client serves every remote upload and delete for the life of the form, and
            ' it exists before any drive menu that could use it is built.
            _FTP = New obj_FTP("ftp.licensing.example", "ftpuser@licensing.example", "<FTP_PASSWORD>")

            ' The items are enum names, and Menu_ShowData and Menu_CheckData match the combo text
            ' against ToString of the same enum. Unset must stay first, because index 0 is the
            ' fallback when no name matches.
            cbLicenseLocation.Items.Clear()
            cbLicenseLocation.Items.Add(obj_LicenseLocation.eLicenseLocation.Unset.ToString)
            cbLicenseLocation.Items.Add(obj_LicenseLocation.eLicenseLocation.Settings.ToString)
            cbLicenseLocation.Items.Add(obj_LicenseLocation.eLicenseLocation.RemovableDrive.ToString)
            cbLicenseLocation.Items.Add(obj_LicenseLocation.eLicenseLocation.LocalDrive.ToString)
            cbLicenseLocation.Items.Add(obj_LicenseLocation.eLicenseLocation.Remote4RemovableDrive.ToString)
            cbLicenseLocation.Items.Add(obj_LicenseLocation.eLicenseLocation.Remote4LocalDrive.ToString)

            ' Menu_CheckData parses cbType.Text back with Enum.TryParse and compares it by name
            ' with Unset and Commercial, so each item must be an exact enum name.
            cbType.Items.Clear()
            cbType.Items.Add(obj_LicenseProperties.eLicenseType.Unset.ToString)
            cbType.Items.Add(obj_LicenseProperties.eLicenseType.Evaluation.ToString)
            cbType.Items.Add(obj_LicenseProperties.eLicenseType.Not_For_Resale.ToString)
            cbType.Items.Add(obj_LicenseProperties.eLicenseType.Commercial.ToString)

            ' The product name is the base of every .lic file name, so a product "Foo" gives
            ' Foo.lic. tbApp has no change handler; its text reaches the license only when some
            ' other edit or a save runs Menu_CheckData.
            tbApp.Text = ivAppInfo.AssemblyInfo.ProductName

            ' Menu_ShowData assigns MajorVersion to Value, so the version must fall within 0 to
            ' Integer.MaxValue, or that assignment throws and is reported by the catch there.
            numVersion.Minimum = 0
            numVersion.Maximum = Integer.MaxValue
            numVersion.DecimalPlaces = 0

            ' The pickers are widened to the full DateTimePicker range so that stored dates can be
            ' displayed, because assigning a Value outside MinDate..MaxDate throws. Menu_ShowData
            ' and the timer also use this MinDate as the threshold for showing session expiration.
            dtpExpirationDate.MinDate = DateTimePicker.MinimumDateTime
            dtpExpirationDate.MaxDate = DateTimePicker.MaximumDateTime
            dtpLastUsageDate.MinDate = DateTimePicker.MinimumDateTime
            dtpLastUsageDate.MaxDate = DateTimePicker.MaximumDateTime
            dtpSessionExpiration.MinDate = DateTimePicker.MinimumDateTime
            dtpSessionExpiration.MaxDate = DateTimePicker.MaximumDateTime

        Catch ex As Exception
            ' Any failure during construction is reported and the form is closed.
            MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.Close()
        End Try

        ' Placed after the Try block, so layout resumes on both the success path and the failure
        ' path.
        Me.ResumeLayout()
    End Sub
    ''' <summary>
    ''' The drive menus are built first so their Tag-carrying items exist. A blank, unvalidated
    ''' license is then shown so that every control has a defined state. Menu_ShowData rebuilds the
    ''' drive menus once more.
    ''' </summary>
    Private Sub Me_Load(sender As Object, e As EventArgs) Handles Me.Load

        msMainTools_RefreshDrives.PerformClick()

        _SessionLicense = New obj_License(_AppInfo, _Dictionary)

        Menu_ShowData()

    End Sub
    ''' <summary>
    ''' Reset returns every user setting to its default and Save writes that out, so settings
    ''' changed during the session are not kept after the form closes.
    ''' </summary>
    Private Sub Me_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        My.Settings.Reset()
        My.Settings.Save()

    End Sub
    ''' <summary>
    ''' Creates a fresh license and lets ValidateLicense consider all five real locations, passed as
    ''' one combined flag value. Menu_ShowData then shows whichever Location the license reports.
    ''' </summary>
    Private Sub msMainLicense_Load_Active_Click(sender As Object, e As EventArgs) Handles msMainLicense_Load_Active.Click

        Try

            _SessionLicense = New obj_License(_AppInfo, _Dictionary)
            _SessionLicense.ValidateLicense(obj_LicenseLocation.eLicenseLocation.Settings Or obj_LicenseLocation.eLicenseLocation.RemovableDrive Or obj_LicenseLocation.eLicenseLocation.LocalDrive Or obj_LicenseLocation.eLicenseLocation.Remote4RemovableDrive Or obj_LicenseLocation.eLicenseLocation.Remote4LocalDrive)

            Menu_ShowData()

        Catch ex As Exception
            MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    Private Sub msMainLicense_Load_Settings_Click(sender As Object, e As EventArgs) Handles msMainLicense_Load_Settings.Click

        License_Load_Settings()
    End Sub
    ''' <summary>
    ''' Shared by the menu and by the settings save and delete handlers, so that after each write
    ''' the form shows what validation reads back. A Settings location has neither a file nor a URI.
    ''' </summary>
    Private Sub License_Load_Settings()
        Try

            _SessionLicense = New obj_License(_AppInfo, _Dictionary)
            Dim lclLicenseLocation As obj_LicenseLocation = New obj_LicenseLocation(obj_LicenseLocation.eLicenseLocation.Settings, Nothing, Nothing)
            _SessionLicense.ValidateLicense(lclLicenseLocation)

            Menu_ShowData()

        Catch ex As Exception
            MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub
    ''' <summary>
    ''' Attached at run time by the drive refresh rather than by Handles; sender is the menu item
    ''' whose Tag holds the drive.
    ''' </summary>
    Private Sub msMainLicense_Load_RemovableDrive_ItemClick(sender As Object, e As EventArgs)

        License_Load_RemovableDrive(sender)
    End Sub
    ''' <summary>
    ''' sender.tag is late-bound, so any sender with a Tag property is accepted, but nothing happens
    ''' unless the tag is an obj_DiskInfo.
    ''' </summary>
    Private Sub License_Load_RemovableDrive(sender As Object)
        Try

            If TypeOf sender.tag Is obj_DiskInfo Then

                _SessionLicense = New obj_License(_AppInfo, _Dictionary)

                Dim lclDiskInfo As obj_DiskInfo = sender.tag
                ' DriveLetter is followed directly by the product name and ".lic", with no
                ' separator inserted between them. The save and delete handlers build the same
                ' path, so all three must change together.
                Dim lclFileInfo As New FileInfo(lclDiskInfo.DriveLetter & tbApp.Text & ".lic")
                Dim lclLicenseLocation As obj_LicenseLocation = New obj_LicenseLocation(obj_LicenseLocation.eLicenseLocation.RemovableDrive, lclFileInfo, Nothing)
                _SessionLicense.ValidateLicense(lclLicenseLocation)

                Menu_ShowData()
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub
    Private Sub msMainLicense_Load_LocalDrive_Click(sender As Object, e As EventArgs) Handles msMainLicense_Load_LocalDrive.Click

        License_Load_LocalDrive()
    End Sub
    Private Sub License_Load_LocalDrive()
        Try

            _SessionLicense = New obj_License(_AppInfo, _Dictionary)
            ' The file is AppData\<product>.lic; for product "Foo" that is ...\Foo.lic. The save
            ' and delete handlers use the same recipe.
            Dim lclFileInfo As New FileInfo(_AppInfo.AppData.FullName & "\" & tbApp.Text & ".lic")
            Dim lclLicenseLocation As obj_LicenseLocation = New obj_LicenseLocation(obj_LicenseLocation.eLicenseLocation.LocalDrive, lclFileInfo, Nothing)
            _SessionLicense.ValidateLicense(lclLicenseLocation)

            Menu_ShowData()

        Catch ex As Exception
            MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    Private Sub msMainLicense_Load_Remote4LocalDrive_ItemClick(sender As Object, e As EventArgs)

        License_Load_Remote4LocalDrive(sender)

    End Sub
    ''' <summary>
    ''' For Remote4LocalDrive the local copy lives in AppData, and the remote copy is named after
    ''' the drive's VolumeInfo.
    ''' </summary>
    Private Sub License_Load_Remote4LocalDrive(sender As Object)
        Try

            If TypeOf sender.tag Is obj_DiskInfo Then

                _SessionLicense = New obj_License(_AppInfo, _Dictionary)

                Dim lclDiskInfo As obj_DiskInfo = sender.tag
                Dim lclFileInfo As New FileInfo(_AppInfo.AppData.ToString & "\" & tbApp.Text & ".lic")
                ' The whole URI, base included, is lowercased; a VolumeInfo of "AB12" yields a
                ' remote file ab12.xml. The upload and delete handlers build the URI the same way,
                ' so they address the same file.
                Dim lclUri As New Uri((_AppInfo.RemoteVersionLicenses & lclDiskInfo.VolumeInfo & ".xml").ToLower)
                Dim lclLicenseLocation As obj_LicenseLocation = New obj_LicenseLocation(obj_LicenseLocation.eLicenseLocation.Remote4LocalDrive, lclFileInfo, lclUri)
                _SessionLicense.ValidateLicense(lclLicenseLocation)

                Menu_ShowData()
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub
    Private Sub msMainLicense_Load_Remote4RemovableDrive_ItemClick(sender As Object, e As EventArgs)

        License_Load_Remote4RemovableDrive(sender)

    End Sub
    ''' <summary>
    ''' For Remote4RemovableDrive the local file sits on the removable drive itself, and the remote
    ''' copy is named after the drive's SerialNumber rather than its VolumeInfo.
    ''' </summary>
    Private Sub License_Load_Remote4RemovableDrive(sender As Object)
        Try

            If TypeOf sender.tag Is obj_DiskInfo Then

                _SessionLicense = New obj_License(_AppInfo, _Dictionary)

                Dim lclDiskInfo As obj_DiskInfo = sender.tag
                Dim lclFileInfo As New FileInfo(lclDiskInfo.DriveLetter & tbApp.Text & ".lic")
                ' The URI is lowercased as in the VolumeInfo variant, so serial "XY9" maps to
                ' xy9.xml.
                Dim lclUri As New Uri((_AppInfo.RemoteVersionLicenses & lclDiskInfo.SerialNumber & ".xml").ToLower)
                Dim lclLicenseLocation As obj_LicenseLocation = New obj_LicenseLocation(obj_LicenseLocation.eLicenseLocation.Remote4RemovableDrive, lclFileInfo, lclUri)
                _SessionLicense.ValidateLicense(lclLicenseLocation)

                Menu_ShowData()
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub
    ''' <summary>
    ''' Forces _IsUpdating to False so that Menu_CheckData copies the latest control values into
    ''' Properties. It then saves and reloads from Settings, so the form shows the validated result.
    ''' </summary>
    Private Sub msMainLicense_Save_Settings_Click(sender As Object, e As EventArgs) Handles msMainLicense_Save_Settings.Click
        Try

            _IsUpdating = False
            Menu_CheckData()

            _SessionLicense.SaveLicenseToSettings(_SessionLicense)

            License_Load_Settings()

        Catch ex As Exception
            MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same check, save and reload sequence, writing to the .lic file on the chosen
    ''' drive. If the tag is not a drive, nothing is saved.
    ''' </summary>
    Private Sub msMainLicense_Save_RemovableDrive_ItemClick(sender As Object, e As EventArgs)
        Try

            If TypeOf sender.tag Is obj_DiskInfo Then

                _IsUpdating = False
                Menu_CheckData()

                Dim lclDiskInfo As obj_DiskInfo = sender.tag
                Dim lclFileInfo As New FileInfo(lclDiskInfo.DriveLetter & tbApp.Text & ".lic")
                _SessionLicense.SaveLicenseToFile(_SessionLicense, lclFileInfo.FullName)

                License_Load_RemovableDrive(sender)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    Private Sub msMainLicense_Save_LocalDrive_Click(sender As Object, e As EventArgs) Handles msMainLicense_Save_LocalDrive.Click

        License_Save_LocalDrive(sender)
    End Sub
    Private Sub License_Save_LocalDrive(sender As Object)
        Try

            ' Ensures the latest edits reach Properties before they are written to the AppData
            ' file.
            _IsUpdating = False
            Menu_CheckData()

            Dim lclFileInfo As New FileInfo(_AppInfo.AppData.FullName & "\" & tbApp.Text & ".lic")
            _SessionLicense.SaveLicenseToFile(_SessionLicense, lclFileInfo.FullName)

            License_Load_LocalDrive()

        Catch ex As Exception
            MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    ''' <summary>
    ''' Serializes Properties to a randomly named temp file, uploads it under the drive's VolumeInfo
    ''' name, reports the outcome and reloads from that remote location. It does not call
    ''' Menu_CheckData first; it relies on the change handlers having already copied each edit into
    ''' Properties.
    ''' </summary>
    Private Sub msMainLicense_Save_Remote4LocalDrive_ItemClick(sender As Object, e As EventArgs)

        Dim lclTmpFileInfo As FileInfo = Nothing

        Try

            If TypeOf sender.tag Is obj_DiskInfo Then

                Dim lclXml As String = _SessionLicense.Properties.ToXML

                lclTmpFileInfo = New FileInfo(IO.Path.GetTempPath & IO.Path.GetRandomFileName)
                WriteTextFile(lclXml, lclTmpFileInfo)

                Dim lclDiskInfo As obj_DiskInfo = sender.tag
                Dim lclUri As New Uri((_AppInfo.RemoteVersionLicenses & lclDiskInfo.VolumeInfo & ".xml").ToLower)
                ' A Nothing result is treated as success, and any returned string is shown as the
                ' error text.
                Dim lclResullt As String = _FTP.UploadFile(lclTmpFileInfo, lclUri)
                If lclResullt Is Nothing Then
                    MessageBox.Show("Upload success: " & lclUri.AbsoluteUri, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("Failed to upload: " & lclUri.AbsoluteUri & Environment.NewLine & lclResullt, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

                ' The reload runs after both outcomes, so the form reflects what validation finds
                ' remotely.
                License_Load_Remote4LocalDrive(sender)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        ' Cleanup runs outside the Try block, so the temp file is removed even when the upload
        ' throws. The FileInfo is rebuilt to re-read Exists, because the old instance may hold the
        ' state from before the file was written.
        If lclTmpFileInfo IsNot Nothing Then
            lclTmpFileInfo = New FileInfo(lclTmpFileInfo.FullName)
            If lclTmpFileInfo.Exists Then
                My.Computer.FileSystem.DeleteFile(lclTmpFileInfo.FullName)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Same as the VolumeInfo upload, except that the remote name comes from the drive's
    ''' SerialNumber.
    ''' </summary>
    Private Sub msMainLicense_Save_Remote4RemovableDrive_ItemClick(sender As Object, e As EventArgs)

        Dim lclTmpFileInfo As FileInfo = Nothing

        Try

            If TypeOf sender.tag Is obj_DiskInfo Then

                Dim lclXml As String = _SessionLicense.Properties.ToXML

                lclTmpFileInfo = New FileInfo(IO.Path.GetTempPath & IO.Path.GetRandomFileName)
                WriteTextFile(lclXml, lclTmpFileInfo)

                Dim lclDiskInfo As obj_DiskInfo = sender.tag
                Dim lclUri As New Uri((_AppInfo.RemoteVersionLicenses & lclDiskInfo.SerialNumber & ".xml").ToLower)
                Dim lclResullt As String = _FTP.UploadFile(lclTmpFileInfo, lclUri)
                If lclResullt Is Nothing Then
                    MessageBox.Show("Upload success: " & lclUri.AbsoluteUri, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("Failed to upload: " & lclUri.AbsoluteUri & Environment.NewLine & lclResullt, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

                License_Load_Remote4RemovableDrive(sender)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        If lclTmpFileInfo IsNot Nothing Then
            lclTmpFileInfo = New FileInfo(lclTmpFileInfo.FullName)
            If lclTmpFileInfo.Exists Then
                My.Computer.FileSystem.DeleteFile(lclTmpFileInfo.FullName)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Reset and Save clear all user settings, not only a license kept there. The reload then shows
    ''' what validation finds in Settings afterwards.
    ''' </summary>
    Private Sub msMainLicense_Delete_Settings_Click(sender As Object, e As EventArgs) Handles msMainLicense_Delete_Settings.Click
        Try

            My.Settings.Reset()
            My.Settings.Save()

            MessageBox.Show("Delete success: Settings", My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Information)

            License_Load_Settings()

        Catch ex As Exception
            MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the .lic file on the chosen drive and rebuilds the FileInfo to re-check Exists,
    ''' since a FileInfo keeps the state it read earlier. This handler does not reload the session
    ''' license, so the form keeps showing the previous data.
    ''' </summary>
    Private Sub msMainLicense_Delete_RemovableDrive_ItemClick(sender As Object, e As EventArgs)
        Try

            If TypeOf sender.tag Is obj_DiskInfo Then

                Dim lclDiskInfo As obj_DiskInfo = sender.tag
                Dim lclFileInfo As New FileInfo(lclDiskInfo.DriveLetter & tbApp.Text & ".lic")
                If lclFileInfo.Exists Then
                    My.Computer.FileSystem.DeleteFile(lclFileInfo.FullName)
                    lclFileInfo = New FileInfo(lclFileInfo.FullName)
                    If Not lclFileInfo.Exists Then
                        MessageBox.Show("Delete success: " & lclFileInfo.FullName, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show("Failed to delete: " & lclFileInfo.FullName, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                Else
                    MessageBox.Show("File not found: " & lclFileInfo.FullName, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    ''' <summary>
    ''' Works like the removable-drive delete but for the AppData file, and it also reloads from
    ''' LocalDrive so the form reflects the removal.
    ''' </summary>
    Private Sub msMainLicense_Delete_LocalDrive_Click(sender As Object, e As EventArgs) Handles msMainLicense_Delete_LocalDrive.Click

        Try

            Dim lclFileInfo As New FileInfo(_AppInfo.AppData.FullName & "\" & tbApp.Text & ".lic")
            If lclFileInfo.Exists Then
                My.Computer.FileSystem.DeleteFile(lclFileInfo.FullName)
                lclFileInfo = New FileInfo(lclFileInfo.FullName)
                If Not lclFileInfo.Exists Then
                    MessageBox.Show("Delete success: " & lclFileInfo.FullName, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("Failed to delete: " & lclFileInfo.FullName, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Else
                MessageBox.Show("File not found: " & lclFileInfo.FullName, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            License_Load_LocalDrive()

        Catch ex As Exception
            MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub
    ''' <summary>
    ''' Deletes the remote XML named after VolumeInfo, using the same result convention as
    ''' UploadFile: Nothing means success, and any string is the error.
    ''' </summary>
    Private Sub msMainLicense_Delete_Remote4LocalDrive_ItemClick(sender As Object, e As EventArgs)

        Try

            If TypeOf sender.tag Is obj_DiskInfo Then

                Dim lclDiskInfo As obj_DiskInfo = sender.tag
                Dim lclUri As New Uri((_AppInfo.RemoteVersionLicenses & lclDiskInfo.VolumeInfo & ".xml").ToLower)
                Dim lclResullt As String = _FTP.DeleteFile(lclUri)
                If lclResullt Is Nothing Then
                    MessageBox.Show("Delete success: " & lclUri.AbsoluteUri, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("Failed to delete: " & lclUri.AbsoluteUri & Environment.NewLine & lclResullt, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

                License_Load_Remote4LocalDrive(sender)
            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub
    ''' <summary>
    ''' Deletes the remote XML named after SerialNumber, then reloads from that remote location.
    ''' </summary>
    Private Sub msMainLicense_Delete_Remote4RemovableDrive_ItemClick(sender As Object, e As EventArgs)

        Try

            If TypeOf sender.tag Is obj_DiskInfo Then

                Dim lclDiskInfo As obj_DiskInfo = sender.tag
                Dim lclUri As New Uri((_AppInfo.RemoteVersionLicenses & lclDiskInfo.SerialNumber & ".xml").ToLower)
                Dim lclResullt As String = _FTP.DeleteFile(lclUri)
                If lclResullt Is Nothing Then
                    MessageBox.Show("Delete success: " & lclUri.AbsoluteUri, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("Failed to delete: " & lclUri.AbsoluteUri & Environment.NewLine & lclResullt, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

                License_Load_Remote4RemovableDrive(sender)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub
    ''' <summary>
    ''' Opens the log only when the current license is valid and its log file exists. The timer
    ''' enables this menu item by the same existence test.
    ''' </summary>
    Private Sub msMainTools_LastValidationLog_Click(sender As Object, e As EventArgs) Handles msMainTools_LastValidationLog.Click

        Try

            If _SessionLicense IsNot Nothing AndAlso _SessionLicense.IsValid Then
                If _SessionLicense.LastValidationLog IsNot Nothing AndAlso _SessionLicense.LastValidationLog.Exists Then
                    DecodeFile(_SessionLicense.LastValidationLog.FullName)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    ''' <summary>
    ''' The dialog is disposed after the Try block, so it is released on both success and failure.
    ''' </summary>
    Private Sub msMainTools_DecodeFile_Click(sender As Object, e As EventArgs) Handles msMainTools_DecodeFile.Click

        Dim lclOpenFileDialog As OpenFileDialog = Nothing

        Try

            Dim lclFilter As String = "License files (*.lic)|*.lic|" & "All files (*.*)|*.*"


            lclOpenFileDialog = New OpenFileDialog With
                {
                    .Title = "Open",
                    .Filter = lclFilter,
                    .Multiselect = False
                }

            If lclOpenFileDialog.ShowDialog = DialogResult.OK Then

                DecodeFile(lclOpenFileDialog.FileName)

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        If lclOpenFileDialog IsNot Nothing Then lclOpenFileDialog.Dispose()

    End Sub
    ''' <summary>
    ''' Opens the AppData folder in Explorer, or reports its path when the folder is missing.
    ''' </summary>
    Private Sub msMainTools_AppDataFolder_Click(sender As Object, e As EventArgs) Handles msMainTools_AppDataFolder.Click
        Try

            If _AppInfo.AppData.Exists Then
                Process.Start("explorer.exe", _AppInfo.AppData.FullName)
            Else
                MessageBox.Show(String.Format("Folder {0} not found.", _AppInfo.AppData.FullName), My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    ''' <summary>
    ''' All seven drive menus are cleared first, so repeated refreshes don't duplicate items. The
    ''' local drive is resolved from the directory of the running assembly and feeds the drive list
    ''' and the three Remote menus. Removable drives feed the drive list, the removable load, save
    ''' and delete menus, and the Remote menus.
    ''' </summary>
    Private Sub msMainTools_RefreshDrives_Click(sender As Object, e As EventArgs) Handles msMainTools_RefreshDrives.Click
        Try

            tsddbDriveList.DropDownItems.Clear()
            msMainLicense_Load_RemovableDrive.DropDownItems.Clear()
            msMainLicense_Load_Remote.DropDownItems.Clear()
            msMainLicense_Save_RemovableDrive.DropDownItems.Clear()
            msMainLicense_Save_Remote.DropDownItems.Clear()
            msMainLicense_Delete_RemovableDrive.DropDownItems.Clear()
            msMainLicense_Delete_Remote.DropDownItems.Clear()

            Dim lclDriveToolStripMenuItem As ToolStripMenuItem
            Dim lclToolStripSeparator As ToolStripSeparator

            Dim lclDiskInfo_Local As obj_DiskInfo = lib_DiskInfo.DriveInfo(New DirectoryInfo(_AppInfo.AssemblyInfo.DirectoryPath))
            If lclDiskInfo_Local IsNot Nothing AndAlso lclDiskInfo_Local.IsValid Then
                ' Each menu gets its own ToolStripMenuItem, because a ToolStrip item can belong to
                ' only one owner at a time. All copies share the same obj_DiskInfo as Tag, which
                ' their handlers read back.
                lclDriveToolStripMenuItem = New ToolStripMenuItem("Local Drive") With {.Tag = lclDiskInfo_Local}
                AddHandler lclDriveToolStripMenuItem.Click, AddressOf tsDriveList_ItemClick
                tsddbDriveList.DropDownItems.Add(lclDriveToolStripMenuItem)

                lclDriveToolStripMenuItem = New ToolStripMenuItem("Local Drive") With {.Tag = lclDiskInfo_Local}
                AddHandler lclDriveToolStripMenuItem.Click, AddressOf msMainLicense_Load_Remote4LocalDrive_ItemClick
                msMainLicense_Load_Remote.DropDownItems.Add(lclDriveToolStripMenuItem)

                lclDriveToolStripMenuItem = New ToolStripMenuItem("Local Drive") With {.Tag = lclDiskInfo_Local}
                AddHandler lclDriveToolStripMenuItem.Click, AddressOf msMainLicense_Save_Remote4LocalDrive_ItemClick
                msMainLicense_Save_Remote.DropDownItems.Add(lclDriveToolStripMenuItem)

                lclDriveToolStripMenuItem = New ToolStripMenuItem("Local Drive") With {.Tag = lclDiskInfo_Local}
                AddHandler lclDriveToolStripMenuItem.Click, AddressOf msMainLicense_Delete_Remote4LocalDrive_ItemClick
                msMainLicense_Delete_Remote.DropDownItems.Add(lclDriveToolStripMenuItem)
            End If

            Dim lclDiskInfo_Removable As List(Of obj_DiskInfo) = lib_DiskInfo.ListRemovableDrives
            If lclDiskInfo_Removable IsNot Nothing AndAlso lclDiskInfo_Removable.Count > 0 Then

                For I = 0 To lclDiskInfo_Removable.Count - 1
                    ' The separator is added when exactly one item is present. With a local drive,
                    ' it therefore lands between the local entry and the first removable one.
                    ' Without a local drive, the count first reaches 1 after the first removable
                    ' drive, so the separator falls between the first and second removable drives.
                    ' From then on the count is at least 2, so each menu gets at most one
                    ' separator.
                    If tsddbDriveList.DropDownItems.Count = 1 Then
                        lclToolStripSeparator = New ToolStripSeparator
                        tsddbDriveList.DropDownItems.Add(lclToolStripSeparator)
                    End If
                    ' The label is the drive letter, a space and the model; letter "E:" and model
                    ' "Stick" give "E: Stick".
                    lclDriveToolStripMenuItem = New ToolStripMenuItem(lclDiskInfo_Removable(I).DriveLetter & " " & lclDiskInfo_Removable(I).Model) With {.Tag = lclDiskInfo_Removable(I)}
                    AddHandler lclDriveToolStripMenuItem.Click, AddressOf tsDriveList_ItemClick
                    tsddbDriveList.DropDownItems.Add(lclDriveToolStripMenuItem)

                    lclDriveToolStripMenuItem = New ToolStripMenuItem(lclDiskInfo_Removable(I).DriveLetter & " " & lclDiskInfo_Removable(I).Model) With {.Tag = lclDiskInfo_Removable(I)}
                    AddHandler lclDriveToolStripMenuItem.Click, AddressOf msMainLicense_Load_RemovableDrive_ItemClick
                    msMainLicense_Load_RemovableDrive.DropDownItems.Add(lclDriveToolStripMenuItem)


                    If msMainLicense_Load_Remote.DropDownItems.Count = 1 Then
                        lclToolStripSeparator = New ToolStripSeparator
                        msMainLicense_Load_Remote.DropDownItems.Add(lclToolStripSeparator)
                    End If
                    lclDriveToolStripMenuItem = New ToolStripMenuItem(lclDiskInfo_Removable(I).DriveLetter & " " & lclDiskInfo_Removable(I).Model) With {.Tag = lclDiskInfo_Removable(I)}
                    AddHandler lclDriveToolStripMenuItem.Click, AddressOf msMainLicense_Load_Remote4RemovableDrive_ItemClick
                    msMainLicense_Load_Remote.DropDownItems.Add(lclDriveToolStripMenuItem)

                    lclDriveToolStripMenuItem = New ToolStripMenuItem(lclDiskInfo_Removable(I).DriveLetter & " " & lclDiskInfo_Removable(I).Model) With {.Tag = lclDiskInfo_Removable(I)}
                    AddHandler lclDriveToolStripMenuItem.Click, AddressOf msMainLicense_Save_RemovableDrive_ItemClick
                    msMainLicense_Save_RemovableDrive.DropDownItems.Add(lclDriveToolStripMenuItem)

                    If msMainLicense_Save_Remote.DropDownItems.Count = 1 Then
                        lclToolStripSeparator = New ToolStripSeparator
                        msMainLicense_Save_Remote.DropDownItems.Add(lclToolStripSeparator)
                    End If
                    lclDriveToolStripMenuItem = New ToolStripMenuItem(lclDiskInfo_Removable(I).DriveLetter & " " & lclDiskInfo_Removable(I).Model) With {.Tag = lclDiskInfo_Removable(I)}
                    AddHandler lclDriveToolStripMenuItem.Click, AddressOf msMainLicense_Save_Remote4RemovableDrive_ItemClick
                    msMainLicense_Save_Remote.DropDownItems.Add(lclDriveToolStripMenuItem)

                    lclDriveToolStripMenuItem = New ToolStripMenuItem(lclDiskInfo_Removable(I).DriveLetter & " " & lclDiskInfo_Removable(I).Model) With {.Tag = lclDiskInfo_Removable(I)}
                    AddHandler lclDriveToolStripMenuItem.Click, AddressOf msMainLicense_Delete_RemovableDrive_ItemClick
                    msMainLicense_Delete_RemovableDrive.DropDownItems.Add(lclDriveToolStripMenuItem)

                    If msMainLicense_Delete_Remote.DropDownItems.Count = 1 Then
                        lclToolStripSeparator = New ToolStripSeparator
                        msMainLicense_Delete_Remote.DropDownItems.Add(lclToolStripSeparator)
                    End If
                    lclDriveToolStripMenuItem = New ToolStripMenuItem(lclDiskInfo_Removable(I).DriveLetter & " " & lclDiskInfo_Removable(I).Model) With {.Tag = lclDiskInfo_Removable(I)}
                    AddHandler lclDriveToolStripMenuItem.Click, AddressOf msMainLicense_Delete_Remote4RemovableDrive_ItemClick
                    msMainLicense_Delete_Remote.DropDownItems.Add(lclDriveToolStripMenuItem)

                Next

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    ''' <summary>
    ''' Fills the controls from _SessionLicense with _IsUpdating held True, so every change event
    ''' this raises is ignored. Afterwards it clears the flag and calls Menu_CheckData once, which
    ''' sets the final enabled states and writes the displayed values back into Properties.
    ''' </summary>
    Private Sub Menu_ShowData()
        If _SessionLicense IsNot Nothing Then
            Try

                _IsUpdating = True

                ' Rebuilds the drive menus on every display, which also updates the item count of
                ' tsddbDriveList tested further down.
                msMainTools_RefreshDrives.PerformClick()

                ' FindString matches a prefix, ignoring case, and returns -1 when nothing matches;
                ' that case falls back to index 0, Unset.
                Dim lclIndex As Integer = cbLicenseLocation.FindString(_SessionLicense.Location.Location.ToString)
                If lclIndex < 0 Then lclIndex = 0
                cbLicenseLocation.SelectedIndex = lclIndex

                ' The local-path button is enabled only for the two file locations with a
                ' LocalPath set; the remote-path button below follows the same rule for the two
                ' remote locations and RemotePath.
                If _SessionLicense.Location.Location = obj_LicenseLocation.eLicenseLocation.LocalDrive Or _SessionLicense.Location.Location = obj_LicenseLocation.eLicenseLocation.RemovableDrive Then
                    If _SessionLicense.Location.LocalPath IsNot Nothing Then
                        tsLicenseLocation_LocalPath.Enabled = True
                    Else
                        tsLicenseLocation_LocalPath.Enabled = False
                    End If
                Else
                    tsLicenseLocation_LocalPath.Enabled = False
                End If

                If _SessionLicense.Location.Location = obj_LicenseLocation.eLicenseLocation.Remote4LocalDrive Or _SessionLicense.Location.Location = obj_LicenseLocation.eLicenseLocation.Remote4RemovableDrive Then
                    If _SessionLicense.Location.RemotePath IsNot Nothing Then
                        tsLicenseLocation_RemotePath.Enabled = True
                    Else
                        tsLicenseLocation_RemotePath.Enabled = False
                    End If
                Else
                    tsLicenseLocation_RemotePath.Enabled = False
                End If

                ' Index 0 means validated and index 1 means not validated, so the order of the
                ' designer items must match.
                If _SessionLicense.Validated Then
                    cbValidated.SelectedIndex = 0
                Else
                    cbValidated.SelectedIndex = 1
                End If

                tbLicenseInfo.Text = _SessionLicense.LicenseInfo

                lclIndex = cbType.FindString(_SessionLicense.Properties.Type.ToString)
                If lclIndex < 0 Then lclIndex = 0
                cbType.SelectedIndex = lclIndex
                numVersion.Value = _SessionLicense.Properties.MajorVersion
                tbCompany.Text = _SessionLicense.Properties.Company
                tbVolumeInfo.Text = _SessionLicense.Properties.VolumeInfo
                tbSerialNumber.Text = _SessionLicense.Properties.SerialNumber

                ' The drive list is enabled only when the refresh found at least one drive.
                tsddbDriveList.Enabled = tsddbDriveList.DropDownItems.Count > 0

                ' Only Evaluation and Not_For_Resale licenses show an expiration date. For the
                ' other types the picker is reset to the current UTC time and the info label is
                ' cleared, so no stale text remains.
                If _SessionLicense.Properties.Type = obj_LicenseProperties.eLicenseType.Evaluation Or _SessionLicense.Properties.Type = obj_LicenseProperties.eLicenseType.Not_For_Resale Then
                    lbExpirationDate.Enabled = True
                    dtpExpirationDate.Enabled = True
                    dtpExpirationDate.Value = _SessionLicense.Properties.ExpirationDate
                    tsddbExpirationDate.Enabled = True
                Else
                    lbExpirationDate.Enabled = False
                    dtpExpirationDate.Enabled = False
                    dtpExpirationDate.Value = Now().ToUniversalTime
                    tsddbExpirationDate.Enabled = False
                    lbExpirationDateInfo.Text = ""
                End If

                ' The last-usage date follows the same type rule as the expiration date.
                If _SessionLicense.Properties.Type = obj_LicenseProperties.eLicenseType.Evaluation Or _SessionLicense.Properties.Type = obj_LicenseProperties.eLicenseType.Not_For_Resale Then
                    lbLastUsageDate.Enabled = True
                    dtpLastUsageDate.Enabled = True
                    dtpLastUsageDate.Value = _SessionLicense.Properties.LastUsageDate
                Else
                    lbLastUsageDate.Enabled = False
                    dtpLastUsageDate.Enabled = False
                    dtpLastUsageDate.Value = Now().ToUniversalTime
                End If

                ' Session expiration is shown only for a license loaded from Settings whose value
                ' is not below the picker minimum, because assigning a smaller value to Value
                ' would throw. The And operator evaluates both conditions.
                If _SessionLicense.Location.Location = obj_LicenseLocation.eLicenseLocation.Settings And
                    _SessionLicense.Properties.SessionExpiration.Ticks >= dtpExpirationDate.MinDate.Ticks Then
                    lbSessionExpiration.Enabled = True
                    dtpSessionExpiration.Enabled = True
                    dtpSessionExpiration.Value = _SessionLicense.Properties.SessionExpiration
                    pbSessionExpiration.Enabled = True
                    pbSessionExpiration.Image = My.Resources.icon_hourglass_32
                Else
                    lbSessionExpiration.Enabled = False
                    dtpSessionExpiration.Enabled = False
                    dtpSessionExpiration.Value = Now().ToUniversalTime
                    pbSessionExpiration.Enabled = False
                    pbSessionExpiration.Image = My.Resources.icon_hourglass_32_gray
                    lbSessionExpirationInfo.Text = ""
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try

            ' Runs outside the Try block, so the guard is released even when filling failed.
            _IsUpdating = False
            Menu_CheckData()
        End If
    End Sub
    ''' <summary>
    ''' Does two jobs: it enables or disables controls from the type and location combo texts, then
    ''' copies every control value into Properties. It returns at once when there is no license or
    ''' while an update is in progress.
    ''' </summary>
    Private Sub Menu_CheckData()
        If _SessionLicense IsNot Nothing AndAlso _IsUpdating = False Then
            Dim lclErrorCount As Integer = 0
            Try
                _IsUpdating = True

                ' For Unset, every control in pLicenseData is disabled; lbType and cbType are
                ' re-enabled below so the user can still pick a type. The controls are reached
                ' late-bound through .enabled.
                If cbType.Text = obj_LicenseProperties.eLicenseType.Unset.ToString Then
                    For Each lclControl In pLicenseData.Controls
                        lclControl.enabled = False
                    Next
                Else
                    For Each lclControl In pLicenseData.Controls
                        lclControl.enabled = True
                    Next

                    ' Expiration and last-usage controls stay enabled only for non-Commercial
                    ' types. Session-expiration controls depend on the location combo showing
                    ' Settings, not on the type.
                    lbExpirationDate.Enabled = cbType.Text <> obj_LicenseProperties.eLicenseType.Commercial.ToString
                    dtpExpirationDate.Enabled = cbType.Text <> obj_LicenseProperties.eLicenseType.Commercial.ToString
                    tsddbExpirationDate.Enabled = cbType.Text <> obj_LicenseProperties.eLicenseType.Commercial.ToString
                    lbExpirationDateInfo.Enabled = cbType.Text <> obj_LicenseProperties.eLicenseType.Commercial.ToString

                    lbLastUsageDate.Enabled = cbType.Text <> obj_LicenseProperties.eLicenseType.Commercial.ToString
                    dtpLastUsageDate.Enabled = cbType.Text <> obj_LicenseProperties.eLicenseType.Commercial.ToString

                    lbSessionExpiration.Enabled = cbLicenseLocation.Text = obj_LicenseLocation.eLicenseLocation.Settings.ToString
                    dtpSessionExpiration.Enabled = cbLicenseLocation.Text = obj_LicenseLocation.eLicenseLocation.Settings.ToString
                    pbSessionExpiration.Enabled = cbLicenseLocation.Text = obj_LicenseLocation.eLicenseLocation.Settings.ToString
                    lbSessionExpirationInfo.Enabled = cbLicenseLocation.Text = obj_LicenseLocation.eLicenseLocation.Settings.ToString
                End If

                lbType.Enabled = True
                cbType.Enabled = True

                Dim lclType As obj_LicenseProperties.eLicenseType
                ' If the text does not parse, the stored type is left unchanged.
                If [Enum].TryParse(Of obj_LicenseProperties.eLicenseType)(cbType.Text, lclType) Then _SessionLicense.Properties.SetType(lclType)
                _SessionLicense.Properties.SetApp(tbApp.Text)
                _SessionLicense.Properties.SetMajorVersion(numVersion.Value)
                _SessionLicense.Properties.SetCompany(tbCompany.Text)

                ' The drive identifiers are stored exactly as typed; tsDriveList_ItemClick fills
                ' them in lowercase.
                _SessionLicense.Properties.VolumeInfo = tbVolumeInfo.Text
                _SessionLicense.Properties.SerialNumber = tbSerialNumber.Text
                ' The pickers show UTC values.
                _SessionLicense.Properties.ExpirationDate = Date.SpecifyKind(dtpExpirationDate.Value, DateTimeKind.Utc)
                ' SpecifyKind only relabels the Kind without shifting the clock, so a picker
                ' showing 10:00 is stored as 10:00 UTC.
                _SessionLicense.Properties.LastUsageDate = Date.SpecifyKind(dtpLastUsageDate.Value, DateTimeKind.Utc)
                _SessionLicense.Properties.SessionExpiration = Date.SpecifyKind(dtpSessionExpiration.Value, DateTimeKind.Utc)

            Catch ex As Exception
                MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                lclErrorCount += 1
            End Try
            ' Placed outside the Try block, so an exception cannot leave the guard stuck on True.
            _IsUpdating = False
        End If
    End Sub
    ''' <summary>
    ''' Recomputes the two status texts from the picker values rather than the stored properties, so
    ''' edits show at once. Without a valid license both texts stay Nothing, which clears the
    ''' labels.
    ''' </summary>
    Private Sub tUpdateMenu_Tick(sender As Object, e As EventArgs) Handles tUpdateMenu.Tick

        Dim lclExpirationDateText As String = Nothing
        Dim lclSessionExpirationText As String = Nothing

        If _SessionLicense IsNot Nothing AndAlso _SessionLicense.IsValid Then
            If _SessionLicense.Properties.Type = obj_LicenseProperties.eLicenseType.Evaluation Or _SessionLicense.Properties.Type = obj_LicenseProperties.eLicenseType.Not_For_Resale Then

                ' Whole days from the current UTC time to the expiration picker; the result is
                ' negative once the date has passed.
                Dim lclDateDifference As Long = DateDiff(DateInterval.Day, Now().ToUniversalTime, dtpExpirationDate.Value)

                ' Integer.MinValue marks a location with no known limit. For such a location the
                ' text is flagged with "(!)" and no range check is made.
                Dim lclMaxDateDifference As Integer = Integer.MinValue
                If _SessionLicense.Location.Location = obj_LicenseLocation.eLicenseLocation.LocalDrive Or _SessionLicense.Location.Location = obj_LicenseLocation.eLicenseLocation.Remote4LocalDrive Then
                    ' The allowed windows are 30 days for LocalDrive and Remote4LocalDrive, 90
                    ' days for RemovableDrive and Settings, and 365 days for
                    ' Remote4RemovableDrive.
                    lclMaxDateDifference = 30
                ElseIf _SessionLicense.Location.Location = obj_LicenseLocation.eLicenseLocation.RemovableDrive Then
                    lclMaxDateDifference = 90
                ElseIf _SessionLicense.Location.Location = obj_LicenseLocation.eLicenseLocation.Remote4RemovableDrive Then
                    lclMaxDateDifference = 365
                ElseIf _SessionLicense.Location.Location = obj_LicenseLocation.eLicenseLocation.Settings Then
                    lclMaxDateDifference = 90
                End If

                If lclMaxDateDifference = Integer.MinValue Then
                    lclExpirationDateText = String.Format("Expires in {0} days (!)", lclDateDifference)
                Else
                    ' For example, with Settings (limit 90), an expiration 100 days ahead shows
                    ' "Invalid > 90 days", one 45 days ahead shows "Expires in 45 days", and a
                    ' past date shows "Expired".
                    If lclDateDifference > lclMaxDateDifference Then
                        lclExpirationDateText = String.Format("Invalid > {0} days", lclMaxDateDifference)
                    ElseIf lclDateDifference < 0 Then
                        lclExpirationDateText = "Expired"
                    Else
                        lclExpirationDateText = String.Format("Expires in {0} days", lclDateDifference)
                    End If
                End If

            End If

            ' Uses the same gate as Menu_ShowData, so the text appears only when the session
            ' picker holds a real value.
            If _SessionLicense.Location.Location = obj_LicenseLocation.eLicenseLocation.Settings And
                _SessionLicense.Properties.SessionExpiration.Ticks >= dtpExpirationDate.MinDate.Ticks Then

                Dim lclDateDifference As Long = DateDiff(DateInterval.Second, Now().ToUniversalTime, dtpSessionExpiration.Value)

                ' The limit of 300 seconds equals the five minutes set by the hourglass click. For
                ' example, 120 seconds left shows "Expires in 120 seconds", while 400 seconds
                ' shows "Invalid > 300 seconds".
                Dim lclMaxDateDifference As Integer = 300
                If lclDateDifference > lclMaxDateDifference Then
                    lclSessionExpirationText = String.Format("Invalid > {0} seconds", lclMaxDateDifference.ToString)
                ElseIf lclDateDifference < 0 Then
                    lclSessionExpirationText = "Expired"
                Else
                    lclSessionExpirationText = String.Format("Expires in {0} seconds", lclDateDifference)
                End If
            End If

            ' Keeps the log menu item in step with the existence of the log file on each tick.
            msMainTools_LastValidationLog.Enabled = _SessionLicense.LastValidationLog IsNot Nothing AndAlso _SessionLicense.LastValidationLog.Exists
        End If

        ' Labels are written only when the text changes, so they are not repainted on every tick.
        ' In Visual Basic, Nothing compares equal to an empty string, so a label that is already
        ' cleared is not rewritten.
        If lbExpirationDateInfo.Text <> lclExpirationDateText Then lbExpirationDateInfo.Text = lclExpirationDateText
        If lbSessionExpirationInfo.Text <> lclSessionExpirationText Then lbSessionExpirationInfo.Text = lclSessionExpirationText

    End Sub
    ''' <summary>
    ''' Reads a file, decodes it with TryDecode on the session license, writes the result to a temp
    ''' .txt file and opens that file. Errors that come back as strings from the read and the write
    ''' are turned into exceptions so that one catch handles both. The catch is empty, so any
    ''' failure ends silently without a message.
    ''' </summary>
    Private Sub DecodeFile(ivFilePath As String)

        Try

            Dim lclError As String = Nothing

            Dim lclTextEnc As String = ReadTextFile(ivFilePath, lclError)
            If lclError IsNot Nothing Then Throw New Exception(lclError)
            Dim lclTextDec As String = _SessionLicense.TryDecode(lclTextEnc)

            ' GetTempFileName returns a new unique path. Appending ".txt" gives a separate name
            ' whose extension decides which program Process.Start opens.
            Dim lclFileInfo As FileInfo = New FileInfo(Path.GetTempFileName & ".txt")
            lclError = WriteTextFile(lclTextDec, lclFileInfo)
            If lclError IsNot Nothing Then Throw New Exception(lclError)

            Process.Start(lclFileInfo.FullName)

        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Opens the folder containing the license file, if that folder still exists. Menu_ShowData
    ''' enables this button only when LocalPath is set.
    ''' </summary>
    Private Sub tsLicenseLocation_LocalPath_Click(sender As Object, e As EventArgs) Handles tsLicenseLocation_LocalPath.Click
        Try

            If _SessionLicense.Location.LocalPath.Directory.Exists Then
                Process.Start(_SessionLicense.Location.LocalPath.Directory.FullName)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    ''' <summary>
    ''' Hands the remote URI to Process.Start; the button is enabled only for remote locations with
    ''' a RemotePath.
    ''' </summary>
    Private Sub tsLicenseLocation_RemotePath_Click(sender As Object, e As EventArgs) Handles tsLicenseLocation_RemotePath.Click
        Try

            If _SessionLicense.Location.RemotePath.AbsoluteUri.Length > 0 Then
                Process.Start(_SessionLicense.Location.RemotePath.AbsoluteUri)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Every edit of type, version, text fields or dates goes through Menu_CheckData and is ignored
    ''' while _IsUpdating is True. cbLicenseLocation and tbApp are not hooked, so changing either of
    ''' them alone does not update the license.
    ''' </summary>
    Private Sub ComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbType.SelectedIndexChanged
        Menu_CheckData()
    End Sub
    Private Sub NumericUpDown_ValueChanged(sender As Object, e As EventArgs) Handles numVersion.ValueChanged
        Menu_CheckData()
    End Sub
    Private Sub TextBox_TextChanged(sender As Object, e As EventArgs) Handles tbSerialNumber.TextChanged, tbCompany.TextChanged, tbVolumeInfo.TextChanged
        Menu_CheckData()
    End Sub
    Private Sub DateTimePicker_ValueChanged(sender As Object, e As EventArgs) Handles dtpExpirationDate.ValueChanged, dtpLastUsageDate.ValueChanged, dtpSessionExpiration.ValueChanged
        Menu_CheckData()
    End Sub

    ''' <summary>
    ''' Fills the identifying fields from the clicked drive: VolumeInfo only for a fixed drive,
    ''' VolumeInfo and SerialNumber for a removable drive, and blanks for any other drive type. Both
    ''' values are lowercased like the remote file names. Each assignment raises TextChanged, which
    ''' stores the value through Menu_CheckData.
    ''' </summary>
    Private Sub tsDriveList_ItemClick(sender As Object, e As EventArgs)
        If TypeOf sender.tag Is obj_DiskInfo Then
            Dim lclDiskInfo As obj_DiskInfo = sender.tag
            If lclDiskInfo.DriveType = DriveType.Fixed Then
                tbVolumeInfo.Text = lclDiskInfo.VolumeInfo.ToLower
                tbSerialNumber.Text = ""
            ElseIf lclDiskInfo.DriveType = DriveType.Removable Then
                tbVolumeInfo.Text = lclDiskInfo.VolumeInfo.ToLower
                tbSerialNumber.Text = lclDiskInfo.SerialNumber.ToLower
            Else
                tbVolumeInfo.Text = ""
                tbSerialNumber.Text = ""
            End If
        End If
    End Sub
    ''' <summary>
    ''' The presets set 30, 90 and 365 days from now in UTC, matching the timer's limits for
    ''' LocalDrive, RemovableDrive and Remote4RemovableDrive. Setting Value raises ValueChanged,
    ''' which stores the date.
    ''' </summary>
    Private Sub tsddbExpirationDate_LocalDrive_Click(sender As Object, e As EventArgs) Handles tsddbExpirationDate_LocalDrive.Click
        dtpExpirationDate.Value = Now().ToUniversalTime.AddDays(30)
    End Sub
    Private Sub tsddbExpirationDate_LocalRemovableDrive_Click(sender As Object, e As EventArgs) Handles tsddbExpirationDate_RemovableDrive.Click
        dtpExpirationDate.Value = Now().ToUniversalTime.AddDays(90)
    End Sub
    Private Sub tsddbExpirationDate_Remote4LocalDrive_Click(sender As Object, e As EventArgs) Handles tsddbExpirationDate_Remote.Click
        dtpExpirationDate.Value = Now().ToUniversalTime.AddDays(365)
    End Sub
    ''' <summary>
    ''' Sets the session expiration to exactly the 300-second limit, so right after the click the
    ''' timer shows at most "Expires in 300 seconds".
    ''' </summary>
    Private Sub pbSessionExpirationExtendToMaximum_Click(sender As Object, e As EventArgs) Handles pbSessionExpiration.Click
        dtpSessionExpiration.Value = Now().ToUniversalTime.AddMinutes(5)
    End Sub

End Class
