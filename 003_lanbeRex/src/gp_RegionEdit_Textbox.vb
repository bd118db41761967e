' A small numeric entry form that opens near a given point. The caller reads Data for the typed
' text and OutputFlag for the result, which stays "Cancel" unless the OK button or Enter closes
' the form. Each keystroke into tbValue is filtered to digits, minus and period. Each text change
' copies the text into Data. A mouse tracker enabled in the constructor closes the form as
' cancelled on a left, middle or right button event while the form is visible.
Imports System.Windows.Forms

Friend Class gp_RegionEdit_Textbox : Inherits System.Windows.Forms.Form

	Friend ReadOnly Property Data As String
		Get
			Return _d
		End Get
	End Property
	Private _d As String

	Friend ReadOnly Property OutputFlag As String
		Get
			Return _OutputFlag
		End Get
	End Property
	''' <summary>
	''' Starts as "Cancel", so closing the form any other way also reports a cancel.
	''' </summary>
	Private _OutputFlag As String = "Cancel"


	Private _MouseCall As New obj_MouseTracker

	Friend Sub New(ByVal ivLocation As Point)
		'This call is required by the Windows Form Designer.
		Try
			InitializeComponent()
			Me.SuspendLayout()

			Me.Size = New Size(100, 20)
			' Shifts the form 5 pixels up and left of the point, so (200, 300) gives (195, 295).
			Me.Location = New Point(ivLocation.X - 5, ivLocation.Y - 5)

			_MouseCall.Enabled = True
			AddHandler _MouseCall.OnMouseEvent, AddressOf OnMouseEvent

		Catch ex As System.Exception
		End Try
		' Sits outside the Try, so layout resumes even if setup throws.
		Me.ResumeLayout()
	End Sub

	Public Overloads Sub Dispose()
		RemoveHandler _MouseCall.OnMouseEvent, AddressOf OnMouseEvent
		_MouseCall = Nothing

		MyBase.Dispose()
	End Sub

	''' <summary>
	''' When the parameterless Dispose runs first, _MouseCall is already Nothing and this block is
	''' skipped.
	''' </summary>
	Private Sub Me_Disposed(sender As Object, e As System.EventArgs) Handles MyBase.Disposed
		If _MouseCall IsNot Nothing Then
			_MouseCall.Enabled = False
			RemoveHandler _MouseCall.OnMouseEvent, AddressOf OnMouseEvent
		End If
	End Sub

	Private Sub Me_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Try
			tbValue.Focus()
		Catch ex As System.Exception
		End Try
	End Sub

	Private Sub Me_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

	End Sub

	Private Sub Me_LostFocus(sender As Object, e As System.EventArgs) Handles MyBase.LostFocus

	End Sub

	Private Sub Me_GotFocus(sender As Object, e As System.EventArgs) Handles MyBase.GotFocus

	End Sub

	Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
		_OutputFlag = "Cancel"
		Me.Close()
	End Sub

	Private Sub btNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
		_OutputFlag = "OK"
		Me.Close()
	End Sub

	Private Sub Menu_CheckData()
		' Data follows every edit, so it holds the last text even when OutputFlag is "Cancel".
		_d = tbValue.Text
	End Sub

	Private Sub tbValue_TextChanged(sender As System.Object, e As System.EventArgs) Handles tbValue.TextChanged
		Menu_CheckData()
	End Sub

	Private Sub tbValue_MouseHover(sender As Object, e As System.EventArgs) Handles tbValue.MouseHover
		tbValue.Focus()
	End Sub

	Private Sub tbValue_LostFocus(sender As Object, e As System.EventArgs) Handles tbValue.LostFocus

	End Sub

	Private Sub tbValue_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles tbValue.KeyPress
		' Backspace (code 8) passes through so that deleting still works.
		If Asc(e.KeyChar) = 8 Then
			Exit Sub
		End If

		Dim Convertables As String
		Convertables = "-.0123456789"


		If Not Convertables.Contains(e.KeyChar.ToString.ToLower) Then
			e.KeyChar = ChrW(0)
			e.Handled = True
		End If
	End Sub

	Private Sub tbValue_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles tbValue.KeyDown

		' Compares whole KeyData, so a modified key such as Shift+Enter does not match.
		If e.KeyData = Keys.Escape Then
			_OutputFlag = "Cancel"
			Close()
		ElseIf e.KeyData = Keys.Enter Then
			_OutputFlag = "OK"
			Close()
		End If

	End Sub

	Private Sub OnMouseEvent(e As Rhino.UI.MouseCallbackEventArgs)
		Try
			If Not Me.Visible = True Then ' Only take care of it when the form is actually visible needed in the case of a control
				Exit Try
			End If

			If e.MouseButton = Rhino.UI.MouseButton.Left Then
				_OutputFlag = "Cancel"
				Me.Close()
			ElseIf e.MouseButton = Rhino.UI.MouseButton.Middle Then
				_OutputFlag = "Cancel"
				Me.Close()
			ElseIf e.MouseButton = Rhino.UI.MouseButton.Right Then
				_OutputFlag = "Cancel"
				Me.Close()
			End If

		Catch ex As System.Exception
		End Try
	End Sub

End Class
