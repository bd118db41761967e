<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class wf_LicenseRequest_Evaluation
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.cbUsage = New System.Windows.Forms.ComboBox()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.btSubmit = New System.Windows.Forms.Button()
        Me.tbCountry = New System.Windows.Forms.TextBox()
        Me.lbCountry = New System.Windows.Forms.Label()
        Me.lbUsage = New System.Windows.Forms.Label()
        Me.tbCompany = New System.Windows.Forms.TextBox()
        Me.lbCompany = New System.Windows.Forms.Label()
        Me.tbEmail = New System.Windows.Forms.TextBox()
        Me.lbEmail = New System.Windows.Forms.Label()
        Me.tbName = New System.Windows.Forms.TextBox()
        Me.lbName = New System.Windows.Forms.Label()
        Me.lbInfo = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cbUsage
        '
        Me.cbUsage.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbUsage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbUsage.FormattingEnabled = True
        Me.cbUsage.Location = New System.Drawing.Point(170, 175)
        Me.cbUsage.Name = "cbUsage"
        Me.cbUsage.Size = New System.Drawing.Size(250, 22)
        Me.cbUsage.TabIndex = 51
        '
        'btCancel
        '
        Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Location = New System.Drawing.Point(265, 235)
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
        Me.btSubmit.Location = New System.Drawing.Point(345, 235)
        Me.btSubmit.Name = "btSubmit"
        Me.btSubmit.Size = New System.Drawing.Size(75, 25)
        Me.btSubmit.TabIndex = 501
        Me.btSubmit.TabStop = False
        Me.btSubmit.Text = "_Submit"
        Me.btSubmit.UseVisualStyleBackColor = True
        '
        'tbCountry
        '
        Me.tbCountry.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.tbCountry.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.tbCountry.Location = New System.Drawing.Point(170, 200)
        Me.tbCountry.Name = "tbCountry"
        Me.tbCountry.Size = New System.Drawing.Size(250, 20)
        Me.tbCountry.TabIndex = 61
        '
        'lbCountry
        '
        Me.lbCountry.Location = New System.Drawing.Point(12, 200)
        Me.lbCountry.Name = "lbCountry"
        Me.lbCountry.Size = New System.Drawing.Size(150, 22)
        Me.lbCountry.TabIndex = 60
        Me.lbCountry.Text = "_Country"
        Me.lbCountry.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbUsage
        '
        Me.lbUsage.Location = New System.Drawing.Point(10, 175)
        Me.lbUsage.Name = "lbUsage"
        Me.lbUsage.Size = New System.Drawing.Size(150, 22)
        Me.lbUsage.TabIndex = 50
        Me.lbUsage.Text = "_Usage"
        Me.lbUsage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbCompany
        '
        Me.tbCompany.Location = New System.Drawing.Point(170, 150)
        Me.tbCompany.Name = "tbCompany"
        Me.tbCompany.Size = New System.Drawing.Size(250, 20)
        Me.tbCompany.TabIndex = 41
        '
        'lbCompany
        '
        Me.lbCompany.Location = New System.Drawing.Point(12, 150)
        Me.lbCompany.Name = "lbCompany"
        Me.lbCompany.Size = New System.Drawing.Size(150, 22)
        Me.lbCompany.TabIndex = 40
        Me.lbCompany.Text = "_Company"
        Me.lbCompany.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbEmail
        '
        Me.tbEmail.Location = New System.Drawing.Point(170, 100)
        Me.tbEmail.Name = "tbEmail"
        Me.tbEmail.Size = New System.Drawing.Size(250, 20)
        Me.tbEmail.TabIndex = 21
        '
        'lbEmail
        '
        Me.lbEmail.Location = New System.Drawing.Point(12, 100)
        Me.lbEmail.Name = "lbEmail"
        Me.lbEmail.Size = New System.Drawing.Size(150, 22)
        Me.lbEmail.TabIndex = 20
        Me.lbEmail.Text = "_e-mail *"
        Me.lbEmail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbName
        '
        Me.tbName.Location = New System.Drawing.Point(170, 125)
        Me.tbName.Name = "tbName"
        Me.tbName.Size = New System.Drawing.Size(250, 20)
        Me.tbName.TabIndex = 31
        '
        'lbName
        '
        Me.lbName.Location = New System.Drawing.Point(12, 125)
        Me.lbName.Name = "lbName"
        Me.lbName.Size = New System.Drawing.Size(150, 22)
        Me.lbName.TabIndex = 30
        Me.lbName.Text = "_Name"
        Me.lbName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbInfo
        '
        Me.lbInfo.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbInfo.Location = New System.Drawing.Point(12, 10)
        Me.lbInfo.Name = "lbInfo"
        Me.lbInfo.Size = New System.Drawing.Size(408, 75)
        Me.lbInfo.TabIndex = 10
        Me.lbInfo.Text = "No license was found to use this plugin." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This plugin can be eval" &
    "uated for free using a evaluation license." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "You just need to fill the form above and after the email is valida" &
    "ted, it's ready to use."
        '
        'wf_LicenseRequest_Evaluation
        '
        Me.AcceptButton = Me.btSubmit
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(434, 271)
        Me.Controls.Add(Me.cbUsage)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btSubmit)
        Me.Controls.Add(Me.tbCountry)
        Me.Controls.Add(Me.lbCountry)
        Me.Controls.Add(Me.lbUsage)
        Me.Controls.Add(Me.tbCompany)
        Me.Controls.Add(Me.lbCompany)
        Me.Controls.Add(Me.tbEmail)
        Me.Controls.Add(Me.lbEmail)
        Me.Controls.Add(Me.tbName)
        Me.Controls.Add(Me.lbName)
        Me.Controls.Add(Me.lbInfo)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "wf_LicenseRequest_Evaluation"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "_Evaluation License Request"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents cbUsage As ComboBox
    Public WithEvents btCancel As Button
    Public WithEvents btSubmit As Button
    Friend WithEvents tbCountry As TextBox
    Friend WithEvents lbCountry As Label
    Friend WithEvents lbUsage As Label
    Friend WithEvents tbCompany As TextBox
    Friend WithEvents lbCompany As Label
    Friend WithEvents tbEmail As TextBox
    Friend WithEvents lbEmail As Label
    Friend WithEvents tbName As TextBox
    Friend WithEvents lbName As Label
    Friend WithEvents lbInfo As Label
End Class
