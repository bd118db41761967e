<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class wf_DownloadFile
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
        Me.btCancel = New System.Windows.Forms.Button()
        Me.lbProgress = New System.Windows.Forms.Label()
        Me.pbProgress = New System.Windows.Forms.ProgressBar()
        Me.bkDownloadWorker = New System.ComponentModel.BackgroundWorker()
        Me.SuspendLayout()
        '
        'btCancel
        '
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Location = New System.Drawing.Point(178, 62)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(80, 24)
        Me.btCancel.TabIndex = 14
        Me.btCancel.Text = "Cancel"
        Me.btCancel.UseVisualStyleBackColor = True
        '
        'lbProgress
        '
        Me.lbProgress.Location = New System.Drawing.Point(8, 36)
        Me.lbProgress.Name = "lbProgress"
        Me.lbProgress.Size = New System.Drawing.Size(250, 20)
        Me.lbProgress.TabIndex = 13
        Me.lbProgress.Text = "Waiting for server response..."
        Me.lbProgress.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pbProgress
        '
        Me.pbProgress.Location = New System.Drawing.Point(8, 8)
        Me.pbProgress.Name = "pbProgress"
        Me.pbProgress.Size = New System.Drawing.Size(250, 24)
        Me.pbProgress.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pbProgress.TabIndex = 12
        '
        'bkDownloadWorker
        '
        Me.bkDownloadWorker.WorkerSupportsCancellation = True
        '
        'wf_DownloadFile
        '
        Me.AcceptButton = Me.btCancel
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(266, 95)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.lbProgress)
        Me.Controls.Add(Me.pbProgress)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "wf_DownloadFile"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Download"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btCancel As System.Windows.Forms.Button
    Friend WithEvents lbProgress As System.Windows.Forms.Label
    Friend WithEvents pbProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents bkDownloadWorker As System.ComponentModel.BackgroundWorker
End Class
