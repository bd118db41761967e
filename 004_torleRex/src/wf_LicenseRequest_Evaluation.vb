' Dialog that collects details for an evaluation license request and hands them off as a web
' request. The constructor translates every label, fills the usage list and sets country
' suggestions through the license's dictionary. On load, Menu_ShowData selects the first usage
' entry, and Menu_CheckData then enables Submit only when the e-mail is accepted. Submit builds a
' query URL from the fields and passes it to Process.Start, then closes with OK. Cancel closes
' with Cancel. _IsUpdating keeps Menu_CheckData from running while the form changes its own
' controls.
Imports System.Windows

Public NotInheritable Class wf_LicenseRequest_Evaluation
#Region "Interface"
    Public Sub New(ByVal ivLicense As obj_License, ByVal ivUsageList As List(Of String))

        Try
            ' Cet appel est requis par le concepteur.
            Call InitializeComponent()
            ' Layout stays suspended while the labels are filled. ResumeLayout sits after the Try
            ' block, so it runs even when an error closes the form.
            Me.SuspendLayout()

            ' Ajoutez toute initialisation après l'appel InitializeComponent().
            _License = ivLicense
            Me.Text = _License.Dictionary.Get("Evaluation License Request")
            ' The info text is three translated sentences joined by line breaks.
            lbInfo.Text = _License.Dictionary.Get("No license was found to use this plugin.") & Environment.NewLine
            lbInfo.Text += _License.Dictionary.Get("This plugin can be evaluated for free using a evaluation license.") & Environment.NewLine
            lbInfo.Text += _License.Dictionary.Get("You just need to fill the form above and after the email is validated, it's ready to use.")

            ' The asterisk marks the e-mail as the only field that Menu_CheckData checks.
            lbEmail.Text = _License.Dictionary.Get("e-mail") & " *"
            lbName.Text = _License.Dictionary.Get("Name")
            lbCompany.Text = _License.Dictionary.Get("Company")
            lbUsage.Text = _License.Dictionary.Get("Usage")
            cbUsage.Items.Clear()
            ' Each usage key is translated before it is added, so the list order follows
            ' ivUsageList.
            For iCbIndex As Integer = 0 To ivUsageList.Count - 1
                cbUsage.Items.Add(_License.Dictionary.Get(ivUsageList(iCbIndex)))
            Next
            lbCountry.Text = _License.Dictionary.Get("Country")
            Dim autoCompleteCustomSource As New AutoCompleteStringCollection()
            autoCompleteCustomSource.AddRange(New String() {_License.Dictionary.Get("China"), _License.Dictionary.Get("India"), _License.Dictionary.Get("Vietnam"), _License.Dictionary.Get("Indonesia"), _License.Dictionary.Get("Brazil"), _License.Dictionary.Get("Turkey"), _License.Dictionary.Get("Pakistan"), _License.Dictionary.Get("Bangladesh"), _License.Dictionary.Get("Mexico"), _License.Dictionary.Get("Italy"), _License.Dictionary.Get("Thailand"), _License.Dictionary.Get("Germany"), _License.Dictionary.Get("Belgium"), _License.Dictionary.Get("France"), _License.Dictionary.Get("Portugal"), _License.Dictionary.Get("Spain")})
            ' The country box only offers these translated names as suggestions; any typed text is
            ' still sent.
            tbCountry.AutoCompleteCustomSource = autoCompleteCustomSource
            btCancel.Text = _License.Dictionary.Get("Cancel")
            btSubmit.Text = _License.Dictionary.Get("Submit")

        Catch ex As Exception
            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Call Me.Close()

        End Try
        Me.ResumeLayout()

    End Sub

#End Region

#Region "Private"
    Private _License As obj_License
    ''' <summary>
    ''' Set while the form changes its own controls, so that change events do not run the validation
    ''' partway through.
    ''' </summary>
    Private _IsUpdating As Boolean = False
    Private Sub Me_Load(ByVal sender As Object,
                           ByVal e As System.EventArgs) Handles Me.Load
        Call Menu_ShowData()
    End Sub

    Private Sub btCancel_Click(sender As Object, e As EventArgs) Handles btCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Call Me.Close()
    End Sub

    Private Sub btSubmit_Click(sender As Object, e As EventArgs) Handles btSubmit.Click
        Try
            Dim iUsage = cbUsage.Text
            ' The first usage entry counts as no choice and is sent empty.
            If iUsage = cbUsage.Items(0) Then
                iUsage = ""
            End If

            ' The app parameter is the lower-cased product name followed by the major version, so
            ' product "Foo" at version 3.2 gives "foo3". Each user field is URL-escaped. The
            ' request is only opened through the system, and nothing here waits for an answer.
            System.Diagnostics.Process.Start(_License.AppInfo.RemoteVersionLicenses() & "action.php?a=e&app=" & _License.AppInfo.AssemblyInfo.ProductName.ToLower &
                                             _License.AppInfo.AssemblyInfo.Version.Major.ToString &
                                             "&email=" & Uri.EscapeDataString(tbEmail.Text) &
                                             "&name=" & Uri.EscapeDataString(tbName.Text) &
                                             "&company=" & Uri.EscapeDataString(tbCompany.Text) &
                                             "&usage=" & Uri.EscapeDataString(iUsage) &
                                             "&country=" & Uri.EscapeDataString(tbCountry.Text) &
                                             "&vi=" & _License.AppInfo.DiskVolume)
            ' DialogResult is set only after Process.Start returns. If it throws, the form stays
            ' open with the entered data.
            Me.DialogResult = DialogResult.OK
            Call Me.Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try

    End Sub

    ''' <summary>
    ''' Show module data to menu
    ''' </summary>
    Private Sub Menu_ShowData()

        Try
            ' Setting SelectedIndex raises SelectedIndexChanged, which calls Menu_CheckData. The
            ' flag makes that call do nothing.
            _IsUpdating = True

            cbUsage.SelectedIndex = 0

        Catch ex As Exception
            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try
        _IsUpdating = False

        ' Validation runs once explicitly after the flag is cleared, so Submit starts disabled
        ' until the e-mail is accepted.
        Call Menu_CheckData()

    End Sub

    ''' <summary>
    ''' Check data validity and change menu consequently
    ''' </summary>
    Private Sub Menu_CheckData()
        If _IsUpdating = False Then
            Dim iErrCount As Integer = 0
            Try
                _IsUpdating = True
                If Not obj_Mail.ValidateMailAddress(tbEmail.Text) Then
                    iErrCount += 1
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' A failing validation counts as an error, so Submit is disabled.
                iErrCount += 1

            End Try

            btSubmit.Enabled = iErrCount = 0
            _IsUpdating = False
        End If
    End Sub

    ''' <summary>
    ''' Every edit to any field, or a new usage choice, runs the validation again.
    ''' </summary>
    Private Sub Text_Changed(sender As Object, e As EventArgs) Handles tbEmail.TextChanged, tbName.TextChanged, tbCompany.TextChanged, tbCountry.TextChanged, cbUsage.SelectedIndexChanged
        Call Menu_CheckData()
    End Sub
#End Region


End Class
