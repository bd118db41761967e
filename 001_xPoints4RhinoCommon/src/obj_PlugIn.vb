' Holds a Rhino plugin's shared state. The constructor reads a translation culture from the
' assembly's attributes and builds obj_AppInfo, making sure its AppData folder exists. It then
' loads obj_Dictionary for Rhino's interface language, builds obj_License from both, snapshots the
' plugin's commands and prepares the Telemetry and Web subfolders. The order matters because each
' later object takes the earlier ones. The properties expose these objects and read the active
' document's construction plane and tolerances fresh on each call, while the command checks
' compare command IDs against the snapshot.
Imports System.Runtime.InteropServices
Imports System.Windows
Imports Microsoft
Imports Microsoft.Win32.SafeHandles
Imports Rhino
Imports Rhino.Commands
Imports Rhino.Geometry
Imports Rhino.PlugIns
Imports torleRex

Public NotInheritable Class obj_PlugIn
    Implements IDisposable

    ''' <summary>
    ''' Set by the first Dispose(True) call so that later calls do nothing.
    ''' </summary>
    Private _disposed As Boolean = False
    ''' <summary>
    ''' Wraps a zero pointer and owns it; it is released only through Dispose.
    ''' </summary>
    Private _handle As SafeFileHandle = New SafeFileHandle(IntPtr.Zero, True)
    Private _AppInfo As obj_AppInfo
    Private _License As obj_License = Nothing
    Private _Dictionary As obj_Dictionary
    ''' <summary>
    ''' Filled once in the constructor from GetCommands, so every command check compares against
    ''' this copy.
    ''' </summary>
    Private _PluginCommands As List(Of Command)

    Public Sub New(ivPlugIn As PlugIn, ivAssemblyInfo As ApplicationServices.AssemblyInfo)

        Dim TranslationCulture As String = Nothing
        ' A failing statement is skipped and construction continues, so a field can stay Nothing
        ' and later steps that depend on it fail silently too.
        On Error Resume Next

        For Each assemblyAttribute As System.Reflection.CustomAttributeData In ivPlugIn.Assembly.CustomAttributes

            ' Only attributes with exactly two constructor arguments, whose first argument's type
            ' is named DescriptionType, are read; the first argument's value selects the case.
            If assemblyAttribute.ConstructorArguments IsNot Nothing AndAlso assemblyAttribute.ConstructorArguments.Count = 2 AndAlso assemblyAttribute.ConstructorArguments(0).ArgumentType.Name = "DescriptionType" Then

                If assemblyAttribute.ConstructorArguments(0).Value = Convert.ToInt32(6) Then
                    Dim vcstrPCB As String = assemblyAttribute.ConstructorArguments(1).Value.ToString()

                ElseIf assemblyAttribute.ConstructorArguments(0).Value = Convert.ToInt32(4) Then      'TranslationCulture
                    TranslationCulture = assemblyAttribute.ConstructorArguments(1).Value.ToString()
                End If
            End If
        Next

        ' TranslationCulture is still Nothing here when no matching attribute was found.
        _AppInfo = New obj_AppInfo(ivAssemblyInfo, TranslationCulture, obj_AppInfo.eAppType.Unset)

        ' make sure the folder exists
        If Not _AppInfo.AppData.Exists Then
            _AppInfo.AppData.Create()
        End If

        ' The dictionary is chosen by Rhino's current language identifier and loaded from the
        ' assembly's own folder.
        _Dictionary = New obj_Dictionary(Rhino.ApplicationSettings.AppearanceSettings.LanguageIdentifier, _AppInfo.AssemblyInfo.DirectoryPath)

        ' A loading problem is written to the Rhino command line instead of stopping the
        ' constructor.
        If _Dictionary.InitializationError IsNot Nothing Then
            Rhino.RhinoApp.WriteLine(_Dictionary.InitializationError)
        End If

        _License = New obj_License(_AppInfo, _Dictionary)

        _PluginCommands = ivPlugIn.GetCommands().ToList()

        ' Runs last because it needs _AppInfo.AppData to be set.
        CreateAppDataFolders()

    End Sub

    '  =============================================================================
    '   PUBLIC METHODs

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Only the managed handle is released, and only when called with disposing True.
    ''' </summary>
    Protected Sub Dispose(ByVal disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                Me._handle.Dispose()
            End If
            _disposed = True
        End If
    End Sub

    '  =============================================================================
    '   PROPERTIES
    Public ReadOnly Property AppInfo As obj_AppInfo
        Get
            Return Me._AppInfo
        End Get
    End Property

    Public ReadOnly Property License As obj_License
        Get
            Return Me._License
        End Get
    End Property


    Public Property d As obj_Dictionary
        Get
            Return _Dictionary
        End Get
        Set(value As obj_Dictionary)
            _Dictionary = value
        End Set
    End Property

    Public ReadOnly Property CPlan As Plane
        Get
            ' With no active document the default Plane value is returned.
            If RhinoDoc.ActiveDoc IsNot Nothing Then
                ' Read on every call, so the result follows whichever view is currently active.
                Return RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.ConstructionPlane
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property Tolerance As Double
        Get
            If RhinoDoc.ActiveDoc IsNot Nothing Then
                Return RhinoDoc.ActiveDoc.ModelAbsoluteTolerance
            Else
                ' Nothing converts to 0 for a Double, so callers get 0 when no document is open.
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property ToleranceAngle As Double
        Get
            If RhinoDoc.ActiveDoc IsNot Nothing Then
                Return RhinoDoc.ActiveDoc.ModelAngleToleranceDegrees
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property ToleranceResolution As Integer
        Get
            ' Without an open document Tolerance is 0, and that value is passed on.
            Return torleRex.lib_Math.NrOfDecimalPoints(Tolerance)
        End Get
    End Property

    Public ReadOnly Property ToleranceAngleResolution As Integer
        Get
            Return torleRex.lib_Math.NrOfDecimalPoints(ToleranceAngle)
        End Get
    End Property

    '  =============================================================================
    '   TOOLS

    Public Function IsPluginCommand(ivActiveCmds() As Guid) As Boolean
        Try
            ' A null or empty array falls through to the final Return False.
            If ivActiveCmds Is Nothing OrElse ivActiveCmds.Length = 0 Then Exit Try

            For i = 0 To _PluginCommands.Count - 1
                For j = 0 To ivActiveCmds.Length - 1
                    ' Each active ID is checked with the single-Guid overload, which searches the
                    ' whole list, and the first match returns True.
                    If IsPluginCommand(ivActiveCmds(j)) Then Return True
                Next
            Next
        Catch ex As Exception
        End Try
        '-------------------------------------------------------------------------------------------------
        Return False
    End Function

    Public Function IsPluginCommand(ivActiveCmd As Guid) As Boolean
        Try
            For i = 0 To _PluginCommands.Count - 1
                ' Compares the upper-cased string forms of both IDs.
                If _PluginCommands(i).Id.ToString.ToUpper = ivActiveCmd.ToString.ToUpper Then Return True
            Next
        Catch ex As Exception
        End Try
        '-------------------------------------------------------------------------------------------------
        Return False
    End Function

    Public Function InCommand() As Boolean
        Try
            If Rhino.Commands.Command.InCommand Then
                ' The stack also holds commands that are suspended under a nested one, so this
                ' returns True even when a plugin command is not the innermost.
                Dim _CmdStack = Rhino.Commands.Command.GetCommandStack
                For i = 0 To _PluginCommands.Count - 1
                    For j = 0 To _CmdStack.Length - 1
                        If _PluginCommands(i).Id.ToString.ToUpper = _CmdStack(j).ToString.ToUpper Then Return True
                    Next
                Next
                Return False
            Else
                Return False
            End If
        Catch ex As Exception
        End Try
        '-------------------------------------------------------------------------------------------------
        Return False
    End Function

    Public Sub CreateAppDataFolders()
        ' All three steps share one Try. A log that cannot be deleted is skipped and its error
        ' printed; any other failure skips the remaining steps, and nothing is reported.
        Try
            Dim TelemetryFolder As String = Me._AppInfo.AppData.FullName & "\Telemetry"
            Dim DirTelemetry As System.IO.DirectoryInfo = New IO.DirectoryInfo(TelemetryFolder)
            If Not DirTelemetry.Exists Then DirTelemetry.Create()
            '
            If DirTelemetry.Exists Then
                For Each TelemetryFile As System.IO.FileInfo In DirTelemetry.EnumerateFiles("*.log")
                    Try
                        ' DateDiff counts calendar-day boundaries rather than elapsed hours. A log
                        ' last written late on day 1 and checked early on day 9 gives 8, so it is
                        ' deleted even though barely seven days have passed.
                        If DateDiff(DateInterval.Day, TelemetryFile.LastWriteTime, Now) > 7 Then TelemetryFile.Delete()
                    Catch exFile As Exception
                        Rhino.RhinoApp.WriteLine(exFile.Message)
                    End Try
                Next
            End If
            '
            Dim WebFolder As String = Me._AppInfo.AppData.FullName & "\Web"
            Dim DirWeb As System.IO.DirectoryInfo = New IO.DirectoryInfo(WebFolder)
            If Not DirWeb.Exists Then DirWeb.Create()
            '
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Function UsageList() As List(Of String)
        ' A new list is built on each call, so callers can change it freely; the first of the five
        ' entries is the selection prompt.
        Dim ivList As List(Of String) = New List(Of String) _
             From {
                 "Select plugin usage",
                 "NC Files",
                 "CMM Files",
                 "Robot Files",
                 "Other"
             }
        Return ivList
    End Function
End Class
