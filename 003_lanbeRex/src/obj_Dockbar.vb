' Registers a plug-in panel with Rhino when the object is built, then makes sure the panel is on
' screen once Rhino finishes starting up. The constructor stores the panel id and mode and
' subscribes to RhinoApp.Initialized, and the handler later reads those fields. In Sibling mode
' the handler tries to dock the panel beside a fixed series of built-in panels and stops at the
' first that succeeds. In any other mode, or if no sibling attempt succeeds, it opens the panel on
' its own. Exceptions in both steps are caught and ignored.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Rhino
Imports Rhino.PlugIns
Imports Rhino.UI
Imports torleRex

Public NotInheritable Class obj_Dockbar : Implements IDisposable
    Public Enum ePanelMode
        Unset = 0
        Normal = 1
        Sibling = 2
    End Enum
    ' Fields
    Private _PanelId As Guid
    Private _PanelMode As ePanelMode
    ' Dispose
    Private _disposed As Boolean = False
    Private _handle As Microsoft.Win32.SafeHandles.SafeFileHandle = New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True) 'Instantiate a SafeHandle instance.
#Region "Constructors"
    Sub New(ivPlugIn As PlugIn, ivPanelId As Guid, ivPanelMode As ePanelMode, ivType As Type, ivCaption As String, ivIcon As Drawing.Icon)
        Try
            ' Copies ivPanelId into _PanelId by parsing its own text, and only registers the panel
            ' and hooks Initialized when that parse succeeds.
            If Guid.TryParse(ivPanelId.ToString, _PanelId) Then
                Panels.RegisterPanel(ivPlugIn, ivType, ivCaption, ivIcon)
                'Set Panel location
                AddHandler RhinoApp.Initialized, AddressOf RhinoApp_Initialized
            End If
            ' The Initialized handler reads this field, so it must be set before Rhino raises that
            ' event.
            _PanelMode = ivPanelMode
        Catch ex As Exception
        End Try
    End Sub
#End Region
#Region "Disposers"
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Protected Sub Dispose(disposing As Boolean)
        ' The _disposed flag makes repeated Dispose calls do nothing after the first.
        If _disposed Then Return
        If disposing Then _handle.Dispose()
        _disposed = True
    End Sub
#End Region
    ' Exposed Functions
#Region "Exposed Functions"
    Private Sub RhinoApp_Initialized(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' The flag starts true when the panel is already visible, which skips every open
            ' attempt below.
            Dim bFloating As Boolean = Panels.IsPanelVisible(_PanelId)
            If bFloating = False Then
                If _PanelMode = ePanelMode.Sibling Then
                    ' Each later attempt runs only while all earlier ones have returned false, so
                    ' the first built-in panel that accepts the sibling wins.
                    bFloating = Panels.OpenPanelAsSibling(_PanelId, PanelIds.Layers)
                    If bFloating = False Then bFloating = Panels.OpenPanelAsSibling(_PanelId, PanelIds.ObjectProperties)
                    If bFloating = False Then bFloating = Panels.OpenPanelAsSibling(_PanelId, PanelIds.ContextHelp)
                    If bFloating = False Then bFloating = Panels.OpenPanelAsSibling(_PanelId, PanelIds.Display)
                    If bFloating = False Then bFloating = Panels.OpenPanelAsSibling(_PanelId, PanelIds.Environment)
                    If bFloating = False Then bFloating = Panels.OpenPanelAsSibling(_PanelId, PanelIds.GroundPlane)
                    If bFloating = False Then bFloating = Panels.OpenPanelAsSibling(_PanelId, PanelIds.Libraries)
                    If bFloating = False Then bFloating = Panels.OpenPanelAsSibling(_PanelId, PanelIds.LightManager)
                    If bFloating = False Then bFloating = Panels.OpenPanelAsSibling(_PanelId, PanelIds.Materials)
                    If bFloating = False Then bFloating = Panels.OpenPanelAsSibling(_PanelId, PanelIds.Notes)
                    If bFloating = False Then bFloating = Panels.OpenPanelAsSibling(_PanelId, PanelIds.Rendering)
                    If bFloating = False Then bFloating = Panels.OpenPanelAsSibling(_PanelId, PanelIds.Sun)
                    If bFloating = False Then bFloating = Panels.OpenPanelAsSibling(_PanelId, PanelIds.Texture)
                End If
                ' Reached in Normal or Unset mode, or when every sibling attempt failed.
                If bFloating = False Then Panels.OpenPanel(_PanelId)
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region
End Class
