' Stand-in of RhinoCommon (Rhino can't run here): the view, drawing, user input and UI types the project calls,
' written from its callers. There is no user here: every Get answers Cancel and drawing does nothing.
Imports Rhino.Geometry

Namespace Rhino.Display

    Public NotInheritable Class RhinoView
        Friend Sub New()
        End Sub

        Public ReadOnly Property ActiveViewport As New RhinoViewport()

        Public ReadOnly Property MainViewport As RhinoViewport
            Get
                Return ActiveViewport
            End Get
        End Property
    End Class

    ' A Top view of 800 x 600 pixels looking down -Z on the WorldXY construction plane; the screen
    ' maps to the world through a target point (the view centre) and a scale in pixels per unit.
    Public NotInheritable Class RhinoViewport
        Private _target As Point3d = Point3d.Origin
        Private _pixelsPerUnit As Double = 1.0

        Friend Sub New()
        End Sub

        Public ReadOnly Property Bounds As Rectangle = New Rectangle(0, 0, 800, 600)
        Public ReadOnly Property IsParallelProjection As Boolean = True

        Public Function ChangeToParallelProjection(symmetricFrustum As Boolean) As Boolean
            _IsParallelProjection = True
            Return True
        End Function

        Public Function ConstructionPlane() As Plane
            Return Plane.WorldXY
        End Function

        Public ReadOnly Property CameraLocation As Point3d
            Get
                Return New Point3d(_target.X, _target.Y, _target.Z + 1000.0)
            End Get
        End Property

        Public ReadOnly Property CameraDirection As Vector3d
            Get
                Return New Vector3d(0, 0, -1)
            End Get
        End Property

        ' The line through the view's depth under a client pixel.
        Public Function ClientToWorld(clientPoint As Drawing.Point) As Line
            Dim x = _target.X + (clientPoint.X - Bounds.Width / 2.0) / _pixelsPerUnit
            Dim y = _target.Y + (Bounds.Height / 2.0 - clientPoint.Y) / _pixelsPerUnit
            Return New Line(New Point3d(x, y, _target.Z + 1000.0), New Point3d(x, y, _target.Z - 1000.0))
        End Function

        Public Function WorldToClient(worldPoint As Point3d) As Point2d
            Return New Point2d(Bounds.Width / 2.0 + (worldPoint.X - _target.X) * _pixelsPerUnit,
                               Bounds.Height / 2.0 - (worldPoint.Y - _target.Y) * _pixelsPerUnit)
        End Function

        ' The view fills the screen from its top-left corner.
        Public Function ClientToScreen(clientPoint As Point2d) As Drawing.Point
            Return New Drawing.Point(CInt(Math.Round(clientPoint.X)), CInt(Math.Round(clientPoint.Y)))
        End Function

        Public Function GetWorldToScreenScale(pointInFrustum As Point3d, ByRef pixelsPerUnit As Double) As Boolean
            pixelsPerUnit = _pixelsPerUnit
            Return True
        End Function

        ' Centres the box and scales it to fit the view.
        Public Function ZoomBoundingBox(box As BoundingBox) As Boolean
            If Not box.IsValid Then Return False
            _target = box.Center
            Dim dx = box.Max.X - box.Min.X, dy = box.Max.Y - box.Min.Y
            If dx > 0 OrElse dy > 0 Then
                _pixelsPerUnit = Math.Min(If(dx > 0, Bounds.Width / dx, Double.MaxValue), If(dy > 0, Bounds.Height / dy, Double.MaxValue))
            End If
            Return True
        End Function
    End Class

    Public Class DisplayPipeline
        Friend Sub New()
        End Sub

        Public Sub DrawPoint(point As Point3d, color As Color)
        End Sub

        Public Sub DrawActivePoint(point As Point3d)
        End Sub

        Public Sub DrawDirectionArrow(location As Point3d, direction As Vector3d, color As Color)
        End Sub

        Public Sub DrawPointCloud(cloud As PointCloud, size As Integer, color As Color)
        End Sub

        Public Sub DrawPolyline(polyline As IEnumerable(Of Point3d), color As Color)
        End Sub

        Public Sub DrawCurve(curve As Curve, color As Color)
        End Sub

        Public Sub DrawCurve(curve As Curve, color As Color, thickness As Integer)
        End Sub

        Public Sub DrawLine(line As Line, color As Color)
        End Sub

        Public Sub DrawArrow(line As Line, color As Color)
        End Sub

        Public Sub DrawObject(rhinoObject As DocObjects.RhinoObject, xform As Transform)
        End Sub
    End Class

End Namespace

Namespace Rhino.Input

    Public Enum GetResult As Integer
        NoResult = 0
        Cancel = 1
        [Nothing] = 2
        Undo = 6
        Point = 8
        [Object] = 12
    End Enum

End Namespace

Namespace Rhino.Input.Custom

    Public Delegate Function GetObjectGeometryFilter(rhObject As DocObjects.RhinoObject, geometry As GeometryBase, componentIndex As ComponentIndex) As Boolean

    Public MustInherit Class GetBaseClass
        Implements IDisposable

        Private _result As Commands.Result = Commands.Result.Cancel

        Public Sub SetCommandPrompt(prompt As String)
        End Sub

        Public Function CommandResult() As Commands.Result
            Return _result
        End Function

        ' There is no user: every get ends as if Esc was pressed.
        Friend Function Cancelled() As GetResult
            _result = Commands.Result.Cancel
            Return GetResult.Cancel
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Protected Overridable Sub Dispose(disposing As Boolean)
        End Sub
    End Class

    Public Class GetPointMouseEventArgs
        Inherits EventArgs
        Friend Sub New(viewport As Display.RhinoViewport, point As Point3d)
            Me.Viewport = viewport
            Me.Point = point
        End Sub
        Public ReadOnly Property Viewport As Display.RhinoViewport
        Public ReadOnly Property Point As Point3d
    End Class

    Public Class GetPointDrawEventArgs
        Inherits EventArgs
        Friend Sub New()
        End Sub
        Public ReadOnly Property Display As New Rhino.Display.DisplayPipeline()
    End Class

    Public Class GetPoint
        Inherits GetBaseClass

        Public Function [Get]() As GetResult
            Return Cancelled()
        End Function

        Public Function Point() As Point3d
            Return Point3d.Unset
        End Function

        Public Sub SetBasePoint(basePoint As Point3d, showDistanceInStatusBar As Boolean)
        End Sub

        Public Sub PermitOrthoSnap(permit As Boolean)
        End Sub

        Public Sub SetCursor(cursor As UI.CursorStyle)
        End Sub

        ''' <summary>
        ''' Get returns at once in this stub, so these overrides are never called. Rhino calls them
        ''' while the user moves the mouse, clicks and the view redraws during Get.
        ''' </summary>
        Protected Overridable Sub OnMouseMove(e As GetPointMouseEventArgs)
        End Sub

        Protected Overridable Sub OnMouseDown(e As GetPointMouseEventArgs)
        End Sub

        Protected Overridable Sub OnDynamicDraw(e As GetPointDrawEventArgs)
        End Sub
    End Class

    Public Class GetObject
        Inherits GetBaseClass

        Public Property GroupSelect As Boolean
        Public Property SubObjectSelect As Boolean = True
        Public Property DeselectAllBeforePostSelect As Boolean = True

        ''' <summary>
        ''' The filter is never stored or called here. Rhino calls it for each candidate object
        ''' while picking.
        ''' </summary>
        Public Sub SetCustomGeometryFilter(filter As GetObjectGeometryFilter)
        End Sub

        Public Sub EnableClearObjectsOnEntry(enable As Boolean)
        End Sub

        Public Sub EnableUnselectObjectsOnExit(enable As Boolean)
        End Sub

        Public Function GetMultiple(minimumNumber As Integer, maximumNumber As Integer) As GetResult
            Return Cancelled()
        End Function

        Public ReadOnly Property ObjectCount As Integer
            Get
                Return 0
            End Get
        End Property

        ' Nothing was picked, so there is no object at any index.
        Public Function [Object](index As Integer) As DocObjects.ObjRef
            Return Nothing
        End Function
    End Class

End Namespace

Namespace Rhino.UI

    Public Class LocalizeStringPair
        Public Sub New(english As String, local As String)
            Me.English = english
            Me.Local = local
        End Sub
        Public ReadOnly Property English As String
        Public ReadOnly Property Local As String
    End Class

    Public Enum CursorStyle As Integer
        [Default] = 0
    End Enum

    Public Enum MouseButton As Integer
        None = 0
        Left = 1
        Right = 2
        Middle = 4
    End Enum

    Public Class MouseCallbackEventArgs
        Inherits EventArgs
        Friend Sub New(button As MouseButton)
            MouseButton = button
        End Sub
        Public ReadOnly Property MouseButton As MouseButton
    End Class

    Public MustInherit Class MouseCallback
        ''' <summary>
        ''' Setting Enabled hooks no mouse events here, so OnMouseDown is never called. In Rhino,
        ''' enabling the callback makes it receive view mouse clicks.
        ''' </summary>
        Public Property Enabled As Boolean

        Protected Overridable Sub OnMouseDown(e As MouseCallbackEventArgs)
        End Sub
    End Class

    ' Registered panels and the ones open; a panel opens as a sibling only next to an open panel.
    Public NotInheritable Class Panels
        Private Sub New()
        End Sub

        Private Shared ReadOnly _open As New HashSet(Of Guid)

        ''' <summary>
        ''' Registration does nothing here, and opening a panel only records its id in the set. In
        ''' Rhino these calls register panels and actually show them.
        ''' </summary>
        Public Shared Sub RegisterPanel(plugin As PlugIns.PlugIn, panelType As Type, caption As String, icon As Drawing.Icon)
        End Sub

        Public Shared Function IsPanelVisible(panelId As Guid) As Boolean
            Return _open.Contains(panelId)
        End Function

        Public Shared Sub OpenPanel(panelId As Guid)
            _open.Add(panelId)
        End Sub

        Public Shared Function OpenPanelAsSibling(panelId As Guid, siblingPanelId As Guid) As Boolean
            If Not _open.Contains(siblingPanelId) Then Return False
            _open.Add(panelId)
            Return True
        End Function
    End Class

    ''' <summary>
    ''' These ids are not Rhino's panel ids, so they only match other code that uses this class.
    ''' </summary>
    Public NotInheritable Class PanelIds
        Private Sub New()
        End Sub
        Public Shared ReadOnly Layers As New Guid("00000000-0000-0000-0000-000000000001")
        Public Shared ReadOnly ObjectProperties As New Guid("00000000-0000-0000-0000-000000000002")
        Public Shared ReadOnly ContextHelp As New Guid("00000000-0000-0000-0000-000000000003")
        Public Shared ReadOnly Display As New Guid("00000000-0000-0000-0000-000000000004")
        Public Shared ReadOnly Environment As New Guid("00000000-0000-0000-0000-000000000005")
        Public Shared ReadOnly GroundPlane As New Guid("00000000-0000-0000-0000-000000000006")
        Public Shared ReadOnly Libraries As New Guid("00000000-0000-0000-0000-000000000007")
        Public Shared ReadOnly LightManager As New Guid("00000000-0000-0000-0000-000000000008")
        Public Shared ReadOnly Materials As New Guid("00000000-0000-0000-0000-000000000009")
        Public Shared ReadOnly Notes As New Guid("00000000-0000-0000-0000-00000000000A")
        Public Shared ReadOnly Rendering As New Guid("00000000-0000-0000-0000-00000000000B")
        Public Shared ReadOnly Sun As New Guid("00000000-0000-0000-0000-00000000000C")
        Public Shared ReadOnly Texture As New Guid("00000000-0000-0000-0000-00000000000D")
    End Class

End Namespace
