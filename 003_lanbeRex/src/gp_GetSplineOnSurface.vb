' A point getter that snaps each pick onto given breps, surfaces and meshes by projecting it along
' the view direction. Each pick is stored with that direction as an XYZIJKD. The constructor
' splits the objects into a brep list (surfaces converted) and a mesh list, and builds their joint
' bounding box. Mouse moves preview a plain spline through the snapped points. Curve() instead
' sweeps that spline and intersects the sweep with the breps, widening the sweep until a matching
' curve appears. _IsBusy keeps CreateCurve from running twice at once, and AddPoint uses the view
' plane and cursor point from the last mouse move.
Imports Rhino
Imports Rhino.Input.Custom
Imports Rhino.DocObjects
Imports Rhino.Geometry
Imports Rhino.Display
Imports Rhino.UI

Public NotInheritable Class gp_GetSplineOnSurface : Inherits GetPoint
	Private _CurrentPoint As Point3d
	Private _ThisCurve As Curve
	''' <summary>
	''' Each entry pairs a snapped location with the view Z axis at pick time. OnDynamicDraw draws
	''' that axis as an arrow.
	''' </summary>
	Private _ThisCurvePoints As List(Of XYZIJKD)
	Private _Tolerance As Double
	Private _ToleranceAngle As Double

	Private _ActiveView As RhinoView
	Private _ViewPlane As Plane
	Private _3DObjs_Breps As List(Of Rhino.Geometry.Brep)
	Private _3DObjs_Meshes As List(Of Rhino.Geometry.Mesh)
	Private _3DObjs_GeoBase As List(Of Rhino.Geometry.GeometryBase)
	''' <summary>
	''' Union of every input object's bounding box. Its diagonal sets the sweep sizes in
	''' CreateCurve.
	''' </summary>
	Private _3DObjs_BBox As BoundingBox
	Private _PersistentClose As Boolean
	Private _UserClosed As Boolean
	''' <summary>
	''' While True, any CreateCurve call returns Nothing at once, so previews are skipped during a
	''' final computation.
	''' </summary>
	Private _IsBusy As Boolean = False

	''' <summary>
	''' InitializeMe must run first: it creates the lists filled here and sets defaults that the
	''' arguments then replace. Objects of other types still add to _3DObjs_GeoBase and the box, but
	''' to neither the brep nor the mesh list.
	''' </summary>
	Public Sub New(ByVal iv3dObjs As List(Of RhinoObject), ByVal ivTolerance As Double, ivToleranceAngle As Double)
		Try
			InitializeMe()
			_Tolerance = ivTolerance
			_ToleranceAngle = ivToleranceAngle

			If iv3dObjs IsNot Nothing Then
				For i As Integer = 0 To iv3dObjs.Count - 1
					_3DObjs_GeoBase.Add(iv3dObjs(i).Geometry)
					If iv3dObjs(i).ObjectType = ObjectType.Brep Then
						_3DObjs_Breps.Add(lib_Cast.Brep(iv3dObjs(i)))
					ElseIf iv3dObjs(i).ObjectType = ObjectType.Surface Then
						Dim lvSrf As Rhino.Geometry.Surface = lib_Cast.Surface(iv3dObjs(i))
						_3DObjs_Breps.Add(lvSrf.ToBrep())
					ElseIf iv3dObjs(i).ObjectType = ObjectType.Mesh Then
						_3DObjs_Meshes.Add(lib_Cast.Mesh(iv3dObjs(i)))
					End If
					' The first object starts the box from Unset, and each later box is merged in
					' with Union.
					If _3DObjs_BBox.IsValid = False Then
						_3DObjs_BBox = iv3dObjs(i).Geometry.GetBoundingBox(True)
					Else
						Dim BBox As New BoundingBox
						BBox = iv3dObjs(i).Geometry.GetBoundingBox(True)
						_3DObjs_BBox.Union(BBox)
					End If

				Next
			End If
		Catch ex As Exception
			 
		End Try
	End Sub


	Protected Overrides Sub OnMouseMove(e As Rhino.Input.Custom.GetPointMouseEventArgs)
		Try
			_ActiveView = RhinoDoc.ActiveDoc.Views.ActiveView
			_ViewPlane = New Plane(_ActiveView.ActiveViewport.CameraLocation, _ActiveView.ActiveViewport.CameraDirection)

			' Gives Point3d.Unset when the cursor projects onto no object. Every later step then
			' works with that Unset point.
			_CurrentPoint = ProjectToObjects(e.Point, _ViewPlane)

			Dim lvAddPoint As Boolean = True
			Dim lvClose As Boolean = _PersistentClose
			Dim lvPointIdx As Integer = IsCursorOnPoint(_CurrentPoint)
			If lvPointIdx >= 0 Then
				lvAddPoint = False
				If _PersistentClose = False And lvPointIdx = 0 Then
					lvClose = True
				End If
			End If

			Dim lvLocalCrvList As List(Of XYZIJKD) = New List(Of XYZIJKD)
			For i As Integer = 0 To _ThisCurvePoints.Count - 1
				lvLocalCrvList.Add(_ThisCurvePoints(i))
			Next

			' The preview point carries the current view direction, as points added by AddPoint
			' do.
			If lvAddPoint = True Then lvLocalCrvList.Add(New XYZIJKD(_CurrentPoint, _ViewPlane.ZAxis))

			If lvClose = True And lvLocalCrvList.Count > 2 Then
				lvLocalCrvList.Add(lvLocalCrvList(0))
			End If

			' False requests only the plain spline, without the sweep and intersection work.
			_ThisCurve = CreateCurve(lvLocalCrvList, False)

		Catch ex As Exception
			 
		End Try

		MyBase.OnMouseMove(e)
	End Sub

	Protected Overrides Sub OnDynamicDraw(e As Rhino.Input.Custom.GetPointDrawEventArgs)
		Try
			If RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.IsParallelProjection = False Then
				RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.ChangeToParallelProjection(True)
			End If

			e.Display.DrawPoint(_CurrentPoint, ApplicationSettings.AppearanceSettings.TrackingColor)

			For i As Integer = 0 To _ThisCurvePoints.Count - 1
				e.Display.DrawPoint(_ThisCurvePoints(i).Location.Point3d, ApplicationSettings.AppearanceSettings.TrackingColor)
				e.Display.DrawDirectionArrow(_ThisCurvePoints(i).Location.Point3d, _ThisCurvePoints(i).Direction.Vector3d, ApplicationSettings.AppearanceSettings.TrackingColor)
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

	Public Function IsValid() As Boolean
		Try
			Dim lvCrv As Curve = Curve()
			If lvCrv Is Nothing Then Exit Try
			If lvCrv.IsValid = False Then Exit Try
			Dim lvPts As List(Of XYZIJKD) = Points()
			If lvPts Is Nothing Then Exit Try
			If lvPts.Count = 0 Then Exit Try

			Return True
		Catch ex As Exception
			 
		End Try
		Return False
	End Function

	''' <summary>
	''' The last snapped cursor point, or Unset when no object was hit.
	''' </summary>
	Public Function Point() As Point3d
		Return _CurrentPoint
	End Function

	Public Function Curve() As Curve
		Try
			Dim lvLocalCrvList As List(Of XYZIJKD) = New List(Of XYZIJKD)
			For i As Integer = 0 To _ThisCurvePoints.Count - 1
				lvLocalCrvList.Add(_ThisCurvePoints(i))
			Next

			If (_UserClosed = True Or _PersistentClose = True) And lvLocalCrvList.Count > 2 Then
				lvLocalCrvList.Add(lvLocalCrvList(0))
			End If

			' True runs the sweep and intersection path in CreateCurve. The result is then a curve
			' on the breps, or Nothing.
			_ThisCurve = CreateCurve(lvLocalCrvList, True)
			Return _ThisCurve
		Catch ex As Exception
			 
		End Try
		Return Nothing
	End Function

	Public Function Points() As List(Of XYZIJKD)
		Return _ThisCurvePoints
	End Function

	Public Function AddPoint(ByVal ivPt As Point3d) As Boolean
		Try
			If ivPt.IsValid Then
				Dim lvIsOnIdx As Integer = IsCursorOnPoint(_CurrentPoint)
				' Same rules as the plain getter: a hit on a later point, or on the first point
				' with two or fewer stored, is refused. A valid hit on the first point closes
				' instead of adding.
				If lvIsOnIdx > 0 Then Return False
				If lvIsOnIdx = 0 And _ThisCurvePoints.Count <= 2 Then Return False
				If lvIsOnIdx = 0 And _ThisCurvePoints.Count > 2 Then
					_UserClosed = True
				End If

				If _UserClosed = False Then
					' ivPt is stored with _ViewPlane.ZAxis as left by the last OnMouseMove.
					_ThisCurvePoints.Add(New XYZIJKD(ivPt, _ViewPlane.ZAxis))
				End If

				Return True
			End If
		Catch ex As Exception
			 
		End Try

		Return False
	End Function


	Public Function RemoveLastPoint() As Boolean
		Try
			If _ThisCurvePoints.Count > 0 Then
				Return _ThisCurvePoints.Remove(_ThisCurvePoints(_ThisCurvePoints.Count - 1))
			End If
		Catch ex As Exception
			 
		End Try

		Return False
	End Function

	Private Sub InitializeMe()
		On Error Resume Next
		_PersistentClose = False
		_UserClosed = False

		If RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.IsParallelProjection = False Then
			RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.ChangeToParallelProjection(True)
		End If

		_CurrentPoint = Point3d.Unset
		_ThisCurve = Nothing
		_ThisCurvePoints = New List(Of XYZIJKD)
		_Tolerance = cDefaultTolerance
		_ToleranceAngle = cDefaultToleranceAngle
		_ActiveView = Nothing
		_ViewPlane = Plane.Unset

		_3DObjs_Breps = New List(Of Brep)
		_3DObjs_Meshes = New List(Of Mesh)
		_3DObjs_GeoBase = New List(Of GeometryBase)
		_3DObjs_BBox = BoundingBox.Unset
	End Sub

	''' <summary>
	''' Casts ivPoint along the plane normal (the camera direction) onto all breps and meshes. From
	''' the hits it keeps the one with the smallest ivPlane.DistanceTo value, which is the one
	''' nearest the camera side. With no hit it returns Point3d.Unset.
	''' </summary>
	Friend Function ProjectToObjects(ByVal ivPoint As Point3d, ByVal ivPlane As Plane) As Point3d
		Try
			Dim lvPtList As List(Of Point3d) = New List(Of Point3d)
			Dim lvOut As Point3d = Point3d.Unset

			Dim lvPointsToProject As Point3d() = New Point3d() {ivPoint}
			Dim lvPrjPtOn As Point3d() = Intersect.Intersection.ProjectPointsToBreps(_3DObjs_Breps, lvPointsToProject, ivPlane.Normal, _Tolerance)
			Dim lvPrjPtOn2 As Point3d() = Intersect.Intersection.ProjectPointsToMeshes(_3DObjs_Meshes, lvPointsToProject, ivPlane.Normal, _Tolerance)

			If lvPrjPtOn IsNot Nothing Then
				If lvPrjPtOn.Length > 0 Then
					For pp As Integer = 0 To lvPrjPtOn.Length - 1
						lvPtList.Add(lvPrjPtOn(pp))
					Next
				End If
			End If
			If lvPrjPtOn2 IsNot Nothing Then
				If lvPrjPtOn2.Length > 0 Then
					For pp As Integer = 0 To lvPrjPtOn2.Length - 1
						lvPtList.Add(lvPrjPtOn2(pp))
					Next
				End If
			End If

			If lvPtList.Count > 0 Then
				Dim lvMinDist As Double = Double.MaxValue
				Dim lvBestPt As Point3d = Point3d.Unset
				For pp As Integer = 0 To lvPtList.Count - 1
					Dim lvVal As Double = ivPlane.DistanceTo(lvPtList(pp))
					If lvMinDist > lvVal Then
						lvBestPt = New Point3d(lvPtList(pp))
						lvMinDist = lvVal
					End If
				Next
				If lvBestPt.IsValid = True Then
					lvOut = New Point3d(lvBestPt)
				End If
			End If

			Return lvOut

		Catch ex As Exception
			 
		End Try

		Return Point3d.Unset
	End Function


	Private Function CreateCurve(ByVal ivCrvList As List(Of XYZIJKD), ByVal ivFinalCurve As Boolean) As Curve
		Try
			' The flag is set here and cleared before every return. An exception also ends at the
			' clear near the end.
			If _IsBusy Then Return Nothing
			_IsBusy = True

			Dim lvCrvSpline As Curve = Nothing
			Dim lvPtList As List(Of Point3d) = New List(Of Point3d)
			For i As Integer = 0 To ivCrvList.Count - 1
				lvPtList.Add(ivCrvList(i).Location.Point3d)
			Next

			' Two points give a straight line at once, with no projection onto the objects, even
			' for the final curve.
			If lvPtList.Count = 2 Then
				Dim lvLine As Line = New Line(lvPtList(0), lvPtList(1))
				_IsBusy = False
				Return lvLine.ToNurbsCurve()
			End If

			If lvPtList.Count >= 3 Then
				If lvPtList(0).DistanceTo(lvPtList(lvPtList.Count - 1)) < _Tolerance Then
					lvCrvSpline = lib_Curve.ClosedSpline(lvPtList, _Tolerance)
				Else
					lvCrvSpline = Rhino.Geometry.Curve.CreateInterpolatedCurve(lvPtList, 3, CurveKnotStyle.Chord)
				End If
				If ivFinalCurve = False Then
					_IsBusy = False
					Return lvCrvSpline
				Else
					' The sweep starts at a tenth of the box diagonal and grows by that step after
					' each failed try. Example: a diagonal of 100 tries 10, 20, and so on up to
					' 100, at most ten sweeps, before it stops.
					Dim lvBasePrec As Double = _3DObjs_BBox.Diagonal.Length / 10
					Dim lvExSpl As exSpline
					Dim lvBrepSwep As Brep

					Dim lvIntCrvs As List(Of Curve)
					Dim lvCrvList As Curve()
					Dim lvBestCrv As Curve

					Dim lvCorrect As Boolean

					Do
						lvExSpl = New exSpline(ivCrvList, lvCrvSpline)
						lvBrepSwep = lib_Brep.SweepNormal_FromExSpline(lvExSpl, lvBasePrec, _Tolerance)

						lvIntCrvs = New List(Of Curve)
						' Only the brep list is intersected, so meshes never add candidate curves
						' here.
						For i As Integer = 0 To _3DObjs_Breps.Count - 1
							Dim lvCurves As Curve() = Nothing
							Dim lvPoints As Point3d() = Nothing
							lvCorrect = Intersect.Intersection.BrepBrep(lvBrepSwep, _3DObjs_Breps(i), _Tolerance, lvCurves, lvPoints)
							If lvCorrect And lvCurves IsNot Nothing AndAlso lvCurves.Length > 0 Then
								For j As Integer = 0 To lvCurves.Length - 1
									lvIntCrvs.Add(lvCurves(j))
								Next
							End If
						Next

						' Joining makes whole candidates. The one kept must match the spline's
						' open or closed state and have the length closest to the spline's.
						lvCrvList = Rhino.Geometry.Curve.JoinCurves(lvIntCrvs, _Tolerance)
						lvBestCrv = Nothing
						If lvCrvList IsNot Nothing AndAlso lvCrvList.Length > 0 Then
							For i As Integer = 0 To lvCrvList.Length - 1
								If lvCrvList(i).IsClosed = lvCrvSpline.IsClosed Then
									If lvBestCrv Is Nothing Then
										lvBestCrv = lvCrvList(i).DuplicateCurve
									Else
										Dim lvCandidateLengthDiff As Double = Math.Abs(lvCrvList(i).GetLength() - lvCrvSpline.GetLength())
										Dim lvBestLengthDiff As Double = Math.Abs(lvBestCrv.GetLength() - lvCrvSpline.GetLength())
										If lvBestLengthDiff > lvCandidateLengthDiff Then
											lvBestCrv = lvCrvList(i).DuplicateCurve
										End If
									End If
								End If
							Next
						End If

						' Stops once a candidate is found or the sweep size is no longer below the
						' diagonal.
						If Not (lvBestCrv Is Nothing And lvBasePrec < _3DObjs_BBox.Diagonal.Length) Then Exit Do
						lvBasePrec += (_3DObjs_BBox.Diagonal.Length / 10)

					Loop

					' With no candidate after the last sweep, control falls through to the end and
					' Nothing is returned.
					If lvBestCrv IsNot Nothing Then
						_IsBusy = False
						lvBestCrv.RemoveShortSegments(_Tolerance)
						Return lvBestCrv
					End If

				End If
			End If

		Catch ex As Exception
			 
		End Try

		_IsBusy = False
		Return Nothing
	End Function

	Private Function IsCursorOnPoint(ByVal ivEvalPt As Point3d) As Integer
		Try

			Dim lvFactor As Double
			' The pixel test works as in the plain getter. The first stored location within the
			' pickbox radius wins, and -1 means none is.
			Call RhinoDoc.ActiveDoc.Views.ActiveView.MainViewport.GetWorldToScreenScale(ivEvalPt, lvFactor)
			Dim lvXform_WorldToPlane As Transform = Rhino.Geometry.Transform.PlaneToPlane(_ViewPlane, Plane.WorldXY)
			Dim lvXform_PlaneToWorld As Transform = Rhino.Geometry.Transform.PlaneToPlane(Plane.WorldXY, _ViewPlane)

			For i As Integer = 0 To _ThisCurvePoints.Count - 1
				Dim lvD As Double = ivEvalPt.DistanceTo(_ThisCurvePoints(i).Location.Point3d)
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
