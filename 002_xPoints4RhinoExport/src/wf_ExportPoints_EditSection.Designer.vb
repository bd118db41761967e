<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class wf_ExportPoints_EditSection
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
        Me.tbName = New System.Windows.Forms.TextBox()
        Me.gbProperties = New System.Windows.Forms.GroupBox()
        Me.cbType = New System.Windows.Forms.ComboBox()
        Me.lbType = New System.Windows.Forms.Label()
        Me.lbName = New System.Windows.Forms.Label()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.btOK = New System.Windows.Forms.Button()
        Me.gbOnCoordinate = New System.Windows.Forms.GroupBox()
        Me.tbOnCoordinate = New System.Windows.Forms.TextBox()
        Me.gbOnObjectStart = New System.Windows.Forms.GroupBox()
        Me.tbOnObjectStart = New System.Windows.Forms.TextBox()
        Me.gbOnObjectEnd = New System.Windows.Forms.GroupBox()
        Me.tbOnObjectEnd = New System.Windows.Forms.TextBox()
        Me.gbProperties.SuspendLayout()
        Me.gbOnCoordinate.SuspendLayout()
        Me.gbOnObjectStart.SuspendLayout()
        Me.gbOnObjectEnd.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbName
        '
        Me.tbName.BackColor = System.Drawing.SystemColors.Window
        Me.tbName.Location = New System.Drawing.Point(130, 20)
        Me.tbName.Name = "tbName"
        Me.tbName.Size = New System.Drawing.Size(195, 20)
        Me.tbName.TabIndex = 110
        Me.tbName.Tag = ""
        '
        'gbProperties
        '
        Me.gbProperties.BackColor = System.Drawing.Color.Transparent
        Me.gbProperties.Controls.Add(Me.cbType)
        Me.gbProperties.Controls.Add(Me.lbType)
        Me.gbProperties.Controls.Add(Me.lbName)
        Me.gbProperties.Controls.Add(Me.tbName)
        Me.gbProperties.Location = New System.Drawing.Point(10, 10)
        Me.gbProperties.Name = "gbProperties"
        Me.gbProperties.Size = New System.Drawing.Size(330, 75)
        Me.gbProperties.TabIndex = 100
        Me.gbProperties.TabStop = False
        Me.gbProperties.Text = "_Properties"
        '
        'cbType
        '
        Me.cbType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbType.FormattingEnabled = True
        Me.cbType.Location = New System.Drawing.Point(130, 45)
        Me.cbType.Name = "cbType"
        Me.cbType.Size = New System.Drawing.Size(195, 22)
        Me.cbType.TabIndex = 121
        '
        'lbType
        '
        Me.lbType.Location = New System.Drawing.Point(10, 45)
        Me.lbType.Name = "lbType"
        Me.lbType.Size = New System.Drawing.Size(115, 20)
        Me.lbType.TabIndex = 120
        Me.lbType.Text = "_Type"
        Me.lbType.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbName
        '
        Me.lbName.Location = New System.Drawing.Point(10, 20)
        Me.lbName.Name = "lbName"
        Me.lbName.Size = New System.Drawing.Size(115, 20)
        Me.lbName.TabIndex = 110
        Me.lbName.Text = "_Name"
        Me.lbName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btCancel
        '
        Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Location = New System.Drawing.Point(185, 410)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(75, 25)
        Me.btCancel.TabIndex = 500
        Me.btCancel.TabStop = False
        Me.btCancel.Text = "_Cancel"
        Me.btCancel.UseVisualStyleBackColor = True
        '
        'btOK
        '
        Me.btOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btOK.Location = New System.Drawing.Point(265, 410)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(75, 25)
        Me.btOK.TabIndex = 501
        Me.btOK.TabStop = False
        Me.btOK.Text = "_OK"
        Me.btOK.UseVisualStyleBackColor = True
        '
        'gbOnCoordinate
        '
        Me.gbOnCoordinate.BackColor = System.Drawing.Color.Transparent
        Me.gbOnCoordinate.Controls.Add(Me.tbOnCoordinate)
        Me.gbOnCoordinate.Location = New System.Drawing.Point(10, 195)
        Me.gbOnCoordinate.Name = "gbOnCoordinate"
        Me.gbOnCoordinate.Size = New System.Drawing.Size(330, 100)
        Me.gbOnCoordinate.TabIndex = 300
        Me.gbOnCoordinate.TabStop = False
        Me.gbOnCoordinate.Text = "_On Coordinate"
        '
        'tbOnCoordinate
        '
        Me.tbOnCoordinate.BackColor = System.Drawing.SystemColors.Window
        Me.tbOnCoordinate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbOnCoordinate.Location = New System.Drawing.Point(3, 16)
        Me.tbOnCoordinate.Multiline = True
        Me.tbOnCoordinate.Name = "tbOnCoordinate"
        Me.tbOnCoordinate.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbOnCoordinate.Size = New System.Drawing.Size(324, 81)
        Me.tbOnCoordinate.TabIndex = 301
        Me.tbOnCoordinate.Tag = ""
        Me.tbOnCoordinate.Text = "Line1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line2" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line3" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line4" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line5"
        '
        'gbOnObjectStart
        '
        Me.gbOnObjectStart.BackColor = System.Drawing.Color.Transparent
        Me.gbOnObjectStart.Controls.Add(Me.tbOnObjectStart)
        Me.gbOnObjectStart.Location = New System.Drawing.Point(10, 90)
        Me.gbOnObjectStart.Name = "gbOnObjectStart"
        Me.gbOnObjectStart.Size = New System.Drawing.Size(330, 100)
        Me.gbOnObjectStart.TabIndex = 200
        Me.gbOnObjectStart.TabStop = False
        Me.gbOnObjectStart.Text = "_On Object Start"
        '
        'tbOnObjectStart
        '
        Me.tbOnObjectStart.BackColor = System.Drawing.SystemColors.Window
        Me.tbOnObjectStart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbOnObjectStart.Location = New System.Drawing.Point(3, 16)
        Me.tbOnObjectStart.Multiline = True
        Me.tbOnObjectStart.Name = "tbOnObjectStart"
        Me.tbOnObjectStart.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbOnObjectStart.Size = New System.Drawing.Size(324, 81)
        Me.tbOnObjectStart.TabIndex = 201
        Me.tbOnObjectStart.Tag = ""
        Me.tbOnObjectStart.Text = "Line1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line2" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line3" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line4" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line5"
        '
        'gbOnObjectEnd
        '
        Me.gbOnObjectEnd.BackColor = System.Drawing.Color.Transparent
        Me.gbOnObjectEnd.Controls.Add(Me.tbOnObjectEnd)
        Me.gbOnObjectEnd.Location = New System.Drawing.Point(10, 300)
        Me.gbOnObjectEnd.Name = "gbOnObjectEnd"
        Me.gbOnObjectEnd.Size = New System.Drawing.Size(330, 100)
        Me.gbOnObjectEnd.TabIndex = 400
        Me.gbOnObjectEnd.TabStop = False
        Me.gbOnObjectEnd.Text = "_On Object End"
        '
        'tbOnObjectEnd
        '
        Me.tbOnObjectEnd.BackColor = System.Drawing.SystemColors.Window
        Me.tbOnObjectEnd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbOnObjectEnd.Location = New System.Drawing.Point(3, 16)
        Me.tbOnObjectEnd.Multiline = True
        Me.tbOnObjectEnd.Name = "tbOnObjectEnd"
        Me.tbOnObjectEnd.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbOnObjectEnd.Size = New System.Drawing.Size(324, 81)
        Me.tbOnObjectEnd.TabIndex = 401
        Me.tbOnObjectEnd.Tag = ""
        Me.tbOnObjectEnd.Text = "Line1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line2" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line3" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line4" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line5"
        '
        'wf_ExportPoints_EditSection
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(349, 441)
        Me.Controls.Add(Me.gbOnObjectEnd)
        Me.Controls.Add(Me.gbOnObjectStart)
        Me.Controls.Add(Me.gbOnCoordinate)
        Me.Controls.Add(Me.gbProperties)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btOK)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "wf_ExportPoints_EditSection"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "_Edit Section"
        Me.gbProperties.ResumeLayout(False)
        Me.gbProperties.PerformLayout()
        Me.gbOnCoordinate.ResumeLayout(False)
        Me.gbOnCoordinate.PerformLayout()
        Me.gbOnObjectStart.ResumeLayout(False)
        Me.gbOnObjectStart.PerformLayout()
        Me.gbOnObjectEnd.ResumeLayout(False)
        Me.gbOnObjectEnd.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Public WithEvents tbName As TextBox
    Public WithEvents gbProperties As GroupBox
    Public WithEvents lbName As Label
    Public WithEvents btCancel As Button
    Public WithEvents btOK As Button
    Public WithEvents cbType As ComboBox
    Public WithEvents lbType As Label
    Public WithEvents gbOnCoordinate As GroupBox
    Public WithEvents tbOnCoordinate As TextBox
    Public WithEvents gbOnObjectStart As GroupBox
    Public WithEvents tbOnObjectStart As TextBox
    Public WithEvents gbOnObjectEnd As GroupBox
    Public WithEvents tbOnObjectEnd As TextBox
End Class
