<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class wf_Options
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.btCancel = New System.Windows.Forms.Button
        Me.Tip = New System.Windows.Forms.ToolTip(Me.components)
        Me.btOK = New System.Windows.Forms.Button
        Me.wCheckUpdates = New System.ComponentModel.BackgroundWorker
        Me.pbAdminLogin = New System.Windows.Forms.PictureBox
        Me.tcMain = New System.Windows.Forms.TabControl
        Me.tpOptions = New System.Windows.Forms.TabPage
        Me.gbPlugin = New System.Windows.Forms.GroupBox
        Me.btRestoreDefaults = New System.Windows.Forms.Button
        Me.btAbout = New System.Windows.Forms.Button
        Me.btCheckUpdates = New System.Windows.Forms.Button
        Me.gbFileExtensions = New System.Windows.Forms.GroupBox
        Me.tsExtensions = New System.Windows.Forms.ToolStrip
        Me.tsExtensions_Add = New System.Windows.Forms.ToolStripButton
        Me.tsExtensions_Edit = New System.Windows.Forms.ToolStripButton
        Me.tsExtensions_Delete = New System.Windows.Forms.ToolStripButton
        Me.lvExtensions = New System.Windows.Forms.ListView
        Me.chExtensions_Extension = New System.Windows.Forms.ColumnHeader
        Me.lbExtensions = New System.Windows.Forms.Label
        Me.tbDescription = New System.Windows.Forms.TextBox
        Me.lbDescription = New System.Windows.Forms.Label
        CType(Me.pbAdminLogin, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tcMain.SuspendLayout()
        Me.tpOptions.SuspendLayout()
        Me.gbPlugin.SuspendLayout()
        Me.gbFileExtensions.SuspendLayout()
        Me.tsExtensions.SuspendLayout()
        Me.SuspendLayout()
        '
        'btCancel
        '
        Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Location = New System.Drawing.Point(295, 415)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(75, 25)
        Me.btCancel.TabIndex = 1001
        Me.btCancel.TabStop = False
        Me.btCancel.Text = "_Cancel"
        Me.btCancel.UseVisualStyleBackColor = True
        '
        'btOK
        '
        Me.btOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btOK.Location = New System.Drawing.Point(375, 415)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(75, 25)
        Me.btOK.TabIndex = 1002
        Me.btOK.TabStop = False
        Me.btOK.Text = "_OK"
        Me.btOK.UseVisualStyleBackColor = True
        '
        'wCheckUpdates
        '
        Me.wCheckUpdates.WorkerSupportsCancellation = True
        '
        'pbAdminLogin
        '
        Me.pbAdminLogin.BackColor = System.Drawing.Color.Transparent
        Me.pbAdminLogin.Location = New System.Drawing.Point(0, 430)
        Me.pbAdminLogin.Name = "pbAdminLogin"
        Me.pbAdminLogin.Size = New System.Drawing.Size(20, 20)
        Me.pbAdminLogin.TabIndex = 1003
        Me.pbAdminLogin.TabStop = False
        '
        'tcMain
        '
        Me.tcMain.Controls.Add(Me.tpOptions)
        Me.tcMain.Location = New System.Drawing.Point(10, 10)
        Me.tcMain.Name = "tcMain"
        Me.tcMain.SelectedIndex = 0
        Me.tcMain.Size = New System.Drawing.Size(440, 400)
        Me.tcMain.TabIndex = 1005
        '
        'tpOptions
        '
        Me.tpOptions.BackColor = System.Drawing.SystemColors.Control
        Me.tpOptions.Controls.Add(Me.gbPlugin)
        Me.tpOptions.Controls.Add(Me.gbFileExtensions)
        Me.tpOptions.Location = New System.Drawing.Point(4, 23)
        Me.tpOptions.Name = "tpOptions"
        Me.tpOptions.Size = New System.Drawing.Size(432, 373)
        Me.tpOptions.TabIndex = 4
        Me.tpOptions.Text = "_Options"
        '
        'gbPlugin
        '
        Me.gbPlugin.BackColor = System.Drawing.Color.Transparent
        Me.gbPlugin.Controls.Add(Me.btRestoreDefaults)
        Me.gbPlugin.Controls.Add(Me.btAbout)
        Me.gbPlugin.Controls.Add(Me.btCheckUpdates)
        Me.gbPlugin.Location = New System.Drawing.Point(10, 160)
        Me.gbPlugin.Name = "gbPlugin"
        Me.gbPlugin.Size = New System.Drawing.Size(415, 115)
        Me.gbPlugin.TabIndex = 200
        Me.gbPlugin.TabStop = False
        Me.gbPlugin.Text = "_Plugin"
        '
        'btRestoreDefaults
        '
        Me.btRestoreDefaults.Location = New System.Drawing.Point(210, 20)
        Me.btRestoreDefaults.Name = "btRestoreDefaults"
        Me.btRestoreDefaults.Size = New System.Drawing.Size(200, 25)
        Me.btRestoreDefaults.TabIndex = 210
        Me.btRestoreDefaults.TabStop = False
        Me.btRestoreDefaults.Text = "_Restore Defaults"
        Me.btRestoreDefaults.UseVisualStyleBackColor = True
        '
        'btAbout
        '
        Me.btAbout.Location = New System.Drawing.Point(210, 80)
        Me.btAbout.Name = "btAbout"
        Me.btAbout.Size = New System.Drawing.Size(200, 25)
        Me.btAbout.TabIndex = 230
        Me.btAbout.TabStop = False
        Me.btAbout.Text = "_About"
        Me.btAbout.UseVisualStyleBackColor = True
        '
        'btCheckUpdates
        '
        Me.btCheckUpdates.Location = New System.Drawing.Point(210, 50)
        Me.btCheckUpdates.Name = "btCheckUpdates"
        Me.btCheckUpdates.Size = New System.Drawing.Size(200, 25)
        Me.btCheckUpdates.TabIndex = 220
        Me.btCheckUpdates.TabStop = False
        Me.btCheckUpdates.Text = "_Check Updates"
        Me.btCheckUpdates.UseVisualStyleBackColor = True
        '
        'gbFileExtensions
        '
        Me.gbFileExtensions.BackColor = System.Drawing.Color.Transparent
        Me.gbFileExtensions.Controls.Add(Me.tsExtensions)
        Me.gbFileExtensions.Controls.Add(Me.lvExtensions)
        Me.gbFileExtensions.Controls.Add(Me.lbExtensions)
        Me.gbFileExtensions.Controls.Add(Me.tbDescription)
        Me.gbFileExtensions.Controls.Add(Me.lbDescription)
        Me.gbFileExtensions.Location = New System.Drawing.Point(10, 10)
        Me.gbFileExtensions.Name = "gbFileExtensions"
        Me.gbFileExtensions.Size = New System.Drawing.Size(415, 145)
        Me.gbFileExtensions.TabIndex = 100
        Me.gbFileExtensions.TabStop = False
        Me.gbFileExtensions.Text = "_File Extensions"
        '
        'tsExtensions
        '
        Me.tsExtensions.BackColor = System.Drawing.Color.Transparent
        Me.tsExtensions.Dock = System.Windows.Forms.DockStyle.None
        Me.tsExtensions.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsExtensions.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsExtensions_Add, Me.tsExtensions_Edit, Me.tsExtensions_Delete})
        Me.tsExtensions.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.tsExtensions.Location = New System.Drawing.Point(375, 45)
        Me.tsExtensions.Name = "tsExtensions"
        Me.tsExtensions.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsExtensions.Size = New System.Drawing.Size(24, 71)
        Me.tsExtensions.TabIndex = 122
        '
        'tsExtensions_Add
        '
        Me.tsExtensions_Add.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsExtensions_Add.Image = My.Resources.Resources.icon_add_16
        Me.tsExtensions_Add.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsExtensions_Add.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.tsExtensions_Add.Name = "tsExtensions_Add"
        Me.tsExtensions_Add.Size = New System.Drawing.Size(22, 20)
        Me.tsExtensions_Add.Text = "_Add"
        '
        'tsExtensions_Edit
        '
        Me.tsExtensions_Edit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsExtensions_Edit.Image = My.Resources.Resources.icon_edit_16
        Me.tsExtensions_Edit.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsExtensions_Edit.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.tsExtensions_Edit.Name = "tsExtensions_Edit"
        Me.tsExtensions_Edit.Size = New System.Drawing.Size(22, 20)
        Me.tsExtensions_Edit.Text = "_Edit"
        '
        'tsExtensions_Delete
        '
        Me.tsExtensions_Delete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsExtensions_Delete.Image = My.Resources.Resources.icon_delete_16
        Me.tsExtensions_Delete.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsExtensions_Delete.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.tsExtensions_Delete.Name = "tsExtensions_Delete"
        Me.tsExtensions_Delete.Size = New System.Drawing.Size(22, 20)
        Me.tsExtensions_Delete.Text = "_Delete"
        '
        'lvExtensions
        '
        Me.lvExtensions.AllowDrop = True
        Me.lvExtensions.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chExtensions_Extension})
        Me.lvExtensions.FullRowSelect = True
        Me.lvExtensions.HideSelection = False
        Me.lvExtensions.Location = New System.Drawing.Point(210, 45)
        Me.lvExtensions.MultiSelect = False
        Me.lvExtensions.Name = "lvExtensions"
        Me.lvExtensions.Size = New System.Drawing.Size(150, 90)
        Me.lvExtensions.TabIndex = 121
        Me.lvExtensions.UseCompatibleStateImageBehavior = False
        Me.lvExtensions.View = System.Windows.Forms.View.Details
        '
        'chExtensions_Extension
        '
        Me.chExtensions_Extension.Text = "_*."
        Me.chExtensions_Extension.Width = 120
        '
        'lbExtensions
        '
        Me.lbExtensions.Location = New System.Drawing.Point(10, 45)
        Me.lbExtensions.Name = "lbExtensions"
        Me.lbExtensions.Size = New System.Drawing.Size(195, 20)
        Me.lbExtensions.TabIndex = 120
        Me.lbExtensions.Text = "_Extensions"
        Me.lbExtensions.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbDescription
        '
        Me.tbDescription.Location = New System.Drawing.Point(210, 20)
        Me.tbDescription.Name = "tbDescription"
        Me.tbDescription.Size = New System.Drawing.Size(195, 20)
        Me.tbDescription.TabIndex = 111
        '
        'lbDescription
        '
        Me.lbDescription.Location = New System.Drawing.Point(10, 20)
        Me.lbDescription.Name = "lbDescription"
        Me.lbDescription.Size = New System.Drawing.Size(195, 20)
        Me.lbDescription.TabIndex = 110
        Me.lbDescription.Text = "_Description"
        Me.lbDescription.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'wf_Options
        '
        Me.AcceptButton = Me.btOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoScroll = True
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(459, 451)
        Me.Controls.Add(Me.tcMain)
        Me.Controls.Add(Me.pbAdminLogin)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btOK)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "wf_Options"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "_Options"
        CType(Me.pbAdminLogin, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tcMain.ResumeLayout(False)
        Me.tpOptions.ResumeLayout(False)
        Me.gbPlugin.ResumeLayout(False)
        Me.gbFileExtensions.ResumeLayout(False)
        Me.gbFileExtensions.PerformLayout()
        Me.tsExtensions.ResumeLayout(False)
        Me.tsExtensions.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents Tip As System.Windows.Forms.ToolTip
    Public WithEvents btCancel As System.Windows.Forms.Button
    Public WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents wCheckUpdates As System.ComponentModel.BackgroundWorker
    Friend WithEvents pbAdminLogin As System.Windows.Forms.PictureBox
    Public WithEvents tcMain As System.Windows.Forms.TabControl
    Public WithEvents tpOptions As System.Windows.Forms.TabPage
    Public WithEvents gbFileExtensions As System.Windows.Forms.GroupBox
    Friend WithEvents tbDescription As System.Windows.Forms.TextBox
    Public WithEvents lbDescription As System.Windows.Forms.Label
    Public WithEvents lbExtensions As System.Windows.Forms.Label
    Friend WithEvents tsExtensions As System.Windows.Forms.ToolStrip
    Friend WithEvents tsExtensions_Add As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsExtensions_Edit As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsExtensions_Delete As System.Windows.Forms.ToolStripButton
    Public WithEvents lvExtensions As System.Windows.Forms.ListView
    Public WithEvents chExtensions_Extension As System.Windows.Forms.ColumnHeader
    Public WithEvents gbPlugin As System.Windows.Forms.GroupBox
    Public WithEvents btCheckUpdates As System.Windows.Forms.Button
    Public WithEvents btAbout As System.Windows.Forms.Button
    Public WithEvents btRestoreDefaults As System.Windows.Forms.Button
End Class
