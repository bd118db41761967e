' Provides a Windows Forms dialog for editing the settings that a point import uses, such as file
' format, units, column mapping, transform and output objects. The form keeps its own cp_IOPoints
' in _d. Menu_ShowData copies _d into the controls, and Menu_CheckData copies the controls back
' into _d, validates them and enables OK and Save As only when it counts no errors. Every control
' change handler calls Menu_CheckData, and the _IsUpdating flag makes those calls return at once
' while the constructor or Menu_ShowData is filling controls. The Templates menu replaces _d from
' an XML file or from defaults and writes _d to XML. The window position is read from the common
' settings on construction and written back when the form closes.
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

Friend NotInheritable Class wf_ImportPoints

    ''' <summary>
    ''' The settings being edited. The constructor builds it from the argument, and opening a
    ''' template or choosing Default replaces it, so other code must not hold a reference to an
    ''' earlier instance and expect it to follow the form.
    ''' </summary>
    Private _d As cp_IOPoints

    ''' <summary>
    ''' Returns _d as left by the last Menu_CheckData. That method assigns fields in order, so a
    ''' failure partway through leaves only the earlier fields updated.
    ''' </summary>
    Friend ReadOnly Property Data As cp_IOPoints
        Get
            Return _d
        End Get
    End Property

    ''' <summary>
    ''' Sets up localized texts, combo contents and numeric ranges. It does not load values into the
    ''' controls; Me_Load does that through Menu_ShowData.
    ''' </summary>
    Friend Sub New(ByVal ivData As cp_IOPoints)

        Try

            ' Raising the guard before InitializeComponent makes any change events fired while
            ' controls are being built hit the early exit in Menu_CheckData, which would otherwise
            ' read combos that have no items yet.
            _IsUpdating = True

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.

            Me.SuspendLayout()

            ' The form works on an instance built from ivData with New rather than on ivData
            ' itself.
            Me._d = New cp_IOPoints(ivData)

            ' Restores the position that Me_FormClosing stored, passing it through FormToScreen
            ' together with the form size.
            Me.Location = FormToScreen(CType(lib_CommonSettings.GetSetting("wf_Options_DefaultLocation"), Point), Me.Size)

            Me.Text = MyPlugin.d.Get("Import 3D Points")

            Me.btOK.Text = MyPlugin.d.Get("OK")
            Me.btCancel.Text = MyPlugin.d.Get("Cancel")

            Me.tsmiTemplates.Text = MyPlugin.d.Get("Templates")
            Me.tsmiTemplatesOpen.Text = MyPlugin.d.Get("Open")
            Me.tsmiTemplatesSaveAs.Text = MyPlugin.d.Get("Save As")
            Me.tsmiTemplatesDefaults.Text = MyPlugin.d.Get("Default")

            'Inizializzazione delle pagine dei TAB
            Me.tpFileFormat.Text = MyPlugin.d.Get("File Format")
            Me.tpPostRead.Text = MyPlugin.d.Get("Post Read")

            'Inizializzazione del GroupBox
            Me.gbFormat.Text = MyPlugin.d.Get("Format")
            Me.lbFormat.Text = MyPlugin.d.Get("Format")
            ' Each combo gets the Local names in the same order as its *_Values array, so a
            ' SelectedIndex is also an index into that array. Menu_ShowData and Menu_CheckData
            ' both depend on this alignment.
            Me.cbFormat.Items.Clear()
            For I = 0 To _d.Format_Values.Length - 1
                Me.cbFormat.Items.Add(_d.Format_Values(I).Local)
            Next I
            Me.lbHeaderEnd.Text = MyPlugin.d.Get("Header End")
            Me.lbGeometryBreak.Text = MyPlugin.d.Get("Geometry Break")
            Me.lbLinesToIgnore.Text = MyPlugin.d.Get("Lines to Ignore")
            Me.lbDelimiterStart.Text = MyPlugin.d.Get("Delimiter Start")
            Me.lbDelimiterEnd.Text = MyPlugin.d.Get("Delimiter End")
            Me.lbDecimalSeparator.Text = MyPlugin.d.Get("Decimal Separator")
            ' The decimal separator is limited to one character here; Menu_CheckData rejects an
            ' empty or blank one.
            Me.tbDecimalSeparator.MaxLength = 1

            Me.gbUnits.Text = MyPlugin.d.Get("Units")
            Me.lbUnitsCoordinates.Text = MyPlugin.d.Get("Coordinates")
            Me.cbUnitsCoordinates.Items.Clear()
            For I = 0 To _d.UnitsCoordinates_Values.Length - 1
                Me.cbUnitsCoordinates.Items.Add(_d.UnitsCoordinates_Values(I).Local)
            Next I
            Me.lbUnitsDirection.Text = MyPlugin.d.Get("Direction")
            Me.cbUnitsDirection.Items.Clear()
            For I = 0 To _d.UnitsDirection_Values.Length - 1
                Me.cbUnitsDirection.Items.Add(_d.UnitsDirection_Values(I).Local)
            Next I
            ' cbAngleType is filled like the others, but it gets no label text here.
            Me.cbAngleType.Items.Clear()
            For I = 0 To _d.AngleType_Values.Length - 1
                Me.cbAngleType.Items.Add(_d.AngleType_Values(I).Local)
            Next I

            Me.gbValues.Text = MyPlugin.d.Get("Values")
            Me.lbValuesX.Text = MyPlugin.d.Get("X")
            Me.lbValuesY.Text = MyPlugin.d.Get("Y")
            Me.lbValuesZ.Text = MyPlugin.d.Get("Z")
            Me.lbValuesI.Text = MyPlugin.d.Get("I")
            Me.lbValuesJ.Text = MyPlugin.d.Get("J")
            Me.lbValuesK.Text = MyPlugin.d.Get("K")
            Me.lbValuesD.Text = MyPlugin.d.Get("D")
            Me.lbExplicitValues.Text = MyPlugin.d.Get("Explicit Values")

            ' Column numbers are whole, non-negative numbers with no practical upper limit at the
            ' control. Menu_CheckData converts them to integers with IntegerTryParse.
            Me.numColumnValuesX.DecimalPlaces = 0
            Me.numColumnValuesX.Increment = 1
            Me.numColumnValuesX.Minimum = 0
            Me.numColumnValuesX.Maximum = Decimal.MaxValue
            Me.numColumnValuesY.DecimalPlaces = 0
            Me.numColumnValuesY.Increment = 1
            Me.numColumnValuesY.Minimum = 0
            Me.numColumnValuesY.Maximum = Decimal.MaxValue
            Me.numColumnValuesZ.DecimalPlaces = 0
            Me.numColumnValuesZ.Increment = 1
            Me.numColumnValuesZ.Minimum = 0
            Me.numColumnValuesZ.Maximum = Decimal.MaxValue
            Me.numColumnValuesI.DecimalPlaces = 0
            Me.numColumnValuesI.Increment = 1
            Me.numColumnValuesI.Minimum = 0
            Me.numColumnValuesI.Maximum = Decimal.MaxValue
            Me.numColumnValuesJ.DecimalPlaces = 0
            Me.numColumnValuesJ.Increment = 1
            Me.numColumnValuesJ.Minimum = 0
            Me.numColumnValuesJ.Maximum = Decimal.MaxValue
            Me.numColumnValuesK.DecimalPlaces = 0
            Me.numColumnValuesK.Increment = 1
            Me.numColumnValuesK.Minimum = 0
            Me.numColumnValuesK.Maximum = Decimal.MaxValue
            Me.numColumnValuesD.DecimalPlaces = 0
            Me.numColumnValuesD.Increment = 1
            Me.numColumnValuesD.Minimum = 0
            Me.numColumnValuesD.Maximum = Decimal.MaxValue
            Me.lbColumnValues.Text = MyPlugin.d.Get("Column Values")
            Me.lbColumnSplitter.Text = MyPlugin.d.Get("DEC ASCII Column Splitter")
            ' The splitter is a character code from 1 to 255. Menu_CheckData shows its printable
            ' form or control name beside it in tbColumnSplitter.
            Me.numColumnSplitter.DecimalPlaces = 0
            Me.numColumnSplitter.Increment = 1
            Me.numColumnSplitter.Minimum = 1
            Me.numColumnSplitter.Maximum = 255

            Me.gbTransform.Text = MyPlugin.d.Get("Transform")
            Me.lbTransladationX.Text = MyPlugin.d.Get("X")
            Me.lbTransladationY.Text = MyPlugin.d.Get("Y")
            Me.lbTransladationZ.Text = MyPlugin.d.Get("Z")
            Me.lbTransladation.Text = MyPlugin.d.Get("Transladation")
            ' Translation offsets take four decimals over the whole Decimal range in either sign.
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
            ' Rotation angles use the same four-decimal, full-range setup as the translation.
            Me.lbRotate3dX.Text = MyPlugin.d.Get("∠X")
            Me.lbRotate3dY.Text = MyPlugin.d.Get("∠Y")
            Me.lbRotate3dZ.Text = MyPlugin.d.Get("∠Z")
            Me.lbRotate3d.Text = MyPlugin.d.Get("Rotate 3D")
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
            Me.lbOutputObject.Text = MyPlugin.d.Get("Output Object")
            Me.cbOutputObject.Items.Clear()
            For I = 0 To _d.OutputObject_Values.Length - 1
                Me.cbOutputObject.Items.Add(_d.OutputObject_Values(I).Local)
            Next I
            Me.lbTolerance.Text = MyPlugin.d.Get("Tolerance")
            Me.numTolerance.DecimalPlaces = 4
            Me.numTolerance.Increment = 1
            ' The double machine epsilon (2^-52) is converted to Decimal and used as the lower
            ' bound, so the tolerance cannot reach zero. With four decimal places this minimum
            ' displays as 0.0000.
            DecimalTryParse(2.220446049250313E-16, numTolerance.Minimum)
            Me.numTolerance.Maximum = Decimal.MaxValue
            Me.lbHairSize.Text = MyPlugin.d.Get("Hair Size")
            Me.numHairSize.DecimalPlaces = 4
            Me.numHairSize.Increment = 1
            ' Hair size gets the same strictly positive lower bound as the tolerance.
            DecimalTryParse(2.220446049250313E-16, numHairSize.Minimum)
            Me.numHairSize.Maximum = Decimal.MaxValue
            Me.lbLayerNormals.Text = MyPlugin.d.Get("Layer Normals")
            Me.lbLayerThickness.Text = MyPlugin.d.Get("Layer Thickness")

        Catch ex As Exception

            ' A failure here is reported, but the form is still created, with whatever setup had
            ' completed before the failure.
            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try

        ' These two lines are outside the Try so layout resumes and the guard is released even
        ' after an exception. Otherwise every later change event would be ignored.
        Me.ResumeLayout()
        _IsUpdating = False

    End Sub

    ''' <summary>
    ''' Re-entry guard shared by the constructor, Menu_ShowData and Menu_CheckData. While it is
    ''' True, change handlers do nothing, so programmatic control updates do not write half-loaded
    ''' values back into _d.
    ''' </summary>
    Private _IsUpdating As Boolean = False

    ''' <summary>
    ''' Fills the controls from _d once the form is loaded; Menu_ShowData ends by validating.
    ''' </summary>
    Private Sub Me_Load(sender As Object, e As EventArgs) Handles Me.Load

        Menu_ShowData()

    End Sub

    ''' <summary>
    ''' Saves the current position under the key the constructor reads and persists the settings, so
    ''' the next dialog opens in the same place.
    ''' </summary>
    Private Sub Me_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        lib_CommonSettings.SetSetting("wf_Options_DefaultLocation", Me.Location)
        lib_CommonSettings.Save()

    End Sub

    Private Sub Me_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested

        RequestHelp()

    End Sub

    ''' <summary>
    ''' Cancelling stops the title-bar Help button from switching into the help-cursor mode; the
    ''' page is opened directly instead.
    ''' </summary>
    Private Sub Me_HelpButtonClicked(sender As Object, e As CancelEventArgs) Handles Me.HelpButtonClicked

        e.Cancel = True

        RequestHelp()

    End Sub

    Private Sub RequestHelp()

        Try

            ' Builds the help address from RemoteVersionHelp plus the import page and hands it to
            ' the shell. Any failure, for example no handler for the address, is shown in a
            ' message box.
            Process.Start(MyPlugin.AppInfo.RemoteVersionHelp() & "io/import.php")

        Catch ex As Exception

            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try

    End Sub

#Region "Commons: Menu"

    ''' <summary>
    ''' Lets the user pick an XML template, reads it as UTF-8 and parses it with
    ''' cp_IOPoints.ParseXML. Only when parsing succeeds are _d and the controls replaced. A
    ''' cancelled dialog or a parse failure leaves _d unchanged.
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
                    Dim Value As String = ReadTextFile(fiXML.FullName, Encoding.UTF8, ErrMsg)
                    ' ReadTextFile reports failure through ErrMsg rather than by throwing, so it
                    ' is turned into an exception here to reach the shared error message.
                    If ErrMsg IsNot Nothing Then Throw New Exception(ErrMsg)

                    If cp_IOPoints.ParseXML(Value, ioPts) = False Then

                        MessageBox.Show(MyPlugin.d.Get("Unable to read the file."), My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                        ' Jumps to the end of the Try, skipping the replacement of _d, so the
                        ' current settings stay as they were.
                        GoTo FINE
                    End If

                End If

            Else

                GoTo FINE
            End If

            ' _d is built anew from the parsed object instead of keeping ioPts, because ioPts is
            ' disposed at the end of this method.
            Me._d = New cp_IOPoints(ioPts)
            Menu_ShowData()

FINE:
        Catch ex As Exception

            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try

        ' Disposal sits after the Try so it runs on every path, including the GoTo exits and
        ' caught exceptions.
        If ofdXML IsNot Nothing Then ofdXML.Dispose()
        If ioPts IsNot Nothing Then ioPts.Dispose()

    End Sub

    ''' <summary>
    ''' Writes the current _d to a UTF-8 XML file. This menu item is enabled only when
    ''' Menu_CheckData last counted zero errors, so only validated settings are saved.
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

                ' The XML is produced before anything touches the target file, so a serialization
                ' failure leaves an existing file in place.
                Dim xmlV As String = _d.ToXML(8)

                fiXML = New FileInfo(sfdXML.FileName)
                ' An existing file is deleted first, and then WriteTextFile writes the new text.
                ' Its error string is turned into an exception like in the open handler.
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
    ''' Replaces the settings with cp_IOPoints.DefaultProperties and refreshes every control through
    ''' Menu_ShowData.
    ''' </summary>
    Private Sub tsmiTemplatesDefaults_Click(sender As Object, e As EventArgs) Handles tsmiTemplatesDefaults.Click

        _d = cp_IOPoints.DefaultProperties()
        Menu_ShowData()

    End Sub

    ''' <summary>
    ''' Closes without any other action.
    ''' </summary>
    Private Sub btCancel_Click(sender As Object, e As EventArgs) Handles btCancel.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Closes the same way as Cancel; the edited values stay reachable through Data.
    ''' </summary>
    Private Sub btOK_Click(sender As Object, e As EventArgs) Handles btOK.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Copies every field of _d into its control. The guard is held during the copy so that each
    ''' control change does not trigger Menu_CheckData and copy partly loaded controls back into _d.
    ''' Validation then runs once at the end.
    ''' </summary>
    Private Sub Menu_ShowData()

        Dim Loaded As Boolean = False

        Try
            _IsUpdating = True

            ' IndexOfLocalizeString finds the position of the enum name in the *_Values array.
            ' Because of the order in which the constructor filled the combo, that position is
            ' also the combo index.
            Me.cbFormat.SelectedIndex = IndexOfLocalizeString(_d.Format_Values, _d.Format.ToString)
            Me.tbHeaderEnd.Text = _d.HeaderEnd
            Me.tbGeometryBreak.Text = _d.GeometryBreak
            Me.tbLinesToIgnore.Clear()
            ' Each entry of LinesToIgnore becomes one line of the multi-line text box.
            Me.tbLinesToIgnore.Lines = ToStringArray(_d.LinesToIgnore)
            Me.tbStartDelimiter.Text = _d.StartDelimiter
            Me.tbEndDelimiter.Text = _d.EndDelimiter
            Me.tbDecimalSeparator.Text = _d.DecimalSeparator
            Me.cbUnitsCoordinates.SelectedIndex = IndexOfLocalizeString(_d.UnitsCoordinates_Values, _d.UnitsCoordinates.ToString)
            Me.cbUnitsDirection.SelectedIndex = IndexOfLocalizeString(_d.UnitsDirection_Values, _d.UnitsDirection.ToString)
            Me.cbAngleType.SelectedIndex = IndexOfLocalizeString(_d.AngleType_Values, _d.AngleType.ToString)
            Me.tbExplicitValuesX.Text = _d.ExplicitValues(0)
            Me.tbExplicitValuesY.Text = _d.ExplicitValues(1)
            Me.tbExplicitValuesZ.Text = _d.ExplicitValues(2)
            Me.tbExplicitValuesI.Text = _d.ExplicitValues(3)
            Me.tbExplicitValuesJ.Text = _d.ExplicitValues(4)
            Me.tbExplicitValuesK.Text = _d.ExplicitValues(5)
            Me.tbExplicitValuesD.Text = _d.ExplicitValues(6)
            ' DecimalTryParse writes the converted value into each numeric control, which raises
            ' no validation while the guard is held.
            DecimalTryParse(_d.ColumnValues(0), Me.numColumnValuesX.Value)
            DecimalTryParse(_d.ColumnValues(1), Me.numColumnValuesY.Value)
            DecimalTryParse(_d.ColumnValues(2), Me.numColumnValuesZ.Value)
            DecimalTryParse(_d.ColumnValues(3), Me.numColumnValuesI.Value)
            DecimalTryParse(_d.ColumnValues(4), Me.numColumnValuesJ.Value)
            DecimalTryParse(_d.ColumnValues(5), Me.numColumnValuesK.Value)
            DecimalTryParse(_d.ColumnValues(6), Me.numColumnValuesD.Value)
            DecimalTryParse(_d.ASCIIColumnSplitter, Me.numColumnSplitter.Value)
            DecimalTryParse(_d.Transladation.X, Me.numTransladationX.Value)
            DecimalTryParse(_d.Transladation.Y, Me.numTransladationY.Value)
            DecimalTryParse(_d.Transladation.Z, Me.numTransladationZ.Value)
            DecimalTryParse(_d.Rotation3D.X, Me.numRotate3dX.Value)
            DecimalTryParse(_d.Rotation3D.Y, Me.numRotate3dY.Value)
            DecimalTryParse(_d.Rotation3D.Z, Me.numRotate3dZ.Value)
            Me.cbOutputObject.SelectedIndex = IndexOfLocalizeString(_d.OutputObject_Values, _d.OutputObject.ToString)
            DecimalTryParse(_d.Tolerance, Me.numTolerance.Value)
            DecimalTryParse(_d.HairSize, Me.numHairSize.Value)
            Me.tbLayerNormals.Text = _d.LayerNormals
            Me.tbLayerThickness.Text = _d.LayerThickness
            Loaded = True

        Catch ex As Exception

            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try

        ' The guard must be cleared before Menu_CheckData, which returns immediately while it is
        ' set.
        _IsUpdating = False

        ' After a failed load the controls past the failing field still hold earlier values, so
        ' they are not copied into _d and confirming stays blocked.
        If Not Loaded Then
            Me.tsmiTemplatesSaveAs.Enabled = False
            Me.btOK.Enabled = False
            Exit Sub
        End If

        ' Runs validation on the freshly loaded controls, which also sets the enabled state of OK,
        ' Save As, the angle combo and the panels.
        Menu_CheckData()

    End Sub

    ''' <summary>
    ''' Copies each control into _d and counts problems: an enum name that does not parse, a blank
    ''' decimal separator, an invalid translation or rotation, or an invalid non-empty layer name.
    ''' An exception also counts as one. OK and Save As are enabled only when the count is zero.
    ''' </summary>
    Private Sub Menu_CheckData()

        ' Skips the work while another method is filling controls, and also stops the nested
        ' change events caused by the label and text updates below.
        If _IsUpdating Then Exit Sub
        Dim Errors As Integer = 0

        Try

            _IsUpdating = True


            ' ... - gbFormat ----------------------------------------------------

            Dim E As String

            ' The selected index picks the entry in Format_Values, whose English text is parsed as
            ' an eDataFormat member. For example, an entry whose English text is Columns sets
            ' Format to eDataFormat.Columns, which later enables pnColumnValues. A SelectedIndex
            ' of -1 makes the array access throw, and the Catch counts it as an error.
            E = _d.Format_Values(Me.cbFormat.SelectedIndex).English
            If System.Enum.TryParse(Of cp_IOPoints.eDataFormat)(E, _d.Format) = False Then Errors += 1

            _d.HeaderEnd = Me.tbHeaderEnd.Text
            _d.GeometryBreak = Me.tbGeometryBreak.Text
            _d.LinesToIgnore = ToStringCollection(Me.tbLinesToIgnore.Lines)
            _d.StartDelimiter = Me.tbStartDelimiter.Text
            _d.EndDelimiter = Me.tbEndDelimiter.Text

            _d.DecimalSeparator = Me.tbDecimalSeparator.Text
            Me.lbDecimalSeparator.ForeColor = System.Drawing.SystemColors.ControlText
            ' Null, empty or whitespace-only separators turn the label red and block OK.
            If String.IsNullOrWhiteSpace(_d.DecimalSeparator) Then

                Me.lbDecimalSeparator.ForeColor = System.Drawing.Color.Red
                Errors += 1

            End If

            ' ... - gbUnits ----------------------------------------------------

            E = _d.UnitsCoordinates_Values(Me.cbUnitsCoordinates.SelectedIndex).English
            If System.Enum.TryParse(Of Rhino.UnitSystem)(E, _d.UnitsCoordinates) = False Then Errors += 1

            E = _d.UnitsDirection_Values(Me.cbUnitsDirection.SelectedIndex).English
            If System.Enum.TryParse(Of cp_IOPoints.eUnitsDirection)(E, _d.UnitsDirection) = False Then Errors += 1

            ' With IJK direction values there is no angle convention, so AngleType is forced to
            ' Unset and its combo is disabled. Any other direction parses the selected angle type.
            If _d.UnitsDirection = cp_IOPoints.eUnitsDirection.IJK Then

                _d.AngleType = cp_IOPoints.eAngleType.Unset
                Me.cbAngleType.Enabled = False

            Else

                E = _d.AngleType_Values(Me.cbAngleType.SelectedIndex).English
                If System.Enum.TryParse(Of cp_IOPoints.eAngleType)(E, _d.AngleType) = False Then Errors += 1
                Me.cbAngleType.Enabled = True

            End If

            ' The I, J and K labels name vector components for IJK and rotation angles about X, Y
            ' and Z for any other direction.
            If _d.UnitsDirection = cp_IOPoints.eUnitsDirection.IJK Then

                Me.lbValuesI.Text = MyPlugin.d.Get("I")
                Me.lbValuesJ.Text = MyPlugin.d.Get("J")
                Me.lbValuesK.Text = MyPlugin.d.Get("K")

            Else

                Me.lbValuesI.Text = MyPlugin.d.Get("∠X")
                Me.lbValuesJ.Text = MyPlugin.d.Get("∠Y")
                Me.lbValuesK.Text = MyPlugin.d.Get("∠Z")

            End If

            ' ... - gbValues ---------------------------------------------------

            _d.ExplicitValues(0) = Me.tbExplicitValuesX.Text
            _d.ExplicitValues(1) = Me.tbExplicitValuesY.Text
            _d.ExplicitValues(2) = Me.tbExplicitValuesZ.Text
            _d.ExplicitValues(3) = Me.tbExplicitValuesI.Text
            _d.ExplicitValues(4) = Me.tbExplicitValuesJ.Text
            _d.ExplicitValues(5) = Me.tbExplicitValuesK.Text
            _d.ExplicitValues(6) = Me.tbExplicitValuesD.Text

            ' Explicit values can be edited only when the format is Explicit.
            Me.pnExplicitValues.Enabled = _d.Format = cp_IOPoints.eDataFormat.Explicit

            ' The decimal column numbers are converted to integers into the matching ColumnValues
            ' slots; the order X, Y, Z, I, J, K, D matches indices 0 to 6 used in Menu_ShowData.
            IntegerTryParse(Me.numColumnValuesX.Value, _d.ColumnValues(0))
            IntegerTryParse(Me.numColumnValuesY.Value, _d.ColumnValues(1))
            IntegerTryParse(Me.numColumnValuesZ.Value, _d.ColumnValues(2))
            IntegerTryParse(Me.numColumnValuesI.Value, _d.ColumnValues(3))
            IntegerTryParse(Me.numColumnValuesJ.Value, _d.ColumnValues(4))
            IntegerTryParse(Me.numColumnValuesK.Value, _d.ColumnValues(5))
            IntegerTryParse(Me.numColumnValuesD.Value, _d.ColumnValues(6))

            IntegerTryParse(Me.numColumnSplitter.Value, _d.ASCIIColumnSplitter)
            ' Codes below 33 are not visible characters, so their ASCII control names are shown
            ' instead. For example, 9 shows TAB and 32 shows SPC.
            If numColumnSplitter.Value < 33 Then

                Select Case numColumnSplitter.Value
                    Case 0 : Me.tbColumnSplitter.Text = "NUL" ' 0x00 Null character
                    Case 1 : Me.tbColumnSplitter.Text = "SOH" ' 0x01 Start of Heading
                    Case 2 : Me.tbColumnSplitter.Text = "STX" ' 0x02 Start of Text
                    Case 3 : Me.tbColumnSplitter.Text = "ETX" ' 0x03 End of Text
                    Case 4 : Me.tbColumnSplitter.Text = "EOT" ' 0x04 End of Transmission
                    Case 5 : Me.tbColumnSplitter.Text = "ENQ" ' 0x05 Enquiry
                    Case 6 : Me.tbColumnSplitter.Text = "ACK" ' 0x06 Acknowledgment
                    Case 7 : Me.tbColumnSplitter.Text = "BEL" ' 0x07 Bell
                    Case 8 : Me.tbColumnSplitter.Text = "BS" ' 0x08 Backspace
                    Case 9 : Me.tbColumnSplitter.Text = "TAB" ' 0x09 Horizontal Tab
                    Case 10 : Me.tbColumnSplitter.Text = "LF" ' 0x0A Line feed
                    Case 11 : Me.tbColumnSplitter.Text = "VT" ' 0x0B Vertical Tab
                    Case 12 : Me.tbColumnSplitter.Text = "FF" ' 0x0C Form feed
                    Case 13 : Me.tbColumnSplitter.Text = "CR" ' 0x0D Carriage return
                    Case 14 : Me.tbColumnSplitter.Text = "SO" ' 0x0E Shift Out
                    Case 15 : Me.tbColumnSplitter.Text = "SI" ' 0x0F Shift In
                    Case 16 : Me.tbColumnSplitter.Text = "DLE" ' 0x10 Data Link Escape
                    Case 17 : Me.tbColumnSplitter.Text = "DC1" ' 0x11 Device Control 1 (XON)
                    Case 18 : Me.tbColumnSplitter.Text = "DC2" ' 0x12 Device Control 2
                    Case 19 : Me.tbColumnSplitter.Text = "DC3" ' 0x13 Device Control 3 (XOFF)
                    Case 20 : Me.tbColumnSplitter.Text = "DC4" ' 0x14 Device Control 4
                    Case 21 : Me.tbColumnSplitter.Text = "NAK" ' 0x15 Negative acknowledgment
                    Case 22 : Me.tbColumnSplitter.Text = "SYN" ' 0x16 Synchronous idle
                    Case 23 : Me.tbColumnSplitter.Text = "ETB" ' 0x17 End of Trans. Block
                    Case 24 : Me.tbColumnSplitter.Text = "CAN" ' 0x18 Cancel
                    Case 25 : Me.tbColumnSplitter.Text = "EM" ' 0x19 End of Medium
                    Case 26 : Me.tbColumnSplitter.Text = "SUB" ' 0x1A Substitute
                    Case 27 : Me.tbColumnSplitter.Text = "ESC" ' 0x1B Escape
                    Case 28 : Me.tbColumnSplitter.Text = "FS" ' 0x1C File Separator
                    Case 29 : Me.tbColumnSplitter.Text = "GS" ' 0x1D Group Separator
                    Case 30 : Me.tbColumnSplitter.Text = "RS" ' 0x1E Record Separator
                    Case 31 : Me.tbColumnSplitter.Text = "US" ' 0x1F Unit Separator
                    Case 32 : Me.tbColumnSplitter.Text = "SPC" ' 0x20  Space character

                End Select

            ElseIf numColumnSplitter.Value = 127 Then

                ' 127 is also a control character, so its name is shown.
                Me.tbColumnSplitter.Text = "DEL" ' 0x7F Delete

            Else

                ' Any other code is shown as the character itself. For example, 59 shows ; and 44
                ' shows ,.
                Me.tbColumnSplitter.Text = ChrW(CInt(numColumnSplitter.Value))

            End If

            ' Column numbers can be edited only when the format is Columns.
            Me.pnColumnValues.Enabled = _d.Format = cp_IOPoints.eDataFormat.Columns

            ' ... - gbTransform ------------------------------------------------

            _d.Transladation = New XYZ(CDbl(Me.numTransladationX.Value), CDbl(Me.numTransladationY.Value), CDbl(Me.numTransladationZ.Value))
            If Not _d.Transladation.IsValid Then Errors += 1

            _d.Rotation3D = New XYZ(CDbl(Me.numRotate3dX.Value), CDbl(Me.numRotate3dY.Value), CDbl(Me.numRotate3dZ.Value))
            If Not _d.Rotation3D.IsValid Then Errors += 1

            ' ... - gbObjects --------------------------------------------------

            E = _d.OutputObject_Values(Me.cbOutputObject.SelectedIndex).English
            If System.Enum.TryParse(Of cp_IOPoints.eOutputObject)(E, _d.OutputObject) = False Then Errors += 1
            ' Tolerance and hair size are taken as they are; their only limit is the positive
            ' minimum set in the constructor.
            _d.Tolerance = CDbl(Me.numTolerance.Value)
            _d.HairSize = CDbl(Me.numHairSize.Value)
            _d.LayerNormals = Me.tbLayerNormals.Text
            Me.lbLayerNormals.ForeColor = System.Drawing.SystemColors.ControlText
            ' An empty layer name is accepted; only a non-empty name is checked with
            ' Layer.IsValidName, and a rejected name turns the label red.
            If _d.LayerNormals IsNot Nothing AndAlso _d.LayerNormals.Length > 0 AndAlso Rhino.DocObjects.Layer.IsValidName(_d.LayerNormals) = False Then

                Me.lbLayerNormals.ForeColor = System.Drawing.Color.Red
                Errors += 1

            End If

            _d.LayerThickness = Me.tbLayerThickness.Text
            Me.lbLayerThickness.ForeColor = System.Drawing.SystemColors.ControlText
            ' The thickness layer name follows the same rule as the normals layer name.
            If _d.LayerThickness IsNot Nothing AndAlso _d.LayerThickness.Length > 0 AndAlso Rhino.DocObjects.Layer.IsValidName(_d.LayerThickness) = False Then

                Me.lbLayerThickness.ForeColor = System.Drawing.Color.Red
                Errors += 1

            End If

        Catch ex As Exception

            ' The exception is counted so that OK and Save As become disabled rather than left in
            ' their previous state.
            MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, My.Application.Info.CompanyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Errors += 1

        End Try

        ' Both actions follow the same zero-error rule.
        Me.tsmiTemplatesSaveAs.Enabled = Errors = 0
        Me.btOK.Enabled = Errors = 0

        _IsUpdating = False

    End Sub

#End Region

#Region "General"

    ''' <summary>
    ''' Every unit and format combo change revalidates, which also updates the angle combo, the I,
    ''' J, K labels and the panels.
    ''' </summary>
    Private Sub FileFormatComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbFormat.SelectedIndexChanged, cbUnitsDirection.SelectedIndexChanged, cbUnitsCoordinates.SelectedIndexChanged, cbAngleType.SelectedIndexChanged

        Menu_CheckData()

    End Sub

    ''' <summary>
    ''' Every format and explicit value text change is copied into _d right away through
    ''' Menu_CheckData.
    ''' </summary>
    Private Sub FileFormatTextBox_TextChanged(sender As Object, e As EventArgs) Handles tbHeaderEnd.TextChanged, tbGeometryBreak.TextChanged, tbLinesToIgnore.TextChanged, tbStartDelimiter.TextChanged, tbEndDelimiter.TextChanged, tbDecimalSeparator.TextChanged, tbExplicitValuesX.TextChanged, tbExplicitValuesY.TextChanged, tbExplicitValuesZ.TextChanged, tbExplicitValuesI.TextChanged, tbExplicitValuesJ.TextChanged, tbExplicitValuesK.TextChanged, tbExplicitValuesD.TextChanged

        Menu_CheckData()

    End Sub

    ''' <summary>
    ''' Column number and splitter changes also refresh the splitter name shown in tbColumnSplitter.
    ''' </summary>
    Private Sub FileFormatNumericUpDown_ValueChanged(sender As Object, e As EventArgs) Handles numColumnValuesX.ValueChanged, numColumnValuesY.ValueChanged, numColumnValuesZ.ValueChanged, numColumnValuesI.ValueChanged, numColumnValuesJ.ValueChanged, numColumnValuesK.ValueChanged, numColumnValuesD.ValueChanged, numColumnSplitter.ValueChanged

        Menu_CheckData()

    End Sub

    ''' <summary>
    ''' Translation and rotation changes rebuild both XYZ values and check them.
    ''' </summary>
    Private Sub TransformNumericUpDown_ValueChanged(sender As Object, e As EventArgs) Handles numTransladationX.ValueChanged, numTransladationY.ValueChanged, numTransladationZ.ValueChanged, numRotate3dX.ValueChanged, numRotate3dY.ValueChanged, numRotate3dZ.ValueChanged

        Menu_CheckData()

    End Sub

    ''' <summary>
    ''' Changing the output object revalidates like the other combos.
    ''' </summary>
    Private Sub ObjectsComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbOutputObject.SelectedIndexChanged

        Menu_CheckData()

    End Sub

    ''' <summary>
    ''' Tolerance and hair size changes are copied into _d.
    ''' </summary>
    Private Sub ObjectsNumericUpDown_ValueChanged(sender As Object, e As EventArgs) Handles numTolerance.ValueChanged, numHairSize.ValueChanged

        Menu_CheckData()

    End Sub

    ''' <summary>
    ''' Layer name edits recheck both names and their red labels.
    ''' </summary>
    Private Sub ObjectsTextBox_TextChanged(sender As Object, e As EventArgs) Handles tbLayerNormals.TextChanged, tbLayerThickness.TextChanged

        Menu_CheckData()

    End Sub

#End Region

End Class
