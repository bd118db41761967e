' Registers a Rhino file-export plug-in that loads at startup, checks the Rhino version and
' creates the shared options and plug-in objects. Rhino then calls AddFileTypes to build the file
' filter from the option extensions, DisplayOptionsDialog to edit export settings, and WriteFile
' to collect document objects and pass them to the export routine. Each callback first points
' MyPlugin back at the instance kept in _PlugIn, so OnLoad must have succeeded before any of them
' run.
Imports Rhino
Imports Rhino.Commands
Imports Rhino.FileIO
Imports Rhino.PlugIns
Imports System.Windows.Forms
Imports System.Drawing
Imports lanbeRex
Imports xPoints4Rhino_Common
Imports torleRex

Public Class xPoints4RhinoPlugin
    Inherits FileExportPlugIn

    ''' <summary>
    ''' Set by the constructor, so Instance returns whichever object was constructed last.
    ''' </summary>
    Private Shared _instance As xPoints4RhinoPlugin

    ''' <summary>
    ''' The obj_PlugIn this plug-in made in OnLoad. MyPlugin is shared with the import plug-in,
    ''' so each call from Rhino points it back here.
    ''' </summary>
    Private _PlugIn As obj_PlugIn

    Public Sub New()
        _instance = Me
    End Sub

    Public Shared ReadOnly Property Instance As xPoints4RhinoPlugin
        Get
            Return _instance
        End Get
    End Property

    Public Overrides ReadOnly Property LoadTime As PlugInLoadTime
        Get
            Return PlugInLoadTime.AtStartup
        End Get
    End Property

    Protected Overrides Function OnLoad(ByRef errorMessage As String) As LoadReturnCode
        Try
            ' Sets the application culture to en-US before any other load step.
            My.Application.ChangeCulture("en-US")

            Dim rs = New obj_SystemRequirements(New Version("7.5"))
            ' A failed version check throws, and the Catch turns its message into the load error
            ' that Rhino shows in a dialog.
            If Not rs.IsValid Then Throw New Exception($"The plugin '{My.Application.Info.ProductName}' works only in Rhinoceros version {rs.RhVersion.Major} with minimum SR{rs.RhVersion.Minor}.")

            MyOptions = New obj_Options

            MyPlugin = New obj_PlugIn(Me, My.Application.Info)
            _PlugIn = MyPlugin

            Return LoadReturnCode.Success
        Catch ex As Exception
            errorMessage = ex.Message & Environment.NewLine
            Return LoadReturnCode.ErrorShowDialog
        End Try
    End Function

    Protected Overrides Sub OnShutdown()
        ' Errors are ignored so that a failing plug-in Dispose still lets the options be disposed
        ' and the base shutdown run.
        On Error Resume Next
        If MyPlugin IsNot Nothing Then MyPlugin.Dispose()
        If MyOptions IsNot Nothing Then MyOptions.Dispose()
        MyBase.OnShutdown()
    End Sub

    Protected Overrides Function AddFileTypes(options As FileWriteOptions) As FileTypeList
        MyPlugin = _PlugIn
        Dim ExtensionList As New List(Of String)
        Dim Allowed As String = Nothing

        ' With extensions "txt" and "csv", Allowed becomes "*.txt; *.csv"; with none, Allowed
        ' stays Nothing and the label ends in " ()".
        For i As Integer = 0 To MyOptions.Extensions.Count - 1
            ExtensionList.Add(MyOptions.Extensions(i))
            If i > 0 Then Allowed &= "; "
            Allowed &= "*." & MyOptions.Extensions(i)
        Next

        Dim list = New FileTypeList
        ' The description from the options goes through MyPlugin.d.Get, and the list of extensions
        ' is appended to it in parentheses.
        list.AddFileType(String.Concat(MyPlugin.d.Get(MyOptions.Description), " (", Allowed, ")"), ExtensionList, True)
        Return list
    End Function

    Protected Overrides Function WriteFile(filename As String, index As Integer, doc As RhinoDoc, options As FileWriteOptions) As WriteFileResult
        MyPlugin = _PlugIn
        Try
            MyPlugin.License.ValidateLicense(obj_LicenseLocation.All)
            ' Without a validated license, the license information is shown and execution falls
            ' through to the Failure return.
            If Not MyPlugin.License.Validated Then
                go_About.ShowLicenseInfo(MyPlugin)
                Exit Try
            End If

            Dim IOPoints As New cp_IOPoints
            IOPoints.File = New System.IO.FileInfo(filename)

            ' Selected-only export takes the selected objects, any other export every object once.
            Dim DocObjectEnumSettings = New DocObjects.ObjectEnumeratorSettings With {.ObjectTypeFilter = DocObjects.ObjectType.Point Or DocObjects.ObjectType.PointSet Or DocObjects.ObjectType.Curve Or DocObjects.ObjectType.Surface Or DocObjects.ObjectType.Brep Or DocObjects.ObjectType.Mesh Or DocObjects.ObjectType.TextDot Or DocObjects.ObjectType.SubD Or DocObjects.ObjectType.Extrusion, .SelectedObjectsFilter = options.WriteSelectedObjectsOnly}
            For Each p As DocObjects.RhinoObject In RhinoDoc.ActiveDoc.Objects.GetObjectList(DocObjectEnumSettings)
                IOPoints.Objects.Add(p)
            Next

            ' A result of Nothing means the export succeeded; any other value is an error text
            ' that is written to the command line.
            Dim msg = go_ExportPoints.go_ExportPoints_FilterObjects(IOPoints)
            If msg Is Nothing Then Return WriteFileResult.Success

            RhinoApp.WriteLine(msg)
            Return WriteFileResult.Failure
        Catch ex As Exception
            RhinoApp.WriteLine(ex.Message)
            ' Exceptions are reported on the command line and end with Failure.
            Exit Try
        End Try
        Return WriteFileResult.Failure
    End Function

    Protected Overrides Sub DisplayOptionsDialog(parent As IntPtr, description As String, extension As String)
        MyPlugin = _PlugIn
        '' this is the Display Export Options dialog whith which you can 
        '' either configure the file export or display a dialog with information 
        '' about it.
        Dim IOPoints As New cp_IOPoints

        ' The dialog works on a new, empty point set, and its settings are saved only when it
        ' closes with OK.
        Dim dlg = New wf_ExportPoints(IOPoints)
        dlg.ShowDialog()
        If dlg.DialogResult = DialogResult.OK Then
            '' write the settings of the dialog
            dlg.Data.SaveSettings()
        End If

        '' we need to dispose the dialog 
        IOPoints.Dispose()
        ' The point set and the dialog are disposed whatever the dialog returned.
        dlg.Dispose()
    End Sub

End Class
