' Shared curve helpers for Rhino geometry. They fit a plane to a curve, intersect an axis-aligned
' line through a point with a curve, order cross sections along one or two rails, join curves
' whose ends touch and whose tangents align, and build a closed cubic spline through points. Every
' function wraps its work in Try/Catch and returns Nothing, False or Plane.Unset on bad input or
' failure, so callers must test the result. Several functions change their arguments in place. The
' array, Brep-edge and XYZIJKD overloads convert their input and delegate to the list versions.
Option Explicit On
Option Infer Off
Option Strict On

Imports Rhino
Imports Rhino.Commands
Imports Rhino.DocObjects
Imports Rhino.Geometry
Imports Rhino.Input
Imports Rhino.Input.Custom
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows.Forms
Imports torleRex
Imports Rh = Rhino
Imports Rg = Rhino.Geometry
Public NotInheritable Class lib_Curve

  ''' <summary>
  ''' Returns the plane the curve lies in within ivTolerance. If TryGetPlane fails, it builds a
  ''' plane through three curve points instead: division points for a closed curve, or start, end
  ''' and lib_GeoMath.MidPoint for an open one. Straight polylines are rejected first because all
  ''' their points are collinear. Returns Plane.Unset when the input is invalid or the resulting
  ''' plane is not valid, e.g. when the three fallback points are collinear.
  ''' </summary>
  Public Shared Function Plane(ByVal ivCrv As Geometry.Curve, ByVal ivTolerance As Double) As Geometry.Plane
    Try
      If ivCrv Is Nothing Then Exit Try
      If ivCrv.IsValid = False Then Exit Try
      If ivTolerance <= 0 Then Exit Try

      Dim vOtherPoint As Geometry.Point3d
      Dim vCrvPts() As Geometry.Point3d = Nothing
      Dim vPlane As Geometry.Plane = Geometry.Plane.Unset

      'Check
      If ivCrv.IsPolyline = True Then
        If ivCrv.IsLinear() = True Then
          Exit Try '<-- Cannot compute
        End If
      End If

      If ivCrv.TryGetPlane(vPlane, ivTolerance) = False Then
        If ivCrv.IsClosed = True Then
          ' Splits the closed curve into three equal-length segments, and the first three division
          ' points define the fallback plane.
          ivCrv.DivideByCount(3, True, vCrvPts)
          vPlane = New Geometry.Plane(vCrvPts(0), vCrvPts(1), vCrvPts(2))
        Else
          vOtherPoint = lib_GeoMath.MidPoint(ivCrv)
          vPlane = New Geometry.Plane(ivCrv.PointAtStart, ivCrv.PointAtEnd, vOtherPoint)
        End If
      End If

      If vPlane.IsValid = True Then Return vPlane

    Catch ex As Exception
      lib_Message.ErrMsgBox(ex)
    End Try
    Return Geometry.Plane.Unset
  End Function
  ''' <summary>
  ''' Intersects a straight line through ivPoint, parallel to the chosen world axis, with the curve
  ''' and returns the hit points. With ivGetClosest only the hit nearest ivPoint is kept. The line
  ''' spans the curve's bounding box along that axis plus 10 units on each side. For axis X and a
  ''' box from X=2 to X=8, the line runs from X=-8 to X=18 at ivPoint's Y and Z. Returns an empty
  ''' list when nothing is hit and Nothing on invalid input or error.
  ''' </summary>
  Public Shared Function ExtendToIntersect(ivCrv As Geometry.Curve,
                                           ivPoint As Geometry.Point3d,
                                           ivAxis As eAxisDirection,
                                           ivGetClosest As Boolean,
                                           Optional optProjectionPlane As Geometry.Plane = Nothing) As List(Of Geometry.Point3d)
    Try
      If ivCrv Is Nothing Then Exit Try
      If ivCrv.IsValid = False Then Exit Try
      If ivPoint.IsValid = False Then Exit Try
      If ivAxis = eAxisDirection.Unset Then Exit Try

      Dim vClosestPoint As Geometry.Point3d
      Dim vPts As New List(Of Geometry.Point3d)
      Dim vLine As Geometry.Line = Nothing
      ' Works on a copy so the optional projection below does not change the caller's curve.
      Dim vCrv As Geometry.Curve = ivCrv.DuplicateCurve()

      Dim vBB As Geometry.BoundingBox = ivCrv.GetBoundingBox(True)
      If ivAxis = eAxisDirection.X Then
        vLine = New Geometry.Line(New Geometry.Point3d(vBB.Min.X - 10.0, ivPoint.Y, ivPoint.Z),
                                  New Geometry.Point3d(vBB.Max.X + 10.0, ivPoint.Y, ivPoint.Z))
      ElseIf ivAxis = eAxisDirection.Y Then
        vLine = New Geometry.Line(New Geometry.Point3d(ivPoint.X, vBB.Min.Y - 10.0, ivPoint.Z),
                                  New Geometry.Point3d(ivPoint.X, vBB.Max.Y + 10.0, ivPoint.Z))
      Else '<-- Z
        vLine = New Geometry.Line(New Geometry.Point3d(ivPoint.X, ivPoint.Y, vBB.Min.Z - 10.0),
                                  New Geometry.Point3d(ivPoint.X, ivPoint.Y, vBB.Max.Z + 10.0))
      End If

      Dim vCrvsIntersections As Geometry.Intersect.CurveIntersections

      ' When a projection plane other than the default value is passed, both the copied curve and
      ' the line are flattened onto it, so the intersection is found in that plane rather than in
      ' 3D.
      If optProjectionPlane <> Nothing Then
        Dim vTp As Rg.Transform
        vTp = Rg.Transform.PlanarProjection(optProjectionPlane)
        vCrv.Transform(vTp)
        vLine.Transform(vTp)
      End If

      ' Both intersection tolerances come from the active document's absolute tolerance, so an
      ' open document is required.
      vCrvsIntersections =
      Rhino.Geometry.Intersect.Intersection.CurveCurve(vLine.ToNurbsCurve, vCrv, Rh.RhinoDoc.ActiveDoc.ModelAbsoluteTolerance, Rh.RhinoDoc.ActiveDoc.ModelAbsoluteTolerance)


      vPts = New List(Of Geometry.Point3d)
      For i As Integer = 0 To vCrvsIntersections.Count - 1
        ' PointA is the hit on the first argument, the line, which lies on the projected geometry
        ' when a projection plane was used.
        vPts.Add(vCrvsIntersections(i).PointA)
      Next

      If vPts.Count = 0 Then Return vPts
      If ivGetClosest = False Then Return vPts

      ' Linear scan for the hit nearest the unprojected ivPoint. Because the comparison is strict,
      ' the first of equally near hits wins.
      Dim vDistance As Double = Double.MaxValue
      Dim vIndex As Integer = 0
      For i As Integer = 0 To vPts.Count - 1
        Dim distance As Double = ivPoint.DistanceTo(vPts(i))
        If distance < vDistance Then
          vDistance = distance
          vIndex = i
        End If
      Next

      vClosestPoint = New Geometry.Point3d(vPts(vIndex))
      vPts.Clear()
      vPts.Add(vClosestPoint)

      Return vPts

    Catch ex As Exception
    End Try
    Return Nothing
  End Function
  ''' <summary>
  ''' Orients each cross section so its start lies nearer iovRail1 than its end, then moves the rail
  ''' seams to the first section. It returns the sections sorted by arc length along iovRail1 from
  ''' the rail's start. Curves in ivCrvList are reversed in place and the rails are modified through
  ''' ByRef, so the caller's objects change. Returns Nothing for an empty list or on error.
  ''' </summary>
  Public Shared Function OrderCrossSectionsAndRails(ivCrvList As List(Of Curve), ByRef iovRail1 As Curve, Optional ByRef optRail2 As Curve = Nothing) As List(Of Curve)
    Try
      If ivCrvList.Count = 0 Then Exit Try

      Dim vClosestDomainT1 As Double
      Dim vClosestDomainT2 As Double

      Dim vClosestPoint As Point3d

      For i As Integer = 0 To ivCrvList.Count - 1
        iovRail1.ClosestPoint(ivCrvList(i).PointAtStart, vClosestDomainT1)
        vClosestPoint = iovRail1.PointAt(vClosestDomainT1)

        Dim start_point_distance As Double = vClosestPoint.DistanceTo(ivCrvList(i).PointAtStart)

        iovRail1.ClosestPoint(ivCrvList(i).PointAtEnd, vClosestDomainT2)
        vClosestPoint = iovRail1.PointAt(vClosestDomainT2)

        Dim end_point_distance As Double = vClosestPoint.DistanceTo(ivCrvList(i).PointAtEnd)

        ' Example: if the start is 5 units from the rail and the end is 0.2 units away, the
        ' section is reversed so its start now touches rail 1.
        If start_point_distance > end_point_distance Then ivCrvList(i).Reverse()
      Next

      ' Moving the seam of a closed rail to the first section's start makes the rail begin there,
      ' so the arc lengths below are measured from section 0.
      iovRail1.ClosestPoint(ivCrvList(0).PointAtStart, vClosestDomainT1)
      iovRail1.ChangeClosedCurveSeam(vClosestDomainT1)

      If optRail2 IsNot Nothing Then
        ' The second rail gets its seam at the first section's end, the end farther from rail 1.
        ' It is reversed if its orientation in world XY differs from rail 1, so both rails run the
        ' same way.
        optRail2.ClosestPoint(ivCrvList(0).PointAtEnd, vClosestDomainT1)
        optRail2.ChangeClosedCurveSeam(vClosestDomainT1)
        If iovRail1.ClosedCurveOrientation(Rhino.Geometry.Plane.WorldXY) <> optRail2.ClosedCurveOrientation(Rhino.Geometry.Plane.WorldXY) Then optRail2.Reverse()
      End If

      Dim vDistances As List(Of Double) = New List(Of Double)()
      ' vClosestDomainT1 becomes the rail's start parameter, and each section's start parameter
      ' gives an arc length from there. Example: sections at 30, 5 and 12 units are returned in
      ' the order 5, 12, 30.
      iovRail1.ClosestPoint(iovRail1.PointAtStart, vClosestDomainT1)
      For i As Integer = 0 To ivCrvList.Count - 1
        iovRail1.ClosestPoint(ivCrvList(i).PointAtStart, vClosestDomainT2)
        Dim distance As Double = iovRail1.GetLength(New Interval(vClosestDomainT1, vClosestDomainT2))
        vDistances.Add(distance)
      Next

      Dim vCrvSorted As List(Of Curve) = New List(Of Curve)()

      ' Selection sort. It repeatedly takes the smallest remaining distance and marks it used with
      ' Double.MaxValue. The loop ends once every entry is MaxValue, since none is then strictly
      ' below min.
      Do
        Dim min As Double = Double.MaxValue
        Dim minIndex As Integer = -1
        For i As Integer = 0 To vDistances.Count - 1
          If vDistances(i) < min Then
            min = vDistances(i)
            minIndex = i
          End If
        Next

        If minIndex = -1 Then Exit Do

        vCrvSorted.Add(ivCrvList(minIndex))
        vDistances(minIndex) = Double.MaxValue
      Loop

      Return vCrvSorted

    Catch ex As Exception
    End Try

    Return Nothing
  End Function
  ''' <summary>
  ''' Thin wrapper over Curve.ClosestPoints that fills the two ByRef points and returns False when
  ''' an exception occurs.
  ''' </summary>
  Public Shared Function CurveCurveClosestPoint(ivCrv As Geometry.Curve,
                                                ivOtherCrv As Geometry.Curve,
                                                ByRef iovPtOnCrv As Geometry.Point3d,
                                                ByRef iovPtOtherCrv As Geometry.Point3d) As Boolean

    Try
      Return ivCrv.ClosestPoints(ivOtherCrv,
                                 iovPtOnCrv,
                                 iovPtOtherCrv)
    Catch ex As Exception
    End Try

    Return False
  End Function


  ''' <summary>
  ''' Greedily joins pairs of curves whose ends lie within ivTolerance of each other and whose end
  ''' tangents are parallel within ivAngleTolerance, trying every start/end pairing. Each curve i
  ''' absorbs later matches: the joined curve replaces entry i, entry u becomes Nothing, and the
  ''' tangents are refreshed so later candidates are tested against the grown curve. The input list
  ''' is modified in place, and the result holds duplicates of the surviving entries. Exits with
  ''' Nothing if a join fails or yields more than one curve.
  ''' </summary>
  Public Shared Function JoinByContinuity(ivCrv As List(Of Geometry.Curve), ByVal ivTolerance As Double, ByVal ivAngleTolerance As Double) As List(Of Geometry.Curve)
    Try
      If ivCrv Is Nothing Then Exit Try
      If ivCrv.Count = 0 Then Exit Try
      If ivTolerance <= 0 Then Exit Try
      If ivAngleTolerance <= 0 Then Exit Try

      Dim vCheck As Boolean
      Dim vTanToTan As Boolean
      Dim vCurveToJoin As Geometry.Curve() = Nothing

      For i As Integer = 0 To ivCrv.Count - 1

        If ivCrv(i) IsNot Nothing Then

          Dim vTan_01_Start As Geometry.Vector3d = ivCrv(i).TangentAtStart
          Dim vTan_02_Start As Geometry.Vector3d = ivCrv(i).TangentAtEnd

          For u As Integer = i + 1 To ivCrv.Count - 1

            If ivCrv(u) IsNot Nothing Then
              vCheck = False
              'If Left, Right to Left and Right
              If ivCrv(i).PointAtStart.DistanceTo(ivCrv(u).PointAtStart) <= ivTolerance Then vCheck = True
              If vCheck = False Then
                If ivCrv(i).PointAtStart.DistanceTo(ivCrv(u).PointAtEnd) <= ivTolerance Then vCheck = True
              End If

              If vCheck = False Then
                If ivCrv(i).PointAtEnd.DistanceTo(ivCrv(u).PointAtStart) <= ivTolerance Then vCheck = True
              End If
              If vCheck = False Then
                If ivCrv(i).PointAtEnd.DistanceTo(ivCrv(u).PointAtEnd) <= ivTolerance Then vCheck = True
              End If

              If vCheck = True Then

                vTanToTan = False
                ' IsParallelTo returns 1 for same-direction vectors, so only that result counts as
                ' continuous here.
                If vTan_01_Start.IsParallelTo(ivCrv(u).TangentAtStart, ivAngleTolerance) = 1 Then vTanToTan = True

                If vTanToTan = False Then
                  If vTan_01_Start.IsParallelTo(ivCrv(u).TangentAtEnd, ivAngleTolerance) = 1 Then vTanToTan = True
                End If
                If vTanToTan = False Then
                  If vTan_02_Start.IsParallelTo(ivCrv(u).TangentAtStart, ivAngleTolerance) = 1 Then vTanToTan = True
                End If

                If vTanToTan = False Then
                  If vTan_02_Start.IsParallelTo(ivCrv(u).TangentAtEnd, ivAngleTolerance) = 1 Then vTanToTan = True
                End If

                If vTanToTan = True Then

                  Dim vCurveList As List(Of Geometry.Curve) = New List(Of Geometry.Curve)() From {ivCrv(i), ivCrv(u)}
                  vCurveToJoin = Geometry.Curve.JoinCurves(vCurveList, ivTolerance)
                  If vCurveToJoin Is Nothing Then Exit Try
                  If vCurveToJoin.Length <> 1 Then Exit Try

                  ivCrv(i) = vCurveToJoin(0).DuplicateCurve()
                  ivCrv(u) = Nothing
                  vTan_01_Start = ivCrv(i).TangentAtStart
                  vTan_02_Start = ivCrv(i).TangentAtEnd


                End If

              End If


            End If

          Next


        End If


      Next i

      Dim vOut As New List(Of Geometry.Curve)
      For i As Integer = 0 To ivCrv.Count - 1
        If ivCrv(i) IsNot Nothing Then vOut.Add(ivCrv(i).DuplicateCurve())
      Next

      Return vOut
    Catch ex As Exception

    End Try
    Return Nothing
  End Function
  ''' <summary>
  ''' Duplicates each Brep edge as a standalone curve, so the joining below works on copies and not
  ''' on the Brep's own edges.
  ''' </summary>
  Public Shared Function JoinByContinuity(ivCrv As Rg.Collections.BrepEdgeList, ByVal ivTolerance As Double, ByVal ivAngleTolerance As Double) As List(Of Geometry.Curve)

    Try

      If ivCrv Is Nothing Then Exit Try
      If ivCrv.Count = 0 Then Exit Try
      If ivTolerance <= 0 Then Exit Try
      If ivAngleTolerance <= 0 Then Exit Try

      Dim vOut As New List(Of Rg.Curve)
      For i As Integer = 0 To ivCrv.Count - 1
        vOut.Add(ivCrv(i).DuplicateCurve)
      Next

      Return JoinByContinuity(vOut, ivTolerance, ivAngleTolerance)


    Catch ex As Exception

    End Try
    Return Nothing
  End Function
  ''' <summary>
  ''' Copies the array references into a new list, so the array keeps its entries while the curves
  ''' themselves are passed unchanged to the list overload.
  ''' </summary>
  Public Shared Function JoinByContinuity(ivCrv As Curve(), ByVal ivTolerance As Double, ByVal ivAngleTolerance As Double) As List(Of Geometry.Curve)

    Try

      If ivCrv Is Nothing Then Exit Try
      If ivCrv.Length = 0 Then Exit Try
      If ivTolerance <= 0 Then Exit Try
      If ivAngleTolerance <= 0 Then Exit Try

      Dim vOut As New List(Of Rg.Curve)
      For i As Integer = 0 To ivCrv.Length - 1
        vOut.Add(ivCrv(i))
      Next

      Return JoinByContinuity(vOut, ivTolerance, ivAngleTolerance)


    Catch ex As Exception

    End Try
    Return Nothing
  End Function

  ''' <summary>
  ''' Builds a closed cubic interpolated curve through the points in two passes. A first spline
  ''' through a rotated copy of the points measures the tangent at the original first point. The
  ''' final spline through the original points, closed back to point 0, then uses that tangent at
  ''' both ends so the seam is smooth. A repeated closing point within ivTolerance is dropped first.
  ''' The caller's list is modified: its last point may be removed and point 0 is appended.
  ''' </summary>
  Public Shared Function ClosedSpline(ivPoints As List(Of Geometry.Point3d),
                                      ivTolerance As Double) As Geometry.Curve

    Try
      If ivPoints Is Nothing Then Exit Try
      If ivPoints.Count = 0 Then Exit Try
      If ivTolerance <= 0 Then Exit Try
      If ivPoints.Count <= 2 Then Return Nothing

      If ivPoints(0).DistanceTo(ivPoints.Item(ivPoints.Count - 1)) <= ivTolerance Then
        ivPoints.RemoveAt(ivPoints.Count - 1)
      End If

      ' Checked again because dropping the repeated closing point can leave only two points.
      If ivPoints.Count < 3 Then Return Nothing

      Dim vPoints As New List(Of Geometry.Point3d)()
      ' Rotates the list to start at its middle so the original first point lies inside the first
      ' spline, away from its ends. Example: 5 points give CInt(2.5)=2 under banker's rounding, so
      ' the order is 2,3,4,0,1, then 2 again.
      For i As Integer = CInt(ivPoints.Count / 2) To ivPoints.Count - 1
        vPoints.Add(ivPoints(i))
      Next
      For i As Integer = 0 To CInt(ivPoints.Count / 2) - 1
        vPoints.Add(ivPoints(i))
      Next

      vPoints.Add(vPoints(0))

      Dim vCurve As Rg.Curve
      vCurve = Geometry.Curve.CreateInterpolatedCurve(vPoints, 3, Geometry.CurveKnotStyle.Chord)

      If vCurve Is Nothing Then Return Nothing
      If vCurve.IsValid = False Then Return Nothing

      Dim vParameter As Double
      vCurve.ClosestPoint(ivPoints(0), vParameter)

      Dim vTanVector As Rg.Vector3d = vCurve.TangentAt(vParameter)

      ' Appending point 0 closes the final spline, and the equal start and end tangents make its
      ' seam tangent-continuous.
      ivPoints.Add(ivPoints(0))
      vCurve = Geometry.Curve.CreateInterpolatedCurve(ivPoints, 3, Geometry.CurveKnotStyle.Chord, vTanVector, vTanVector)

      Return vCurve

    Catch ex As Exception

    End Try
    Return Nothing
  End Function
  ''' <summary>
  ''' Uses only each item's Location as a spline point and passes the resulting list to the Point3d
  ''' overload.
  ''' </summary>
  Public Shared Function ClosedSpline(ivPoints As List(Of XYZIJKD),
                                      ivTolerance As Double) As Geometry.Curve

    Try
      If ivPoints Is Nothing Then Exit Try
      If ivPoints.Count = 0 Then Exit Try
      If ivTolerance <= 0 Then Exit Try

      Dim vPts As New List(Of Rg.Point3d)
      For i As Integer = 0 To ivPoints.Count - 1
        vPts.Add(ivPoints(i).Location.Point3d())
      Next

      Return ClosedSpline(vPts, ivTolerance)
    Catch ex As Exception

    End Try
    Return Nothing
  End Function

End Class
