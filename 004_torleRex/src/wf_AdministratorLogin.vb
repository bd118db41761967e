''' <summary>
''' Modal login dialog that captures a user name and password. OK copies both text boxes into the
''' read-only User and Password properties and closes with DialogResult.OK. Cancel closes with
''' DialogResult.Cancel without setting them, so callers should read them only after an OK result.
''' </summary>
Public NotInheritable Class wf_AdministratorLogin

    Private _User As String
    ReadOnly Property User As String
        Get
            Return _User
        End Get
    End Property

    Private _Password As String
    ReadOnly Property Password As String
        Get
            Return _Password
        End Get
    End Property

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub Me_Shown(sender As Object, e As System.EventArgs) Handles MyBase.Shown

    End Sub

    Private Sub OK_Click(sender As Object, e As System.EventArgs) Handles btOK.Click

        _User = tbUsername.Text
        _Password = tbPassword.Text

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub Cancel_Click(sender As Object, e As System.EventArgs) Handles btCancel.Click

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

End Class
