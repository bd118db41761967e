<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")> _
Partial Class wf_Options_EditExtension
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.tbExtension = New System.Windows.Forms.TextBox()
		Me.gbExtension = New System.Windows.Forms.GroupBox()
		Me.lbExtension = New System.Windows.Forms.Label()
		Me.btCancel = New System.Windows.Forms.Button()
		Me.btOK = New System.Windows.Forms.Button()
		Me.gbExtension.SuspendLayout
		Me.SuspendLayout
		'
		'tbExtension
		'
		Me.tbExtension.BackColor = System.Drawing.SystemColors.Window
		Me.tbExtension.Location = New System.Drawing.Point(170, 20)
		Me.tbExtension.Name = "tbExtension"
		Me.tbExtension.Size = New System.Drawing.Size(160, 20)
		Me.tbExtension.TabIndex = 102
		Me.tbExtension.Tag = ""
		'
		'gbExtension
		'
		Me.gbExtension.BackColor = System.Drawing.Color.Transparent
		Me.gbExtension.Controls.Add(Me.lbExtension)
		Me.gbExtension.Controls.Add(Me.tbExtension)
		Me.gbExtension.Location = New System.Drawing.Point(10, 10)
		Me.gbExtension.Name = "gbExtension"
		Me.gbExtension.Size = New System.Drawing.Size(340, 50)
		Me.gbExtension.TabIndex = 100
		Me.gbExtension.TabStop = false
		Me.gbExtension.Text = "_Extension"
		'
		'lbExtension
		'
		Me.lbExtension.Location = New System.Drawing.Point(10, 20)
		Me.lbExtension.Name = "lbExtension"
		Me.lbExtension.Size = New System.Drawing.Size(155, 20)
		Me.lbExtension.TabIndex = 101
		Me.lbExtension.Text = "_Extension"
		Me.lbExtension.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'btCancel
		'
		Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
		Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btCancel.Location = New System.Drawing.Point(195, 75)
		Me.btCancel.Name = "btCancel"
		Me.btCancel.Size = New System.Drawing.Size(75, 25)
		Me.btCancel.TabIndex = 500
		Me.btCancel.TabStop = false
		Me.btCancel.Text = "_Cancel"
		Me.btCancel.UseVisualStyleBackColor = true
		'
		'btOK
		'
		Me.btOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
		Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.btOK.Location = New System.Drawing.Point(275, 75)
		Me.btOK.Name = "btOK"
		Me.btOK.Size = New System.Drawing.Size(75, 25)
		Me.btOK.TabIndex = 501
		Me.btOK.TabStop = false
		Me.btOK.Text = "_OK"
		Me.btOK.UseVisualStyleBackColor = true
		'
		'wf_Options_EditExtension
		'
		Me.AcceptButton = Me.btOK
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
		Me.CancelButton = Me.btCancel
		Me.ClientSize = New System.Drawing.Size(359, 106)
		Me.Controls.Add(Me.gbExtension)
		Me.Controls.Add(Me.btCancel)
		Me.Controls.Add(Me.btOK)
		Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
		Me.Name = "wf_Options_EditExtension"
		Me.ShowIcon = false
		Me.ShowInTaskbar = false
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "_Edit Material"
		Me.gbExtension.ResumeLayout(false)
		Me.gbExtension.PerformLayout
		Me.ResumeLayout(false)

End Sub
    Public WithEvents tbExtension As System.Windows.Forms.TextBox
    Public WithEvents gbExtension As System.Windows.Forms.GroupBox
    Public WithEvents lbExtension As System.Windows.Forms.Label
    Public WithEvents btCancel As System.Windows.Forms.Button
    Public WithEvents btOK As System.Windows.Forms.Button
End Class
