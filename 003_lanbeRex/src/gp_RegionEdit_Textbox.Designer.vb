<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class gp_RegionEdit_Textbox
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
		Me.tbValue = New System.Windows.Forms.TextBox
		Me.btCancel = New System.Windows.Forms.Button
		Me.btOK = New System.Windows.Forms.Button
		Me.SuspendLayout()
		'
		'tbValue
		'
		Me.tbValue.Location = New System.Drawing.Point(0, 0)
		Me.tbValue.Name = "tbValue"
		Me.tbValue.Size = New System.Drawing.Size(100, 20)
		Me.tbValue.TabIndex = 0

		'
		'btCancel
		'
		Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btCancel.Location = New System.Drawing.Point(64, 53)
		Me.btCancel.Name = "btCancel"
		Me.btCancel.Size = New System.Drawing.Size(74, 25)
		Me.btCancel.TabIndex = 505
		Me.btCancel.TabStop = False
		Me.btCancel.Text = "_Cancel"
		Me.btCancel.UseVisualStyleBackColor = True
		'
		'btOK
		'
		Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.btOK.Location = New System.Drawing.Point(144, 53)
		Me.btOK.Name = "btOK"
		Me.btOK.Size = New System.Drawing.Size(74, 25)
		Me.btOK.TabIndex = 506
		Me.btOK.TabStop = False
		Me.btOK.Text = "_OK"
		Me.btOK.UseVisualStyleBackColor = True
		'
		'wf_Textbox
		'
		Me.AcceptButton = Me.btOK
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.btCancel
		Me.ClientSize = New System.Drawing.Size(230, 90)
		Me.ControlBox = False
		Me.Controls.Add(Me.btCancel)
		Me.Controls.Add(Me.btOK)
		Me.Controls.Add(Me.tbValue)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.MinimumSize = New System.Drawing.Size(1, 1)
		Me.Name = "wf_Textbox"
		Me.ShowIcon = False
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "uc_Textbox"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents tbValue As System.Windows.Forms.TextBox
	Public WithEvents btCancel As System.Windows.Forms.Button
	Public WithEvents btOK As System.Windows.Forms.Button
End Class
