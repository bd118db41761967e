<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class wf_About
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.scMain = New System.Windows.Forms.SplitContainer()
        Me.btEvaluation = New System.Windows.Forms.Button()
        Me.btBuyLicense = New System.Windows.Forms.Button()
        Me.lbLicenseCompany = New System.Windows.Forms.Label()
        Me.lbLicenseType = New System.Windows.Forms.Label()
        Me.lbLicenseSerialNumber = New System.Windows.Forms.Label()
        Me.lbLicenseInfo = New System.Windows.Forms.Label()
        Me.lbAppType = New System.Windows.Forms.Label()
        Me.lbAppVersion = New System.Windows.Forms.Label()
        Me.lbCopyright = New System.Windows.Forms.Label()
        Me.pbLogo = New System.Windows.Forms.PictureBox()
        Me.lbNews = New System.Windows.Forms.Label()
        Me.Tip = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmsContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsContext_Copy = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scMain.Panel1.SuspendLayout()
        Me.scMain.Panel2.SuspendLayout()
        Me.scMain.SuspendLayout()
        CType(Me.pbLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsContext.SuspendLayout()
        Me.SuspendLayout()
        '
        'scMain
        '
        Me.scMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scMain.IsSplitterFixed = True
        Me.scMain.Location = New System.Drawing.Point(0, 0)
        Me.scMain.Name = "scMain"
        '
        'scMain.Panel1
        '
        Me.scMain.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.scMain.Panel1.Controls.Add(Me.btEvaluation)
        Me.scMain.Panel1.Controls.Add(Me.btBuyLicense)
        Me.scMain.Panel1.Controls.Add(Me.lbLicenseCompany)
        Me.scMain.Panel1.Controls.Add(Me.lbLicenseType)
        Me.scMain.Panel1.Controls.Add(Me.lbLicenseSerialNumber)
        Me.scMain.Panel1.Controls.Add(Me.lbLicenseInfo)
        Me.scMain.Panel1.Controls.Add(Me.lbAppType)
        Me.scMain.Panel1.Controls.Add(Me.lbAppVersion)
        Me.scMain.Panel1.Controls.Add(Me.lbCopyright)
        Me.scMain.Panel1.Controls.Add(Me.pbLogo)
        Me.scMain.Panel1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'scMain.Panel2
        '
        Me.scMain.Panel2.Controls.Add(Me.lbNews)
        Me.scMain.Size = New System.Drawing.Size(584, 389)
        Me.scMain.SplitterDistance = 350
        Me.scMain.SplitterWidth = 2
        Me.scMain.TabIndex = 0
        '
        'btEvaluation
        '
        Me.btEvaluation.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btEvaluation.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btEvaluation.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.btEvaluation.Location = New System.Drawing.Point(10, 325)
        Me.btEvaluation.Name = "btEvaluation"
        Me.btEvaluation.Size = New System.Drawing.Size(100, 25)
        Me.btEvaluation.TabIndex = 20
        Me.btEvaluation.TabStop = False
        Me.btEvaluation.Text = "_Evaluation"
        Me.btEvaluation.UseVisualStyleBackColor = True
        Me.btEvaluation.Visible = False
        '
        'btBuyLicense
        '
        Me.btBuyLicense.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btBuyLicense.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btBuyLicense.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.btBuyLicense.Location = New System.Drawing.Point(10, 350)
        Me.btBuyLicense.Name = "btBuyLicense"
        Me.btBuyLicense.Size = New System.Drawing.Size(100, 25)
        Me.btBuyLicense.TabIndex = 21
        Me.btBuyLicense.TabStop = False
        Me.btBuyLicense.Text = "_Buy License"
        Me.btBuyLicense.UseVisualStyleBackColor = True
        Me.btBuyLicense.Visible = False
        '
        'lbLicenseCompany
        '
        Me.lbLicenseCompany.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbLicenseCompany.Location = New System.Drawing.Point(115, 285)
        Me.lbLicenseCompany.Name = "lbLicenseCompany"
        Me.lbLicenseCompany.Size = New System.Drawing.Size(225, 22)
        Me.lbLicenseCompany.TabIndex = 10
        Me.lbLicenseCompany.Text = "lanlanix"
        Me.lbLicenseCompany.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbLicenseType
        '
        Me.lbLicenseType.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbLicenseType.Location = New System.Drawing.Point(115, 328)
        Me.lbLicenseType.Name = "lbLicenseType"
        Me.lbLicenseType.Size = New System.Drawing.Size(225, 22)
        Me.lbLicenseType.TabIndex = 12
        Me.lbLicenseType.Text = "Commercial"
        Me.lbLicenseType.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbLicenseSerialNumber
        '
        Me.lbLicenseSerialNumber.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbLicenseSerialNumber.Location = New System.Drawing.Point(115, 307)
        Me.lbLicenseSerialNumber.Name = "lbLicenseSerialNumber"
        Me.lbLicenseSerialNumber.Size = New System.Drawing.Size(225, 22)
        Me.lbLicenseSerialNumber.TabIndex = 11
        Me.lbLicenseSerialNumber.Text = "XXXX-XXXXXXXXXXXX"
        Me.lbLicenseSerialNumber.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbLicenseInfo
        '
        Me.lbLicenseInfo.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbLicenseInfo.Location = New System.Drawing.Point(115, 350)
        Me.lbLicenseInfo.Name = "lbLicenseInfo"
        Me.lbLicenseInfo.Size = New System.Drawing.Size(225, 22)
        Me.lbLicenseInfo.TabIndex = 13
        Me.lbLicenseInfo.Text = "The license is corrupted."
        Me.lbLicenseInfo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbAppType
        '
        Me.lbAppType.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbAppType.Location = New System.Drawing.Point(15, 124)
        Me.lbAppType.Name = "lbAppType"
        Me.lbAppType.Size = New System.Drawing.Size(325, 22)
        Me.lbAppType.TabIndex = 3
        Me.lbAppType.Text = "Commercial"
        Me.lbAppType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbAppVersion
        '
        Me.lbAppVersion.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbAppVersion.Location = New System.Drawing.Point(15, 102)
        Me.lbAppVersion.Name = "lbAppVersion"
        Me.lbAppVersion.Size = New System.Drawing.Size(325, 22)
        Me.lbAppVersion.TabIndex = 2
        Me.lbAppVersion.Text = "Version 5.2022.530"
        Me.lbAppVersion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbCopyright
        '
        Me.lbCopyright.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbCopyright.Location = New System.Drawing.Point(80, 75)
        Me.lbCopyright.Name = "lbCopyright"
        Me.lbCopyright.Size = New System.Drawing.Size(260, 22)
        Me.lbCopyright.TabIndex = 1
        Me.lbCopyright.Text = "Copyright 2008-2022 jaldevik"
        Me.lbCopyright.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pbLogo
        '
        Me.pbLogo.Image = My.Resources.Resources.x3DPoints4Rhino_logo
        Me.pbLogo.Location = New System.Drawing.Point(0, 0)
        Me.pbLogo.Name = "pbLogo"
        Me.pbLogo.Size = New System.Drawing.Size(350, 97)
        Me.pbLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbLogo.TabIndex = 0
        Me.pbLogo.TabStop = False
        '
        'lbNews
        '
        Me.lbNews.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbNews.Location = New System.Drawing.Point(5, 10)
        Me.lbNews.Name = "lbNews"
        Me.lbNews.Size = New System.Drawing.Size(225, 20)
        Me.lbNews.TabIndex = 10
        Me.lbNews.Text = "_News:"
        Me.lbNews.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmsContext
        '
        Me.cmsContext.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmsContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsContext_Copy})
        Me.cmsContext.Name = "cmsContext"
        Me.cmsContext.Size = New System.Drawing.Size(110, 26)
        '
        'cmsContext_Copy
        '
        Me.cmsContext_Copy.Name = "cmsContext_Copy"
        Me.cmsContext_Copy.Size = New System.Drawing.Size(109, 22)
        Me.cmsContext_Copy.Text = "_Copy"
        '
        'wf_About
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(584, 389)
        Me.Controls.Add(Me.scMain)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "wf_About_v5"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "_About"
        Me.scMain.Panel1.ResumeLayout(False)
        Me.scMain.Panel2.ResumeLayout(False)
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scMain.ResumeLayout(False)
        CType(Me.pbLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsContext.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents scMain As SplitContainer
    Friend WithEvents pbLogo As PictureBox
    Friend WithEvents lbAppType As Label
    Friend WithEvents lbAppVersion As Label
    Friend WithEvents lbCopyright As Label
    Friend WithEvents lbLicenseInfo As Label
    Friend WithEvents lbLicenseSerialNumber As Label
    Friend WithEvents lbLicenseCompany As Label
    Friend WithEvents lbLicenseType As Label
    Friend WithEvents Tip As ToolTip
    Friend WithEvents cmsContext As ContextMenuStrip
    Friend WithEvents cmsContext_Copy As ToolStripMenuItem
    Friend WithEvents lbNews As Label
    Public WithEvents btBuyLicense As Button
    Public WithEvents btEvaluation As Button
End Class
