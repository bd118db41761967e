' Dialog for editing a single extension string, which is accepted only if it passes the file-name
' check. The constructor copies the inputs and sets the captions. Load puts the value into the
' text box and then validates it. Every later edit revalidates, turning the label red and
' disabling OK on failure. The caller reads the result through Data. The _IsUpdating flag keeps
' validation from running while the form fills its own controls.
Imports torleRex

Friend NotInheritable Class wf_Options_EditExtension

    Private _d As String

    Private _PlugIn As obj_PlugIn

    ''' <summary>
    ''' While True, Menu_CheckData returns False at once and the TextChanged handler skips
    ''' validation, so filling the box from code never overwrites _d.
    ''' </summary>
    Private _IsUpdating As Boolean

    Private _Extensions As List(Of String)

    ''' <summary>
    ''' Holds the constructor value until the first check. After that it holds the last text that
    ''' was checked, which can be edited text even when the dialog is cancelled.
    ''' </summary>
    Friend ReadOnly Property Data() As String
        Get
            Return _d
        End Get
    End Property


    ''' <summary>
    ''' A Nothing or empty ivExtensions leaves _Extensions as an empty list rather than Nothing.
    ''' </summary>
    Friend Sub New(ByVal ivPlugIn As obj_PlugIn, ByVal ivData As String, ByVal ivExtensions As List(Of String))
        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        _IsUpdating = True

        Try
            _IsUpdating = True
            InitializeComponent()
            Me.SuspendLayout()
            _PlugIn = ivPlugIn
            _d = ivData
            _Extensions = New List(Of String)
            If ivExtensions IsNot Nothing Then
                If ivExtensions.Count > 0 Then
                    _Extensions.AddRange(ivExtensions)
                End If
            End If


            Me.Text = _PlugIn.d.Get("Edit Extension")
            btOK.Text = _PlugIn.d.Get("OK")
            btCancel.Text = _PlugIn.d.Get("Cancel")

            gbExtension.Text = _PlugIn.d.Get("Extension")
            lbExtension.Text = _PlugIn.d.Get("Extension")

        Catch ex As Exception
            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        ' These two lines sit after the Try block, so even if setup throws, layout resumes and
        ' validation is no longer blocked.
        Me.ResumeLayout()
        _IsUpdating = False
    End Sub

#Region "Form"

    Private Sub Me_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Menu_ShowData()
    End Sub

    Private Sub Me_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing


    End Sub

    Private Sub Me_HelpRequested(ByVal sender As System.Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        RequestHelp()
    End Sub

    Private Sub Me_HelpButtonClicked(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.HelpButtonClicked
        ' Cancelling the event stops the form from entering its help-cursor mode, and the help
        ' page opens instead.
        e.Cancel = True
        RequestHelp()
    End Sub

    Private Sub RequestHelp()
        Try
            ' Builds the page address from the plug-in's help base plus a fixed path and opens it
            ' with the system's default handler. Any failure only shows a message.
            System.Diagnostics.Process.Start(_PlugIn.AppInfo.RemoteVersionHelp() & "system/options.php")
        Catch ex As Exception
            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

#End Region

#Region "Button"

    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
        ' A failed check leaves the dialog open with OK disabled and the label red.
        If Menu_CheckData() Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

#End Region

#Region "Procedures"
    Private Sub Menu_ShowData()
        Try
            _IsUpdating = True
            ' Setting Text raises TextChanged, and the flag makes that handler skip. The flag is
            ' then cleared so the check below actually runs.
            tbExtension.Text = _d
        Catch ex As Exception
            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        _IsUpdating = False
        Menu_CheckData()
    End Sub

    Private Function Menu_CheckData() As Boolean
        ' rc counts failures, and an exception also counts as one. For example, an invalid name
        ' gives rc = 1, so OK is disabled and the function returns False.
        Dim rc As Integer = 0

        Try
            ' This early return also skips the btOK.Enabled update, so the button keeps its
            ' previous state.
            If _IsUpdating Then Return False

            _d = tbExtension.Text
            ' The colour is reset first so that text which has been corrected loses its red mark.
            lbExtension.ForeColor = SystemColors.ControlText
            If Not lib_IO.IsValidFileName(_d) Then
                lbExtension.ForeColor = Color.Red
                rc += 1
            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            rc += 1
        End Try

        btOK.Enabled = (rc = 0)
        Return (rc = 0)

    End Function

    ''' <summary>
    ''' Despite its name, this handles tbExtension, revalidating on every keystroke.
    ''' </summary>
    Private Sub tbName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbExtension.TextChanged
        If _IsUpdating Then Return
        Menu_CheckData()
    End Sub

    Private Sub numShrinkage_ValueChanged(sender As Object, e As EventArgs)
        If _IsUpdating Then Return
        Menu_CheckData()
    End Sub

#End Region

End Class
