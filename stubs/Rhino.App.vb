' Stand-in of RhinoCommon (Rhino can't run here): the application, its settings, commands, file options and
' plug-in base classes the project calls, written from its callers. RhinoApp prints to standard output.

Namespace Rhino

    Public NotInheritable Class RhinoApp
        Private Sub New()
        End Sub

        ' A Rhino 7 service release 5, so the plug-ins' version check (7.5 or later) passes.
        Public Shared ReadOnly Property Version As Version = New Version(7, 5, 0, 0)

        Public Shared Event Initialized As EventHandler

        Public Shared Sub WriteLine(message As String)
            Console.WriteLine(message)
        End Sub

        Public Shared Sub Write(format As String, arg0 As Object)
            Console.Write(String.Format(format, arg0))
        End Sub

        ''' <summary>
        ''' The prompt is dropped here, whereas Rhino shows it on its command line.
        ''' </summary>
        Public Shared Sub SetCommandPrompt(prompt As String)
        End Sub

        ' No command line runs here, so a script never runs.
        Public Shared Function RunScript(script As String, echo As Boolean) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' The characters are discarded here, whereas Rhino feeds them to its command line as if
        ''' they were typed.
        ''' </summary>
        Public Shared Sub SendKeystrokes(characters As String, appendReturn As Boolean)
        End Sub

        ''' <summary>
        ''' Does nothing here, whereas Rhino moves keyboard focus to its main window.
        ''' </summary>
        Public Shared Sub SetFocusToMainWindow()
        End Sub

        ' Host side: Rhino has finished starting.
        Public Shared Sub RaiseInitialized()
            RaiseEvent Initialized(Nothing, EventArgs.Empty)
        End Sub
    End Class

End Namespace

Namespace Rhino.ApplicationSettings

    <Flags>
    Public Enum OsnapModes As Integer
        None = 0
    End Enum

    Public NotInheritable Class AppearanceSettings
        Private Sub New()
        End Sub
        Public Shared Property LanguageIdentifier As Integer = 1033
        Public Shared Property TrackingColor As Color = Color.White
        Public Shared Property FeedbackColor As Color = Color.Black
        Public Shared Property DefaultLayerColor As Color = Color.Black
    End Class

    ''' <summary>
    ''' These and the tooltip settings below are plain stored values in this stub, so changing them
    ''' has no effect. In Rhino, changing them switches ortho, object snaps and cursor tooltips.
    ''' </summary>
    Public NotInheritable Class ModelAidSettings
        Private Sub New()
        End Sub
        Public Shared Property MousePickboxRadius As Integer = 10
        Public Shared Property Ortho As Boolean
        Public Shared Property Osnap As Boolean
        Public Shared Property OsnapModes As OsnapModes
    End Class

    Public NotInheritable Class CursorTooltipSettings
        Private Sub New()
        End Sub
        Public Shared Property DistancePane As Boolean
        Public Shared Property OsnapPane As Boolean
        Public Shared Property PointPane As Boolean
        Public Shared Property TooltipsEnabled As Boolean
    End Class

End Namespace

Namespace Rhino.Commands

    Public Enum Result As Integer
        Success = 0
        Cancel = 1
    End Enum

    Public Enum RunMode As Integer
        Interactive = 0
        Scripted = 1
    End Enum

    Public MustInherit Class Command
        ' The class's Guid attribute, else a new id for this command.
        Public ReadOnly Property Id As Guid

        Protected Sub New()
            Id = If(Me.GetType().GUID <> Guid.Empty, Me.GetType().GUID, Guid.NewGuid())
        End Sub

        ' No command runs here.
        Public Shared Function InCommand() As Boolean
            Return False
        End Function

        Public Shared Function GetCommandStack() As Guid()
            Return New Guid() {}
        End Function
    End Class

End Namespace

Namespace Rhino.FileIO

    Public Class FileReadOptions
    End Class

    Public Class FileWriteOptions
        Public Property WriteSelectedObjectsOnly As Boolean
    End Class

End Namespace

Namespace Rhino.PlugIns

    Public Enum PlugInLoadTime As Integer
        AtStartup = 1
        WhenNeeded = 2
    End Enum

    Public Enum LoadReturnCode As Integer
        Success = 1
        ErrorShowDialog = 0
    End Enum

    Public Enum WriteFileResult As Integer
        Failure = 0
        Success = 1
    End Enum

    ' 001's obj_PlugIn reads these by value from the PlugInDescription attributes.
    Public Enum DescriptionType As Integer
        WebSite = 4
        UpdateUrl = 6
    End Enum

    <AttributeUsage(AttributeTargets.Assembly, AllowMultiple:=True)>
    Public NotInheritable Class PlugInDescriptionAttribute
        Inherits Attribute
        Public Sub New(descriptionType As DescriptionType, value As String)
            Me.DescriptionType = descriptionType
            Me.Value = value
        End Sub
        Public ReadOnly Property DescriptionType As DescriptionType
        Public ReadOnly Property Value As String
    End Class

    Public MustInherit Class PlugIn
        Private _commands As Commands.Command()

        ' The assembly of the derived plug-in.
        Public ReadOnly Property Assembly As Reflection.Assembly
            Get
                Return Me.GetType().Assembly
            End Get
        End Property

        ' The plug-in assembly's concrete commands, created once.
        Public Function GetCommands() As Commands.Command()
            If _commands Is Nothing Then
                _commands = Assembly.GetTypes().
                    Where(Function(t) GetType(Commands.Command).IsAssignableFrom(t) AndAlso Not t.IsAbstract AndAlso t.GetConstructor(Type.EmptyTypes) IsNot Nothing).
                    Select(Function(t) DirectCast(Activator.CreateInstance(t), Commands.Command)).ToArray()
            End If
            Return _commands
        End Function

        Public Overridable ReadOnly Property LoadTime As PlugInLoadTime
            Get
                Return PlugInLoadTime.WhenNeeded
            End Get
        End Property

        Protected Overridable Function OnLoad(ByRef errorMessage As String) As LoadReturnCode
            Return LoadReturnCode.Success
        End Function

        Protected Overridable Sub OnShutdown()
        End Sub

        ' Host side (what Rhino's core does): load and shut down the plug-in.
        Public Function Load(ByRef errorMessage As String) As LoadReturnCode
            Return OnLoad(errorMessage)
        End Function

        Public Sub Shutdown()
            OnShutdown()
        End Sub
    End Class

    Public NotInheritable Class FileTypeList
        Public ReadOnly Property Descriptions As New List(Of String)
        Public ReadOnly Property Extensions As New List(Of String())
        Public ReadOnly Property ShowOptionsButtons As New List(Of Boolean)

        Public Function AddFileType(description As String, extensions As IEnumerable(Of String), showOptionsButtonInFileDialog As Boolean) As Integer
            Descriptions.Add(description)
            Me.Extensions.Add(If(extensions Is Nothing, New String() {}, extensions.ToArray()))
            ShowOptionsButtons.Add(showOptionsButtonInFileDialog)
            Return Descriptions.Count - 1
        End Function
    End Class

    Public MustInherit Class FileImportPlugIn
        Inherits PlugIn

        Protected MustOverride Function AddFileTypes(options As FileIO.FileReadOptions) As FileTypeList

        Protected MustOverride Function ReadFile(filename As String, index As Integer, doc As RhinoDoc, options As FileIO.FileReadOptions) As Boolean

        Protected Overridable Sub DisplayOptionsDialog(parent As IntPtr, description As String, extension As String)
        End Sub

        ' Host side: the file dialog asks for the types, the import reads a file, the options button shows the dialog.
        Public Function GetFileTypes(options As FileIO.FileReadOptions) As FileTypeList
            Return AddFileTypes(options)
        End Function

        Public Function Read(filename As String, index As Integer, doc As RhinoDoc, options As FileIO.FileReadOptions) As Boolean
            Return ReadFile(filename, index, doc, options)
        End Function

        Public Sub ShowOptionsDialog(parent As IntPtr, description As String, extension As String)
            DisplayOptionsDialog(parent, description, extension)
        End Sub
    End Class

    Public MustInherit Class FileExportPlugIn
        Inherits PlugIn

        Protected MustOverride Function AddFileTypes(options As FileIO.FileWriteOptions) As FileTypeList

        Protected MustOverride Function WriteFile(filename As String, index As Integer, doc As RhinoDoc, options As FileIO.FileWriteOptions) As WriteFileResult

        Protected Overridable Sub DisplayOptionsDialog(parent As IntPtr, description As String, extension As String)
        End Sub

        ' Host side: the file dialog asks for the types, the export writes a file, the options button shows the dialog.
        Public Function GetFileTypes(options As FileIO.FileWriteOptions) As FileTypeList
            Return AddFileTypes(options)
        End Function

        Public Function Write(filename As String, index As Integer, doc As RhinoDoc, options As FileIO.FileWriteOptions) As WriteFileResult
            Return WriteFile(filename, index, doc, options)
        End Function

        Public Sub ShowOptionsDialog(parent As IntPtr, description As String, extension As String)
            DisplayOptionsDialog(parent, description, extension)
        End Sub
    End Class

End Namespace

Namespace RhinoWindows

    Public NotInheritable Class RhinoWinApp
        Private Sub New()
        End Sub
        ' There is no Rhino main window here.
        Public Shared ReadOnly Property MainWindow As IWin32Window = Nothing
    End Class

End Namespace
