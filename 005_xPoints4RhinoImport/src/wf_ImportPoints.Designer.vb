<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class wf_ImportPoints
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tpFileFormat = New System.Windows.Forms.TabPage()
        Me.gbValues = New System.Windows.Forms.GroupBox()
        Me.lbValuesD = New System.Windows.Forms.Label()
        Me.lbValuesX = New System.Windows.Forms.Label()
        Me.lbValuesY = New System.Windows.Forms.Label()
        Me.lbValuesZ = New System.Windows.Forms.Label()
        Me.lbValuesI = New System.Windows.Forms.Label()
        Me.lbValuesK = New System.Windows.Forms.Label()
        Me.lbValuesJ = New System.Windows.Forms.Label()
        Me.pnExplicitValues = New System.Windows.Forms.Panel()
        Me.lbExplicitValues = New System.Windows.Forms.Label()
        Me.tbExplicitValuesX = New System.Windows.Forms.TextBox()
        Me.tbExplicitValuesY = New System.Windows.Forms.TextBox()
        Me.tbExplicitValuesZ = New System.Windows.Forms.TextBox()
        Me.tbExplicitValuesI = New System.Windows.Forms.TextBox()
        Me.tbExplicitValuesJ = New System.Windows.Forms.TextBox()
        Me.tbExplicitValuesK = New System.Windows.Forms.TextBox()
        Me.tbExplicitValuesD = New System.Windows.Forms.TextBox()
        Me.pnColumnValues = New System.Windows.Forms.Panel()
        Me.lbColumnValues = New System.Windows.Forms.Label()
        Me.numColumnValuesX = New System.Windows.Forms.NumericUpDown()
        Me.numColumnValuesY = New System.Windows.Forms.NumericUpDown()
        Me.numColumnValuesZ = New System.Windows.Forms.NumericUpDown()
        Me.numColumnValuesI = New System.Windows.Forms.NumericUpDown()
        Me.numColumnValuesJ = New System.Windows.Forms.NumericUpDown()
        Me.numColumnValuesK = New System.Windows.Forms.NumericUpDown()
        Me.numColumnValuesD = New System.Windows.Forms.NumericUpDown()
        Me.lbColumnSplitter = New System.Windows.Forms.Label()
        Me.numColumnSplitter = New System.Windows.Forms.NumericUpDown()
        Me.tbColumnSplitter = New System.Windows.Forms.TextBox()
        Me.gbUnits = New System.Windows.Forms.GroupBox()
        Me.cbAngleType = New System.Windows.Forms.ComboBox()
        Me.cbUnitsDirection = New System.Windows.Forms.ComboBox()
        Me.lbUnitsDirection = New System.Windows.Forms.Label()
        Me.cbUnitsCoordinates = New System.Windows.Forms.ComboBox()
        Me.lbUnitsCoordinates = New System.Windows.Forms.Label()
        Me.gbFormat = New System.Windows.Forms.GroupBox()
        Me.tbHeaderEnd = New System.Windows.Forms.TextBox()
        Me.lbHeaderEnd = New System.Windows.Forms.Label()
        Me.tbLinesToIgnore = New System.Windows.Forms.TextBox()
        Me.tbEndDelimiter = New System.Windows.Forms.TextBox()
        Me.lbDelimiterEnd = New System.Windows.Forms.Label()
        Me.tbStartDelimiter = New System.Windows.Forms.TextBox()
        Me.lbDelimiterStart = New System.Windows.Forms.Label()
        Me.tbDecimalSeparator = New System.Windows.Forms.TextBox()
        Me.lbDecimalSeparator = New System.Windows.Forms.Label()
        Me.lbLinesToIgnore = New System.Windows.Forms.Label()
        Me.tbGeometryBreak = New System.Windows.Forms.TextBox()
        Me.lbGeometryBreak = New System.Windows.Forms.Label()
        Me.cbFormat = New System.Windows.Forms.ComboBox()
        Me.lbFormat = New System.Windows.Forms.Label()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.numRotate3dZ = New System.Windows.Forms.NumericUpDown()
        Me.numRotate3dY = New System.Windows.Forms.NumericUpDown()
        Me.numRotate3dX = New System.Windows.Forms.NumericUpDown()
        Me.numTransladationZ = New System.Windows.Forms.NumericUpDown()
        Me.numTransladationY = New System.Windows.Forms.NumericUpDown()
        Me.numTransladationX = New System.Windows.Forms.NumericUpDown()
        Me.tcMain = New System.Windows.Forms.TabControl()
        Me.tpPostRead = New System.Windows.Forms.TabPage()
        Me.gbObjects = New System.Windows.Forms.GroupBox()
        Me.numTolerance = New System.Windows.Forms.NumericUpDown()
        Me.lbTolerance = New System.Windows.Forms.Label()
        Me.numHairSize = New System.Windows.Forms.NumericUpDown()
        Me.lbHairSize = New System.Windows.Forms.Label()
        Me.cbOutputObject = New System.Windows.Forms.ComboBox()
        Me.lbOutputObject = New System.Windows.Forms.Label()
        Me.tbLayerThickness = New System.Windows.Forms.TextBox()
        Me.tbLayerNormals = New System.Windows.Forms.TextBox()
        Me.lbLayerThickness = New System.Windows.Forms.Label()
        Me.lbLayerNormals = New System.Windows.Forms.Label()
        Me.gbTransform = New System.Windows.Forms.GroupBox()
        Me.lbRotate3dX = New System.Windows.Forms.Label()
        Me.lbRotate3dY = New System.Windows.Forms.Label()
        Me.lbRotate3dZ = New System.Windows.Forms.Label()
        Me.lbTransladationX = New System.Windows.Forms.Label()
        Me.lbRotate3d = New System.Windows.Forms.Label()
        Me.lbTransladationY = New System.Windows.Forms.Label()
        Me.lbTransladationZ = New System.Windows.Forms.Label()
        Me.lbTransladation = New System.Windows.Forms.Label()
        Me.btOK = New System.Windows.Forms.Button()
        Me.msMain = New System.Windows.Forms.MenuStrip()
        Me.tsmiTemplates = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiTemplatesOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiTemplatesSaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiTemplatesSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiTemplatesDefaults = New System.Windows.Forms.ToolStripMenuItem()
        Me.tpFileFormat.SuspendLayout()
        Me.gbValues.SuspendLayout()
        Me.pnExplicitValues.SuspendLayout()
        Me.pnColumnValues.SuspendLayout()
        CType(Me.numColumnValuesX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numColumnValuesY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numColumnValuesZ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numColumnValuesI, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numColumnValuesJ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numColumnValuesK, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numColumnValuesD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numColumnSplitter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbUnits.SuspendLayout()
        Me.gbFormat.SuspendLayout()
        CType(Me.numRotate3dZ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numRotate3dY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numRotate3dX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numTransladationZ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numTransladationY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numTransladationX, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tcMain.SuspendLayout()
        Me.tpPostRead.SuspendLayout()
        Me.gbObjects.SuspendLayout()
        CType(Me.numTolerance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numHairSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbTransform.SuspendLayout()
        Me.msMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'tpFileFormat
        '
        Me.tpFileFormat.BackColor = System.Drawing.SystemColors.Control
        Me.tpFileFormat.Controls.Add(Me.gbValues)
        Me.tpFileFormat.Controls.Add(Me.gbUnits)
        Me.tpFileFormat.Controls.Add(Me.gbFormat)
        Me.tpFileFormat.Location = New System.Drawing.Point(4, 23)
        Me.tpFileFormat.Name = "tpFileFormat"
        Me.tpFileFormat.Size = New System.Drawing.Size(432, 408)
        Me.tpFileFormat.TabIndex = 4
        Me.tpFileFormat.Text = "_File Format"
        '
        'gbValues
        '
        Me.gbValues.Controls.Add(Me.lbValuesD)
        Me.gbValues.Controls.Add(Me.lbValuesX)
        Me.gbValues.Controls.Add(Me.lbValuesY)
        Me.gbValues.Controls.Add(Me.lbValuesZ)
        Me.gbValues.Controls.Add(Me.lbValuesI)
        Me.gbValues.Controls.Add(Me.lbValuesK)
        Me.gbValues.Controls.Add(Me.lbValuesJ)
        Me.gbValues.Controls.Add(Me.pnExplicitValues)
        Me.gbValues.Controls.Add(Me.pnColumnValues)
        Me.gbValues.Location = New System.Drawing.Point(10, 280)
        Me.gbValues.Name = "gbValues"
        Me.gbValues.Size = New System.Drawing.Size(415, 120)
        Me.gbValues.TabIndex = 300
        Me.gbValues.TabStop = False
        Me.gbValues.Text = "_Values"
        '
        'lbValuesD
        '
        Me.lbValuesD.Location = New System.Drawing.Point(370, 15)
        Me.lbValuesD.Name = "lbValuesD"
        Me.lbValuesD.Size = New System.Drawing.Size(35, 20)
        Me.lbValuesD.TabIndex = 316
        Me.lbValuesD.Text = "_D"
        Me.lbValuesD.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbValuesX
        '
        Me.lbValuesX.Location = New System.Drawing.Point(150, 15)
        Me.lbValuesX.Name = "lbValuesX"
        Me.lbValuesX.Size = New System.Drawing.Size(35, 20)
        Me.lbValuesX.TabIndex = 310
        Me.lbValuesX.Text = "_X"
        Me.lbValuesX.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbValuesY
        '
        Me.lbValuesY.Location = New System.Drawing.Point(185, 15)
        Me.lbValuesY.Name = "lbValuesY"
        Me.lbValuesY.Size = New System.Drawing.Size(35, 20)
        Me.lbValuesY.TabIndex = 311
        Me.lbValuesY.Text = "_Y"
        Me.lbValuesY.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbValuesZ
        '
        Me.lbValuesZ.Location = New System.Drawing.Point(220, 15)
        Me.lbValuesZ.Name = "lbValuesZ"
        Me.lbValuesZ.Size = New System.Drawing.Size(35, 20)
        Me.lbValuesZ.TabIndex = 312
        Me.lbValuesZ.Text = "_Z"
        Me.lbValuesZ.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbValuesI
        '
        Me.lbValuesI.Location = New System.Drawing.Point(260, 15)
        Me.lbValuesI.Name = "lbValuesI"
        Me.lbValuesI.Size = New System.Drawing.Size(35, 20)
        Me.lbValuesI.TabIndex = 313
        Me.lbValuesI.Text = "_I"
        Me.lbValuesI.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbValuesK
        '
        Me.lbValuesK.Location = New System.Drawing.Point(330, 15)
        Me.lbValuesK.Name = "lbValuesK"
        Me.lbValuesK.Size = New System.Drawing.Size(35, 20)
        Me.lbValuesK.TabIndex = 315
        Me.lbValuesK.Text = "_K"
        Me.lbValuesK.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbValuesJ
        '
        Me.lbValuesJ.Location = New System.Drawing.Point(295, 15)
        Me.lbValuesJ.Name = "lbValuesJ"
        Me.lbValuesJ.Size = New System.Drawing.Size(35, 20)
        Me.lbValuesJ.TabIndex = 314
        Me.lbValuesJ.Text = "_J"
        Me.lbValuesJ.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnExplicitValues
        '
        Me.pnExplicitValues.Controls.Add(Me.lbExplicitValues)
        Me.pnExplicitValues.Controls.Add(Me.tbExplicitValuesX)
        Me.pnExplicitValues.Controls.Add(Me.tbExplicitValuesY)
        Me.pnExplicitValues.Controls.Add(Me.tbExplicitValuesZ)
        Me.pnExplicitValues.Controls.Add(Me.tbExplicitValuesI)
        Me.pnExplicitValues.Controls.Add(Me.tbExplicitValuesJ)
        Me.pnExplicitValues.Controls.Add(Me.tbExplicitValuesK)
        Me.pnExplicitValues.Controls.Add(Me.tbExplicitValuesD)
        Me.pnExplicitValues.Location = New System.Drawing.Point(0, 40)
        Me.pnExplicitValues.Name = "pnExplicitValues"
        Me.pnExplicitValues.Size = New System.Drawing.Size(415, 20)
        Me.pnExplicitValues.TabIndex = 320
        '
        'lbExplicitValues
        '
        Me.lbExplicitValues.Location = New System.Drawing.Point(10, 0)
        Me.lbExplicitValues.Name = "lbExplicitValues"
        Me.lbExplicitValues.Size = New System.Drawing.Size(135, 20)
        Me.lbExplicitValues.TabIndex = 321
        Me.lbExplicitValues.Text = "_Explicit Values"
        Me.lbExplicitValues.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbExplicitValuesX
        '
        Me.tbExplicitValuesX.Location = New System.Drawing.Point(150, 0)
        Me.tbExplicitValuesX.Name = "tbExplicitValuesX"
        Me.tbExplicitValuesX.Size = New System.Drawing.Size(35, 20)
        Me.tbExplicitValuesX.TabIndex = 322
        '
        'tbExplicitValuesY
        '
        Me.tbExplicitValuesY.Location = New System.Drawing.Point(185, 0)
        Me.tbExplicitValuesY.Name = "tbExplicitValuesY"
        Me.tbExplicitValuesY.Size = New System.Drawing.Size(35, 20)
        Me.tbExplicitValuesY.TabIndex = 323
        '
        'tbExplicitValuesZ
        '
        Me.tbExplicitValuesZ.Location = New System.Drawing.Point(220, 0)
        Me.tbExplicitValuesZ.Name = "tbExplicitValuesZ"
        Me.tbExplicitValuesZ.Size = New System.Drawing.Size(35, 20)
        Me.tbExplicitValuesZ.TabIndex = 324
        '
        'tbExplicitValuesI
        '
        Me.tbExplicitValuesI.Location = New System.Drawing.Point(260, 0)
        Me.tbExplicitValuesI.Name = "tbExplicitValuesI"
        Me.tbExplicitValuesI.Size = New System.Drawing.Size(35, 20)
        Me.tbExplicitValuesI.TabIndex = 325
        '
        'tbExplicitValuesJ
        '
        Me.tbExplicitValuesJ.Location = New System.Drawing.Point(295, 0)
        Me.tbExplicitValuesJ.Name = "tbExplicitValuesJ"
        Me.tbExplicitValuesJ.Size = New System.Drawing.Size(35, 20)
        Me.tbExplicitValuesJ.TabIndex = 326
        '
        'tbExplicitValuesK
        '
        Me.tbExplicitValuesK.Location = New System.Drawing.Point(330, 0)
        Me.tbExplicitValuesK.Name = "tbExplicitValuesK"
        Me.tbExplicitValuesK.Size = New System.Drawing.Size(35, 20)
        Me.tbExplicitValuesK.TabIndex = 327
        '
        'tbExplicitValuesD
        '
        Me.tbExplicitValuesD.Location = New System.Drawing.Point(370, 0)
        Me.tbExplicitValuesD.Name = "tbExplicitValuesD"
        Me.tbExplicitValuesD.Size = New System.Drawing.Size(35, 20)
        Me.tbExplicitValuesD.TabIndex = 328
        '
        'pnColumnValues
        '
        Me.pnColumnValues.Controls.Add(Me.lbColumnValues)
        Me.pnColumnValues.Controls.Add(Me.numColumnValuesX)
        Me.pnColumnValues.Controls.Add(Me.numColumnValuesY)
        Me.pnColumnValues.Controls.Add(Me.numColumnValuesZ)
        Me.pnColumnValues.Controls.Add(Me.numColumnValuesI)
        Me.pnColumnValues.Controls.Add(Me.numColumnValuesJ)
        Me.pnColumnValues.Controls.Add(Me.numColumnValuesK)
        Me.pnColumnValues.Controls.Add(Me.numColumnValuesD)
        Me.pnColumnValues.Controls.Add(Me.lbColumnSplitter)
        Me.pnColumnValues.Controls.Add(Me.numColumnSplitter)
        Me.pnColumnValues.Controls.Add(Me.tbColumnSplitter)
        Me.pnColumnValues.Location = New System.Drawing.Point(0, 65)
        Me.pnColumnValues.Name = "pnColumnValues"
        Me.pnColumnValues.Size = New System.Drawing.Size(415, 50)
        Me.pnColumnValues.TabIndex = 330
        '
        'lbColumnValues
        '
        Me.lbColumnValues.Location = New System.Drawing.Point(10, 0)
        Me.lbColumnValues.Name = "lbColumnValues"
        Me.lbColumnValues.Size = New System.Drawing.Size(135, 20)
        Me.lbColumnValues.TabIndex = 331
        Me.lbColumnValues.Text = "_Column Values"
        Me.lbColumnValues.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'numColumnValuesX
        '
        Me.numColumnValuesX.Location = New System.Drawing.Point(150, 0)
        Me.numColumnValuesX.Name = "numColumnValuesX"
        Me.numColumnValuesX.Size = New System.Drawing.Size(35, 20)
        Me.numColumnValuesX.TabIndex = 332
        Me.numColumnValuesX.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'numColumnValuesY
        '
        Me.numColumnValuesY.Location = New System.Drawing.Point(185, 0)
        Me.numColumnValuesY.Name = "numColumnValuesY"
        Me.numColumnValuesY.Size = New System.Drawing.Size(35, 20)
        Me.numColumnValuesY.TabIndex = 333
        Me.numColumnValuesY.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'numColumnValuesZ
        '
        Me.numColumnValuesZ.Location = New System.Drawing.Point(220, 0)
        Me.numColumnValuesZ.Name = "numColumnValuesZ"
        Me.numColumnValuesZ.Size = New System.Drawing.Size(35, 20)
        Me.numColumnValuesZ.TabIndex = 334
        Me.numColumnValuesZ.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'numColumnValuesI
        '
        Me.numColumnValuesI.Location = New System.Drawing.Point(260, 0)
        Me.numColumnValuesI.Name = "numColumnValuesI"
        Me.numColumnValuesI.Size = New System.Drawing.Size(35, 20)
        Me.numColumnValuesI.TabIndex = 335
        Me.numColumnValuesI.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'numColumnValuesJ
        '
        Me.numColumnValuesJ.Location = New System.Drawing.Point(295, 0)
        Me.numColumnValuesJ.Name = "numColumnValuesJ"
        Me.numColumnValuesJ.Size = New System.Drawing.Size(35, 20)
        Me.numColumnValuesJ.TabIndex = 336
        Me.numColumnValuesJ.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'numColumnValuesK
        '
        Me.numColumnValuesK.Location = New System.Drawing.Point(330, 0)
        Me.numColumnValuesK.Name = "numColumnValuesK"
        Me.numColumnValuesK.Size = New System.Drawing.Size(35, 20)
        Me.numColumnValuesK.TabIndex = 337
        Me.numColumnValuesK.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'numColumnValuesD
        '
        Me.numColumnValuesD.Location = New System.Drawing.Point(370, 0)
        Me.numColumnValuesD.Name = "numColumnValuesD"
        Me.numColumnValuesD.Size = New System.Drawing.Size(35, 20)
        Me.numColumnValuesD.TabIndex = 338
        Me.numColumnValuesD.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbColumnSplitter
        '
        Me.lbColumnSplitter.Location = New System.Drawing.Point(10, 25)
        Me.lbColumnSplitter.Name = "lbColumnSplitter"
        Me.lbColumnSplitter.Size = New System.Drawing.Size(305, 20)
        Me.lbColumnSplitter.TabIndex = 340
        Me.lbColumnSplitter.Text = "_DEC ASCII Column Splitter"
        Me.lbColumnSplitter.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'numColumnSplitter
        '
        Me.numColumnSplitter.Location = New System.Drawing.Point(320, 25)
        Me.numColumnSplitter.Name = "numColumnSplitter"
        Me.numColumnSplitter.Size = New System.Drawing.Size(50, 20)
        Me.numColumnSplitter.TabIndex = 341
        Me.numColumnSplitter.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'tbColumnSplitter
        '
        Me.tbColumnSplitter.Location = New System.Drawing.Point(375, 25)
        Me.tbColumnSplitter.Name = "tbColumnSplitter"
        Me.tbColumnSplitter.ReadOnly = True
        Me.tbColumnSplitter.Size = New System.Drawing.Size(30, 20)
        Me.tbColumnSplitter.TabIndex = 342
        '
        'gbUnits
        '
        Me.gbUnits.Controls.Add(Me.cbAngleType)
        Me.gbUnits.Controls.Add(Me.cbUnitsDirection)
        Me.gbUnits.Controls.Add(Me.lbUnitsDirection)
        Me.gbUnits.Controls.Add(Me.cbUnitsCoordinates)
        Me.gbUnits.Controls.Add(Me.lbUnitsCoordinates)
        Me.gbUnits.Location = New System.Drawing.Point(10, 205)
        Me.gbUnits.Name = "gbUnits"
        Me.gbUnits.Size = New System.Drawing.Size(415, 75)
        Me.gbUnits.TabIndex = 200
        Me.gbUnits.TabStop = False
        Me.gbUnits.Text = "_Units"
        '
        'cbAngleType
        '
        Me.cbAngleType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbAngleType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbAngleType.FormattingEnabled = True
        Me.cbAngleType.Location = New System.Drawing.Point(310, 45)
        Me.cbAngleType.Name = "cbAngleType"
        Me.cbAngleType.Size = New System.Drawing.Size(95, 22)
        Me.cbAngleType.TabIndex = 222
        '
        'cbUnitsDirection
        '
        Me.cbUnitsDirection.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbUnitsDirection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbUnitsDirection.FormattingEnabled = True
        Me.cbUnitsDirection.Location = New System.Drawing.Point(210, 45)
        Me.cbUnitsDirection.Name = "cbUnitsDirection"
        Me.cbUnitsDirection.Size = New System.Drawing.Size(95, 22)
        Me.cbUnitsDirection.TabIndex = 221
        '
        'lbUnitsDirection
        '
        Me.lbUnitsDirection.Location = New System.Drawing.Point(10, 45)
        Me.lbUnitsDirection.Name = "lbUnitsDirection"
        Me.lbUnitsDirection.Size = New System.Drawing.Size(195, 20)
        Me.lbUnitsDirection.TabIndex = 220
        Me.lbUnitsDirection.Text = "_Direction"
        Me.lbUnitsDirection.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbUnitsCoordinates
        '
        Me.cbUnitsCoordinates.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbUnitsCoordinates.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbUnitsCoordinates.FormattingEnabled = True
        Me.cbUnitsCoordinates.Location = New System.Drawing.Point(210, 20)
        Me.cbUnitsCoordinates.Name = "cbUnitsCoordinates"
        Me.cbUnitsCoordinates.Size = New System.Drawing.Size(195, 22)
        Me.cbUnitsCoordinates.TabIndex = 211
        '
        'lbUnitsCoordinates
        '
        Me.lbUnitsCoordinates.Location = New System.Drawing.Point(10, 20)
        Me.lbUnitsCoordinates.Name = "lbUnitsCoordinates"
        Me.lbUnitsCoordinates.Size = New System.Drawing.Size(195, 20)
        Me.lbUnitsCoordinates.TabIndex = 210
        Me.lbUnitsCoordinates.Text = "_Coordinates"
        Me.lbUnitsCoordinates.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'gbFormat
        '
        Me.gbFormat.BackColor = System.Drawing.Color.Transparent
        Me.gbFormat.Controls.Add(Me.tbHeaderEnd)
        Me.gbFormat.Controls.Add(Me.lbHeaderEnd)
        Me.gbFormat.Controls.Add(Me.tbLinesToIgnore)
        Me.gbFormat.Controls.Add(Me.tbEndDelimiter)
        Me.gbFormat.Controls.Add(Me.lbDelimiterEnd)
        Me.gbFormat.Controls.Add(Me.tbStartDelimiter)
        Me.gbFormat.Controls.Add(Me.lbDelimiterStart)
        Me.gbFormat.Controls.Add(Me.tbDecimalSeparator)
        Me.gbFormat.Controls.Add(Me.lbDecimalSeparator)
        Me.gbFormat.Controls.Add(Me.lbLinesToIgnore)
        Me.gbFormat.Controls.Add(Me.tbGeometryBreak)
        Me.gbFormat.Controls.Add(Me.lbGeometryBreak)
        Me.gbFormat.Controls.Add(Me.cbFormat)
        Me.gbFormat.Controls.Add(Me.lbFormat)
        Me.gbFormat.Location = New System.Drawing.Point(10, 10)
        Me.gbFormat.Name = "gbFormat"
        Me.gbFormat.Size = New System.Drawing.Size(415, 195)
        Me.gbFormat.TabIndex = 100
        Me.gbFormat.TabStop = False
        Me.gbFormat.Text = "_Format"
        '
        'tbHeaderEnd
        '
        Me.tbHeaderEnd.Location = New System.Drawing.Point(210, 45)
        Me.tbHeaderEnd.Name = "tbHeaderEnd"
        Me.tbHeaderEnd.Size = New System.Drawing.Size(195, 20)
        Me.tbHeaderEnd.TabIndex = 121
        '
        'lbHeaderEnd
        '
        Me.lbHeaderEnd.Location = New System.Drawing.Point(10, 45)
        Me.lbHeaderEnd.Name = "lbHeaderEnd"
        Me.lbHeaderEnd.Size = New System.Drawing.Size(195, 20)
        Me.lbHeaderEnd.TabIndex = 120
        Me.lbHeaderEnd.Text = "_Header End"
        Me.lbHeaderEnd.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbLinesToIgnore
        '
        Me.tbLinesToIgnore.AcceptsReturn = True
        Me.tbLinesToIgnore.Location = New System.Drawing.Point(210, 95)
        Me.tbLinesToIgnore.Multiline = True
        Me.tbLinesToIgnore.Name = "tbLinesToIgnore"
        Me.tbLinesToIgnore.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbLinesToIgnore.Size = New System.Drawing.Size(195, 40)
        Me.tbLinesToIgnore.TabIndex = 141
        '
        'tbEndDelimiter
        '
        Me.tbEndDelimiter.Location = New System.Drawing.Point(355, 140)
        Me.tbEndDelimiter.Name = "tbEndDelimiter"
        Me.tbEndDelimiter.Size = New System.Drawing.Size(50, 20)
        Me.tbEndDelimiter.TabIndex = 161
        '
        'lbDelimiterEnd
        '
        Me.lbDelimiterEnd.Location = New System.Drawing.Point(210, 140)
        Me.lbDelimiterEnd.Name = "lbDelimiterEnd"
        Me.lbDelimiterEnd.Size = New System.Drawing.Size(140, 20)
        Me.lbDelimiterEnd.TabIndex = 160
        Me.lbDelimiterEnd.Text = "_End Delimiter"
        Me.lbDelimiterEnd.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbStartDelimiter
        '
        Me.tbStartDelimiter.Location = New System.Drawing.Point(155, 140)
        Me.tbStartDelimiter.Name = "tbStartDelimiter"
        Me.tbStartDelimiter.Size = New System.Drawing.Size(50, 20)
        Me.tbStartDelimiter.TabIndex = 151
        '
        'lbDelimiterStart
        '
        Me.lbDelimiterStart.Location = New System.Drawing.Point(10, 140)
        Me.lbDelimiterStart.Name = "lbDelimiterStart"
        Me.lbDelimiterStart.Size = New System.Drawing.Size(140, 20)
        Me.lbDelimiterStart.TabIndex = 150
        Me.lbDelimiterStart.Text = "_Start Delimiter"
        Me.lbDelimiterStart.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbDecimalSeparator
        '
        Me.tbDecimalSeparator.Location = New System.Drawing.Point(380, 165)
        Me.tbDecimalSeparator.Name = "tbDecimalSeparator"
        Me.tbDecimalSeparator.Size = New System.Drawing.Size(25, 20)
        Me.tbDecimalSeparator.TabIndex = 171
        '
        'lbDecimalSeparator
        '
        Me.lbDecimalSeparator.Location = New System.Drawing.Point(210, 165)
        Me.lbDecimalSeparator.Name = "lbDecimalSeparator"
        Me.lbDecimalSeparator.Size = New System.Drawing.Size(165, 20)
        Me.lbDecimalSeparator.TabIndex = 170
        Me.lbDecimalSeparator.Text = "_Decimal Separator"
        Me.lbDecimalSeparator.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbLinesToIgnore
        '
        Me.lbLinesToIgnore.Location = New System.Drawing.Point(10, 95)
        Me.lbLinesToIgnore.Name = "lbLinesToIgnore"
        Me.lbLinesToIgnore.Size = New System.Drawing.Size(195, 20)
        Me.lbLinesToIgnore.TabIndex = 140
        Me.lbLinesToIgnore.Text = "_Lines to Ignore"
        Me.lbLinesToIgnore.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbGeometryBreak
        '
        Me.tbGeometryBreak.Location = New System.Drawing.Point(210, 70)
        Me.tbGeometryBreak.Name = "tbGeometryBreak"
        Me.tbGeometryBreak.Size = New System.Drawing.Size(195, 20)
        Me.tbGeometryBreak.TabIndex = 131
        '
        'lbGeometryBreak
        '
        Me.lbGeometryBreak.Location = New System.Drawing.Point(10, 70)
        Me.lbGeometryBreak.Name = "lbGeometryBreak"
        Me.lbGeometryBreak.Size = New System.Drawing.Size(195, 20)
        Me.lbGeometryBreak.TabIndex = 130
        Me.lbGeometryBreak.Text = "_Geometry Break"
        Me.lbGeometryBreak.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbFormat
        '
        Me.cbFormat.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbFormat.FormattingEnabled = True
        Me.cbFormat.Location = New System.Drawing.Point(210, 20)
        Me.cbFormat.Name = "cbFormat"
        Me.cbFormat.Size = New System.Drawing.Size(195, 22)
        Me.cbFormat.TabIndex = 111
        '
        'lbFormat
        '
        Me.lbFormat.Location = New System.Drawing.Point(10, 20)
        Me.lbFormat.Name = "lbFormat"
        Me.lbFormat.Size = New System.Drawing.Size(195, 20)
        Me.lbFormat.TabIndex = 110
        Me.lbFormat.Text = "_Format"
        Me.lbFormat.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btCancel
        '
        Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Location = New System.Drawing.Point(295, 475)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(75, 25)
        Me.btCancel.TabIndex = 1001
        Me.btCancel.TabStop = False
        Me.btCancel.Text = "_Cancel"
        Me.btCancel.UseVisualStyleBackColor = True
        '
        'numRotate3dZ
        '
        Me.numRotate3dZ.Location = New System.Drawing.Point(330, 90)
        Me.numRotate3dZ.Name = "numRotate3dZ"
        Me.numRotate3dZ.Size = New System.Drawing.Size(75, 20)
        Me.numRotate3dZ.TabIndex = 443
        Me.numRotate3dZ.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'numRotate3dY
        '
        Me.numRotate3dY.Location = New System.Drawing.Point(250, 90)
        Me.numRotate3dY.Name = "numRotate3dY"
        Me.numRotate3dY.Size = New System.Drawing.Size(75, 20)
        Me.numRotate3dY.TabIndex = 442
        Me.numRotate3dY.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'numRotate3dX
        '
        Me.numRotate3dX.Location = New System.Drawing.Point(165, 90)
        Me.numRotate3dX.Name = "numRotate3dX"
        Me.numRotate3dX.Size = New System.Drawing.Size(75, 20)
        Me.numRotate3dX.TabIndex = 441
        Me.numRotate3dX.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'numTransladationZ
        '
        Me.numTransladationZ.Location = New System.Drawing.Point(330, 40)
        Me.numTransladationZ.Name = "numTransladationZ"
        Me.numTransladationZ.Size = New System.Drawing.Size(75, 20)
        Me.numTransladationZ.TabIndex = 423
        Me.numTransladationZ.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'numTransladationY
        '
        Me.numTransladationY.Location = New System.Drawing.Point(250, 40)
        Me.numTransladationY.Name = "numTransladationY"
        Me.numTransladationY.Size = New System.Drawing.Size(75, 20)
        Me.numTransladationY.TabIndex = 422
        Me.numTransladationY.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'numTransladationX
        '
        Me.numTransladationX.Location = New System.Drawing.Point(165, 40)
        Me.numTransladationX.Name = "numTransladationX"
        Me.numTransladationX.Size = New System.Drawing.Size(75, 20)
        Me.numTransladationX.TabIndex = 421
        Me.numTransladationX.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'tcMain
        '
        Me.tcMain.Controls.Add(Me.tpFileFormat)
        Me.tcMain.Controls.Add(Me.tpPostRead)
        Me.tcMain.Location = New System.Drawing.Point(10, 30)
        Me.tcMain.Name = "tcMain"
        Me.tcMain.SelectedIndex = 0
        Me.tcMain.Size = New System.Drawing.Size(440, 435)
        Me.tcMain.TabIndex = 10
        '
        'tpPostRead
        '
        Me.tpPostRead.BackColor = System.Drawing.SystemColors.Control
        Me.tpPostRead.Controls.Add(Me.gbObjects)
        Me.tpPostRead.Controls.Add(Me.gbTransform)
        Me.tpPostRead.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tpPostRead.Location = New System.Drawing.Point(4, 23)
        Me.tpPostRead.Name = "tpPostRead"
        Me.tpPostRead.Size = New System.Drawing.Size(432, 408)
        Me.tpPostRead.TabIndex = 3
        Me.tpPostRead.Text = "_Post Read"
        '
        'gbObjects
        '
        Me.gbObjects.BackColor = System.Drawing.Color.Transparent
        Me.gbObjects.Controls.Add(Me.numTolerance)
        Me.gbObjects.Controls.Add(Me.lbTolerance)
        Me.gbObjects.Controls.Add(Me.numHairSize)
        Me.gbObjects.Controls.Add(Me.lbHairSize)
        Me.gbObjects.Controls.Add(Me.cbOutputObject)
        Me.gbObjects.Controls.Add(Me.lbOutputObject)
        Me.gbObjects.Controls.Add(Me.tbLayerThickness)
        Me.gbObjects.Controls.Add(Me.tbLayerNormals)
        Me.gbObjects.Controls.Add(Me.lbLayerThickness)
        Me.gbObjects.Controls.Add(Me.lbLayerNormals)
        Me.gbObjects.Location = New System.Drawing.Point(10, 135)
        Me.gbObjects.Name = "gbObjects"
        Me.gbObjects.Size = New System.Drawing.Size(415, 150)
        Me.gbObjects.TabIndex = 500
        Me.gbObjects.TabStop = False
        Me.gbObjects.Text = "_Objects"
        '
        'numTolerance
        '
        Me.numTolerance.Location = New System.Drawing.Point(210, 45)
        Me.numTolerance.Name = "numTolerance"
        Me.numTolerance.Size = New System.Drawing.Size(75, 20)
        Me.numTolerance.TabIndex = 521
        Me.numTolerance.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbTolerance
        '
        Me.lbTolerance.Location = New System.Drawing.Point(10, 45)
        Me.lbTolerance.Name = "lbTolerance"
        Me.lbTolerance.Size = New System.Drawing.Size(195, 20)
        Me.lbTolerance.TabIndex = 520
        Me.lbTolerance.Text = "_Tolerance"
        Me.lbTolerance.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'numHairSize
        '
        Me.numHairSize.Location = New System.Drawing.Point(210, 70)
        Me.numHairSize.Name = "numHairSize"
        Me.numHairSize.Size = New System.Drawing.Size(75, 20)
        Me.numHairSize.TabIndex = 531
        Me.numHairSize.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbHairSize
        '
        Me.lbHairSize.Location = New System.Drawing.Point(10, 70)
        Me.lbHairSize.Name = "lbHairSize"
        Me.lbHairSize.Size = New System.Drawing.Size(195, 20)
        Me.lbHairSize.TabIndex = 530
        Me.lbHairSize.Text = "_Hair Size"
        Me.lbHairSize.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbOutputObject
        '
        Me.cbOutputObject.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbOutputObject.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbOutputObject.FormattingEnabled = True
        Me.cbOutputObject.Location = New System.Drawing.Point(210, 20)
        Me.cbOutputObject.Name = "cbOutputObject"
        Me.cbOutputObject.Size = New System.Drawing.Size(195, 22)
        Me.cbOutputObject.TabIndex = 511
        '
        'lbOutputObject
        '
        Me.lbOutputObject.Location = New System.Drawing.Point(10, 20)
        Me.lbOutputObject.Name = "lbOutputObject"
        Me.lbOutputObject.Size = New System.Drawing.Size(195, 20)
        Me.lbOutputObject.TabIndex = 510
        Me.lbOutputObject.Text = "_Output Object"
        Me.lbOutputObject.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbLayerThickness
        '
        Me.tbLayerThickness.Location = New System.Drawing.Point(210, 120)
        Me.tbLayerThickness.Name = "tbLayerThickness"
        Me.tbLayerThickness.Size = New System.Drawing.Size(195, 20)
        Me.tbLayerThickness.TabIndex = 551
        '
        'tbLayerNormals
        '
        Me.tbLayerNormals.Location = New System.Drawing.Point(210, 95)
        Me.tbLayerNormals.Name = "tbLayerNormals"
        Me.tbLayerNormals.Size = New System.Drawing.Size(195, 20)
        Me.tbLayerNormals.TabIndex = 541
        '
        'lbLayerThickness
        '
        Me.lbLayerThickness.Location = New System.Drawing.Point(10, 120)
        Me.lbLayerThickness.Name = "lbLayerThickness"
        Me.lbLayerThickness.Size = New System.Drawing.Size(195, 20)
        Me.lbLayerThickness.TabIndex = 550
        Me.lbLayerThickness.Text = "_Layer Thickness"
        Me.lbLayerThickness.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbLayerNormals
        '
        Me.lbLayerNormals.Location = New System.Drawing.Point(10, 95)
        Me.lbLayerNormals.Name = "lbLayerNormals"
        Me.lbLayerNormals.Size = New System.Drawing.Size(195, 20)
        Me.lbLayerNormals.TabIndex = 540
        Me.lbLayerNormals.Text = "_Layer Normals"
        Me.lbLayerNormals.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'gbTransform
        '
        Me.gbTransform.BackColor = System.Drawing.Color.Transparent
        Me.gbTransform.Controls.Add(Me.lbRotate3dX)
        Me.gbTransform.Controls.Add(Me.lbRotate3dY)
        Me.gbTransform.Controls.Add(Me.numRotate3dZ)
        Me.gbTransform.Controls.Add(Me.numRotate3dY)
        Me.gbTransform.Controls.Add(Me.lbRotate3dZ)
        Me.gbTransform.Controls.Add(Me.numRotate3dX)
        Me.gbTransform.Controls.Add(Me.lbTransladationX)
        Me.gbTransform.Controls.Add(Me.lbRotate3d)
        Me.gbTransform.Controls.Add(Me.lbTransladationY)
        Me.gbTransform.Controls.Add(Me.lbTransladationZ)
        Me.gbTransform.Controls.Add(Me.numTransladationZ)
        Me.gbTransform.Controls.Add(Me.numTransladationY)
        Me.gbTransform.Controls.Add(Me.numTransladationX)
        Me.gbTransform.Controls.Add(Me.lbTransladation)
        Me.gbTransform.Location = New System.Drawing.Point(10, 10)
        Me.gbTransform.Name = "gbTransform"
        Me.gbTransform.Size = New System.Drawing.Size(415, 120)
        Me.gbTransform.TabIndex = 400
        Me.gbTransform.TabStop = False
        Me.gbTransform.Text = "_Transform"
        '
        'lbRotate3dX
        '
        Me.lbRotate3dX.Location = New System.Drawing.Point(165, 65)
        Me.lbRotate3dX.Name = "lbRotate3dX"
        Me.lbRotate3dX.Size = New System.Drawing.Size(75, 20)
        Me.lbRotate3dX.TabIndex = 430
        Me.lbRotate3dX.Text = "_∠X"
        Me.lbRotate3dX.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbRotate3dY
        '
        Me.lbRotate3dY.Location = New System.Drawing.Point(250, 65)
        Me.lbRotate3dY.Name = "lbRotate3dY"
        Me.lbRotate3dY.Size = New System.Drawing.Size(75, 20)
        Me.lbRotate3dY.TabIndex = 431
        Me.lbRotate3dY.Text = "_∠Y"
        Me.lbRotate3dY.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbRotate3dZ
        '
        Me.lbRotate3dZ.Location = New System.Drawing.Point(330, 65)
        Me.lbRotate3dZ.Name = "lbRotate3dZ"
        Me.lbRotate3dZ.Size = New System.Drawing.Size(75, 20)
        Me.lbRotate3dZ.TabIndex = 432
        Me.lbRotate3dZ.Text = "_∠Z"
        Me.lbRotate3dZ.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbTransladationX
        '
        Me.lbTransladationX.Location = New System.Drawing.Point(165, 15)
        Me.lbTransladationX.Name = "lbTransladationX"
        Me.lbTransladationX.Size = New System.Drawing.Size(75, 20)
        Me.lbTransladationX.TabIndex = 410
        Me.lbTransladationX.Text = "_X"
        Me.lbTransladationX.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbRotate3d
        '
        Me.lbRotate3d.Location = New System.Drawing.Point(10, 90)
        Me.lbRotate3d.Name = "lbRotate3d"
        Me.lbRotate3d.Size = New System.Drawing.Size(150, 20)
        Me.lbRotate3d.TabIndex = 440
        Me.lbRotate3d.Text = "_Rotate 3D"
        Me.lbRotate3d.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbTransladationY
        '
        Me.lbTransladationY.Location = New System.Drawing.Point(250, 15)
        Me.lbTransladationY.Name = "lbTransladationY"
        Me.lbTransladationY.Size = New System.Drawing.Size(75, 20)
        Me.lbTransladationY.TabIndex = 411
        Me.lbTransladationY.Text = "_Y"
        Me.lbTransladationY.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbTransladationZ
        '
        Me.lbTransladationZ.Location = New System.Drawing.Point(330, 15)
        Me.lbTransladationZ.Name = "lbTransladationZ"
        Me.lbTransladationZ.Size = New System.Drawing.Size(75, 20)
        Me.lbTransladationZ.TabIndex = 412
        Me.lbTransladationZ.Text = "_Z"
        Me.lbTransladationZ.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbTransladation
        '
        Me.lbTransladation.Location = New System.Drawing.Point(10, 40)
        Me.lbTransladation.Name = "lbTransladation"
        Me.lbTransladation.Size = New System.Drawing.Size(150, 20)
        Me.lbTransladation.TabIndex = 420
        Me.lbTransladation.Text = "_Transladation"
        Me.lbTransladation.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btOK
        '
        Me.btOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btOK.Location = New System.Drawing.Point(375, 475)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(75, 25)
        Me.btOK.TabIndex = 1002
        Me.btOK.TabStop = False
        Me.btOK.Text = "_OK"
        Me.btOK.UseVisualStyleBackColor = True
        '
        'msMain
        '
        Me.msMain.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.msMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiTemplates})
        Me.msMain.Location = New System.Drawing.Point(0, 0)
        Me.msMain.Name = "msMain"
        Me.msMain.Size = New System.Drawing.Size(459, 24)
        Me.msMain.TabIndex = 1000
        Me.msMain.Text = "MenuStrip1"
        '
        'tsmiTemplates
        '
        Me.tsmiTemplates.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiTemplatesOpen, Me.tsmiTemplatesSaveAs, Me.tsmiTemplatesSeparator1, Me.tsmiTemplatesDefaults})
        Me.tsmiTemplates.Name = "tsmiTemplates"
        Me.tsmiTemplates.Size = New System.Drawing.Size(73, 20)
        Me.tsmiTemplates.Text = "_Templates"
        '
        'tsmiTemplatesOpen
        '
        Me.tsmiTemplatesOpen.Name = "tsmiTemplatesOpen"
        Me.tsmiTemplatesOpen.Size = New System.Drawing.Size(121, 22)
        Me.tsmiTemplatesOpen.Text = "_Open"
        '
        'tsmiTemplatesSaveAs
        '
        Me.tsmiTemplatesSaveAs.Name = "tsmiTemplatesSaveAs"
        Me.tsmiTemplatesSaveAs.Size = New System.Drawing.Size(121, 22)
        Me.tsmiTemplatesSaveAs.Text = "_Save As"
        '
        'tsmiTemplatesSeparator1
        '
        Me.tsmiTemplatesSeparator1.Name = "tsmiTemplatesSeparator1"
        Me.tsmiTemplatesSeparator1.Size = New System.Drawing.Size(118, 6)
        '
        'tsmiTemplatesDefaults
        '
        Me.tsmiTemplatesDefaults.Name = "tsmiTemplatesDefaults"
        Me.tsmiTemplatesDefaults.Size = New System.Drawing.Size(121, 22)
        Me.tsmiTemplatesDefaults.Text = "_Defaults"
        '
        'wf_ImportPoints
        '
        Me.AcceptButton = Me.btOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoScroll = True
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(459, 511)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.tcMain)
        Me.Controls.Add(Me.btOK)
        Me.Controls.Add(Me.msMain)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.msMain
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "wf_ImportPoints"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "_Import 3D Points"
        Me.tpFileFormat.ResumeLayout(False)
        Me.gbValues.ResumeLayout(False)
        Me.pnExplicitValues.ResumeLayout(False)
        Me.pnExplicitValues.PerformLayout()
        Me.pnColumnValues.ResumeLayout(False)
        Me.pnColumnValues.PerformLayout()
        CType(Me.numColumnValuesX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numColumnValuesY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numColumnValuesZ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numColumnValuesI, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numColumnValuesJ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numColumnValuesK, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numColumnValuesD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numColumnSplitter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbUnits.ResumeLayout(False)
        Me.gbFormat.ResumeLayout(False)
        Me.gbFormat.PerformLayout()
        CType(Me.numRotate3dZ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numRotate3dY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numRotate3dX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numTransladationZ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numTransladationY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numTransladationX, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tcMain.ResumeLayout(False)
        Me.tpPostRead.ResumeLayout(False)
        Me.gbObjects.ResumeLayout(False)
        Me.gbObjects.PerformLayout()
        CType(Me.numTolerance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numHairSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbTransform.ResumeLayout(False)
        Me.msMain.ResumeLayout(False)
        Me.msMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Public WithEvents tpFileFormat As System.Windows.Forms.TabPage
    Public WithEvents gbFormat As System.Windows.Forms.GroupBox
    Public WithEvents btCancel As System.Windows.Forms.Button
    Public WithEvents tcMain As System.Windows.Forms.TabControl
    Public WithEvents tpPostRead As System.Windows.Forms.TabPage
    Public WithEvents gbTransform As System.Windows.Forms.GroupBox
    Public WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents gbUnits As System.Windows.Forms.GroupBox
    Friend WithEvents tbGeometryBreak As System.Windows.Forms.TextBox
    Public WithEvents lbGeometryBreak As System.Windows.Forms.Label
    Public WithEvents cbFormat As System.Windows.Forms.ComboBox
    Public WithEvents lbFormat As System.Windows.Forms.Label
    Public WithEvents cbUnitsDirection As System.Windows.Forms.ComboBox
    Public WithEvents lbUnitsDirection As System.Windows.Forms.Label
    Public WithEvents cbUnitsCoordinates As System.Windows.Forms.ComboBox
    Public WithEvents lbUnitsCoordinates As System.Windows.Forms.Label
    Friend WithEvents gbValues As System.Windows.Forms.GroupBox
    Friend WithEvents tbDecimalSeparator As System.Windows.Forms.TextBox
    Public WithEvents lbDecimalSeparator As System.Windows.Forms.Label
    Public WithEvents lbLinesToIgnore As System.Windows.Forms.Label
    Public WithEvents lbValuesJ As System.Windows.Forms.Label
    Friend WithEvents tbExplicitValuesK As System.Windows.Forms.TextBox
    Friend WithEvents tbExplicitValuesJ As System.Windows.Forms.TextBox
    Friend WithEvents tbExplicitValuesI As System.Windows.Forms.TextBox
    Friend WithEvents tbExplicitValuesZ As System.Windows.Forms.TextBox
    Friend WithEvents tbExplicitValuesY As System.Windows.Forms.TextBox
    Friend WithEvents tbExplicitValuesX As System.Windows.Forms.TextBox
    Public WithEvents lbColumnValues As System.Windows.Forms.Label
    Public WithEvents lbExplicitValues As System.Windows.Forms.Label
    Public WithEvents lbValuesX As System.Windows.Forms.Label
    Public WithEvents lbValuesY As System.Windows.Forms.Label
    Public WithEvents lbValuesZ As System.Windows.Forms.Label
    Public WithEvents lbValuesI As System.Windows.Forms.Label
    Public WithEvents lbValuesK As System.Windows.Forms.Label
    Public WithEvents lbTransladation As System.Windows.Forms.Label
    Friend WithEvents numRotate3dZ As System.Windows.Forms.NumericUpDown
    Friend WithEvents numRotate3dY As System.Windows.Forms.NumericUpDown
    Friend WithEvents numRotate3dX As System.Windows.Forms.NumericUpDown
    Public WithEvents lbRotate3d As System.Windows.Forms.Label
    Friend WithEvents numTransladationZ As System.Windows.Forms.NumericUpDown
    Friend WithEvents numTransladationY As System.Windows.Forms.NumericUpDown
    Friend WithEvents numTransladationX As System.Windows.Forms.NumericUpDown
    Friend WithEvents numHairSize As System.Windows.Forms.NumericUpDown
    Public WithEvents lbHairSize As System.Windows.Forms.Label
    Friend WithEvents numColumnValuesK As System.Windows.Forms.NumericUpDown
    Friend WithEvents numColumnValuesJ As System.Windows.Forms.NumericUpDown
    Friend WithEvents numColumnValuesI As System.Windows.Forms.NumericUpDown
    Friend WithEvents numColumnValuesZ As System.Windows.Forms.NumericUpDown
    Friend WithEvents numColumnValuesY As System.Windows.Forms.NumericUpDown
    Friend WithEvents numColumnValuesX As System.Windows.Forms.NumericUpDown
    Friend WithEvents tbColumnSplitter As System.Windows.Forms.TextBox
    Public WithEvents lbColumnSplitter As System.Windows.Forms.Label
    Friend WithEvents numColumnSplitter As System.Windows.Forms.NumericUpDown
    Public WithEvents lbValuesD As System.Windows.Forms.Label
    Friend WithEvents tbExplicitValuesD As System.Windows.Forms.TextBox
    Friend WithEvents numColumnValuesD As System.Windows.Forms.NumericUpDown
    Friend WithEvents pnExplicitValues As System.Windows.Forms.Panel
    Friend WithEvents pnColumnValues As System.Windows.Forms.Panel
    Public WithEvents gbObjects As System.Windows.Forms.GroupBox
    Public WithEvents lbLayerThickness As System.Windows.Forms.Label
    Public WithEvents lbLayerNormals As System.Windows.Forms.Label
    Friend WithEvents tbLayerThickness As System.Windows.Forms.TextBox
    Friend WithEvents tbLayerNormals As System.Windows.Forms.TextBox
    Public WithEvents cbOutputObject As System.Windows.Forms.ComboBox
    Public WithEvents lbOutputObject As System.Windows.Forms.Label
    Friend WithEvents msMain As System.Windows.Forms.MenuStrip
    Friend WithEvents tsmiTemplates As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiTemplatesOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiTemplatesSaveAs As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents lbRotate3dX As System.Windows.Forms.Label
    Public WithEvents lbRotate3dY As System.Windows.Forms.Label
    Public WithEvents lbRotate3dZ As System.Windows.Forms.Label
    Public WithEvents lbTransladationX As System.Windows.Forms.Label
    Public WithEvents lbTransladationY As System.Windows.Forms.Label
    Public WithEvents lbTransladationZ As System.Windows.Forms.Label
    Friend WithEvents tsmiTemplatesSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiTemplatesDefaults As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents numTolerance As System.Windows.Forms.NumericUpDown
    Public WithEvents lbTolerance As System.Windows.Forms.Label
    Public WithEvents cbAngleType As ComboBox
    Friend WithEvents tbEndDelimiter As TextBox
    Public WithEvents lbDelimiterEnd As Label
    Friend WithEvents tbStartDelimiter As TextBox
    Public WithEvents lbDelimiterStart As Label
    Friend WithEvents tbLinesToIgnore As TextBox
    Friend WithEvents tbHeaderEnd As TextBox
    Public WithEvents lbHeaderEnd As Label
End Class
