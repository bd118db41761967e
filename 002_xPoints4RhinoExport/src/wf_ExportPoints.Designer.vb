<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class wf_ExportPoints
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
        Me.gbUnits = New System.Windows.Forms.GroupBox()
        Me.numDecimalResolution = New System.Windows.Forms.NumericUpDown()
        Me.lbDecimalResolution = New System.Windows.Forms.Label()
        Me.tbDecimalSeparator = New System.Windows.Forms.TextBox()
        Me.lbDecimalSeparator = New System.Windows.Forms.Label()
        Me.cbUnitsCoordinates = New System.Windows.Forms.ComboBox()
        Me.lbUnitsCoordinates = New System.Windows.Forms.Label()
        Me.gbContent = New System.Windows.Forms.GroupBox()
        Me.tsContent = New System.Windows.Forms.ToolStrip()
        Me.tsContent_Add = New System.Windows.Forms.ToolStripButton()
        Me.tsContent_Edit = New System.Windows.Forms.ToolStripButton()
        Me.tsContent_Delete = New System.Windows.Forms.ToolStripButton()
        Me.tsContent_Up = New System.Windows.Forms.ToolStripButton()
        Me.tsContent_Down = New System.Windows.Forms.ToolStripButton()
        Me.lvContent = New System.Windows.Forms.ListView()
        Me.chContent_Name = New System.Windows.Forms.ColumnHeader()
        Me.chContent_Type = New System.Windows.Forms.ColumnHeader()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.numRotate3dZ = New System.Windows.Forms.NumericUpDown()
        Me.numRotate3dY = New System.Windows.Forms.NumericUpDown()
        Me.numRotate3dX = New System.Windows.Forms.NumericUpDown()
        Me.numTransladationZ = New System.Windows.Forms.NumericUpDown()
        Me.numTransladationY = New System.Windows.Forms.NumericUpDown()
        Me.numTransladationX = New System.Windows.Forms.NumericUpDown()
        Me.tcMain = New System.Windows.Forms.TabControl()
        Me.tpPreWrite = New System.Windows.Forms.TabPage()
        Me.gbObjects = New System.Windows.Forms.GroupBox()
        Me.numTolerance = New System.Windows.Forms.NumericUpDown()
        Me.lbTolerance = New System.Windows.Forms.Label()
        Me.cbCoordinatesMethod = New System.Windows.Forms.ComboBox()
        Me.lbCoordinatesMethod = New System.Windows.Forms.Label()
        Me.numDistanceBetweenCoordinates = New System.Windows.Forms.NumericUpDown()
        Me.lbDistanceBetweenCoordinates = New System.Windows.Forms.Label()
        Me.tbLayerMagnet = New System.Windows.Forms.TextBox()
        Me.tbLayerThickness = New System.Windows.Forms.TextBox()
        Me.tbLayerNormals = New System.Windows.Forms.TextBox()
        Me.lbLayerMagnet = New System.Windows.Forms.Label()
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
        Me.gbUnits.SuspendLayout()
        CType(Me.numDecimalResolution, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbContent.SuspendLayout()
        Me.tsContent.SuspendLayout()
        CType(Me.numRotate3dZ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numRotate3dY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numRotate3dX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numTransladationZ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numTransladationY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numTransladationX, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tcMain.SuspendLayout()
        Me.tpPreWrite.SuspendLayout()
        Me.gbObjects.SuspendLayout()
        CType(Me.numTolerance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numDistanceBetweenCoordinates, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbTransform.SuspendLayout()
        Me.msMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'tpFileFormat
        '
        Me.tpFileFormat.BackColor = System.Drawing.SystemColors.Control
        Me.tpFileFormat.Controls.Add(Me.gbUnits)
        Me.tpFileFormat.Controls.Add(Me.gbContent)
        Me.tpFileFormat.Location = New System.Drawing.Point(4, 23)
        Me.tpFileFormat.Name = "tpFileFormat"
        Me.tpFileFormat.Size = New System.Drawing.Size(432, 408)
        Me.tpFileFormat.TabIndex = 4
        Me.tpFileFormat.Text = "_File Format"
        '
        'gbUnits
        '
        Me.gbUnits.Controls.Add(Me.numDecimalResolution)
        Me.gbUnits.Controls.Add(Me.lbDecimalResolution)
        Me.gbUnits.Controls.Add(Me.tbDecimalSeparator)
        Me.gbUnits.Controls.Add(Me.lbDecimalSeparator)
        Me.gbUnits.Controls.Add(Me.cbUnitsCoordinates)
        Me.gbUnits.Controls.Add(Me.lbUnitsCoordinates)
        Me.gbUnits.Location = New System.Drawing.Point(10, 265)
        Me.gbUnits.Name = "gbUnits"
        Me.gbUnits.Size = New System.Drawing.Size(415, 100)
        Me.gbUnits.TabIndex = 200
        Me.gbUnits.TabStop = False
        Me.gbUnits.Text = "_Units"
        '
        'numDecimalResolution
        '
        Me.numDecimalResolution.Location = New System.Drawing.Point(210, 70)
        Me.numDecimalResolution.Name = "numDecimalResolution"
        Me.numDecimalResolution.Size = New System.Drawing.Size(75, 20)
        Me.numDecimalResolution.TabIndex = 231
        Me.numDecimalResolution.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbDecimalResolution
        '
        Me.lbDecimalResolution.Location = New System.Drawing.Point(10, 70)
        Me.lbDecimalResolution.Name = "lbDecimalResolution"
        Me.lbDecimalResolution.Size = New System.Drawing.Size(195, 20)
        Me.lbDecimalResolution.TabIndex = 230
        Me.lbDecimalResolution.Text = "_Decimal Resolution"
        Me.lbDecimalResolution.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbDecimalSeparator
        '
        Me.tbDecimalSeparator.Location = New System.Drawing.Point(210, 45)
        Me.tbDecimalSeparator.Name = "tbDecimalSeparator"
        Me.tbDecimalSeparator.Size = New System.Drawing.Size(25, 20)
        Me.tbDecimalSeparator.TabIndex = 221
        '
        'lbDecimalSeparator
        '
        Me.lbDecimalSeparator.Location = New System.Drawing.Point(10, 45)
        Me.lbDecimalSeparator.Name = "lbDecimalSeparator"
        Me.lbDecimalSeparator.Size = New System.Drawing.Size(195, 20)
        Me.lbDecimalSeparator.TabIndex = 220
        Me.lbDecimalSeparator.Text = "_Decimal Separator"
        Me.lbDecimalSeparator.TextAlign = System.Drawing.ContentAlignment.MiddleRight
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
        'gbContent
        '
        Me.gbContent.BackColor = System.Drawing.Color.Transparent
        Me.gbContent.Controls.Add(Me.tsContent)
        Me.gbContent.Controls.Add(Me.lvContent)
        Me.gbContent.Location = New System.Drawing.Point(10, 10)
        Me.gbContent.Name = "gbContent"
        Me.gbContent.Size = New System.Drawing.Size(415, 250)
        Me.gbContent.TabIndex = 100
        Me.gbContent.TabStop = False
        Me.gbContent.Text = "_Content"
        '
        'tsContent
        '
        Me.tsContent.Dock = System.Windows.Forms.DockStyle.None
        Me.tsContent.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsContent.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsContent_Add, Me.tsContent_Edit, Me.tsContent_Delete, Me.tsContent_Up, Me.tsContent_Down})
        Me.tsContent.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.tsContent.Location = New System.Drawing.Point(335, 20)
        Me.tsContent.Name = "tsContent"
        Me.tsContent.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsContent.Size = New System.Drawing.Size(70, 111)
        Me.tsContent.TabIndex = 112
        '
        'tsContent_Add
        '
        Me.tsContent_Add.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsContent_Add.Name = "tsContent_Add"
        Me.tsContent_Add.Size = New System.Drawing.Size(68, 20)
        Me.tsContent_Add.Text = "_Add"
        '
        'tsContent_Edit
        '
        Me.tsContent_Edit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsContent_Edit.Name = "tsContent_Edit"
        Me.tsContent_Edit.Size = New System.Drawing.Size(68, 20)
        Me.tsContent_Edit.Text = "_Edit"
        '
        'tsContent_Delete
        '
        Me.tsContent_Delete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsContent_Delete.Name = "tsContent_Delete"
        Me.tsContent_Delete.Size = New System.Drawing.Size(68, 20)
        Me.tsContent_Delete.Text = "_Delete"
        '
        'tsContent_Up
        '
        Me.tsContent_Up.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsContent_Up.Name = "tsContent_Up"
        Me.tsContent_Up.Size = New System.Drawing.Size(68, 20)
        Me.tsContent_Up.Text = "_Up"
        '
        'tsContent_Down
        '
        Me.tsContent_Down.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsContent_Down.Name = "tsContent_Down"
        Me.tsContent_Down.Size = New System.Drawing.Size(68, 20)
        Me.tsContent_Down.Text = "_Down"
        '
        'lvContent
        '
        Me.lvContent.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chContent_Name, Me.chContent_Type})
        Me.lvContent.FullRowSelect = True
        Me.lvContent.HideSelection = False
        Me.lvContent.Location = New System.Drawing.Point(10, 20)
        Me.lvContent.MultiSelect = False
        Me.lvContent.Name = "lvContent"
        Me.lvContent.Size = New System.Drawing.Size(320, 220)
        Me.lvContent.TabIndex = 111
        Me.lvContent.UseCompatibleStateImageBehavior = False
        Me.lvContent.View = System.Windows.Forms.View.Details
        '
        'chContent_Name
        '
        Me.chContent_Name.Text = "_Name"
        Me.chContent_Name.Width = 200
        '
        'chContent_Type
        '
        Me.chContent_Type.Text = "_Type"
        Me.chContent_Type.Width = 95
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
        Me.tcMain.Controls.Add(Me.tpPreWrite)
        Me.tcMain.Location = New System.Drawing.Point(10, 30)
        Me.tcMain.Name = "tcMain"
        Me.tcMain.SelectedIndex = 0
        Me.tcMain.Size = New System.Drawing.Size(440, 435)
        Me.tcMain.TabIndex = 10
        '
        'tpPreWrite
        '
        Me.tpPreWrite.BackColor = System.Drawing.SystemColors.Control
        Me.tpPreWrite.Controls.Add(Me.gbObjects)
        Me.tpPreWrite.Controls.Add(Me.gbTransform)
        Me.tpPreWrite.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tpPreWrite.Location = New System.Drawing.Point(4, 23)
        Me.tpPreWrite.Name = "tpPreWrite"
        Me.tpPreWrite.Size = New System.Drawing.Size(432, 408)
        Me.tpPreWrite.TabIndex = 3
        Me.tpPreWrite.Text = "_Pre Write"
        '
        'gbObjects
        '
        Me.gbObjects.BackColor = System.Drawing.Color.Transparent
        Me.gbObjects.Controls.Add(Me.numTolerance)
        Me.gbObjects.Controls.Add(Me.lbTolerance)
        Me.gbObjects.Controls.Add(Me.cbCoordinatesMethod)
        Me.gbObjects.Controls.Add(Me.lbCoordinatesMethod)
        Me.gbObjects.Controls.Add(Me.numDistanceBetweenCoordinates)
        Me.gbObjects.Controls.Add(Me.lbDistanceBetweenCoordinates)
        Me.gbObjects.Controls.Add(Me.tbLayerMagnet)
        Me.gbObjects.Controls.Add(Me.tbLayerThickness)
        Me.gbObjects.Controls.Add(Me.tbLayerNormals)
        Me.gbObjects.Controls.Add(Me.lbLayerMagnet)
        Me.gbObjects.Controls.Add(Me.lbLayerThickness)
        Me.gbObjects.Controls.Add(Me.lbLayerNormals)
        Me.gbObjects.Location = New System.Drawing.Point(10, 135)
        Me.gbObjects.Name = "gbObjects"
        Me.gbObjects.Size = New System.Drawing.Size(415, 175)
        Me.gbObjects.TabIndex = 500
        Me.gbObjects.TabStop = False
        Me.gbObjects.Text = "_Objects"
        '
        'numTolerance
        '
        Me.numTolerance.Location = New System.Drawing.Point(210, 20)
        Me.numTolerance.Name = "numTolerance"
        Me.numTolerance.Size = New System.Drawing.Size(75, 20)
        Me.numTolerance.TabIndex = 511
        Me.numTolerance.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbTolerance
        '
        Me.lbTolerance.Location = New System.Drawing.Point(10, 20)
        Me.lbTolerance.Name = "lbTolerance"
        Me.lbTolerance.Size = New System.Drawing.Size(195, 20)
        Me.lbTolerance.TabIndex = 510
        Me.lbTolerance.Text = "_Tolerance"
        Me.lbTolerance.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbCoordinatesMethod
        '
        Me.cbCoordinatesMethod.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbCoordinatesMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbCoordinatesMethod.FormattingEnabled = True
        Me.cbCoordinatesMethod.Location = New System.Drawing.Point(210, 45)
        Me.cbCoordinatesMethod.Name = "cbCoordinatesMethod"
        Me.cbCoordinatesMethod.Size = New System.Drawing.Size(195, 22)
        Me.cbCoordinatesMethod.TabIndex = 521
        '
        'lbCoordinatesMethod
        '
        Me.lbCoordinatesMethod.Location = New System.Drawing.Point(10, 45)
        Me.lbCoordinatesMethod.Name = "lbCoordinatesMethod"
        Me.lbCoordinatesMethod.Size = New System.Drawing.Size(195, 20)
        Me.lbCoordinatesMethod.TabIndex = 520
        Me.lbCoordinatesMethod.Text = "_Coordinates Method"
        Me.lbCoordinatesMethod.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'numDistanceBetweenCoordinates
        '
        Me.numDistanceBetweenCoordinates.Location = New System.Drawing.Point(210, 70)
        Me.numDistanceBetweenCoordinates.Name = "numDistanceBetweenCoordinates"
        Me.numDistanceBetweenCoordinates.Size = New System.Drawing.Size(75, 20)
        Me.numDistanceBetweenCoordinates.TabIndex = 531
        Me.numDistanceBetweenCoordinates.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbDistanceBetweenCoordinates
        '
        Me.lbDistanceBetweenCoordinates.Location = New System.Drawing.Point(10, 70)
        Me.lbDistanceBetweenCoordinates.Name = "lbDistanceBetweenCoordinates"
        Me.lbDistanceBetweenCoordinates.Size = New System.Drawing.Size(195, 20)
        Me.lbDistanceBetweenCoordinates.TabIndex = 530
        Me.lbDistanceBetweenCoordinates.Text = "_Distance Between Coordinates"
        Me.lbDistanceBetweenCoordinates.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbLayerMagnet
        '
        Me.tbLayerMagnet.Location = New System.Drawing.Point(210, 145)
        Me.tbLayerMagnet.Name = "tbLayerMagnet"
        Me.tbLayerMagnet.Size = New System.Drawing.Size(195, 20)
        Me.tbLayerMagnet.TabIndex = 561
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
        'lbLayerMagnet
        '
        Me.lbLayerMagnet.Location = New System.Drawing.Point(10, 145)
        Me.lbLayerMagnet.Name = "lbLayerMagnet"
        Me.lbLayerMagnet.Size = New System.Drawing.Size(195, 20)
        Me.lbLayerMagnet.TabIndex = 560
        Me.lbLayerMagnet.Text = "_Layer Magnet"
        Me.lbLayerMagnet.TextAlign = System.Drawing.ContentAlignment.MiddleRight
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
        'wf_ExportPoints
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
        Me.Name = "wf_ExportPoints"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "_Export 3D Points"
        Me.tpFileFormat.ResumeLayout(False)
        Me.gbUnits.ResumeLayout(False)
        Me.gbUnits.PerformLayout()
        CType(Me.numDecimalResolution, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbContent.ResumeLayout(False)
        Me.gbContent.PerformLayout()
        Me.tsContent.ResumeLayout(False)
        Me.tsContent.PerformLayout()
        CType(Me.numRotate3dZ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numRotate3dY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numRotate3dX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numTransladationZ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numTransladationY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numTransladationX, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tcMain.ResumeLayout(False)
        Me.tpPreWrite.ResumeLayout(False)
        Me.gbObjects.ResumeLayout(False)
        Me.gbObjects.PerformLayout()
        CType(Me.numTolerance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numDistanceBetweenCoordinates, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbTransform.ResumeLayout(False)
        Me.msMain.ResumeLayout(False)
        Me.msMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents tpFileFormat As System.Windows.Forms.TabPage
    Friend WithEvents btCancel As System.Windows.Forms.Button
    Friend WithEvents tcMain As System.Windows.Forms.TabControl
    Friend WithEvents tpPreWrite As System.Windows.Forms.TabPage
    Friend WithEvents gbTransform As System.Windows.Forms.GroupBox
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents gbContent As System.Windows.Forms.GroupBox
    Friend WithEvents lvContent As System.Windows.Forms.ListView
    Friend WithEvents chContent_Name As System.Windows.Forms.ColumnHeader
    Friend WithEvents chContent_Type As System.Windows.Forms.ColumnHeader
    Friend WithEvents tsContent As System.Windows.Forms.ToolStrip
    Friend WithEvents tsContent_Add As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsContent_Edit As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsContent_Delete As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsContent_Up As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsContent_Down As System.Windows.Forms.ToolStripButton
    Friend WithEvents gbUnits As System.Windows.Forms.GroupBox
    Friend WithEvents cbUnitsCoordinates As System.Windows.Forms.ComboBox
    Friend WithEvents lbUnitsCoordinates As System.Windows.Forms.Label
    Friend WithEvents tbDecimalSeparator As System.Windows.Forms.TextBox
    Friend WithEvents lbDecimalSeparator As System.Windows.Forms.Label
    Friend WithEvents numDecimalResolution As System.Windows.Forms.NumericUpDown
    Friend WithEvents lbDecimalResolution As System.Windows.Forms.Label
    Friend WithEvents lbTransladation As System.Windows.Forms.Label
    Friend WithEvents numRotate3dZ As System.Windows.Forms.NumericUpDown
    Friend WithEvents numRotate3dY As System.Windows.Forms.NumericUpDown
    Friend WithEvents numRotate3dX As System.Windows.Forms.NumericUpDown
    Friend WithEvents lbRotate3d As System.Windows.Forms.Label
    Friend WithEvents numTransladationZ As System.Windows.Forms.NumericUpDown
    Friend WithEvents numTransladationY As System.Windows.Forms.NumericUpDown
    Friend WithEvents numTransladationX As System.Windows.Forms.NumericUpDown
    Friend WithEvents gbObjects As System.Windows.Forms.GroupBox
    Friend WithEvents numTolerance As System.Windows.Forms.NumericUpDown
    Friend WithEvents lbTolerance As System.Windows.Forms.Label
    Friend WithEvents cbCoordinatesMethod As System.Windows.Forms.ComboBox
    Friend WithEvents lbCoordinatesMethod As System.Windows.Forms.Label
    Friend WithEvents numDistanceBetweenCoordinates As System.Windows.Forms.NumericUpDown
    Friend WithEvents lbDistanceBetweenCoordinates As System.Windows.Forms.Label
    Friend WithEvents lbLayerMagnet As System.Windows.Forms.Label
    Friend WithEvents lbLayerThickness As System.Windows.Forms.Label
    Friend WithEvents lbLayerNormals As System.Windows.Forms.Label
    Friend WithEvents tbLayerMagnet As System.Windows.Forms.TextBox
    Friend WithEvents tbLayerThickness As System.Windows.Forms.TextBox
    Friend WithEvents tbLayerNormals As System.Windows.Forms.TextBox
    Friend WithEvents msMain As System.Windows.Forms.MenuStrip
    Friend WithEvents tsmiTemplates As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiTemplatesOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiTemplatesSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiTemplatesSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiTemplatesDefaults As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lbRotate3dX As System.Windows.Forms.Label
    Friend WithEvents lbRotate3dY As System.Windows.Forms.Label
    Friend WithEvents lbRotate3dZ As System.Windows.Forms.Label
    Friend WithEvents lbTransladationX As System.Windows.Forms.Label
    Friend WithEvents lbTransladationY As System.Windows.Forms.Label
    Friend WithEvents lbTransladationZ As System.Windows.Forms.Label
End Class
