' Provides shared geometry helpers for Rhino. It spreads direction arrows over surfaces and breps.
' It shrink-wraps a quad sphere or ellipsoid onto a set of meshes and breps by moving each vertex
' to the first hit along a line through it. It finds the normal of the object nearest a point, and
' it flips planes, points or lines so their normals agree. It clamps a direction's elevation angle
' and creates cage objects through command scripts. Every method works only on its arguments and,
' where noted, on the active document, and catches all exceptions, returning Nothing, Unset or
' False. The NormalsUnify overloads convert their inputs down to the plane-and-brep overload,
' which does the real work.
Imports Rhino.Geometry
Imports Rhino.Commands
Imports Rhino.DocObjects
Imports Rhino.Input.Custom
Imports Rhino
Imports torleRex

''' <summary>
''' Holds no fields; every member is Shared, so calls do not depend on each other and may come in
''' any order, except that the cage and angle methods read and change the active document.
''' </summary>
Public NotInheritable Class lib_3D

    ''' <summary>
    ''' Runs the surface overload on each face, then drops the arrows that fall in the trimmed-away
    ''' part of that face. Faces for which the surface overload returns Nothing add nothing. The
    ''' result can be an empty list when every arrow lands outside the trims.
    ''' </summary>
    Public Shared Function RenderArrows(ivBrep As Brep, ivNormal As Vector3d, ivNrOfArrows As Integer) As List(Of DirectionArrow)
        Try
            If ivBrep Is Nothing OrElse Not ivBrep.IsValid Then Return Nothing
            If Not ivNormal.IsValid Then Return Nothing

            Dim vList As New List(Of DirectionArrow)

            For intX As Integer = 0 To ivBrep.Faces.Count - 1
                ' DuplicateSurface gives the face's underlying surface without its trims, so
                ' arrows are spread over the full parameter rectangle and the trim test below has
                ' to remove the extra ones.
                Dim vArrowsOnFace As List(Of DirectionArrow) = lib_3D.RenderArrows(ivBrep.Faces(intX).DuplicateSurface, ivNormal, ivNrOfArrows)
                If vArrowsOnFace Is Nothing Then Continue For
                For intA As Integer = 0 To vArrowsOnFace.Count - 1
                    Dim vRes As Boolean
                    Dim vU, vV As Double
                    ' The arrow's location is pulled back to face parameters; if ClosestPoint
                    ' fails, the arrow is silently skipped because nothing is added.
                    vRes = ivBrep.Faces(intX).ClosestPoint(vArrowsOnFace(intA).Location, vU, vV)
                    If vRes Then
                        ' This Continue For belongs to the inner arrow loop, so only this arrow is
                        ' skipped and the remaining arrows of the face are still tested; Interior
                        ' and Boundary points are kept.
                        If ivBrep.Faces(intX).IsPointOnFace(vU, vV) = PointFaceRelation.Exterior Then Continue For
                        vList.Add(vArrowsOnFace(intA))
                    End If
                Next
            Next

            Return vList

        Catch ex As Exception

        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Lays out a square grid of arrows: ivNrOfArrows iso-curves at constant second parameter, each
    ''' carrying ivNrOfArrows points, for n squared arrows that all point along ivNormal. The
    ''' surface's own normal is not used.
    ''' </summary>
    Public Shared Function RenderArrows(ivSurface As Surface, ivNormal As Vector3d, ivNrOfArrows As Integer) As List(Of DirectionArrow)
        Try
            If ivSurface Is Nothing OrElse Not ivSurface.IsValid Then Return Nothing
            If Not ivNormal.IsValid Then Return Nothing

            ' A count below 1 becomes 1, so the row step below never divides by zero or goes
            ' negative.
            If ivNrOfArrows < 1 Then ivNrOfArrows = 1
            ' Despite its name, this is the step between rows as a fraction: 1/(n+1). With n = 3
            ' the step is 0.25, rows sit at 0.25, 0.5 and 0.75, and the loop limit is 1 - 0.125 =
            ' 0.875, so exactly three rows run. With n = 1 the step is 0.5 and only the row at 0.5
            ' runs.
            Dim vNrOfRows As Single = 1 / (ivNrOfArrows + 1)

            Dim vPointList As List(Of Point3d) = New List(Of Point3d)
            ' The limit half a step past the last row absorbs the rounding of the summed steps.
            For x As Single = vNrOfRows To 1 - vNrOfRows / 2 Step vNrOfRows
                ' Direction 0 gives the curve along the first parameter at the constant second
                ' parameter x. x is used as a parameter value as it stands, not mapped into the
                ' surface's domain.
                Dim vCurve As Curve = ivSurface.IsoCurve(0, x)
                ' Cutting 10% of the length off each end keeps the arrows off the surface border;
                ' 80% of the iso-curve remains to be divided.
                vCurve = vCurve.Trim(CurveEnd.Both, vCurve.GetLength * 0.1)
                ' we put the points on the curve
                Dim vPoints() As Point3d = Nothing
                ' One arrow per row gets a single point from lib_GeoMath.MidPoint instead of a
                ' division, since dividing into zero segments would not give one centred point.
                If ivNrOfArrows = 1 Then
                    ReDim vPoints(0)
                    vPoints(0) = lib_GeoMath.MidPoint(vCurve)
                Else
                    ' n-1 segments with both ends included gives n points; for n = 3 that is the
                    ' start, middle and end of the trimmed curve.
                    vCurve.DivideByCount(ivNrOfArrows - 1, True, vPoints)
                End If
                For i As Integer = 0 To vPoints.Length - 1
                    vPointList.Add(vPoints(i))
                Next
            Next

            Dim vList As New List(Of DirectionArrow)
            For i As Integer = 0 To vPointList.Count - 1
                ' Each arrow gets the same ivNormal, so arrows on a curved surface are parallel
                ' rather than following the surface.
                Dim vDirArr As New DirectionArrow(vPointList(i), ivNormal)
                vList.Add(vDirArr)
            Next

            Return vList

        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Expects a list of 3D objects and simplifies them to a quad sphere at the center of the boundingbox
    ''' The input boundingbox will be a sphere. Only surfaces and meshes will be of use.
    ''' If a line from a vertex intersects nothing, nothing is returned.
    ''' </summary>
    ''' <param name="iv3DObjs"></param>
    ''' <param name="ivTolerance"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SimplifyLast_SphereCenter(iv3DObjs As List(Of RhinoObject), ivTolerance As Double) As Mesh
        ' Shrink-wraps a sphere onto the objects. It builds one box around all of them and places
        ' a quad sphere that encloses the box. For each vertex it casts a line through the box
        ' centre, gathers mesh hits and brep projections, and moves the vertex to the candidate
        ' nearest the line's outer end. A single vertex without any candidate makes the whole
        ' method return Nothing, so no partial mesh is ever returned.
        Try
            If iv3DObjs Is Nothing OrElse iv3DObjs.Count = 0 Then Return Nothing
            If ivTolerance <= 0 Then Return Nothing

            ' We get the bounding box of the selected objects together
            Dim vAllObjsBBox As BoundingBox
            ' The first object seeds the box and later ones are unioned in place;
            ' GetBoundingBox(True) asks for the accurate world-aligned box.
            vAllObjsBBox = iv3DObjs(0).Geometry.GetBoundingBox(True)
            For i As Integer = 1 To iv3DObjs.Count - 1
                Dim vItemBBox As BoundingBox
                vItemBBox = iv3DObjs(i).Geometry.GetBoundingBox(True)
                vAllObjsBBox.Union(vItemBBox)
            Next

            ' We split the 3dobjs to cast them as breps or to retain their meshes
            Dim vBreps As List(Of Brep)
            Dim vMeshes As List(Of Mesh)
            vBreps = New List(Of Brep)
            vMeshes = New List(Of Mesh)

            For i As Integer = 0 To iv3DObjs.Count - 1
                ' Only Brep and Surface objects go to the brep list; every other object type is
                ' handed to lib_Cast.Mesh and goes to the mesh list.
                If iv3DObjs(i).ObjectType = ObjectType.Brep Then
                    vBreps.Add(lib_Cast.Brep(iv3DObjs(i)))
                ElseIf iv3DObjs(i).ObjectType = ObjectType.Surface Then
                    Dim vSrf As Surface
                    vSrf = lib_Cast.Surface(iv3DObjs(i))
                    vBreps.Add(vSrf.ToBrep)
                Else
                    vMeshes.Add(lib_Cast.Mesh(iv3DObjs(i)))
                End If
            Next

            ' sphere to modify 
            Dim vSphere As Sphere
            ' A radius of half the diagonal puts every box corner on or inside the sphere. A 2 x 2
            ' x 1 box has diagonal 3, so the radius is 1.5.
            vSphere = New Sphere(vAllObjsBBox.Center, vAllObjsBBox.Diagonal.Length / 2)
            ' The mesh is created once and its vertices are overwritten in place by the loop
            ' below; faces and topology stay those of the quad sphere.
            Dim vQuadSphere As Mesh = Mesh.CreateQuadSphere(vSphere, 6)

            ' now if anything intersects, we move the vertex
            For i As Integer = 0 To vQuadSphere.Vertices.Count - 1
                ' we build a line from the vertex to the centers of the sphere
                Dim vLine As New Line(vQuadSphere.Vertices(i), vAllObjsBBox.Center)
                ' we extend it
                vLine.Extend(vAllObjsBBox.Diagonal.Length, vAllObjsBBox.Diagonal.Length)

                ' points to sort
                Dim vPointsList As List(Of Point3d)
                ' The candidate list is rebuilt for every vertex, so hits from one vertex never
                ' leak into the next.
                vPointsList = New List(Of Point3d)
                ' output of meshline函數
                Dim vPoints As Point3d()
                ' with the line we intersect with the meshes
                For j As Integer = 0 To vMeshes.Count - 1
                    ' Each mesh is intersected with the extended line. Because the line now runs
                    ' from one diagonal outside the vertex to one diagonal past the centre, it
                    ' crosses every mesh that lies anywhere in the box on that line.
                    vPoints = Intersect.Intersection.MeshLine(vMeshes(j), vLine, Nothing)
                    If Not vPoints Is Nothing AndAlso vPoints.Length > 0 Then
                        For k As Integer = 0 To vPoints.Length - 1
                            vPointsList.Add(vPoints(k))
                        Next
                    End If
                Next

                ' we project the center on the breps
                Dim vCenterList As New List(Of Point3d)
                ' The projected point is the box centre, not the vertex; its projections along the
                ' line direction join the mesh hits in the same candidate list.
                vCenterList.Add(vAllObjsBBox.Center)
                ' ProjectPointsToBreps takes the line's direction, which points from the outer end
                ' toward the centre, and ivTolerance as the projection tolerance.
                vPoints = Intersect.Intersection.ProjectPointsToBreps(vBreps, vCenterList, vLine.Direction, ivTolerance)
                If Not vPoints Is Nothing AndAlso vPoints.Length > 0 Then
                    For k As Integer = 0 To vPoints.Length - 1
                        vPointsList.Add(vPoints(k))
                    Next
                End If

                ' The hit kept is the one closest to vLine.From. After Extend that point lies one
                ' diagonal beyond the vertex, so the kept hit is the first surface met when coming
                ' inward from outside.
                If vPointsList.Count > 0 Then
                    ' if there are more than 0 intersections, we find the shortest one
                    Dim vDistToBox As Double = Double.MaxValue
                    Dim vClosestPointToCenter As Point3d = Point3d.Unset
                    For j As Integer = 0 To vPointsList.Count - 1
                        ' Distances start from Double.MaxValue, so the first candidate always wins
                        ' the first comparison and later ones replace it only when strictly
                        ' closer.
                        Dim vDist As Double = vLine.From.DistanceTo(vPointsList(j))
                        If vDistToBox > vDist Then
                            vDistToBox = vDist
                            vClosestPointToCenter = New Point3d(vPointsList(j))
                        End If
                    Next
                    If vClosestPointToCenter.IsValid Then
                        ' The mesh stores vertices as single-precision Point3f, so the chosen
                        ' double-precision hit is narrowed on assignment.
                        vQuadSphere.Vertices(i) = New Point3f(vClosestPointToCenter.X, vClosestPointToCenter.Y, vClosestPointToCenter.Z)
                    Else
                        Return Nothing
                    End If
                Else
                    ' No candidates at all for this vertex ends the method with Nothing, even if
                    ' earlier vertices were already moved.
                    Return Nothing
                End If
            Next

            ' The returned mesh is the modified quad sphere; its normals are not recomputed here.
            Return vQuadSphere
        Catch ex As Exception

        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Expects a list of 3D objects and simplifies them to an ellipsoid scaled to the boundingbox
    ''' and rotated by the position of the three points
    ''' The x axis is rotated towards point C from the middle of A and B
    ''' If nothing is intersecting the points will be projected
    ''' </summary>
    ''' <param name="iv3DObjs"></param>
    ''' <param name="ivTolerance"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SimplifyLast_EllipsoidCenter(iv3DObjs As List(Of RhinoObject), ivPtA As Point3d, ivPtB As Point3d, ivPtC As Point3d, ivTolerance As Double) As Mesh
        ' Works like the sphere version but starts from an ellipsoid. A unit-diameter quad sphere
        ' is scaled by the box's extents about its centre, then turned so its local X axis points
        ' from the midpoint of A and B toward C. Each vertex is then moved along a line through
        ' the box centre to the nearest hit, and Nothing is returned if any vertex has no hit.
        Try
            If iv3DObjs Is Nothing OrElse iv3DObjs.Count = 0 Then Return Nothing
            If Not ivPtA.IsValid Then Return Nothing
            If Not ivPtB.IsValid Then Return Nothing
            If Not ivPtC.IsValid Then Return Nothing
            If ivTolerance <= 0 Then Return Nothing


            ' We get the bounding box of the selected objects together
            Dim vAllObjsBBox As BoundingBox
            vAllObjsBBox = iv3DObjs(0).Geometry.GetBoundingBox(True)
            For i As Integer = 1 To iv3DObjs.Count - 1
                Dim vItemBBox As BoundingBox
                vItemBBox = iv3DObjs(i).Geometry.GetBoundingBox(True)
                vAllObjsBBox.Union(vItemBBox)
            Next

            ' We split the 3dobjs to cast them as breps or to retain their meshes
            Dim vBreps As List(Of Brep)
            Dim vMeshes As List(Of Mesh)
            vBreps = New List(Of Brep)
            vMeshes = New List(Of Mesh)

            For i As Integer = 0 To iv3DObjs.Count - 1
                If iv3DObjs(i).ObjectType = ObjectType.Brep Then
                    vBreps.Add(lib_Cast.Brep(iv3DObjs(i)))
                ElseIf iv3DObjs(i).ObjectType = ObjectType.Surface Then
                    Dim vSrf As Surface
                    vSrf = lib_Cast.Surface(iv3DObjs(i))
                    vBreps.Add(vSrf.ToBrep)
                Else
                    vMeshes.Add(lib_Cast.Mesh(iv3DObjs(i)))
                End If
            Next

            ' sphere to modify 
            Dim vSphere As Sphere
            ' Radius 0.5 gives a diameter of 1, so scaling by the box extents yields an ellipsoid
            ' exactly as wide as the box on each axis. A 4 x 2 x 1 box gives semi-axes 2, 1 and
            ' 0.5.
            vSphere = New Sphere(vAllObjsBBox.Center, 0.5)
            Dim vQuadSphere As Mesh = Mesh.CreateQuadSphere(vSphere, 6)
            Dim vPlaneSphere As Plane
            vPlaneSphere = New Plane(vAllObjsBBox.Center, Vector3d.ZAxis)
            Dim vSphereTransform As Transform
            ' A non-uniform scale about a plane at the box centre leaves the centre fixed. A box
            ' with zero extent on an axis gives a zero factor and flattens the mesh on that axis.
            vSphereTransform = Transform.Scale(vPlaneSphere, vAllObjsBBox.Max.X - vAllObjsBBox.Min.X, vAllObjsBBox.Max.Y - vAllObjsBBox.Min.Y, vAllObjsBBox.Max.Z - vAllObjsBBox.Min.Z)
            vQuadSphere.Transform(vSphereTransform)
            Dim vLine As Line
            vLine = New Line(ivPtA, ivPtB)
            Dim vMidPt As Point3d
            ' The direction used below runs from the result of lib_GeoMath.MidPoint on segment A-B
            ' to point C.
            vMidPt = lib_GeoMath.MidPoint(vLine)
            vLine = New Line(vMidPt, ivPtC)
            ' Rotation(start, end, centre) turns world X onto that direction about the box centre,
            ' so the ellipsoid stays centred on the box while its long side can follow the points.
            vSphereTransform = Transform.Rotation(Vector3d.XAxis, vLine.Direction, vAllObjsBBox.Center)
            vQuadSphere.Transform(vSphereTransform)

            ' now if anything intersects, we move the vertex
            For i As Integer = 0 To vQuadSphere.Vertices.Count - 1
                ' we build a line from the vertex to the centers of the sphere
                Dim vLine2 As New Line(vQuadSphere.Vertices(i), vAllObjsBBox.Center)
                ' we extend it
                vLine2.Extend(vAllObjsBBox.Diagonal.Length, vAllObjsBBox.Diagonal.Length)

                ' points to sort
                Dim vPointsList As List(Of Point3d)
                vPointsList = New List(Of Point3d)
                ' output of meshline函數
                Dim vPoints As Point3d()
                ' with the line we intersect with the meshes
                For j As Integer = 0 To vMeshes.Count - 1
                    ' Mesh hits come from intersecting the full extended line with each mesh.
                    vPoints = Intersect.Intersection.MeshLine(vMeshes(j), vLine2, Nothing)
                    If Not vPoints Is Nothing AndAlso vPoints.Length > 0 Then
                        For k As Integer = 0 To vPoints.Length - 1
                            vPointsList.Add(vPoints(k))
                        Next
                    End If
                Next

                ' we project the center on the breps
                Dim vCenterList As New List(Of Point3d)
                vCenterList.Add(vAllObjsBBox.Center)
                ' As in the sphere version, the box centre is projected along this vertex's line
                ' direction onto the breps.
                vPoints = Intersect.Intersection.ProjectPointsToBreps(vBreps, vCenterList, vLine2.Direction, ivTolerance)
                If Not vPoints Is Nothing AndAlso vPoints.Length > 0 Then
                    For k As Integer = 0 To vPoints.Length - 1
                        vPointsList.Add(vPoints(k))
                    Next
                End If

                ' The candidate closest to the outer end of the line is chosen, which is the first
                ' surface met when moving inward.
                If vPointsList.Count > 0 Then
                    ' if there are more than 0 intersections, we find the shortest one
                    Dim vDistToBox As Double = Double.MaxValue
                    Dim vClosestPointToCenter As Point3d = Point3d.Unset
                    For j As Integer = 0 To vPointsList.Count - 1
                        Dim vDist As Double = vLine2.From.DistanceTo(vPointsList(j))
                        If vDistToBox > vDist Then
                            vDistToBox = vDist
                            vClosestPointToCenter = New Point3d(vPointsList(j))
                        End If
                    Next
                    If vClosestPointToCenter.IsValid Then
                        ' The vertex is replaced by the chosen hit, narrowed to single precision.
                        vQuadSphere.Vertices(i) = New Point3f(vClosestPointToCenter.X, vClosestPointToCenter.Y, vClosestPointToCenter.Z)
                    Else
                        Return Nothing
                    End If
                Else
                    ' A vertex with no hit ends the method with Nothing.
                    Return Nothing
                End If
            Next

            Return vQuadSphere
        Catch ex As Exception

        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Expects a list of 3D objects and simplifies them to an ellipsoid
    ''' rotated by the position of the three points
    ''' The vertices of the ellipsoid are pulled towards a guide curve through the centers of the sections of the SPS
    ''' If nothing is intersecting the points will be projected
    ''' </summary>
    ''' <param name="iv3DObjs"></param>
    ''' <param name="ivTolerance"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SimplifyLast_EllipsoidRail(iv3DObjs As List(Of RhinoObject), ivPtA As Point3d, ivPtB As Point3d, ivPtC As Point3d, ivTolerance As Double) As Mesh

        ' Pulls an ellipsoid onto the objects through a guide curve rather than the box centre.
        ' Slices at world-X steps give section centres, and a degree-3 curve is interpolated
        ' through them. Each vertex is aimed at the curve point in its own X plane, or at the
        ' nearer curve end beyond the curve's range. The vertex moves to the nearest hit on that
        ' line. The finished mesh gets one more rotation about the world origin.
        Try
            If iv3DObjs Is Nothing OrElse iv3DObjs.Count = 0 Then Return Nothing
            If Not ivPtA.IsValid Then Return Nothing
            If Not ivPtB.IsValid Then Return Nothing
            If Not ivPtC.IsValid Then Return Nothing
            If ivTolerance <= 0 Then Return Nothing

            ' We split the 3dobjs to cast them as breps or to retain their meshes
            Dim vBreps As New List(Of Brep)
            ' Unlike the other two Simplify methods, the objects are split before any box is
            ' built, because this box is made from the converted meshes and breps.
            Dim vMeshes As New List(Of Mesh)
            For i As Integer = 0 To iv3DObjs.Count - 1
                If iv3DObjs(i).ObjectType = ObjectType.Brep Then
                    vBreps.Add(lib_Cast.Brep(iv3DObjs(i)))
                ElseIf iv3DObjs(i).ObjectType = ObjectType.Surface Then
                    Dim vSrf As Surface
                    vSrf = lib_Cast.Surface(iv3DObjs(i))
                    vBreps.Add(vSrf.ToBrep)
                Else
                    vMeshes.Add(lib_Cast.Mesh(iv3DObjs(i)))
                End If
            Next

            ' We build the rotations between the x axis and the direction from the middle of A and B to C
            Dim vLine As Line
            vLine = New Line(ivPtA, ivPtB)
            Dim vMidPt As Point3d
            vMidPt = lib_GeoMath.MidPoint(vLine)
            vLine = New Line(vMidPt, ivPtC)
            Dim vOriginTransform As Transform
            ' Passing Nothing for the Point3d centre gives the structure's default, the world
            ' origin, so this rotation pivots there rather than at the box centre.
            vOriginTransform = Transform.Rotation(Vector3d.XAxis, vLine.Direction, Nothing)
            Dim vInverseOriginTranform As Transform
            ' This is the reverse turn, from the A-B-to-C direction back to world X about the
            ' world origin; it is the one applied to the finished mesh.
            vInverseOriginTranform = Transform.Rotation(vLine.Direction, Vector3d.XAxis, Nothing)

            Dim vSpsGeometryBBox As BoundingBox

            ' Starting Unset lets the brep loop tell whether the mesh loop has already seeded the
            ' box.
            vSpsGeometryBBox = BoundingBox.Unset
            ' We get the bounding box of the selected objects together
            For i As Integer = 0 To vMeshes.Count - 1
                If i = 0 Then
                    vSpsGeometryBBox = vMeshes(i).GetBoundingBox(True)
                Else
                    Dim vItemBBox As BoundingBox
                    vItemBBox = vMeshes(i).GetBoundingBox(True)
                    vSpsGeometryBBox.Union(vItemBBox)
                End If
            Next

            For i As Integer = 0 To vBreps.Count - 1
                ' With no meshes the box is still Unset, so the first brep seeds it; otherwise
                ' every brep is unioned in. With neither meshes nor breps the box stays Unset.
                If i = 0 And vSpsGeometryBBox.IsValid = False Then
                    vSpsGeometryBBox = vBreps(i).GetBoundingBox(True)
                Else
                    Dim vItemBBox As BoundingBox
                    vItemBBox = vBreps(i).GetBoundingBox(True)
                    vSpsGeometryBBox.Union(vItemBBox)
                End If
            Next


            ' sphere to modify 
            Dim vSphere As Sphere
            vSphere = New Sphere(vSpsGeometryBBox.Center, 0.5)
            ' Subdivision 4 instead of 6 gives this method a coarser quad sphere than the other
            ' two, with fewer vertices to test.
            Dim vQuadSphere As Mesh = Mesh.CreateQuadSphere(vSphere, 4)
            Dim vPlaneSphere As Plane
            vPlaneSphere = New Plane(vSpsGeometryBBox.Center, Vector3d.ZAxis)
            Dim vSphereTransform As Transform
            ' Same unit-diameter trick as the centre version: the sphere is scaled to the box
            ' extents about the box centre.
            vSphereTransform = Transform.Scale(vPlaneSphere, vSpsGeometryBBox.Max.X - vSpsGeometryBBox.Min.X, vSpsGeometryBBox.Max.Y - vSpsGeometryBBox.Min.Y, vSpsGeometryBBox.Max.Z - vSpsGeometryBBox.Min.Z)
            vQuadSphere.Transform(vSphereTransform)
            vLine = New Line(ivPtA, ivPtB)
            vMidPt = lib_GeoMath.MidPoint(vLine)
            vLine = New Line(vMidPt, ivPtC)
            ' The ellipsoid is turned about the box centre here. The final turn back uses the
            ' world origin instead, so the two pivots differ.
            vSphereTransform = Transform.Rotation(Vector3d.XAxis, vLine.Direction, vSpsGeometryBBox.Center)
            vQuadSphere.Transform(vSphereTransform)

            ' Create an inflation of the sps
            Dim vBoxInfSps As New BoundingBox(vSpsGeometryBBox.Min, vSpsGeometryBBox.Max)
            ' The enlarged box is used only for the Y and Z of each slice plane's origin. Those
            ' plane normals are world X, so only the X value actually places the plane.
            vBoxInfSps.Inflate(ivTolerance * 10)

            ' The guide curve goes through the centers of the sections of the profiles
            ' So instead of testing all the vertices of the sphere we just test a certain amount of planes along the x direction

            ' the thickness of the planes is the tenth part of the x length of the bounding box
            Dim vSliceSpacing As Double
            ' The spacing is one tenth of the X extent, and the loop runs from one spacing inside
            ' Min.X to one spacing inside Max.X. X from 0 to 10 gives slices at 1, 2, …, 9.
            vSliceSpacing = (vSpsGeometryBBox.Max.X - vSpsGeometryBBox.Min.X) / 10
            ' the local planes to be used 
            Dim vPlaneSpsLocal As Plane
            Dim vSpsCurveList As New List(Of Point3d)
            For vPlaneX As Double = vSpsGeometryBBox.Min.X + vSliceSpacing To vSpsGeometryBBox.Max.X - vSliceSpacing Step vSliceSpacing
                ' the local plane is assigned a new origin for each step
                vPlaneSpsLocal = New Plane(New Point3d(vPlaneX, vBoxInfSps.Min.Y, vBoxInfSps.Min.Z), Vector3d.XAxis)

                ' one list to collect all the curves in each iteration
                Dim vCurv2PtList As New List(Of Curve)
                ' output of mesh plane function
                Dim vMshPlaneOut As Polyline()
                For j As Integer = 0 To vMeshes.Count - 1
                    ' Mesh sections come back as polylines and are turned into NURBS curves so
                    ' they can share one list with the brep section curves.
                    vMshPlaneOut = Intersect.Intersection.MeshPlane(vMeshes(j), vPlaneSpsLocal)
                    If vMshPlaneOut IsNot Nothing Then
                        ' if the result is more than one polyline then add each one to the vcurve2ptlist as a curve
                        For k As Integer = 0 To vMshPlaneOut.Length - 1
                            vCurv2PtList.Add(vMshPlaneOut(k).ToNurbsCurve)
                        Next
                    End If
                Next

                ' with the plane we intersect with the breps
                Dim vBrpPlaneOut As Curve()
                Dim vBrpPlaneOutPoint As Point3d()
                For j As Integer = 0 To vBreps.Count - 1
                    vBrpPlaneOutPoint = Nothing
                    vBrpPlaneOut = Nothing
                    ' BrepPlane returns both curves and isolated points; only the curves feed the
                    ' section box, so point-only contacts are ignored.
                    Intersect.Intersection.BrepPlane(vBreps(j), vPlaneSpsLocal, ivTolerance, vBrpPlaneOut, vBrpPlaneOutPoint)
                    If Not vBrpPlaneOut Is Nothing Then
                        For k As Integer = 0 To vBrpPlaneOut.Length - 1
                            vCurv2PtList.Add(vBrpPlaneOut(k))
                        Next
                    End If
                Next
                ' we now unify all the curves to a single bounding box and assume it is the section of the sps at that plane
                Dim vSpsBaseBBox As BoundingBox = BoundingBox.Unset
                ' The guide point is the centre of the box around every section curve at this
                ' slice, merging all objects' sections into one centre.
                For j As Integer = 0 To vCurv2PtList.Count - 1
                    If j = 0 Then
                        vSpsBaseBBox = vCurv2PtList(j).GetBoundingBox(True)
                    Else
                        Dim vItemBBox As BoundingBox
                        vItemBBox = vCurv2PtList(j).GetBoundingBox(True)
                        vSpsBaseBBox.Union(vItemBBox)
                    End If
                Next
                ' A slice that cuts nothing leaves the box Unset and aborts the whole method, so
                ' every slice must cross some geometry.
                If vSpsBaseBBox.IsValid = False Then
                    Return Nothing
                End If
                ' finally we add the point to the list
                vSpsCurveList.Add(vSpsBaseBBox.Center)
            Next

            ' We interpolate a courve through all the crossing points
            Dim vSpsGuideCurve As Curve
            ' The slice centres come in increasing X order, so the degree-3 curve runs from low X
            ' to high X. If the call returns Nothing, the IsValid check throws and the Catch makes
            ' the method return Nothing.
            vSpsGuideCurve = Curve.CreateInterpolatedCurve(vSpsCurveList, 3)
            If vSpsGuideCurve.IsValid = False Then Return Nothing

            ' now if anything intersects we move the vertex
            Dim vCounterForProgressBAr As Integer = -1
            For i As Integer = 0 To vQuadSphere.Vertices.Count - 1
                Dim vLine2 As Line
                Dim vPercentage As Integer
                If i > 0 Then
                    ' CInt rounds the share of vertices done. With 1000 vertices, i = 250 gives
                    ' 25.
                    vPercentage = CInt(i / vQuadSphere.Vertices.Count * 100)
                    If vPercentage <> vCounterForProgressBAr Then
                        vCounterForProgressBAr = vPercentage
                        RhinoApp.Write("Hello progress is {0}%", vCounterForProgressBAr)
                    End If
                End If

                Dim vPlaneSpsTolerance As Plane
                ' The plane x = vertex.X picks the guide-curve point level with this vertex along
                ' world X.
                vPlaneSpsTolerance = New Plane(vQuadSphere.Vertices(i), Vector3d.XAxis)
                Dim vCPO As Intersect.CurveIntersections
                ' The vertex plane is intersected with the guide curve at ivTolerance, which is
                ' also the tolerance used for the brep projections below.
                vCPO = Intersect.Intersection.CurvePlane(vSpsGuideCurve, vPlaneSpsTolerance, ivTolerance)

                If vCPO IsNot Nothing Then
                    ' The plane must cut the curve at exactly one point; more than one hit, or an
                    ' overlap, aborts the method.
                    If vCPO.Count <> 1 OrElse vCPO.Item(0).IsPoint = False Then Return Nothing
                    vLine2 = New Line(vQuadSphere.Vertices(i), vCPO.Item(0).PointA)
                Else
                    ' When the intersection comes back as Nothing, a vertex past either end of the
                    ' curve in X is aimed at that end instead. A vertex inside the X range with no
                    ' intersection aborts.
                    If vQuadSphere.Vertices(i).X > vSpsGuideCurve.PointAtEnd.X Then
                        vLine2 = New Line(vQuadSphere.Vertices(i), vSpsGuideCurve.PointAtEnd)
                    ElseIf vQuadSphere.Vertices(i).X < vSpsGuideCurve.PointAtStart.X Then
                        vLine2 = New Line(vQuadSphere.Vertices(i), vSpsGuideCurve.PointAtStart)
                    Else
                        Return Nothing
                    End If
                End If

                ' we extend it
                vLine2.Extend(vSpsGeometryBBox.Diagonal.Length, vSpsGeometryBBox.Diagonal.Length)

                ' points to sort
                Dim vPointsList As List(Of Point3d)
                vPointsList = New List(Of Point3d)
                ' output of meshline函數
                Dim vPoints As Point3d()
                ' with the line we intersect with the meshes
                For j As Integer = 0 To vMeshes.Count - 1
                    ' Mesh hits are found along the extended vertex-to-curve line.
                    vPoints = Intersect.Intersection.MeshLine(vMeshes(j), vLine2, Nothing)
                    If Not vPoints Is Nothing AndAlso vPoints.Length > 0 Then
                        For k As Integer = 0 To vPoints.Length - 1
                            vPointsList.Add(vPoints(k))
                        Next
                    End If
                Next

                ' we project the vertex line on the breps
                Dim vCenterList As New List(Of Point3d)
                vCenterList.Add(vLine2.From)
                ' Breps are sampled by projecting a point of this vertex's line along its
                ' direction, so their hits lie on the line as the mesh hits do.
                vPoints = Intersect.Intersection.ProjectPointsToBreps(vBreps, vCenterList, vLine2.Direction, ivTolerance)
                If Not vPoints Is Nothing AndAlso vPoints.Length > 0 Then
                    For k As Integer = 0 To vPoints.Length - 1
                        vPointsList.Add(vPoints(k))
                    Next
                End If

                ' Candidates are ranked by distance from the line's outer end, and the smallest
                ' wins.
                If vPointsList.Count > 0 Then
                    ' if there are more than 0 intersections, we find the shortest one
                    Dim vDistToBox As Double = Double.MaxValue
                    Dim vClosestPointToCenter As Point3d = Point3d.Unset
                    For j As Integer = 0 To vPointsList.Count - 1
                        Dim vDist As Double = vLine2.From.DistanceTo(vPointsList(j))
                        If vDistToBox > vDist Then
                            vDistToBox = vDist
                            vClosestPointToCenter = New Point3d(vPointsList(j))
                        End If
                    Next
                    If vClosestPointToCenter.IsValid Then
                        ' The vertex is replaced by the nearest hit in single precision.
                        vQuadSphere.Vertices(i) = New Point3f(vClosestPointToCenter.X, vClosestPointToCenter.Y, vClosestPointToCenter.Z)
                    Else
                        Return Nothing
                    End If
                Else
                    ' Any vertex without hits ends the method with Nothing.
                    Return Nothing
                End If
            Next

            ' we rotate the mesh back
            vQuadSphere.Transform(vInverseOriginTranform)

            ' The returned mesh has had the reverse rotation about the world origin applied after
            ' all vertices were moved.
            Return vQuadSphere

        Catch ex As Exception

        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' given a point and a list of 3d objects, it finds the closest 3d object and returns the
    ''' normal of that object at the closest point.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function NormalAt(ivPtLocation As Point3d, iv3DObjs As List(Of GeometryBase), ByRef iovPtOnSurface As Point3d, ivTolerance As Double) As Vector3d
        ' Looks for the object surface nearest to ivPtLocation across breps, SubDs (converted to
        ' breps), surfaces, extrusions and meshes, keeping a running minimum distance. It returns
        ' that spot's unit normal and writes the spot to iovPtOnSurface. Other object types are
        ' ignored. On bad input, no hit or an exception, both outputs are Unset.
        Try
            ' Exit Try jumps past End Try, where the output point and the result are set to Unset.
            If Not ivPtLocation.IsValid = True Then Exit Try
            If iv3DObjs Is Nothing OrElse iv3DObjs.Count = 0 Then Exit Try
            If ivTolerance <= 0 Then Exit Try
            ' define layerattributes
            Dim vObjAttributes As New ObjectAttributes
            vObjAttributes.ColorSource = ObjectColorSource.ColorFromObject
            vObjAttributes.LayerIndex = RhinoDoc.ActiveDoc.Layers.CurrentLayerIndex
            ' outputs
            Dim vResult As Boolean
            Dim vA, vB As Double
            Dim vDistToClosestPoint As Double
            Dim vNormalOK As Vector3d = Vector3d.Unset
            Dim vPtOnSrf As Point3d
            ' The output starts Unset, so a run in which no object qualifies leaves no stale point
            ' from the caller.
            iovPtOnSurface = Point3d.Unset
            ' Double.MaxValue lets the first object found always become the current closest.
            Dim vCurrentClosestDistance As Double = Double.MaxValue
            For i As Integer = 0 To iv3DObjs.Count - 1
                If iv3DObjs(i).ObjectType = ObjectType.Brep Or iv3DObjs(i).ObjectType = ObjectType.SubD Then

                    Dim vBrep As Brep
                    If iv3DObjs(i).ObjectType = ObjectType.SubD Then
                        Dim vSubD As SubD
                        vSubD = lib_Cast.SubD(iv3DObjs(i))
                        vBrep = vSubD.ToBrep(SubDToBrepOptions.Default)
                    Else
                        vBrep = lib_Cast.Brep(iv3DObjs(i))
                    End If

                    Dim vClosestPoint As Point3d
                    Dim vIndex As ComponentIndex
                    Dim vBrepNormal As Vector3d
                    ' A maximum distance of 0 means no limit. The component index tells whether
                    ' the closest spot is on a face or on an edge or vertex, and that picks the
                    ' branch below.
                    vResult = vBrep.ClosestPoint(ivPtLocation, vClosestPoint, vIndex, vA, vB, 0, vBrepNormal)
                    If vResult = True Then
                        vDistToClosestPoint = ivPtLocation.DistanceTo(vClosestPoint)
                        If vCurrentClosestDistance > vDistToClosestPoint Then
                            ' An edge or vertex hit lies where faces meet, so the normals of all
                            ' faces within tolerance of the point are averaged. Two box faces with
                            ' normals (1,0,0) and (0,1,0) give (0.5,0.5,0), which the final
                            ' Unitize turns into about (0.707,0.707,0).
                            If Not vIndex.ComponentIndexType = ComponentIndexType.BrepFace Then
                                ' list to store results
                                Dim vClosestDistList As New List(Of Double)
                                Dim vClosestNormalList As New List(Of Vector3d)
                                Dim vClosestPtOnSrf As New List(Of Point3d)
                                For j As Integer = 0 To vBrep.Faces.Count - 1
                                    Dim vClosestNurbSrf As Surface
                                    ' ToNurbsSurface ignores the face's trims, so the closest
                                    ' point here is on the full underlying surface.
                                    vClosestNurbSrf = vBrep.Faces(j).ToNurbsSurface
                                    vResult = vClosestNurbSrf.ClosestPoint(ivPtLocation, vA, vB)
                                    If vResult = True Then
                                        vPtOnSrf = vClosestNurbSrf.PointAt(vA, vB)
                                        vDistToClosestPoint = ivPtLocation.DistanceTo(vPtOnSrf)
                                        ' Only faces within ivTolerance of the input point
                                        ' contribute. If the point is farther than that from every
                                        ' face, the list stays empty and this brep changes
                                        ' nothing.
                                        If vDistToClosestPoint < ivTolerance Then
                                            ' here we are inside the tolerance
                                            vClosestDistList.Add(vDistToClosestPoint)
                                            vClosestNormalList.Add(vClosestNurbSrf.NormalAt(vA, vB))
                                            vClosestPtOnSrf.Add(vPtOnSrf)
                                        End If
                                    End If
                                Next
                                If vClosestNormalList.Count > 0 Then
                                    ' we go throught all the vectors in the list and average them
                                    vDistToClosestPoint = 0
                                    Dim vNormalSum As New Vector3d(0, 0, 0)
                                    vPtOnSrf = Point3d.Origin
                                    For j As Integer = 0 To vClosestNormalList.Count - 1
                                        vDistToClosestPoint += vClosestDistList(j)
                                        vNormalSum.X += vClosestNormalList(j).X
                                        vNormalSum.Y += vClosestNormalList(j).Y
                                        vNormalSum.Z += vClosestNormalList(j).Z
                                        vPtOnSrf.X += vClosestPtOnSrf(j).X
                                        vPtOnSrf.Y += vClosestPtOnSrf(j).Y
                                        vPtOnSrf.Z += vClosestPtOnSrf(j).Z
                                    Next
                                    ' in theory they are all good
                                    vCurrentClosestDistance = vDistToClosestPoint / vClosestDistList.Count
                                    vNormalOK.X = vNormalSum.X / vClosestNormalList.Count
                                    vNormalOK.Y = vNormalSum.Y / vClosestNormalList.Count
                                    vNormalOK.Z = vNormalSum.Z / vClosestNormalList.Count
                                    iovPtOnSurface.X = vPtOnSrf.X / vClosestPtOnSrf.Count
                                    iovPtOnSurface.Y = vPtOnSrf.Y / vClosestPtOnSrf.Count
                                    iovPtOnSurface.Z = vPtOnSrf.Z / vClosestPtOnSrf.Count
                                End If
                            Else
                                Dim vClosestNurbSrf As Surface
                                ' The component index gives the face directly; the distance is
                                ' re-measured on that face's untrimmed surface before comparing
                                ' with the running minimum.
                                vClosestNurbSrf = vBrep.Faces(vIndex.Index).ToNurbsSurface
                                vResult = vClosestNurbSrf.ClosestPoint(ivPtLocation, vA, vB)
                                If vResult = True Then
                                    vPtOnSrf = vClosestNurbSrf.PointAt(vA, vB)
                                    vDistToClosestPoint = ivPtLocation.DistanceTo(vPtOnSrf)
                                    If vCurrentClosestDistance > vDistToClosestPoint Then
                                        vCurrentClosestDistance = vDistToClosestPoint
                                        vNormalOK = vClosestNurbSrf.NormalAt(vA, vB)
                                        iovPtOnSurface = New Point3d(vPtOnSrf)
                                    End If
                                End If

                            End If
                        End If
                    End If

                ElseIf iv3DObjs(i).ObjectType = ObjectType.Surface Or iv3DObjs(i).ObjectType = ObjectType.Extrusion Then
                    Dim vSrf As Surface
                    If iv3DObjs(i).ObjectType = ObjectType.Extrusion Then
                        Dim vExt As Extrusion = lib_Cast.Extrusion(iv3DObjs(i))
                        vSrf = vExt.ToNurbsSurface
                    Else
                        vSrf = lib_Cast.Surface(iv3DObjs(i))
                    End If
                    ' A surface, or the NURBS surface of an extrusion, is compared by the same
                    ' closest-point distance.
                    vResult = vSrf.ClosestPoint(ivPtLocation, vA, vB)
                    If vResult = True Then
                        vPtOnSrf = vSrf.PointAt(vA, vB)
                        vDistToClosestPoint = ivPtLocation.DistanceTo(vPtOnSrf)
                        If vCurrentClosestDistance > vDistToClosestPoint Then
                            vCurrentClosestDistance = vDistToClosestPoint
                            vNormalOK = vSrf.NormalAt(vA, vB)
                            iovPtOnSurface = New Point3d(vPtOnSrf)
                        End If
                    End If


                ElseIf iv3DObjs(i).ObjectType = ObjectType.Mesh Then
                    Dim vMesh As Mesh
                    vMesh = lib_Cast.Mesh(iv3DObjs(i))
                    Dim vClosestPoint As Point3d
                    Dim vNormal As Vector3d
                    Dim vFaceIndex As Integer
                    ' A maximum distance of 0 means no limit. A negative face index means no
                    ' closest point was found, and the mesh is then skipped.
                    vFaceIndex = vMesh.ClosestPoint(ivPtLocation, vClosestPoint, vNormal, 0)
                    If Not vFaceIndex < 0 Then
                        vDistToClosestPoint = ivPtLocation.DistanceTo(vClosestPoint)
                        If vCurrentClosestDistance > vDistToClosestPoint Then
                            vCurrentClosestDistance = vDistToClosestPoint
                            vNormalOK = New Vector3d(vNormal)
                            iovPtOnSurface = New Point3d(vClosestPoint)
                        End If
                    End If

                End If
            Next
            ' An Unset normal means no object qualified, which falls through to the Unset result.
            If vNormalOK.IsValid = False Then Exit Try
            ' Averaged or raw surface normals may not be unit length, so the result is always
            ' unitized before returning.
            vNormalOK.Unitize()
            Return vNormalOK

        Catch ex As Exception

        End Try
        iovPtOnSurface = Point3d.Unset
        Return Vector3d.Unset

    End Function


    ''' <summary>
    ''' given a point and a surface, tells you its distance from the surface and the normal to the surface facing the point.
    ''' </summary>
    ''' <param name="ivPtLocation">Point from which measure the distance</param>
    ''' <param name="ivSurface">Surface to measure</param>
    ''' <param name="iovNormal">Normal to the surfce starting from the point at minimum distance</param>
    ''' <param name="iovClosestDistance">Minimum distance from the measured surface</param>
    ''' <remarks></remarks>
    Public Shared Function NormalAtSurface(ivPtLocation As Point3d, ivSurface As Surface, ByRef iovNormal As Vector3d, ByRef iovClosestDistance As Double, ByRef iovPtAtSurface As Point3d) As Boolean
        ' Updates the ByRef normal, distance and point only when this surface is closer than the
        ' incoming iovClosestDistance, so calling it over several surfaces keeps the nearest one.
        ' The caller must seed the distance, for example with Double.MaxValue, and pass a valid
        ' normal. The method returns True after a successful query even when nothing was updated.
        Try
            If ivPtLocation.IsValid = False Then Return False
            If ivSurface Is Nothing OrElse ivSurface.IsValid = False Then Return False
            ' The incoming normal must already be valid, so a first call needs a valid placeholder
            ' vector.
            If iovNormal.IsValid = False Then Return False

            Dim Result As Boolean
            Dim A, B As Double


            Result = ivSurface.ClosestPoint(ivPtLocation, A, B)
            If Result = True Then
                Dim vPtOnSrf As Point3d
                vPtOnSrf = ivSurface.PointAt(A, B)
                Dim vDistToClosestPoint As Double
                vDistToClosestPoint = ivPtLocation.DistanceTo(vPtOnSrf)
                ' Equal distances do not replace the stored result; the first surface at a given
                ' distance wins.
                If iovClosestDistance > vDistToClosestPoint Then
                    iovClosestDistance = vDistToClosestPoint
                    iovNormal = ivSurface.NormalAt(A, B)
                    iovPtAtSurface = New Point3d(vPtOnSrf)
                End If
            End If

            Return True
        Catch ex As Exception

        End Try
        Return False
    End Function


    ''' <summary>
    ''' Makes the planes' Z axes point consistently. Each plane casts a ray both ways to the walls
    ''' of one box that holds the objects, magnets and plane origins. Planes are chained, each
    ''' flipped to agree with the one before. Then all are flipped together if the forward side is
    ''' farther from the magnets, or without magnets, if the forward rays are longer on average. The
    ''' ivPlanes list is changed in place, and the output has one entry per input with Unset for
    ''' invalid planes.
    ''' </summary>
    Public Shared Function NormalsUnify(ivPlanes As List(Of Plane), ivBrepObjs As List(Of Brep), ivMeshObjs As List(Of Mesh), ivTolerance As Double, ByRef iovErrors As List(Of Point3d), Optional optBrepsDirectionMagnet As List(Of Brep) = Nothing) As List(Of Plane)


        Try
            If ivPlanes Is Nothing OrElse ivPlanes.Count = 0 Then Return Nothing
            If ivTolerance <= 0 Then Return Nothing

            ' cleanout the errors
            iovErrors = New List(Of Point3d)

            ' Create a bounding box of the objects
            Dim vBboxObjs As BoundingBox
            ' Starting Unset lets each of the three loops seed the box from whichever list is
            ' first non-empty.
            vBboxObjs = BoundingBox.Unset
            ' if the input list of breps or meshes is valid we get some bounding boxes
            If ivBrepObjs IsNot Nothing AndAlso ivBrepObjs.Count > 0 Then
                For i As Integer = 0 To ivBrepObjs.Count - 1
                    If vBboxObjs.IsValid = False Then
                        vBboxObjs = ivBrepObjs(i).GetBoundingBox(True)
                    Else
                        Dim vBboxItem As BoundingBox
                        vBboxItem = ivBrepObjs(i).GetBoundingBox(True)
                        vBboxObjs.Union(vBboxItem)
                    End If
                Next
            End If
            If ivMeshObjs IsNot Nothing AndAlso ivMeshObjs.Count > 0 Then
                For i As Integer = 0 To ivMeshObjs.Count - 1
                    If vBboxObjs.IsValid = False Then
                        vBboxObjs = ivMeshObjs(i).GetBoundingBox(True)
                    Else
                        Dim vBboxItem As BoundingBox
                        vBboxItem = ivMeshObjs(i).GetBoundingBox(True)
                        vBboxObjs.Union(vBboxItem)
                    End If
                Next
            End If
            If Not optBrepsDirectionMagnet Is Nothing AndAlso optBrepsDirectionMagnet.Count > 0 Then
                For i As Integer = 0 To optBrepsDirectionMagnet.Count - 1
                    If vBboxObjs.IsValid = False Then
                        vBboxObjs = optBrepsDirectionMagnet(i).GetBoundingBox(True)
                    Else
                        Dim vBboxItem As BoundingBox
                        vBboxItem = optBrepsDirectionMagnet(i).GetBoundingBox(True)
                        vBboxObjs.Union(vBboxItem)
                    End If
                Next
            End If

            ' then we get the bounding boxes of the planes
            Dim vPtCloud As New PointCloud
            For i As Integer = 0 To ivPlanes.Count - 1
                If ivPlanes(i).IsValid Then
                    vPtCloud.Add(ivPlanes(i).Origin)
                End If
            Next
            Dim vBboxPlanes As BoundingBox
            vBboxPlanes = vPtCloud.GetBoundingBox(True)

            ' we get them together
            Dim vBboxFinal As BoundingBox
            ' With no objects at all, the box comes from the plane origins alone.
            If vBboxObjs.IsValid = False Then
                vBboxFinal = New BoundingBox(vBboxPlanes.Min, vBboxPlanes.Max)
            Else
                vBboxObjs.Union(vBboxPlanes)
                vBboxFinal = vBboxObjs
            End If
            Dim vBoxFinal As Box
            ' The final box becomes a brep so the plane rays can be intersected with its walls.
            vBoxFinal = New Box(vBboxFinal)
            Dim vBrepFinal As Brep
            vBrepFinal = vBoxFinal.ToBrep

            ' We make the list of lines commin out of the planes center and in plus and minus zaxis direction
            Dim vVectorException As Vector3d
            Dim vLine As Line
            Dim vLinesForward As New List(Of Line)
            Dim vLinesBackwards As New List(Of Line)
            For i As Integer = 0 To ivPlanes.Count - 1
                If ivPlanes(i).IsValid Then
                    ' A ray as long as the box diagonal starting inside the box always reaches a
                    ' wall.
                    vLine = New Line(ivPlanes(i).Origin, ivPlanes(i).ZAxis, vBboxFinal.Diagonal.Length)
                    Dim vCurve As Curve
                    vCurve = vLine.ToNurbsCurve
                    Dim vOverlapCurves() As Curve = Nothing
                    Dim vIntersectPoints() As Point3d = Nothing
                    ' The ray is intersected with the box brep at ivTolerance. Overlap curves are
                    ' collected but not used.
                    Intersect.Intersection.CurveBrep(vCurve, vBrepFinal, ivTolerance, vOverlapCurves, vIntersectPoints)
                    If vIntersectPoints IsNot Nothing AndAlso vIntersectPoints.Length = 1 Then
                        ' With exactly one wall hit, the ray is cut there, so its end is the wall
                        ' point and its length is the distance to that wall. With zero or several
                        ' hits it keeps the full diagonal length.
                        vLine = New Line(vLine.From, vIntersectPoints(0))
                    End If
                    vLinesForward.Add(vLine)

                    vVectorException = ivPlanes(i).ZAxis
                    vVectorException.Reverse()
                    vLine = New Line(ivPlanes(i).Origin, vVectorException, vBboxFinal.Diagonal.Length)
                    vCurve = vLine.ToNurbsCurve
                    vOverlapCurves = Nothing
                    vIntersectPoints = Nothing
                    Intersect.Intersection.CurveBrep(vCurve, vBrepFinal, ivTolerance, vOverlapCurves, vIntersectPoints)
                    If vIntersectPoints IsNot Nothing AndAlso vIntersectPoints.Length = 1 Then
                        vLine = New Line(vLine.From, vIntersectPoints(0))
                    End If
                    vLinesBackwards.Add(vLine)
                Else
                    ' Unset entries keep both ray lists index-aligned with ivPlanes.
                    vLinesForward.Add(Line.Unset)
                    vLinesBackwards.Add(Line.Unset)
                End If
            Next

            ' we find what if any is the common end point of the lines
            Dim vCommonEndOfLines As Point3d
            vCommonEndOfLines = Point3d.Unset
            For i As Integer = 0 To ivPlanes.Count - 1
                If ivPlanes(i).IsValid Then
                    If vCommonEndOfLines.IsValid = False Then
                        ' The first valid plane is the reference, and its orientation is never
                        ' changed by this chaining pass.
                        vCommonEndOfLines = vLinesForward(i).To
                    Else
                        Dim vDistLineForward As Double = vCommonEndOfLines.DistanceTo(vLinesForward(i).To)
                        Dim vDistLineBackwards As Double = vCommonEndOfLines.DistanceTo(vLinesBackwards(i).To)

                        ' If the backward end is nearer the previous plane's forward end, this
                        ' plane points the other way and is flipped. Previous forward end
                        ' (10,0,0), this forward end (0,0,0), backward end (9,0,0): 10 > 1, so it
                        ' flips.
                        If vDistLineForward > vDistLineBackwards Then
                            ' here we have to swap the direcrion of the plane
                            vVectorException = ivPlanes(i).YAxis
                            vVectorException.Reverse()
                            Dim vNewPlane As Plane
                            ' Reversing Y while keeping X turns Z = X × Y into its negative, so
                            ' the normal flips while the origin and X axis stay.
                            vNewPlane = New Plane(ivPlanes(i).Origin, ivPlanes(i).XAxis, vVectorException)
                            ivPlanes(i) = New Plane(vNewPlane)
                            ' we swap the equivalent lines
                            vLine = New Line(vLinesForward(i).From, vLinesForward(i).To)
                            ' Swapping the rays keeps each plane's forward ray on its current +Z
                            ' side for the later checks.
                            vLinesForward(i) = New Line(vLinesBackwards(i).From, vLinesBackwards(i).To)
                            vLinesBackwards(i) = New Line(vLine.From, vLine.To)
                        End If
                        ' The reference moves to this plane's forward end, so agreement propagates
                        ' along the list order and each plane is compared only with its
                        ' predecessor.
                        vCommonEndOfLines = vLinesForward(i).To
                    End If
                End If
            Next

            Dim vTotalLengthForwards As Double
            Dim vTotalLengthBackwards As Double
            If Not optBrepsDirectionMagnet Is Nothing AndAlso optBrepsDirectionMagnet.Count > 0 Then
                ' get the distance from the two lines to the direction magnet breps
                Dim vClosestPoint As Point3d
                Dim vClosestPointLineF As Double
                Dim vClosestPointLineB As Double
                For i As Integer = 0 To ivPlanes.Count - 1
                    If ivPlanes(i).IsValid Then
                        ' For each end of each ray, the distance to the nearest magnet brep is
                        ' found, and these minima are summed over all valid planes.
                        Dim vDistLineForward As Double = Double.MaxValue
                        Dim vDistLineBackwards As Double = Double.MaxValue
                        For j As Integer = 0 To optBrepsDirectionMagnet.Count - 1
                            vClosestPoint = optBrepsDirectionMagnet(j).ClosestPoint(vLinesForward(i).To)
                            vClosestPointLineF = vClosestPoint.DistanceTo(vLinesForward(i).To)
                            If vDistLineForward > vClosestPointLineF Then vDistLineForward = vClosestPointLineF
                        Next
                        vTotalLengthForwards += vDistLineForward
                        For j As Integer = 0 To optBrepsDirectionMagnet.Count - 1
                            vClosestPoint = optBrepsDirectionMagnet(j).ClosestPoint(vLinesBackwards(i).To)
                            vClosestPointLineB = vClosestPoint.DistanceTo(vLinesBackwards(i).To)
                            If vDistLineBackwards > vClosestPointLineB Then vDistLineBackwards = vClosestPointLineB
                        Next
                        vTotalLengthBackwards += vDistLineBackwards
                    End If

                Next

                ' here we can decide which one is closer and if it is more convenient to invert the list
                If vTotalLengthForwards > vTotalLengthBackwards Then
                    For i As Integer = 0 To ivPlanes.Count - 1

                        ' here we have to swap the direcrion of the plane
                        vVectorException = ivPlanes(i).YAxis
                        vVectorException.Reverse()
                        Dim vNewPlane As Plane
                        vNewPlane = New Plane(ivPlanes(i).Origin, ivPlanes(i).XAxis, vVectorException)
                        ivPlanes(i) = New Plane(vNewPlane)

                    Next
                End If
            Else
                ' here we must asses the fact that it is more convinient to reverse the planes
                For i As Integer = 0 To ivPlanes.Count - 1
                    If ivPlanes(i).IsValid Then
                        ' Both sums are divided by the same count, so comparing them is the same
                        ' as comparing the total lengths. Forward lengths 3 and 5 against backward
                        ' 7 and 5 give 4 against 6, so nothing flips.
                        vTotalLengthForwards += vLinesForward(i).Length / ivPlanes.Count
                        vTotalLengthBackwards += vLinesBackwards(i).Length / ivPlanes.Count
                    End If
                Next
                ' If the forward rays are longer on average, all planes flip, so the normals end
                ' up pointing toward the nearer box walls overall.
                If vTotalLengthForwards > vTotalLengthBackwards Then
                    For i As Integer = 0 To ivPlanes.Count - 1

                        ' here we have to swap the direcrion of the plane
                        vVectorException = ivPlanes(i).YAxis
                        vVectorException.Reverse()
                        Dim vNewPlane As Plane
                        vNewPlane = New Plane(ivPlanes(i).Origin, ivPlanes(i).XAxis, vVectorException)
                        ivPlanes(i) = New Plane(vNewPlane)

                    Next

                End If
            End If

            Dim vOutput As New List(Of Plane)
            For i As Integer = 0 To ivPlanes.Count - 1
                If ivPlanes(i).IsValid Then
                    Dim vNewPlane As Plane
                    ' Each output plane is rebuilt from origin, X and Y, so the output list is
                    ' separate from ivPlanes, whose entries were replaced in place above.
                    vNewPlane = New Plane(ivPlanes(i).Origin, ivPlanes(i).XAxis, ivPlanes(i).YAxis)
                    vOutput.Add(vNewPlane)
                Else
                    vOutput.Add(Plane.Unset)
                End If
            Next
            Return vOutput

        Catch ex As Exception

        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Sorts the GeometryBase objects into breps (from breps, surfaces, extrusions and SubDs) and
    ''' meshes, then calls the list-based overload. Object types not listed are ignored, and the
    ''' optional magnet surface becomes a one-brep list.
    ''' </summary>
    Public Shared Function NormalsUnify(ivPlanes As List(Of Plane), iv3DObjs As List(Of GeometryBase), ivTolerance As Double, Optional optSrfDirectionMagnet As Surface = Nothing) As List(Of Plane)
        Try
            If ivPlanes Is Nothing OrElse ivPlanes.Count = 0 Then Return Nothing
            If iv3DObjs Is Nothing OrElse iv3DObjs.Count = 0 Then Return Nothing
            If ivTolerance <= 0 Then Return Nothing

            ' Get all the types of 3d objects into appropriate lists of breps and meshes to have them either way
            Dim vBrepTotalList As New List(Of Brep)
            Dim vMeshTotalList As New List(Of Mesh)

            For i As Integer = 0 To iv3DObjs.Count - 1
                If iv3DObjs(i).ObjectType = ObjectType.Brep Then ' is brep
                    Dim vBrep As Brep
                    vBrep = lib_Cast.Brep(iv3DObjs(i))
                    vBrepTotalList.Add(vBrep)
                ElseIf iv3DObjs(i).ObjectType = ObjectType.Surface Then ' is srf
                    Dim vSrf As Surface
                    vSrf = lib_Cast.Surface(iv3DObjs(i))
                    vBrepTotalList.Add(vSrf.ToBrep)
                ElseIf iv3DObjs(i).ObjectType = ObjectType.Extrusion Then ' is Extrusion
                    Dim vExt As Extrusion
                    vExt = lib_Cast.Extrusion(iv3DObjs(i))
                    vBrepTotalList.Add(vExt.ToBrep)
                ElseIf iv3DObjs(i).ObjectType = ObjectType.SubD Then ' is subd
                    Dim vSubD As SubD
                    vSubD = lib_Cast.SubD(iv3DObjs(i))
                    Dim vBrep As Brep
                    vBrep = vSubD.ToBrep(SubDToBrepOptions.Default)
                    vBrepTotalList.Add(vBrep)
                ElseIf iv3DObjs(i).ObjectType = ObjectType.Mesh Then ' is mesh
                    Dim vMesh As Mesh
                    vMesh = lib_Cast.Mesh(iv3DObjs(i))
                    vMeshTotalList.Add(vMesh)
                End If
            Next
            Dim vSrfDirectionMagnet As List(Of Brep) = Nothing
            If Not optSrfDirectionMagnet Is Nothing Then
                vSrfDirectionMagnet = New List(Of Brep)
                vSrfDirectionMagnet.Add(optSrfDirectionMagnet.ToBrep)
            End If

            ' The core overload needs a ByRef error list; it is filled by that call and then
            ' dropped.
            Dim ivError As List(Of Point3d) = Nothing

            Return lib_3D.NormalsUnify(ivPlanes, vBrepTotalList, vMeshTotalList, ivTolerance, ivError, vSrfDirectionMagnet)

        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Turns each point into a plane at its location with its direction as the normal, unifies the
    ''' planes against the objects, and rebuilds the points from the resulting planes. Invalid
    ''' points go through as Unset.
    ''' </summary>
    Public Shared Function NormalsUnify(ivPoints As List(Of XYZIJKD), iv3DObjs As List(Of GeometryBase), ivTolerance As Double, Optional OptSrfSave As Surface = Nothing) As List(Of XYZIJKD)
        Try
            If ivPoints Is Nothing OrElse ivPoints.Count = 0 Then Return Nothing
            If iv3DObjs Is Nothing OrElse iv3DObjs.Count = 0 Then Return Nothing
            If ivTolerance <= 0 Then Return Nothing
            Dim vListOfPlanes As New List(Of Plane)
            For i As Integer = 0 To ivPoints.Count - 1
                If ivPoints(i).IsValid Then
                    Dim vPlaneTemp As New Plane(ivPoints(i).Location.Point3d, ivPoints(i).Direction.Vector3d)
                    vListOfPlanes.Add(vPlaneTemp)
                Else
                    vListOfPlanes.Add(Plane.Unset)
                End If
            Next
            Dim vNewPlanes As List(Of Plane) = NormalsUnify(vListOfPlanes, iv3DObjs, ivTolerance, OptSrfSave)
            If vNewPlanes Is Nothing Then Return Nothing
            ' A count mismatch would break the one-to-one pairing with the input, so it returns
            ' Nothing.
            If Not vNewPlanes.Count = ivPoints.Count Then Return Nothing

            Dim vOutOutput As New List(Of XYZIJKD)
            For i As Integer = 0 To vNewPlanes.Count - 1
                If vNewPlanes(i).IsValid Then
                    Dim vPoint As New XYZIJKD(vNewPlanes(i))
                    vOutOutput.Add(vPoint)
                Else
                    vOutOutput.Add(XYZIJKD.Unset)
                End If
            Next

            Return vOutOutput
        Catch ex As Exception

        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Turns each line into a plane at its start with its direction as the normal, then rebuilds
    ''' each line from the plane's normal with the original length. A flipped line keeps its start
    ''' and points the other way: (0,0,0)-(0,0,5) becomes (0,0,0)-(0,0,-5).
    ''' </summary>
    Public Shared Function NormalsUnify(ivLines As List(Of Line), iv3DObjs As List(Of GeometryBase), ivTolerance As Double, Optional OptSrfSave As Surface = Nothing) As List(Of Line)
        Try
            If ivLines Is Nothing OrElse ivLines.Count = 0 Then Return Nothing
            If iv3DObjs Is Nothing OrElse iv3DObjs.Count = 0 Then Return Nothing
            If ivTolerance <= 0 Then Return Nothing
            Dim vListOfPlanes As New List(Of Plane)
            For i As Integer = 0 To ivLines.Count - 1
                If ivLines(i).IsValid Then
                    Dim vPlaneTemp As New Plane(ivLines(i).From, ivLines(i).Direction)
                    vListOfPlanes.Add(vPlaneTemp)
                Else
                    vListOfPlanes.Add(Plane.Unset)
                End If
            Next
            Dim vNewPlanes As List(Of Plane) = NormalsUnify(vListOfPlanes, iv3DObjs, ivTolerance, OptSrfSave)
            If vNewPlanes Is Nothing Then Return Nothing
            If Not vNewPlanes.Count = ivLines.Count Then Return Nothing

            Dim vOutOutput As New List(Of Line)
            For i As Integer = 0 To vNewPlanes.Count - 1
                If vNewPlanes(i).IsValid Then
                    Dim vPoint As New Line(vNewPlanes(i).Origin, vNewPlanes(i).Normal, ivLines(i).Length)
                    vOutOutput.Add(vPoint)
                Else
                    vOutOutput.Add(Line.Unset)
                End If
            Next

            Return vOutOutput
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Measures the direction's elevation above the horizontal in degrees and clamps it into [min,
    ''' max]. It then, if ivRotation is not zero, turns the direction toward world Z by ivRotation
    ''' within the vertical plane that holds it. The point is updated through ByRef, and helper
    ''' lines are added to the active document.
    ''' </summary>
    Public Shared Function NormalZLimits(ByRef iovPoint As XYZIJKD, ivRotation As Double, ivMinRotation As Double, ivMaxRotation As Double) As Boolean
        Try
            If iovPoint.IsValid = False Then Return False

            ' the attributes of the lines added to the document
            Dim vAttr As New ObjectAttributes
            vAttr.ColorSource = ObjectColorSource.ColorFromObject
            Dim vCurrentAngle As Double
            ' Limits given in reverse order are swapped, so 30 and -10 become the range -10 to 30.
            If ivMinRotation > ivMaxRotation Then
                Dim vTemp As Double
                vTemp = ivMaxRotation
                ivMaxRotation = ivMinRotation
                ivMinRotation = vTemp
            End If

            ' The clamp runs only when at least one limit lies strictly between -180 and 180.
            If (ivMinRotation > -180 And ivMinRotation < 180) Or (ivMaxRotation < 180 And ivMaxRotation > -180) Then

                ' A length-10 line is used just to carry the direction through the transforms.
                Dim vVec As New Line(iovPoint.Location.Point3d, iovPoint.Direction.Vector3d, 10)
                ' first we check with the horizontality of the vector 
                Dim vHorizontalVec As New Line(New Point3d(vVec.FromX, vVec.FromY, 0), New Point3d(vVec.ToX, vVec.ToY, 0))
                ' we rotate vvec so that its horizontal projection lies on the x axis
                Dim vMaxVrfTrans As Transform
                ' Both vectors are horizontal, so this rotation turns about a vertical axis
                ' through the start point and puts the line into the world XZ plane.
                vMaxVrfTrans = Transform.Rotation(vHorizontalVec.Direction, Vector3d.XAxis, vVec.From)
                ' we still have to assess if pointing up or down
                ' the angle between the line vec and the global x axis (1,0,0) gives us the angle between the two
                vVec.Transform(vMaxVrfTrans)
                ' VectorAngle is unsigned. The sign is set next: if the direction is closer to -Z
                ' than to +Z, the angle becomes negative. (1,0,1) gives +45, and (1,0,-1) gives an
                ' angle of 135 to +Z against 45 to -Z, so -45.
                vCurrentAngle = RhinoMath.ToDegrees(Vector3d.VectorAngle(vVec.Direction, Vector3d.XAxis))
                ' the angle is negative when the vector is closer to the negative z direction than to the z axis
                Dim vAngleZAxis As Double = RhinoMath.ToDegrees(Vector3d.VectorAngle(vVec.Direction, Vector3d.ZAxis))
                Dim vZVec As Vector3d = Vector3d.ZAxis
                vZVec.Reverse()
                Dim vAngleZVec As Double = RhinoMath.ToDegrees(Vector3d.VectorAngle(vVec.Direction, vZVec))
                If vAngleZAxis > vAngleZVec Then vCurrentAngle = -vCurrentAngle
                ' Here we have the current angle of the vector from the its horizontal plane
                ' now we check the angle with the given limits
                If vCurrentAngle < ivMinRotation Or vCurrentAngle > ivMaxRotation Then

                    ' we create a line along the x axis
                    Dim vRotatedLine As New Line(vVec.From, Vector3d.XAxis, 10)

                    'now that we know that the rotation is out of limits, we rotate it properly
                    If vCurrentAngle < ivMinRotation Then
                        ' Rotating the X axis about Y by minus the limit raises it by the limit.
                        ' With a limit of 10, X becomes (cos 10°, 0, sin 10°), an elevation of
                        ' 10°.
                        vMaxVrfTrans = Transform.Rotation(RhinoMath.ToRadians(-ivMinRotation), Vector3d.YAxis, vRotatedLine.From)
                        vAttr.ObjectColor = Drawing.Color.Red
                    Else
                        vMaxVrfTrans = Transform.Rotation(RhinoMath.ToRadians(-ivMaxRotation), Vector3d.YAxis, vRotatedLine.From)
                        vAttr.ObjectColor = Drawing.Color.Blue
                    End If
                    ' The helper line now points along the clamped elevation, still in the XZ
                    ' plane.
                    vRotatedLine.Transform(vMaxVrfTrans)

                    vAttr.ObjectColor = Drawing.Color.Gray
                    ' The line is added before and after it is turned back, so the document gets
                    ' both helper lines.
                    RhinoDoc.ActiveDoc.Objects.AddLine(vRotatedLine, vAttr)

                    ' we push back the line
                    vMaxVrfTrans = Transform.Rotation(Vector3d.XAxis, vHorizontalVec.Direction, vVec.From)
                    ' The reverse horizontal rotation restores the original heading, keeping only
                    ' the clamped elevation.
                    vRotatedLine.Transform(vMaxVrfTrans)
                    RhinoDoc.ActiveDoc.Objects.AddLine(vRotatedLine, vAttr)
                    iovPoint.Direction = New IJK(vRotatedLine.Direction)
                End If
            End If

            ' A zero rotation skips the second step and leaves the clamped direction as is.
            If ivRotation = 0 Then Return True

            ' Here we have the line vec is within the limits of vertical rotation. We can rotate it on the z. 
            Dim vLine As New Line(iovPoint.Location.Point3d, iovPoint.Direction.Vector3d, 10)
            vAttr.ObjectColor = Drawing.Color.DarkGreen

            ' the current vector will be rotated around z according to ivRotation
            Dim vZRotationPlane As New Plane(iovPoint.Location.Point3d, iovPoint.Direction.Vector3d, Vector3d.ZAxis)
            ' We now create a vector 1 unit long pointing in the global x direction. 
            ' It is rotated by ivRotation around the z axis counterclockwise (if we place the object in an xy plane
            ' with x to the right)
            Dim vZRotationLine As Vector3d
            ' Turning world X about Z by ivRotation gives (cos r, sin r, 0); for 30° that is
            ' (0.866, 0.5, 0).
            vZRotationLine = Vector3d.XAxis
            Dim vUpDownRotTrans As Transform
            vUpDownRotTrans = Transform.Rotation(RhinoMath.ToRadians(ivRotation), Vector3d.ZAxis, Point3d.Origin)
            vZRotationLine.Transform(vUpDownRotTrans)
            ' vZRotationLine is transformed from the world xy plane to vzrotationplane
            vUpDownRotTrans = Transform.PlaneToPlane(Plane.WorldXY, vZRotationPlane)
            ' Mapping world XY onto a plane whose X is the current direction and whose Y comes
            ' from world Z makes the rotation happen in the vertical plane of the direction. Only
            ' the rotation applies to a vector, not the translation. Direction (1,0,0) with 30°
            ' becomes (0.866, 0, 0.5).
            vZRotationLine.Transform(vUpDownRotTrans)
            iovPoint.Direction = New IJK(vZRotationLine)

            Dim vWorldVecZPlane As New Line(iovPoint.Location.Point3d, vZRotationLine, 10)
            vAttr.ObjectColor = Drawing.Color.DarkGray
            ' The final direction is also drawn into the active document as a length-10 line.
            RhinoDoc.ActiveDoc.Objects.AddLine(vWorldVecZPlane, vAttr)
            Return True
        Catch ex As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' Creates a rectangle cage by script. It turns off redraw, records the existing cages, selects
    ''' the captive objects, runs the world top CPlane and CageEdit commands, and returns the one
    ''' cage whose Id was not there before. The success path deselects the captives and turns redraw
    ''' back on. The failure path unselects everything, turns redraw on and returns Nothing.
    ''' </summary>
    Public Shared Function CageRectangle_Script(ivCaptiveObjs As List(Of Rhino.DocObjects.RhinoObject), ivAccurateDeformation As Boolean, vBBox As BoundingBox, ivPointCount As Point2d, ivDecimalResolution As Integer) As Rhino.DocObjects.RhinoObject

        ' Redraw is turned off and the selection cleared before validation, so each exit below
        ' must turn redraw back on, which both return paths do.
        RhinoDoc.ActiveDoc.Views.RedrawEnabled = False
        RhinoDoc.ActiveDoc.Objects.UnselectAll()
        Try
            If ivCaptiveObjs Is Nothing OrElse ivCaptiveObjs.Count = 0 Then Exit Try
            If Not vBBox.IsValid Then Exit Try
            If Not ivPointCount.IsValid Then Exit Try
            ' A negative decimal count becomes 0, so coordinates are formatted with no decimals.
            If ivDecimalResolution < 0 Then ivDecimalResolution = 0

            ' vars
            Dim vCageObject As DocObjects.RhinoObject
            Dim vBeforeObjs(), vAfterObjs() As Rhino.DocObjects.RhinoObject

            ' define deformation type
            Dim vDeformationType As String
            vDeformationType = "_Deformation=_Fast "
            If ivAccurateDeformation Then vDeformationType = "_Deformation=_Accurate "

            ' Format bbox coordinates
            Dim vCorner As String
            vCorner = lib_Math.FormatNumber(vBBox.Min.X, ivDecimalResolution)
            Dim CPY As String = lib_Math.FormatNumber(vBBox.Min.Y, ivDecimalResolution)
            Dim CPZ As String = lib_Math.FormatNumber(vBBox.Min.Z, ivDecimalResolution)
            Dim vPoint1, vPoint2 As String
            ' Coordinates are joined as x,y,z text for the command line. Both corners reuse the
            ' Min.Z text, so the rectangle lies at the box's lowest Z.
            vPoint1 = vCorner & "," & CPY & "," & CPZ
            vCorner = lib_Math.FormatNumber(vBBox.Max.X, ivDecimalResolution)
            CPY = lib_Math.FormatNumber(vBBox.Max.Y, ivDecimalResolution)
            vPoint2 = vCorner & "," & CPY & "," & CPZ

            ' here the pointcounts
            Dim vControlPointCountX As Double = ivPointCount.X
            ' Fewer than two control points per direction is raised to two.
            If vControlPointCountX < 2 Then vControlPointCountX = 2
            Dim vControlPointsX As String
            vControlPointsX = lib_Math.FormatNumber(vControlPointCountX, 0)
            Dim vControlPointCountY As Double = ivPointCount.Y
            If vControlPointCountY < 2 Then vControlPointCountY = 2
            Dim vControlPointsY As String
            vControlPointsY = lib_Math.FormatNumber(vControlPointCountY, 0)
            Dim vXDegree, vYDegree As String
            ' The degree is the point count minus one, capped at 3: count 2 gives 1, count 3 gives
            ' 2, and 5 gives 3. The check compares formatted text, so it depends on
            ' lib_Math.FormatNumber giving exactly "2" or "3".
            If vControlPointsX = "2" Then
                vXDegree = "1"
            ElseIf vControlPointsX = "3" Then
                vXDegree = "2"
            Else
                vXDegree = "3"
            End If
            If vControlPointsY = "2" Then
                vYDegree = "1"
            ElseIf vControlPointsY = "3" Then
                vYDegree = "2"
            Else
                vYDegree = "3"
            End If

            ' Cages present before the command are recorded so the new one can be told apart
            ' afterwards.
            vBeforeObjs = RhinoDoc.ActiveDoc.Objects.FindByObjectType(ObjectType.Cage)
            ' select objects
            Dim vVal As Boolean
            For i As Integer = 0 To ivCaptiveObjs.Count - 1
                ' CageEdit works on the current selection, so the captive objects must be selected
                ' before the script runs.
                ivCaptiveObjs(i).Select(True)
            Next
            ' The script is run without echo; the leading "!" and "-" ask Rhino to cancel any
            ' running command and to use the command-line form.
            vVal = RhinoApp.RunScript("!-_CPlane _World _Top", False)
            If Not vVal Then Exit Try
            RhinoApp.RunScript("!-_CageEdit " & vDeformationType & "_Rectangle " & vPoint1 & " " & vPoint2 & " _UPointCount=" & vControlPointsX & " _VPointCount=" & vControlPointsY & " _UDegree=" & vXDegree & " _VDegree=" & vYDegree & " _Enter _Global", False)

            If Not vVal Then Exit Try

            vCageObject = Nothing
            ' The new cage is the first one whose Id, compared as upper-case text, matches none of
            ' the earlier cages. If none is new, Nothing is returned.
            vAfterObjs = RhinoDoc.ActiveDoc.Objects.FindByObjectType(ObjectType.Cage)
            For i As Integer = 0 To vAfterObjs.Length - 1
                Dim vResult As Boolean
                vResult = False
                For j As Integer = 0 To vBeforeObjs.Length - 1
                    If vAfterObjs(i).Id.ToString.ToUpper = vBeforeObjs(j).Id.ToString.ToUpper Then
                        vResult = True
                        Exit For
                    End If
                Next
                If vResult = False Then
                    vCageObject = vAfterObjs(i)
                    Exit For
                End If
            Next

            ' deselect objects
            For i As Integer = 0 To ivCaptiveObjs.Count - 1
                ' Only the captive objects are deselected on success, so any other selection
                ' CageEdit leaves stays in place.
                ivCaptiveObjs(i).Select(False)
            Next

            RhinoDoc.ActiveDoc.Views.RedrawEnabled = True
            Return vCageObject

        Catch ex As Exception

        End Try
        ' Reached after Exit Try or an exception: the selection is cleared, redraw is restored and
        ' no cage is returned.
        RhinoDoc.ActiveDoc.Objects.UnselectAll()
        RhinoDoc.ActiveDoc.Views.RedrawEnabled = True
        Return Nothing


    End Function


    ''' <summary>
    ''' Same flow as the rectangle version but uses the BoundingBox option in world coordinates,
    ''' with separate X, Y and Z point counts and degrees. The box must be valid, but the command
    ''' itself takes the selected objects' bounding box.
    ''' </summary>
    Public Shared Function CageBoundingBox_Script(ivCaptiveObjs As List(Of Rhino.DocObjects.RhinoObject), ivAccurateDeformation As Boolean, vBBox As BoundingBox, ivPointCount As Point3d, ivDecimalResolution As Integer) As Rhino.DocObjects.RhinoObject

        RhinoDoc.ActiveDoc.Views.RedrawEnabled = False
        RhinoDoc.ActiveDoc.Objects.UnselectAll()
        Try
            If ivCaptiveObjs Is Nothing OrElse ivCaptiveObjs.Count = 0 Then Exit Try
            If Not vBBox.IsValid Then Exit Try
            If Not ivPointCount.IsValid Then Exit Try
            ' A negative decimal count becomes 0.
            If ivDecimalResolution < 0 Then ivDecimalResolution = 0
            ' vars
            Dim vCageObject As DocObjects.RhinoObject
            Dim vBeforeObjs(), vAfterObjs() As Rhino.DocObjects.RhinoObject
            ' define deformation type
            Dim vDeformationType As String
            vDeformationType = "_Deformation=_Fast "
            If ivAccurateDeformation Then vDeformationType = "_Deformation=_Accurate "
            ' Format bbox coordinates
            Dim vCorner As String
            vCorner = lib_Math.FormatNumber(vBBox.Min.X, ivDecimalResolution)
            Dim CPY As String = lib_Math.FormatNumber(vBBox.Min.Y, ivDecimalResolution)
            Dim CPZ As String = lib_Math.FormatNumber(vBBox.Min.Z, ivDecimalResolution)
            Dim vPoint1, vPoint2 As String
            vPoint1 = vCorner & "," & CPY & "," & CPZ
            vCorner = lib_Math.FormatNumber(vBBox.Max.X, ivDecimalResolution)
            CPY = lib_Math.FormatNumber(vBBox.Max.Y, ivDecimalResolution)
            vPoint2 = vCorner & "," & CPY & "," & CPZ

            ' here the pointcounts
            Dim vControlPointCountX As Double = ivPointCount.X
            If vControlPointCountX < 2 Then vControlPointCountX = 2
            Dim vControlPointsX As String
            vControlPointsX = lib_Math.FormatNumber(vControlPointCountX, 0)
            Dim vControlPointCountY As Double = ivPointCount.Y
            If vControlPointCountY < 2 Then vControlPointCountY = 2
            Dim vControlPointsY As String
            vControlPointsY = lib_Math.FormatNumber(vControlPointCountY, 0)
            Dim vControlPointCountZ As Double = ivPointCount.Z
            ' Each of the three counts is raised to at least two, and each degree is its count
            ' minus one, capped at 3.
            If vControlPointCountZ < 2 Then vControlPointCountZ = 2
            Dim vControlPointsZ As String
            vControlPointsZ = lib_Math.FormatNumber(vControlPointCountZ, 0)
            Dim vXDegree, vYDegree, vZDegree As String
            If vControlPointsX = "2" Then
                vXDegree = "1"
            ElseIf vControlPointsX = "3" Then
                vXDegree = "2"
            Else
                vXDegree = "3"
            End If
            If vControlPointsY = "2" Then
                vYDegree = "1"
            ElseIf vControlPointsY = "3" Then
                vYDegree = "2"
            Else
                vYDegree = "3"
            End If
            If vControlPointsZ = "2" Then
                vZDegree = "1"
            ElseIf vControlPointsZ = "3" Then
                vZDegree = "2"
            Else
                vZDegree = "3"
            End If
            ' The cages present before the command are the baseline for finding the new one.
            vBeforeObjs = RhinoDoc.ActiveDoc.Objects.FindByObjectType(ObjectType.Cage)
            ' select objects
            Dim vVal As Boolean
            For i As Integer = 0 To ivCaptiveObjs.Count - 1
                ivCaptiveObjs(i).Select(True)
            Next
            vVal = RhinoApp.RunScript("!-_CPlane _World _Top", False)
            If Not vVal Then Exit Try
            ' The options are passed as one command line that ends by confirming with Enter and
            ' choosing Global.
            RhinoApp.RunScript("!-_CageEdit " & vDeformationType & "_BoundingBox _World " &
                                " _XPointCount=" & vControlPointsX & " _YPointCount=" & vControlPointsY & " _ZPointCount=" & vControlPointsZ &
                                " _XDegree=" & vXDegree & " _YDegree=" & vYDegree & " _ZDegree=" & vZDegree &
                                " _Enter _Global", False)

            If Not vVal Then Exit Try
            vCageObject = Nothing
            ' Cages are compared by upper-cased Id text, and the first one not in the earlier list
            ' is returned.
            vAfterObjs = RhinoDoc.ActiveDoc.Objects.FindByObjectType(ObjectType.Cage)
            For i As Integer = 0 To vAfterObjs.Length - 1
                Dim vResult As Boolean
                vResult = False
                For j As Integer = 0 To vBeforeObjs.Length - 1
                    If vAfterObjs(i).Id.ToString.ToUpper = vBeforeObjs(j).Id.ToString.ToUpper Then
                        vResult = True
                        Exit For
                    End If
                Next
                If vResult = False Then
                    vCageObject = vAfterObjs(i)
                    Exit For
                End If
            Next
            ' deselect objects
            For i As Integer = 0 To ivCaptiveObjs.Count - 1
                ivCaptiveObjs(i).Select(False)
            Next
            RhinoDoc.ActiveDoc.Views.RedrawEnabled = True
            Return vCageObject
        Catch ex As Exception

        End Try
        ' The failure path clears the selection, restores redraw and returns Nothing.
        RhinoDoc.ActiveDoc.Objects.UnselectAll()
        RhinoDoc.ActiveDoc.Views.RedrawEnabled = True
        Return Nothing

    End Function


End Class
