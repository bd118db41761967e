' Collects buyer details and a removable drive for a commercial license request, then passes a
' request URL carrying those values to Process.Start. The constructor translates every visible
' string through the license dictionary and closes the form when the user lacks administrator
' rights; on load the removable drives are listed into cbDriveList. Each text, checkbox or drive
' change funnels into Menu_CheckData, which enables Submit only when every required field passes.
' The _IsUpdating flag keeps validation from running while the drive list is rebuilt or a check is
' already under way, and UpdateDiskInfo caches the selected drive's details in _DriveInfo for the
' submit URL.
Imports System.IO

Public NotInheritable Class wf_LicenseRequest_Commercial
    ''' <summary>
    ''' Supplies the dictionary for every visible string and the application info used to build the
    ''' request URL.
    ''' </summary>
    Private _License As obj_License
    ''' <summary>
    ''' Details of the selected drive; it stays Nothing until UpdateDiskInfo succeeds and is
    ''' refilled on a selection change or whenever it is still Nothing.
    ''' </summary>
    Private _DriveInfo As obj_DiskInfo
    ''' <summary>
    ''' Re-entrancy guard: while True, Menu_CheckData does nothing, so events raised by programmatic
    ''' changes are ignored.
    ''' </summary>
    Private _IsUpdating As Boolean = False
    Public Sub New(ByVal ivLicense As obj_License)
        ' Any failure during setup is shown with its stack trace and the form closes; ResumeLayout
        ' runs after the Try either way.
        Try
            ' Dieser Aufruf ist für den Designer erforderlich.
            InitializeComponent()
            ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
            Me.SuspendLayout()

        _License = ivLicense
        Me.Text = _License.Dictionary.Get("Commercial License Request")

        ' In the evaluation case the sentences are appended to whatever text lbInfo already holds
        ' from the designer, while the other branch replaces it.
        If ivLicense.AcceptEvaluation Then
            lbInfo.Text &= _License.Dictionary.Get("To use this plugin without limitations, you must buy a commercial version.") & Environment.NewLine
            lbInfo.Text &= _License.Dictionary.Get("You just need to fill the form above and our team will contact you for the payment instructions.")
        Else
            lbInfo.Text = _License.Dictionary.Get("No license was found to use this plugin and the evaluation ended.") & Environment.NewLine
            lbInfo.Text &= _License.Dictionary.Get("To continue to use this plugin, you must buy a commercial version.") & Environment.NewLine
            lbInfo.Text &= _License.Dictionary.Get("You just need to fill the form above and our team will contact you for the payment instructions.")
        End If

        ' The asterisk is appended after translation, so the dictionary keys stay without it.
        lbEmail.Text = _License.Dictionary.Get("e-mail") & " *"
        lbCompany.Text = _License.Dictionary.Get("Company") & " *"

        lbVATID.Text = _License.Dictionary.Get("VAT ID") & " *"
        cbEUVAT.Text = _License.Dictionary.Get("EU VAT")

        Tip.SetToolTip(cbEUVAT, _License.Dictionary.Get("Value Added Tax free for EU members."))

        lbAddress.Text = _License.Dictionary.Get("Address") & " *"
        lbCountry.Text = _License.Dictionary.Get("Country")
        ' The translated names are only autocomplete suggestions; tbCountry accepts any text, and
        ' validation only checks that it is not blank.
        Dim oList As New AutoCompleteStringCollection
        oList.AddRange({_License.Dictionary.Get("China"),
                        _License.Dictionary.Get("India"),
                        _License.Dictionary.Get("Vietnam"),
                        _License.Dictionary.Get("Indonesia"),
                        _License.Dictionary.Get("Brazil"),
                        _License.Dictionary.Get("Turkey"),
                        _License.Dictionary.Get("Pakistan"),
                        _License.Dictionary.Get("Bangladesh"),
                        _License.Dictionary.Get("Mexico"),
                        _License.Dictionary.Get("Italy"),
                        _License.Dictionary.Get("Thailand"),
                        _License.Dictionary.Get("Germany"),
                        _License.Dictionary.Get("Belgium"),
                        _License.Dictionary.Get("France"),
                        _License.Dictionary.Get("Portugal"),
                        _License.Dictionary.Get("Spain")})
        tbCountry.AutoCompleteCustomSource = oList

        lbSelectDrive.Text = _License.Dictionary.Get("Removable drive") & " *"
        Tip.SetToolTip(lbSelectDrive, _License.Dictionary.Get("The license is attach to the selected removable drive."))
        tsDriveList_Refresh.Text = _License.Dictionary.Get("Refresh") & " *"

        btCancel.Text = _License.Dictionary.Get("Cancel")
        btSubmit.Text = _License.Dictionary.Get("Submit")

        ' Without administrator rights the dialog result is set to Cancel and the form is closed
        ' right after the message.
        If Not lib_Users.IsAdmin Then
            MessageBox.Show(_License.Dictionary.Get("Administrative privileges required.") & Environment.NewLine &
                             " " & _License.Dictionary.Get("Unable to proceed."),
                         My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.DialogResult = Windows.Forms.DialogResult.Cancel

            Me.Close()
        End If
        Catch ex As Exception
            MessageBox.Show(ex.Message & Environment.NewLine &
                            ex.StackTrace,
                        My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.Close()
        End Try
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Filling the drive list here also runs the first validation, through the end of
    ''' Menu_ShowData.
    ''' </summary>
    Private Sub Me_Load(sender As Object, e As EventArgs) Handles Me.Load
        Menu_ShowData()
    End Sub

    Private Sub btCancel_Click(sender As Object, e As EventArgs) Handles btCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btSubmit_Click(sender As Object, e As EventArgs) Handles btSubmit.Click
        Try
            ' Loads drive details if validation has not cached them yet.
            If _DriveInfo Is Nothing Then UpdateDiskInfo()
            ' The app value is the lower-cased product name joined to the major version, so a
            ' product named Tool at version 3.1 sends app=tool3. User text is escaped with
            ' Uri.EscapeDataString, euvat is the Boolean text True or False, and the drive values
            ' are appended as _DriveInfo returns them.
            Process.Start(_License.AppInfo.RemoteVersionLicenses() &
                          "action.php?a=c&app=" & _License.AppInfo.AssemblyInfo.ProductName.ToLower & _License.AppInfo.AssemblyInfo.Version.Major.ToString &
                          "&email=" & Uri.EscapeDataString(tbEmail.Text) &
                          "&company=" & Uri.EscapeDataString(tbCompany.Text) &
                          "&vatid=" & Uri.EscapeDataString(tbVATID.Text) &
                          "&euvat=" & cbEUVAT.Checked.ToString() &
                          "&address=" & Uri.EscapeDataString(tbAddress.Text) &
                          "&country=" & Uri.EscapeDataString(tbCountry.Text) &
                          "&vi=" & _DriveInfo.VolumeInfo &
                          "&sn=" & _DriveInfo.SerialNumber &
                          "&m=" & _DriveInfo.Model
                          )
            ' OK is reported only after Process.Start returns; any exception keeps the form open
            ' and shows the message.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace,
                            My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    Private Sub Menu_ShowData()
        Try
            ' With the flag held, setting index 0 below raises SelectedIndexChanged, which runs
            ' UpdateDiskInfo, but its Menu_CheckData call returns at once; validation then runs
            ' once at the end.
            _IsUpdating = True
            cbDriveList.Items.Clear()
            Dim DriveInfoList As List(Of obj_DiskInfo) = lib_DiskInfo.ListRemovableDrives
            If DriveInfoList IsNot Nothing AndAlso DriveInfoList.Count > 0 Then
                For i As Integer = 0 To DriveInfoList.Count - 1
                    ' Drives with a Nothing or empty serial number are left out of the list.
                    If DriveInfoList(i).SerialNumber IsNot Nothing AndAlso DriveInfoList(i).SerialNumber.Length > 0 Then
                        ' Item text begins with the drive letter, which UpdateDiskInfo later takes
                        ' back from the first two characters.
                        cbDriveList.Items.Add(DriveInfoList(i).DriveLetter & " " & DriveInfoList(i).Model)
                    End If
                Next
            End If
            If cbDriveList.Items.Count > 0 Then
                cbDriveList.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace,
                            My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        ' Reset outside the Try so an error while listing cannot leave validation permanently
        ' skipped.
        _IsUpdating = False
        Menu_CheckData()

    End Sub
    Private Sub Menu_CheckData()
        If Not _IsUpdating Then
            ' Counts failed checks; Submit is enabled only when the count stays zero.
            Dim iValidation As Integer = 0
            Try
                _IsUpdating = True
                If Not obj_Mail.ValidateMailAddress(tbEmail.Text) Then iValidation += 1
                If String.IsNullOrWhiteSpace(tbCompany.Text) Then iValidation += 1
                If String.IsNullOrWhiteSpace(tbVATID.Text) Then iValidation += 1
                If String.IsNullOrWhiteSpace(tbAddress.Text) Then iValidation += 1
                If String.IsNullOrWhiteSpace(tbCountry.Text) Then iValidation += 1

                ' An empty selection fails; otherwise drive details are loaded once if not yet
                ' cached.
                If cbDriveList.Text.Length = 0 Then
                    iValidation += 1
                Else
                    If _DriveInfo Is Nothing Then UpdateDiskInfo()
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace,
                            My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ' An unexpected error counts as a failed check, so Submit stays disabled.
                iValidation += 1
            End Try
            btSubmit.Enabled = (iValidation = 0)
            _IsUpdating = False
        End If
    End Sub
    Private Sub UpdateDiskInfo()
        ' Errors, such as an item shorter than two characters, are swallowed and _DriveInfo keeps
        ' its previous value.
        Try
            ' For an item starting with E: the DirectoryInfo root is E:\, which is what
            ' lib_DiskInfo.DriveInfo receives.
            Dim d As DirectoryInfo = New DirectoryInfo(cbDriveList.Text.Substring(0, 2))
            _DriveInfo = lib_DiskInfo.DriveInfo(d.Root)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Every edit re-runs validation so the Submit button follows the form state as the user types.
    ''' </summary>
    Private Sub TextBox_TextChanged(sender As Object, e As EventArgs) Handles tbEmail.TextChanged, tbCompany.TextChanged, tbVATID.TextChanged, tbAddress.TextChanged, tbCountry.TextChanged
        Menu_CheckData()
    End Sub

    ''' <summary>
    ''' The EU VAT box has no validation rule of its own; toggling it only re-runs the check.
    ''' </summary>
    Private Sub CheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles cbEUVAT.CheckedChanged
        Menu_CheckData()
    End Sub

    ''' <summary>
    ''' A new selection refreshes _DriveInfo before validating, replacing the cached drive.
    ''' </summary>
    Private Sub cbDriveList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbDriveList.SelectedIndexChanged
        Try
            UpdateDiskInfo()
            Menu_CheckData()
        Catch ex As Exception
            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace,
                            My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the drive list, for example after a drive is plugged in, and then re-validates.
    ''' </summary>
    Private Sub tsDriveList_Refresh_Click(sender As Object, e As EventArgs) Handles tsDriveList_Refresh.Click
        Me.Menu_ShowData()
    End Sub
End Class
