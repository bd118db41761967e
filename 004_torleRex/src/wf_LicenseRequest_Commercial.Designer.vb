<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class wf_LicenseRequest_Commercial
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(wf_LicenseRequest_Commercial))
        Me.btCancel = New System.Windows.Forms.Button()
        Me.btSubmit = New System.Windows.Forms.Button()
        Me.tbCountry = New System.Windows.Forms.TextBox()
        Me.lbCountry = New System.Windows.Forms.Label()
        Me.tbCompany = New System.Windows.Forms.TextBox()
        Me.lbCompany = New System.Windows.Forms.Label()
        Me.tbEmail = New System.Windows.Forms.TextBox()
        Me.lbEmail = New System.Windows.Forms.Label()
        Me.tbVATID = New System.Windows.Forms.TextBox()
        Me.lbVATID = New System.Windows.Forms.Label()
        Me.lbInfo = New System.Windows.Forms.Label()
        Me.tbAddress = New System.Windows.Forms.TextBox()
        Me.lbAddress = New System.Windows.Forms.Label()
        Me.Tip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lbSelectDrive = New System.Windows.Forms.Label()
        Me.cbDriveList = New System.Windows.Forms.ComboBox()
        Me.tsDriveList = New System.Windows.Forms.ToolStrip()
        Me.tsDriveList_Refresh = New System.Windows.Forms.ToolStripButton()
        Me.cbEUVAT = New System.Windows.Forms.CheckBox()
        Me.tsDriveList.SuspendLayout()
        Me.SuspendLayout()
        '
        'btCancel
        '
        Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Location = New System.Drawing.Point(265, 260)
        Me.btCancel.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(75, 25)
        Me.btCancel.TabIndex = 500
        Me.btCancel.TabStop = False
        Me.btCancel.Text = "_Cancel"
        Me.btCancel.UseVisualStyleBackColor = True
        '
        'btSubmit
        '
        Me.btSubmit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btSubmit.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btSubmit.Location = New System.Drawing.Point(345, 260)
        Me.btSubmit.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btSubmit.Name = "btSubmit"
        Me.btSubmit.Size = New System.Drawing.Size(75, 25)
        Me.btSubmit.TabIndex = 501
        Me.btSubmit.TabStop = False
        Me.btSubmit.Text = "_Submit"
        Me.btSubmit.UseVisualStyleBackColor = True
        '
        'tbCountry
        '
        Me.tbCountry.Location = New System.Drawing.Point(170, 200)
        Me.tbCountry.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tbCountry.Name = "tbCountry"
        Me.tbCountry.Size = New System.Drawing.Size(250, 20)
        Me.tbCountry.TabIndex = 61
        '
        'lbCountry
        '
        Me.lbCountry.Location = New System.Drawing.Point(12, 200)
        Me.lbCountry.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lbCountry.Name = "lbCountry"
        Me.lbCountry.Size = New System.Drawing.Size(150, 21)
        Me.lbCountry.TabIndex = 60
        Me.lbCountry.Text = "_Country *"
        Me.lbCountry.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbCompany
        '
        Me.tbCompany.Location = New System.Drawing.Point(170, 125)
        Me.tbCompany.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tbCompany.Name = "tbCompany"
        Me.tbCompany.Size = New System.Drawing.Size(250, 20)
        Me.tbCompany.TabIndex = 31
        '
        'lbCompany
        '
        Me.lbCompany.Location = New System.Drawing.Point(12, 125)
        Me.lbCompany.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lbCompany.Name = "lbCompany"
        Me.lbCompany.Size = New System.Drawing.Size(150, 21)
        Me.lbCompany.TabIndex = 30
        Me.lbCompany.Text = "_Company *"
        Me.lbCompany.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbEmail
        '
        Me.tbEmail.Location = New System.Drawing.Point(170, 100)
        Me.tbEmail.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tbEmail.Name = "tbEmail"
        Me.tbEmail.Size = New System.Drawing.Size(250, 20)
        Me.tbEmail.TabIndex = 21
        '
        'lbEmail
        '
        Me.lbEmail.Location = New System.Drawing.Point(12, 100)
        Me.lbEmail.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lbEmail.Name = "lbEmail"
        Me.lbEmail.Size = New System.Drawing.Size(150, 21)
        Me.lbEmail.TabIndex = 20
        Me.lbEmail.Text = "_e-mail *"
        Me.lbEmail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbVATID
        '
        Me.tbVATID.Location = New System.Drawing.Point(170, 150)
        Me.tbVATID.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tbVATID.Name = "tbVATID"
        Me.tbVATID.Size = New System.Drawing.Size(170, 20)
        Me.tbVATID.TabIndex = 41
        '
        'lbVATID
        '
        Me.lbVATID.Location = New System.Drawing.Point(12, 150)
        Me.lbVATID.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lbVATID.Name = "lbVATID"
        Me.lbVATID.Size = New System.Drawing.Size(150, 21)
        Me.lbVATID.TabIndex = 40
        Me.lbVATID.Text = "_VAT ID *"
        Me.lbVATID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbInfo
        '
        Me.lbInfo.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbInfo.Location = New System.Drawing.Point(12, 11)
        Me.lbInfo.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lbInfo.Name = "lbInfo"
        Me.lbInfo.Size = New System.Drawing.Size(408, 76)
        Me.lbInfo.TabIndex = 10
        Me.lbInfo.Text = resources.GetString("lbInfo.Text")
        '
        'tbAddress
        '
        Me.tbAddress.Location = New System.Drawing.Point(170, 175)
        Me.tbAddress.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.tbAddress.Name = "tbAddress"
        Me.tbAddress.Size = New System.Drawing.Size(250, 20)
        Me.tbAddress.TabIndex = 51
        '
        'lbAddress
        '
        Me.lbAddress.Location = New System.Drawing.Point(12, 175)
        Me.lbAddress.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lbAddress.Name = "lbAddress"
        Me.lbAddress.Size = New System.Drawing.Size(150, 21)
        Me.lbAddress.TabIndex = 50
        Me.lbAddress.Text = "_Address *"
        Me.lbAddress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbSelectDrive
        '
        Me.lbSelectDrive.Location = New System.Drawing.Point(12, 225)
        Me.lbSelectDrive.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lbSelectDrive.Name = "lbSelectDrive"
        Me.lbSelectDrive.Size = New System.Drawing.Size(150, 21)
        Me.lbSelectDrive.TabIndex = 70
        Me.lbSelectDrive.Text = "_Removable drive *"
        Me.lbSelectDrive.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbDriveList
        '
        Me.cbDriveList.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbDriveList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbDriveList.FormattingEnabled = True
        Me.cbDriveList.Location = New System.Drawing.Point(170, 225)
        Me.cbDriveList.Name = "cbDriveList"
        Me.cbDriveList.Size = New System.Drawing.Size(210, 22)
        Me.cbDriveList.TabIndex = 71
        '
        'tsDriveList
        '
        Me.tsDriveList.BackColor = System.Drawing.Color.Transparent
        Me.tsDriveList.Dock = System.Windows.Forms.DockStyle.None
        Me.tsDriveList.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsDriveList.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsDriveList.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.tsDriveList.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsDriveList_Refresh})
        Me.tsDriveList.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.tsDriveList.Location = New System.Drawing.Point(390, 225)
        Me.tsDriveList.Name = "tsDriveList"
        Me.tsDriveList.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsDriveList.Size = New System.Drawing.Size(25, 29)
        Me.tsDriveList.Stretch = True
        Me.tsDriveList.TabIndex = 72
        '
        'tsDriveList_Refresh
        '
        Me.tsDriveList_Refresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsDriveList_Refresh.Image = My.Resources.Resources.icon_refresh_24
        Me.tsDriveList_Refresh.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.tsDriveList_Refresh.Name = "tsDriveList_Refresh"
        Me.tsDriveList_Refresh.Size = New System.Drawing.Size(23, 24)
        Me.tsDriveList_Refresh.Text = "_Add"
        '
        'cbEUVAT
        '
        Me.cbEUVAT.Location = New System.Drawing.Point(350, 150)
        Me.cbEUVAT.Name = "cbEUVAT"
        Me.cbEUVAT.Size = New System.Drawing.Size(70, 20)
        Me.cbEUVAT.TabIndex = 42
        Me.cbEUVAT.Text = "EU VAT"
        Me.cbEUVAT.UseVisualStyleBackColor = True
        '
        'wf_LicenseRequest_Commercial
        '
        Me.AcceptButton = Me.btSubmit
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(434, 296)
        Me.Controls.Add(Me.cbEUVAT)
        Me.Controls.Add(Me.tsDriveList)
        Me.Controls.Add(Me.cbDriveList)
        Me.Controls.Add(Me.lbSelectDrive)
        Me.Controls.Add(Me.tbAddress)
        Me.Controls.Add(Me.lbAddress)
        Me.Controls.Add(Me.tbCountry)
        Me.Controls.Add(Me.lbCountry)
        Me.Controls.Add(Me.tbCompany)
        Me.Controls.Add(Me.lbCompany)
        Me.Controls.Add(Me.tbEmail)
        Me.Controls.Add(Me.lbEmail)
        Me.Controls.Add(Me.tbVATID)
        Me.Controls.Add(Me.lbVATID)
        Me.Controls.Add(Me.lbInfo)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btSubmit)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "wf_LicenseRequest_Commercial"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "_Commercial License Request"
        Me.tsDriveList.ResumeLayout(False)
        Me.tsDriveList.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents btCancel As Button
    Public WithEvents btSubmit As Button
    Friend WithEvents tbCountry As TextBox
    Friend WithEvents lbCountry As Label
    Friend WithEvents tbCompany As TextBox
    Friend WithEvents lbCompany As Label
    Friend WithEvents tbEmail As TextBox
    Friend WithEvents lbEmail As Label
    Friend WithEvents tbVATID As TextBox
    Friend WithEvents lbVATID As Label
    Friend WithEvents lbInfo As Label
    Friend WithEvents tbAddress As TextBox
    Friend WithEvents lbAddress As Label
    Friend WithEvents Tip As ToolTip
    Friend WithEvents lbSelectDrive As Label
    Public WithEvents cbDriveList As ComboBox
    Friend WithEvents tsDriveList As ToolStrip
    Friend WithEvents tsDriveList_Refresh As ToolStripButton
    Friend WithEvents cbEUVAT As CheckBox
End Class
