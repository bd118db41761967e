' Three shared routines work on last geometry in Rhino. OrientXYZ turns the given objects in place
' about the world Z, X and Y axes in sampled steps so their bounding box shrinks, records the
' total turn in the out plane and adds the Brep objects to the active document. LastSlice cuts
' document objects with a plane and tries to join the pieces into one curve, widening the
' tolerance as it goes. StationaryPosition projects slice curves onto a plane and sweeps them
' about world Y to find the turn with the lowest box, and returns a tilted plane only when that
' turn exceeds the angle tolerance. Each routine catches every exception and returns False,
' Nothing or Plane.Unset.
Imports Rhino
Imports Rhino.Geometry

Public NotInheritable Class lib_Last
    ''' <summary>
    ''' Orients the XYZ rotation of the last objects to be the smallest in Area of the
    ''' axis-aligned bounding box
    ''' </summary>
    ''' <param name="ivLastObjs">the last objects to operate with</param>
    ''' <param name="ivRotationStep">in degrees *0,*30,*60,*90,*120,*150,*180</param>
    ''' <param name="iovPlane">the out Plane</param>
    Public Shared Function OrientXYZ(ByVal ivLastObjs As List(Of GeometryBase), ByVal ivRotationStep As Double, ByRef iovPlane As Plane) As Boolean
        ' True once the objects are oriented; bad input or a caught exception gives False.
        Try
            ' Null or empty input returns False without touching iovPlane.
            If ivLastObjs Is Nothing OrElse ivLastObjs.Count = 0 Then Exit Try

            Dim BBox As BoundingBox
            Dim currentBBox As BoundingBox
            Dim currentBBoxPlane As Plane
            Dim TMatrix As Transform

            ' Counts passes of the three axis sweeps; repeating them lets each axis be sampled
            ' again after the other two have turned the objects.
            Dim c As Integer = 0
            ' Every chosen rotation is applied to iovPlane as well as to the objects, so on return
            ' it holds the total rotation the objects received.
            iovPlane = Plane.WorldXY
            Do
                ' ***********************************************************************************************
                ' find the minimum area for planes formed by world XY and any other plane rotated by dough in X
                ' ***********************************************************************************************
                Dim workingGeomList As New List(Of GeometryBase)
                ' The sweep works on duplicates so the originals move only once, by the chosen
                ' angle; the box of the untouched originals is the baseline area.
                For index = 0 To ivLastObjs.Count - 1
                    workingGeomList.Add(ivLastObjs(index).Duplicate)
                    If index = 0 Then BBox = ivLastObjs(0).GetBoundingBox(True) Else BBox.Union(ivLastObjs(index).GetBoundingBox(True))
                Next

                ' The current pose seeds the search, so a sample must have a smaller area to turn
                ' the objects.
                Dim MinArea As Double = BBox.Area
                Dim MinAreaPlane As New Plane(Plane.WorldXY)

                ' Samples step, 2·step, and so on up to 180 degrees: a 30 degree step gives six
                ' samples at 30, 60, 90, 120, 150 and 180. Angles past 180 are not needed, because
                ' an axis-aligned box turned 180 degrees about a world axis has the same extents.
                For WBAngle As Double = 0 To 180 - ivRotationStep Step ivRotationStep
                    currentBBoxPlane = New Plane(Plane.WorldXY)
                    currentBBoxPlane.Rotate(RhinoMath.ToRadians(WBAngle + ivRotationStep), Plane.WorldXY.Normal)

                    ' The copies are turned by one step per sample, so after the k-th sample they
                    ' sit at k·step, the same angle as currentBBoxPlane. Rotation is about the
                    ' world origin, which can move the box but does not change its area.
                    TMatrix = Transform.Rotation(RhinoMath.ToRadians(ivRotationStep), Plane.WorldXY.Normal, Point3d.Origin)
                    For index = 0 To workingGeomList.Count - 1
                        workingGeomList(index).Transform(TMatrix)
                        If index = 0 Then
                            BBox = workingGeomList(0).GetBoundingBox(True)
                        Else
                            currentBBox = workingGeomList(index).GetBoundingBox(True)
                            BBox.Union(currentBBox)
                        End If
                    Next
                    ' The strict comparison keeps the current pose, or the earliest sample, when areas
                    ' tie.
                    If MinArea > BBox.Area Then
                        MinArea = BBox.Area
                        MinAreaPlane = New Plane(currentBBoxPlane)
                    End If
                Next

                ' PlaneToPlane from world XY to the chosen plane is the pure rotation of the best
                ' sample, or the identity when no sample beat the current pose; it is applied to
                ' the originals and composed into iovPlane.
                TMatrix = Transform.PlaneToPlane(Plane.WorldXY, MinAreaPlane)
                iovPlane.Transform(TMatrix)
                For index = 0 To ivLastObjs.Count - 1
                    ivLastObjs(index).Transform(TMatrix)
                Next

                ' ***********************************************************************************************
                ' make the larger side up
                ' ***********************************************************************************************
                workingGeomList = New List(Of GeometryBase)
                For index = 0 To ivLastObjs.Count - 1
                    workingGeomList.Add(ivLastObjs(index).Duplicate)
                    If index = 0 Then BBox = ivLastObjs(0).GetBoundingBox(True) Else BBox.Union(ivLastObjs(index).GetBoundingBox(True))
                Next

                MinArea = BBox.Area
                MinAreaPlane = New Plane(Plane.WorldXY)

                ' Same search as the Z sweep, here about the world X axis, the normal of WorldYZ.
                For WBAngle As Double = 0 To 180 - ivRotationStep Step ivRotationStep
                    currentBBoxPlane = New Plane(Plane.WorldXY)
                    currentBBoxPlane.Rotate(RhinoMath.ToRadians(WBAngle + ivRotationStep), Plane.WorldYZ.Normal)

                    TMatrix = Transform.Rotation(RhinoMath.ToRadians(ivRotationStep), Plane.WorldYZ.Normal, Point3d.Origin)
                    For index = 0 To workingGeomList.Count - 1
                        workingGeomList(index).Transform(TMatrix)
                        If index = 0 Then
                            BBox = workingGeomList(0).GetBoundingBox(True)
                        Else
                            currentBBox = workingGeomList(index).GetBoundingBox(True)
                            BBox.Union(currentBBox)
                        End If
                    Next
                    If MinArea > BBox.Area Then
                        MinArea = BBox.Area
                        MinAreaPlane = New Plane(currentBBoxPlane)
                    End If
                Next

                TMatrix = Transform.PlaneToPlane(Plane.WorldXY, MinAreaPlane)
                iovPlane.Transform(TMatrix)
                For index = 0 To ivLastObjs.Count - 1
                    ivLastObjs(index).Transform(TMatrix)
                Next

                ' ***********************************************************************************************
                ' make the longer side forward
                ' ***********************************************************************************************
                workingGeomList = New List(Of GeometryBase)
                For index = 0 To ivLastObjs.Count - 1
                    workingGeomList.Add(ivLastObjs(index).Duplicate)
                    If index = 0 Then BBox = ivLastObjs(0).GetBoundingBox(True) Else BBox.Union(ivLastObjs(index).GetBoundingBox(True))
                Next

                MinArea = BBox.Area
                MinAreaPlane = New Plane(Plane.WorldXY)

                ' Same search again, about the world Y axis, the normal of WorldZX.
                For WBAngle As Double = 0 To 180 - ivRotationStep Step ivRotationStep
                    currentBBoxPlane = New Plane(Plane.WorldXY)
                    currentBBoxPlane.Rotate(RhinoMath.ToRadians(WBAngle + ivRotationStep), Plane.WorldZX.Normal)

                    TMatrix = Transform.Rotation(RhinoMath.ToRadians(ivRotationStep), Plane.WorldZX.Normal, Point3d.Origin)
                    For index = 0 To workingGeomList.Count - 1
                        workingGeomList(index).Transform(TMatrix)
                        If index = 0 Then
                            BBox = workingGeomList(0).GetBoundingBox(True)
                        Else
                            currentBBox = workingGeomList(index).GetBoundingBox(True)
                            BBox.Union(currentBBox)
                        End If
                    Next
                    If MinArea > BBox.Area Then
                        MinArea = BBox.Area
                        MinAreaPlane = New Plane(currentBBoxPlane)
                    End If
                Next

                TMatrix = Transform.PlaneToPlane(Plane.WorldXY, MinAreaPlane)
                iovPlane.Transform(TMatrix)
                For index = 0 To ivLastObjs.Count - 1
                    ivLastObjs(index).Transform(TMatrix)
                Next
                c += 1
            Loop Until c >= 3

            Dim BasePlane As New Plane(Plane.WorldXY)
            ' The objects already carry the accumulated plane's transform from the loop.
            For c = 0 To ivLastObjs.Count - 1
                ' Only Brep objects are added to the active document; other types are rotated in
                ' place but not added, and the caller's list keeps all of the rotated geometry.
                If ivLastObjs(c).ObjectType = Rhino.DocObjects.ObjectType.Brep Then
                    Rhino.RhinoDoc.ActiveDoc.Objects.AddBrep(ivLastObjs(c))
                End If
            Next
            Return True
        Catch ex As Exception

        End Try
        Return False
    End Function
    ''' <summary>
    ''' Extracts the slices at ivPlane
    ''' </summary>
    ''' <param name="iv3dObjs">3D Brep objects</param>
    Public Shared Function LastSlice(ByVal iv3dObjs As List(Of Rhino.DocObjects.RhinoObject),
                       ByVal ivPlane As Rhino.Geometry.Plane,
                       ByRef iovTolerance As Double) As List(Of Rhino.Geometry.Curve)
        ' Returns Nothing for null or empty input, an invalid plane or any exception; otherwise a
        ' list holding either one joined curve or all the raw slice pieces.
        Try
            If iv3dObjs Is Nothing OrElse iv3dObjs.Count = 0 Then Exit Try
            If ivPlane.IsValid = False Then Exit Try

            Dim lvCrvList As New List(Of Curve)

            For c = 0 To iv3dObjs.Count - 1
                ' Breps and surfaces are cut with BrepPlane at the given tolerance, meshes with
                ' MeshPlane, whose polylines become NURBS curves; other object types add nothing.
                If iv3dObjs(c).ObjectType = Rhino.DocObjects.ObjectType.Brep Or iv3dObjs(c).ObjectType = Rhino.DocObjects.ObjectType.Surface Then
                    Dim lvBrep As Brep = Nothing
                    If iv3dObjs(c).ObjectType = Rhino.DocObjects.ObjectType.Brep Then
                        lvBrep = lib_Cast.Brep(iv3dObjs(c))
                    Else
                        Dim lvSrf As Surface = lib_Cast.Surface(iv3dObjs(c))
                        lvBrep = lvSrf.ToBrep
                    End If

                    Dim lvCrvs As Rhino.Geometry.Curve() = Nothing
                    Dim lvPts As Rhino.Geometry.Point3d() = Nothing
                    Dim s As Boolean = Rhino.Geometry.Intersect.Intersection.BrepPlane(lvBrep, ivPlane, iovTolerance, lvCrvs, lvPts)
                    If s = True AndAlso lvCrvs IsNot Nothing AndAlso lvCrvs.Length > 0 Then
                        For j = 0 To lvCrvs.Length - 1
                            lvCrvList.Add(lvCrvs(j).DuplicateCurve)
                        Next
                    End If
                ElseIf iv3dObjs(c).ObjectType = Rhino.DocObjects.ObjectType.Mesh Then
                    Dim lvMsh As Rhino.Geometry.Mesh = lib_Cast.Mesh(iv3dObjs(c))
                    Dim lvPLines As Rhino.Geometry.Polyline() = Rhino.Geometry.Intersect.Intersection.MeshPlane(lvMsh, ivPlane)
                    If lvPLines IsNot Nothing AndAlso lvPLines.Length > 0 Then
                        For j = 0 To lvPLines.Length - 1
                            lvCrvList.Add(lvPLines(j).ToNurbsCurve)
                        Next
                    End If
                End If
            Next

            ' lvMem keeps the starting tolerance as the increment: starting at 0.01 the join is
            ' tried at 0.01, 0.02, 0.03 and so on, and stops once the tolerance reaches about 1.0,
            ' a hundred times the start.
            Dim lvMem As Double = iovTolerance
            Do
                Dim lvCrv As Rhino.Geometry.Curve() = Rhino.Geometry.Curve.JoinCurves(lvCrvList, iovTolerance)
                ' Success means every piece joined into one curve; iovTolerance then holds the
                ' tolerance that achieved it, which the caller sees through ByRef.
                If lvCrv IsNot Nothing AndAlso lvCrv.Length = 1 Then
                    Dim lvCrvs As New List(Of Curve) From {lvCrv(0)}
                    Return lvCrvs
                End If
                iovTolerance += lvMem
            Loop Until iovTolerance >= lvMem * 100

            ' When no tolerance joins the pieces into a single curve, the unjoined slice curves
            ' are returned in a new list and iovTolerance stays at its last widened value.
            Dim lvCrvs_ As New List(Of Curve)
            For i = 0 To lvCrvList.Count - 1
                lvCrvs_.Add(lvCrvList(i))
            Next
            Return lvCrvs_
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Gets the tolerance angle for MilimitersTolerance at ivPlane
    ''' </summary>
    '''  <param name="ivLastSlice">slices of the last</param>
    ''' <param name="ivPlane">reference plane</param>
    ''' <param name="ivTolerance">mm(typically the official flag</param>
    ''' <param name="ivToleranceAngle">angle which it can vary(typically the official flag</param>
    ''' <returns>stationary orthogonal plane</returns>
    Public Shared Function StationaryPosition(ByVal ivLastSlice As List(Of Curve),
                                ByVal ivPlane As Plane,
                                ByVal ivTolerance As Double,
                                ByVal ivToleranceAngle As Double) As Plane
        Dim BBox As BoundingBox
        Dim returnPlane As Plane
        Try
            ' Null or empty slices, an invalid plane, or a non-positive tolerance or angle give
            ' Plane.Unset, as does any exception.
            If ivLastSlice Is Nothing OrElse ivLastSlice.Count = 0 Then Exit Try
            If ivPlane.IsValid = False Then Exit Try
            If ivTolerance <= 0 Then Exit Try
            If ivToleranceAngle <= 0 Then Exit Try

            ' The slices are duplicated so the caller's curves stay unchanged; the copies are
            ' flattened onto ivPlane and then turned -90 degrees about world Y through the world
            ' origin.
            Dim lvTransformedCrvs As New List(Of Curve)
            For i = 0 To ivLastSlice.Count - 1
                lvTransformedCrvs.Add(ivLastSlice(i).DuplicateCurve)
            Next
            Dim TMatrix As Transform = Transform.PlanarProjection(ivPlane)
            For i = 0 To lvTransformedCrvs.Count - 1
                lvTransformedCrvs(i).Transform(TMatrix)
            Next
            TMatrix = Transform.Rotation(RhinoMath.ToRadians(-90), Vector3d.YAxis, Point3d.Origin)
            For i = 0 To lvTransformedCrvs.Count - 1
                lvTransformedCrvs(i).Transform(TMatrix)
            Next


            Dim lvBBoxHeight As Double = Double.MaxValue
            Dim lvAngle As Double = 0
            ' The sweep step is a tenth of the tolerance angle: 5 degrees gives 0.5 degree steps
            ' and 361 samples of g from 0 to 180.
            TMatrix = Transform.Rotation(RhinoMath.ToRadians(ivToleranceAngle / 10), Vector3d.YAxis, Point3d.Origin)
            For g = 0 To 180 Step ivToleranceAngle / 10
                ' Every sample turns the copies one step further, and the Z extent of their joint
                ' box is the height recorded for that sample.
                For i = 0 To lvTransformedCrvs.Count - 1
                    lvTransformedCrvs(i).Transform(TMatrix)
                    Dim currentBBox As BoundingBox
                    If i = 0 Then
                        BBox = lvTransformedCrvs(i).GetBoundingBox(True)
                    Else
                        currentBBox = lvTransformedCrvs(i).GetBoundingBox(True)
                        BBox.Union(currentBBox)
                    End If
                Next
                ' The strict comparison keeps the earliest angle when heights tie.
                If lvBBoxHeight > BBox.Max.Z - BBox.Min.Z Then
                    lvBBoxHeight = BBox.Max.Z - BBox.Min.Z
                    lvAngle = g
                End If
            Next

            'estimate the smallest Height Angle
            TMatrix = Transform.Rotation(RhinoMath.ToRadians(-90), Vector3d.YAxis, Point3d.Origin)
            ' The estimated plane is world XY turned -90 and then lvAngle degrees about world Y,
            ' so its X axis lies |lvAngle - 90| degrees from world X: lvAngle 90 gives 0 degrees
            ' and world XY is returned, while lvAngle 80 gives 10 degrees, which exceeds a 5
            ' degree tolerance, so the tilted plane is returned.
            Dim lvEstHeightPlane As Plane = Plane.WorldXY
            lvEstHeightPlane.Transform(TMatrix)
            TMatrix = Transform.Rotation(RhinoMath.ToRadians(lvAngle), Vector3d.YAxis, Point3d.Origin)
            lvEstHeightPlane.Transform(TMatrix)

            Dim lvHeightXVectorAngle As Double = RhinoMath.ToDegrees(Vector3d.VectorAngle(lvEstHeightPlane.XAxis, Vector3d.XAxis))
            ' Tilts within the tolerance angle snap to world XY.
            If lvHeightXVectorAngle > ivToleranceAngle Then
                returnPlane = lvEstHeightPlane
            Else
                returnPlane = Plane.WorldXY
            End If
            Return returnPlane
        Catch ex As Exception
        End Try
        Return Plane.Unset
    End Function

End Class
