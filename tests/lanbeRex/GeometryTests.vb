' Checks geometry helpers on small shapes whose correct answers can be worked out by hand,
' asserting exact extents, lengths, counts and points. Comparing sorted box sizes makes the
' orientation checks independent of which axis each length lands on. The interactive getters are
' driven without a view: points are fed through AddPoint or UpdateData in the order picks would
' arrive, and the getters are then asked for their output and validity.
Imports Rhino
Imports Rhino.Geometry
Imports lanbeRex

Public Class GeometryTests

    ''' <summary>
    ''' Appends the first point again so the polyline closes. ivPoints must hold at least one point.
    ''' </summary>
    Private Shared Function Closed(ParamArray ivPoints() As Point3d) As Curve
        Dim lvPoints As New List(Of Point3d)(ivPoints)
        lvPoints.Add(ivPoints(0))
        Return New PolylineCurve(lvPoints)
    End Function

    Private Shared Function SortedExtents(ivGeometry As GeometryBase) As Double()
        ' Sorting the diagonal's components gives the box sizes smallest first, whatever axis each
        ' one lies on.
        Dim lvSize As Vector3d = ivGeometry.GetBoundingBox(True).Diagonal
        Return {lvSize.X, lvSize.Y, lvSize.Z}.OrderBy(Function(d) d).ToArray()
    End Function

    <Fact>
    Public Sub OrientXYZTurnsTheLastsToTheSmallestBox()
        Dim lvSquare As Curve = Closed(New Point3d(0, 0, 0), New Point3d(1, 0, 0), New Point3d(1, 1, 0), New Point3d(0, 1, 0))
        Dim lvSole As Curve = Closed(New Point3d(0, 0, 0), New Point3d(10, 0, 0), New Point3d(10, 2, 0), New Point3d(0, 2, 0))
        ' After a 30° turn about Z, the 10 × 2 rectangle's world box is larger than 10 × 2, so
        ' only a correct reorientation gives back extents 0, 2 and 10.
        lvSole.Transform(Transform.Rotation(RhinoMath.ToRadians(30), Vector3d.ZAxis, Point3d.Origin))
        Dim lvSoleBefore As Curve = lvSole.DuplicateCurve()
        Dim lvLasts As New List(Of GeometryBase) From {lvSquare, lvSole}
        Dim lvPlane As Plane = Plane.Unset

        Assert.True(lib_Last.OrientXYZ(lvLasts, 30, lvPlane))

        Dim lvExtents() As Double = SortedExtents(lvSole)
        Assert.Equal(0, lvExtents(0), 6)
        Assert.Equal(2, lvExtents(1), 6)
        Assert.Equal(10, lvExtents(2), 6)
        ' Mapping the untouched copy from WorldXY onto the returned plane lands it on the oriented
        ' sole, so the plane records the transform that OrientXYZ applied.
        lvSoleBefore.Transform(Transform.PlaneToPlane(Plane.WorldXY, lvPlane))
        Assert.True(lvSoleBefore.PointAtEnd.DistanceTo(lvSole.PointAtEnd) < 0.000001)
        Assert.True(lvSoleBefore.PointAt(2).DistanceTo(lvSole.PointAt(2)) < 0.000001)

        Dim lvPlate As Curve = New PolylineCurve({New Point3d(0, 0, 0), New Point3d(30, 0, 0), New Point3d(30, 10, 0), New Point3d(0, 10, 0), New Point3d(0, 10, 4), New Point3d(30, 10, 4), New Point3d(30, 0, 4), New Point3d(0, 0, 4)})
        ' An open 30 × 10 × 4 outline tilted 60° about X must come back to extents 4, 10 and 30.
        lvPlate.Transform(Transform.Rotation(RhinoMath.ToRadians(60), Vector3d.XAxis, Point3d.Origin))
        Assert.True(lib_Last.OrientXYZ(New List(Of GeometryBase) From {lvPlate}, 30, lvPlane))
        lvExtents = SortedExtents(lvPlate)
        Assert.Equal(4, lvExtents(0), 6)
        Assert.Equal(10, lvExtents(1), 6)
        Assert.Equal(30, lvExtents(2), 6)
    End Sub

    <Fact>
    Public Sub CageScriptThatFailsTurnsRedrawBackOnAndLeavesNothingSelected()
        Dim lvDoc As New RhinoDoc()
        Dim lvCaptive As New List(Of DocObjects.RhinoObject) From {lvDoc.Objects.Find(lvDoc.Objects.AddLine(New Line(New Point3d(0, 0, 0), New Point3d(1, 1, 1))))}
        Dim lvBox As New BoundingBox(New Point3d(0, 0, 0), New Point3d(1, 1, 1))
        ' Both cage scripts fail here and return Nothing. Afterwards redraw is on again and
        ' UnselectAll finds nothing selected.
        Assert.Null(lib_3D.CageRectangle_Script(lvCaptive, False, lvBox, New Point2d(4, 4), 2))
        Assert.True(lvDoc.Views.RedrawEnabled)
        Assert.Equal(0, lvDoc.Objects.UnselectAll())
        Assert.Null(lib_3D.CageBoundingBox_Script(lvCaptive, False, lvBox, New Point3d(4, 4, 4), 2))
        Assert.True(lvDoc.Views.RedrawEnabled)
        Assert.Equal(0, lvDoc.Objects.UnselectAll())
    End Sub

    <Fact>
    Public Sub SurfaceArrowsFillEveryRowInsideTheEdges()
        Dim lvSurface As Surface = Surface.CreateExtrusion(New LineCurve(New Point3d(0, 0, 0), New Point3d(10, 0, 0)), New Vector3d(0, 10, 0))
        ' Splitting the 10 × 10 surface 5 ways gives cells 2 units wide. Arrows at the cell
        ' centres sit at 1, 3, 5, 7 and 9, so there are 5 rows of 5 and none on the edges.
        Dim lvArrows As List(Of DirectionArrow) = lib_3D.RenderArrows(lvSurface, Vector3d.ZAxis, 5)
        Assert.Equal(25, lvArrows.Count)
        Assert.Equal(5, lvArrows.Select(Function(a) Math.Round(a.Location.Y, 6)).Distinct().Count())
        Assert.Equal(1, lvArrows.Min(Function(a) a.Location.X), 6)
        Assert.Equal(9, lvArrows.Max(Function(a) a.Location.X), 6)
    End Sub

    <Fact>
    Public Sub BoxIsPlacedOnTheDestinationPlane()
        ' The destination plane at (10,0,0) has its X axis along world Y. The placed box must keep
        ' the 2 × 1 sizes of the source box.
        Dim lvDestination As New Plane(New Point3d(10, 0, 0), Vector3d.YAxis, -Vector3d.XAxis)
        Dim lvBox As New exBox(New BoundingBox(New Point3d(0, 0, 0), New Point3d(2, 1, 1)), Plane.WorldXY, lvDestination)

        Dim lvPlaced As Box = lvBox.Box()
        Assert.True(lvPlaced.IsValid)
        Assert.True(lvPlaced.Plane.Origin.DistanceTo(New Point3d(10, 0, 0)) < 0.000001)
        Assert.True(lvPlaced.Plane.XAxis.IsParallelTo(Vector3d.YAxis, 0.000001) = 1)
        Assert.Equal(2, lvPlaced.X.T1 - lvPlaced.X.T0, 6)
        Assert.Equal(1, lvPlaced.Y.T1 - lvPlaced.Y.T0, 6)
    End Sub

    <Fact>
    Public Sub CurvesJoinOnlyWhereTheyContinue()
        Dim lvPieces As New List(Of Curve) From {New LineCurve(New Point3d(0, 0, 0), New Point3d(5, 0, 0)),
                                                 New LineCurve(New Point3d(5, 0, 0), New Point3d(9, 0, 0)),
                                                 New LineCurve(New Point3d(9, 0, 0), New Point3d(9, 5, 0))}
        ' The first two lines continue straight through (5,0,0) and join into length 9. The
        ' right-angle turn at (9,0,0) breaks continuity, so the last line, length 5, stays apart.
        Dim lvJoined As List(Of Curve) = lib_Curve.JoinByContinuity(lvPieces, 0.001, 0.01)
        Assert.Equal(2, lvJoined.Count)
        Assert.Equal(9, lvJoined(0).GetLength(), 9)
        Assert.Equal(5, lvJoined(1).GetLength(), 9)
    End Sub

    <Fact>
    Public Sub AxisLineMeetsTheCurveAtItsClosestHit()
        Dim lvFrame As Curve = Closed(New Point3d(0, 0, 0), New Point3d(10, 0, 0), New Point3d(10, 10, 0), New Point3d(0, 10, 0))
        ' The line along X through (3,4,0) crosses the square at x 0 and x 10. Asking for the
        ' closest hit keeps (0,4,0), which is 3 away rather than 7. A line through y 14 misses the
        ' square and gives an empty list.
        Dim lvAll As List(Of Point3d) = lib_Curve.ExtendToIntersect(lvFrame, New Point3d(3, 4, 0), eAxisDirection.X, False)
        Assert.Equal(2, lvAll.Count)
        Dim lvClosest As List(Of Point3d) = lib_Curve.ExtendToIntersect(lvFrame, New Point3d(3, 4, 0), eAxisDirection.X, True)
        Assert.True(lvClosest.Single().DistanceTo(New Point3d(0, 4, 0)) < 0.000001)
        Assert.Empty(lib_Curve.ExtendToIntersect(lvFrame, New Point3d(3, 14, 0), eAxisDirection.X, True))
    End Sub

    <Fact>
    Public Sub GeoMathAnglesAndUnits()
        ' Angles run counterclockwise from +X within 0..2π, so (−1,−1) gives 5π/4 rather than a
        ' negative value. The 3D overload ignores Z, so the direction (1,−1) gives 7π/4.
        Assert.Equal(3 * Math.PI / 4, lib_GeoMath.Angle(New Point2d(0, 0), New Point2d(-1, 1)), 9)
        Assert.Equal(5 * Math.PI / 4, lib_GeoMath.Angle(New Point2d(0, 0), New Point2d(-1, -1)), 9)
        Assert.Equal(7 * Math.PI / 4, lib_GeoMath.Angle(New Point3d(1, 1, 5), New Point3d(2, 0, 0)), 9)
        Dim lvDoc As New RhinoDoc()
        ' The expected values fit a new document in millimetres: 5 cm is 50 document units and
        ' back again, and 2 inches is 50.8 mm.
        Assert.Equal(50D, lib_GeoMath.ToDocUnits(UnitSystem.Centimeters, 5))
        Assert.Equal(5D, lib_GeoMath.ToLocalUnits(UnitSystem.Centimeters, 50))
        Assert.Equal(50.8D, lib_GeoMath.ToMetricUnits(UnitSystem.Inches, 2))
    End Sub

    <Fact>
    Public Sub BestFitLineAndCircleThroughPoints()
        Dim lvAverage As Double
        ' Four points lie on y = 1 and (1,5,0) lies off that line. The fitted line still runs
        ' along y = 1 and the reported average is 0, so that point does not pull the fit.
        Dim lvLine As Line = lib_GeoMath.AverageLine(New List(Of Point3d) From {New Point3d(0, 1, 0), New Point3d(1, 1, 0), New Point3d(2, 1, 0), New Point3d(3, 1, 0), New Point3d(1, 5, 0)}, lvAverage)
        Assert.Equal(0, lvAverage, 9)
        Assert.Equal(1, lvLine.From.Y, 9)
        Assert.Equal(1, lvLine.To.Y, 9)
        ' All six points lie 5 from (2,2,0); for example, (5,6) is 3 across and 4 up. The best fit
        ' is therefore that exact circle.
        Dim lvCircle As Circle = lib_GeoMath.AverageCircle(New List(Of Point3d) From {New Point3d(7, 2, 0), New Point3d(2, 7, 0), New Point3d(-3, 2, 0), New Point3d(2, -3, 0), New Point3d(5, 6, 0), New Point3d(-1, -2, 0)}, lvAverage)
        Assert.True(lvCircle.Center.DistanceTo(New Point3d(2, 2, 0)) < 0.000001)
        Assert.Equal(5, lvCircle.Radius, 6)
    End Sub

    <Fact>
    Public Sub BoxDimensionsStandBesideTheBox()
        Dim lvDoc As New RhinoDoc()
        Dim lvStyle As Rhino.DocObjects.DimensionStyle = lvDoc.DimStyles.Current
        Dim lvDims As List(Of AnnotationBase) = lib_Dimension.BoundingBoxDimensions(lvStyle, New BoundingBox(New Point3d(0, 0, 0), New Point3d(30, 12, 5)), 0.001)
        Assert.Equal(3, lvDims.Count)
        ' Each dimension stands outside the box by 1.5 text heights, scaled by the style: the X
        ' dimension below the box and the Y dimension to its left, while the third dimension
        ' reaches the top at z 5.
        Dim lvOffset As Double = lvStyle.TextHeight * lvStyle.DimensionScale * 1.5
        Assert.Equal(-lvOffset, lvDims(0).GetBoundingBox(True).Min.Y, 9)
        Assert.Equal(30, lvDims(0).GetBoundingBox(True).Max.X, 9)
        Assert.Equal(-lvOffset, lvDims(1).GetBoundingBox(True).Min.X, 9)
        Assert.Equal(5, lvDims(2).GetBoundingBox(True).Max.Z, 9)
        ' A height of 0.0001 is below the 0.001 tolerance, so the Z dimension is left out and two
        ' remain.
        Assert.Equal(2, lib_Dimension.BoundingBoxDimensions(lvStyle, New BoundingBox(New Point3d(0, 0, 0), New Point3d(30, 12, 0.0001)), 0.001).Count)
    End Sub

    <Fact>
    Public Sub BottomCurveDirectionAndFootSide()
        ' The outline spans 30 along X and about 12 along Y, so its direction is X. Mirroring
        ' flips the reported foot from right to left, and a quarter turn makes the direction Y.
        Dim lvOutline As Curve = Closed(New Point3d(0, 3, 0), New Point3d(20, 0, 0), New Point3d(30, 2, 0), New Point3d(30, 12, 0), New Point3d(20, 10, 0), New Point3d(0, 7, 0))
        Assert.Equal(eFootDirection.X, lib_BottomCurve.Direction(lvOutline, 0.001))
        Assert.Equal(eFootSide.Right, lib_BottomCurve.Foot(lvOutline, 0.001))
        lvOutline.Transform(Transform.Mirror(Point3d.Origin, Vector3d.YAxis))
        Assert.Equal(eFootSide.Left, lib_BottomCurve.Foot(lvOutline, 0.001))
        lvOutline.Transform(Transform.Rotation(Math.PI / 2, Point3d.Origin))
        Assert.Equal(eFootDirection.Y, lib_BottomCurve.Direction(lvOutline, 0.001))
    End Sub

    <Fact>
    Public Sub SplineGetterTakesAPickWithoutHoverAsOnItsFirstPoint()
        Dim lvDoc As New RhinoDoc()
        Dim lvGet As New gp_GetSpline(0.001) With {.PersistentClose = True}
        ' With PersistentClose set and no hover, the second pick is refused. Only the first point
        ' is kept, and the spline is not valid yet.
        Assert.True(lvGet.AddPoint(New Point3d(0, 0, 0)))
        Assert.False(lvGet.AddPoint(New Point3d(10, 0, 0)))
        Assert.Equal(1, lvGet.Points.Count)
        Assert.False(lvGet.IsValid())
    End Sub

    <Fact>
    Public Sub SubCurveGetterRunsFromStartToEnd()
        Dim lvGet As New gp_GetSubCurve(Closed(New Point3d(0, 0, 0), New Point3d(10, 0, 0), New Point3d(10, 10, 0), New Point3d(0, 10, 0)), 0.001)
        ' One pick is not enough for a sub curve. After the second, the piece follows the curve's
        ' direction from (10,5) up to (10,10), across to (0,10) and down to (0,5): 5 + 10 + 5 =
        ' 20.
        lvGet.AddPoint(New Point3d(10, 5, 0))
        Assert.False(lvGet.IsValid())
        lvGet.AddPoint(New Point3d(0, 5, 0))
        Dim lvCurve As Curve = lvGet.Curve()
        Assert.Equal(New Point3d(10, 5, 0), lvCurve.PointAtStart)
        Assert.Equal(New Point3d(0, 5, 0), lvCurve.PointAtEnd)
        Assert.Equal(20, lvCurve.GetLength(), 9)
        Assert.True(lvGet.IsValid())

        Dim lvOpen As New gp_GetSubCurve(New LineCurve(New Point3d(0, 0, 0), New Point3d(20, 0, 0)), 0.001)
        ' On an open line the piece simply runs between the picks, from 5 to 12, so its length is
        ' 7.
        lvOpen.AddPoint(New Point3d(5, 0, 0))
        lvOpen.AddPoint(New Point3d(12, 0, 0))
        Assert.Equal(New Point3d(5, 0, 0), lvOpen.Curve().PointAtStart)
        Assert.Equal(7, lvOpen.Curve().GetLength(), 9)
    End Sub

    <Fact>
    Public Sub SurfaceSectionGetterIsInvalidBeforeAnyHit()
        Dim lvDoc As New RhinoDoc()
        Dim lvBrep As Brep = Surface.CreateExtrusion(New LineCurve(New Point3d(0, 0, 0), New Point3d(10, 0, 0)), Vector3d.ZAxis).ToBrep()
        Dim lvGet As New gp_GetSurfaceSection(New List(Of Brep) From {lvBrep}, Vector3d.XAxis, 0.001)
        ' Before any surface hit, both Location and the getter are invalid.
        Assert.False(lvGet.Location.IsValid)
        Assert.False(lvGet.IsValid())
    End Sub

    <Fact>
    Public Sub DirectionalGetterBuildsItsOutputFromCapturedPoints()
        Dim lvGet As New gp_GetDirectionalObject(gp_GetDirectionalObject.eOutputObject.InterpCrv, 0.001)
        ' AddPoint refuses until UpdateData has supplied a point and a direction. After each
        ' update, one add succeeds.
        Assert.False(lvGet.AddPoint())
        For Each lvPoint As Point3d In {New Point3d(0, 0, 0), New Point3d(10, 0, 0), New Point3d(10, 10, 0)}
            lvGet.UpdateData(New XYZIJKD(lvPoint, Vector3d.ZAxis))
            Assert.True(lvGet.AddPoint())
        Next
        Assert.False(lvGet.InterpCrv().IsClosed)
        ' The same three points give an open curve until PersistentClose is set. The polyline and
        ' the point cloud still hold just the three captured points.
        lvGet.PersistentClose = True
        Assert.True(lvGet.InterpCrv().IsClosed)
        Assert.Equal(3, lvGet.Polyline().Count)
        Assert.Equal(3, lvGet.PointCloud().Count)
        ' Removing (10,10,0) leaves two points 10 apart, so the curve is that 10-long segment.
        lvGet.RemoveLastPoint()
        Assert.Equal(10, lvGet.InterpCrv().GetLength(), 9)
    End Sub

End Class
