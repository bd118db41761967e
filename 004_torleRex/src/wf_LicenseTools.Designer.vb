<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class wf_LicenseTools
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
        Me.components = New System.ComponentModel.Container()
        Me.ToolStripContainer1 = New System.Windows.Forms.ToolStripContainer()
        Me.pLicenseData = New System.Windows.Forms.Panel()
        Me.tsExpirationDate = New System.Windows.Forms.ToolStrip()
        Me.tsddbExpirationDate = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsddbExpirationDate_LocalDrive = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsddbExpirationDate_RemovableDrive = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsddbExpirationDate_Remote = New System.Windows.Forms.ToolStripMenuItem()
        Me.pbSessionExpiration = New System.Windows.Forms.PictureBox()
        Me.lbSessionExpirationInfo = New System.Windows.Forms.Label()
        Me.dtpSessionExpiration = New System.Windows.Forms.DateTimePicker()
        Me.lbSessionExpiration = New System.Windows.Forms.Label()
        Me.tsDriveList = New System.Windows.Forms.ToolStrip()
        Me.tsddbDriveList = New System.Windows.Forms.ToolStripDropDownButton()
        Me.lbSerialNumber = New System.Windows.Forms.Label()
        Me.tbSerialNumber = New System.Windows.Forms.TextBox()
        Me.lbExpirationDateInfo = New System.Windows.Forms.Label()
        Me.numVersion = New System.Windows.Forms.NumericUpDown()
        Me.lbVersion = New System.Windows.Forms.Label()
        Me.dtpLastUsageDate = New System.Windows.Forms.DateTimePicker()
        Me.lbLastUsageDate = New System.Windows.Forms.Label()
        Me.dtpExpirationDate = New System.Windows.Forms.DateTimePicker()
        Me.lbExpirationDate = New System.Windows.Forms.Label()
        Me.tbCompany = New System.Windows.Forms.TextBox()
        Me.lbCompany = New System.Windows.Forms.Label()
        Me.tbVolumeInfo = New System.Windows.Forms.TextBox()
        Me.lbVolumeInfo = New System.Windows.Forms.Label()
        Me.cbType = New System.Windows.Forms.ComboBox()
        Me.lbType = New System.Windows.Forms.Label()
        Me.tbApp = New System.Windows.Forms.TextBox()
        Me.lbApp = New System.Windows.Forms.Label()
        Me.pLicenseInfo = New System.Windows.Forms.Panel()
        Me.tsLicenseLocation = New System.Windows.Forms.ToolStrip()
        Me.tsLicenseLocation_LocalPath = New System.Windows.Forms.ToolStripButton()
        Me.tsLicenseLocation_RemotePath = New System.Windows.Forms.ToolStripButton()
        Me.tbLicenseInfo = New System.Windows.Forms.TextBox()
        Me.lbLicenseLocation = New System.Windows.Forms.Label()
        Me.cbLicenseLocation = New System.Windows.Forms.ComboBox()
        Me.lbLicenseInfo = New System.Windows.Forms.Label()
        Me.cbValidated = New System.Windows.Forms.ComboBox()
        Me.lbValidated = New System.Windows.Forms.Label()
        Me.msMain = New System.Windows.Forms.MenuStrip()
        Me.msMainLicense = New System.Windows.Forms.ToolStripMenuItem()
        Me.msMainLicense_Load = New System.Windows.Forms.ToolStripMenuItem()
        Me.msMainLicense_Load_Active = New System.Windows.Forms.ToolStripMenuItem()
        Me.msMainLicense_Load_Separator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.msMainLicense_Load_Settings = New System.Windows.Forms.ToolStripMenuItem()
        Me.msMainLicense_Load_RemovableDrive = New System.Windows.Forms.ToolStripMenuItem()
        Me.msMainLicense_Load_LocalDrive = New System.Windows.Forms.ToolStripMenuItem()
        Me.msMainLicense_Load_Remote = New System.Windows.Forms.ToolStripMenuItem()
        Me.msMainLicense_Save = New System.Windows.Forms.ToolStripMenuItem()
        Me.msMainLicense_Save_Settings = New System.Windows.Forms.ToolStripMenuItem()
        Me.msMainLicense_Save_RemovableDrive = New System.Windows.Forms.ToolStripMenuItem()
        Me.msMainLicense_Save_LocalDrive = New System.Windows.Forms.ToolStripMenuItem()
        Me.msMainLicense_Save_Remote = New System.Windows.Forms.ToolStripMenuItem()
        Me.msMainLicense_Delete = New System.Windows.Forms.ToolStripMenuItem()
        Me.msMainLicense_Delete_Settings = New System.Windows.Forms.ToolStripMenuItem()
        Me.msMainLicense_Delete_RemovableDrive = New System.Windows.Forms.ToolStripMenuItem()
        Me.msMainLicense_Delete_LocalDrive = New System.Windows.Forms.ToolStripMenuItem()
        Me.msMainLicense_Delete_Remote = New System.Windows.Forms.ToolStripMenuItem()
        Me.msMainTools = New System.Windows.Forms.ToolStripMenuItem()
        Me.msMainTools_LastValidationLog = New System.Windows.Forms.ToolStripMenuItem()
        Me.msMainTools_DecodeFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.msMainTools_AppDataFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.msMainTools_Separator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.msMainTools_RefreshDrives = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.tUpdateMenu = New System.Windows.Forms.Timer(Me.components)
        Me.ToolStripContainer1.ContentPanel.SuspendLayout()
        Me.ToolStripContainer1.TopToolStripPanel.SuspendLayout()
        Me.ToolStripContainer1.SuspendLayout()
        Me.pLicenseData.SuspendLayout()
        Me.tsExpirationDate.SuspendLayout()
        CType(Me.pbSessionExpiration, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tsDriveList.SuspendLayout()
        CType(Me.numVersion, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pLicenseInfo.SuspendLayout()
        Me.tsLicenseLocation.SuspendLayout()
        Me.msMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStripContainer1
        '
        '
        'ToolStripContainer1.ContentPanel
        '
        Me.ToolStripContainer1.ContentPanel.AutoScroll = True
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.pLicenseData)
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.pLicenseInfo)
        Me.ToolStripContainer1.ContentPanel.Size = New System.Drawing.Size(459, 427)
        Me.ToolStripContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToolStripContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripContainer1.Name = "ToolStripContainer1"
        Me.ToolStripContainer1.Size = New System.Drawing.Size(459, 451)
        Me.ToolStripContainer1.TabIndex = 21
        Me.ToolStripContainer1.Text = "ToolStripContainer1"
        '
        'ToolStripContainer1.TopToolStripPanel
        '
        Me.ToolStripContainer1.TopToolStripPanel.Controls.Add(Me.msMain)
        '
        'pLicenseData
        '
        Me.pLicenseData.Controls.Add(Me.tsExpirationDate)
        Me.pLicenseData.Controls.Add(Me.pbSessionExpiration)
        Me.pLicenseData.Controls.Add(Me.lbSessionExpirationInfo)
        Me.pLicenseData.Controls.Add(Me.dtpSessionExpiration)
        Me.pLicenseData.Controls.Add(Me.lbSessionExpiration)
        Me.pLicenseData.Controls.Add(Me.tsDriveList)
        Me.pLicenseData.Controls.Add(Me.lbSerialNumber)
        Me.pLicenseData.Controls.Add(Me.tbSerialNumber)
        Me.pLicenseData.Controls.Add(Me.lbExpirationDateInfo)
        Me.pLicenseData.Controls.Add(Me.numVersion)
        Me.pLicenseData.Controls.Add(Me.lbVersion)
        Me.pLicenseData.Controls.Add(Me.dtpLastUsageDate)
        Me.pLicenseData.Controls.Add(Me.lbLastUsageDate)
        Me.pLicenseData.Controls.Add(Me.dtpExpirationDate)
        Me.pLicenseData.Controls.Add(Me.lbExpirationDate)
        Me.pLicenseData.Controls.Add(Me.tbCompany)
        Me.pLicenseData.Controls.Add(Me.lbCompany)
        Me.pLicenseData.Controls.Add(Me.tbVolumeInfo)
        Me.pLicenseData.Controls.Add(Me.lbVolumeInfo)
        Me.pLicenseData.Controls.Add(Me.cbType)
        Me.pLicenseData.Controls.Add(Me.lbType)
        Me.pLicenseData.Controls.Add(Me.tbApp)
        Me.pLicenseData.Controls.Add(Me.lbApp)
        Me.pLicenseData.Location = New System.Drawing.Point(10, 141)
        Me.pLicenseData.Name = "pLicenseData"
        Me.pLicenseData.Size = New System.Drawing.Size(440, 274)
        Me.pLicenseData.TabIndex = 200
        '
        'tsExpirationDate
        '
        Me.tsExpirationDate.Dock = System.Windows.Forms.DockStyle.None
        Me.tsExpirationDate.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsExpirationDate.GripMargin = New System.Windows.Forms.Padding(0)
        Me.tsExpirationDate.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsExpirationDate.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.tsExpirationDate.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsddbExpirationDate})
        Me.tsExpirationDate.Location = New System.Drawing.Point(280, 170)
        Me.tsExpirationDate.Name = "tsExpirationDate"
        Me.tsExpirationDate.Padding = New System.Windows.Forms.Padding(0)
        Me.tsExpirationDate.Size = New System.Drawing.Size(35, 27)
        Me.tsExpirationDate.TabIndex = 287
        Me.tsExpirationDate.Text = "ToolStrip1"
        '
        'tsddbExpirationDate
        '
        Me.tsddbExpirationDate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsddbExpirationDate.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsddbExpirationDate_LocalDrive, Me.tsddbExpirationDate_RemovableDrive, Me.tsddbExpirationDate_Remote})
        Me.tsddbExpirationDate.Enabled = False
        Me.tsddbExpirationDate.Image = My.Resources.Resources.icon_calendar_32
        Me.tsddbExpirationDate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsddbExpirationDate.Name = "tsddbExpirationDate"
        Me.tsddbExpirationDate.Size = New System.Drawing.Size(33, 24)
        Me.tsddbExpirationDate.Text = "Expiration Date"
        '
        'tsddbExpirationDate_LocalDrive
        '
        Me.tsddbExpirationDate_LocalDrive.Name = "tsddbExpirationDate_LocalDrive"
        Me.tsddbExpirationDate_LocalDrive.Size = New System.Drawing.Size(155, 22)
        Me.tsddbExpirationDate_LocalDrive.Text = "Local Drive"
        '
        'tsddbExpirationDate_RemovableDrive
        '
        Me.tsddbExpirationDate_RemovableDrive.Name = "tsddbExpirationDate_RemovableDrive"
        Me.tsddbExpirationDate_RemovableDrive.Size = New System.Drawing.Size(155, 22)
        Me.tsddbExpirationDate_RemovableDrive.Text = "Removable Drive"
        '
        'tsddbExpirationDate_Remote
        '
        Me.tsddbExpirationDate_Remote.Name = "tsddbExpirationDate_Remote"
        Me.tsddbExpirationDate_Remote.Size = New System.Drawing.Size(155, 22)
        Me.tsddbExpirationDate_Remote.Text = "Remote"
        '
        'pbSessionExpiration
        '
        Me.pbSessionExpiration.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbSessionExpiration.Image = My.Resources.Resources.icon_hourglass_32_gray
        Me.pbSessionExpiration.Location = New System.Drawing.Point(280, 220)
        Me.pbSessionExpiration.Name = "pbSessionExpiration"
        Me.pbSessionExpiration.Size = New System.Drawing.Size(20, 20)
        Me.pbSessionExpiration.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbSessionExpiration.TabIndex = 285
        Me.pbSessionExpiration.TabStop = False
        Me.ToolTip.SetToolTip(Me.pbSessionExpiration, "Extend to Maximum")
        '
        'lbSessionExpirationInfo
        '
        Me.lbSessionExpirationInfo.Location = New System.Drawing.Point(305, 220)
        Me.lbSessionExpirationInfo.Name = "lbSessionExpirationInfo"
        Me.lbSessionExpirationInfo.Size = New System.Drawing.Size(135, 25)
        Me.lbSessionExpirationInfo.TabIndex = 286
        Me.lbSessionExpirationInfo.Text = "Expires in {999} seconds"
        Me.lbSessionExpirationInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dtpSessionExpiration
        '
        Me.dtpSessionExpiration.Enabled = False
        Me.dtpSessionExpiration.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.dtpSessionExpiration.Location = New System.Drawing.Point(125, 220)
        Me.dtpSessionExpiration.Name = "dtpSessionExpiration"
        Me.dtpSessionExpiration.Size = New System.Drawing.Size(150, 20)
        Me.dtpSessionExpiration.TabIndex = 284
        '
        'lbSessionExpiration
        '
        Me.lbSessionExpiration.Location = New System.Drawing.Point(10, 220)
        Me.lbSessionExpiration.Name = "lbSessionExpiration"
        Me.lbSessionExpiration.Size = New System.Drawing.Size(110, 25)
        Me.lbSessionExpiration.TabIndex = 283
        Me.lbSessionExpiration.Text = "Session Expiration"
        Me.lbSessionExpiration.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tsDriveList
        '
        Me.tsDriveList.Dock = System.Windows.Forms.DockStyle.None
        Me.tsDriveList.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsDriveList.GripMargin = New System.Windows.Forms.Padding(0)
        Me.tsDriveList.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsDriveList.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.tsDriveList.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsddbDriveList})
        Me.tsDriveList.Location = New System.Drawing.Point(280, 120)
        Me.tsDriveList.Name = "tsDriveList"
        Me.tsDriveList.Padding = New System.Windows.Forms.Padding(0)
        Me.tsDriveList.Size = New System.Drawing.Size(35, 27)
        Me.tsDriveList.TabIndex = 252
        Me.tsDriveList.Text = "ToolStrip1"
        '
        'tsddbDriveList
        '
        Me.tsddbDriveList.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsddbDriveList.Enabled = False
        Me.tsddbDriveList.Image = My.Resources.Resources.icon_usb_32
        Me.tsddbDriveList.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsddbDriveList.Name = "tsddbDriveList"
        Me.tsddbDriveList.Size = New System.Drawing.Size(33, 24)
        Me.tsddbDriveList.Text = "Removable Drives"
        Me.tsddbDriveList.ToolTipText = "Drive List"
        '
        'lbSerialNumber
        '
        Me.lbSerialNumber.Location = New System.Drawing.Point(10, 145)
        Me.lbSerialNumber.Name = "lbSerialNumber"
        Me.lbSerialNumber.Size = New System.Drawing.Size(110, 25)
        Me.lbSerialNumber.TabIndex = 260
        Me.lbSerialNumber.Text = "Serial Number"
        Me.lbSerialNumber.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbSerialNumber
        '
        Me.tbSerialNumber.Location = New System.Drawing.Point(125, 145)
        Me.tbSerialNumber.Name = "tbSerialNumber"
        Me.tbSerialNumber.Size = New System.Drawing.Size(150, 20)
        Me.tbSerialNumber.TabIndex = 261
        '
        'lbExpirationDateInfo
        '
        Me.lbExpirationDateInfo.Location = New System.Drawing.Point(320, 170)
        Me.lbExpirationDateInfo.Name = "lbExpirationDateInfo"
        Me.lbExpirationDateInfo.Size = New System.Drawing.Size(120, 25)
        Me.lbExpirationDateInfo.TabIndex = 282
        Me.lbExpirationDateInfo.Text = "Expires in {999} days"
        Me.lbExpirationDateInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'numVersion
        '
        Me.numVersion.Location = New System.Drawing.Point(125, 70)
        Me.numVersion.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.numVersion.Name = "numVersion"
        Me.numVersion.Size = New System.Drawing.Size(45, 20)
        Me.numVersion.TabIndex = 231
        Me.numVersion.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.numVersion.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lbVersion
        '
        Me.lbVersion.Location = New System.Drawing.Point(10, 70)
        Me.lbVersion.Name = "lbVersion"
        Me.lbVersion.Size = New System.Drawing.Size(110, 25)
        Me.lbVersion.TabIndex = 230
        Me.lbVersion.Text = "Version"
        Me.lbVersion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dtpLastUsageDate
        '
        Me.dtpLastUsageDate.CustomFormat = "dd/MM/yyyy hh:mm:ss"
        Me.dtpLastUsageDate.Enabled = False
        Me.dtpLastUsageDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpLastUsageDate.Location = New System.Drawing.Point(125, 195)
        Me.dtpLastUsageDate.Name = "dtpLastUsageDate"
        Me.dtpLastUsageDate.Size = New System.Drawing.Size(150, 20)
        Me.dtpLastUsageDate.TabIndex = 281
        '
        'lbLastUsageDate
        '
        Me.lbLastUsageDate.Location = New System.Drawing.Point(10, 195)
        Me.lbLastUsageDate.Name = "lbLastUsageDate"
        Me.lbLastUsageDate.Size = New System.Drawing.Size(110, 25)
        Me.lbLastUsageDate.TabIndex = 280
        Me.lbLastUsageDate.Text = "Last Usage Date"
        Me.lbLastUsageDate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dtpExpirationDate
        '
        Me.dtpExpirationDate.Enabled = False
        Me.dtpExpirationDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpExpirationDate.Location = New System.Drawing.Point(125, 170)
        Me.dtpExpirationDate.Name = "dtpExpirationDate"
        Me.dtpExpirationDate.Size = New System.Drawing.Size(150, 20)
        Me.dtpExpirationDate.TabIndex = 271
        '
        'lbExpirationDate
        '
        Me.lbExpirationDate.Location = New System.Drawing.Point(10, 170)
        Me.lbExpirationDate.Name = "lbExpirationDate"
        Me.lbExpirationDate.Size = New System.Drawing.Size(110, 25)
        Me.lbExpirationDate.TabIndex = 270
        Me.lbExpirationDate.Text = "Expiration Date"
        Me.lbExpirationDate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbCompany
        '
        Me.tbCompany.Location = New System.Drawing.Point(125, 95)
        Me.tbCompany.Name = "tbCompany"
        Me.tbCompany.Size = New System.Drawing.Size(150, 20)
        Me.tbCompany.TabIndex = 241
        '
        'lbCompany
        '
        Me.lbCompany.Location = New System.Drawing.Point(10, 95)
        Me.lbCompany.Name = "lbCompany"
        Me.lbCompany.Size = New System.Drawing.Size(110, 25)
        Me.lbCompany.TabIndex = 240
        Me.lbCompany.Text = "Company"
        Me.lbCompany.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbVolumeInfo
        '
        Me.tbVolumeInfo.Location = New System.Drawing.Point(125, 120)
        Me.tbVolumeInfo.Name = "tbVolumeInfo"
        Me.tbVolumeInfo.Size = New System.Drawing.Size(150, 20)
        Me.tbVolumeInfo.TabIndex = 251
        '
        'lbVolumeInfo
        '
        Me.lbVolumeInfo.Location = New System.Drawing.Point(10, 120)
        Me.lbVolumeInfo.Name = "lbVolumeInfo"
        Me.lbVolumeInfo.Size = New System.Drawing.Size(110, 25)
        Me.lbVolumeInfo.TabIndex = 250
        Me.lbVolumeInfo.Text = "Volume Info"
        Me.lbVolumeInfo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbType
        '
        Me.cbType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbType.FormattingEnabled = True
        Me.cbType.Items.AddRange(New Object() {"Unset", "Beta", "Free", "Evaluation", "Not_For_Resale", "Commercial"})
        Me.cbType.Location = New System.Drawing.Point(125, 20)
        Me.cbType.Name = "cbType"
        Me.cbType.Size = New System.Drawing.Size(150, 22)
        Me.cbType.TabIndex = 211
        '
        'lbType
        '
        Me.lbType.Location = New System.Drawing.Point(10, 20)
        Me.lbType.Name = "lbType"
        Me.lbType.Size = New System.Drawing.Size(110, 25)
        Me.lbType.TabIndex = 210
        Me.lbType.Text = "Type"
        Me.lbType.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbApp
        '
        Me.tbApp.Enabled = False
        Me.tbApp.Location = New System.Drawing.Point(125, 45)
        Me.tbApp.Name = "tbApp"
        Me.tbApp.ReadOnly = True
        Me.tbApp.Size = New System.Drawing.Size(150, 20)
        Me.tbApp.TabIndex = 221
        '
        'lbApp
        '
        Me.lbApp.Enabled = False
        Me.lbApp.Location = New System.Drawing.Point(10, 45)
        Me.lbApp.Name = "lbApp"
        Me.lbApp.Size = New System.Drawing.Size(110, 25)
        Me.lbApp.TabIndex = 220
        Me.lbApp.Text = "App"
        Me.lbApp.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pLicenseInfo
        '
        Me.pLicenseInfo.Controls.Add(Me.tsLicenseLocation)
        Me.pLicenseInfo.Controls.Add(Me.tbLicenseInfo)
        Me.pLicenseInfo.Controls.Add(Me.lbLicenseLocation)
        Me.pLicenseInfo.Controls.Add(Me.cbLicenseLocation)
        Me.pLicenseInfo.Controls.Add(Me.lbLicenseInfo)
        Me.pLicenseInfo.Controls.Add(Me.cbValidated)
        Me.pLicenseInfo.Controls.Add(Me.lbValidated)
        Me.pLicenseInfo.Location = New System.Drawing.Point(10, 10)
        Me.pLicenseInfo.Name = "pLicenseInfo"
        Me.pLicenseInfo.Size = New System.Drawing.Size(440, 125)
        Me.pLicenseInfo.TabIndex = 100
        '
        'tsLicenseLocation
        '
        Me.tsLicenseLocation.Dock = System.Windows.Forms.DockStyle.None
        Me.tsLicenseLocation.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsLicenseLocation.GripMargin = New System.Windows.Forms.Padding(0)
        Me.tsLicenseLocation.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsLicenseLocation.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.tsLicenseLocation.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsLicenseLocation_LocalPath, Me.tsLicenseLocation_RemotePath})
        Me.tsLicenseLocation.Location = New System.Drawing.Point(280, 20)
        Me.tsLicenseLocation.Name = "tsLicenseLocation"
        Me.tsLicenseLocation.Padding = New System.Windows.Forms.Padding(0)
        Me.tsLicenseLocation.Size = New System.Drawing.Size(50, 27)
        Me.tsLicenseLocation.TabIndex = 288
        Me.tsLicenseLocation.Text = "ToolStrip1"
        '
        'tsLicenseLocation_LocalPath
        '
        Me.tsLicenseLocation_LocalPath.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsLicenseLocation_LocalPath.Enabled = False
        Me.tsLicenseLocation_LocalPath.Image = My.Resources.Resources.icon_folder_32
        Me.tsLicenseLocation_LocalPath.ImageTransparentColor = System.Drawing.Color.White
        Me.tsLicenseLocation_LocalPath.Name = "tsLicenseLocation_LocalPath"
        Me.tsLicenseLocation_LocalPath.Size = New System.Drawing.Size(24, 24)
        Me.tsLicenseLocation_LocalPath.Text = "Browse Local Folder"
        '
        'tsLicenseLocation_RemotePath
        '
        Me.tsLicenseLocation_RemotePath.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsLicenseLocation_RemotePath.Enabled = False
        Me.tsLicenseLocation_RemotePath.Image = My.Resources.Resources.icon_internet_32
        Me.tsLicenseLocation_RemotePath.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsLicenseLocation_RemotePath.Name = "tsLicenseLocation_RemotePath"
        Me.tsLicenseLocation_RemotePath.Size = New System.Drawing.Size(24, 24)
        Me.tsLicenseLocation_RemotePath.Text = "Browse Remote File"
        '
        'tbLicenseInfo
        '
        Me.tbLicenseInfo.Enabled = False
        Me.tbLicenseInfo.Location = New System.Drawing.Point(125, 70)
        Me.tbLicenseInfo.Multiline = True
        Me.tbLicenseInfo.Name = "tbLicenseInfo"
        Me.tbLicenseInfo.ReadOnly = True
        Me.tbLicenseInfo.Size = New System.Drawing.Size(310, 50)
        Me.tbLicenseInfo.TabIndex = 131
        '
        'lbLicenseLocation
        '
        Me.lbLicenseLocation.Enabled = False
        Me.lbLicenseLocation.Location = New System.Drawing.Point(10, 20)
        Me.lbLicenseLocation.Name = "lbLicenseLocation"
        Me.lbLicenseLocation.Size = New System.Drawing.Size(110, 25)
        Me.lbLicenseLocation.TabIndex = 110
        Me.lbLicenseLocation.Text = "License Location"
        Me.lbLicenseLocation.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbLicenseLocation
        '
        Me.cbLicenseLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbLicenseLocation.Enabled = False
        Me.cbLicenseLocation.FormattingEnabled = True
        Me.cbLicenseLocation.Location = New System.Drawing.Point(125, 20)
        Me.cbLicenseLocation.Name = "cbLicenseLocation"
        Me.cbLicenseLocation.Size = New System.Drawing.Size(150, 22)
        Me.cbLicenseLocation.TabIndex = 111
        '
        'lbLicenseInfo
        '
        Me.lbLicenseInfo.Enabled = False
        Me.lbLicenseInfo.Location = New System.Drawing.Point(10, 70)
        Me.lbLicenseInfo.Name = "lbLicenseInfo"
        Me.lbLicenseInfo.Size = New System.Drawing.Size(110, 22)
        Me.lbLicenseInfo.TabIndex = 130
        Me.lbLicenseInfo.Text = "License Info"
        Me.lbLicenseInfo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbValidated
        '
        Me.cbValidated.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbValidated.Enabled = False
        Me.cbValidated.FormattingEnabled = True
        Me.cbValidated.Items.AddRange(New Object() {"True", "False"})
        Me.cbValidated.Location = New System.Drawing.Point(125, 45)
        Me.cbValidated.Name = "cbValidated"
        Me.cbValidated.Size = New System.Drawing.Size(150, 22)
        Me.cbValidated.TabIndex = 121
        '
        'lbValidated
        '
        Me.lbValidated.Enabled = False
        Me.lbValidated.Location = New System.Drawing.Point(10, 45)
        Me.lbValidated.Name = "lbValidated"
        Me.lbValidated.Size = New System.Drawing.Size(110, 22)
        Me.lbValidated.TabIndex = 120
        Me.lbValidated.Text = "Validated"
        Me.lbValidated.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'msMain
        '
        Me.msMain.Dock = System.Windows.Forms.DockStyle.None
        Me.msMain.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.msMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.msMainLicense, Me.msMainTools})
        Me.msMain.Location = New System.Drawing.Point(0, 0)
        Me.msMain.Name = "msMain"
        Me.msMain.Size = New System.Drawing.Size(459, 24)
        Me.msMain.TabIndex = 0
        Me.msMain.Text = "MenuStrip1"
        '
        'msMainLicense
        '
        Me.msMainLicense.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.msMainLicense_Load, Me.msMainLicense_Save, Me.msMainLicense_Delete})
        Me.msMainLicense.Name = "msMainLicense"
        Me.msMainLicense.Size = New System.Drawing.Size(57, 20)
        Me.msMainLicense.Text = "License"
        '
        'msMainLicense_Load
        '
        Me.msMainLicense_Load.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.msMainLicense_Load_Active, Me.msMainLicense_Load_Separator1, Me.msMainLicense_Load_Settings, Me.msMainLicense_Load_RemovableDrive, Me.msMainLicense_Load_LocalDrive, Me.msMainLicense_Load_Remote})
        Me.msMainLicense_Load.Name = "msMainLicense_Load"
        Me.msMainLicense_Load.Size = New System.Drawing.Size(180, 22)
        Me.msMainLicense_Load.Text = "Load"
        '
        'msMainLicense_Load_Active
        '
        Me.msMainLicense_Load_Active.Name = "msMainLicense_Load_Active"
        Me.msMainLicense_Load_Active.Size = New System.Drawing.Size(155, 22)
        Me.msMainLicense_Load_Active.Text = "Active"
        '
        'msMainLicense_Load_Separator1
        '
        Me.msMainLicense_Load_Separator1.Name = "msMainLicense_Load_Separator1"
        Me.msMainLicense_Load_Separator1.Size = New System.Drawing.Size(152, 6)
        '
        'msMainLicense_Load_Settings
        '
        Me.msMainLicense_Load_Settings.Name = "msMainLicense_Load_Settings"
        Me.msMainLicense_Load_Settings.Size = New System.Drawing.Size(155, 22)
        Me.msMainLicense_Load_Settings.Text = "Settings"
        '
        'msMainLicense_Load_RemovableDrive
        '
        Me.msMainLicense_Load_RemovableDrive.Name = "msMainLicense_Load_RemovableDrive"
        Me.msMainLicense_Load_RemovableDrive.Size = New System.Drawing.Size(155, 22)
        Me.msMainLicense_Load_RemovableDrive.Text = "Removable Drive"
        '
        'msMainLicense_Load_LocalDrive
        '
        Me.msMainLicense_Load_LocalDrive.Name = "msMainLicense_Load_LocalDrive"
        Me.msMainLicense_Load_LocalDrive.Size = New System.Drawing.Size(155, 22)
        Me.msMainLicense_Load_LocalDrive.Text = "Local Drive"
        '
        'msMainLicense_Load_Remote
        '
        Me.msMainLicense_Load_Remote.Name = "msMainLicense_Load_Remote"
        Me.msMainLicense_Load_Remote.Size = New System.Drawing.Size(155, 22)
        Me.msMainLicense_Load_Remote.Text = "Remote"
        '
        'msMainLicense_Save
        '
        Me.msMainLicense_Save.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.msMainLicense_Save_Settings, Me.msMainLicense_Save_RemovableDrive, Me.msMainLicense_Save_LocalDrive, Me.msMainLicense_Save_Remote})
        Me.msMainLicense_Save.Name = "msMainLicense_Save"
        Me.msMainLicense_Save.Size = New System.Drawing.Size(180, 22)
        Me.msMainLicense_Save.Text = "Save"
        '
        'msMainLicense_Save_Settings
        '
        Me.msMainLicense_Save_Settings.Name = "msMainLicense_Save_Settings"
        Me.msMainLicense_Save_Settings.Size = New System.Drawing.Size(180, 22)
        Me.msMainLicense_Save_Settings.Text = "Settings"
        '
        'msMainLicense_Save_RemovableDrive
        '
        Me.msMainLicense_Save_RemovableDrive.Name = "msMainLicense_Save_RemovableDrive"
        Me.msMainLicense_Save_RemovableDrive.Size = New System.Drawing.Size(180, 22)
        Me.msMainLicense_Save_RemovableDrive.Text = "Removable Drive"
        '
        'msMainLicense_Save_LocalDrive
        '
        Me.msMainLicense_Save_LocalDrive.Name = "msMainLicense_Save_LocalDrive"
        Me.msMainLicense_Save_LocalDrive.Size = New System.Drawing.Size(180, 22)
        Me.msMainLicense_Save_LocalDrive.Text = "Local Drive"
        '
        'msMainLicense_Save_Remote
        '
        Me.msMainLicense_Save_Remote.Name = "msMainLicense_Save_Remote"
        Me.msMainLicense_Save_Remote.Size = New System.Drawing.Size(180, 22)
        Me.msMainLicense_Save_Remote.Text = "Remote"
        '
        'msMainLicense_Delete
        '
        Me.msMainLicense_Delete.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.msMainLicense_Delete_Settings, Me.msMainLicense_Delete_RemovableDrive, Me.msMainLicense_Delete_LocalDrive, Me.msMainLicense_Delete_Remote})
        Me.msMainLicense_Delete.Name = "msMainLicense_Delete"
        Me.msMainLicense_Delete.Size = New System.Drawing.Size(180, 22)
        Me.msMainLicense_Delete.Text = "Delete"
        '
        'msMainLicense_Delete_Settings
        '
        Me.msMainLicense_Delete_Settings.Name = "msMainLicense_Delete_Settings"
        Me.msMainLicense_Delete_Settings.Size = New System.Drawing.Size(155, 22)
        Me.msMainLicense_Delete_Settings.Text = "Settings"
        '
        'msMainLicense_Delete_RemovableDrive
        '
        Me.msMainLicense_Delete_RemovableDrive.Name = "msMainLicense_Delete_RemovableDrive"
        Me.msMainLicense_Delete_RemovableDrive.Size = New System.Drawing.Size(155, 22)
        Me.msMainLicense_Delete_RemovableDrive.Text = "Removable Drive"
        '
        'msMainLicense_Delete_LocalDrive
        '
        Me.msMainLicense_Delete_LocalDrive.Name = "msMainLicense_Delete_LocalDrive"
        Me.msMainLicense_Delete_LocalDrive.Size = New System.Drawing.Size(155, 22)
        Me.msMainLicense_Delete_LocalDrive.Text = "Local Drive"
        '
        'msMainLicense_Delete_Remote
        '
        Me.msMainLicense_Delete_Remote.Name = "msMainLicense_Delete_Remote"
        Me.msMainLicense_Delete_Remote.Size = New System.Drawing.Size(155, 22)
        Me.msMainLicense_Delete_Remote.Text = "Remote"
        '
        'msMainTools
        '
        Me.msMainTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.msMainTools_LastValidationLog, Me.msMainTools_DecodeFile, Me.msMainTools_AppDataFolder, Me.msMainTools_Separator1, Me.msMainTools_RefreshDrives})
        Me.msMainTools.Name = "msMainTools"
        Me.msMainTools.Size = New System.Drawing.Size(44, 20)
        Me.msMainTools.Text = "Tools"
        '
        'msMainTools_LastValidationLog
        '
        Me.msMainTools_LastValidationLog.Name = "msMainTools_LastValidationLog"
        Me.msMainTools_LastValidationLog.Size = New System.Drawing.Size(165, 22)
        Me.msMainTools_LastValidationLog.Text = "Last Validation Log"
        '
        'msMainTools_DecodeFile
        '
        Me.msMainTools_DecodeFile.Name = "msMainTools_DecodeFile"
        Me.msMainTools_DecodeFile.Size = New System.Drawing.Size(165, 22)
        Me.msMainTools_DecodeFile.Text = "Decode File"
        '
        'msMainTools_AppDataFolder
        '
        Me.msMainTools_AppDataFolder.Name = "msMainTools_AppDataFolder"
        Me.msMainTools_AppDataFolder.Size = New System.Drawing.Size(165, 22)
        Me.msMainTools_AppDataFolder.Text = "AppData Folder"
        '
        'msMainTools_Separator1
        '
        Me.msMainTools_Separator1.Name = "msMainTools_Separator1"
        Me.msMainTools_Separator1.Size = New System.Drawing.Size(162, 6)
        '
        'msMainTools_RefreshDrives
        '
        Me.msMainTools_RefreshDrives.Name = "msMainTools_RefreshDrives"
        Me.msMainTools_RefreshDrives.Size = New System.Drawing.Size(165, 22)
        Me.msMainTools_RefreshDrives.Text = "Refresh Drives"
        '
        'tUpdateMenu
        '
        Me.tUpdateMenu.Enabled = True
        Me.tUpdateMenu.Interval = 250
        '
        'wf_LicenseTools
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(459, 451)
        Me.Controls.Add(Me.ToolStripContainer1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "wf_LicenseTools"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "License Tools"
        Me.ToolStripContainer1.ContentPanel.ResumeLayout(False)
        Me.ToolStripContainer1.TopToolStripPanel.ResumeLayout(False)
        Me.ToolStripContainer1.TopToolStripPanel.PerformLayout()
        Me.ToolStripContainer1.ResumeLayout(False)
        Me.ToolStripContainer1.PerformLayout()
        Me.pLicenseData.ResumeLayout(False)
        Me.pLicenseData.PerformLayout()
        Me.tsExpirationDate.ResumeLayout(False)
        Me.tsExpirationDate.PerformLayout()
        CType(Me.pbSessionExpiration, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tsDriveList.ResumeLayout(False)
        Me.tsDriveList.PerformLayout()
        CType(Me.numVersion, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pLicenseInfo.ResumeLayout(False)
        Me.pLicenseInfo.PerformLayout()
        Me.tsLicenseLocation.ResumeLayout(False)
        Me.tsLicenseLocation.PerformLayout()
        Me.msMain.ResumeLayout(False)
        Me.msMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ToolStripContainer1 As ToolStripContainer
    Friend WithEvents pLicenseData As Panel
    Friend WithEvents tsDriveList As ToolStrip
    Friend WithEvents tsddbDriveList As ToolStripDropDownButton
    Friend WithEvents lbSerialNumber As Label
    Friend WithEvents tbSerialNumber As TextBox
    Friend WithEvents lbExpirationDateInfo As Label
    Friend WithEvents numVersion As NumericUpDown
    Friend WithEvents lbVersion As Label
    Friend WithEvents dtpLastUsageDate As DateTimePicker
    Friend WithEvents lbLastUsageDate As Label
    Friend WithEvents dtpExpirationDate As DateTimePicker
    Friend WithEvents lbExpirationDate As Label
    Friend WithEvents tbCompany As TextBox
    Friend WithEvents lbCompany As Label
    Friend WithEvents tbVolumeInfo As TextBox
    Friend WithEvents lbVolumeInfo As Label
    Friend WithEvents cbType As ComboBox
    Friend WithEvents lbType As Label
    Friend WithEvents tbApp As TextBox
    Friend WithEvents lbApp As Label
    Friend WithEvents pLicenseInfo As Panel
    Friend WithEvents tbLicenseInfo As TextBox
    Friend WithEvents lbLicenseInfo As Label
    Friend WithEvents cbValidated As ComboBox
    Friend WithEvents lbValidated As Label
    Friend WithEvents cbLicenseLocation As ComboBox
    Friend WithEvents lbLicenseLocation As Label
    Friend WithEvents msMain As MenuStrip
    Friend WithEvents msMainLicense As ToolStripMenuItem
    Friend WithEvents msMainLicense_Load As ToolStripMenuItem
    Friend WithEvents msMainLicense_Load_Active As ToolStripMenuItem
    Friend WithEvents msMainLicense_Load_Separator1 As ToolStripSeparator
    Friend WithEvents msMainLicense_Load_Settings As ToolStripMenuItem
    Friend WithEvents msMainLicense_Load_RemovableDrive As ToolStripMenuItem
    Friend WithEvents msMainLicense_Save As ToolStripMenuItem
    Friend WithEvents msMainTools As ToolStripMenuItem
    Friend WithEvents msMainTools_DecodeFile As ToolStripMenuItem
    Friend WithEvents msMainLicense_Load_LocalDrive As ToolStripMenuItem
    Friend WithEvents msMainLicense_Load_Remote As ToolStripMenuItem
    Friend WithEvents msMainLicense_Save_Settings As ToolStripMenuItem
    Friend WithEvents msMainLicense_Save_RemovableDrive As ToolStripMenuItem
    Friend WithEvents msMainLicense_Save_LocalDrive As ToolStripMenuItem
    Friend WithEvents msMainLicense_Save_Remote As ToolStripMenuItem
    Friend WithEvents msMainTools_RefreshDrives As ToolStripMenuItem
    Friend WithEvents msMainTools_Separator1 As ToolStripSeparator
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents pbSessionExpiration As PictureBox
    Friend WithEvents lbSessionExpirationInfo As Label
    Friend WithEvents dtpSessionExpiration As DateTimePicker
    Friend WithEvents lbSessionExpiration As Label
    Friend WithEvents tUpdateMenu As Timer
    Friend WithEvents msMainTools_LastValidationLog As ToolStripMenuItem
    Friend WithEvents tsExpirationDate As ToolStrip
    Friend WithEvents tsLicenseLocation As ToolStrip
    Friend WithEvents tsLicenseLocation_LocalPath As ToolStripButton
    Friend WithEvents tsLicenseLocation_RemotePath As ToolStripButton
    Friend WithEvents tsddbExpirationDate As ToolStripDropDownButton
    Friend WithEvents tsddbExpirationDate_LocalDrive As ToolStripMenuItem
    Friend WithEvents tsddbExpirationDate_RemovableDrive As ToolStripMenuItem
    Friend WithEvents tsddbExpirationDate_Remote As ToolStripMenuItem
    Friend WithEvents msMainLicense_Delete As ToolStripMenuItem
    Friend WithEvents msMainLicense_Delete_Settings As ToolStripMenuItem
    Friend WithEvents msMainLicense_Delete_RemovableDrive As ToolStripMenuItem
    Friend WithEvents msMainLicense_Delete_LocalDrive As ToolStripMenuItem
    Friend WithEvents msMainLicense_Delete_Remote As ToolStripMenuItem
    Friend WithEvents msMainTools_AppDataFolder As ToolStripMenuItem
End Class
