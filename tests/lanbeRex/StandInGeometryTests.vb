' Checks reading geometry out of document objects with lib_Cast, moving an XYZ with a
' plane-to-plane transform, and taking a polyline's midpoint by length.
Imports Rhino
Imports Rhino.Geometry
Imports lanbeRex

Public Class StandInGeometryTests

    <Fact>
    Public Sub CastReadsDocumentGeometry()
        Dim lvDoc As New RhinoDoc()
        Dim lvSegment As Guid = lvDoc.Objects.AddCurve(New PolylineCurve({New Point3d(0, 0, 0), New Point3d(3, 4, 0)}))
        Dim lvTwoSegments As Guid = lvDoc.Objects.AddCurve(New PolylineCurve({New Point3d(0, 0, 0), New Point3d(3, 4, 0), New Point3d(3, 8, 0)}))

        ' The one-segment polyline casts to a 5-long line (a 3-4-5 triangle). The two-segment one
        ' gives a zero-length line, while as a curve it measures 5+4=9, and no curve casts to a
        ' Brep.
        Dim lvLine As Line = lib_Cast.Line(lvDoc.Objects.Find(lvSegment))
        Assert.Equal(5, lvLine.Length, 9)
        Assert.Equal(0, lib_Cast.Line(lvDoc.Objects.Find(lvTwoSegments)).Length, 9)
        Assert.Equal(9, lib_Cast.Curve(lvDoc.Objects.Find(lvTwoSegments)).GetLength(), 9)
        Assert.Null(lib_Cast.Brep(lvDoc.Objects.Find(lvSegment)))
    End Sub

    <Fact>
    Public Sub XYZFollowsAPlaneToPlaneTransform()
        ' The target plane's origin is (10,0,0) and its X axis is world Y.
        Dim lvTarget As New exPlane(New Plane(New Point3d(10, 0, 0), New Vector3d(0, 1, 0), New Vector3d(-1, 0, 0)))
        Dim lvPoint As New XYZ(1, 2, 3)
        lvPoint.Transform(Transform.PlaneToPlane(New exPlane(Plane.WorldXY).Plane(), lvTarget.Plane()))

        ' (1,2,3) maps to (10,0,0) + 1·(0,1,0) + 2·(−1,0,0) = (8,1,0), and Z stays 3.
        Assert.True(lvPoint.Equals(New XYZ(8, 1, 3), 0.000001))
        Assert.False(lvPoint.Equals(New XYZ(8, 1.01, 3), 0.001))
    End Sub

    <Fact>
    Public Sub MidPointOfAPolylineCurveIsHalfItsLength()
        ' The total length is 4+2=6, so the midpoint lies 3 along the first segment.
        Dim lvCurve As New PolylineCurve({New Point3d(0, 0, 0), New Point3d(4, 0, 0), New Point3d(4, 2, 0)})
        Assert.Equal(New Point3d(3, 0, 0), lib_GeoMath.MidPoint(lvCurve))
    End Sub

End Class
