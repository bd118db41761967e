' Runs an interactive Rhino point-pick session in which the user marks a stretch of a closed
' planar outline and replaces it with a reshaped, shifted section, yielding a new closed curve.
' The constructor prepares a cubic refit of the outline and a reference offset. OnMouseMove then
' projects the cursor onto the outline, records which marker or arrow lies under it, and calls
' UpdateObjects, which rebuilds the preview through GetSubCurve and GetCurveResult. Each click
' passed to SetAction advances a state machine over the four slots of _Points, where Unset means
' not yet placed, and over the -1-means-none indices _PointIndexSnapping, _PointIndexOnEdit and
' _ArrowIndexSnapping. OnDynamicDraw paints the current state, and IsValid and Curve report the
' outcome.
Imports System.Drawing
Imports System.Windows.Forms
Imports Rhino
Imports Rhino.Geometry
Imports Rhino.Display
Imports Rhino.Input.Custom
Imports RhinoWindows
Imports System.ComponentModel

''' <summary>
''' Point getter whose fields hold the whole edit state. The seam of _InputCurve is kept at point 0,
''' so _InputCurve.PointAtStart stands for the region start throughout.
''' </summary>
Public NotInheritable Class gp_RegionEdit
    Inherits GetPoint
    Implements IDisposable

#Region "Members and constructor"
    ''' <summary>
    ''' Raw cursor position in world coordinates, used for arrow snapping.
    ''' </summary>
    Private _CurrentPoint As Point3d
    ''' <summary>
    ''' Cursor projected onto the curve that is currently allowed; it keeps its last valid value
    ''' when a projection fails.
    ''' </summary>
    Private _CurrentPointOnCrv As Point3d
    ''' <summary>
    ''' Walking direction from point 0 to point 3, chosen in UpdateObjects from the first cursor
    ''' movement after point 0 is placed.
    ''' </summary>
    Private _RegionSelDirection As eClockDirection = eClockDirection.Unset
    Private _InputCurve As Curve
    Private _OriginalInputCurve As Curve
    ''' <summary>
    ''' Longer of the two offsets made in the constructor; arrow 0 is aimed toward it.
    ''' </summary>
    Private _InputPositiveOffset As Curve
    Private _SnapCurve As Curve
    ''' <summary>
    ''' Stretch of the outline between point 3 and point 0, drawn in tracking colour.
    ''' </summary>
    Private _SubCurve As Curve
    ''' <summary>
    ''' Stretch between handle points 1 and 2 that gets moved and blended into the result.
    ''' </summary>
    Private _FixedCurve As Curve
    Private _ResultCurve As Curve
    ''' <summary>
    ''' Index of the marker within snap distance of the cursor, or -1.
    ''' </summary>
    Private _PointIndexSnapping As Integer
    ''' <summary>
    ''' Index of the marker being dragged after a click picked it up, or -1.
    ''' </summary>
    Private _PointIndexOnEdit As Integer
    Private _DirectionArrows As List(Of Line)
    ''' <summary>
    ''' Arrow under the cursor: 0 is the lateral arrow, 1 the vertical arrow, -1 is none.
    ''' </summary>
    Private _ArrowIndexSnapping As Integer
    Private _ActiveView As RhinoView
    ''' <summary>
    ''' Plane at the camera with the view direction as normal, handed to the cursor-to-geometry
    ''' helpers.
    ''' </summary>
    Private _CPlane As Plane
    Private _Textbox As gp_RegionEdit_Textbox
    ''' <summary>
    ''' Screen position of the cursor, where the value textbox is opened.
    ''' </summary>
    Private _PtScreen As System.Drawing.Point
    Private _Tolerance As Double
    Private _ToleranceAngle As Double

    Private _disposed As Boolean = False
    Private _handle As New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True)

    ''' <summary>
    ''' Every statement of the try block runs only after InitializeMe, so the values set here
    ''' overwrite its defaults. Any failure ends with _InputCurve cleared, which IsValid then
    ''' reports as invalid.
    ''' </summary>
    Public Sub New(ByVal ivCurve As Curve, ByVal ivTranslation As Point3d, ByVal ivTolerance As Double, ByVal ivToleranceAngle As Double)

        Try
            InitializeMe()

            If ivCurve Is Nothing Then GoTo ReturnInvalid

            _OriginalInputCurve = ivCurve.DuplicateCurve
            _Translation = New Point3d(ivTranslation)
            _Tolerance = ivTolerance
            _ToleranceAngle = ivToleranceAngle

            ' Retries with a growing multiplier of 1, 11, 21 and so on up to 91, which gives ten
            ' attempts. The 101st step gives up. The same multiplier scales both the fit tolerance
            ' and the offset distance.
            If ivCurve IsNot Nothing Then
                Dim iCt As Integer = -9
nextDt:
                iCt += 10
                If iCt > 100 Then GoTo ReturnInvalid
                Dim iCrv As Curve = ivCurve.DuplicateCurve
                ' The outline is made counter-clockwise in the world XY plane, so later direction
                ' and side choices start from a known winding.
                Dim iOrientation As CurveOrientation = iCrv.ClosedCurveOrientation(Plane.WorldXY)
                If iOrientation = CurveOrientation.Clockwise Then iCrv.Reverse()
                ' Degree-3 fit with loosened tolerances. A null or invalid fit moves on to the
                ' next, looser attempt.
                _InputCurve = iCrv.Fit(3, _Tolerance * iCt, _ToleranceAngle * iCt)
                If _InputCurve Is Nothing OrElse Not _InputCurve.IsValid Then GoTo nextDt
                _SnapCurve = _InputCurve.DuplicateCurve
                ' Both offset sides must each give exactly one valid curve, or the attempt is
                ' repeated with a larger multiplier.
                Dim iOffsetPlus() As Curve = _InputCurve.Offset(Plane.WorldXY, _Tolerance * iCt, _Tolerance, CurveOffsetCornerStyle.Smooth)
                If Not (iOffsetPlus IsNot Nothing AndAlso iOffsetPlus.Length = 1 AndAlso iOffsetPlus(0).IsValid) Then GoTo nextDt
                Dim iOffsetMinus() As Curve = _InputCurve.Offset(Plane.WorldXY, -(_Tolerance * iCt), _Tolerance, CurveOffsetCornerStyle.Smooth)
                If Not (iOffsetMinus IsNot Nothing AndAlso iOffsetMinus.Length = 1 AndAlso iOffsetMinus(0).IsValid) Then GoTo nextDt
                ' Whichever offset is longer is kept as the reference side for the arrow direction
                ' in UpdateObjects.
                If iOffsetPlus(0).GetLength > iOffsetMinus(0).GetLength Then
                    _InputPositiveOffset = iOffsetPlus(0).DuplicateCurve
                Else
                    _InputPositiveOffset = iOffsetMinus(0).DuplicateCurve
                End If
            End If
            ' The successful path exits here, so the clearing below runs only after a failed check
            ' or an exception.
            Me.SetCursor(UI.CursorStyle.Default)
            Exit Sub
        Catch ex As Exception

        End Try
ReturnInvalid:
        _InputCurve = Nothing
    End Sub
#End Region

    ''' <summary>
    ''' Releases the handle, closes a still-open textbox, then disposes the base getter.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        If _Textbox IsNot Nothing Then _Textbox.Dispose()
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' The _disposed guard makes repeated calls do nothing.
    ''' </summary>
    Protected Overloads Sub Dispose(ByVal disposing As Boolean)
        If _disposed Then Return
        If disposing Then
            _handle.Dispose()
        End If
        _disposed = True
    End Sub

#Region "Overridden methods"
    ''' <summary>
    ''' Mouse moves are ignored while the value textbox is open, so the arrow and marker state stay
    ''' as they were when it opened.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As GetPointMouseEventArgs)

        Try
            If _Textbox IsNot Nothing Then Exit Sub
            _CurrentPoint = e.Point
            _ActiveView = RhinoDoc.ActiveDoc.Views.ActiveView
            _CPlane = New Plane(_ActiveView.ActiveViewport.CameraLocation, _ActiveView.ActiveViewport.CameraDirection)
            Dim iPtScreen As Point2d = e.Viewport.WorldToClient(_CurrentPoint)
            ' Screen coordinates are kept so SetAction can open the textbox next to the cursor.
            _PtScreen = e.Viewport.ClientToScreen(iPtScreen)
            Dim iPtOnCrv As Point3d = Point3d.Unset
            ' Projection is limited to the curve the active state allows. A dragged handle stays
            ' between its neighbours (point 1 between 0 and 2, point 2 between 1 and 3). With both
            ' ends placed, the cursor stays on the selected stretch. Before that, it can move over
            ' the whole outline.
            If _PointIndexOnEdit = 1 Then
                Dim iCrv As Curve = GetSubCurve(_Points(0), _Points(2))
                iPtOnCrv = lib_DynamicGets.ClosestPoint_CursorCurve(e.Point, iCrv, _CPlane, _Tolerance)
            Else
                If _PointIndexOnEdit = 2 Then
                    Dim iCrv As Curve = GetSubCurve(_Points(1), _Points(3))
                    iPtOnCrv = lib_DynamicGets.ClosestPoint_CursorCurve(e.Point, iCrv, _CPlane, _Tolerance)
                Else
                    If Not _Points(0).IsValid Or Not _Points(3).IsValid Then
                        iPtOnCrv = lib_DynamicGets.ClosestPoint_CursorCurve(e.Point, _InputCurve, _CPlane, _Tolerance)
                    Else
                        Dim iCrv As Curve = GetSubCurve(_Points(0), _Points(3))
                        iPtOnCrv = lib_DynamicGets.ClosestPoint_CursorCurve(e.Point, iCrv, _CPlane, _Tolerance)
                    End If
                End If
            End If
            If iPtOnCrv.IsValid Then _CurrentPointOnCrv = New Point3d(iPtOnCrv)
            Dim iPointIndex As Integer

            ' Marker snapping is only looked up when nothing is being dragged; during a drag the
            ' snap index stays -1.
            If _PointIndexOnEdit < 0 Then
                _PointIndexSnapping = -1
                iPointIndex = lib_DynamicGets.ClosestPoint_CursorPoints(_CurrentPointOnCrv, _Points, _CPlane, _Tolerance)
                If iPointIndex >= 0 Then
                    If lib_DynamicGets.IsPointUnderSnapDistance(_CurrentPointOnCrv, _Points(iPointIndex), _CPlane) Then
                        _PointIndexSnapping = iPointIndex
                    Else
                        _PointIndexSnapping = -1
                        _PointIndexOnEdit = -1
                    End If
                End If
            End If

            ' Both arrows are tested, so when the cursor is near both, arrow 1 wins.
            _ArrowIndexSnapping = -1

            For i As Integer = 0 To 1
                Dim iIsSnappingArrow As Boolean = lib_DynamicGets.IsCurveUnderSnapDistance(_CurrentPoint, _DirectionArrows(i).ToNurbsCurve, _CPlane)
                If iIsSnappingArrow Then _ArrowIndexSnapping = i
            Next
            ' UpdateObjects runs on each move and rebuilds the preview and arrows from the new
            ' cursor point.
            UpdateObjects()
        Catch ex As Exception

        End Try

        ' The base handler is called even when the code above throws.
        MyBase.OnMouseMove(e)
    End Sub

    ''' <summary>
    ''' Forces the active view into parallel projection and paints the preview.
    ''' </summary>
    Protected Overrides Sub OnDynamicDraw(ByVal e As GetPointDrawEventArgs)

        Try
            If Not RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.IsParallelProjection Then
                RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.ChangeToParallelProjection(True)
            End If

            Dim IsArrowSnapping As Boolean = False
            ' The cursor dot is shown only while nothing is snapped and at least one of the four
            ' points is still unset.
            If _PointIndexSnapping < 0 And _ArrowIndexSnapping < 0 Then
                If Not _Points(0).IsValid Or Not _Points(1).IsValid Or Not _Points(2).IsValid Or Not _Points(3).IsValid Then
                    e.Display.DrawActivePoint(_CurrentPointOnCrv)
                End If
            End If
            If _SubCurve IsNot Nothing AndAlso _SubCurve.IsValid Then
                e.Display.DrawCurve(_SubCurve, ApplicationSettings.AppearanceSettings.TrackingColor, 3)
            End If
            If _ResultCurve IsNot Nothing AndAlso _ResultCurve.IsValid Then
                e.Display.DrawCurve(_ResultCurve, ApplicationSettings.AppearanceSettings.FeedbackColor, 3)
                ' The arrow under the cursor is drawn in feedback colour, but only when no handle
                ' is being dragged. Otherwise arrow 0 is yellow and arrow 1 is blue.
                If _DirectionArrows(0).IsValid And _DirectionArrows(1).IsValid Then
                    If _ArrowIndexSnapping = 0 And _PointIndexOnEdit = -1 Then
                        e.Display.DrawArrow(_DirectionArrows(0), ApplicationSettings.AppearanceSettings.FeedbackColor)
                        e.Display.DrawArrow(_DirectionArrows(1), Color.Blue)
                        IsArrowSnapping = True
                    Else
                        If _ArrowIndexSnapping = 1 And _PointIndexOnEdit = -1 Then
                            e.Display.DrawArrow(_DirectionArrows(0), Color.Yellow)
                            e.Display.DrawArrow(_DirectionArrows(1), ApplicationSettings.AppearanceSettings.FeedbackColor)
                            IsArrowSnapping = True
                        Else
                            e.Display.DrawArrow(_DirectionArrows(0), Color.Yellow)
                            e.Display.DrawArrow(_DirectionArrows(1), Color.Blue)
                        End If
                    End If

                End If
            End If
            ' A snapped marker is highlighted unless an arrow is highlighted in the same frame.
            For i As Integer = 0 To _Points.Count - 1
                If _Points(i).IsValid Then
                    If i = _PointIndexSnapping And Not IsArrowSnapping Then
                        e.Display.DrawActivePoint(_Points(i))
                    Else
                        e.Display.DrawPoint(_Points(i), ApplicationSettings.AppearanceSettings.TrackingColor)
                    End If
                End If
            Next
        Catch ex As Exception

        End Try

    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Always four slots: 0 is the region start, 3 the region end, and 1 and 2 are the handles
    ''' bounding the moved piece.
    ''' </summary>
    Private _Points As List(Of Point3d)

    Public ReadOnly Property Points() As List(Of Point3d)
        Get
            Points = _Points
        End Get
    End Property

    ''' <summary>
    ''' X and Y always get the same typed value from the textbox, so Y is the lateral shift and Z is
    ''' the vertical shift.
    ''' </summary>
    Private _Translation As Point3d

    Public ReadOnly Property Translation() As Point3d
        Get
            Translation = _Translation
        End Get
    End Property
#End Region

#Region "Public methods"
    ''' <summary>
    ''' True only when the fitted outline, its copy and the reference offset were all built by the
    ''' constructor.
    ''' </summary>
    Function IsValid() As Boolean

        Try
            If _InputCurve Is Nothing OrElse Not _InputCurve.IsValid Then GoTo ReturnFalse
            If _SnapCurve Is Nothing OrElse Not _SnapCurve.IsValid Then GoTo ReturnFalse
            If _InputPositiveOffset Is Nothing OrElse Not _InputPositiveOffset.IsValid Then GoTo ReturnFalse
            Return True
        Catch ex As Exception

        End Try
ReturnFalse:
        Return False
    End Function

    ''' <summary>
    ''' Handles one click. Steps are tried in a fixed order: close the textbox, place point 0, place
    ''' point 3, act on a snapped marker, drop a dragged handle, then open the textbox for a snapped
    ''' arrow.
    ''' </summary>
    Public Sub SetAction(ByVal ivPoint As Point3d)

        Try
            ' A click while the textbox is open only closes it.
            If _Textbox IsNot Nothing Then
                _Textbox.Dispose()
                _Textbox = Nothing
                Exit Sub
            End If

            If Not ivPoint.IsValid Then Exit Sub
            Dim iParam As Double

            ' The click is projected onto the whole outline, not onto the restricted curve used
            ' during mouse moves.
            Dim iPoint As Point3d = lib_DynamicGets.ClosestPoint_CursorCurve(ivPoint, _InputCurve, _CPlane, _Tolerance)

            If Not _Points(0).IsValid Then
                _Points(0) = New Point3d(iPoint)
                UpdateObjects()
                Exit Sub
            Else
                If Not _Points(3).IsValid Then
                    ' A click that snaps to an existing marker cannot become point 3, so the end
                    ' is never dropped on the start.
                    If Not _Points(3).IsValid And _PointIndexSnapping >= 0 Then Exit Sub
                    _Points(3) = New Point3d(iPoint)
                    ' On the first placement, handles go at the thirds of _SubCurve, which runs
                    ' from point 3 back to point 0. Point 1 at two thirds lies nearer point 0; for
                    ' a 30-unit stretch it sits 10 from point 0, and point 2 sits 10 from point 3.
                    If Not _Points(1).IsValid Or Not _Points(2).IsValid Then
                        _Points(1) = _SubCurve.PointAtNormalizedLength(2 / 3)
                        _Points(2) = _SubCurve.PointAtNormalizedLength(1 / 3)
                    Else
                        ' When the end is re-picked, the existing handles are kept but may need
                        ' swapping to stay in order along the new stretch.
                        Dim iPointAt2Third As Point3d = _SubCurve.PointAtNormalizedLength(2 / 3)
                        Dim iPointAtThird As Point3d = _SubCurve.PointAtNormalizedLength(1 / 3)
                        Dim iLengthA As Double = _Points(1).DistanceTo(iPointAt2Third)
                        iLengthA += _Points(2).DistanceTo(iPointAtThird)
                        Dim iLengthB As Double = _Points(1).DistanceTo(iPointAtThird)
                        iLengthB += _Points(2).DistanceTo(iPointAt2Third)
                        ' A sums the distances for the current pairing and B for the crossed one.
                        ' If the thirds are 10 apart and each handle sits on the opposite third, A
                        ' is 20 and B is 0, so the handles swap.
                        If iLengthA > iLengthB Then
                            iPointAt2Third = New Point3d(_Points(1))
                            _Points(1) = New Point3d(_Points(2))
                            _Points(2) = New Point3d(iPointAt2Third)
                        End If
                        ' Each handle is then pulled onto the new stretch.
                        _SubCurve.ClosestPoint(_Points(1), iParam)
                        _Points(1) = _SubCurve.PointAt(iParam)
                        _SubCurve.ClosestPoint(_Points(2), iParam)
                        _Points(2) = _SubCurve.PointAt(iParam)

                    End If
                    UpdateObjects()
                    Exit Sub
                Else
                    If _PointIndexSnapping >= 0 Then
                        ' Clicking the start with both ends placed turns the old end into the new
                        ' start. The outline is reversed and its seam moved there, and point 3
                        ' must be picked again.
                        If _PointIndexSnapping = 0 Then
                            _Points(0) = _Points(3)
                            _Points(3) = Point3d.Unset
                            _InputCurve.Reverse()
                            _InputCurve.ClosestPoint(_Points(0), iParam)
                            _InputCurve.ChangeClosedCurveSeam(iParam)
                            _PointIndexOnEdit = -1
                            _PointIndexSnapping = -1
                            UpdateObjects()
                            Exit Sub
                        Else
                            ' Clicking the end clears it, so the next click re-picks point 3.
                            If _PointIndexSnapping = 3 Then
                                _Points(3) = Point3d.Unset
                                _PointIndexOnEdit = -1
                                _PointIndexSnapping = -1
                                UpdateObjects()
                                Exit Sub
                            End If
                        End If
                        ' A snapped handle 1 or 2 is picked up for dragging; the next click drops
                        ' it.
                        _PointIndexOnEdit = _PointIndexSnapping
                        _PointIndexSnapping = -1
                        Exit Sub
                    End If
                End If
            End If
            ' A dragged handle is not dropped within snap distance of a neighbour. Such a click is
            ' ignored and the drag continues.
            If _PointIndexOnEdit = 1 Then
                If lib_DynamicGets.IsPointUnderSnapDistance(_CurrentPointOnCrv, _Points(0), _CPlane) Then Exit Sub
                If lib_DynamicGets.IsPointUnderSnapDistance(_CurrentPointOnCrv, _Points(2), _CPlane) Then Exit Sub
                _Points(1) = _CurrentPointOnCrv
                _PointIndexOnEdit = -1
                _PointIndexSnapping = -1
                UpdateObjects()
                Exit Sub
            Else
                If _PointIndexOnEdit = 2 Then
                    If lib_DynamicGets.IsPointUnderSnapDistance(_CurrentPointOnCrv, _Points(1), _CPlane) Then Exit Sub
                    If lib_DynamicGets.IsPointUnderSnapDistance(_CurrentPointOnCrv, _Points(3), _CPlane) Then Exit Sub
                    _Points(2) = _CurrentPointOnCrv
                    _PointIndexOnEdit = -1
                    _PointIndexSnapping = -1
                    UpdateObjects()
                    Exit Sub
                End If
            End If

            ' Clicking a highlighted arrow opens a modeless textbox at the cursor;
            ' Dialog_FormClosed applies the value.
            If _ArrowIndexSnapping >= 0 And _PointIndexOnEdit = -1 Then
                If _Textbox IsNot Nothing Then _Textbox.Dispose()
                _Textbox = Nothing
                _Textbox = New gp_RegionEdit_Textbox(_PtScreen)
                AddHandler _Textbox.FormClosed, AddressOf Dialog_FormClosed
                _Textbox.Show(RhinoWinApp.MainWindow)
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Returns the result refitted to degree 3 when it is not cubic already. If that fit is invalid
    ''' or fails, the raw result is returned, which may be Nothing.
    ''' </summary>
    Function Curve() As Curve

        Try
            If _ResultCurve.Degree <> 3 Then
                Dim iCrv As Curve = _ResultCurve.Fit(3, _Tolerance, _ToleranceAngle)
                If iCrv.IsValid Then
                    Return iCrv
                End If
            End If
        Catch ex As Exception

        End Try

        Return _ResultCurve

    End Function
#End Region

#Region "Private methods"
    ''' <summary>
    ''' Resets every field to its not-set state: four Unset points, two Unset arrows and -1 for all
    ''' indices. It also forces the active view into parallel projection.
    ''' </summary>
    Private Sub InitializeMe()
        On Error Resume Next
        _Points = New List(Of Point3d) From {Point3d.Unset, Point3d.Unset, Point3d.Unset, Point3d.Unset}
        _Translation = Point3d.Unset
        If Not RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.IsParallelProjection Then
            RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.ChangeToParallelProjection(True)
        End If
        _CurrentPoint = Point3d.Unset
        _CurrentPointOnCrv = Point3d.Unset
        _RegionSelDirection = eClockDirection.Unset
        _DirectionArrows = New List(Of Line) From {Line.Unset, Line.Unset}
        _InputCurve = Nothing
        _OriginalInputCurve = Nothing
        _InputPositiveOffset = Nothing
        _SnapCurve = Nothing
        _SubCurve = Nothing
        _FixedCurve = Nothing
        _ResultCurve = Nothing
        _PointIndexSnapping = -1
        _PointIndexOnEdit = -1
        _ArrowIndexSnapping = -1
        _ActiveView = Nothing
        _CPlane = Plane.Unset
        _Textbox = Nothing
        _PtScreen = System.Drawing.Point.Empty
        _Tolerance = cDefaultTolerance
    End Sub

    ''' <summary>
    ''' Recomputes the subcurve, fixed piece, result and arrows from the current points and cursor.
    ''' They are cleared first, so a failed step leaves nothing stale to draw.
    ''' </summary>
    Private Sub UpdateObjects()
        On Error Resume Next

        _SubCurve = Nothing
        _FixedCurve = Nothing
        _ResultCurve = Nothing
        _DirectionArrows(0) = Line.Unset
        _DirectionArrows(1) = Line.Unset

        ' Nothing is rebuilt until the cursor has been projected onto the curve once.
        If Not _CurrentPointOnCrv.IsValid Then GoTo ExitSub
        Dim iParam As Double
        Dim iOffset As Double
        Dim iAngle As Double
        Dim iVector As Vector3d
        Dim iPointAt As Point3d

        ' Before point 0 exists, the seam follows the cursor, so PointAtStart matches where point
        ' 0 will be placed.
        If Not _Points(0).IsValid Then
            _InputCurve.ClosestPoint(_CurrentPointOnCrv, iParam)
            _InputCurve.ChangeClosedCurveSeam(iParam)
        Else
            If Not _Points(3).IsValid Then
                ' The direction is chosen when unset and is re-chosen whenever the cursor returns
                ' near the start. The angle is taken between the start tangent and the chord to
                ' the cursor. A cursor moved along the tangent gives about 0° and CCW; moved
                ' against it, about 180° and CW.
                If _RegionSelDirection = eClockDirection.Unset Or lib_DynamicGets.IsPointUnderSnapDistance(_CurrentPointOnCrv, _InputCurve.PointAtStart, _CPlane) Then
                    iVector = _InputCurve.TangentAtStart
                    Dim iLine As New Line(_InputCurve.PointAtStart, _CurrentPointOnCrv)
                    iAngle = RhinoMath.ToDegrees(Vector3d.VectorAngle(iVector, iLine.Direction))
                    If iAngle > 90 Then
                        _RegionSelDirection = eClockDirection.CW
                    Else
                        _RegionSelDirection = eClockDirection.CCW
                    End If
                End If
                _SubCurve = GetSubCurve(_InputCurve.PointAtStart, _CurrentPointOnCrv)
            Else
                ' A dragged marker follows the cursor. Moving point 0 also moves the seam, and
                ' moving either end re-spreads the handles at the thirds.
                If _PointIndexOnEdit >= 0 Then
                    _Points(_PointIndexOnEdit) = New Point3d(_CurrentPointOnCrv)
                    If _PointIndexOnEdit = 0 Then
                        _InputCurve.ClosestPoint(_CurrentPointOnCrv, iParam)
                        _InputCurve.ChangeClosedCurveSeam(iParam)
                    End If
                    If _PointIndexOnEdit = 0 Or _PointIndexOnEdit = 3 Then
                        If _SubCurve Is Nothing Then _SubCurve = GetSubCurve(_InputCurve.PointAtStart, _Points(3))
                        If _SubCurve Is Nothing Then Exit Sub
                        _Points(1) = _SubCurve.PointAtNormalizedLength(1 / 3)
                        _Points(2) = _SubCurve.PointAtNormalizedLength(2 / 3)
                    End If
                End If
                ' The result is built only when both ends and both handles are set and the stretch
                ' and fixed piece are valid.
                If _Points(0).IsValid Then
                    If _Points(3).IsValid Then
                        _SubCurve = GetSubCurve(_InputCurve.PointAtStart, _Points(3))
                        If _SubCurve IsNot Nothing AndAlso _SubCurve.IsValid Then
                            If _Points(1).IsValid And _Points(2).IsValid Then
                                _FixedCurve = GetSubCurve(_Points(1), _Points(2))
                                If _FixedCurve IsNot Nothing AndAlso _FixedCurve.IsValid Then _ResultCurve = GetCurveResult()
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Both arrows start at the middle of the fixed piece.
        If _FixedCurve IsNot Nothing AndAlso _FixedCurve.IsValid Then
            Dim iMidPoint As Point3d = lib_GeoMath.MidPoint(_FixedCurve)
            If _InputPositiveOffset IsNot Nothing Then
                ' Arrow 0 points from the fixed piece toward the nearest point of the reference
                ' offset.
                _InputPositiveOffset.ClosestPoint(iMidPoint, iParam)
                iPointAt = _InputPositiveOffset.PointAt(iParam)
                Dim iNewLine As New Line(iMidPoint, iPointAt)
                iVector = iNewLine.Direction
                iOffset = _Translation.Y

                ' The arrow length is the shift, with a minimum magnitude of 10 so the arrow stays
                ' clickable. A Y of 3 gives 10, -4 gives -10, and 25 stays 25.
                If iOffset >= 0 And iOffset < 10 Then
                    iOffset = 10
                ElseIf iOffset >= -10 And iOffset < 0 Then
                    iOffset = -10
                End If
                _DirectionArrows(0) = New Line(iMidPoint, iVector, iOffset)
                iOffset = _Translation.Z
                If iOffset >= 0 And iOffset < 10 Then
                    iOffset = 10
                ElseIf iOffset >= -10 And iOffset < 0 Then
                    iOffset = -10
                End If
                ' Arrow 1 is vertical and takes its length from Z with the same minimum.
                _DirectionArrows(1) = New Line(iMidPoint, Vector3d.ZAxis, iOffset)
            End If
        End If

ExitSub:
    End Sub

    ''' <summary>
    ''' Returns the stretch of the outline from the end point's parameter to the start point's
    ''' parameter. The copy is reversed when the direction is CCW, so the stretch follows the chosen
    ''' side.
    ''' </summary>
    Private Function GetSubCurve(ByVal ivStartPt As Point3d, ByVal ivEndPt As Point3d) As Curve
        Try
            If _InputCurve Is Nothing OrElse Not _InputCurve.IsValid Then GoTo ReturnNothing
            Dim iParamA As Double
            Dim iParamB As Double
            Dim iCrv As Curve = _InputCurve.DuplicateCurve
            If _RegionSelDirection = eClockDirection.CCW Then iCrv.Reverse()
            iCrv.ClosestPoint(ivStartPt, iParamA)
            iCrv.ClosestPoint(ivEndPt, iParamB)
            ' The parameter order passed to Trim is end first, then start.
            Return iCrv.Trim(iParamB, iParamA)
        Catch ex As Exception
        End Try
ReturnNothing:
        Return Nothing
    End Function

    ''' <summary>
    ''' Cuts _SubCurve between the parameters nearest the two given points, in the order given.
    ''' </summary>
    Private Function GetFixedCurve(ByVal ivStartPoint As Point3d, ByVal ivEndPoint As Point3d) As Curve
        Try
            If _SubCurve Is Nothing OrElse Not _SubCurve.IsValid Then GoTo ReturnNothing
            Dim iParamA As Double
            _SubCurve.ClosestPoint(ivStartPoint, iParamA)
            Dim iParamB As Double
            _SubCurve.ClosestPoint(ivEndPoint, iParamB)
            Return _SubCurve.Trim(iParamA, iParamB)
        Catch ex As Exception
        End Try
ReturnNothing:
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds the closed result: the untouched rest of the outline, two curvature-continuous
    ''' blends, and the fixed piece after its vertical and lateral shifts.
    ''' </summary>
    Private Function GetCurveResult() As Curve
        Dim iDir As Double

        Try
            If _InputCurve Is Nothing OrElse Not _InputCurve.IsValid Then GoTo ReturnNothing

            If _SubCurve Is Nothing OrElse Not _SubCurve.IsValid Then GoTo ReturnNothing

            If _FixedCurve Is Nothing OrElse Not _FixedCurve.IsValid Then GoTo ReturnNothing


            Dim iCrv As Curve = _InputCurve.DuplicateCurve
            ' The reversal here is the opposite of the one in GetSubCurve, so the boundary is the
            ' outline outside the selected stretch.
            If _RegionSelDirection = eClockDirection.CW Then iCrv.Reverse()
            Dim iParamA As Double
            Dim iParamB As Double
            iCrv.ClosestPoint(_Points(0), iParamA)
            iCrv.ClosestPoint(_Points(3), iParamB)
            Dim iBoundaryCurve As Curve = iCrv.Trim(iParamB, iParamA)
            If iBoundaryCurve Is Nothing Then GoTo ReturnNothing
            Dim iFCrv As Curve = _FixedCurve.DuplicateCurve
            ' The fixed piece is refit at the working tolerance before it is moved.
            iFCrv = iFCrv.Fit(iFCrv.Degree, _Tolerance, 0)
            ' Shifts smaller than the tolerance are skipped in both Z and Y.
            If Math.Abs(_Translation.Z) >= _Tolerance Then
                Dim iXform As Transform = Transform.Translation(0, 0, _Translation.Z)
                iFCrv.Transform(iXform)
            End If
            Dim iOffsetPlus() As Curve = _InputCurve.Offset(Plane.WorldXY, _Tolerance * 10, _Tolerance, CurveOffsetCornerStyle.Smooth)
            Dim iOffsetMinus() As Curve = _InputCurve.Offset(Plane.WorldXY, -(_Tolerance * 10), _Tolerance, CurveOffsetCornerStyle.Smooth)
            ' The sign of Y is mapped so that a positive value goes toward the longer offset side,
            ' and flipped again for CCW. If either offset does not give exactly one curve, iDir
            ' stays 0.
            If iOffsetPlus IsNot Nothing AndAlso iOffsetPlus.Length = 1 AndAlso iOffsetMinus IsNot Nothing AndAlso iOffsetMinus.Length = 1 Then
                If iOffsetPlus(0).GetLength > iOffsetMinus(0).GetLength Then
                    iDir = _Translation.Y
                Else
                    iDir = -_Translation.Y
                End If
                If _RegionSelDirection = eClockDirection.CCW Then iDir = -iDir
            End If
            ' A lateral offset that fails or splits into several curves gives no result.
            If Math.Abs(_Translation.Y) >= _Tolerance Then
                Dim iOffset() As Curve = iFCrv.Offset(Plane.WorldXY, iDir, _Tolerance, CurveOffsetCornerStyle.Smooth)
                If iOffset IsNot Nothing AndAlso iOffset.Length = 1 AndAlso iOffset(0).IsValid Then
                    iFCrv = iOffset(0).DuplicateCurve
                Else
                    GoTo ReturnNothing
                End If
            End If
            ' Each blend joins the end of its first curve to the start of its second. The
            ' reversals make the first blend join the boundary start to the fixed start, and the
            ' second join the boundary end to the fixed end.
            iBoundaryCurve.Reverse()
            Dim iHCrvA As Curve = Rhino.Geometry.Curve.CreateBlendCurve(iBoundaryCurve, iFCrv, BlendContinuity.Curvature, 0.5, 0.5)
            iBoundaryCurve.Reverse()
            iFCrv.Reverse()
            Dim iHCrvB As Curve = Rhino.Geometry.Curve.CreateBlendCurve(iBoundaryCurve, iFCrv, BlendContinuity.Curvature, 0.5, 0.5)
            Dim iListCurves As New List(Of Curve) From {iBoundaryCurve, iHCrvA, iFCrv, iHCrvB}
            ' Only a join into a single valid curve is accepted as the result.
            Dim ResultCurve() As Curve = Rhino.Geometry.Curve.JoinCurves(iListCurves)
            If ResultCurve IsNot Nothing AndAlso ResultCurve.Length = 1 AndAlso ResultCurve(0).IsValid Then
                Return ResultCurve(0)
            End If
        Catch ex As Exception

        End Try
ReturnNothing:
        Return Nothing
    End Function

    ''' <summary>
    ''' Applies a value typed in the textbox, then always closes it, clears all snap and drag
    ''' indices, and redraws.
    ''' </summary>
    Private Sub Dialog_FormClosed(sender As Object, e As FormClosedEventArgs)
        On Error Resume Next
        ' Nothing changes unless the dialog reports OK and the text is numeric.
        If _Textbox.OutputFlag = "OK" And IsNumeric(_Textbox.Data) Then

            Dim iXYZ As XYZ = XYZ.Unset

            ' For the lateral arrow, the typed value fills both X and Y and Z is kept. For the
            ' vertical arrow, only Z is replaced.
            If _ArrowIndexSnapping = 0 Then
                If XYZ.TryParse(_Textbox.Data, _Textbox.Data, _Translation.Z.ToString(), iXYZ) Then
                    _Translation = iXYZ.Point3d
                End If
            Else
                If _ArrowIndexSnapping = 1 Then
                    If XYZ.TryParse(_Translation.X.ToString(), _Translation.Y.ToString(), _Textbox.Data, iXYZ) Then
                        _Translation = iXYZ.Point3d

                    End If

                End If
            End If

            UpdateObjects()
        End If


        If _Textbox IsNot Nothing Then _Textbox.Dispose()
        _Textbox = Nothing
        _PointIndexSnapping = -1
        _PointIndexOnEdit = -1
        _ArrowIndexSnapping = -1

        RhinoDoc.ActiveDoc.Views.Redraw()

    End Sub
#End Region

End Class
