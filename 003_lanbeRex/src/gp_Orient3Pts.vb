' Lets the user define a frame with three points (origin, a point on X, a point on the XY plane)
' while previewing the given objects moved from that frame onto a target construction plane.
' AddPoint fills the three points in order. OnMouseMove rebuilds the rubber-band line and the
' plane-to-plane transform from the points set so far plus the cursor, and OnDynamicDraw draws the
' objects through that transform. Plane and IsValid report a frame only once all three points
' exist and the underlying GetPoint has finished with Success.
Imports Rhino
Imports Rhino.Geometry
Imports Rhino.Input.Custom
Imports Rhino.Display
Imports Rhino.DocObjects

Public NotInheritable Class gp_Orient3Pts
    Inherits GetPoint
    'Variables
    Private _RhObjs As List(Of RhinoObject)
    ''' <summary>
    ''' Target plane; every preview transform maps the picked frame onto it.
    ''' </summary>
    Private _CPlane As Plane
    Private _ThisLine As Line
    Private _Origin As Point3d
    Private _XAxis As Point3d
    Private _YAxis As Point3d
    ''' <summary>
    ''' Preview transform rebuilt on each mouse move; it stays Unset until the origin is picked.
    ''' </summary>
    Private _Transform As Transform

    Public Sub New(ByVal ivRhObjs As List(Of RhinoObject), ByVal ivCPlane As Plane)

        Try
            'Init
            InitializeMe()
            _Origin = Point3d.Unset
            _XAxis = Point3d.Unset
            _YAxis = Point3d.Unset
            'Set 
            If ivRhObjs IsNot Nothing Then
                For i As Integer = 0 To ivRhObjs.Count - 1
                    _RhObjs.Add(ivRhObjs(i))
                Next
            End If
            ' The plane is copied so later changes to the caller's plane do not move the target.
            _CPlane = New Plane(ivCPlane)
            _ThisLine = Line.Unset
            ' Ortho snapping is allowed so the X and Y points can be constrained relative to the
            ' base point.
            MyBase.PermitOrthoSnap(True)
        Catch ex As Exception
            GoTo invalidInputs
        End Try
        Exit Sub
buildDefaults:
invalidInputs:
    End Sub

    Public Sub New(ByVal ivRhObjs As List(Of Guid), ByVal ivCPlane As Plane)

        Try
            'Init
            InitializeMe()
            _Origin = Point3d.Unset
            _XAxis = Point3d.Unset
            _YAxis = Point3d.Unset
            'Set 
            If ivRhObjs IsNot Nothing Then
                For i As Integer = 0 To ivRhObjs.Count - 1
                    ' Ids are resolved in the active document, and ids with no object there are
                    ' skipped silently.
                    Dim aRhObj As RhinoObject = RhinoDoc.ActiveDoc.Objects.Find(ivRhObjs(i))
                    If aRhObj IsNot Nothing Then
                        _RhObjs.Add(aRhObj)
                    End If
                Next
            End If
            _CPlane = New Plane(ivCPlane)
            _ThisLine = Line.Unset
            MyBase.PermitOrthoSnap(True)
        Catch ex As Exception
            GoTo invalidInputs
        End Try
        Exit Sub
buildDefaults:
invalidInputs:
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As GetPointMouseEventArgs)
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As GetPointMouseEventArgs)
        Try
            If _Origin.IsValid = True Then
                _ThisLine = New Line(_Origin, e.Point)
                If _XAxis.IsValid = False Then
                    ' With only the origin set, a frame is built at the origin with the target
                    ' plane's normal, then turned so its X axis follows the cursor.
                    Dim aPl As New Plane(_Origin, _CPlane.ZAxis)
                    Dim aVector2 As Vector3d = aPl.XAxis
                    Dim aLine As New Line(aPl.Origin, aVector2, 10)
                    Dim aAngle As Double = Vector3d.VectorAngle(_ThisLine.Direction, aLine.Direction)
                    Dim aXf As Transform
                    ' Zero angle needs no turn. Opposite vectors leave the two-vector rotation
                    ' axis undetermined, so a half-turn about the world Z axis through the origin
                    ' is used instead.
                    If aAngle = 0 Then
                    ElseIf aAngle = Math.PI Then
                        '180
                        aXf = Transform.Rotation(Math.PI, aPl.Origin)
                        aPl.Transform(aXf)
                    Else
                        ' Turns the frame by the rotation that takes the frame's X axis onto the
                        ' rubber-band direction.
                        aXf = Transform.Rotation(aLine.Direction, _ThisLine.Direction, aPl.Origin)
                        aPl.Transform(aXf)
                    End If
                    ' Moves objects so the picked origin lands on the target origin and the cursor
                    ' direction lands on its X axis.
                    _Transform = Transform.PlaneToPlane(aPl, _CPlane)
                Else
                    ' Once X is fixed, the cursor supplies the third point and the frame is the
                    ' plane through the three points.
                    Dim aPl As New Plane(_Origin, _XAxis, e.Point)
                    _Transform = Transform.PlaneToPlane(aPl, _CPlane)
                End If
            Else
                ' Without an origin both previews are Unset, so OnDynamicDraw draws nothing.
                _ThisLine = Line.Unset
                _Transform = Transform.Unset
            End If
        Catch ex As Exception
        End Try
        MyBase.OnMouseMove(e)
    End Sub

    Protected Overrides Sub OnDynamicDraw(ByVal e As GetPointDrawEventArgs)
        Try
            If RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.IsParallelProjection = False Then
                RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.ChangeToParallelProjection(True)
            End If
            If _ThisLine.IsValid = True Then
                e.Display.DrawLine(_ThisLine, ApplicationSettings.AppearanceSettings.TrackingColor)
            End If
            ' Objects are drawn through the transform only; the document objects are not moved.
            If _Transform.IsValid = True Then
                For i As Integer = 0 To _RhObjs.Count - 1
                    e.Display.DrawObject(_RhObjs(i), _Transform)
                Next
            End If
        Catch ex As Exception
        End Try
        MyBase.OnDynamicDraw(e)
    End Sub

    Public ReadOnly Property Origin As Point3d
        Get
            Return _Origin
        End Get
    End Property

    Public ReadOnly Property XAxis As Point3d
        Get
            Return _XAxis
        End Get
    End Property

    Public ReadOnly Property YAxis As Point3d
        Get
            Return _YAxis
        End Get
    End Property

    Public ReadOnly Property Transform As Transform
        Get
            Return _Transform
        End Get
    End Property

    Public Function IsValid() As Boolean
        Try
            ' Plane here calls this class's Plane function, not the geometry type.
            If Plane.IsValid = False Then GoTo InvalidInputs
            Return True
InvalidInputs:
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function Plane() As Plane
        Try
            ' A completed pick is also required, so a cancelled GetPoint yields Unset even with
            ' all points stored.
            If ((MyBase.CommandResult = Rhino.Commands.Result.Success) And (_Origin.IsValid = True) And (_XAxis.IsValid = True) And (_YAxis.IsValid = True)) Then
                Return New Plane(_Origin, _XAxis, _YAxis)
            End If
        Catch ex As Exception
        End Try
        ' Full qualification is needed because the Plane member shadows the type name inside this
        ' class.
        Return Rhino.Geometry.Plane.Unset
    End Function

    Public Function AddPoint(ByVal ivPt As Point3d) As Boolean

        Try
            If ivPt.IsValid = True Then
                If _Origin.IsValid = False Then
                    ' The origin becomes the GetPoint base point so the built-in rubber band and
                    ' ortho snapping work from it.
                    MyBase.SetBasePoint(ivPt, True)
                    _Origin = New Point3d(ivPt)
                    Return True
                ElseIf _XAxis.IsValid = False Then
                    _XAxis = New Point3d(ivPt)
                    Return True
                ElseIf _YAxis.IsValid = False Then
                    _YAxis = New Point3d(ivPt)
                    Return True
                End If
            End If
        Catch ex As Exception
        End Try
        ' False means the point was invalid or all three points were already set, so extra points
        ' are rejected.
        Return False
    End Function

    'Private Procedures
    Private Sub InitializeMe()
        ' Resume Next keeps resetting the fields even if no active view exists.
        On Error Resume Next
        _Origin = Point3d.Unset
        _XAxis = Point3d.Unset
        _YAxis = Point3d.Unset
        _Transform = Transform.Unset
        If RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.IsParallelProjection = False Then
            RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.ChangeToParallelProjection(True)
        End If
        _RhObjs = New List(Of RhinoObject)
        _CPlane = Plane.Unset
        _ThisLine = Line.Unset
    End Sub

End Class
