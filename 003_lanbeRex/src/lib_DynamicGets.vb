' Tests how close the cursor is to points or curves as they appear in a view. Each function maps
' its inputs from the given view plane into world XY, then projects them flat onto XY so depth
' along the view direction drops out, and compares them there. ClosestPoint_CursorCurve lifts the
' flat hit back onto the 3D curve. ClosestPoint_CursorPoints returns an index. The two snap tests
' turn the flat distance into pixels with the active viewport's scale and compare it with twice
' the pick box radius. On failure they return Unset, -1 or False.
Imports Rhino
Imports PlaneGeometry = Rhino.Geometry.Plane

Friend Class lib_DynamicGets

	Friend Shared Function ClosestPoint_CursorCurve(ivCursorLocation As Geometry.Point3d, ivCurve As Geometry.Curve, ivViewPlane As PlaneGeometry,
													ivTolerance As Double) As Geometry.Point3d
		Try
			' Works on a duplicate of the curve so the transforms below leave the caller's curve
			' unchanged.
			Dim crv = ivCurve.DuplicateCurve
			Dim cursorLoc = New Geometry.Point3d(ivCursorLocation)

			' Maps the view plane onto world XY, so the view normal becomes the Z axis.
			Dim xForm = Geometry.Transform.PlaneToPlane(ivViewPlane, PlaneGeometry.WorldXY)
			crv.Transform(xForm)
			cursorLoc.Transform(xForm)

			Dim crvProj = crv.DuplicateCurve
			Dim cursorLocProj = New Geometry.Point3d(cursorLoc)
			' Projecting onto world XY sets every Z to 0, leaving only the in-view position.
			xForm = Geometry.Transform.PlanarProjection(PlaneGeometry.WorldXY)
			crvProj.Transform(xForm)
			cursorLocProj.Transform(xForm)

			Dim tt As Double
			crvProj.ClosestPoint(cursorLocProj, tt)
			Dim closestPtProj = crvProj.PointAt(tt)

			Dim iBB = crv.GetBoundingBox(True)
			' A vertical line through the flat closest point runs over the curve's Z range plus
			' twice the tolerance at each end. For example, Z from -3 to 4 with tolerance 0.01
			' gives a line from -3.02 to 4.02. Intersecting it with the unflattened curve finds
			' the 3D spot behind the hit.
			Dim xLine = New Geometry.Line(New Geometry.Point3d(closestPtProj.X, closestPtProj.Y, iBB.Min.Z - ivTolerance * 2),
											New Geometry.Point3d(closestPtProj.X, closestPtProj.Y, iBB.Max.Z + ivTolerance * 2))
			Dim xInters = Geometry.Intersect.Intersection.CurveLine(crv, xLine, ivTolerance, ivTolerance)
			' Only one intersection is accepted. None, or several where the curve overlaps itself
			' in the view, falls through to Unset.
			If xInters IsNot Nothing AndAlso xInters.Count = 1 Then
				Dim closestPt_intersection = xInters(0).PointA
				xForm = Geometry.Transform.PlaneToPlane(PlaneGeometry.WorldXY, ivViewPlane)
				closestPt_intersection.Transform(xForm)

				' After mapping back to the view plane, ClosestPoint snaps the result exactly onto
				' the original curve.
				ivCurve.ClosestPoint(closestPt_intersection, tt)
				Return ivCurve.PointAt(tt)

			End If
		Catch ex As Exception

		End Try

		Return Geometry.Point3d.Unset
	End Function

	Friend Shared Function ClosestPoint_CursorPoints(ivCursorLocation As Geometry.Point3d, ivPoints As List(Of Geometry.Point3d), ivViewPlane As PlaneGeometry, ivTolerance As Double) As Integer
		Try
			Dim pts = New List(Of Geometry.Point3d)
			For i = 0 To ivPoints.Count - 1
				pts.Add(New Geometry.Point3d(ivPoints(i)))
			Next

			Dim cursorLoc = New Geometry.Point3d(ivCursorLocation)
			Dim xForm = Geometry.Transform.PlaneToPlane(ivViewPlane, PlaneGeometry.WorldXY)
			For i = 0 To pts.Count - 1
				Dim iPt = New Geometry.Point3d(pts(i))
				iPt.Transform(xForm)
				pts(i) = New Geometry.Point3d(iPt)
			Next
			cursorLoc.Transform(xForm)

			Dim ptsProj = New List(Of Geometry.Point3d)
			For i = 0 To pts.Count - 1
				ptsProj.Add(New Geometry.Point3d(pts(i)))
			Next
			Dim cursorLocProj = New Geometry.Point3d(cursorLoc)
			xForm = Geometry.Transform.PlanarProjection(PlaneGeometry.WorldXY)
			For i = 0 To ptsProj.Count - 1
				Dim iPt = New Geometry.Point3d(ptsProj(i))
				iPt.Transform(xForm)
				ptsProj(i) = New Geometry.Point3d(iPt)
			Next
			cursorLocProj.Transform(xForm)

			' The strict comparison keeps the first index on ties. An empty list leaves the index
			' at -1.
			Dim iDist = Double.MaxValue
			Dim indexClosestPt = -1
			For i = 0 To ptsProj.Count - 1
				Dim xDist = cursorLocProj.DistanceTo(ptsProj(i))
				If iDist > xDist Then
					iDist = xDist
					indexClosestPt = i
				End If
			Next

			Return indexClosestPt

		Catch ex As Exception

		End Try
		Return -1
	End Function

	Friend Shared Function IsPointUnderSnapDistance(ivCursorLocation As Geometry.Point3d, ivPtToCheck As Geometry.Point3d, ivViewPlane As PlaneGeometry) As Boolean
		Try
			' Jumping to lb_Exit returns False.
			If Not ivCursorLocation.IsValid Then GoTo lb_Exit
			If Not ivPtToCheck.IsValid Then GoTo lb_Exit
			If Not ivViewPlane.IsValid Then GoTo lb_Exit

			Dim ptToCheck = New Geometry.Point3d(ivPtToCheck)
			Dim cursorLoc = New Geometry.Point3d(ivCursorLocation)
			Dim xForm = Geometry.Transform.PlaneToPlane(ivViewPlane, PlaneGeometry.WorldXY)
			ptToCheck.Transform(xForm)
			cursorLoc.Transform(xForm)
			Dim ptToCheckProj = New Geometry.Point3d(ptToCheck)
			Dim cursorLocProj = New Geometry.Point3d(cursorLoc)
			xForm = Geometry.Transform.PlanarProjection(PlaneGeometry.WorldXY)
			ptToCheckProj.Transform(xForm)
			cursorLocProj.Transform(xForm)

			' Calculate World Distance
			Dim worldToScreenDist As Double
			' The scale is measured at the cursor in the active view's main viewport, not from
			' ivViewPlane. With no active document or view, the exception path returns False.
			RhinoDoc.ActiveDoc.Views.ActiveView.MainViewport.GetWorldToScreenScale(ivCursorLocation, worldToScreenDist)
			Dim iDistance = ptToCheckProj.DistanceTo(cursorLocProj)
			' CInt rounds to whole pixels. For example, 0.5 world units at 20 pixels per unit is
			' 10 pixels, and with a pick box radius of 7 the limit is 14, so this returns True.
			Dim screenDist = CInt(iDistance * worldToScreenDist)
			If screenDist < Rhino.ApplicationSettings.ModelAidSettings.MousePickboxRadius * 2 Then
				Return True
			End If

		Catch ex As Exception

		End Try
lb_Exit:

		Return False
	End Function

	Friend Shared Function IsCurveUnderSnapDistance(ivCursorLocation As Geometry.Point3d, ivCrvToCheck As Geometry.Curve, ivViewPlane As PlaneGeometry) As Boolean
		Try
			If Not ivCursorLocation.IsValid Then Return False
			If ivCrvToCheck Is Nothing Then Return False
			If Not ivViewPlane.IsValid Then Return False

			Dim crv = ivCrvToCheck.DuplicateCurve
			Dim cursorLoc = New Geometry.Point3d(ivCursorLocation)
			Dim xForm = Geometry.Transform.PlaneToPlane(ivViewPlane, PlaneGeometry.WorldXY)
			crv.Transform(xForm)
			cursorLoc.Transform(xForm)
			Dim crvProj = crv.DuplicateCurve
			Dim cursorLocProj = New Geometry.Point3d(cursorLoc)
			xForm = Geometry.Transform.PlanarProjection(PlaneGeometry.WorldXY)
			crvProj.Transform(xForm)
			cursorLocProj.Transform(xForm)
			Dim tt As Double
			crvProj.ClosestPoint(cursorLocProj, tt)
			' Both pt and the cursor are flat, so the distance ignores depth along the view.
			Dim pt = crvProj.PointAt(tt)

			' Calculate World Distance
			Dim worldToScreenDist As Double
			RhinoDoc.ActiveDoc.Views.ActiveView.MainViewport.GetWorldToScreenScale(ivCursorLocation, worldToScreenDist)
			Dim iDistance = pt.DistanceTo(cursorLocProj)
			Dim screenDist = CInt(iDistance * worldToScreenDist)
			If screenDist < Rhino.ApplicationSettings.ModelAidSettings.MousePickboxRadius * 2 Then
				Return True
			End If

		Catch ex As Exception

		End Try

		Return False
	End Function


End Class
