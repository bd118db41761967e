Imports Rhino
Imports Rhino.Commands
Imports Rhino.Input
Imports Rhino.Input.Custom
Imports Rhino.Geometry
Imports Rhino.DocObjects
Imports Rhino.Display
Imports Rhino.UI
Imports Rhino.ApplicationSettings
Imports torleRex
''' <summary>
''' Implements variations on the GetPoint functionality.
''' </summary>
Public NotInheritable Class gp_GetDirectionalObject
    Inherits GetPoint
    'fields
    Private _CurrentPoint As XYZIJKD
    Private _ThisPointCloud As PointCloud
    Private _ThisPolyline As Polyline
    Private _ThisInterpCrv As Curve
    Private _CapturePoints As List(Of XYZIJKD)
    Private _Tolerance As Double
    Private _ActiveView As RhinoView
    Private _CPlane As Plane
    'set from out
    Private _PersistentClose As Boolean
    Private _Capture As Boolean
    Private _ResultARM As Rhino.Input.GetResult 'GetResult extended with Enter and a Custom.
    Private _OutputObject As eOutputObject
    Public Enum eOutputObject
        Unset = 0
        PointCloud
        Polyline
        InterpCrv
    End Enum
    ''' <summary>
    ''' Create a GetDirectionalObject of the desired type with the desired tolerance.
    ''' </summary>
    ''' <param name="ivOutputObject">Specify the output geometry type.</param>
    ''' <param name="ivTolerance">Specify the tolerance.</param>
    Public Sub New(ByVal ivOutputObject As eOutputObject, ByVal ivTolerance As Double)
        Try
            InitializeMe()
            _Tolerance = ivTolerance
            _OutputObject = ivOutputObject
            Exit Sub
        Catch ex As System.Exception
            Exit Try
        End Try
        ' Reached only when the Try fails. Unset makes OnLocationChanged and OnDynamicDraw build
        ' and draw no geometry.
        _OutputObject = eOutputObject.Unset
    End Sub
    Protected Overrides Sub OnDynamicDraw(ByVal e As Rhino.Input.Custom.GetPointDrawEventArgs)
        Try
            ' Checked on every frame, so the view stays in parallel projection for the whole pick
            ' even if it is changed meanwhile.
            If Not Rhino.RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.IsParallelProjection Then
                Rhino.RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.ChangeToParallelProjection(True)
            End If
            ' Guards against drawing the Unset point before the first UpdateData.
            If _CurrentPoint.Location.IsValid() Then e.Display.DrawPoint(_CurrentPoint.Location.Point3d(), ApplicationSettings.AppearanceSettings.TrackingColor)
            If _CurrentPoint.Location.IsValid() Then e.Display.DrawDirectionArrow(_CurrentPoint.Location.Point3d(), _CurrentPoint.Direction.Vector3d(), ApplicationSettings.AppearanceSettings.TrackingColor)
            ' Captured points are drawn with their direction arrows whatever the output type.
            If _CapturePoints IsNot Nothing Then
                If _CapturePoints.Count > 0 Then
                    For i As Integer = 0 To _CapturePoints.Count - 1
                        e.Display.DrawPoint(_CapturePoints(i).Location.Point3d(), ApplicationSettings.AppearanceSettings.TrackingColor)
                        e.Display.DrawDirectionArrow(_CapturePoints(i).Location.Point3d(), _CapturePoints(i).Direction.Vector3d(), ApplicationSettings.AppearanceSettings.TrackingColor)
                    Next i
                End If
            End If
            If _OutputObject = eOutputObject.PointCloud Then
                If _ThisPointCloud IsNot Nothing Then
                    If _ThisPointCloud.IsValid Then e.Display.DrawPointCloud(_ThisPointCloud, 2, ApplicationSettings.AppearanceSettings.TrackingColor)
                End If
            ElseIf _OutputObject = eOutputObject.Polyline Then
                If _ThisPolyline IsNot Nothing Then
                    If _ThisPolyline.IsValid Then e.Display.DrawPolyline(_ThisPolyline, ApplicationSettings.AppearanceSettings.TrackingColor)
                End If
            ElseIf _OutputObject = eOutputObject.InterpCrv Then
                If _ThisInterpCrv IsNot Nothing Then
                    If _ThisInterpCrv.IsValid Then e.Display.DrawCurve(_ThisInterpCrv, ApplicationSettings.AppearanceSettings.TrackingColor)
                End If
            End If
        Catch ex As System.Exception
        End Try
        RhinoDoc.ActiveDoc.Views.Redraw()
    End Sub
    ''' <summary>
    ''' Create a new geometry
    ''' </summary>
    ''' <param name="e"></param>
    Private Sub OnLocationChanged(ByVal e As XYZIJKD)
        Try
            'now do the computation
            _CurrentPoint = New XYZIJKD(e)
            _ActiveView = Rhino.RhinoDoc.ActiveDoc.Views.ActiveView
            _CPlane = New Plane(_ActiveView.ActiveViewport.CameraLocation, _ActiveView.ActiveViewport.CameraDirection)

            ' With LastPointState at -1 the cursor point is always appended as the trailing point,
            ' and closing follows PersistentClose alone.
            Dim ArrayBoundaryOnly As Boolean = True
            Dim CloseTheCurve As Boolean = _PersistentClose
            Dim LastPointState As Integer = -1
            If Not (LastPointState < 0) Then
                ArrayBoundaryOnly = False
                If Not _PersistentClose And LastPointState = 0 Then
                    CloseTheCurve = True
                End If
            End If

            ' The preview always has one more point than the capture list because the cursor point
            ' is appended. The public getters leave it out.
            If _OutputObject = eOutputObject.PointCloud Then
                _ThisPointCloud = New PointCloud
                For i As Integer = 0 To _CapturePoints.Count - 1
                    Dim ThisLocation As Point3d = _CapturePoints(i).Point3d()
                    Dim ThisDirection As Vector3d = _CapturePoints(i).Vector3d()
                    _ThisPointCloud.Add(ThisLocation, ThisDirection)
                Next i
                _ThisPointCloud.Add(e.Point3d(), e.Vector3d())
            ElseIf _OutputObject = eOutputObject.Polyline Then
                _ThisPolyline = New Polyline
                For i As Integer = 0 To _CapturePoints.Count - 1
                    _ThisPolyline.Add(_CapturePoints(i).Point3d)
                Next i
                If ArrayBoundaryOnly Then
                    _ThisPolyline.Add(e.Point3d())
                End If
                ' Counted after the cursor point is added, so two captures plus the cursor close.
                ' Example: A,B,cursor becomes A,B,cursor,A. Closing two points would only retrace
                ' one segment.
                If CloseTheCurve And _ThisPolyline.Count > 2 Then
                    _ThisPolyline.Add(_ThisPolyline(0))
                End If
            ElseIf _OutputObject = eOutputObject.InterpCrv Then
                Dim ThisList As New List(Of XYZIJKD)
                For i As Integer = 0 To _CapturePoints.Count - 1
                    ThisList.Add(_CapturePoints(i))
                Next
                If ArrayBoundaryOnly Then
                    ThisList.Add(e)
                End If
                ' Repeating the first point puts first and last within tolerance, which makes
                ' CreateInterpCrv take the ClosedSpline path.
                If CloseTheCurve And ThisList.Count > 2 Then
                    ThisList.Add(ThisList(0))
                End If
                _ThisInterpCrv = CreateInterpCrv(ThisList)
            End If

        Catch ex As System.Exception
            Exit Try
        End Try
    End Sub
    ''' <summary>
    ''' Close the output geometry on its first point when more than two points are captured.
    ''' </summary>
    Public Property PersistentClose() As Boolean
        Get
            PersistentClose = _PersistentClose
        End Get
        Set(ByVal value As Boolean)
            _PersistentClose = value
        End Set
    End Property
    Public Property Capture() As Boolean
        Get
            Capture = _Capture
        End Get
        Set(ByVal value As Boolean)
            _Capture = value
        End Set
    End Property
    ''' <summary>
    ''' Result extended with Enter and a customization results.<para/>
    ''' On set: Send an enter keystroke to rhino.<para/>
    ''' This allow to jump out of Get Point in GetARM function
    ''' </summary>
    Public Property ResultARM() As Rhino.Input.GetResult
        Get
            ResultARM = _ResultARM
        End Get
        Set(ByVal value As Rhino.Input.GetResult)
            ' The Enter ends the running Get so that GetARM can read the value stored here.
            RhinoApp.SendKeystrokes(vbCr, True)
            _ResultARM = value
        End Set
    End Property
    Public Property OutputObject As eOutputObject
        Get
            OutputObject = _OutputObject
        End Get
        Set(value As eOutputObject)
            _OutputObject = value
        End Set
    End Property
    ''' <summary>
    ''' Determine if the output is valid.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            If _OutputObject = eOutputObject.PointCloud Then
                ' Each branch calls the rebuild function, so checking validity also replaces the
                ' preview geometry.
                Dim ThisPointCloud As PointCloud = Me.PointCloud
                If ThisPointCloud Is Nothing Then GoTo FalseExit
                If Not ThisPointCloud.IsValid Then GoTo FalseExit
            ElseIf _OutputObject = eOutputObject.Polyline Then
                Dim ThisPolyline As Polyline = Me.Polyline
                If ThisPolyline Is Nothing Then GoTo FalseExit
                If Not ThisPolyline.IsValid Then GoTo FalseExit
            ElseIf _OutputObject = eOutputObject.InterpCrv Then
                Dim ThisCurve As Curve = Me.InterpCrv
                If ThisCurve Is Nothing Then GoTo FalseExit
                If Not ThisCurve.IsValid Then GoTo FalseExit
            End If
            Return True
        Catch ex As System.Exception
            Exit Try
        End Try
FalseExit:
        Return False
    End Function
    ''' <summary>
    ''' Do the get directional point using a get loop.<para/>
    ''' Result are extended with Enter and with specific customization. see <see cref="gp_GetDirectionalObject.ResultARM"/><para/>
    ''' Setting <see cref="gp_GetDirectionalObject.ResultARM"/> sends an enter keystroke to rhino. This jump out of <see cref="Rhino.Input.Custom.GetPoint.Get"/><para/>
    ''' <example>This code show you how to use the get directional.
    ''' <code>
    ''' Dim DO As gp_GetDirectionalObject = New gp_GetDirectionalObject(gp_GetDirectionalObject.eOutputObject.PointCloud, 0.001)
    ''' Dim GetResult As Rhino.Input.GetResult = DO.GetARM()
    ''' Select Case GetResult
    '''     Case Rhino.Input.GetResult.Cancel
    '''         '[...]
    '''     Case Rhino.Input.GetResult.Point
    '''         '[...]
    ''' End Select
    ''' </code>
    ''' </example>
    ''' </summary>
    Public Function GetARM() As Rhino.Input.GetResult
        Try
            While True
                ' A picked point does not end this loop; Get is called again. Only Cancel, a
                ' Nothing result or other results return.
                Dim ThisResult As Rhino.Input.GetResult = MyBase.Get
                If ThisResult = Rhino.Input.GetResult.Cancel Then
                    Return Rhino.Input.GetResult.Cancel
                ElseIf ThisResult = Rhino.Input.GetResult.[Nothing] Then
                    ' Setting ResultARM ends Get through the Enter keystroke. The stored value is
                    ' read here and reset to Nothing so the next call starts clean.
                    If _ResultARM = Rhino.Input.GetResult.[Nothing] Then
                        Return gp_CustomGetResult.Enter
                    ElseIf _ResultARM = gp_CustomGetResult.Enter Then
                        _ResultARM = Rhino.Input.GetResult.[Nothing]
                        Return gp_CustomGetResult.Enter
                    ElseIf _ResultARM = gp_CustomGetResult.Undo Then
                        _ResultARM = Rhino.Input.GetResult.[Nothing]
                        Return gp_CustomGetResult.Undo
                    ElseIf _ResultARM = gp_CustomGetResult.Redo Then
                        _ResultARM = Rhino.Input.GetResult.[Nothing]
                        Return gp_CustomGetResult.Redo
                    End If
                ElseIf ThisResult = Rhino.Input.GetResult.Point Then
                    'not handled in this version
                Else
                    Return ThisResult
                End If
            End While
        Catch ex As System.Exception
            Exit Try
        End Try
        ' Reached only when an exception leaves the loop.
        Return Rhino.Input.GetResult.[Nothing]
    End Function
    ''' <summary>
    ''' Update the properties specified in the parameter to this internal
    ''' <para>Active view, CPlane, Current point and Line.</para>
    ''' </summary>
    Public Sub UpdateData(ByVal ivPoint As XYZIJKD)
        Try
            ' This is the only path that refreshes the preview geometry drawn in OnDynamicDraw.
            _CurrentPoint = New XYZIJKD(ivPoint)
            OnLocationChanged(_CurrentPoint)
            Exit Sub
        Catch ex As System.Exception
            Exit Try
        End Try
    End Sub
    ''' <summary>
    ''' Get the temporary point cloud. If not valid or an error is catched, return <see cref="Nothing"/><para/>
    ''' </summary>
    Public Function PointCloud() As PointCloud
        ' Rebuilds from captured points only and overwrites the preview field. After this call the
        ' drawn cloud lacks the cursor point until the next UpdateData.
        _ThisPointCloud = Nothing
        Try
            _ThisPointCloud = New PointCloud
            For i As Integer = 0 To _CapturePoints.Count - 1
                _ThisPointCloud.Add(_CapturePoints(i).Location.Point3d, _CapturePoints(i).Direction.Vector3d)
            Next i
            If _ThisPointCloud.IsValid Then
                Return _ThisPointCloud
            End If
        Catch ex As System.Exception
            Exit Try
        End Try
        _ThisPointCloud = Nothing
        Return Nothing
    End Function
    ''' <summary>
    ''' Get the temporary Polyline. If not valid or an error is catched, return <see cref="Nothing"/><para/>
    ''' </summary>
    ''' <returns></returns>
    Public Function Polyline() As Polyline
        ' Same as PointCloud: captured points only, and the preview polyline is replaced until the
        ' next UpdateData.
        _ThisPolyline = Nothing
        Try
            _ThisPolyline = New Polyline
            For i As Integer = 0 To _CapturePoints.Count - 1
                _ThisPolyline.Add(_CapturePoints(i).Location.Point3d)
            Next i
            If _ThisPolyline.IsValid Then
                Return _ThisPolyline
            End If
        Catch ex As System.Exception
            Exit Try
        End Try
        _ThisPolyline = Nothing
        Return Nothing
    End Function
    ''' <summary>
    ''' Get the temporary InterpCrv. If an error is catched, return <see cref="Nothing"/><para/>
    ''' First Point and Last point could be the same RhinoCommon.Point3d.
    ''' To adress call the PersistentClose property to True. <see cref="gp_GetDirectionalObject.PersistentClose"/>
    ''' </summary>
    Public Function InterpCrv() As Curve
        ' Captured points only, with no cursor point. Closing needs PersistentClose and more than
        ' two captures.
        _ThisInterpCrv = Nothing
        Try
            Dim ThisList As New List(Of XYZIJKD)
            For i As Integer = 0 To _CapturePoints.Count - 1
                ThisList.Add(_CapturePoints(i))
            Next
            If PersistentClose = True Then
                If ThisList.Count > 2 Then
                    ThisList.Add(ThisList(0))
                End If
            End If
            _ThisInterpCrv = CreateInterpCrv(ThisList)
            Return _ThisInterpCrv
        Catch ex As System.Exception
            Exit Try
        End Try
        _ThisInterpCrv = Nothing
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the live capture list, so callers that change it change the captured points.
    ''' </summary>
    Public Function Points() As List(Of XYZIJKD)
        Points = _CapturePoints
    End Function
    ''' <summary>
    ''' Add the current point to the captured points.
    ''' </summary>
    Public Function AddPoint() As Boolean
        Try
            ' False until UpdateData has set a valid point, because the current point starts as
            ' Unset.
            If _CurrentPoint.IsValid Then
                ' Each UpdateData builds a new XYZIJKD, so entries added here are not shared with
                ' later cursor updates.
                _CapturePoints.Add(_CurrentPoint)
                Return True
            End If
        Catch ex As System.Exception
            Exit Try
        End Try
        Return False
    End Function
    Public Sub RemoveLastPoint()
        Try
            ' No-op when nothing is captured.
            If _CapturePoints.Count > 0 Then _CapturePoints.RemoveAt(_CapturePoints.Count - 1)
            Exit Sub
        Catch ex As System.Exception
            Exit Try
        End Try
    End Sub
    ''' <summary>
    ''' set all var to their default
    ''' </summary>
    Private Sub InitializeMe()
        ' Resume Next lets the remaining defaults be set even when there is no active view to
        ' switch to parallel.
        On Error Resume Next
        _PersistentClose = False
        _Capture = False
        _ResultARM = GetResult.[Nothing]
        ' Overwritten by the constructor argument.
        _OutputObject = eOutputObject.InterpCrv
        If Not RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.IsParallelProjection Then
            Rhino.RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.ChangeToParallelProjection(True)
        End If
        _CurrentPoint = XYZIJKD.Unset
        _ThisInterpCrv = Nothing
        _CapturePoints = New List(Of XYZIJKD)
        ' Overwritten by the constructor argument.
        _Tolerance = cDefaultTolerance
        _ActiveView = Nothing
        _CPlane = Plane.Unset
    End Sub
    ''' <summary>
    ''' Create a smooth interpolated curve between points based on a XYZIJKDList.
    ''' </summary>
    Private Function CreateInterpCrv(ByVal ivXYZIJKDList As List(Of XYZIJKD)) As Curve
        Try
            ' Fewer than two points fall through to Nothing. Two points give a straight segment as
            ' a NURBS curve.
            If ivXYZIJKDList.Count = 2 Then
                Return New Line(ivXYZIJKDList(0).Location.Point3d, ivXYZIJKDList(1).Location.Point3d).ToNurbsCurve
            ElseIf ivXYZIJKDList.Count >= 3 Then
                'if last point is to close from first point, create a closed curve.
                If ivXYZIJKDList(0).Location.Point3d.DistanceTo(ivXYZIJKDList(ivXYZIJKDList.Count - 1).Location.Point3d) < _Tolerance Then
                    Return lib_Curve.ClosedSpline(ivXYZIJKDList, _Tolerance)
                Else
                    Dim PointsList As New List(Of Point3d)
                    For i As Integer = 0 To ivXYZIJKDList.Count - 1
                        PointsList.Add(ivXYZIJKDList(i).Point3d)
                    Next
                    ' Degree 3 with chord knots: parameter spacing follows the distances between
                    ' points, so uneven spacing does not distort the shape.
                    Return Rhino.Geometry.Curve.CreateInterpolatedCurve(PointsList, 3, CurveKnotStyle.Chord)
                End If
            End If
        Catch ex As System.Exception
        End Try
        Return Nothing
    End Function
End Class
''' <summary>
''' Implements variations on the GetPoint functionality.
''' </summary>
Public NotInheritable Class gp_GetInfiniteLine
    Inherits GetPoint
    'fields
    Private _ActiveView As RhinoView
    Private _CPlane As Plane
    Private _Trans As Transform
    Private _WindowLenght As Double
    Private _CursorLocation As Point3d
    'set from out
    Private _Direction As Vector3d
    'output
    Private _Line As Line
    ''' <summary>
    ''' Create a Infinite line with the direction for all different point found.
    ''' </summary>
    ''' <param name="ivDirection"></param>
    Public Sub New(ByVal ivDirection As Vector3d)
        Try
            InitializeMe()
            _Direction = ivDirection
            ' The direction is kept unit length, so the preview extension and the returned Line
            ' depend only on window size.
            _Direction.Unitize()
            Exit Sub
        Catch ex As System.Exception
            Exit Try
        End Try
        _Direction = Vector3d.Unset
    End Sub
    Protected Overrides Sub OnMouseDown(ByVal e As Rhino.Input.Custom.GetPointMouseEventArgs)
        ' Recomputes on click so _Line matches the clicked location.
        Try
            ComputeLine()
        Catch ex As System.Exception
            Exit Try
        End Try
        MyBase.OnMouseDown(e)
    End Sub
    Protected Overrides Sub OnMouseMove(ByVal e As Rhino.Input.Custom.GetPointMouseEventArgs)
        Try
            _CursorLocation = e.Point
            _ActiveView = Rhino.RhinoDoc.ActiveDoc.Views.ActiveView
            If Not _ActiveView.ActiveViewport.IsParallelProjection Then
                _ActiveView.ActiveViewport.ChangeToParallelProjection(True)
            End If
            ' The plane sits at the camera with its normal along the view direction, so the
            ' projection flattens along the line of sight.
            _CPlane = New Plane(_ActiveView.ActiveViewport.CameraLocation, _ActiveView.ActiveViewport.CameraDirection)
            _Trans = Transform.PlanarProjection(_CPlane)
            ' Until the first mouse move this stays 0 and the cursor stays Unset, so ComputeLine
            ' yields no usable preview.
            _WindowLenght = WindowSize()
        Catch ex As System.Exception
            Exit Try
        End Try
        MyBase.OnMouseMove(e)
    End Sub
    Protected Overrides Sub OnDynamicDraw(ByVal e As Rhino.Input.Custom.GetPointDrawEventArgs)
        Try
            If Not RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.IsParallelProjection Then
                Rhino.RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.ChangeToParallelProjection(True)
            End If
            ComputeLine()
            e.Display.DrawLine(_Line, ApplicationSettings.AppearanceSettings.TrackingColor)
        Catch ex As System.Exception
            Exit Try
        End Try
        MyBase.OnDynamicDraw(e)
    End Sub
    'property
    ''' <summary>
    ''' <para>Current Infinity Line.</para>
    ''' </summary>
    Public ReadOnly Property Line() As Line
        Get
            Dim ThisLine As New Line(Point(), _Direction)
            Line = ThisLine
            Exit Property
        End Get
    End Property
    ''' <summary>
    ''' Determine if the output is valid with default tolerance.
    ''' </summary>
    Public Function IsValid() As Boolean
        Return IsValid(cDefaultTolerance)
    End Function
    ''' <summary>
    ''' Determine if the output is valid with specific tolerance.
    ''' </summary>
    Public Function IsValid(ByVal ivTolerance As Double) As Boolean
        Try
            If Not Point().IsValid Then GoTo FalseExit
            If Not _Direction.IsValid Then GoTo FalseExit
            Dim ThisLine As Line = Me.Line
            If Not ThisLine.IsValid Then GoTo FalseExit
            ' Length here equals the direction length, so with a unit direction this fails only
            ' for tolerances above 1.
            If ThisLine.Length < ivTolerance Then GoTo FalseExit
            Return True
        Catch ex As System.Exception
            Exit Try
        End Try
FalseExit:
        Return False
    End Function
    'methods
    ''' <summary>
    ''' set all var to their default
    ''' </summary>
    Private Sub InitializeMe()
        On Error Resume Next
        If Not RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.IsParallelProjection Then
            RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.ChangeToParallelProjection(True)
        End If
        _ActiveView = Nothing
        _CPlane = Plane.Unset
        _Trans = Transform.Unset
        _WindowLenght = 0
        _CursorLocation = Point3d.Unset
        _Direction = Vector3d.Unset
        _Line = Rhino.Geometry.Line.Unset
    End Sub
    Private Sub ComputeLine()
        Try
            ' A unit direction gives a length-1 line at the cursor; Extend then adds 100 window
            ' diagonals to each end so it reads as infinite at any zoom. Example: a diagonal of 50
            ' adds 5000 each side, 10001 in total.
            _Line = New Line(_CursorLocation, _Direction)
            _Line.Extend(_WindowLenght * 100, _WindowLenght * 100)
            Exit Sub
        Catch ex As System.Exception
            Exit Try
        End Try
    End Sub
    ''' <summary>
    ''' GetWindowsizefromViewCPlane
    ''' </summary>
    Private Function WindowSize() As Double
        Try
            ' Corner pixels (0,0) and (Width,Height) map to view frustum lines; their midpoints
            ' stand for the two screen corners in world space.
            Dim L1 As Line = _ActiveView.ActiveViewport.ClientToWorld(New Drawing.Point(0, 0))
            Dim P1 As New Point3d(lib_GeoMath.MidPoint(L1))
            Dim L2 As Line = _ActiveView.ActiveViewport.ClientToWorld(New Drawing.Point(_ActiveView.ActiveViewport.Bounds.Width, _ActiveView.ActiveViewport.Bounds.Height))
            Dim P2 As New Point3d(lib_GeoMath.MidPoint(L2))
            'CONVERT IN PLAN
            Dim P1_WP As Point3d = P1
            Dim P2_WP As Point3d = P2
            ' Projecting onto the camera plane drops depth, so the distance is the on-screen
            ' diagonal in world units. On failure NaN is returned instead.
            Dim Trans_OnPlan As Transform = Transform.PlanarProjection(_CPlane)
            P1_WP.Transform(Trans_OnPlan)
            P2_WP.Transform(Trans_OnPlan)
            WindowSize = P1_WP.DistanceTo(P2_WP)
        Catch ex As System.Exception
            WindowSize = Double.NaN
        End Try
    End Function
End Class
''' <summary>
''' Implements variations on the GetPoint functionality.
''' </summary>
Public NotInheritable Class gp_GetLine
    Inherits GetPoint
    'fields
    Private _StartPt As Point3d
    Private _ThisLine As Line
    ''' <summary>
    ''' Create a GetLine from ivStartPt
    ''' </summary>
    ''' <param name="ivStartPt">Specify the start point of the line.</param>
    Public Sub New(ByVal ivStartPt As Point3d)
        Try
            InitializeMe()
            _StartPt = ivStartPt
            ' The base point makes ortho snapping act relative to the start point and shows the
            ' distance in the status bar.
            Me.SetBasePoint(_StartPt, True)
            MyBase.PermitOrthoSnap(True)
            Exit Sub
        Catch ex As System.Exception
            Exit Try
        End Try
        _StartPt = Point3d.Unset
    End Sub
    Protected Overrides Sub OnMouseDown(ByVal e As Rhino.Input.Custom.GetPointMouseEventArgs)
        Try
            'Ortho variable is here accounted for. PermitOrthoSnap set to true automatically set the draw line to ortho (and apparently, the get line as well, so for once use the same behavior from rhino).
            _ThisLine = New Line(_StartPt, e.Point)
        Catch ex As System.Exception
            Exit Try
        End Try
        MyBase.OnMouseDown(e)
    End Sub
    Protected Overrides Sub OnMouseMove(ByVal e As Rhino.Input.Custom.GetPointMouseEventArgs)
        Try
            'Ortho variable is here accounted for. PermitOrthoSnap set to true automatically set the draw line to ortho (and apparently, the get line as well, so for once use the same behavior from rhino).
            _ThisLine = New Line(_StartPt, e.Point)
        Catch ex As System.Exception
            Exit Try
        End Try
        MyBase.OnMouseMove(e)
    End Sub
    Protected Overrides Sub OnDynamicDraw(ByVal e As Rhino.Input.Custom.GetPointDrawEventArgs)
        Try
            If Not RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.IsParallelProjection Then
                Rhino.RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.ChangeToParallelProjection(True)
            End If
            ' Invalid until the first mouse move or click, so nothing is drawn before then.
            If _ThisLine.IsValid Then
                e.Display.DrawLine(_ThisLine, ApplicationSettings.AppearanceSettings.TrackingColor)
            End If
        Catch ex As System.Exception
            Exit Try
        End Try
        MyBase.OnDynamicDraw(e)
    End Sub
    'property
    ''' <summary>
    ''' Determine if the output is valid with default tolerance.
    ''' </summary>
    Public Function IsValid() As Boolean
        Return IsValid(cDefaultTolerance)
    End Function
    ''' <summary>
    ''' Determine if the output is valid with specific tolerance.
    ''' </summary>
    Public Function IsValid(ByVal ivTolerance As Double) As Boolean
        Try
            If Not _StartPt.IsValid Then GoTo FalseExit
            ' Also requires a mouse event to have occurred, as well as a successful Get through
            ' Line().
            If Not _ThisLine.IsValid Then GoTo FalseExit
            Dim ThisLine As Line = Me.Line
            If Not ThisLine.IsValid Then GoTo FalseExit
            If ThisLine.Length < ivTolerance Then GoTo FalseExit
            Return True
        Catch ex As System.Exception
            Exit Try
        End Try
FalseExit:
        Return False
    End Function
    'methods
    ''' <summary>
    ''' Get the line only if command Result is valid.
    ''' <para>If not, an invalid line is returned (If Not (Rhino.Line Is Nothing).IsValid = false).</para>
    ''' </summary>
    ''' <returns></returns>
    Public Function Line() As Line
        Try
            ' MyBase.Point is the picked point only after a successful Get; otherwise Unset is
            ' returned.
            If MyBase.CommandResult = Commands.Result.Success Then
                Return New Rhino.Geometry.Line(_StartPt, MyBase.Point)
            End If
        Catch ex As System.Exception
        End Try
        Return Rhino.Geometry.Line.Unset
    End Function
    ''' <summary>
    ''' In the case of a command failure, returns Rhino.Geometry.Vector3d.Unset. This method can be used to test command result.
    ''' </summary>
    ''' <returns></returns>
    Public Function Vector() As Vector3d
        Try
            ' Same success rule as Line; the vector length equals the start-to-pick distance.
            If MyBase.CommandResult = Commands.Result.Success Then
                Return New Rhino.Geometry.Line(_StartPt, MyBase.Point).Direction
            End If
        Catch ex As System.Exception
        End Try
        Return Vector3d.Unset
    End Function
    Public Function Distance() As Double
        Try
            ' NaN signals that no successful pick exists.
            If MyBase.CommandResult = Commands.Result.Success Then
                Return _StartPt.DistanceTo(MyBase.Point)
            End If
        Catch ex As System.Exception
        End Try
        Return Double.NaN
    End Function
    ''' <summary>
    ''' set all var to their default
    ''' </summary>
    Private Sub InitializeMe()
        ' Resume Next lets the fields be reset even when there is no active view.
        On Error Resume Next
        If Not RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.IsParallelProjection Then
            Rhino.RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.ChangeToParallelProjection(True)
        End If
        _StartPt = Point3d.Unset
        _ThisLine = Rhino.Geometry.Line.Unset
    End Sub
End Class
