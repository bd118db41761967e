' Analyses a closed outline curve in Rhino and derives reference geometry from it: which axis is
' longer and which end is wider, a left/right side, several axis lines across it, its two extreme
' points along the length, a bent centre curve, a split into two halves, a tilt plane, and a
' flattening of the outline along a side-profile curve. Most methods copy the input, move the copy
' into a canonical frame (mapped onto WorldXY, wound counter-clockwise, turned so Direction
' reports X), measure there with line and curve intersections filtered by GetIntersectPoints, and
' then map results back through a tracked plane or opposite rotations. Direction and GetXQuadrants
' are the shared building blocks. HeelAxis calls OpticalAxis, MachineMiddle calls both axes, and
' MiddleCurve, SplitAtQuadrants, Foot and Unroll reuse Direction. Exceptions are caught inside
' each method and turned into False, Nothing or Unset results.
Imports System.Drawing
Imports Rhino
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect
Imports Rhino.Geometry.Morphs
Imports Rhino.UI

Imports torleRex.lib_Util
Imports lanbeRex.lib_GeoMath


''' <summary>
''' Holds only Shared functions and no fields, so calls share nothing except their arguments and the
''' documents and helpers they reach.
''' </summary>
Public NotInheritable Class lib_BottomCurve


    ''' <summary>
    ''' Returns, through iovAxisLine, a line across the outline through the midpoints of two
    ''' cross-sections near the Min.X end, after the outline has been laid lengthwise along X. The
    ''' input must be closed and planar within ivTolerance, and both tolerances must be positive.
    ''' ivToleranceAngle is only passed on to OpticalAxis. On any failure iovAxisLine becomes
    ''' Line.Unset and the result is False.
    ''' </summary>
    Shared Function HeelAxis(ivBottomCurve As Curve,
                             ByRef iovAxisLine As Line,
                             ivTolerance As Double,
                             ivToleranceAngle As Double) As Boolean
        Try

            If ivBottomCurve Is Nothing OrElse
                Not ivBottomCurve.IsValid Then GoTo ErrorHandler

            If ivTolerance <= 0 Then GoTo ErrorHandler
            If ivToleranceAngle <= 0 Then GoTo ErrorHandler

            Dim Index As Integer = 0
            Dim nCurve As Curve
            Dim lvLine As Line
            Dim lvLineX As Line
            Dim lvCrvInt As CurveIntersections
            Dim lvCrvIntPts As List(Of Point3d)
            Dim lvIP1 As Point3d
            Dim lvIPM2 As Point3d
            Dim lvPlane As Plane
            Dim lvPlaneTmp As Plane
            Dim lvTrfReg As Transform
            Dim lvAngle As Double
            Dim lvAngleMax As Double
            Dim lvBB As BoundingBox
            Dim lOAtts As Rhino.DocObjects.ObjectAttributes = New Rhino.DocObjects.ObjectAttributes

            lOAtts.ColorSource = Rhino.DocObjects.ObjectColorSource.ColorFromObject
            lOAtts.ObjectColor = Drawing.Color.Purple

            ' Works on a copy so the caller's curve is never moved. The closed check is needed
            ' because every section below expects exactly two crossings of a loop.
            nCurve = ivBottomCurve.DuplicateCurve

            If Not nCurve.IsClosed Then GoTo ErrorHandler

            ' lvPlaneTmp starts as WorldXY and receives every rigid move applied to nCurve, so the
            ' final PlaneToPlane(lvPlaneTmp, WorldXY) undoes all of them in one step.
            lvPlaneTmp = Plane.WorldXY
            If nCurve.IsPlanar(ivTolerance) Then
                ' When TryGetPlane fails on a curve that IsPlanar accepted, lib_Curve.Plane
                ' supplies the plane. An invalid result from it aborts.
                If Not nCurve.TryGetPlane(lvPlane, ivTolerance) Then
                    lvPlane = lib_Curve.Plane(nCurve, ivTolerance)
                    If Not lvPlane.IsValid Then GoTo ErrorHandler
                End If
            Else ' Is Not planar
                GoTo ErrorHandler
            End If


            'Plane to WorldXY
            lvTrfReg = Transform.PlaneToPlane(lvPlane, Plane.WorldXY)
            nCurve.Transform(lvTrfReg)
            lvPlaneTmp.Transform(lvTrfReg)

            'Flatten
            lvTrfReg = Transform.PlanarProjection(Plane.WorldXY)
            ' The projection squeezes out off-plane deviations within tolerance. It is not tracked
            ' in lvPlaneTmp, so the returned points lie on the fitted plane once mapped back.
            nCurve.Transform(lvTrfReg)

            ' Fixes the winding so every run sees the same orientation. A failed Reverse aborts.
            If Not nCurve.ClosedCurveOrientation(Plane.WorldXY) = CurveOrientation.CounterClockwise Then
                If Not nCurve.Reverse Then GoTo ErrorHandler
            End If

            'Quadrant line
            If Not OpticalAxis(nCurve, lvLineX, ivTolerance, ivToleranceAngle) Then GoTo ErrorHandler

            ' OpticalAxis gives the widest direction. Turning that direction onto +X lays the
            ' outline lengthwise, so the vertical sections below cut across its width.
            lvTrfReg = Transform.Rotation(lvLineX.Direction, Vector3d.XAxis, Point3d.Origin)
            nCurve.Transform(lvTrfReg)
            lvLineX.Transform(lvTrfReg)
            lvPlaneTmp.Transform(lvTrfReg)

            ' Three passes of the same refinement: measure two section midpoints, rotate the axis
            ' they define onto +X, then re-measure in the new frame.
            Do While True

                'Find axis
                lvBB = nCurve.GetBoundingBox(True)
                ' lvAngleMax holds the X width here. With Min.X 0 and a width of 240, the sections
                ' sit at x = 30 (1/8) and x = 60 (1/4).
                lvAngleMax = lvBB.Max.X - lvBB.Min.X
                ' Each section line runs a full bounding-box diagonal past the box in both Y
                ' directions, so it crosses the whole outline.
                lvLine = New Line(New Point3d(lvBB.Min.X + lvAngleMax / 8, lvBB.Min.Y - lvBB.Diagonal.Length, 0),
                                  New Point3d(lvBB.Min.X + lvAngleMax / 8, lvBB.Max.Y + lvBB.Diagonal.Length, 0))
                lvCrvInt = Intersect.Intersection.CurveCurve(lvLine.ToNurbsCurve, nCurve, ivTolerance, ivTolerance)
                lvCrvIntPts = GetIntersectPoints(lvCrvInt, ivTolerance)
                ' A section must meet the outline exactly twice after near-duplicates are merged.
                ' A notch or a missed crossing fails the whole call.
                If Not lvCrvIntPts.Count = 2 Then
                    GoTo ErrorHandler
                End If
                lvIP1 = New Point3d(MidPoint(lvCrvIntPts(0), lvCrvIntPts(1)))

                lvLine = New Line(New Point3d(lvBB.Min.X + lvAngleMax / 4, lvBB.Min.Y - lvBB.Diagonal.Length, 0),
                                  New Point3d(lvBB.Min.X + lvAngleMax / 4, lvBB.Max.Y + lvBB.Diagonal.Length, 0))
                lvCrvInt = Intersect.Intersection.CurveCurve(lvLine.ToNurbsCurve, nCurve, ivTolerance, ivTolerance)
                lvCrvIntPts = GetIntersectPoints(lvCrvInt, ivTolerance)
                If Not lvCrvIntPts.Count = 2 Then GoTo ErrorHandler
                lvIPM2 = New Point3d(MidPoint(lvCrvIntPts(0), lvCrvIntPts(1)))

                'Axis line
                iovAxisLine = New Line(lvIP1, lvIPM2)

                'Axis line rotation
                lvAngle = Vector3d.VectorAngle(Vector3d.XAxis, New Line(lvIP1, lvIPM2).Direction, Plane.WorldXY)
                lvTrfReg = Transform.Rotation(-lvAngle, Vector3d.ZAxis, Point3d.Origin)
                nCurve.Transform(lvTrfReg)
                iovAxisLine.Transform(lvTrfReg)
                lvPlaneTmp.Transform(lvTrfReg)

                Index += 1
                If Index = 3 Then
                    Exit Do
                End If

            Loop

            ' Both axis points are midpoints of chords, so they lie inside the outline's hull.
            ' Extending each end by a box diagonal, which is never shorter than any chord, carries
            ' the line past the outline on both sides.
            iovAxisLine.Extend(lvBB.Diagonal.Length, lvBB.Diagonal.Length)

            lvCrvInt = [Intersect].Intersection.CurveCurve(iovAxisLine.ToNurbsCurve, nCurve, ivTolerance, ivTolerance)
            lvCrvIntPts = GetIntersectPoints(lvCrvInt, ivTolerance)
            If Not lvCrvIntPts.Count = 2 Then GoTo ErrorHandler

            ' The result runs between the two boundary crossings, in the order the intersection
            ' reported them.
            iovAxisLine = New Line(lvCrvIntPts(0), lvCrvIntPts(1))

            lvTrfReg = Transform.PlaneToPlane(lvPlaneTmp, Plane.WorldXY)
            ' Maps the line from the working frame back to the caller's coordinates.
            iovAxisLine.Transform(lvTrfReg)

            HeelAxis = True


        Catch ex As Exception
            GoTo ErrorHandler
        End Try

        Exit Function

' Reached from every validation failure and from the Catch. It is the only path that leaves
' iovAxisLine as Line.Unset.
ErrorHandler:
        iovAxisLine = Line.Unset
        HeelAxis = False
        Exit Function

    End Function

    ''' <summary>
    ''' Finds the orientation in which the outline is widest along X, flips it so the wider end
    ''' faces +X, and returns the line between the two extreme points from GetXQuadrants, mapped
    ''' back to the input frame. It does not flatten the curve first, unlike HeelAxis.
    ''' </summary>
    Shared Function OpticalAxis(ivBottomCurve As Curve,
                             ByRef iovAxisLine As Line,
                             ivTolerance As Double,
                             ivToleranceAngle As Double) As Boolean
        Try

            If ivBottomCurve Is Nothing OrElse
                Not ivBottomCurve.IsValid Then GoTo ErrorHandler

            If ivTolerance <= 0 Then GoTo ErrorHandler
            If ivToleranceAngle <= 0 Then GoTo ErrorHandler

            Dim Index As Integer = 0
            Dim nCurve As Curve
            Dim nBBox As BoundingBox
            Dim maxX As Double
            Dim selAngle As Double
            Dim crvPlane As Plane
            Dim planeTmp As Plane
            Dim trfReg As Transform
            Dim ptList As List(Of Point3d)
            Dim lOAtts As Rhino.DocObjects.ObjectAttributes = New Rhino.DocObjects.ObjectAttributes

            lOAtts.ColorSource = Rhino.DocObjects.ObjectColorSource.ColorFromObject
            lOAtts.ObjectColor = Drawing.Color.Coral

            ' Works on a copy. A curve that is not closed fails before any geometry work.
            nCurve = ivBottomCurve.DuplicateCurve
            If Not nCurve.IsClosed Then GoTo ErrorHandler

            'Center plane
            planeTmp = Plane.WorldXY
            If nCurve.IsPlanar(ivTolerance) Then
                If Not nCurve.TryGetPlane(crvPlane, ivTolerance) Then
                    crvPlane = lib_Curve.Plane(nCurve, ivTolerance)
                End If
            Else ' Is Not planar
                GoTo ErrorHandler
            End If

            'Plane to WorldXY
            trfReg = Transform.PlaneToPlane(crvPlane, Plane.WorldXY)
            nCurve.Transform(trfReg)
            planeTmp.Transform(trfReg)

            If Not nCurve.ClosedCurveOrientation(Plane.WorldXY) = CurveOrientation.CounterClockwise Then
                If Not nCurve.Reverse Then GoTo ErrorHandler
            End If

            'Find axis
            ivToleranceAngle /= 10
            ' Each pass turns the already turned curve by one more step about the origin, so angle
            ' is the cumulative turn. maxX starts at 0, so the first sample is always kept.
            For angle As Double = ivToleranceAngle To 360 Step ivToleranceAngle
                trfReg = Transform.Rotation(RhinoMath.ToRadians(ivToleranceAngle), Vector3d.ZAxis, Point3d.Origin)
                nCurve.Transform(trfReg)
                nBBox = nCurve.GetBoundingBox(True)
                If (nBBox.Max.X - nBBox.Min.X) > maxX Then
                    maxX = nBBox.Max.X - nBBox.Min.X
                    selAngle = angle
                End If
            Next
            ' After about a full turn the curve is back near its start, so a single rotation by
            ' selAngle restores the widest orientation.
            trfReg = Transform.Rotation(RhinoMath.ToRadians(selAngle), Vector3d.ZAxis, Point3d.Origin)
            nCurve.Transform(trfReg)
            planeTmp.Transform(trfReg)

            'Optical Axis
            Dim dir As eFootDirection
            ' With the width already maximal along X, Direction can still return Y or YReversed
            ' when the Y extent is at least as large, as with a near-round outline. Those results
            ' and Unset fail here.
            dir = Direction(nCurve, ivTolerance)
            If dir = eFootDirection.Unset Or dir = eFootDirection.Y Or dir = eFootDirection.YReversed Then
                GoTo ErrorHandler
            ElseIf dir = eFootDirection.XReversed Then
                ' XReversed means the wider quarter-section lies toward -X, so a half turn brings
                ' it to +X.
                trfReg = Transform.Rotation(RhinoMath.ToRadians(180), Vector3d.ZAxis, Point3d.Origin)
                nCurve.Transform(trfReg)
                planeTmp.Transform(trfReg)
            ElseIf dir = eFootDirection.X Then
                'Nothing
            End If


            ' GetXQuadrants runs Direction again on this already oriented curve and returns its
            ' points in this same frame.
            ptList = GetXQuadrants(nCurve, ivTolerance)
            If ptList Is Nothing OrElse
                Not ptList.Count = 2 Then
                ' When the quadrant points fail, the oriented copy is added in coral to the active
                ' Rhino document before the failure path. This call needs an open document.
                RhinoDoc.ActiveDoc.Objects.AddCurve(nCurve, lOAtts)
                GoTo ErrorHandler
            End If

            'Axis line
            iovAxisLine = New Line(ptList(0), ptList(1))
            trfReg = Transform.PlaneToPlane(planeTmp, Plane.WorldXY)
            iovAxisLine.Transform(trfReg)

            OpticalAxis = True

        Catch ex As Exception
            GoTo ErrorHandler
        End Try

        Exit Function

ErrorHandler:
        iovAxisLine = Line.Unset
        OpticalAxis = False
        Exit Function

    End Function

    ''' <summary>
    ''' Builds a third axis from the heel and optical axes and returns it as a line across the
    ''' outline, in the input's coordinates. Every failure exit returns False and leaves iovAxisLine
    ''' as the caller passed it.
    ''' </summary>
    Shared Function MachineMiddle(ivBottomCurve As Curve,
                             ByRef iovAxisLine As Line,
                             ivTolerance As Double,
                             ivToleranceAngle As Double) As Boolean

        Try

            If ivBottomCurve Is Nothing OrElse
                Not ivBottomCurve.IsValid Then Return False

            If ivTolerance <= 0 Then Return False
            If ivToleranceAngle <= 0 Then Return False

            Dim middlePoint As Point3d
            Dim ip1 As Point3d
            Dim ip2 As Point3d
            Dim ip3 As Point3d
            Dim lvExt As Double
            Dim bothEndLine As Line
            Dim maxminXLine As Line
            Dim nCurve As Curve
            Dim bBox As BoundingBox
            Dim crvPlane As Plane
            Dim planeTmp As Plane
            Dim trfReg As Transform
            Dim crvInt As CurveIntersections
            Dim ptList As List(Of Point3d)
            Dim lOAtts As Rhino.DocObjects.ObjectAttributes = New Rhino.DocObjects.ObjectAttributes

            lOAtts.ColorSource = Rhino.DocObjects.ObjectColorSource.ColorFromObject
            lOAtts.ObjectColor = Drawing.Color.Salmon

            ' Exit Function here returns the default False. The same holds for every later early
            ' exit.
            nCurve = ivBottomCurve.DuplicateCurve
            If Not nCurve.IsClosed Then Exit Function

            ' planeTmp tracks the rigid moves of nCurve so the result can be mapped back at the
            ' end.
            planeTmp = Plane.WorldXY

            If nCurve.IsPlanar(ivTolerance) Then
                If Not nCurve.TryGetPlane(crvPlane, ivTolerance) Then
                    crvPlane = lib_Curve.Plane(nCurve, ivTolerance)
                End If
            Else ' Is Not planar
                Exit Function
            End If

            'Plane to WorldXY
            trfReg = Transform.PlaneToPlane(crvPlane, Plane.WorldXY)
            nCurve.Transform(trfReg)
            planeTmp.Transform(trfReg)

            If Not nCurve.ClosedCurveOrientation(Plane.WorldXY) = CurveOrientation.CounterClockwise Then
                If Not nCurve.Reverse Then Exit Function
            End If

            Dim result As Boolean

            Dim heelAxisLine As Line
            Dim opticalAxisLine As Line

            ' Both helpers receive nCurve already mapped onto WorldXY, and each maps its result
            ' back to its own input frame. Both lines therefore share nCurve's current frame.
            result = HeelAxis(nCurve, heelAxisLine, ivTolerance, ivToleranceAngle)
            If Not result Then
                Exit Function
            End If

            result = OpticalAxis(nCurve, opticalAxisLine, ivTolerance, ivToleranceAngle)
            If Not result Then
                Exit Function
            End If

            ' The two axes must cross exactly once. Parallel or non-meeting axes end the call.
            crvInt = Intersection.CurveCurve(heelAxisLine.ToNurbsCurve, opticalAxisLine.ToNurbsCurve, ivTolerance, ivTolerance)

            Dim ptList1 As List(Of Point3d) = lib_BottomCurve.GetIntersectPoints(crvInt, ivTolerance)
            If ptList1 Is Nothing OrElse ptList1.Count <> 1 Then
                Exit Function
            End If

            ip1 = New Point3d(ptList1(0))


            ' MXLine joins the To ends of the two axes, and maxminXLine runs from their crossing
            ' toward its middle. Example: ip1 (0,0), optical To (100,10) and heel To (100,-10)
            ' give a midpoint of (100,0), so the direction is +X.
            Dim MXLine = New Line(opticalAxisLine.To, heelAxisLine.To)

            maxminXLine = New Line(ip1, MidPoint(MXLine))


            'Machine middle angle/Optical middle angle

            Dim lvAngle As Double
            lvAngle = RhinoMath.ToDegrees(Vector3d.VectorAngle(maxminXLine.Direction, Vector3d.XAxis))

            ' Turns the whole working set, including planeTmp, so the new direction lies on +X
            ' before the top and bottom are probed.
            trfReg = Transform.Rotation(maxminXLine.Direction, Vector3d.XAxis, Point3d.Origin)
            nCurve.Transform(trfReg)
            heelAxisLine.Transform(trfReg)
            opticalAxisLine.Transform(trfReg)
            ip1.Transform(trfReg)
            maxminXLine.Transform(trfReg)
            planeTmp.Transform(trfReg)

            lOAtts.ObjectColor = RandomColor()

            'Max Y

            bBox = nCurve.GetBoundingBox(True)

            ' A horizontal probe sits 10 × tolerance inside the top of the box (0.1 below Max.Y
            ' for a tolerance of 0.01) and reaches a diagonal past both X ends. One crossing is
            ' used as is, two are averaged, and any other count fails.
            bothEndLine = New Line(New Point3d(bBox.Min.X - bBox.Diagonal.Length, bBox.Max.Y - ivTolerance * 10, 0), New Point3d(bBox.Max.X + bBox.Diagonal.Length, bBox.Max.Y - ivTolerance * 10, 0))
            crvInt = Intersection.CurveCurve(bothEndLine.ToNurbsCurve, nCurve, ivTolerance, ivTolerance)

            Dim ptList2 As List(Of Point3d) = lib_BottomCurve.GetIntersectPoints(crvInt, ivTolerance)
            If ptList2 Is Nothing Then
                Exit Function
            End If
            If ptList2.Count = 1 Then
                ip3 = New Point3d(ptList2(0))

            ElseIf ptList2.Count = 2 Then
                ip3 = MidPoint(New Line(ptList2(0), ptList2(1)))

            Else
                Exit Function
            End If

            'Min Y
            bBox = nCurve.GetBoundingBox(True)

            ' The same probe near Min.Y yields ip2.
            bothEndLine = New Line(New Point3d(bBox.Min.X - bBox.Diagonal.Length, bBox.Min.Y + ivTolerance * 10, 0), New Point3d(bBox.Max.X + bBox.Diagonal.Length, bBox.Min.Y + ivTolerance * 10, 0))
            crvInt = Intersection.CurveCurve(bothEndLine.ToNurbsCurve, nCurve, ivTolerance, ivTolerance)

            ptList2 = lib_BottomCurve.GetIntersectPoints(crvInt, ivTolerance)
            If ptList2 Is Nothing Then
                Exit Function
            End If
            If ptList2.Count = 1 Then
                ip2 = New Point3d(ptList2(0))

            ElseIf ptList2.Count = 2 Then
                ip2 = MidPoint(New Line(ptList2(0), ptList2(1)))
            Else
                Exit Function
            End If

            maxminXLine = New Line(ip3, ip2)
            middlePoint = MidPoint(maxminXLine)

            ' zLine runs from the axes' crossing through the middle of the top and bottom points.
            ' That line becomes the returned axis once it is stretched across the outline.
            Dim zLine As Line = New Line(ip1, middlePoint)

            If Not zLine.IsValid Then
                Exit Function
            End If

            ' Extending by the box diagonal each way carries the line past the outline, and
            ' exactly two crossings are required.
            lvExt = bBox.Diagonal.Length
            If Not zLine.Extend(lvExt, lvExt) Then
                Exit Function
            End If

            crvInt = Intersection.CurveCurve(zLine.ToNurbsCurve, nCurve, ivTolerance, ivTolerance)
            ptList = lib_BottomCurve.GetIntersectPoints(crvInt, ivTolerance)
            If Not ptList.Count = 2 Then
                Exit Function
            End If

            iovAxisLine = New Line(ptList(0), ptList(1))

            ' Undoes the rigid moves recorded in planeTmp.
            trfReg = Transform.PlaneToPlane(planeTmp, Plane.WorldXY)
            iovAxisLine.Transform(trfReg)

            MachineMiddle = True

        Catch ex As Exception
            GoTo ErrorHandler
        End Try

        Exit Function

' The Catch lands here. The function value is still False and iovAxisLine is not reset.
ErrorHandler:
        Exit Function

    End Function


    ''' <summary>
    ''' Returns a plane fitted to the 3D outline through two cross-sections near its ends, or
    ''' Plane.Unset on failure. Unlike the axis methods it neither requires planarity nor moves the
    ''' curve.
    ''' </summary>
    Shared Function TiltOrient(ivBottomCurve As Curve, ivTolerance As Double) As Plane
        Try

            If ivBottomCurve Is Nothing OrElse
                    Not ivBottomCurve.IsValid Then GoTo ErrorHandler

            If ivTolerance <= 0 Then GoTo ErrorHandler

            Dim nCurve As Curve
            nCurve = ivBottomCurve.DuplicateCurve

            ' ClosedCurveOrientation is judged in WorldXY, so the winding is fixed as seen from
            ' above.
            If Not nCurve.ClosedCurveOrientation(Plane.WorldXY) = CurveOrientation.CounterClockwise Then
                If Not nCurve.Reverse Then GoTo ErrorHandler
            End If

            Dim nBBox As BoundingBox
            Dim nLine As Line
            Dim nSurface As Surface
            Dim nVect As Vector3d
            Dim nInterC As CurveIntersections
            Dim nIntPts As List(Of Point3d)
            Dim nLine2 As Line
            Dim nPlane As Plane

            nBBox = nCurve.GetBoundingBox(True)
            ' The box is inflated so the section walls start outside the curve. With a tolerance
            ' of 0.01 and X from 0 to 300, the inflated box spans -0.1 to 300.1, putting the walls
            ' near x = 50 and x = 250.
            nBBox.Inflate(ivTolerance * 10)

            nLine = New Line(New Point3d(nBBox.Min.X + (nBBox.Max.X - nBBox.Min.X) / 6,
                                         nBBox.Min.Y,
                                         nBBox.Min.Z),
                             New Point3d(nBBox.Min.X + (nBBox.Max.X - nBBox.Min.X) / 6,
                                         nBBox.Max.Y,
                                         nBBox.Min.Z))

            ' Extruding the section line along Z for the full box height makes a vertical wall.
            ' The wall catches the 3D curve at whatever height it crosses.
            nVect = New Vector3d(0, 0, nBBox.Max.Z - nBBox.Min.Z)
            nSurface = [Surface].CreateExtrusion(nLine.ToNurbsCurve, nVect)
            nInterC = Intersection.CurveSurface(nCurve, nSurface, ivTolerance, ivTolerance)
            nIntPts = GetIntersectPoints(nInterC, ivTolerance)
            If Not nIntPts.Count = 2 Then GoTo ErrorHandler

            nLine = New Line(nIntPts(0), nIntPts(1))

            nLine2 = New Line(New Point3d(nBBox.Max.X - (nBBox.Max.X - nBBox.Min.X) / 6,
                                          nBBox.Min.Y,
                                          nBBox.Min.Z),
                              New Point3d(nBBox.Max.X - (nBBox.Max.X - nBBox.Min.X) / 6,
                                          nBBox.Max.Y,
                                          nBBox.Min.Z))

            nSurface = [Surface].CreateExtrusion(nLine2.ToNurbsCurve, nVect)
            nInterC = Intersection.CurveSurface(nCurve, nSurface, ivTolerance, ivTolerance)
            nIntPts = GetIntersectPoints(nInterC, ivTolerance)
            If Not nIntPts.Count = 2 Then GoTo ErrorHandler

            nLine2 = New Line(nIntPts(0), nIntPts(1))

            ' The plane's origin is the far section's first crossing and its X axis points to that
            ' section's second crossing. The midpoint of the near section sets the tilt.
            nPlane = New Plane(nLine2.From, nLine2.To, MidPoint(nLine.From, nLine.To))

            TiltOrient = nPlane
            Exit Function

        Catch ex As Exception
            GoTo ErrorHandler
        End Try

        Exit Function

ErrorHandler:
        TiltOrient = Plane.Unset
        Exit Function

    End Function

    ''' <summary>
    ''' Classifies a curve by its flattened shape. It reports X or Y by whichever extent is longer
    ''' and marks Reversed when the cross-section nearer the minimum end is at least as wide.
    ''' Results with other than two crossings return Unset.
    ''' </summary>
    Shared Function Direction(ivBottomCurve As Curve, ivTolerance As Double) As eFootDirection
        Try

            If ivBottomCurve Is Nothing OrElse Not ivBottomCurve.IsValid Then Return eFootDirection.Unset

            If ivTolerance <= 0 Then Return eFootDirection.Unset

            Dim sval As Double
            Dim nlen As Double
            Dim nCrvTmp As Curve
            Dim nBBox As BoundingBox
            Dim nBBox2 As BoundingBox
            Dim nLine As Line
            Dim ptIn As Point3d
            Dim ptOut As Point3d
            Dim ptList As List(Of Point3d)

            nCrvTmp = ivBottomCurve.DuplicateCurve

            ' Projecting to WorldXY makes 3D outlines comparable in plan.
            Dim tr As Transform = Transform.PlanarProjection(Plane.WorldXY)
            nCrvTmp.Transform(tr)

            nBBox = nCrvTmp.GetBoundingBox(True)
            'Flattened bbox
            nBBox2 = nCrvTmp.GetBoundingBox(True)
            ' Inflated by an absolute 10 units so the probe lines overshoot the curve. The probe
            ' positions still come from the uninflated box.
            nBBox2.Inflate(10)

            ' Equal extents fall to the Y branch.
            If ((nBBox.Max.X - nBBox.Min.X) > (nBBox.Max.Y - nBBox.Min.Y)) Then

                ptIn = New Point3d(nBBox.Min.X + (nBBox.Max.X - nBBox.Min.X) / 4, nBBox2.Min.Y, 0)
                ptOut = New Point3d(nBBox.Min.X + (nBBox.Max.X - nBBox.Min.X) / 4, nBBox2.Max.Y, 0)
                nLine = New Line(ptIn, ptOut)
                Dim crvInt = Intersection.CurveCurve(nLine.ToNurbsCurve, nCrvTmp, ivTolerance, ivTolerance)
                ptList = GetIntersectPoints(crvInt, ivTolerance)
                If Not ptList.Count = 2 Then Return eFootDirection.Unset
                ' The distance between the first and last crossing is the section width.
                sval = ptList(0).DistanceTo(ptList(ptList.Count - 1))

                ptIn = New Point3d(nBBox.Max.X - (nBBox.Max.X - nBBox.Min.X) / 4, nBBox2.Min.Y, 0)
                ptOut = New Point3d(nBBox.Max.X - (nBBox.Max.X - nBBox.Min.X) / 4, nBBox2.Max.Y, 0)
                nLine = New Line(ptIn, ptOut)
                crvInt = Intersection.CurveCurve(nLine.ToNurbsCurve, nCrvTmp, ivTolerance, ivTolerance)
                ptList = GetIntersectPoints(crvInt, ivTolerance)
                If Not ptList.Count = 2 Then Return eFootDirection.Unset
                nlen = ptList(0).DistanceTo(ptList(ptList.Count - 1))

                ' Example: X from 0 to 300 puts the sections at 75 and 225. Widths of 80 and 100
                ' give X, while equal widths give XReversed.
                If (nlen > sval) Then
                    Return eFootDirection.X
                Else
                    Return eFootDirection.XReversed
                End If

            Else

                ' The same test along Y, with horizontal probes at the quarter points of the Y
                ' extent.
                ptIn = New Point3d(nBBox2.Min.X, nBBox.Min.Y + (nBBox.Max.Y - nBBox.Min.Y) / 4, 0)
                ptOut = New Point3d(nBBox2.Max.X, nBBox.Min.Y + (nBBox.Max.Y - nBBox.Min.Y) / 4, 0)
                nLine = New Line(ptIn, ptOut)
                Dim crvInt = Intersection.CurveCurve(nLine.ToNurbsCurve, nCrvTmp, ivTolerance, ivTolerance)
                ptList = GetIntersectPoints(crvInt, ivTolerance)
                If Not ptList.Count = 2 Then Return eFootDirection.Unset
                sval = ptList(0).DistanceTo(ptList(ptList.Count - 1))

                ptIn = New Point3d(nBBox2.Min.X, nBBox.Max.Y - (nBBox.Max.Y - nBBox.Min.Y) / 4, 0)
                ptOut = New Point3d(nBBox2.Max.X, nBBox.Max.Y - (nBBox.Max.Y - nBBox.Min.Y) / 4, 0)
                nLine = New Line(ptIn, ptOut)
                crvInt = Intersection.CurveCurve(nLine.ToNurbsCurve, nCrvTmp, ivTolerance, ivTolerance)
                ptList = GetIntersectPoints(crvInt, ivTolerance)
                If Not ptList.Count = 2 Then Return eFootDirection.Unset
                nlen = ptList(0).DistanceTo(ptList(ptList.Count - 1))

                If (nlen > sval) Then
                    Return eFootDirection.Y
                Else
                    Return eFootDirection.YReversed
                End If

            End If

        Catch ex As Exception
            GoTo ErrorHandler
        End Try

        Exit Function

ErrorHandler:
        Direction = eFootDirection.Unset
        Exit Function

    End Function

    ''' <summary>
    ''' Builds a centre curve for the outline, extended by ivExtend at both ends, and returns
    ''' Nothing on failure. Circles, ellipses and rectangle-like four-sided polylines get a straight
    ''' line. Other shapes get a line–arc–line curve built from the heel axis and the +X quadrant
    ''' point.
    ''' </summary>
    Shared Function MiddleCurve(ivBottomCurve As Curve,
                                ivExtend As Double,
                                ivTolerance As Double,
                                ivToleranceAngle As Double,
                                Optional OptLine As Line = Nothing) As Curve



        Try

            If ivBottomCurve Is Nothing OrElse Not ivBottomCurve.IsValid Then
                Return Nothing
            End If

            If ivTolerance <= 0 Then Return Nothing
            If ivToleranceAngle <= 0 Then Return Nothing

            Dim nCurve As Curve
            Dim nBBox As BoundingBox
            Dim maxminXLine As Line
            Dim xLine As Line
            Dim chkLine As Line
            Dim ipList As List(Of Point3d)

            nCurve = ivBottomCurve.DuplicateCurve

            '--------------------------------------------------------------
            'Default orientation
            If Not nCurve.ClosedCurveOrientation(Plane.WorldXY) = CurveOrientation.CounterClockwise Then
                If Not nCurve.Reverse Then
                    Exit Function
                End If
            End If

            ' For a circle, the diameter along X through the box centre at z = 0 is extended by
            ' ivExtend at each end.
            If nCurve.IsCircle Then
                nBBox = nCurve.GetBoundingBox(True)
                xLine = New Line(New Point3d(nBBox.Min.X, nBBox.Center.Y, 0), New Point3d(nBBox.Max.X, nBBox.Center.Y, 0))
                xLine.Extend(ivExtend, ivExtend)

                Return xLine.ToNurbsCurve

            ElseIf nCurve.IsEllipse Then

                Dim Ellipse As Ellipse = Nothing
                nCurve.TryGetEllipse(Ellipse)

                If Not Ellipse.IsValid Then Exit Function

                ' Rotates so the ellipse's plane X axis lies on world X, takes the horizontal
                ' centre line across the box, then rotates it back. Both rotations are about the
                ' origin.
                Dim tri As Transform = Transform.Rotation(Ellipse.Plane.XAxis, Vector3d.XAxis, Point3d.Origin)
                nCurve.Transform(tri)
                nBBox = nCurve.GetBoundingBox(True)
                xLine = New Line(New Point3d(nBBox.Min.X, nBBox.Center.Y, 0), New Point3d(nBBox.Max.X, nBBox.Center.Y, 0))
                xLine.Extend(ivExtend, ivExtend)
                tri = Transform.Rotation(Vector3d.XAxis, Ellipse.Plane.XAxis, Point3d.Origin)
                xLine.Transform(tri)


                Return xLine.ToNurbsCurve


            ElseIf nCurve.IsPolyline Then
                Dim Polyline As Rhino.Geometry.Polyline = Nothing
                Dim nSegment() As Line
                Dim sideDiff02 As Double
                Dim sideDiff13 As Double

                nCurve.TryGetPolyline(Polyline)

                If Not Polyline.IsValid Then Exit Function
                nSegment = Polyline.GetSegments

                ' A four-segment polyline whose opposite sides agree within tolerance gets the
                ' line joining the midpoints of its shorter pair. Example: sides 100, 40, 100, 40
                ' join the midpoints of segments 1 and 3, giving a line along the 100 sides. Any
                ' mismatch jumps to the general path.
                If nSegment.Length = 4 Then

                    sideDiff02 = nSegment(0).Length - nSegment(2).Length

                    If sideDiff02 < 0 Then
                        sideDiff02 = -sideDiff02
                    End If
                    If sideDiff02 > ivTolerance Then
                        GoTo ellipseX
                    End If
                    sideDiff13 = nSegment(1).Length - nSegment(3).Length

                    If sideDiff13 < 0 Then
                        sideDiff13 = -sideDiff13
                    End If
                    If sideDiff13 > ivTolerance Then
                        GoTo ellipseX
                    End If


                    If nSegment(0).Length > nSegment(1).Length Then
                        xLine = New Line(nSegment(1).PointAt(0.5), nSegment(3).PointAt(0.5))
                    Else
                        xLine = New Line(nSegment(0).PointAt(0.5), nSegment(2).PointAt(0.5))
                    End If

                    xLine.Extend(ivExtend, ivExtend)
                    Return xLine.ToNurbsCurve

                End If

            End If

' Polylines that fail the side tests, and shapes matching none of the special cases, continue
' here.
ellipseX:

            '-------------------------------------------------------
            'Orient side view to the right po
            Dim dir = Direction(nCurve, ivTolerance)
            If dir = eFootDirection.Unset Then Return Nothing
            If dir = eFootDirection.X Then
                'Nothing
            ElseIf dir = eFootDirection.XReversed Then
                Dim tr As Transform = Transform.Rotation(Math.PI, Vector3d.ZAxis, Point3d.Origin)
                nCurve.Transform(tr)

            ElseIf dir = eFootDirection.Y Then
                Dim tr As Transform = Transform.Rotation(-Math.PI / 2, Vector3d.ZAxis, Point3d.Origin)
                nCurve.Transform(tr)
            ElseIf dir = eFootDirection.YReversed Then
                Dim tr As Transform = Transform.Rotation(Math.PI / 2, Vector3d.ZAxis, Point3d.Origin)
                nCurve.Transform(tr)
            End If

            ' Flattened so the heel axis, quadrants and fillet are all computed at z = 0. The
            ' result stays flat.
            Dim trFlt As Transform = Transform.PlanarProjection(Plane.WorldXY)
            nCurve.Transform(trFlt)

            ' OptLine left at its default (both ends at the origin) means the heel axis is
            ' computed. A supplied line is used as given in this rotated, flattened frame.
            If OptLine = Nothing Then
                If Not lib_BottomCurve.HeelAxis(nCurve, maxminXLine, ivTolerance, ivToleranceAngle) Then
                    Exit Function
                End If
            Else
                maxminXLine = New Line(OptLine.From, OptLine.To)
            End If

            ipList = GetXQuadrants(nCurve, ivTolerance)
            If ipList Is Nothing OrElse ipList.Count <> 2 Then
                Exit Function
            End If

            '-------------------------------------------------------------------
            Dim fipList As List(Of Point3d)
            Dim curveSegment() As Curve

            ' chkLine runs from the axis midpoint to the second quadrant point, the one with the
            ' larger X as sorted by GetXQuadrants.
            chkLine = New Line(MidPoint(maxminXLine), ipList(1))

            Dim lvbdis, lvsdis As Double
            ' Keeps the half of the axis from the end nearer ipList(0) to the midpoint. Both legs
            ' now meet at the midpoint, forming a corner for the fillet.
            lvbdis = ipList(0).DistanceTo(maxminXLine.From)
            lvsdis = ipList(0).DistanceTo(maxminXLine.To)
            If lvsdis > lvbdis Then
                maxminXLine = New Line(maxminXLine.From, MidPoint(maxminXLine))
            Else
                maxminXLine = New Line(maxminXLine.To, MidPoint(maxminXLine))
            End If

            ' A circle centred at the corner, with radius half the length of chkLine, must cut
            ' each leg exactly once. Those points give CreateFillet its parameter hints for which
            ' sides to round.
            Dim circleAR As New Circle(maxminXLine.To, chkLine.Length / 2)

            Dim crvInt As CurveIntersections
            Dim maxminXLineParam As Double
            Dim chkLineParam As Double
            crvInt = Intersection.CurveCurve(maxminXLine.ToNurbsCurve, circleAR.ToNurbsCurve, ivTolerance, ivTolerance)
            fipList = GetIntersectPoints(crvInt, ivTolerance)
            If Not fipList.Count = 1 Then
                Exit Function
            End If
            maxminXLine.ToNurbsCurve.ClosestPoint(fipList(0), maxminXLineParam)

            crvInt = Intersection.CurveCurve(chkLine.ToNurbsCurve, circleAR.ToNurbsCurve, ivTolerance, ivTolerance)
            fipList = GetIntersectPoints(crvInt, ivTolerance)
            If Not fipList.Count = 1 Then
                Exit Function
            End If
            chkLine.ToNurbsCurve.ClosestPoint(fipList(0), chkLineParam)

            Dim arc5 As Arc

            Dim filletRadius As Double = chkLine.Length / 2

            ' The radius starts at 0.6 × chkLine length and grows by 0.1 × each pass. The loop
            ' stops once the arc's start lies within half of maxminXLine's length of its outer
            ' end, or its end lies within half of chkLine's length of chkLine.To. Example: a
            ' chkLine of 100 tries 60, 70, 80, and so on.
            Do While True
                filletRadius = filletRadius + (chkLine.Length / 10)
                arc5 = Curve.CreateFillet(maxminXLine.ToNurbsCurve, chkLine.ToNurbsCurve, filletRadius, maxminXLineParam, chkLineParam)
                If Not (arc5.StartPoint.DistanceTo(maxminXLine.From) > maxminXLine.Length / 2 AndAlso arc5.EndPoint.DistanceTo(chkLine.To) > chkLine.Length / 2) Then
                    Exit Do
                End If
            Loop

            Dim curveList As List(Of Curve) = New List(Of Curve)

            ' Both legs are trimmed to the arc's tangent points, and the three pieces must join
            ' into exactly one curve.
            maxminXLine = New Line(maxminXLine.From, arc5.StartPoint)
            curveList.Add(maxminXLine.ToNurbsCurve)
            curveList.Add(arc5.ToNurbsCurve)
            chkLine = New Line(arc5.EndPoint, chkLine.To)
            curveList.Add(chkLine.ToNurbsCurve)

            curveSegment = [Curve].JoinCurves(curveList)

            If Not curveSegment.Count = 1 Then
                Exit Function
            End If

            Dim extendedCurve As Curve
            extendedCurve = curveSegment(0).DuplicateCurve

            ' Extension happens only when ivExtend exceeds the tolerance. It is linear at both
            ' ends.
            If ivExtend > ivTolerance Then

                extendedCurve = extendedCurve.Extend(CurveEnd.Both, ivExtend, CurveExtensionStyle.Line)

            End If

            ' Opposite rotations return the curve to the input's plan orientation.
            If dir = eFootDirection.X Then
                'Nothing
            ElseIf dir = eFootDirection.XReversed Then
                Dim tr As Transform = Transform.Rotation(-Math.PI, Vector3d.ZAxis, Point3d.Origin)
                extendedCurve.Transform(tr)
            ElseIf dir = eFootDirection.Y Then
                Dim tr As Transform = Transform.Rotation(Math.PI / 2, Vector3d.ZAxis, Point3d.Origin)
                extendedCurve.Transform(tr)
            ElseIf dir = eFootDirection.YReversed Then
                Dim tr As Transform = Transform.Rotation(-Math.PI / 2, Vector3d.ZAxis, Point3d.Origin)
                extendedCurve.Transform(tr)
            End If

            MiddleCurve = extendedCurve


        Catch ex As Exception
            GoTo ErrorHandler
        End Try

        Exit Function

ErrorHandler:
        MiddleCurve = Nothing
        Exit Function

    End Function


    ''' <summary>
    ''' Returns the two extreme points of the outline along its length, sorted by X in the oriented
    ''' frame and rotated back to the input orientation. It returns Nothing on any failure.
    ''' </summary>
    Shared Function GetXQuadrants(ivBottomCurve As Curve, ivTolerance As Double) As List(Of Point3d)
        Try

            If ivBottomCurve Is Nothing OrElse
                Not ivBottomCurve.IsValid Then Return Nothing

            If ivTolerance <= 0 Then Return Nothing

            Dim nCurve1 As Curve
            Dim nCurve2 As Curve
            Dim nSurface As Surface
            Dim nVector3d As Vector3d
            Dim ptIn As Point3d
            Dim ptOut As Point3d
            Dim crvInt As Rhino.Geometry.Intersect.CurveIntersections
            Dim ptList As List(Of Point3d)
            Dim ptList2 As List(Of Point3d)
            Dim nLine As Line
            Dim nBBox As BoundingBox

            Dim ipList As New List(Of Point3d)
            Dim counter As Integer = 0
            Dim dir As eFootDirection
            nCurve1 = ivBottomCurve.DuplicateCurve

            If Not nCurve1.ClosedCurveOrientation(Plane.WorldXY) = CurveOrientation.CounterClockwise Then
                If Not nCurve1.Reverse Then
                    Return Nothing
                End If
            End If

            dir = Direction(nCurve1, ivTolerance)
            If dir = eFootDirection.Unset Then Return Nothing
            If dir = eFootDirection.X Then
                'Nothing
            ElseIf dir = eFootDirection.XReversed Then
                Dim tr As Transform = Transform.Rotation(Math.PI, Vector3d.ZAxis, Point3d.Origin)
                nCurve1.Transform(tr)

            ElseIf dir = eFootDirection.Y Then
                Dim tr As Transform = Transform.Rotation(-Math.PI / 2, Vector3d.ZAxis, Point3d.Origin)
                nCurve1.Transform(tr)
            ElseIf dir = eFootDirection.YReversed Then
                Dim tr As Transform = Transform.Rotation(Math.PI / 2, Vector3d.ZAxis, Point3d.Origin)
                nCurve1.Transform(tr)
            End If

            ' Runs at most two passes. The second runs only after the seam has been moved.
            Do While True
                nCurve2 = nCurve1.DuplicateCurve
                Dim tr As Transform = Transform.PlanarProjection(Plane.WorldXY)
                nCurve2.Transform(tr)

                nBBox = nCurve1.GetBoundingBox(True)
                ' A vertical probe sits 10 × tolerance inside the box's Min.X and overshoots Y by
                ' 10 units. It must cross the flattened copy twice.
                nLine = New Line(New Point3d(nBBox.Min.X + ivTolerance * 10, nBBox.Max.Y + 10, 0), New Point3d(nBBox.Min.X + ivTolerance * 10, nBBox.Min.Y - 10, 0))
                crvInt = Intersection.CurveCurve(nLine.ToNurbsCurve, nCurve2, ivTolerance, ivTolerance)
                ptList = GetIntersectPoints(crvInt, ivTolerance)
                If ptList Is Nothing OrElse Not ptList.Count = 2 Then Return Nothing

                ' The midpoint of those two crossings goes to lib_Curve.ExtendToIntersect along X,
                ' which must return exactly one point. The point is then dropped just below the
                ' box's Min.Z so the wall below starts beneath the curve.
                ptList2 = lib_Curve.ExtendToIntersect(nCurve2, MidPoint(ptList(0), ptList(1)), eAxisDirection.X, True, Plane.WorldXY)
                If Not ptList2.Count = 1 Then Return Nothing
                ptIn = New Point3d(ptList2(0).X, ptList2(0).Y, nBBox.Min.Z - ivTolerance)

                nLine = New Line(New Point3d(nBBox.Max.X - ivTolerance * 10, nBBox.Max.Y + 10, 0), New Point3d(nBBox.Max.X - ivTolerance * 10, nBBox.Min.Y - 10, 0))
                crvInt = Intersection.CurveCurve(nLine.ToNurbsCurve, nCurve2, ivTolerance, ivTolerance)
                ptList = GetIntersectPoints(crvInt, ivTolerance)
                If Not ptList.Count = 2 Then Return Nothing
                ptList2 = lib_Curve.ExtendToIntersect(nCurve2, MidPoint(ptList(0), ptList(1)), eAxisDirection.X, True, Plane.WorldXY)
                If Not ptList2.Count = 1 Then Return Nothing
                ptOut = New Point3d(ptList2(0).X, ptList2(0).Y, nBBox.Min.Z - ivTolerance)

                ' The line through both end points is extended by 10 × tolerance each way and
                ' extruded up by a box diagonal. The result is a vertical wall through the length
                ' of the outline, and the 3D curve is cut against it.
                nLine = New Line(ptIn, ptOut)
                nLine.Extend(ivTolerance * 10, ivTolerance * 10)

                nVector3d = New Vector3d(0, 0, nBBox.Diagonal.Length)
                nSurface = [Surface].CreateExtrusion(nLine.ToNurbsCurve, nVector3d)
                crvInt = Intersection.CurveSurface(nCurve1, nSurface, ivTolerance, ivTolerance)

                ptList = GetIntersectPoints(crvInt, ivTolerance)

                ' Two hits finish the search. More than two triggers one retry after moving the
                ' seam to the curve point nearest MidPoint(nCurve1). A second excess, or fewer
                ' than two hits, exits with Nothing.
                If ptList.Count = 2 Then
                    Exit Do
                ElseIf ptList.Count > 2 Then
                    If counter = 0 Then
                        counter = counter + 1
                        ptIn = MidPoint(nCurve1)
                        Dim pDir As Double
                        nCurve1.ClosestPoint(ptIn, pDir)
                        nCurve1.ChangeClosedCurveSeam(pDir)
                    Else
                        Exit Function
                    End If

                Else
                    Exit Function
                End If
            Loop

            ' Ascending X puts the -X end first. After orientation that is the end Direction found
            ' narrower.
            If ptList(0).X > ptList(1).X Then
                ipList.Add(ptList(1))
                ipList.Add(ptList(0))
            Else
                ipList.Add(ptList(0))
                ipList.Add(ptList(1))
            End If

            ' Each point is multiplied by the rotation opposite to the one applied at the start.
            If dir = eFootDirection.X Then
                'Nothing
            ElseIf dir = eFootDirection.XReversed Then
                Dim tr As Transform = Transform.Rotation(-Math.PI, Vector3d.ZAxis, Point3d.Origin)
                ipList(0) = tr * ipList(0)
                ipList(1) = tr * ipList(1)

            ElseIf dir = eFootDirection.Y Then
                Dim tr As Transform = Transform.Rotation(Math.PI / 2, Vector3d.ZAxis, Point3d.Origin)
                ipList(0) = tr * ipList(0)
                ipList(1) = tr * ipList(1)
            ElseIf dir = eFootDirection.YReversed Then
                Dim tr As Transform = Transform.Rotation(-Math.PI / 2, Vector3d.ZAxis, Point3d.Origin)
                ipList(0) = tr * ipList(0)
                ipList(1) = tr * ipList(1)
            End If

            GetXQuadrants = ipList

        Catch ex As Exception
            GoTo ErrorHandler
        End Try

        Exit Function

ErrorHandler:
        GetXQuadrants = Nothing
        Exit Function

    End Function

    ''' <summary>
    ''' Cuts the 3D outline into two curves with a vertical wall through its two quadrant points.
    ''' Both pieces are returned in the input orientation, or Nothing on failure.
    ''' </summary>
    Shared Function SplitAtQuadrants(ivBottomCurve As Curve, ivTolerance As Double, ivToleranceAngle As Double) As List(Of Curve)
        Try

            If ivBottomCurve Is Nothing OrElse
                Not ivBottomCurve.IsValid Then Return Nothing

            If ivTolerance <= 0 Then Return Nothing
            If ivToleranceAngle <= 0 Then Return Nothing

            Dim nCurve As Curve
            Dim nVector3d As Vector3d = Nothing
            Dim ptList As List(Of Point3d)
            Dim ptList2() As Point3d
            Dim ptIn As Point3d
            Dim ptOut As Point3d
            Dim nLine As Line = Nothing
            Dim nBBox As BoundingBox
            Dim nCrvArray() As Curve
            Dim cSurface As Surface
            Dim bSurface As Brep
            Dim curveList As List(Of Curve) = New List(Of Curve)
            Dim tr As Transform

            nCurve = ivBottomCurve.DuplicateCurve

            If Not nCurve.ClosedCurveOrientation(Plane.WorldXY) = CurveOrientation.CounterClockwise Then
                If Not nCurve.Reverse Then
                    Return Nothing
                End If
            End If

            Dim dir = Direction(nCurve, ivTolerance)
            If dir = eFootDirection.Unset Then Return Nothing
            If dir = eFootDirection.X Then
                'Nothing
            ElseIf dir = eFootDirection.XReversed Then
                tr = Transform.Rotation(Math.PI, Vector3d.ZAxis, Point3d.Origin)
                nCurve.Transform(tr)

            ElseIf dir = eFootDirection.Y Then
                tr = Transform.Rotation(-Math.PI / 2, Vector3d.ZAxis, Point3d.Origin)
                nCurve.Transform(tr)
            ElseIf dir = eFootDirection.YReversed Then
                tr = Transform.Rotation(Math.PI / 2, Vector3d.ZAxis, Point3d.Origin)
                nCurve.Transform(tr)
            End If

            ' Moving the seam to the curve point nearest the box centre (dropped to z = 0) fixes
            ' where the closed curve starts before it is split.
            nBBox = nCurve.GetBoundingBox(True)
            ptIn = New Point3d(nBBox.Center.X, nBBox.Center.Y, 0)

            Dim ptZ As Double
            nCurve.ClosestPoint(ptIn, ptZ)
            nCurve.ChangeClosedCurveSeam(ptZ)

            Dim nCurveFlaten As Curve
            tr = Transform.PlanarProjection(Plane.WorldXY)
            nCurveFlaten = nCurve.DuplicateCurve
            nCurveFlaten.Transform(tr)

            ' Quadrant points come from a flattened copy, but the split below acts on the
            ' unflattened nCurve.
            ptList = GetXQuadrants(nCurveFlaten, ivTolerance)

            If ptList Is Nothing OrElse
            Not ptList.Count = 2 Then Return Nothing

            ' The box is inflated by an absolute 100 units. The wall base sits 10 × tolerance
            ' below the inflated Min.Z, the wall rises one inflated diagonal, and its base line
            ' overshoots both points by 100 × tolerance.
            nBBox.Inflate(100)

            ptIn = New Point3d(ptList(0).X, ptList(0).Y, nBBox.Min.Z - ivTolerance * 10)
            ptOut = New Point3d(ptList(1).X, ptList(1).Y, nBBox.Min.Z - ivTolerance * 10)
            nLine = New Line(ptIn, ptOut)
            nLine.Extend(ivTolerance * 100, ivTolerance * 100)

            Dim crv2 As Curve = nLine.ToNurbsCurve

            nVector3d = New Vector3d(0, 0, nBBox.Diagonal.Length)
            cSurface = [Surface].CreateExtrusion(crv2, nVector3d)

            bSurface = cSurface.ToBrep
            If bSurface Is Nothing Then Return Nothing

            nCrvArray = Nothing
            ptList2 = Nothing

            ' Split takes the angle tolerance in radians. Anything other than exactly two pieces
            ' fails.
            nCrvArray = nCurve.Split(bSurface, ivTolerance, RhinoMath.ToRadians(ivToleranceAngle))
            If nCrvArray Is Nothing OrElse
                Not nCrvArray.Length = 2 Then Return Nothing

            curveList.Clear()

            curveList.Add(nCrvArray(0))
            curveList.Add(nCrvArray(1))

            ' Opposite rotations return both pieces to the input orientation.
            If dir = eFootDirection.X Then
                'Nothing
            ElseIf dir = eFootDirection.XReversed Then
                tr = Transform.Rotation(-Math.PI, Vector3d.ZAxis, Point3d.Origin)
                curveList(0).Transform(tr)
                curveList(1).Transform(tr)

            ElseIf dir = eFootDirection.Y Then
                tr = Transform.Rotation(Math.PI / 2, Vector3d.ZAxis, Point3d.Origin)
                curveList(0).Transform(tr)
                curveList(1).Transform(tr)
            ElseIf dir = eFootDirection.YReversed Then
                tr = Transform.Rotation(-Math.PI / 2, Vector3d.ZAxis, Point3d.Origin)
                curveList(0).Transform(tr)
                curveList(1).Transform(tr)
            End If

            SplitAtQuadrants = curveList

        Catch ex As Exception
            GoTo ErrorHandler
        End Try

        Exit Function

ErrorHandler:
        SplitAtQuadrants = Nothing
        Exit Function

    End Function


    ''' <summary>
    ''' Reports Left or Right from one cross-section at 1/6 of the length from the -X end, after the
    ''' outline is oriented so Direction reports X. It returns Unset on failure.
    ''' </summary>
    Shared Function Foot(ivBottomCurve As Curve, ivTolerance As Double) As eFootSide
        Try

            If ivBottomCurve Is Nothing OrElse
                Not ivBottomCurve.IsValid Then Return eFootSide.Unset

            If ivTolerance <= 0 Then Return eFootSide.Unset

            Dim nCurve As Curve
            Dim nCurve2 As Curve
            Dim nBBox As BoundingBox
            Dim nLine As Line
            Dim distOut As Double
            Dim distIn As Double
            Dim ptList As List(Of Point3d)
            Dim ptArray() As Point3d = Nothing
            Dim tr As Transform
            Dim nLength As Double
            Dim dir As eFootDirection
            Dim crvInt1 As Rhino.Geometry.Intersect.CurveIntersections

            nCurve = ivBottomCurve.DuplicateCurve

            'Check orientation
            If Not nCurve.ClosedCurveOrientation(Plane.WorldXY) = CurveOrientation.CounterClockwise Then
                If Not nCurve.Reverse Then
                    Return eFootSide.Unset
                End If
            End If

            '-------------------------------------------------------
            'Orient side view to the right po
            dir = Direction(nCurve, ivTolerance)
            If dir = eFootDirection.Unset Then Return eFootSide.Unset
            If dir = eFootDirection.X Then
                'Nothing
            ElseIf dir = eFootDirection.XReversed Then
                tr = Transform.Rotation(Math.PI, Vector3d.ZAxis, Point3d.Origin)
                nCurve.Transform(tr)

            ElseIf dir = eFootDirection.Y Then
                tr = Transform.Rotation(-Math.PI / 2, Vector3d.ZAxis, Point3d.Origin)
                nCurve.Transform(tr)
            ElseIf dir = eFootDirection.YReversed Then
                tr = Transform.Rotation(Math.PI / 2, Vector3d.ZAxis, Point3d.Origin)
                nCurve.Transform(tr)
            End If

            nCurve2 = nCurve.DuplicateCurve

            tr = Transform.PlanarProjection(Plane.WorldXY)
            nCurve.Transform(tr)
            nBBox = nCurve.GetBoundingBox(True)

            nLength = nBBox.Max.X - nBBox.Min.X


            ' The probe spans exactly the box's Y range. Example: a length of 300 starting at x =
            ' 0 puts it at x = 50.
            nLine = New Line(New Point3d(nBBox.Min.X + nLength / 6, nBBox.Min.Y, 0),
            New Point3d(nBBox.Min.X + nLength / 6, nBBox.Max.Y, 0))
            crvInt1 = Intersection.CurveCurve(nLine.ToNurbsCurve, nCurve, ivTolerance, ivTolerance)
            ptList = GetIntersectPoints(crvInt1, ivTolerance)
            If Not ptList.Count = 2 Then
                Return eFootSide.Unset
            End If

            ' distIn is the gap from the Min.Y end of the probe to the first reported crossing,
            ' and distOut is the gap from the Max.Y end to the second. A larger bottom gap gives
            ' Left; ties give Right.
            distIn = nLine.From.DistanceTo(ptList(0))
            distOut = nLine.To.DistanceTo(ptList(1))

            If distIn > distOut Then
                Return eFootSide.Left
            End If

            Return eFootSide.Right

        Catch ex As Exception
            GoTo ErrorHandler
        End Try

        Exit Function

ErrorHandler:
        Foot = eFootSide.Unset
        Exit Function

    End Function


    ''' <summary>
    ''' Lays the outline onto a surface swept from the side profile, then morphs that surface flat
    ''' so lengths along the profile become straight lengths along X. The result is returned in the
    ''' side profile's plane. ivRebuildVPoints sets the control-point count for the rebuilds.
    ''' </summary>
    Shared Function Unroll(ivBottomCurve As Curve, ivSideView As Curve, ivRebuildVPoints As Integer, ivTolerance As Double, ivToleranceAngle As Double) As Curve
        Try

            If ivBottomCurve Is Nothing OrElse
                Not ivBottomCurve.IsValid Then Return Nothing

            If ivSideView Is Nothing OrElse
                Not ivSideView.IsValid Then Return Nothing

            If ivTolerance <= 0 Then Return Nothing
            If ivToleranceAngle <= 0 Then Return Nothing

            ' Reverse and the Transform calls below act on the caller's two curve objects, not on
            ' copies, so both inputs are left moved after the call.
            If Not ivBottomCurve.ClosedCurveOrientation(Plane.WorldXY) = CurveOrientation.CounterClockwise Then
                If Not ivBottomCurve.Reverse Then
                    Return Nothing
                End If
            End If

            Dim sPlane, sPlaneTmp As Plane
            Dim nVector As Vector3d
            ' The side profile must be planar. sPlaneTmp copies its plane and follows every later
            ' move, so the final PlaneToPlane(sPlaneTmp, sPlane) returns the result to the
            ' profile's plane.
            If Not ivSideView.TryGetPlane(sPlane, ivTolerance) Then Return Nothing
            sPlaneTmp = New Plane(sPlane)
            ' The profile plane's X axis is flattened to XY and carried by the same mapping, then
            ' used to turn the frame so that axis lies on world X.
            nVector = New Vector3d(sPlane.XAxis)
            Dim trfRegx As Transform = Transform.PlanarProjection(Plane.WorldXY)
            nVector.Transform(trfRegx)
            trfRegx = Transform.PlaneToPlane(sPlane, Plane.WorldXY)
            ivBottomCurve.Transform(trfRegx)
            ivSideView.Transform(trfRegx)
            sPlaneTmp.Transform(trfRegx)
            nVector.Transform(trfRegx)
            trfRegx = Transform.Rotation(nVector, Vector3d.XAxis, Point3d.Origin)
            ivBottomCurve.Transform(trfRegx)
            ivSideView.Transform(trfRegx)
            sPlaneTmp.Transform(trfRegx)
            ' A quarter turn about X stands the XY plane up as XZ. Projecting the profile onto ZX
            ' then drops it to y = 0.
            trfRegx = Transform.Rotation(Math.PI / 2, Vector3d.XAxis, Point3d.Origin)
            ivBottomCurve.Transform(trfRegx)
            ivSideView.Transform(trfRegx)
            sPlaneTmp.Transform(trfRegx)
            trfRegx = Transform.PlanarProjection(Plane.WorldZX)
            ivSideView.Transform(trfRegx)


            '-------------------------------------------------------
            'Orient side view to the right position
            Dim sPoint3d As Point3d
            Dim ePoint3d As Point3d
            Dim eLine As Line
            Dim sSurface As [Surface]
            Dim eCurve As Curve

            Dim dir = Direction(ivBottomCurve, ivTolerance)

            Dim vtrfReg As Transform

            If dir = eFootDirection.Unset Then Return Nothing
            If (dir = eFootDirection.X) Then
                ' Transform.Rotation(angle, center) turns about Z through the origin, bringing the
                ' bottom outline's wider end toward +X. The profile and sPlaneTmp turn with it.
                vtrfReg = Transform.Rotation(0, Point3d.Origin)
            ElseIf (dir = eFootDirection.XReversed) Then
                vtrfReg = Transform.Rotation(Math.PI, Point3d.Origin)
            ElseIf (dir = eFootDirection.Y) Then
                vtrfReg = Transform.Rotation(-Math.PI / 2, Point3d.Origin)
            ElseIf (dir = eFootDirection.YReversed) Then
                vtrfReg = Transform.Rotation(Math.PI / 2, Point3d.Origin)
            End If

            ivBottomCurve.Transform(vtrfReg)
            ivSideView.Transform(vtrfReg)
            sPlaneTmp.Transform(vtrfReg)

            'Move sidecurve Y to bottom Y
            Dim bbox As BoundingBox
            Dim sDim As BoundingBox

            bbox = ivBottomCurve.GetBoundingBox(True)
            sDim = ivSideView.GetBoundingBox(True)

            ' The profile must span the outline's whole X range, or no trim walls could cut it.
            If sDim.Min.X > bbox.Min.X Or bbox.Max.X > sDim.Max.X Then
                Return Nothing
            End If

            ' The profile sits at y = 0 after the ZX projection, so this shift puts it on the
            ' outline's Min.Y edge.
            vtrfReg = Transform.Translation(0, bbox.Min.Y, 0)
            ivSideView.Transform(vtrfReg)

            sDim = ivSideView.GetBoundingBox(True)


            ' Making the profile run toward +X lets the trims keep sRBrep(1) after the Min.X cut
            ' and sRBrep(0) after the Max.X cut. With that direction, those are the pieces inside
            ' the outline's X range.
            If ivSideView.PointAtStart.X > ivSideView.PointAtEnd.X Then
                ivSideView.Reverse()
            End If

            ' The trim walls are vertical, start 2 × tolerance outside the outline in Y and below
            ' the profile, and rise past it by 4 × tolerance in total.
            sPoint3d = New Point3d(bbox.Min.X, bbox.Min.Y - ivTolerance * 2, sDim.Min.Z - ivTolerance * 2)
            ePoint3d = New Point3d(sPoint3d.X, bbox.Max.Y + ivTolerance * 2, sPoint3d.Z)
            eLine = New Line(sPoint3d, ePoint3d)
            nVector = New Vector3d(0, 0, sDim.Max.Z - sDim.Min.Z + ivTolerance * 4)
            sSurface = [Surface].CreateExtrusion(eLine.ToNurbsCurve, nVector)

            Dim sRBrep() As Curve
            sRBrep = ivSideView.Split(sSurface, ivTolerance, RhinoMath.ToRadians(ivToleranceAngle))
            If sRBrep Is Nothing Then Return Nothing
            If Not sRBrep.Length = 2 Then Return Nothing
            ivSideView = sRBrep(1).DuplicateCurve

            sPoint3d = New Point3d(bbox.Max.X, bbox.Min.Y - ivTolerance * 2, sDim.Min.Z - ivTolerance * 2)
            ePoint3d = New Point3d(sPoint3d.X, bbox.Max.Y + ivTolerance * 2, sPoint3d.Z)
            eLine = New Line(sPoint3d, ePoint3d)
            nVector = New Vector3d(0, 0, sDim.Max.Z - sDim.Min.Z + ivTolerance * 4)
            sSurface = [Surface].CreateExtrusion(eLine.ToNurbsCurve, nVector)

            sRBrep = ivSideView.Split(sSurface, ivTolerance, RhinoMath.ToRadians(ivToleranceAngle))
            If sRBrep Is Nothing Then Return Nothing
            If Not sRBrep.Length = 2 Then Return Nothing
            ivSideView = sRBrep(0).DuplicateCurve

            ' The trimmed profile is rebuilt to degree 3 and extruded across the outline's Y
            ' width, giving the curved source surface. That surface is then rebuilt to degree 3
            ' both ways with 5 by ivRebuildVPoints points.
            eCurve = ivSideView.Rebuild(ivRebuildVPoints, 3, True)
            nVector = New Vector3d(0, bbox.Max.Y - bbox.Min.Y, 0)
            sSurface = [Surface].CreateExtrusion(eCurve, nVector)
            sSurface = sSurface.Rebuild(3, 3, 5, ivRebuildVPoints)

            ' The outline is projected straight down Z onto the curved surface, and exactly one
            ' curve is required.
            Dim crvs() As Curve = Curve.ProjectToBrep(ivBottomCurve, sSurface.ToBrep, Vector3d.ZAxis, ivTolerance)

            If crvs Is Nothing OrElse Not crvs.Length = 1 Then
                Return Nothing
            End If
            ivBottomCurve = crvs(0).DuplicateCurve

            ' The flat target is a straight line as long as the trimmed profile, starting at the
            ' outline's Min.X. It is rebuilt and extruded the same way so both surfaces share
            ' their parameter layout.
            sPoint3d = New Point3d(bbox.Min.X, bbox.Min.Y, 0)
            ePoint3d = New Point3d(bbox.Min.X + ivSideView.GetLength, bbox.Min.Y, 0)
            eLine = New Line(sPoint3d, ePoint3d)
            eCurve = eLine.ToNurbsCurve
            eCurve = eCurve.Rebuild(ivRebuildVPoints, 3, True)
            nVector = New Vector3d(0, bbox.Max.Y - bbox.Min.Y, 0)
            Dim sSurface2 As [Surface] = [Surface].CreateExtrusion(eCurve, nVector)
            sSurface2 = sSurface2.Rebuild(3, 3, 5, ivRebuildVPoints)


            ' The morph maps each point on the source surface to the same surface parameters on
            ' the flat target. Arc length along the profile becomes distance along X, which
            ' unrolls the projected outline.
            Dim sporph As New SporphSpaceMorph(sSurface, sSurface2)
            sporph.PreserveStructure = False

            Dim gbase As GeometryBase = ivBottomCurve.Duplicate
            sporph.Morph(gbase)
            sporph.Dispose()

            eCurve = TryCast(gbase, Curve)

            ' Returns the result to the profile's original plane, then shifts it in Z so its start
            ' matches the profile's start height.
            Dim trfReg As Transform = Transform.PlaneToPlane(sPlaneTmp, sPlane)
            eCurve.Transform(trfReg)
            sSurface.Transform(trfReg)
            ivSideView.Transform(trfReg)

            vtrfReg = Transform.Translation(0, 0, ivSideView.PointAtStart.Z - eCurve.PointAtStart.Z)
            eCurve.Transform(vtrfReg)

            Unroll = eCurve
            Exit Function

        Catch ex As Exception
            GoTo ErrorHandler
        End Try

        Exit Function

ErrorHandler:
        Unroll = Nothing
        Exit Function

    End Function

    ''' <summary>
    ''' Collects the point events of an intersection result and merges points closer than
    ''' ivTolerance. It returns Nothing when given Nothing.
    ''' </summary>
    Private Shared Function GetIntersectPoints(ivCrvInt As CurveIntersections, ivTolerance As Double) As List(Of Point3d)
        Try
            Dim ptList As List(Of Point3d) = New List(Of Point3d)

            If ivCrvInt Is Nothing Then GoTo ErrorHandler

            For i = 0 To ivCrvInt.Count - 1
                ' Overlap events are skipped. PointA is the point on the first geometry passed to
                ' the intersection.
                If ivCrvInt(i).IsPoint Then
                    ptList.Add(ivCrvInt(i).PointA)
                End If
            Next

' Each removal restarts the scan, so the earlier point of a close pair is kept. Example with a
' tolerance of 0.01: (0,0), (0.005,0) and (5,0) reduce to (0,0) and (5,0).
doagain:
            For i = 0 To ptList.Count - 1
                For j = i + 1 To ptList.Count - 1
                    If ptList(i).DistanceTo(ptList(j)) < ivTolerance Then
                        ptList.RemoveAt(j)
                        GoTo doagain
                    End If
                Next
            Next

            GetIntersectPoints = ptList

        Catch ex As Exception
            GoTo ErrorHandler
        End Try

        Exit Function

ErrorHandler:
        GetIntersectPoints = Nothing
        Exit Function


    End Function


End Class
