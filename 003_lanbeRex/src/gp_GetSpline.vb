' A point getter that lets the user click a series of points and shows a live curve through them.
' OnMouseMove copies the stored points, adds the cursor position unless it sits on a stored point,
' and may close the list; it then rebuilds the preview that OnDynamicDraw draws. AddPoint and
' RemoveLastPoint change the stored list, and clicking the first point once more than two exist
' ends input by setting the closed flag. Curve() rebuilds from the stored points alone. AddPoint
' relies on the cursor position saved by the last OnMouseMove.
Imports Rhino
Imports Rhino.Input.Custom
Imports Rhino.DocObjects
Imports Rhino.Geometry
Imports Rhino.Display
Imports Rhino.UI

Public NotInheritable Class gp_GetSpline : Inherits GetPoint
	''' <summary>
	''' Written by OnMouseMove. AddPoint hit-tests this cursor position, not its own argument.
	''' </summary>
	Private _CurrentPoint As Point3d = Point3d.Unset
	''' <summary>
	''' Holds the preview between mouse moves. Curve() overwrites it with the curve built from the
	''' stored points only.
	''' </summary>
	Private _ThisCurve As Curve = Nothing
	''' <summary>
	''' The committed points. Points() hands out this same list, so a caller's changes to it reach
	''' the curve.
	''' </summary>
	Private _ThisCurvePoints As List(Of Point3d) = New List(Of Point3d)
	Private _Tolerance As Double


	Private _ActiveView As RhinoView
	Private _CPlane As Plane = Plane.Unset
	Private _PersistentClose As Boolean
	''' <summary>
	''' Only AddPoint sets this, after a click on the first point when more than two points exist.
	''' Once it is set, AddPoint stores no more points.
	''' </summary>
	Private _UserClosed As Boolean

	''' <summary>
	''' InitializeMe sets _Tolerance to a default, so the assignment after it must stay second for
	''' ivTolerance to take effect. Any exception is swallowed.
	''' </summary>
	Public Sub New(ByVal ivTolerance As Double)
		Try
			InitializeMe()
			_Tolerance = ivTolerance
		Catch ex As Exception
			 
		End Try
	End Sub


	Protected Overrides Sub OnMouseMove(e As Rhino.Input.Custom.GetPointMouseEventArgs)
		Try
			
			_CurrentPoint = e.Point
			_ActiveView = RhinoDoc.ActiveDoc.Views.ActiveView
			_CPlane = New Plane(_ActiveView.ActiveViewport.CameraLocation, _ActiveView.ActiveViewport.CameraDirection)

			Dim lvAddPoint As Boolean = True
			Dim lvClose As Boolean = _PersistentClose
			' Gets -1 when the cursor is within the pickbox of no stored point. On a hit the
			' cursor is not added, so the preview does not repeat that point.
			Dim lvPointIdx As Integer = IsCursorOnPoint(_CurrentPoint)
			If lvPointIdx >= 0 Then
				lvAddPoint = False
				' Hovering the first point previews the closed shape. When PersistentClose is set,
				' the shape is closed already.
				If _PersistentClose = False And lvPointIdx = 0 Then
					lvClose = True
				End If
			End If

			Dim lvLocalCrvList As List(Of Point3d) = New List(Of Point3d)
			For i As Integer = 0 To _ThisCurvePoints.Count - 1
				lvLocalCrvList.Add(_ThisCurvePoints(i))
			Next

			' Example: with two stored points and a free cursor, three points give a spline. With
			' the cursor on point 1, the two points give a line.
			If lvAddPoint = True Then lvLocalCrvList.Add(e.Point)

			' Closing appends a copy of the first point. CreateCurve then sees start and end
			' coincide and takes its closed branch.
			If lvClose = True And lvLocalCrvList.Count > 2 Then
				lvLocalCrvList.Add(lvLocalCrvList(0))
			End If

			_ThisCurve = CreateCurve(lvLocalCrvList)


		Catch ex As Exception
			 
		End Try

		MyBase.OnMouseMove(e)
	End Sub

	Protected Overrides Sub OnDynamicDraw(e As Rhino.Input.Custom.GetPointDrawEventArgs)
		Try
			' The switch to parallel projection is repeated on every redraw, in case the view
			' changed meanwhile.
			If RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.IsParallelProjection = False Then
				RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.ChangeToParallelProjection(True)
			End If

			e.Display.DrawPoint(_CurrentPoint, ApplicationSettings.AppearanceSettings.TrackingColor)
			For i As Integer = 0 To _ThisCurvePoints.Count - 1
				e.Display.DrawPoint(_ThisCurvePoints(i), ApplicationSettings.AppearanceSettings.TrackingColor)
			Next
			If _ThisCurve IsNot Nothing Then
				If _ThisCurve.IsValid Then
					e.Display.DrawCurve(_ThisCurve, ApplicationSettings.AppearanceSettings.TrackingColor)
				End If
			End If
		Catch ex As Exception
			 
		End Try
		MyBase.OnDynamicDraw(e)
	End Sub


	Public Property PersistentClose() As Boolean
		Get
			Return _PersistentClose
		End Get
		Set(value As Boolean)
			_PersistentClose = value
		End Set
	End Property

	Public ReadOnly Property UserClosed() As Boolean
		Get
			Return _UserClosed
		End Get
	End Property

	''' <summary>
	''' Calls Curve(), so it also rebuilds _ThisCurve. It is True only for a valid curve built from
	''' at least one stored point.
	''' </summary>
	Public Function IsValid() As Boolean
		Try
			Dim lvCrv As Curve = Curve()
			If lvCrv Is Nothing Then Exit Try
			If lvCrv.IsValid = False Then Exit Try
			Dim lvPts As List(Of Point3d) = Points()
			If lvPts Is Nothing Then Exit Try
			If lvPts.Count = 0 Then Exit Try

			Return True
		Catch ex As Exception
			 
		End Try
		Return False
	End Function

	Public Function Curve() As Curve
		Try
			Dim lvLocalCrvList As List(Of Point3d) = New List(Of Point3d)
			For i As Integer = 0 To _ThisCurvePoints.Count - 1
				lvLocalCrvList.Add(_ThisCurvePoints(i))
			Next

			If (_UserClosed = True Or _PersistentClose = True) And lvLocalCrvList.Count > 2 Then
				lvLocalCrvList.Add(lvLocalCrvList(0))
			End If

			_ThisCurve = CreateCurve(lvLocalCrvList)
			Return _ThisCurve
		Catch ex As Exception
			 
		End Try
		Return Nothing
	End Function

	Public Function Points() As List(Of Point3d)
		Return _ThisCurvePoints
	End Function

	''' <summary>
	''' Returns False when the cursor is on any point but the first, or on the first with two or
	''' fewer points stored. Example: with three points stored and the cursor on point 0,
	''' _UserClosed becomes True, nothing is added, and the result is True.
	''' </summary>
	Public Function AddPoint(ByVal ivPt As Point3d) As Boolean
		Try
			If ivPt.IsValid Then

				Dim lvIsOnIdx As Integer = IsCursorOnPoint(_CurrentPoint)

				If lvIsOnIdx > 0 Then 
				ElseIf lvIsOnIdx = 0 And _ThisCurvePoints.Count <= 2 Then 
				Else
					If lvIsOnIdx = 0 And _ThisCurvePoints.Count > 2 Then
						_UserClosed = True
					End If

					If _UserClosed = False Then
						_ThisCurvePoints.Add(ivPt)
					End If

					Return True
				End If

			End If
		Catch ex As Exception
			 
		End Try

		Return False
	End Function

	Public Function RemoveLastPoint() As Boolean
		Try
			' Returns False on an empty list.
			If _ThisCurvePoints.Count > 0 Then
				Return _ThisCurvePoints.Remove(_ThisCurvePoints(_ThisCurvePoints.Count - 1))
			End If
		Catch ex As Exception
			 
		End Try

		Return False
	End Function

	Private Sub InitializeMe()
		' On Error Resume Next lets the reset go on even when no view is active.
		On Error Resume Next
		_PersistentClose = False
		_UserClosed = False

		If RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.IsParallelProjection = False Then
			RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.ChangeToParallelProjection(True)
		End If

		_CurrentPoint = Point3d.Unset
		_ThisCurve = Nothing
		_ThisCurvePoints = New List(Of Point3d)
		_Tolerance = cDefaultTolerance
		_ActiveView = Nothing
		_CPlane = Plane.Unset
	End Sub

	''' <summary>
	''' Gives Nothing for fewer than two points and a NURBS line for two. For three or more it gives
	''' a closed spline when the ends lie within _Tolerance, otherwise a degree-3 curve through the
	''' points with chord-length knots.
	''' </summary>
	Private Function CreateCurve(ByVal ivCrvList As List(Of Point3d)) As Curve
		Try
			If ivCrvList.Count = 2 Then
				Dim lvLine As Line = New Line(ivCrvList(0), ivCrvList(1))
				Return lvLine.ToNurbsCurve()
			End If
			If ivCrvList.Count >= 3 Then
				If ivCrvList(0).DistanceTo(ivCrvList(ivCrvList.Count - 1)) < _Tolerance Then
					Return lib_Curve.ClosedSpline(ivCrvList, _Tolerance)
				Else
					Return Rhino.Geometry.Curve.CreateInterpolatedCurve(ivCrvList, 3, CurveKnotStyle.Chord)
				End If

			End If
		Catch ex As Exception
			 
		End Try

		Return Nothing
	End Function

	Private Function IsCursorOnPoint(ByVal ivEvalPt As Point3d) As Integer
		Try

			Dim lvFactor As Double
			' lvFactor converts world length to screen pixels at ivEvalPt. Each distance is turned
			' into an Integer before it is compared with the pickbox radius.
			Call RhinoDoc.ActiveDoc.Views.ActiveView.MainViewport.GetWorldToScreenScale(ivEvalPt, lvFactor)
			Dim lvXform_WorldToPlane As Transform = Rhino.Geometry.Transform.PlaneToPlane(_CPlane, Plane.WorldXY)
			Dim lvXform_PlaneToWorld As Transform = Rhino.Geometry.Transform.PlaneToPlane(Plane.WorldXY, _CPlane)

			' The first index in range is returned, so the lower index wins when points overlap on
			' screen.
			For i As Integer = 0 To _ThisCurvePoints.Count - 1
				Dim lvD As Double = ivEvalPt.DistanceTo(_ThisCurvePoints(i))
				Dim lvDS As Integer = lvD * lvFactor
				If lvDS < ApplicationSettings.ModelAidSettings.MousePickboxRadius Then
					Return i
				End If
			Next

		Catch ex As Exception
			 
		End Try
		Return -1
	End Function

End Class
