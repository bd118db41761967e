' Shows a modal dialog for editing one content item (a section): its name, its type and three
' multi-line code blocks. The constructor fills the captions with localized text, the Load handler
' fills the controls, and every later edit goes through Menu_CheckData. Menu_CheckData writes all
' control values back into _d, rearranges the layout for the selected type, validates the item and
' enables OK only when it is valid. _IsUpdating blocks this write-back while the controls are
' being filled by code.
Imports Rhino.UI
Imports System.Drawing
Imports torleRex.lib_Convert
Imports lanbeRex.lib_Rhino
Imports xPoints4Rhino_Common.obj_ContentItem

Partial Friend Class wf_ExportPoints_EditSection

    ''' <summary>
    ''' Content item data
    ''' </summary>
    ''' <returns></returns>
    Friend ReadOnly Property Data() As xPoints4Rhino_Common.obj_ContentItem
        Get
            Return _d
        End Get
    End Property
    ''' <summary>
    ''' Holds the item being edited, built from the constructor argument. Because each edit is
    ''' written here straight away, it can hold edits even after the dialog is cancelled, so callers
    ''' should check DialogResult.
    ''' </summary>
    Private _d As xPoints4Rhino_Common.obj_ContentItem

    ''' <summary>
    ''' True while controls are filled by code. The change handlers skip validation then, and
    ''' Menu_CheckData returns False without touching OK.
    ''' </summary>
    Private _IsUpdating As Boolean

    ''' <summary>
    ''' Dialog constructor
    ''' </summary>
    Friend Sub New(ByVal ivData As xPoints4Rhino_Common.obj_ContentItem)
        ' Set before InitializeComponent so change events raised while the designer builds the
        ' controls do not reach Menu_CheckData before _d exists.
        _IsUpdating = True
        Try
            ' Dieser Aufruf ist für den Designer erforderlich.
            _IsUpdating = True
            InitializeComponent()

            ' Fügen Sie Code zur Initialisierung nach dem Aufruf von InitializeComponent hinzu.
            Me.SuspendLayout()

            _d = New xPoints4Rhino_Common.obj_ContentItem(ivData)
            Me.Text = xPoints4Rhino_Common._Declares.MyPlugin.d.Get("Edit Section")

            btOK.Text = xPoints4Rhino_Common._Declares.MyPlugin.d.Get("OK")
            btCancel.Text = xPoints4Rhino_Common._Declares.MyPlugin.d.Get("Cancel")

            gbProperties.Text = xPoints4Rhino_Common._Declares.MyPlugin.d.Get("Properties")
            lbName.Text = xPoints4Rhino_Common._Declares.MyPlugin.d.Get("Name")
            lbType.Text = xPoints4Rhino_Common._Declares.MyPlugin.d.Get("Type")

            cbType.Items.Clear()
            For i As Int32 = 0 To (_d.Type_Values.Length - 1) Step 1
                cbType.Items.Add((_d.Type_Values(i).Local))
            Next

            gbOnObjectStart.Text = xPoints4Rhino_Common._Declares.MyPlugin.d.Get("On Object Start")
            gbOnCoordinate.Text = xPoints4Rhino_Common._Declares.MyPlugin.d.Get("On Coordinate")
            gbOnObjectEnd.Text = xPoints4Rhino_Common._Declares.MyPlugin.d.Get("On Object End")

        Catch ex As Exception
            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        Me.ResumeLayout()
        _IsUpdating = False
    End Sub

    ''' <summary>
    ''' Show current values
    ''' </summary>
    Private Sub Me_Load(sender As Object, e As EventArgs) Handles Me.Load
        Menu_ShowData()
    End Sub

    Private Sub Me_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        'No code required
    End Sub

    ''' <summary>
    ''' Show help for current selection
    ''' </summary>
    Private Sub Me_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
        RequestHelp()
    End Sub

    Private Sub Me_HelpButtonClicked(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.HelpButtonClicked
        ' Cancelling stops the standard help-cursor mode, so the title-bar help button opens the
        ' page directly.
        e.Cancel = True
        RequestHelp()
    End Sub

    Private Sub RequestHelp()
        Try
            ' Opens the plugin's remote help page for export in the default handler; a failure is
            ' only reported.
            Diagnostics.Process.Start(xPoints4Rhino_Common._Declares.MyPlugin.AppInfo.RemoteVersionHelp & "io/export.php")
        Catch ex As Exception
            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub btCancel_Click(sender As Object, e As EventArgs) Handles btCancel.Click
        ' Exit dialogue
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' Closes only if a final check passes, so OK cannot succeed on invalid data even if its
    ''' enabled state is stale.
    ''' </summary>
    Private Sub btOK_Click(sender As Object, e As EventArgs) Handles btOK.Click
        ' Exit dialogue
        If Menu_CheckData() = True Then
            DialogResult = System.Windows.Forms.DialogResult.OK
            Close()
        End If
    End Sub

    ''' <summary>
    ''' Display current values
    ''' </summary>
    Private Sub Menu_ShowData()
        Try
            ' Menu_CheckData copies every control into _d, so validating halfway through filling
            ' would overwrite fields that are not shown yet with empty text.
            _IsUpdating = True

            tbName.Text = _d.Name
            cbType.SelectedIndex = IndexOfLocalizeString(_d.Type_Values, _d.Type.ToString)

            tbOnObjectStart.Clear()
            tbOnObjectStart.Lines = ToStringArray(_d.OnObjectStart)
            tbOnCoordinate.Clear()
            tbOnCoordinate.Lines = ToStringArray(_d.OnCoordinate)
            tbOnObjectEnd.Clear()
            tbOnObjectEnd.Lines = ToStringArray(_d.OnObjectEnd)

        Catch ex As Exception
            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        ' Reset outside the Try so a failed fill does not leave the change handlers disabled for
        ' good.
        _IsUpdating = False

        ' Runs one check after filling to set the layout, the window size and the OK state for the
        ' loaded type.
        Menu_CheckData()
    End Sub

    ''' <summary>
    ''' Check data and force corrections
    ''' </summary>
    ''' <returns>No errors found</returns>
    Private Function Menu_CheckData() As Boolean
        Dim iError As Integer = 0
        Try
            If _IsUpdating = True Then Return False

            ' Set data
            _d.Name = tbName.Text
            ' Maps the selected localized entry back to its English name and parses that into the
            ' enum. With no selection, index -1 throws, and the Catch counts that as an error.
            If [Enum].TryParse(_d.Type_Values(cbType.SelectedIndex).English, _d.Type) = False Then iError += 1

            ' Body shows all three groups stacked at y = 90, 195 and 300 (105 px apart) in a 480
            ' px high window. Other types show only On Coordinate, moved up to y = 90, in a 270 px
            ' high window.
            If _d.Type = eSectionType.Body Then
                ' Move object elements
                gbOnObjectStart.Location = New Point(10, 90)
                gbOnObjectStart.Visible = True
                gbOnObjectStart.Enabled = True

                gbOnCoordinate.Location = New Point(10, 195)
                gbOnCoordinate.Visible = True
                gbOnCoordinate.Enabled = True

                gbOnObjectEnd.Location = New Point(10, 300)
                gbOnObjectEnd.Visible = True
                gbOnObjectEnd.Enabled = True

                Me.Size = New Size(365, 480)
            Else
                ' Remove object elements
                gbOnObjectStart.Visible = False
                gbOnObjectStart.Enabled = False

                gbOnCoordinate.Location = New Point(10, 90)
                gbOnCoordinate.Visible = True
                gbOnCoordinate.Enabled = True

                gbOnObjectEnd.Visible = False
                gbOnObjectEnd.Enabled = False

                Me.Size = New Size(365, 270)
            End If
            ' All three blocks are stored even when their groups are hidden, so switching the type
            ' does not discard their text.
            _d.OnObjectStart = ToStringCollection(tbOnObjectStart.Lines)
            _d.OnCoordinate = ToStringCollection(tbOnCoordinate.Lines)
            _d.OnObjectEnd = ToStringCollection(tbOnObjectEnd.Lines)

            ' Test invalid content
            If _d.IsValid() = False Then iError += 1

        Catch ex As Exception
            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            iError += 1
        End Try
        ' OK is enabled only when no step failed. This includes a type that does not parse, an
        ' invalid item or any exception.
        btOK.Enabled = iError = 0
        Return iError = 0
    End Function

    Private Sub tbName_TextChanged(sender As Object, e As EventArgs) Handles tbName.TextChanged
        If _IsUpdating = False Then
            Menu_CheckData()
        End If
    End Sub

    Private Sub cbType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbType.SelectedIndexChanged
        If _IsUpdating = False Then
            Menu_CheckData()
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all three code boxes, so every keystroke revalidates and rewrites _d.
    ''' </summary>
    Private Sub tbCode_TextChanged(sender As Object, e As EventArgs) Handles tbOnObjectEnd.TextChanged, tbOnObjectStart.TextChanged, tbOnCoordinate.TextChanged
        If _IsUpdating = False Then
            Menu_CheckData()
        End If
    End Sub

End Class
