' Lets the user pick a stretch of a curve interactively. The first point given to AddPoint fixes
' the start on a private copy of the curve. Each later mouse move projects the cursor onto that
' copy and trims a preview from the start to the projected point. The trim direction comes from
' the angle between the curve's start tangent and the chord to the cursor, and it is only
' re-evaluated while the cursor is near the start. The second AddPoint stores the end point, and
' Curve and IsValid rebuild the final sub-curve with the same trim rule, so no preview appears
' until AddPoint has set the start.
Imports Rhino.Geometry
Imports Rhino.Display
Imports Rhino.Input.Custom
Imports Rhino

Public NotInheritable Class gp_GetSubCurve
    Inherits GetPoint

    Private _CurrentPointOnCrv As Point3d
    ''' <summary>
    ''' Switches the class from picking the start to previewing and picking the end; only the first
    ''' valid AddPoint sets it.
    ''' </summary>
    Private _IsStartSet As Boolean = False
    ''' <summary>
    ''' Chooses which way GetSubCurve trims from the start parameter; it stays Unset until the first
    ''' mouse move after the start is set.
    ''' </summary>
    Private _SelectionDirection As eClockDirection
    Private _ThisCurve As Curve
    Private _ActiveView As RhinoView
    Private _CPlane As Plane
    Private _Tolerance As Double
    Private _EndPoint As Point3d
    Private _CurrentSubCurve As Curve
    ''' <summary>
    ''' Start trim parameter; AddPoint assigns it only when the seam cannot be moved, so on a closed
    ''' curve it keeps whatever value it already had.
    ''' </summary>
    Private _StartPar As Double

    Public Sub New(ByVal ivCurve As Curve, ByVal ivTolerance As Double)
        'init
        Try
            InitializeMe()
            ' The copy keeps the seam change made in AddPoint from altering the caller's curve.
            If ivCurve IsNot Nothing Then _ThisCurve = ivCurve.DuplicateCurve
            _Tolerance = ivTolerance
        Catch ex As Exception
            ' On failure the end point is forced back to Unset, so IsValid reports False.
            GoTo BuildDefaults
        End Try
        Exit Sub
BuildDefaults:   'build defaults
        _EndPoint = Point3d.Unset
InvalidInputs:   'set invalid inputs
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As GetPointMouseEventArgs)
        Try
            _ActiveView = Rhino.RhinoDoc.ActiveDoc.Views.ActiveView
            _CPlane = New Plane(_ActiveView.ActiveViewport.CameraLocation, _ActiveView.ActiveViewport.CameraDirection)
            Dim mp As Double
            ' The cursor is projected onto the curve, so the tracking point and the trim end
            ' always lie on the curve.
            _ThisCurve.ClosestPoint(e.Point, mp)
            _CurrentPointOnCrv = _ThisCurve.PointAt(mp)
            'get current selection point on curve
            If _IsStartSet = True Then
                'check direction between start of curve and endpoint and startpoint
                Dim dMult As Double
                ' dMult is pixels per world unit at the point on the curve, which turns the
                ' distance from the curve start into a screen distance.
                RhinoDoc.ActiveDoc.Views.ActiveView.MainViewport.GetWorldToScreenScale(_CurrentPointOnCrv, dMult)
                Dim xf1 As Transform
                xf1 = Transform.PlaneToPlane(_CPlane, Plane.WorldXY)
                Dim xf2 As Transform
                xf2 = Transform.PlaneToPlane(Plane.WorldXY, _CPlane)
                Dim crvDist As Double = _CurrentPointOnCrv.DistanceTo(_ThisCurve.PointAtStart)
                Dim pScreenDist As Integer = CInt(crvDist * dMult)
                ' Direction is re-decided only near the start or before it was ever set. For
                ' example, with a pickbox radius of 5 the threshold is 10 pixels, and 0.2 units at
                ' 40 pixels per unit is 8 pixels, so it is re-decided; further out the last choice
                ' is kept while the cursor travels round the curve.
                If pScreenDist < (ApplicationSettings.ModelAidSettings.MousePickboxRadius * 2) Or _
                _SelectionDirection = eClockDirection.Unset Then
                    Dim vcrvStart As Vector3d = _ThisCurve.TangentAtStart 'get curve direction on start
                    Dim mpLine As New Line(_ThisCurve.PointAtStart, _CurrentPointOnCrv)
                    Dim dAngle As Double = RhinoMath.ToDegrees(Vector3d.VectorAngle(vcrvStart, mpLine.Direction))
                    ' An angle over 90 degrees puts the point behind the start tangent. For
                    ' example, tangent (1,0,0) against chord (-1,1,0) gives 135 degrees, so CW and
                    ' the trim runs backwards from the start.
                    If dAngle > 90 Then
                        _SelectionDirection = eClockDirection.CW
                    Else
                        _SelectionDirection = eClockDirection.CCW
                    End If
                End If
                _CurrentSubCurve = GetSubCurve(_CurrentPointOnCrv)
            End If
        Catch ex As Exception
        End Try
        ' The base call runs even when the preview failed, so GetPoint's own cursor tracking
        ' continues.
        MyBase.OnMouseMove(e)
    End Sub

    Protected Overrides Sub OnDynamicDraw(ByVal e As GetPointDrawEventArgs)
        Try
            ' Parallel projection is forced on every redraw, not only at construction.
            If RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.IsParallelProjection = False Then
                RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.ChangeToParallelProjection(True)
            End If
            e.Display.DrawPoint(_CurrentPointOnCrv, ApplicationSettings.AppearanceSettings.TrackingColor)
            If _IsStartSet = True Then
                If _CurrentSubCurve IsNot Nothing Then
                    If _CurrentSubCurve.IsValid = True Then
                        e.Display.DrawCurve(_CurrentSubCurve, ApplicationSettings.AppearanceSettings.TrackingColor, 3)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public ReadOnly Property EndPoint As Point3d
        Get
            Return _EndPoint
        End Get
    End Property

    Public ReadOnly Property CurrentSubCurve As Curve
        Get
            Return _CurrentSubCurve
        End Get
    End Property

    ''' <summary>
    ''' True only once an end point exists and trimming to it yields a valid curve under the current
    ''' direction.
    ''' </summary>
    Public Function IsValid() As Boolean

        Try
            If _EndPoint.IsValid = False Then GoTo InvalidInputs
            Dim aCurve As Curve = Curve()
            If aCurve Is Nothing Then GoTo InvalidInputs
            If aCurve.IsValid = False Then GoTo InvalidInputs
            Return True

InvalidInputs:
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The first valid point sets the start; every later one replaces the end point, and invalid
    ''' points are ignored.
    ''' </summary>
    Public Sub AddPoint(ByVal ivPt As Point3d)
        Try
            If ivPt.IsValid = False Then Exit Sub
            If _IsStartSet = False Then
                Dim dpar As Double
                _ThisCurve.ClosestPoint(ivPt, dpar)
                ' For a closed curve, moving the seam here makes the picked point the curve start,
                ' so the trims and the direction test measure from it; on an open curve the trims
                ' start at the picked parameter.
                If Not _ThisCurve.ChangeClosedCurveSeam(dpar) Then _StartPar = dpar
                _CurrentSubCurve = _ThisCurve.DuplicateCurve
                _IsStartSet = True
            Else
                ' No start-parameter work is done here; the end is projected again each time Curve
                ' is called.
                _EndPoint = New Point3d(ivPt)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Function Curve() As Curve
        ' Trims to the stored end point with whatever direction the last mouse move left, so the
        ' result matches the last preview.
        Curve = GetSubCurve(_EndPoint)
    End Function

    'Private procedures
    Private Sub InitializeMe()
        ' Resume Next lets the remaining fields be reset even if no active view is available.
        On Error Resume Next
        _EndPoint = Point3d.Unset
        _CurrentSubCurve = Nothing
        If RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.IsParallelProjection = False Then
            RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.ChangeToParallelProjection(True)
        End If
        _CurrentPointOnCrv = Point3d.Unset
        _IsStartSet = False
        _SelectionDirection = eClockDirection.Unset
        _ThisCurve = Nothing
        _ActiveView = Nothing
        _CPlane = Plane.Unset
        _Tolerance = cDefaultTolerance
    End Sub

    ''' <summary>
    ''' Projects the given point onto the curve and trims between that parameter and the start
    ''' parameter; any exception gives Nothing.
    ''' </summary>
    Private Function GetSubCurve(ByVal ivEndPoint As Point3d) As Curve
        Try
            Dim Temp As Curve
            Dim dPar As Double
            _ThisCurve.ClosestPoint(ivEndPoint, dPar)
            If _SelectionDirection = eClockDirection.CW Then
                ' The parameters are swapped for CW so the trim runs from the end point forward to
                ' the start, covering the other side of a closed curve.
                Temp = _ThisCurve.Trim(dPar, _StartPar)
            Else
                Temp = _ThisCurve.Trim(_StartPar, dPar)
            End If
            Return Temp
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

End Class
