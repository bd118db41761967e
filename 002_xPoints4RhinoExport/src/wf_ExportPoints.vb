' Edits a working cp_IOPoints built from the caller's data. The constructor fills labels, combo
' items and numeric ranges while _IsUpdating is raised, so the change handlers stay idle. Load
' then calls Menu_ShowData, which pushes _d into the controls. Every text, combo, numeric or
' list-selection change runs Menu_CheckData, which writes the controls back into _d, colours
' failing fields red and enables OK and Save As only at zero errors. The Content buttons change
' _d.Content directly, rebuild the list and recheck, while the template items replace _d as a
' whole and redisplay it.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports torleRex.lib_Forms
Imports torleRex.lib_Convert
Imports torleRex.lib_IO
Imports torleRex.lib_Math
Imports lanbeRex
Imports lanbeRex.lib_Rhino
Imports Rhino.UI
Imports Rhino.DocObjects
Imports xPoints4Rhino_Common

''' <summary>
''' Dialog that edits a cp_IOPoints for the export: the Content sections and the fields
''' exportPoints reads. Menu_ShowData loads the controls from _d. Menu_CheckData writes the controls
''' back into _d on every change. It enables OK and Save As only when it counts no errors.
''' </summary>
Friend NotInheritable Class wf_ExportPoints

    ''' <summary>
    ''' The working object every handler reads and writes. Open and Defaults replace it with a new
    ''' instance rather than editing it in place.
    ''' </summary>
    Private _d As cp_IOPoints

    ''' <summary>
    ''' Returns the live _d. After Cancel it still holds whatever the controls wrote into it, so the
    ''' caller must decide by DialogResult whether to use it.
    ''' </summary>
    Friend ReadOnly Property Data As cp_IOPoints
        Get
            Return _d
        End Get
    End Property

    ''' <summary>
    ''' If any setup step throws, the message is shown and construction still completes. The form
    ''' can then open with some labels or ranges left at their designer values.
    ''' </summary>
    Friend Sub New(ByVal ivData As cp_IOPoints)

        Try

            ' Raised before InitializeComponent and the range setup below, so the Changed
            ' handlers do not run Menu_CheckData on combos that have no selection yet.
            _IsUpdating = True

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.

            Me.SuspendLayout()

            ' The dialog edits this new instance built from ivData. Data hands it to the caller
            ' after closing.
            Me._d = New cp_IOPoints(ivData)

            ' Starts from the position that Me_FormClosing last stored under the same key.
            ' FormToScreen is given the form size as well.
            Me.Location = FormToScreen(CType(lib_CommonSettings.GetSetting("wf_Options_DefaultLocation"), Point), Me.Size)

            Me.Text = MyPlugin.d.Get("Export 3D Points")

            Me.btOK.Text = MyPlugin.d.Get("OK")
            Me.btCancel.Text = MyPlugin.d.Get("Cancel")

            Me.tsmiTemplates.Text = MyPlugin.d.Get("Templates")
            Me.tsmiTemplatesOpen.Text = MyPlugin.d.Get("Open")
            Me.tsmiTemplatesSaveAs.Text = MyPlugin.d.Get("Save As")
            Me.tsmiTemplatesDefaults.Text = MyPlugin.d.Get("Default")

            Me.tpFileFormat.Text = MyPlugin.d.Get("File Format")
            Me.tpPreWrite.Text = MyPlugin.d.Get("Pre Write")

            Me.gbContent.Text = MyPlugin.d.Get("Content")
            Me.chContent_Name.Text = MyPlugin.d.Get("Name")
            Me.chContent_Type.Text = MyPlugin.d.Get("Type")
            Me.tsContent_Add.Text = MyPlugin.d.Get("Add")
            Me.tsContent_Edit.Text = MyPlugin.d.Get("Edit")
            Me.tsContent_Delete.Text = MyPlugin.d.Get("Delete")
            Me.tsContent_Up.Text = MyPlugin.d.Get("Up")
            Me.tsContent_Down.Text = MyPlugin.d.Get("Down")

            Me.gbUnits.Text = MyPlugin.d.Get("Units")
            Me.lbUnitsCoordinates.Text = MyPlugin.d.Get("Coordinates")
            ' This combo and cbCoordinatesMethod keep their items in the order of their *_Values
            ' arrays and unsorted. Menu_CheckData maps SelectedIndex straight back into those
            ' arrays.
            Me.cbUnitsCoordinates.Items.Clear()
            For I = 0 To _d.UnitsCoordinates_Values.Length - 1
                Me.cbUnitsCoordinates.Items.Add(_d.UnitsCoordinates_Values(I).Local)
            Next I
            Me.lbDecimalSeparator.Text = MyPlugin.d.Get("Decimal Separator")
            ' Only one character can be typed. Menu_CheckData still rejects an empty or
            ' white-space separator.
            Me.tbDecimalSeparator.MaxLength = 1
            Me.lbDecimalResolution.Text = MyPlugin.d.Get("Decimal Resolution")
            ' Whole numbers only, matching the Integer DecimalResolution that Menu_CheckData fills
            ' from this control.
            Me.numDecimalResolution.DecimalPlaces = 0
            Me.numDecimalResolution.Increment = 1
            Me.numDecimalResolution.Minimum = 0
            ' A Double holds 15 significant decimal digits.
            Me.numDecimalResolution.Maximum = 15

            Me.gbTransform.Text = MyPlugin.d.Get("Transform")
            Me.lbTransladationX.Text = MyPlugin.d.Get("X")
            Me.lbTransladationY.Text = MyPlugin.d.Get("Y")
            Me.lbTransladationZ.Text = MyPlugin.d.Get("Z")
            Me.lbTransladation.Text = MyPlugin.d.Get("Transladation")
            ' Minimum and Maximum span the whole Decimal range, so any offset a Decimal can hold
            ' is accepted. The same setup repeats for Y, Z and the three rotation fields.
            Me.numTransladationX.DecimalPlaces = 4
            Me.numTransladationX.Increment = 1
            Me.numTransladationX.Minimum = Decimal.MinValue
            Me.numTransladationX.Maximum = Decimal.MaxValue
            Me.numTransladationY.DecimalPlaces = 4
            Me.numTransladationY.Increment = 1
            Me.numTransladationY.Minimum = Decimal.MinValue
            Me.numTransladationY.Maximum = Decimal.MaxValue
            Me.numTransladationZ.DecimalPlaces = 4
            Me.numTransladationZ.Increment = 1
            Me.numTransladationZ.Minimum = Decimal.MinValue
            Me.numTransladationZ.Maximum = Decimal.MaxValue
            Me.lbRotate3dX.Text = MyPlugin.d.Get("∠X")
            Me.lbRotate3dY.Text = MyPlugin.d.Get("∠Y")
            Me.lbRotate3dZ.Text = MyPlugin.d.Get("∠Z")
            Me.lbRotate3d.Text = MyPlugin.d.Get("Rotate 3D")
            ' No wrap to a single turn is applied, so an angle such as 720 is kept as entered.
            Me.numRotate3dX.DecimalPlaces = 4
            Me.numRotate3dX.Increment = 1
            Me.numRotate3dX.Minimum = Decimal.MinValue
            Me.numRotate3dX.Maximum = Decimal.MaxValue
            Me.numRotate3dY.DecimalPlaces = 4
            Me.numRotate3dY.Increment = 1
            Me.numRotate3dY.Minimum = Decimal.MinValue
            Me.numRotate3dY.Maximum = Decimal.MaxValue
            Me.numRotate3dZ.DecimalPlaces = 4
            Me.numRotate3dZ.Increment = 1
            Me.numRotate3dZ.Minimum = Decimal.MinValue
            Me.numRotate3dZ.Maximum = Decimal.MaxValue

            Me.gbObjects.Text = MyPlugin.d.Get("Objects")
            Me.lbTolerance.Text = MyPlugin.d.Get("Tolerance")
            Me.numTolerance.DecimalPlaces = 4
            Me.numTolerance.Increment = 1
            ' 2.220446049250313E-16 is the Double machine epsilon, so zero or a negative value
            ' cannot be entered.
            DecimalTryParse(2.220446049250313E-16, numTolerance.Minimum)
            Me.numTolerance.Maximum = Decimal.MaxValue
            Me.lbCoordinatesMethod.Text = MyPlugin.d.Get("Coordinates Method")
            Me.cbCoordinatesMethod.Items.Clear()
            For I = 0 To _d.CoordinatesMethod_Values.Length - 1
                Me.cbCoordinatesMethod.Items.Add(_d.CoordinatesMethod_Values(I).Local)
            Next I
            Me.lbDistanceBetweenCoordinates.Text = MyPlugin.d.Get("Distance Between Coordinates")
            Me.numDistanceBetweenCoordinates.DecimalPlaces = 4
            Me.numDistanceBetweenCoordinates.Increment = 1
            ' Same lower bound as the tolerance.
            DecimalTryParse(2.220446049250313E-16, numDistanceBetweenCoordinates.Minimum)
            Me.numDistanceBetweenCoordinates.Maximum = Decimal.MaxValue
            Me.lbLayerNormals.Text = MyPlugin.d.Get("Layer Normals")
            Me.lbLayerThickness.Text = MyPlugin.d.Get("Layer Thickness")
            Me.lbLayerMagnet.Text = MyPlugin.d.Get("Layer Magnet")

        Catch ex As Exception

            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try

        ' Placed outside the Try, so layout resumes and the handlers are re-armed even after a
        ' failed setup.
        Me.ResumeLayout()
        _IsUpdating = False

    End Sub

    ''' <summary>
    ''' Re-entry guard: while it is True, Menu_CheckData returns at once. Its False initializer runs
    ''' before the constructor body, so the True set at the start of New is not overwritten.
    ''' Menu_ShowData, ContentList_Show and Menu_CheckData itself also raise it while they work.
    ''' </summary>
    Private _IsUpdating As Boolean = False

    ''' <summary>
    ''' The controls are filled on Load, after all constructor setup. Menu_ShowData ends with a full
    ''' Menu_CheckData when the load succeeds, so OK and Save As start in the correct state.
    ''' </summary>
    Private Sub Me_Load(sender As Object, e As EventArgs) Handles Me.Load

        Menu_ShowData()

    End Sub

    Private Sub Me_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' Runs on every close, whether by OK, Cancel or the title-bar button, so the next dialog
        ' starts where this one was.
        lib_CommonSettings.SetSetting("wf_Options_DefaultLocation", Me.Location)
        lib_CommonSettings.Save()

    End Sub

    Private Sub Me_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested

        RequestHelp()

    End Sub

    Private Sub Me_HelpButtonClicked(sender As Object, e As CancelEventArgs) Handles Me.HelpButtonClicked

        ' Cancelling stops WinForms from entering its context-help cursor mode, so the click goes
        ' straight to the web help.
        e.Cancel = True

        RequestHelp()

    End Sub

    Private Sub RequestHelp()

        Try

            ' The URL is RemoteVersionHelp plus a fixed relative page and is opened through the
            ' shell. If the start fails, only a message box is shown.
            Process.Start(MyPlugin.AppInfo.RemoteVersionHelp() & "io/export.php")

        Catch ex As Exception

            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try

    End Sub

#Region "Commons: Menu"

    ''' <summary>
    ''' Reads the chosen XML file as UTF-8 and parses it into ioPts. It then replaces _d with a new
    ''' cp_IOPoints built from the parsed template and redisplays. Cancelling the file dialog or
    ''' failing to parse jumps to FINE and leaves _d as it was.
    ''' </summary>
    Private Sub tsmiTemplatesOpen_Click(sender As Object, e As EventArgs) Handles tsmiTemplatesOpen.Click

        Dim fiXML As FileInfo
        Dim ioPts As cp_IOPoints = Nothing
        Dim ofdXML As OpenFileDialog = Nothing

        Try

            ofdXML = New OpenFileDialog

            ofdXML.Title = MyPlugin.d.Get("Open Template")
            ofdXML.InitialDirectory = MyPlugin.AppInfo.AssemblyInfo.DirectoryPath
            Dim Filter As String = MyPlugin.d.Get("Extensible Markup Language") & " (*.xml)|*.xml|"
            Filter &= MyPlugin.d.Get("All files") & " (*.*)|*.*"
            ofdXML.Filter = Filter
            ofdXML.FilterIndex = 0
            ofdXML.Multiselect = False

            If ofdXML.ShowDialog = DialogResult.OK Then

                fiXML = New FileInfo(ofdXML.FileName)

                If fiXML.Exists Then

                    Dim ErrMsg As String = Nothing
                    ' ReadTextFile reports failure through ErrMsg instead of throwing. A
                    ' non-Nothing message is turned into an exception so that the single Catch
                    ' shows it.
                    Dim Value As String = ReadTextFile(fiXML.FullName, Encoding.UTF8, ErrMsg)
                    If ErrMsg IsNot Nothing Then Throw New Exception(ErrMsg)

                    If cp_IOPoints.ParseXML(Value, ioPts) = False Then

                        MessageBox.Show(MyPlugin.d.Get("Unable to read the file."), My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                        ' FINE is the last point inside the Try. Jumping there skips the
                        ' replacement of _d but still reaches the disposals after the Try.
                        GoTo FINE
                    End If

                End If

            Else

                GoTo FINE
            End If

            ' _d must not be ioPts itself, because ioPts is disposed at the end of this handler.
            Me._d = New cp_IOPoints(ioPts)
            Menu_ShowData()

FINE:
        Catch ex As Exception

            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try

        If ofdXML IsNot Nothing Then ofdXML.Dispose()
        ' The parsed template is disposed on every path, including after _d has been built from
        ' it.
        If ioPts IsNot Nothing Then ioPts.Dispose()

    End Sub

    ''' <summary>
    ''' Reachable only while Menu_CheckData last counted no errors, because it disables this item
    ''' otherwise. _d is serialised with ToXML and written as UTF-8. WriteTextFile returns an error
    ''' text rather than throwing, and that text is rethrown for the Catch.
    ''' </summary>
    Private Sub tsmiTemplatesSaveAs_Click(sender As Object, e As EventArgs) Handles tsmiTemplatesSaveAs.Click

        Dim fiXML As FileInfo
        Dim sfdXML As SaveFileDialog = Nothing

        Try

            sfdXML = New SaveFileDialog

            sfdXML.Title = MyPlugin.d.Get("Save Template")
            sfdXML.InitialDirectory = MyPlugin.AppInfo.AssemblyInfo.DirectoryPath
            Dim Filter As String = MyPlugin.d.Get("Extensible Markup Language") & " (*.xml)|*.xml|"
            Filter &= MyPlugin.d.Get("All files") & " (*.*)|*.*"
            sfdXML.Filter = Filter
            sfdXML.FilterIndex = 0

            If sfdXML.ShowDialog = DialogResult.OK Then

                Dim xmlV As String = _d.ToXML(8)

                fiXML = New FileInfo(sfdXML.FileName)
                If fiXML.Exists Then fiXML.Delete()

                Dim ErrMsg As String = WriteTextFile(xmlV, fiXML.FullName, False, Encoding.UTF8)
                If ErrMsg IsNot Nothing Then Throw New Exception(ErrMsg)

            End If

        Catch ex As Exception

            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try

        If sfdXML IsNot Nothing Then sfdXML.Dispose()

    End Sub

    ''' <summary>
    ''' Replaces _d with the defaults and redisplays them. All current edits, including the Content
    ''' sections, are dropped without asking.
    ''' </summary>
    Private Sub tsmiTemplatesDefaults_Click(sender As Object, e As EventArgs) Handles tsmiTemplatesDefaults.Click

        _d = cp_IOPoints.DefaultProperties()
        Menu_ShowData()

    End Sub

    Private Sub btCancel_Click(sender As Object, e As EventArgs) Handles btCancel.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Both buttons carry a DialogResult from the designer. That result is what the caller reads
    ''' after ShowDialog; Close only ends the dialog.
    ''' </summary>
    Private Sub btOK_Click(sender As Object, e As EventArgs) Handles btOK.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Pushes every field of _d into its control while _IsUpdating is raised, so the change events
    ''' fired by each assignment do nothing. One Menu_CheckData then runs over the finished set. The
    ''' list is rebuilt with row 0 selected.
    ''' </summary>
    Private Sub Menu_ShowData()

        Dim Loaded As Boolean = False

        Try
            _IsUpdating = True

            ContentList_Show(0)
            ' A result of -1 clears the combo's selection. Menu_CheckData then fails on the index
            ' lookup and counts an error, which keeps OK disabled.
            Me.cbUnitsCoordinates.SelectedIndex = IndexOfLocalizeString(_d.UnitsCoordinates_Values, _d.UnitsCoordinates.ToString)
            Me.tbDecimalSeparator.Text = _d.DecimalSeparator
            ' Because Value is passed ByRef, VB assigns the property back after the call. A result
            ' outside the control's Minimum..Maximum makes that assignment throw, ending the load
            ' in the Catch.
            DecimalTryParse(_d.DecimalResolution, Me.numDecimalResolution.Value)
            DecimalTryParse(_d.Transladation.X, Me.numTransladationX.Value)
            DecimalTryParse(_d.Transladation.Y, Me.numTransladationY.Value)
            DecimalTryParse(_d.Transladation.Z, Me.numTransladationZ.Value)
            DecimalTryParse(_d.Rotation3D.X, Me.numRotate3dX.Value)
            DecimalTryParse(_d.Rotation3D.Y, Me.numRotate3dY.Value)
            DecimalTryParse(_d.Rotation3D.Z, Me.numRotate3dZ.Value)
            DecimalTryParse(_d.Tolerance, Me.numTolerance.Value)
            Me.cbCoordinatesMethod.SelectedIndex = IndexOfLocalizeString(_d.CoordinatesMethod_Values, _d.CoordinatesMethod.ToString)
            DecimalTryParse(_d.DistanceBetweenCoordinates, Me.numDistanceBetweenCoordinates.Value)
            Me.tbLayerNormals.Text = _d.LayerNormals
            Me.tbLayerThickness.Text = _d.LayerThickness
            Me.tbLayerMagnet.Text = _d.LayerMagnet
            Loaded = True

        Catch ex As Exception

            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try

        _IsUpdating = False

        ' After a failed load the controls past the failing field still hold earlier values, so
        ' they are not copied into _d and confirming stays blocked.
        If Not Loaded Then
            Me.tsmiTemplatesSaveAs.Enabled = False
            Me.btOK.Enabled = False
            Exit Sub
        End If

        Menu_CheckData()

    End Sub

    ''' <summary>
    ''' Copies each control back into _d and counts the problems. Each check first resets its label
    ''' colour and turns it red only on failure, so fixing a field clears the red on the next call.
    ''' An exception adds one error, and any fields written before it stay written.
    ''' </summary>
    Private Sub Menu_CheckData()

        If _IsUpdating Then Exit Sub
        Dim Errors As Integer = 0

        Try

            _IsUpdating = True


            ' ... - gbContent ---------------------------------------------------

            ' _d.Content is edited in place by the section buttons, so here it is only checked. An
            ' invalid section shows red; the list needs at least one Body section.
            For I = 0 To _d.Content.Count - 1
                ' Rows are matched to sections by index. Every handler that changes _d.Content
                ' rebuilds the list with ContentList_Show before calling this.
                If _d.Content(I).IsValid Then
                    Me.lvContent.Items(I).ForeColor = System.Drawing.SystemColors.ControlText
                Else
                    Me.lvContent.Items(I).ForeColor = System.Drawing.Color.Red
                End If
            Next I
            Me.gbContent.ForeColor = System.Drawing.SystemColors.ControlText
            If Not _d.Content.IsValid Then

                Me.gbContent.ForeColor = System.Drawing.Color.Red
                Errors += 1

            End If

            ' Edit and Delete need a selection, Up needs a row above it and Down needs one below.
            ' For example, with 3 sections and row 2 selected, Up is enabled and Down (2 < 2
            ' fails) is not.
            Dim lvIndex As Integer = ContentList_SelectedIndex()
            Me.tsContent_Edit.Enabled = lvIndex >= 0
            Me.tsContent_Delete.Enabled = lvIndex >= 0
            Me.tsContent_Up.Enabled = lvIndex > 0
            Me.tsContent_Down.Enabled = lvIndex >= 0 AndAlso lvIndex < _d.Content.Count - 1

            ' ... - gbUnits ----------------------------------------------------

            Dim E As String

            ' With no selection the index is -1, the lookup throws, and the Catch counts an error.
            E = _d.UnitsCoordinates_Values(Me.cbUnitsCoordinates.SelectedIndex).English
            ' TryParse writes the parsed unit straight into _d.UnitsCoordinates. A name that is
            ' not in Rhino.UnitSystem counts one error.
            If System.Enum.TryParse(Of Rhino.UnitSystem)(E, _d.UnitsCoordinates) = False Then Errors += 1

            _d.DecimalSeparator = Me.tbDecimalSeparator.Text
            Me.lbDecimalSeparator.ForeColor = System.Drawing.SystemColors.ControlText
            ' White space counts as missing, so a single space, which MaxLength 1 still allows, is
            ' flagged.
            If String.IsNullOrWhiteSpace(_d.DecimalSeparator) Then

                Me.lbDecimalSeparator.ForeColor = System.Drawing.Color.Red
                Errors += 1

            End If

            ' The control holds only whole numbers from 0 to 15, so the value passed on stays
            ' within that range.
            IntegerTryParse(Me.numDecimalResolution.Value, _d.DecimalResolution)

            ' ... - gbTransform ------------------------------------------------

            _d.Transladation = New XYZ(CDbl(Me.numTransladationX.Value), CDbl(Me.numTransladationY.Value), CDbl(Me.numTransladationZ.Value))
            If Not _d.Transladation.IsValid Then Errors += 1

            _d.Rotation3D = New XYZ(CDbl(Me.numRotate3dX.Value), CDbl(Me.numRotate3dY.Value), CDbl(Me.numRotate3dZ.Value))
            If Not _d.Rotation3D.IsValid Then Errors += 1

            ' ... - gbObjects --------------------------------------------------

            _d.Tolerance = CDbl(Me.numTolerance.Value)

            ' Uses the same SelectedIndex-to-array mapping as the units. The parsed method lands
            ' in _d.CoordinatesMethod before the Enabled state of the distance field is derived
            ' from it below.
            E = _d.CoordinatesMethod_Values(Me.cbCoordinatesMethod.SelectedIndex).English
            If System.Enum.TryParse(Of cp_IOPoints.eCoordinatesMethod)(E, _d.CoordinatesMethod) = False Then Errors += 1
            ' The distance is used only by the Uniform method.
            _d.DistanceBetweenCoordinates = CDbl(Me.numDistanceBetweenCoordinates.Value)
            ' Disabling the control does not stop its value being written into _d on the line
            ' above.
            Me.numDistanceBetweenCoordinates.Enabled = _d.CoordinatesMethod = cp_IOPoints.eCoordinatesMethod.Uniform

            ' exportPoints finds these layers as substrings of each object's layer path, so an
            ' empty name would match every layer: the names must be valid and not empty.
            _d.LayerNormals = Me.tbLayerNormals.Text
            Me.lbLayerNormals.ForeColor = System.Drawing.SystemColors.ControlText
            ' OrElse tests emptiness first, so Layer.IsValidName only sees non-empty text. Either
            ' failure turns the label red and counts once.
            If String.IsNullOrEmpty(_d.LayerNormals) OrElse Rhino.DocObjects.Layer.IsValidName(_d.LayerNormals) = False Then

                Me.lbLayerNormals.ForeColor = System.Drawing.Color.Red
                Errors += 1

            End If

            _d.LayerThickness = Me.tbLayerThickness.Text
            Me.lbLayerThickness.ForeColor = System.Drawing.SystemColors.ControlText
            If String.IsNullOrEmpty(_d.LayerThickness) OrElse Rhino.DocObjects.Layer.IsValidName(_d.LayerThickness) = False Then

                Me.lbLayerThickness.ForeColor = System.Drawing.Color.Red
                Errors += 1

            End If

            _d.LayerMagnet = Me.tbLayerMagnet.Text
            Me.lbLayerMagnet.ForeColor = System.Drawing.SystemColors.ControlText
            If String.IsNullOrEmpty(_d.LayerMagnet) OrElse Rhino.DocObjects.Layer.IsValidName(_d.LayerMagnet) = False Then

                Me.lbLayerMagnet.ForeColor = System.Drawing.Color.Red
                Errors += 1

            End If

        Catch ex As Exception

            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Errors += 1

        End Try

        ' Both actions depend on the same count. For example, one bad layer name plus an
        ' unparsable unit gives Errors = 2 and disables both.
        Me.tsmiTemplatesSaveAs.Enabled = Errors = 0
        Me.btOK.Enabled = Errors = 0

        _IsUpdating = False

    End Sub

#End Region

#Region "Content"

    ''' <summary>
    ''' Rebuilds the list from _d.Content, one row per section, and selects the row ivIndex.
    ''' </summary>
    Private Sub ContentList_Show(ByVal ivIndex As Integer)

        ' The list and _d.Content differ while rows are rebuilt, so the check waits until the end.
        Dim lvIsUpdating As Boolean = _IsUpdating
        ' The previous value is restored afterwards rather than cleared. A caller such as
        ' Menu_ShowData that had already raised it therefore keeps it raised.
        _IsUpdating = True

        Me.lvContent.Items.Clear()
        For I = 0 To _d.Content.Count - 1
            Dim lvItem As New ListViewItem(_d.Content(I).Name)
            lvItem.SubItems.Add(MyPlugin.d.Get(_d.Content(I).Type.ToString))
            Me.lvContent.Items.Add(lvItem)
        Next I
        ' An index out of range selects nothing, for example -1 after the last remaining section
        ' is deleted.
        If ivIndex >= 0 AndAlso ivIndex < Me.lvContent.Items.Count Then
            ' Selecting raises SelectedIndexChanged, but its Menu_CheckData returns at once here.
            ' The callers run their own check afterwards.
            Me.lvContent.Items(ivIndex).Selected = True
            Me.lvContent.Items(ivIndex).EnsureVisible()
        End If

        _IsUpdating = lvIsUpdating

    End Sub

    ''' <summary>
    ''' Returns -1 when nothing is selected. If several rows are selected, only the first one is
    ''' used.
    ''' </summary>
    Private Function ContentList_SelectedIndex() As Integer

        If Me.lvContent.SelectedIndices.Count = 0 Then Return -1
        Return Me.lvContent.SelectedIndices(0)

    End Function

    ''' <summary>
    ''' Opens the section editor on the section ivIndex, or on a new section when ivIndex is -1,
    ''' and takes its Data on OK.
    ''' </summary>
    Private Sub ContentItem_Edit(ByVal ivIndex As Integer)

        Dim fEdit As wf_ExportPoints_EditSection = Nothing

        Try

            ' A new section starts from an empty obj_ContentItem and is appended only on OK, so
            ' cancelling adds nothing.
            If ivIndex < 0 Then
                fEdit = New wf_ExportPoints_EditSection(New obj_ContentItem)
            Else
                ' On OK, this section's slot in _d.Content is replaced with fEdit.Data.
                fEdit = New wf_ExportPoints_EditSection(_d.Content(ivIndex))
            End If

            fEdit.ShowDialog()
            ' DialogResult is read after ShowDialog returns and before the Dispose below.
            If fEdit.DialogResult = DialogResult.OK Then

                If ivIndex < 0 Then
                    _d.Content.Add(fEdit.Data)
                    ' The index of the row just appended, so ContentList_Show selects the new
                    ' section.
                    ivIndex = _d.Content.Count - 1
                Else
                    _d.Content(ivIndex) = fEdit.Data
                End If
                ContentList_Show(ivIndex)
                Menu_CheckData()

            End If

        Catch ex As Exception

            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try

        If fEdit IsNot Nothing Then fEdit.Dispose()

    End Sub

    ''' <summary>
    ''' Swaps the selected section with its neighbour ivStep rows away (-1 up, +1 down).
    ''' </summary>
    Private Sub ContentItem_Move(ByVal ivStep As Integer)

        Dim lvIndex As Integer = ContentList_SelectedIndex()
        ' Moves out of range are ignored. For example, Up on row 0 gives 0 + -1 = -1, and Down on
        ' the last row gives Count; both are rejected.
        If lvIndex < 0 OrElse lvIndex + ivStep < 0 OrElse lvIndex + ivStep > _d.Content.Count - 1 Then Exit Sub

        Dim lvItem As obj_ContentItem = _d.Content(lvIndex)
        _d.Content(lvIndex) = _d.Content(lvIndex + ivStep)
        _d.Content(lvIndex + ivStep) = lvItem
        ' The selection follows the moved section to its new row.
        ContentList_Show(lvIndex + ivStep)
        Menu_CheckData()

    End Sub

    Private Sub tsContent_Add_Click(sender As Object, e As EventArgs) Handles tsContent_Add.Click

        ContentItem_Edit(-1)

    End Sub

    Private Sub tsContent_Edit_Click(sender As Object, e As EventArgs) Handles tsContent_Edit.Click

        If ContentList_SelectedIndex() >= 0 Then ContentItem_Edit(ContentList_SelectedIndex())

    End Sub

    Private Sub tsContent_Delete_Click(sender As Object, e As EventArgs) Handles tsContent_Delete.Click

        Dim lvIndex As Integer = ContentList_SelectedIndex()
        If lvIndex < 0 Then Exit Sub

        _d.Content.Remove(_d.Content(lvIndex))
        ' Keeps the selection on the same row, or on the new last row. For example, deleting row 3
        ' of 4 gives Min(3, 2) = 2.
        ContentList_Show(Math.Min(lvIndex, _d.Content.Count - 1))
        Menu_CheckData()

    End Sub

    Private Sub tsContent_Up_Click(sender As Object, e As EventArgs) Handles tsContent_Up.Click

        ContentItem_Move(-1)

    End Sub

    Private Sub tsContent_Down_Click(sender As Object, e As EventArgs) Handles tsContent_Down.Click

        ContentItem_Move(1)

    End Sub

    ''' <summary>
    ''' A selection change runs the whole check. That also recomputes which of Edit, Delete, Up and
    ''' Down are enabled.
    ''' </summary>
    Private Sub lvContent_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvContent.SelectedIndexChanged

        Menu_CheckData()

    End Sub

#End Region

#Region "General"

    ''' <summary>
    ''' Both combos share one handler, and each change rewrites all of _d from the controls.
    ''' </summary>
    Private Sub UnitsComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbUnitsCoordinates.SelectedIndexChanged, cbCoordinatesMethod.SelectedIndexChanged

        Menu_CheckData()

    End Sub

    Private Sub TextBox_TextChanged(sender As Object, e As EventArgs) Handles tbDecimalSeparator.TextChanged, tbLayerNormals.TextChanged, tbLayerThickness.TextChanged, tbLayerMagnet.TextChanged

        Menu_CheckData()

    End Sub

    ''' <summary>
    ''' ValueChanged also fires when Menu_ShowData or the constructor sets a value. _IsUpdating
    ''' makes those calls return at once.
    ''' </summary>
    Private Sub NumericUpDown_ValueChanged(sender As Object, e As EventArgs) Handles numDecimalResolution.ValueChanged, numTransladationX.ValueChanged, numTransladationY.ValueChanged, numTransladationZ.ValueChanged, numRotate3dX.ValueChanged, numRotate3dY.ValueChanged, numRotate3dZ.ValueChanged, numTolerance.ValueChanged, numDistanceBetweenCoordinates.ValueChanged

        Menu_CheckData()

    End Sub

#End Region

End Class
