Imports Rhino
Imports Rhino.Commands
Imports Rhino.FileIO
Imports Rhino.Geometry
Imports Rhino.Input
Imports Rhino.Input.Custom
Imports Rhino.PlugIns
Imports xPoints4Rhino_Common
Imports System.Windows.Forms
Imports System.ComponentModel

''' <summary>
''' PlugIn
''' </summary>
Public Class xPoints4RhinoPlugin : Inherits Rhino.PlugIns.FileImportPlugIn

	''' <summary>
	''' Internal Instance
	''' </summary>
	Private Shared _instance As xPoints4RhinoPlugin

	''' <summary>
	''' The obj_PlugIn this plug-in made in OnLoad. MyPlugin is shared with the export plug-in,
	''' so each call from Rhino points it back here.
	''' </summary>
	Private _PlugIn As obj_PlugIn

	''' <summary>
	''' Construtor
	''' </summary>
	Public Sub New()
		' Instance returns Nothing until this constructor has run.
		_instance = Me
	End Sub

	''' <summary>
	''' Public Instance
	''' </summary>
	Public Shared ReadOnly Property Instance As xPoints4RhinoPlugin
		Get
			Return _instance
		End Get
	End Property

	''' <summary>
	''' Rhino PlugIn Load Time
	''' </summary>
	Public Overrides ReadOnly Property LoadTime() As Rhino.PlugIns.PlugInLoadTime
		Get
			' The plugin loads when Rhino starts rather than on first use.
			Return PlugInLoadTime.AtStartup
		End Get
	End Property

	''' <summary>
	''' Rhino PlugIn On Load instruction after Initiation
	''' </summary>
	''' <param name="errorMessage">The error message uf loading failed, otherwise string.empty</param>
	Protected Overrides Function OnLoad(ByRef errorMessage As String) As Rhino.PlugIns.LoadReturnCode

		Try
			'Use English only
			My.Application.ChangeCulture("en-US")

			'System Requirements of the Plugin. Adapt to your plugin.
			Dim sysReq As New lanbeRex.obj_SystemRequirements(New Version("7.5"))
			If sysReq.IsValid() = False Then
				Throw New Exception(String.Format("The plugin '{0}' works only in Rhinoceros version {1} with minimum SR{2}.", My.Application.Info.ProductName, sysReq.RhVersion.Major, sysReq.RhVersion.Minor))
			End If

			'Start it, first thing, the options and the plugin
			MyOptions = New obj_Options()
			' AddFileTypes and ReadFile use MyOptions and MyPlugin, so both must be set before
			' loading succeeds.
			MyPlugin = New obj_PlugIn(Me, My.Application.Info)
			_PlugIn = MyPlugin

		Catch ex As Exception
			' Any failure, including the version check, becomes the load error shown in a dialog,
			' and the plugin does not load.
			errorMessage = ex.Message & System.Environment.NewLine
			Return Rhino.PlugIns.LoadReturnCode.ErrorShowDialog
		End Try

		Return Rhino.PlugIns.LoadReturnCode.Success
	End Function


	''' <summary>
	''' Rhino PlugIn On Shutdown instruction
	''' </summary>
	Protected Overrides Sub OnShutdown()

		' Errors while disposing are ignored so that MyBase.OnShutdown still runs.
		On Error Resume Next

		'dispose interfaces

		If MyPlugin IsNot Nothing Then
			MyPlugin.Dispose()
		End If

		If MyOptions IsNot Nothing Then
			MyOptions.Dispose()
		End If

		'base instruction
		MyBase.OnShutdown()

	End Sub


	''' <summary>
	''' Add Supported File Types
	''' </summary>
	''' <param name="options">Command Options</param>
	''' <returns></returns>
	Protected Overrides Function AddFileTypes(options As FileReadOptions) As FileTypeList
		MyPlugin = _PlugIn

		' Create a list of extensions
		Dim oExtensions As New List(Of String)
		Dim oDialogMask As String = Nothing

		For i As Integer = 0 To MyOptions.Extensions.Count - 1
			oExtensions.Add(MyOptions.Extensions.Item(i))
			' For two extensions this builds "*.xyz; *.pts"; with no extensions the mask stays
			' Nothing and the description ends with " ()".
			If i > 0 Then oDialogMask &= "; "
			oDialogMask &= "*." & MyOptions.Extensions.Item(i)
		Next

		' Create Dialog Wildcard string like "ASCII XYZ Files (*.xyz; *.pts; *.txt)"
		Dim oDialogWildCardString As String = _
			MyPlugin.d.Get(MyOptions.Description) & _
				" (" & oDialogMask & ")"


		' Create FileTypeList object and add the extension and wildcard to the list object used to populate the file open dialog
		Dim oFileTypeList As New FileTypeList
		' The True flag shows an options button in the file dialog, which opens
		' DisplayOptionsDialog.
		oFileTypeList.AddFileType(oDialogWildCardString, oExtensions, True)

		Return oFileTypeList
	End Function

	''' <summary>
	''' Read the file and return objects.
	''' </summary>
	''' <param name="filename">Filename to open</param>
	''' <param name="index">Index of extension as displayed in the file types dialog box.</param>
	''' <param name="doc">The document that is importing the file.</param>
	''' <param name="options">Common options that are used when reading or importing files.</param>
	''' <returns></returns>
	Protected Overrides Function ReadFile(filename As String, index As Integer, doc As RhinoDoc, options As FileReadOptions) As Boolean
		MyPlugin = _PlugIn

		Try

			'Validate License
			MyPlugin.License.ValidateLicense(torleRex.obj_LicenseLocation.All)
			If MyPlugin.License.Validated = False Then
				go_About.ShowLicenseInfo(MyPlugin)
				' Without a validated licence this leaves the Try and falls through to Return
				' False, so nothing is imported.
				Exit Try
			End If

			Dim _Cmd As New cp_IOPoints
			With _Cmd
				.File = New System.IO.FileInfo(filename)
			End With

			'Import filename
			Dim _result As String = go_ImportPoints.go_Import3DPoints(_Cmd)

			'Error?
			If _result IsNot Nothing Then
				'Report
				RhinoApp.WriteLine(_result)
			Else
				'Ok
				Return True
			End If

		Catch ex As Exception
			' Exceptions are reported on the command line instead of propagating.
			RhinoApp.WriteLine(ex.Message)
		End Try

		' Reached after a licence failure, an import error message or an exception.
		Return False
	End Function

	''' <summary>
	''' Display the read options dialog.
	''' </summary>
	''' <param name="parent">The handle of the parent window.</param>
	''' <param name="description">The description of the options.</param>
	''' <param name="extension">The extension that is being imported</param>
	Protected Overrides Sub DisplayOptionsDialog(parent As IntPtr, description As String, [extension] As String)
		MyPlugin = _PlugIn

		Dim _Cmd As New cp_IOPoints
		Dim _Form As New wf_ImportPoints(_Cmd)
		_Form.ShowDialog()

		' Settings are saved only when the dialog closes with OK, so Cancel discards changes.
		If _Form.DialogResult = DialogResult.OK Then
			'Save Settings because changed any
			_Form.Data.SaveSettings()
		End If

		' Both objects are disposed whether or not the dialog was accepted.
		_Cmd.Dispose()
		_Form.Dispose()

	End Sub


End Class
