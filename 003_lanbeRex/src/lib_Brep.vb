' Wraps RhinoCommon solid operations and sweep construction in shared helpers that report failure
' by returning Nothing. The Boolean and capping helpers retry the geometry call at up to five
' tolerances. They keep the first result whose pieces are all valid solids. The two ex-spline
' builders and SlopeSurface derive their section curves from geometry and call
' Brep.CreateFromSweep directly. CloneSweep instead cuts sections out of an existing object, maps
' them onto a new rail through planes from SweepSectionsPlane, and passes them to Sweep2_Script.
' The two script helpers drive the active document: they add temporary objects, run the Sweep
' command on their IDs, take the single new Brep, and then delete everything they added.
Imports Rhino
Imports Rhino.Geometry
Imports Rhino.DocObjects
Imports torleRex

''' <summary>
''' Holds only Shared functions and no fields, so no state is kept between calls; the only shared
''' state the helpers touch is the active Rhino document and its view redraw flag.
''' </summary>
Public Class lib_Brep

    ''' <summary> Creates Boolean union of a set of Breps </summary>
    ''' <param name="ivBrepList"> a list of breps to perform the union operation </param>
    ''' <param name="ivTolerance"> a Range greater than 0 </param>
    ''' <returns> Return a List(Brep) if succeded, othrewise returns Nothing. </returns>
    ''' <remarks></remarks>
    Public Shared Function BooleanUnion(ivBrepList As List(Of Rhino.Geometry.Brep),
                                        ivTolerance As Double) As List(Of Rhino.Geometry.Brep)
        ' Every failure, including the exceptions thrown on purpose below when all attempts fail,
        ' is swallowed by the empty Catch, so the caller sees Nothing and never an exception from
        ' the geometry calls.
        Try
            Dim vBreps As New List(Of Rhino.Geometry.Brep)
            Dim vTolerance As Double = ivTolerance
            Dim vLoopCounter As Integer = 0
            Dim vBreplResult As Rhino.Geometry.Brep() = Nothing
            ' Up to five attempts are made: the given tolerance first, then it divided by 25.4,
            ' multiplied by 25.4, divided by 254 and multiplied by 254. With ivTolerance 0.01 the
            ' tries are 0.01, about 0.000394, 0.254, about 0.0000394 and 2.54. Each tolerance is
            ' derived from ivTolerance, not from the previous try.
            Do
                vBreplResult = Rhino.Geometry.Brep.CreateBooleanUnion(ivBrepList, vTolerance)
                If vBreplResult IsNot Nothing AndAlso vBreplResult.Length > 0 Then
                    ' An attempt is accepted only when every returned piece is both valid and
                    ' solid; one open or invalid piece rejects the whole array and moves on to the
                    ' next tolerance.
                    Dim vBreepsNotClosed As Integer = 0
                    For i As Integer = 0 To vBreplResult.Length - 1
                        If Not vBreplResult(i).IsValid OrElse Not vBreplResult(i).IsSolid Then vBreepsNotClosed += 1
                    Next
                    If vBreepsNotClosed = 0 Then Exit Do
                End If
                ' Clearing the result here means that after the fifth rejected attempt the check
                ' below finds Nothing and fails instead of returning a rejected array.
                vBreplResult = Nothing
                vLoopCounter += 1
                ' The counter is bumped before the next tolerance is chosen, so counter 1 sets up
                ' the second try and counter 5 ends the loop without a sixth call.
                If vLoopCounter = 1 Then vTolerance = ivTolerance / 25.4
                If vLoopCounter = 2 Then vTolerance = ivTolerance * 25.4
                If vLoopCounter = 3 Then vTolerance = ivTolerance / 254.0
                If vLoopCounter = 4 Then vTolerance = ivTolerance * 254.0
            Loop Until vLoopCounter = 5
            ' Reached with Nothing only when all five attempts were rejected; the thrown exception
            ' goes straight to the empty Catch.
            If vBreplResult Is Nothing OrElse vBreplResult.Length = 0 Then Throw New Exception("Operation failed")
            ' Copies the accepted pieces into a List in the order RhinoCommon returned them.
            For i As Integer = 0 To vBreplResult.Length - 1
                If Not vBreplResult(i).IsValid Then Throw New Exception("Operation failed")
                vBreps.Add(vBreplResult(i))
            Next
            Return vBreps
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary> Closes Planar Holes in Brep objects </summary>
    ''' <param name="ivBrepList"> a list of brep with planar holes to close</param>
    ''' <param name="ivTolerance"> a Range greater than 0 </param>
    ''' <returns> Return a List(Brep) if succeded, othrewise returns Nothing. </returns>
    ''' <remarks></remarks>
    Public Shared Function Cap(ivBrepList As List(Of Rhino.Geometry.Brep),
                               ivTolerance As Double) As List(Of Rhino.Geometry.Brep)
        ' Each input Brep is capped on its own with the same five-tolerance schedule as
        ' BooleanUnion. If any one cannot be turned into a valid solid, the whole call returns
        ' Nothing. An empty input list skips the loop and returns an empty list.
        Try
            Dim vBreps As New List(Of Rhino.Geometry.Brep)
            For i As Integer = 0 To ivBrepList.Count - 1
                ' Tolerance and counter are reset for each Brep, so a fallback tolerance that
                ' worked for one Brep is not carried to the next one.
                Dim vTolerance As Double = ivTolerance
                Dim vLoopCounter As Integer = 0
                Dim vBreplResult As Rhino.Geometry.Brep = Nothing
                Do
                    ' Nothing from CapPlanarHoles, an invalid result and a result that is still
                    ' open all count as a failed attempt.
                    vBreplResult = ivBrepList(i).CapPlanarHoles(vTolerance)
                    If vBreplResult IsNot Nothing AndAlso
                    vBreplResult.IsValid AndAlso
                    vBreplResult.IsSolid Then
                        Exit Do
                    Else
                        vBreplResult = Nothing
                    End If
                    vLoopCounter += 1
                    If vLoopCounter = 1 Then vTolerance = ivTolerance / 25.4
                    If vLoopCounter = 2 Then vTolerance = ivTolerance * 25.4
                    If vLoopCounter = 3 Then vTolerance = ivTolerance / 254.0
                    If vLoopCounter = 4 Then vTolerance = ivTolerance * 254.0
                Loop Until vLoopCounter = 5
                ' After five failed tries vBreplResult is Nothing, so this throws into the empty
                ' Catch and no partial list is returned.
                If vBreplResult Is Nothing OrElse Not vBreplResult.IsValid OrElse
                        Not vBreplResult.IsSolid Then
                    Throw New Exception("Operation failed")
                End If
                ' The output has one capped Brep per input Brep, in input order.
                vBreps.Add(vBreplResult)
            Next
            Return vBreps
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary> Boolean difference of 2 Brep sets </summary>
    ''' <param name="ivBrepFirstSet"> a list of breps from wich subtract the second list </param>
    ''' <param name="ivBrepSecoundSet"> a list of breps to subtract from the First list </param>
    ''' <param name="ivTolerance"> a Range greater than 0 </param>
    ''' <returns> Return a List(Brep) if succeded, othrewise returns Nothing. </returns>
    ''' <remarks></remarks>
    Public Shared Function BooleanDifference(ivBrepFirstSet As List(Of Rhino.Geometry.Brep),
                                             ivBrepSecoundSet As List(Of Rhino.Geometry.Brep),
                                             ivTolerance As Double) As List(Of Rhino.Geometry.Brep)
        ' Uses the same retry schedule and solid test as BooleanUnion, but failure leaves through
        ' Exit Function, which returns the never-assigned function value, Nothing, instead of
        ' throwing.
        Try
            Dim vBreps As New List(Of Rhino.Geometry.Brep)
            Dim vBreplResult As Rhino.Geometry.Brep() = Nothing
            Dim vTolerance As Double = ivTolerance
            Dim vLoopCounter As Integer = 0
            Do
                ' When each set holds exactly one Brep, the single-Brep overload is used; any
                ' other counts go to the list overload, including an empty set. And does not
                ' short-circuit, so both Count calls always run, and a Nothing list raises and is
                ' caught.
                If ivBrepFirstSet.Count = 1 And
                ivBrepSecoundSet.Count = 1 Then
                    vBreplResult = Rhino.Geometry.Brep.CreateBooleanDifference(ivBrepFirstSet(0), ivBrepSecoundSet(0), vTolerance)
                Else
                    vBreplResult = Rhino.Geometry.Brep.CreateBooleanDifference(ivBrepFirstSet, ivBrepSecoundSet, vTolerance)
                End If
                If vBreplResult IsNot Nothing AndAlso vBreplResult.Length > 0 Then
                    Dim vBreepsNotClosed As Integer = 0
                    For i As Integer = 0 To vBreplResult.Length - 1
                        If Not vBreplResult(i).IsValid OrElse Not vBreplResult(i).IsSolid Then vBreepsNotClosed += 1
                    Next
                    If vBreepsNotClosed = 0 Then Exit Do
                End If
                vBreplResult = Nothing
                vLoopCounter += 1
                If vLoopCounter = 1 Then vTolerance = ivTolerance / 25.4
                If vLoopCounter = 2 Then vTolerance = ivTolerance * 25.4
                If vLoopCounter = 3 Then vTolerance = ivTolerance / 254.0
                If vLoopCounter = 4 Then vTolerance = ivTolerance * 254.0
            Loop Until vLoopCounter = 5
            ' Exit Function here yields Nothing, the default of the return value, which this
            ' method never assigns.
            If vBreplResult Is Nothing OrElse vBreplResult.Length = 0 Then Exit Function
            For i As Integer = 0 To vBreplResult.Length - 1
                ' A piece already passed IsValid inside the loop; this pass only moves the
                ' accepted array into a List.
                If Not vBreplResult(i).IsValid Then Exit Function
                vBreps.Add(vBreplResult(i))
            Next
            Return vBreps
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary> Boolean intersection of 2 Brep sets </summary>
    ''' <param name="ivBrepFirstSet"> a list of breps from wich subtract the second list </param>
    ''' <param name="ivBrepSecoundSet"> a list of breps to subtract from the First list </param>
    ''' <param name="ivTolerance"> a Range greater than 0 </param>
    ''' <returns> Return a List(Brep) if succeded, othrewise returns Nothing. </returns>
    ''' <remarks></remarks>
    Public Shared Function BooleanIntersection(ivBrepFirstSet As List(Of Rhino.Geometry.Brep),
                                               ivBrepSecoundSet As List(Of Rhino.Geometry.Brep),
                                               ivTolerance As Double) As List(Of Rhino.Geometry.Brep)
        ' Keeps the volume the two sets share. It follows the same five-tolerance retry, solid
        ' check and Nothing-on-failure path as BooleanDifference.
        Try
            Dim vBreps As New List(Of Rhino.Geometry.Brep)
            Dim vBreplResult As Rhino.Geometry.Brep() = Nothing
            Dim vTolerance As Double = ivTolerance
            Dim vLoopCounter As Integer = 0
            Do
                ' With exactly one Brep in each set the single-Brep overload is called; otherwise
                ' the list overload handles the sets.
                If ivBrepFirstSet.Count = 1 And
                ivBrepSecoundSet.Count = 1 Then
                    vBreplResult = Rhino.Geometry.Brep.CreateBooleanIntersection(ivBrepFirstSet(0), ivBrepSecoundSet(0), vTolerance)
                Else
                    vBreplResult = Rhino.Geometry.Brep.CreateBooleanIntersection(ivBrepFirstSet, ivBrepSecoundSet, vTolerance)
                End If
                If vBreplResult IsNot Nothing AndAlso vBreplResult.Length > 0 Then
                    Dim vBreepsNotClosed As Integer = 0
                    For i As Integer = 0 To vBreplResult.Length - 1
                        If Not vBreplResult(i).IsValid OrElse Not vBreplResult(i).IsSolid Then vBreepsNotClosed += 1
                    Next
                    If vBreepsNotClosed = 0 Then Exit Do
                End If
                vBreplResult = Nothing
                vLoopCounter += 1
                If vLoopCounter = 1 Then vTolerance = ivTolerance / 25.4
                If vLoopCounter = 2 Then vTolerance = ivTolerance * 25.4
                If vLoopCounter = 3 Then vTolerance = ivTolerance / 254.0
                If vLoopCounter = 4 Then vTolerance = ivTolerance * 254.0
            Loop Until vLoopCounter = 5
            ' Exit Function returns the unassigned function value, Nothing, after all five
            ' attempts were rejected.
            If vBreplResult Is Nothing OrElse vBreplResult.Length = 0 Then Exit Function
            For i As Integer = 0 To vBreplResult.Length - 1
                If Not vBreplResult(i).IsValid Then Exit Function
                vBreps.Add(vBreplResult(i))
            Next
            Return vBreps
        Catch ex As Exception
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Builds a sloped strip of width ivWidth under a curve. The curve is projected along
    ''' ivDirection onto the base objects to find where its ends land. A cross rib is placed at each
    ''' end and sunk by ivDeepAtStart or ivDeepAtEnd along ivDirection. The two ribs are then swept
    ''' along the straight line joining their midpoints. Only the end points of the projected curve
    ''' shape the result; its path between them is not used.
    ''' </summary>
    Public Shared Function SlopeSurface(ivCrv As Rhino.Geometry.Curve,
                                         ivBaseObjs As List(Of Rhino.Geometry.GeometryBase),
                                         ivWidth As Double,
                                         ivDeepAtStart As Double,
                                         ivDeepAtEnd As Double,
                                         ivDirection As Rhino.Geometry.Vector3d,
                                         ivTolerance As Double) As Rhino.Geometry.Brep

        Try
            '---Check Requisites
            If ivCrv Is Nothing OrElse Not ivCrv.IsValid Then Exit Try
            ' At least one base object is needed to project onto.
            If ivBaseObjs Is Nothing OrElse ivBaseObjs.Count = 0 Then Exit Try
            If Not ivDirection.IsValid Then Exit Try
            If ivTolerance <= 0.0 Then Exit Try
            ' The strip must be at least one tolerance wide; ivWidth equal to ivTolerance still
            ' passes.
            If ivWidth < ivTolerance Then Exit Try
            '---Declare Variables
            Dim vPoint1 As Point3d
            Dim vProjPoints As Point3d()
            Dim vLine1stRib As Line
            Dim vLine2ndRib As Line
            Dim vLineSlope As Line
            Dim vMidPoint As Line
            '---Variables for curves
            Dim vCrv2Evaluate As Curve
            Dim vCrvRail As Curve
            Dim vCrvSection As Curve
            Dim vCurvesAll As List(Of Curve)
            Dim vCrvs As Curve()
            '---Variables for sweep
            Dim vSweepResult As Rhino.Geometry.Brep()
            '---Variables for move section
            Dim vPlaneXY As Rhino.Geometry.Plane
            Dim vMoveTransformMatrix As Rhino.Geometry.Transform
            Dim vObjAttributes As New Rhino.DocObjects.ObjectAttributes With {.ColorSource = ObjectColorSource.ColorFromObject, .LayerIndex = Rhino.RhinoDoc.ActiveDoc.Layers.CurrentLayerIndex}
            ' The input curve is duplicated so projection and offsets work on a copy, never on the
            ' caller's curve.
            vCrv2Evaluate = ivCrv.DuplicateCurve
            '---Project curve on surface
            Dim vPiloneCurves As New List(Of Curve)
            ' Each supported base object is turned into a Brep, or kept as a Mesh, and the curve
            ' is projected onto it along ivDirection; the pieces from all objects are pooled in
            ' vPiloneCurves.
            For i As Integer = 0 To ivBaseObjs.Count - 1
                vCrvs = Nothing
                vProjPoints = Nothing

                If ivBaseObjs(i).ObjectType = Rhino.DocObjects.ObjectType.Brep Then
                    Dim vBrep As Rhino.Geometry.Brep = lib_Cast.Brep(ivBaseObjs(i))
                    vCrvs = Rhino.Geometry.Curve.ProjectToBrep(vCrv2Evaluate, vBrep, ivDirection, ivTolerance)
                ElseIf ivBaseObjs(i).ObjectType = Rhino.DocObjects.ObjectType.Extrusion Then
                    Dim vBrepment As Rhino.Geometry.Brep = lib_Cast.Extrusion(ivBaseObjs(i)).ToBrep
                    vCrvs = Rhino.Geometry.Curve.ProjectToBrep(vCrv2Evaluate, vBrepment, ivDirection, ivTolerance)
                ElseIf ivBaseObjs(i).ObjectType = Rhino.DocObjects.ObjectType.SubD Then
                    Dim vBrepment As Rhino.Geometry.Brep = lib_Cast.SubD(ivBaseObjs(i)).ToBrep(Rhino.Geometry.SubDToBrepOptions.Default)
                    vCrvs = Rhino.Geometry.Curve.ProjectToBrep(vCrv2Evaluate, vBrepment, ivDirection, ivTolerance)
                ElseIf ivBaseObjs(i).ObjectType = Rhino.DocObjects.ObjectType.Surface Then
                    Dim vBrepment As Rhino.Geometry.Brep = lib_Cast.Surface(ivBaseObjs(i)).ToBrep
                    vCrvs = Rhino.Geometry.Curve.ProjectToBrep(vCrv2Evaluate, vBrepment, ivDirection, ivTolerance)
                ElseIf ivBaseObjs(i).ObjectType = Rhino.DocObjects.ObjectType.Mesh Then
                    Dim vMesh As Rhino.Geometry.Mesh = lib_Cast.Mesh(ivBaseObjs(i))
                    vCrvs = Rhino.Geometry.Curve.ProjectToMesh(vCrv2Evaluate, vMesh, ivDirection, ivTolerance)
                End If

                If vCrvs.Length > 0 Then
                    For j As Integer = 0 To vCrvs.Length - 1
                        vPiloneCurves.Add(vCrvs(j))
                    Next
                End If
            Next
            ' When nothing projected onto any base object there is no rail to place the strip on,
            ' and the method returns Nothing.
            If vPiloneCurves.Count = 0 Then Exit Try

            ' Several projected pieces must join into exactly one curve. Two runs separated by
            ' more than ivTolerance, for example on two objects with a gap between them, end the
            ' method.
            If vPiloneCurves.Count > 1 Then
                vCrvs = Rhino.Geometry.Curve.JoinCurves(vPiloneCurves, ivTolerance)
                If vCrvs.Length <> 1 Then Exit Try
                vPiloneCurves.Clear()
                vPiloneCurves.Add(vCrvs(0))
            End If
            '---Curve Rail
            vCrvRail = vPiloneCurves(0).DuplicateCurve
            ' The rail's start point, with Z set to 0, is compared with the input curve's start.
            ' If they are more than ivTolerance apart, the rail is reversed so its start lies
            ' under the curve's start. For a curve at Z 0 projected along Z, this keeps start and
            ' end matched.
            vPoint1 = New Point3d(vCrvRail.PointAtStart.X, vCrvRail.PointAtStart.Y, 0.0)
            If vCrv2Evaluate.PointAtStart.DistanceTo(vPoint1) > ivTolerance Then vCrvRail.Reverse()

            vObjAttributes.ObjectColor = System.Drawing.Color.Gold
            ' Offsets are taken in the plane through the origin whose normal is ivDirection, so
            ' each rib lies across the curve as seen along ivDirection.
            vPlaneXY = New Plane(Point3d.Origin, ivDirection)
            '---1st Rib
            vCrvs = vCrv2Evaluate.Offset(vPlaneXY, ivWidth / 2, ivTolerance, CurveOffsetCornerStyle.Round)
            If vCrvs.Length <> 1 Then Exit Try
            vPoint1 = vCrvs(0).PointAtStart
            vCrvs = vCrv2Evaluate.Offset(vPlaneXY, -(ivWidth / 2), ivTolerance, CurveOffsetCornerStyle.Round)
            If vCrvs.Length <> 1 Then Exit Try
            vLine1stRib = New Line(vPoint1, vCrvs(0).PointAtStart)
            ' The rib is then moved so its midpoint lands on the rail's start, which carries it to
            ' the projected height on the base object.
            vPoint1 = lib_GeoMath.MidPoint(vLine1stRib)
            vMoveTransformMatrix = Transform.Translation(vCrvRail.PointAtStart.X - vPoint1.X, vCrvRail.PointAtStart.Y - vPoint1.Y, vCrvRail.PointAtStart.Z - vPoint1.Z)
            vLine1stRib.Transform(vMoveTransformMatrix)
            '---2ng Rib
            vCrvs = vCrv2Evaluate.Offset(vPlaneXY, ivWidth / 2, ivTolerance, CurveOffsetCornerStyle.Round)
            If vCrvs.Length <> 1 Then Exit Try
            vPoint1 = vCrvs(0).PointAtEnd
            vCrvs = vCrv2Evaluate.Offset(vPlaneXY, -(ivWidth / 2), ivTolerance, CurveOffsetCornerStyle.Round)
            If vCrvs.Length <> 1 Then Exit Try
            vLine2ndRib = New Line(vPoint1, vCrvs(0).PointAtEnd)
            vPoint1 = lib_GeoMath.MidPoint(vLine2ndRib)
            vMoveTransformMatrix = Transform.Translation(vCrvRail.PointAtEnd.X - vPoint1.X, vCrvRail.PointAtEnd.Y - vPoint1.Y, vCrvRail.PointAtEnd.Z - vPoint1.Z)
            vLine2ndRib.Transform(vMoveTransformMatrix)
            '---Disegna First Link
            vLineSlope = New Line(lib_GeoMath.MidPoint(vLine1stRib), ivDirection, -ivDeepAtStart)
            vMoveTransformMatrix = Transform.Translation(vLineSlope.Direction)
            vLine1stRib.Transform(vMoveTransformMatrix)
            '---Disegna Second Link
            vLineSlope = New Line(lib_GeoMath.MidPoint(vLine2ndRib), ivDirection, -ivDeepAtEnd)
            vMoveTransformMatrix = Transform.Translation(vLineSlope.Direction)
            vLine2ndRib.Transform(vMoveTransformMatrix)
            vObjAttributes.ObjectColor = System.Drawing.Color.DarkCyan
            vObjAttributes.ObjectColor = System.Drawing.Color.Red
            '---Disegna Main Link
            vMidPoint = New Line(lib_GeoMath.MidPoint(vLine1stRib), lib_GeoMath.MidPoint(vLine2ndRib))
            '---Create Section
            vCrvSection = vMidPoint.ToNurbsCurve

            vCurvesAll = New List(Of Curve)
            vCurvesAll.Add(vLine1stRib.ToNurbsCurve)
            vCurvesAll.Add(vLine2ndRib.ToNurbsCurve)
            ' CreateFromSweep takes this line as its rail and the two ribs as its shapes; a line
            ' is never closed, so the sweep is open. Only a single resulting Brep is accepted.
            vSweepResult = Rhino.Geometry.Brep.CreateFromSweep(vCrvSection, vCurvesAll, vCrvSection.IsClosed, ivTolerance)
            If vSweepResult Is Nothing OrElse vSweepResult.Length <> 1 Then Exit Try

            ' Assigning the function name and then Exit Function returns the sweep; every Exit Try
            ' path instead falls through to Return Nothing.
            SlopeSurface = vSweepResult(0)

            Exit Function
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary> Clones the surface from original rail </summary>
    ''' <param name="ivDestinationRail"> The destination rail curve. </param>
    ''' <param name="ivDestinationLocations"> Destination sweep sections locations. </param>
    ''' <param name="ivFlipSections"> Flip section or not. </param>
    ''' <param name="ivSweepToClone"> Sweep to clone </param>
    ''' <param name="ivOriginRail"> Origin rail curve of the Origin sweep </param>
    ''' <param name="ivOriginLocations"> Origin sweep section locations. </param>
    ''' <param name="ivSweepDirection"> Sweep direction. </param>
    ''' <param name="vRailOptions"> Curve rail option </param>
    ''' <param name="vSectionsOptions"> Curve sections option </param>
    ''' <param name="ivTolerance"> A Range Greater than 0 </param>
    ''' <param name="ivToleranceAngle"> A Range Greater than 0 </param>
    ''' <returns> Return the result as Rhino.Geometry.Brep if success. Returns Nothing if failed.. </returns>
    ''' <remarks></remarks>
    Public Shared Function CloneSweep(ByVal ivDestinationRail As Rhino.Geometry.Curve,
                                        ByVal ivDestinationLocations As List(Of Rhino.Geometry.Point3d),
                                        ByVal ivFlipSections As Boolean,
                                        ByVal ivSweepToClone As Rhino.Geometry.GeometryBase,
                                        ByVal ivOriginRail As Rhino.Geometry.Curve,
                                        ByVal ivOriginLocations As List(Of Rhino.Geometry.Point3d),
                                        ByVal ivSweepDirection As Rhino.Geometry.Vector3d,
                                        ByVal vRailOptions As obj_SurfaceCurveOptions,
                                        ByVal vSectionsOptions As obj_SurfaceCurveOptions,
                                        ByVal ivTolerance As Double,
                                        ByVal ivToleranceAngle As Double) As Rhino.Geometry.Brep
        ' Copies the profile of an existing swept object onto a new rail. The object is cut with
        ' section planes at ivOriginLocations along ivOriginRail. Each cut is moved onto the
        ' matching plane at ivDestinationLocations along ivDestinationRail. The cuts are then
        ' swept between the destination rail and a shifted copy of it. Any failed step returns
        ' Nothing.
        Try
            '---Check Requisites
            If ivDestinationRail Is Nothing OrElse Not ivDestinationRail.IsValid Then Exit Try
            If ivDestinationLocations Is Nothing OrElse ivDestinationLocations.Count = 0 Then Exit Try
            If ivSweepToClone Is Nothing OrElse Not ivSweepToClone.IsValid Then Exit Try
            If ivOriginRail Is Nothing OrElse Not ivOriginRail.IsValid Then Exit Try
            If ivOriginLocations Is Nothing OrElse ivOriginLocations.Count = 0 Then Exit Try
            If Not ivSweepDirection.IsValid Then Exit Try
            If Not vRailOptions.IsValid Then Exit Try
            If Not vSectionsOptions.IsValid Then Exit Try
            ' Both tolerances must be strictly positive; zero is rejected.
            If ivTolerance <= 0.0 Then Exit Try
            If ivToleranceAngle <= 0.0 Then Exit Try
            '---Declare Variables
            Dim vPoint As Point3d
            Dim vProjectPt As Point3d()
            Dim vPolylines As Polyline()
            Dim vRailCrv As Curve
            Dim vCrvs As Curve()
            Dim vRailOriginCrv As Curve
            Dim vSectionCrv As Curve
            Dim vCrvs2 As List(Of Curve)
            Dim vBrepToClone As Rhino.Geometry.GeometryBase
            Dim vTmatrix As Transform
            Dim vPlanes As List(Of Plane)
            Dim vPlanes2 As List(Of Plane)
            Dim vAverageDistance As Double
            Dim vSectionsToSweep As List(Of GeometryBase)
            Dim vSweepResult As Rhino.Geometry.Brep
            '---Declare confiugure variables variables
            Dim vSweepOptions As New List(Of List(Of Object))
            '---Variables for create Rail Lines
            Dim slLineRail As Line
            Dim vOtherVariables As List(Of String)
            '---Object Attributes
            Dim vObjAttributes As New Rhino.DocObjects.ObjectAttributes With {.ColorSource = ObjectColorSource.ColorFromObject, .LayerIndex = Rhino.RhinoDoc.ActiveDoc.Layers.CurrentLayerIndex}
            ' Extrusions, surfaces and SubDs become Breps and meshes stay meshes, so only the Brep
            ' and Mesh branches are needed when cutting below. Any other type leaves vBrepToClone
            ' Nothing and ends the method.
            vBrepToClone = Nothing
            If ivSweepToClone.ObjectType = Rhino.DocObjects.ObjectType.Brep Then
                vBrepToClone = CType(ivSweepToClone, Rhino.Geometry.Brep)
            ElseIf ivSweepToClone.ObjectType = Rhino.DocObjects.ObjectType.Extrusion Then '---Extrusion
                Dim vBrepment As Rhino.Geometry.Extrusion = lib_Cast.Extrusion(ivSweepToClone)
                vBrepToClone = vBrepment.ToBrep
            ElseIf ivSweepToClone.ObjectType = Rhino.DocObjects.ObjectType.Surface Then '---Surface
                Dim vBrepment As Rhino.Geometry.Surface = lib_Cast.Surface(ivSweepToClone)
                If vBrepment Is Nothing Then Exit Try
                vBrepToClone = vBrepment.ToBrep
            ElseIf ivSweepToClone.ObjectType = Rhino.DocObjects.ObjectType.Mesh Then '---Mesh
                Dim vBrepment As Rhino.Geometry.Mesh = lib_Cast.Mesh(ivSweepToClone)
                vBrepToClone = vBrepment
            ElseIf ivSweepToClone.ObjectType = Rhino.DocObjects.ObjectType.SubD Then '---Subd
                Dim vBrepment As Rhino.Geometry.SubD = lib_Cast.SubD(ivSweepToClone)
                vBrepToClone = vBrepment.ToBrep(Rhino.Geometry.SubDToBrepOptions.Default)
            End If
            If vBrepToClone Is Nothing Then Exit Try

            '---DuplicateRail
            vRailCrv = ivDestinationRail.DuplicateCurve
            ' Origin planes are never flipped, so ivFlipSections acts only on the destination
            ' side.
            vPlanes = SweepSectionsPlane(ivOriginRail, ivOriginLocations, ivSweepDirection, False)
            ' There must be exactly one plane per origin location; SweepSectionsPlane returns
            ' Nothing if any location fails.
            If vPlanes Is Nothing OrElse vPlanes.Count <> ivOriginLocations.Count Then Exit Try
            '---Get Unmoved sweep sections
            vCrvs2 = New List(Of Curve)
            For i As Integer = 0 To ivOriginLocations.Count - 1
                '---Get Section
                vCrvs = Nothing
                vProjectPt = Nothing
                '---Get Sweep Section
                If vBrepToClone.ObjectType = Rhino.DocObjects.ObjectType.Brep Then
                    ' BrepPlane fills vCrvs with the cut curves and vProjectPt with isolated
                    ' intersection points; only the curves are used. Pieces are joined so a
                    ' section that came back in several spans becomes one curve wherever the spans
                    ' meet within ivTolerance.
                    Rhino.Geometry.Intersect.Intersection.BrepPlane(CType(vBrepToClone, Rhino.Geometry.Brep), vPlanes(i), ivTolerance, vCrvs, vProjectPt)
                    If vCrvs Is Nothing OrElse vCrvs.Length = 0 Then Exit Try
                    If vCrvs.Length > 1 Then
                        Dim vSectionCurves As New List(Of Curve)
                        For c As Integer = 0 To vCrvs.Length - 1
                            vSectionCurves.Add(vCrvs(c))
                        Next
                        vCrvs = Rhino.Geometry.Curve.JoinCurves(vSectionCurves, ivTolerance)
                    End If
                ElseIf vBrepToClone.ObjectType = Rhino.DocObjects.ObjectType.Mesh Then
                    ' Mesh cuts come back as polylines. Several are converted to NURBS and joined,
                    ' while a single one is wrapped directly as a PolylineCurve.
                    vPolylines = Rhino.Geometry.Intersect.Intersection.MeshPlane(CType(vBrepToClone, Rhino.Geometry.Mesh), vPlanes(i))
                    If vPolylines Is Nothing OrElse vPolylines.Length = 0 Then Exit Try
                    If vPolylines.Length > 1 Then
                        Dim vSectionCurves As New List(Of Curve)
                        For p As Integer = 0 To vPolylines.Length - 1
                            Dim vCrvPline As New PolylineCurve(vPolylines(p))
                            vSectionCurves.Add(vCrvPline.ToNurbsCurve)
                        Next
                        vCrvs = Rhino.Geometry.Curve.JoinCurves(vSectionCurves, ivTolerance)
                    Else
                        ReDim vCrvs(0)
                        vCrvs(0) = New PolylineCurve(vPolylines(0))
                    End If
                End If
                If vCrvs Is Nothing OrElse vCrvs.Length = 0 Then Exit Try
                '---Get The closest section from location point
                vSectionCrv = Nothing
                ' If the cut still yields separate curves, the one passing nearest the plane
                ' origin, which is the location point, becomes this station's section. Of a curve
                ' 1 unit away and another 5 units away, the first wins.
                If vCrvs.Length = 1 Then
                    vSectionCrv = vCrvs(0).DuplicateCurve
                Else
                    Dim vLength As Double = Double.MaxValue
                    Dim VParameter As Double
                    For p As Integer = 0 To vCrvs.Length - 1
                        vCrvs(p).ClosestPoint(vPlanes(i).Origin, VParameter)
                        vPoint = vCrvs(p).PointAt(VParameter)
                        Dim vDistance As Double = vPoint.DistanceTo(vPlanes(i).Origin)
                        If vLength > vDistance Then
                            vLength = vDistance
                            vSectionCrv = vCrvs(p).DuplicateCurve
                        End If
                    Next
                End If
                '---Section Added
                vCrvs2.Add(vSectionCrv)
            Next
            '---Verify Numbers of sections
            If ivOriginLocations.Count <> vCrvs2.Count Then Exit Try
            '---Get Planes For Destination Sweep
            vPlanes2 = SweepSectionsPlane(vRailCrv, ivDestinationLocations, ivSweepDirection, ivFlipSections)
            If vPlanes2 Is Nothing OrElse vPlanes2.Count <> ivDestinationLocations.Count Then Exit Try
            '---Move Curves to final position
            For i As Integer = 0 To ivOriginLocations.Count - 1
                vTmatrix = Transform.PlaneToPlane(vPlanes(i), vPlanes2(i))
                vCrvs2(i).Transform(vTmatrix)
            Next
            '---Verify Rail Options
            If vRailOptions.Option = obj_SurfaceCurveOptions.eSurfaceCurveOptions.Rebuild Then
                vRailCrv = vRailCrv.Rebuild(vRailOptions.RebuildPoints, vRailCrv.Degree, True)
            ElseIf vRailOptions.Option = obj_SurfaceCurveOptions.eSurfaceCurveOptions.Refit Then
                vRailCrv = vRailCrv.Fit(vRailCrv.Degree, vRailOptions.RefitTolerance, vRailOptions.RefitToleranceAngle)
            End If
            If Not vRailCrv.IsValid Then Exit Try
            '---Verify Sections Options
            For i As Integer = 0 To vCrvs2.Count - 1
                If vSectionsOptions.Option = obj_SurfaceCurveOptions.eSurfaceCurveOptions.Rebuild Then
                    vCrvs2(i) = vCrvs2(i).Rebuild(vSectionsOptions.RebuildPoints, vCrvs2(i).Degree, True)
                ElseIf vSectionsOptions.Option = obj_SurfaceCurveOptions.eSurfaceCurveOptions.Refit Then
                    vCrvs2(i) = vCrvs2(i).Fit(vCrvs2(i).Degree, vSectionsOptions.RefitTolerance, vSectionsOptions.RefitToleranceAngle)
                End If
                If Not vCrvs2(i).IsValid Then Exit Try
            Next
            '---Get Distance for rail direction
            vAverageDistance = 0.0
            For i As Integer = 0 To vCrvs2.Count - 1
                vAverageDistance += vCrvs2(i).PointAtStart.DistanceTo(vCrvs2(i).PointAtEnd)
            Next
            vAverageDistance = (vAverageDistance / vCrvs2.Count) - 1.0
            '---Create Lines for rail direction
            slLineRail = New Line(Point3d.Origin, ivSweepDirection, vAverageDistance)

            vRailOriginCrv = vRailCrv.DuplicateCurve
            vTmatrix = Transform.Translation(slLineRail.Direction)
            vRailOriginCrv.Transform(vTmatrix)
            ' The only option passed is Closed, taken from the rail. Boolean ToString gives True
            ' or False, which Sweep2_Script matches case-insensitively. The entry also keeps the
            ' list non-empty, which Sweep2_Script requires.
            vOtherVariables = New List(Of String) From {"Closed=" & vRailCrv.IsClosed}

            vSectionsToSweep = New List(Of GeometryBase)
            For i As Integer = 0 To vCrvs2.Count - 1
                ' The sections are handed over as duplicates, so the document objects
                ' Sweep2_Script creates come from copies of vCrvs2.
                vSectionsToSweep.Add(vCrvs2(i).Duplicate)
            Next

            ' The destination rail is rail one and its shifted copy is rail two.
            vSweepResult = Sweep2_Script(vRailCrv, vRailOriginCrv, vSectionsToSweep, vOtherVariables)
            If vSweepResult Is Nothing OrElse Not vSweepResult.IsValid Then Exit Try
            '---Return the destination sweep result
            Return vSweepResult
        Catch ex As Exception
        End Try
        Return Nothing

    End Function

    ''' <summary> Create a Brep from Sweep from ex_Spline </summary>
    ''' <param name="ivExSpline"> the ex_Spline obj to create brep </param>
    ''' <param name="ivHeight"> Height of sections </param>
    ''' <param name="ivTolerance"> A Range Greater than 0 </param>
    ''' <returns> Return the result as Rhino.Geometry.Brep if success. Returns Nothing if failed.. </returns>
    ''' <remarks></remarks>
    Public Shared Function SweepPerpendicular_FromExSpline(ivExSpline As exSpline,
                                                          ivHeight As Double,
                                                          ivTolerance As Double) As Rhino.Geometry.Brep
        ' Builds a ribbon along the spline's curve. Each cross section stands perpendicular to
        ' both the curve tangent and the point's stored direction, is ivHeight long, and is
        ' centred on its point.
        Try
            '---Check requisites
            If ivExSpline Is Nothing OrElse
                Not ivExSpline.IsValid Then Exit Try
            If ivTolerance <= 0.0 Then Exit Try
            ' ivHeight must exceed the tolerance, so zero and negative heights are rejected too.
            If ivTolerance >= ivHeight Then Exit Try
            '---Configure Sweep sections
            Dim vSweepSections As New List(Of Curve)
            Dim vParameter01 As Double
            Dim vDirection As Rhino.Geometry.Vector3d
            Dim vLine02 As Line
            Dim vLine01 As Line
            Dim vLine03 As Line
            Dim vPlane01 As Plane
            Dim vBreps As Rhino.Geometry.Brep()
            ' On a closed curve the last point is skipped, so with 5 points indices 0 to 3 are
            ' used; an open curve uses every point.
            Dim LastPtIsEqualFirst As Boolean = ivExSpline.Curve.IsClosed
            Dim vEvaluatePoints As Integer = ivExSpline.Points.Count - 1
            If LastPtIsEqualFirst Then vEvaluatePoints = ivExSpline.Points.Count - 2
            For i As Integer = 0 To vEvaluatePoints
                '---create lines
                vLine02 = New Line(ivExSpline.Points(i).Location.Point3d, ivExSpline.Points(i).Direction.Vector3d, 10.0)
                ' The tangent is taken at the curve parameter closest to the point, so a point
                ' lying off the curve gets the tangent at its nearest curve location.
                ivExSpline.Curve.ClosestPoint(ivExSpline.Points(i).Location.Point3d, vParameter01)
                vDirection = ivExSpline.Curve.TangentAt(vParameter01)
                vLine01 = New Line(ivExSpline.Points(i).Location.Point3d, vDirection, 10.0)
                '---Create Plane
                vPlane01 = New Plane(ivExSpline.Points(i).Location.Point3d, vLine02.To, vLine01.To)
                ' The section starts at the point and runs ivHeight/2 along the plane's Z axis.
                ' Extend then lengthens its start by another ivHeight/2. With ivHeight 4, it runs
                ' from 2 units on one side of the point to 2 on the other.
                vLine03 = New Line(ivExSpline.Points(i).Location.Point3d, vPlane01.ZAxis, ivHeight / 2.0)
                vLine03.Extend(ivHeight / 2.0, 0.0)
                vSweepSections.Add(vLine03.ToNurbsCurve)
            Next
            ' The spline's curve is the rail, and its closed flag is passed on; only the first
            ' returned Brep is checked and returned.
            vBreps = Rhino.Geometry.Brep.CreateFromSweep(ivExSpline.Curve, vSweepSections, ivExSpline.Curve.IsClosed, ivTolerance)
            If vBreps Is Nothing OrElse vBreps.Length = 0 Then Exit Try
            If Not vBreps(0).IsValid Then Exit Try
            '---Return the brep
            Return vBreps(0)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary> Create a Brep from Sweep normal to ex_Spline </summary>
    ''' <param name="ivExSpline"> the ex_Spline obj to create brep </param>
    ''' <param name="ivHeight"> Height of sections </param>
    ''' <param name="ivTolerance"> A Range Greater than 0 </param>
    ''' <returns> Return the result as Rhino.Geometry.Brep if success. Returns Nothing if failed.. </returns>
    ''' <remarks></remarks>
    Public Shared Function SweepNormal_FromExSpline(ivExSpline As exSpline,
                                                          ivHeight As Double,
                                                          ivTolerance As Double) As Rhino.Geometry.Brep
        ' Works the same way as SweepPerpendicular_FromExSpline, except that each section lies
        ' along the point's own direction instead of across it.
        Try
            '---Check requisites
            If ivExSpline Is Nothing OrElse
                Not ivExSpline.IsValid Then Exit Try
            If ivTolerance <= 0.0 Then Exit Try
            If ivTolerance >= ivHeight Then Exit Try
            '---Configure Sweep sections
            Dim vSweepSections As New List(Of Curve)
            Dim vLine01 As Line
            Dim vBreps As Rhino.Geometry.Brep()
            Dim LastPtIsEqualFirst As Boolean = ivExSpline.Curve.IsClosed
            Dim vEvaluatePoints As Integer = ivExSpline.Points.Count - 1
            If LastPtIsEqualFirst Then vEvaluatePoints = ivExSpline.Points.Count - 2
            For i As Integer = 0 To vEvaluatePoints
                '---create lines
                vLine01 = New Line(ivExSpline.Points(i).Location.Point3d, ivExSpline.Points(i).Direction.Vector3d, ivHeight / 2.0)
                vLine01.Extend(ivHeight / 2.0, 0.0)
                vSweepSections.Add(vLine01.ToNurbsCurve)
            Next
            vBreps = Rhino.Geometry.Brep.CreateFromSweep(ivExSpline.Curve, vSweepSections, ivExSpline.Curve.IsClosed, ivTolerance)
            If vBreps Is Nothing OrElse vBreps.Length = 0 Then Exit Try
            If Not vBreps(0).IsValid Then Exit Try
            '---Return the brep
            Return vBreps(0)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

#Region "Brep Create From Sweep"
    ''' <summary> Create one rail Sweep  </summary>
    ''' <param name="ivRail1"> first rail Curve </param>
    ''' <param name="ivCrossSections"> List for sections (Curve, Circles, Ellipses ...) </param>
    ''' <param name="ivOptions"> additional options List for sweep </param>
    ''' <returns>  </returns>
    ''' <remarks></remarks>
    Public Shared Function Sweep1_Script(ivRail1 As Rhino.Geometry.Curve,
                                         ivCrossSections As List(Of Rhino.Geometry.GeometryBase),
                                         ivOptions As List(Of String)) _
                                         As Rhino.Geometry.Brep
        ' These are declared outside the Try so the cleanup after End Try can see which IDs were
        ' added, even when an exception or Exit Try stops the work part way.
        Dim vRail1Id As System.Guid = System.Guid.Empty
        Dim vSectionIds As List(Of System.Guid) = Nothing
        Dim vLastSerialNumber As UInteger = 0
        Dim vObjId As System.Guid = System.Guid.Empty
        Dim vBreplResult As Rhino.Geometry.Brep = Nothing
        ' The rail is added BlueViolet and the sections Brown, both on the current layer.
        Dim vObjAttributes As New Rhino.DocObjects.ObjectAttributes With {.ColorSource = ObjectColorSource.ColorFromObject, .LayerIndex = Rhino.RhinoDoc.ActiveDoc.Layers.CurrentLayerIndex, .ObjectColor = System.Drawing.Color.BlueViolet}

        Try
            '---Check requisites
            If ivRail1 Is Nothing OrElse Not ivRail1.IsValid Then Exit Try
            If ivCrossSections Is Nothing OrElse ivCrossSections.Count = 0 Then Exit Try
            ' At least one option string must be passed, even when none of the defaults needs
            ' changing.
            If ivOptions Is Nothing OrElse ivOptions.Count = 0 Then Exit Try

            ' Redraw is switched off while temporary objects come and go, and it is switched back
            ' on after the Try in every outcome. Clearing the selection keeps earlier picks out of
            ' the command.
            RhinoDoc.ActiveDoc.Views.RedrawEnabled = False
            RhinoDoc.ActiveDoc.Objects.UnselectAll()
            '---Add Rail to document
            vRail1Id = RhinoDoc.ActiveDoc.Objects.AddCurve(ivRail1, vObjAttributes)
            Dim vObject As DocObjects.RhinoObject = RhinoDoc.ActiveDoc.Objects.FindId(vRail1Id)
            If vObject Is Nothing Then Exit Try
            ' The leading apostrophe runs SelID inside the Sweep1 command, selecting the rail by
            ' its ID.
            Dim vRail1SerialIdScript As String = "'_SelID " & vRail1Id.ToString
            '---Add Cross Sections
            vSectionIds = New List(Of System.Guid)
            vObjAttributes.ObjectColor = System.Drawing.Color.Brown
            Dim vSectionSerialIdScript As String = Nothing
            For i = 0 To ivCrossSections.Count - 1
                ' Only curves and points are passed to the command; sections of other types are
                ' skipped without error.
                If ivCrossSections(i).ObjectType = Rhino.DocObjects.ObjectType.Curve Or
                    ivCrossSections(i).ObjectType = Rhino.DocObjects.ObjectType.Point Then
                    '---Add Cross Section to document
                    Dim vSectionId As System.Guid = RhinoDoc.ActiveDoc.Objects.Add(ivCrossSections(i), vObjAttributes)
                    vObject = RhinoDoc.ActiveDoc.Objects.FindId(vSectionId)
                    If vObject Is Nothing Then Exit Try
                    vSectionIds.Add(vSectionId)
                    ' This remembers the runtime serial number of the last section added.
                    ' AllObjectsSince then looks only at objects created after it, and the sweep
                    ' result must be the only one.
                    vLastSerialNumber = vObject.RuntimeSerialNumber
                    vSectionSerialIdScript &= "'_SelID " & vSectionId.ToString & " "
                End If
            Next
            '---Script for initialize options is the same as GUI
            Dim vScriptOptions As String = "_Style=_Freeform "
            vScriptOptions &= "_Simplify=_None "
            vScriptOptions &= "_RefitTolerance=0.01 "
            vScriptOptions &= "_RebuildCount=5 "
            vScriptOptions &= "_Closed=_No "
            vScriptOptions &= "_ShapeBlending=_Local "
            vScriptOptions &= "_RefitRails=_No "
            '---Check options for Variables
            For i As Integer = 0 To ivOptions.Count - 1
                '*** PREPARE SCRIPT ****
                Dim vSubValues As String() = ivOptions(i).Split("="c)
                If vSubValues IsNot Nothing AndAlso vSubValues.Length = 2 Then
                    If vSubValues(0).ToLower = "simplify" Then
                        If vSubValues(1).ToLower = "none" Or
                            vSubValues(1).ToLower = "rebuild" Or
                            vSubValues(1).ToLower = "refit" Then
                            ' The value keeps the caller's casing, so "simplify=Rebuild" yields
                            ' "_Simplify=_Rebuild".
                            vScriptOptions = vScriptOptions.Replace("Simplify=_None", "Simplify=_" & vSubValues(1))
                        End If
                    End If
                    If vSubValues(0).ToLower = "refittolerance" Then
                        Dim vDblFromString As Double
                        ' lib_Math.DoubleTryParse decides what counts as a number; when it fails
                        ' the default 0.01 stays.
                        If lib_Math.DoubleTryParse(vSubValues(1), vDblFromString) Then _
                        vScriptOptions = vScriptOptions.Replace("RefitTolerance=0.01", "RefitTolerance=" & vDblFromString.ToString)
                    End If
                    If vSubValues(0).ToLower = "rebuildcount" Then
                        Dim vIntgrFromString As Integer
                        If Integer.TryParse(vSubValues(1), vIntgrFromString) Then _
                        vScriptOptions = vScriptOptions.Replace("RebuildCount=5", "RebuildCount=" & vIntgrFromString.ToString)
                    End If
                    If vSubValues(0).ToLower = "closed" Then
                        If vSubValues(1).ToLower = "yes" Or
                            vSubValues(1).ToLower = "true" Then
                            vScriptOptions = vScriptOptions.Replace("Closed=_No", "Closed=_Yes")
                        ElseIf vSubValues(1).ToLower = "no" Or
                            vSubValues(1).ToLower = "false" Then
                        End If
                    End If
                    If vSubValues(0).ToLower = "shapeblending" Then
                        If vSubValues(1).ToLower = "global" Then
                            vScriptOptions = vScriptOptions.Replace("_ShapeBlending=_Local", "ShapeBlending=_" & vSubValues(1))
                        End If
                    End If
                    If vSubValues(0).ToLower = "refitrails" Then
                        If vSubValues(1).ToLower = "yes" Or
                            vSubValues(1).ToLower = "true" Then
                            vScriptOptions = vScriptOptions.Replace("RefitRails=_No", "RefitRails=_Yes")
                        ElseIf vSubValues(1).ToLower = "no" Or
                            vSubValues(1).ToLower = "false" Then
                        End If
                    End If
                End If
            Next
            ' "!" cancels any running command, and "-_Sweep1" runs the command-line form by its
            ' English name. The rail selection, the section selections and the first _Enter finish
            ' picking objects. The options and the final _Enter then run the sweep. False keeps
            ' the script from being echoed.
            Dim vRunScript As Boolean = RhinoApp.RunScript("!-_Sweep1 " & vRail1SerialIdScript & " " &
                                                           vSectionSerialIdScript & "_Enter " &
                                                           vScriptOptions & "_Enter ", False)
            If vRunScript = False Then Exit Try
            Dim vRhinoObjsAdded As DocObjects.RhinoObject() =
                RhinoDoc.ActiveDoc.Objects.AllObjectsSince(vLastSerialNumber)
            ' Exactly one new object is required, and it must be a Brep; anything else leaves the
            ' result Nothing.
            If vRhinoObjsAdded Is Nothing OrElse vRhinoObjsAdded.Length <> 1 Then Exit Try
            If vRhinoObjsAdded(0).ObjectType <> DocObjects.ObjectType.Brep Then Exit Try
            vObjId = vRhinoObjsAdded(0).Id
            vBreplResult = lib_Cast.Brep(vRhinoObjsAdded(0))
        Catch ex As Exception
        End Try
        '---delete everithing added to doc
        If vRail1Id <> System.Guid.Empty Then RhinoDoc.ActiveDoc.Objects.Delete(vRail1Id, True)
        ' Cleanup runs after every outcome: the rail, each added section and the result object are
        ' deleted, so nothing this method added remains in the document.
        If vSectionIds IsNot Nothing Then
            For i = 0 To vSectionIds.Count - 1
                Rhino.RhinoDoc.ActiveDoc.Objects.Delete(vSectionIds(i), True)
            Next
        End If
        ' The result object is deleted as well; the caller receives the geometry read through
        ' lib_Cast.Brep, not a document object.
        If vObjId <> System.Guid.Empty Then RhinoDoc.ActiveDoc.Objects.Delete(vObjId, True)

        RhinoDoc.ActiveDoc.Views.RedrawEnabled = True
        Return vBreplResult

    End Function

    ''' <summary> Create two Rails Sweep  </summary>
    ''' <param name="ivRail1"> first rail Curve </param>
    ''' <param name="ivRail2"> second rail Curve </param>
    ''' <param name="ivCrossSections"> List for sections (Curve, Circles, Ellipses ...) </param>
    ''' <param name="ivOptions"> additional options List for sweep </param>
    ''' <returns>  </returns>
    ''' <remarks></remarks>
    Public Shared Function Sweep2_Script(ivRail1 As Rhino.Geometry.Curve,
                                         ivRail2 As Rhino.Geometry.Curve,
                                         ivCrossSections As List(Of Rhino.Geometry.GeometryBase),
                                         ivOptions As List(Of String)) _
                                         As Rhino.Geometry.Brep
        ' Follows the flow of Sweep1_Script with a second rail. Both rails and the sections are
        ' added, Sweep2 runs on their IDs, and every temporary object plus the result is removed
        ' after the Try.
        Dim vRail1Id As System.Guid = System.Guid.Empty
        Dim vRail2Id As System.Guid = System.Guid.Empty
        Dim vSectionIds As List(Of System.Guid) = Nothing
        Dim vLastSerialNumber As UInteger = 0
        Dim vObjId As System.Guid = System.Guid.Empty
        Dim vBreplResult As Rhino.Geometry.Brep = Nothing

        Dim vObjAttributes As New Rhino.DocObjects.ObjectAttributes With {.ColorSource = ObjectColorSource.ColorFromObject, .LayerIndex = Rhino.RhinoDoc.ActiveDoc.Layers.CurrentLayerIndex, .ObjectColor = System.Drawing.Color.BlueViolet}

        Try
            '---Check requisites
            If ivRail1 Is Nothing OrElse Not ivRail1.IsValid Then Exit Try
            If ivRail2 Is Nothing OrElse Not ivRail2.IsValid Then Exit Try
            If ivCrossSections Is Nothing OrElse ivCrossSections.Count = 0 Then Exit Try
            If ivOptions Is Nothing OrElse ivOptions.Count = 0 Then Exit Try

            RhinoDoc.ActiveDoc.Views.RedrawEnabled = False
            RhinoDoc.ActiveDoc.Objects.UnselectAll()
            '---Add first Rail to document
            vRail1Id = RhinoDoc.ActiveDoc.Objects.AddCurve(ivRail1)
            Dim vObject As DocObjects.RhinoObject = RhinoDoc.ActiveDoc.Objects.FindId(vRail1Id)
            If vObject Is Nothing Then Exit Try
            ' The rail added first is selected first, which makes it rail one for Sweep2.
            Dim vRail1SerialIdScript As String = "'_SelID " & vRail1Id.ToString
            '---Add second Rail to document
            vRail2Id = RhinoDoc.ActiveDoc.Objects.AddCurve(ivRail2)
            vObject = RhinoDoc.ActiveDoc.Objects.FindId(vRail1Id)
            If vObject Is Nothing Then Exit Try
            Dim vRail2SerialIdScript As String = "'_SelID " & vRail2Id.ToString
            '---Add Cross Sections
            vSectionIds = New List(Of System.Guid)
            Dim vSectionSerialIdScript As String = Nothing
            For i = 0 To ivCrossSections.Count - 1
                If ivCrossSections(i).ObjectType = Rhino.DocObjects.ObjectType.Curve Or
                    ivCrossSections(i).ObjectType = Rhino.DocObjects.ObjectType.Point Then
                    '---Add Cross Section to document
                    Dim vSectionId As System.Guid = RhinoDoc.ActiveDoc.Objects.Add(ivCrossSections(i))
                    vObject = RhinoDoc.ActiveDoc.Objects.FindId(vSectionId)
                    If vObject Is Nothing Then Exit Try
                    vSectionIds.Add(vSectionId)
                    ' As in Sweep1_Script, the last section's serial number marks where the search
                    ' for the new sweep begins.
                    vLastSerialNumber = vObject.RuntimeSerialNumber
                    vSectionSerialIdScript &= "'_SelID " & vSectionId.ToString & " "
                End If
            Next
            '---Script for initialize options is the same as GUI
            Dim vScriptOptions As String = "_Simplify=_None "
            vScriptOptions &= "_RefitTolerance=0.01 "
            vScriptOptions &= "_RebuildCount=5 "
            vScriptOptions &= "_Closed=_No "
            vScriptOptions &= "_MaintainHeight=_No "
            vScriptOptions &= "_RefitRails=_No "
            vScriptOptions &= "_PreserveEnds _StartShape=_Yes "
            vScriptOptions &= "_PreserveEnds _EndShape=_Yes "
            vScriptOptions &= "_EdgeContinuity _EdgeContinuityA=_Position "
            vScriptOptions &= "_EdgeContinuity _EdgeContinuityB=_Position "
            '---Check options for Variables
            For i As Integer = 0 To ivOptions.Count - 1
                '*** PREPARE SCRIPT ****
                Dim vSubValues As String() = ivOptions(i).Split("="c)
                If vSubValues IsNot Nothing AndAlso vSubValues.Length = 2 Then
                    If vSubValues(0).ToLower = "simplify" Then
                        If vSubValues(1).ToLower = "none" Or
                            vSubValues(1).ToLower = "rebuild" Or
                            vSubValues(1).ToLower = "refit" Then
                            vScriptOptions = vScriptOptions.Replace("Simplify=_None", "Simplify=_" & vSubValues(1))
                        End If
                    End If
                    If vSubValues(0).ToLower = "refittolerance" Then
                        Dim vDblFromString As Double
                        If lib_Math.DoubleTryParse(vSubValues(1), vDblFromString) Then _
                        vScriptOptions = vScriptOptions.Replace("RefitTolerance=0.01", "RefitTolerance=" & vDblFromString.ToString)
                    End If
                    If vSubValues(0).ToLower = "rebuildcount" Then
                        Dim vIntgrFromString As Integer
                        If Integer.TryParse(vSubValues(1), vIntgrFromString) Then _
                        vScriptOptions = vScriptOptions.Replace("RebuildCount=5", "RebuildCount=" & vIntgrFromString.ToString)
                    End If
                    If vSubValues(0).ToLower = "closed" Then
                        If vSubValues(1).ToLower = "yes" Or
                            vSubValues(1).ToLower = "true" Then
                            vScriptOptions = vScriptOptions.Replace("Closed=_No", "Closed=_Yes")
                        ElseIf vSubValues(1).ToLower = "no" Or
                            vSubValues(1).ToLower = "false" Then
                        End If
                    End If
                    If vSubValues(0).ToLower = "maintainheight" Then
                        If vSubValues(1).ToLower = "yes" Or
                            vSubValues(1).ToLower = "true" Then
                            vScriptOptions = vScriptOptions.Replace("MaintainHeight=_No", "MaintainHeight=_Yes")
                        ElseIf vSubValues(1).ToLower = "no" Or
                            vSubValues(1).ToLower = "false" Then
                        End If
                    End If
                    If vSubValues(0).ToLower = "refitrails" Then
                        If vSubValues(1).ToLower = "yes" Or
                            vSubValues(1).ToLower = "true" Then
                            vScriptOptions = vScriptOptions.Replace("RefitRails=_No", "RefitRails=_Yes")
                        ElseIf vSubValues(1).ToLower = "no" Or
                            vSubValues(1).ToLower = "false" Then
                        End If
                    End If
                    If vSubValues(0).ToLower = "startshape" Then
                        If vSubValues(1).ToLower = "yes" Or
                            vSubValues(1).ToLower = "true" Then
                            vScriptOptions = vScriptOptions.Replace("StartShape=_No", "StartShape=_Yes")
                        ElseIf vSubValues(1).ToLower = "no" Or
                            vSubValues(1).ToLower = "false" Then
                        End If
                    End If
                    If vSubValues(0).ToLower = "endshape" Then
                        If vSubValues(1).ToLower = "yes" Or
                            vSubValues(1).ToLower = "true" Then
                            vScriptOptions = vScriptOptions.Replace("EndShape=_No", "EndShape=_Yes")
                        ElseIf vSubValues(1).ToLower = "no" Or
                            vSubValues(1).ToLower = "false" Then
                        End If
                    End If
                    If vSubValues(0).ToLower = "edgecontinuitya" Then
                        If vSubValues(1).ToLower = "yes" Or
                            vSubValues(1).ToLower = "true" Then
                            vScriptOptions = vScriptOptions.Replace("EdgeContinuityA=_No", "EdgeContinuityA=_Yes")
                        ElseIf vSubValues(1).ToLower = "no" Or
                            vSubValues(1).ToLower = "false" Then
                        End If
                    End If
                    If vSubValues(0).ToLower = "edgecontinuityb" Then
                        If vSubValues(1).ToLower = "yes" Or
                            vSubValues(1).ToLower = "true" Then
                            vScriptOptions = vScriptOptions.Replace("EdgeContinuityB=_No", "EdgeContinuityB=_Yes")
                        ElseIf vSubValues(1).ToLower = "no" Or
                            vSubValues(1).ToLower = "false" Then
                        End If
                    End If
                End If
            Next
            ' Rail one, rail two and then the sections are selected before the first _Enter. The
            ' options follow, and the final _Enter runs the command.
            Dim vRunScript As Boolean = RhinoApp.RunScript("!-_Sweep2 " & vRail1SerialIdScript & " " &
                                                           vRail2SerialIdScript & " " &
                                                           vSectionSerialIdScript & "_Enter " &
                                                           vScriptOptions & "_Enter ", False)
            If vRunScript = False Then Exit Try
            Dim vRhinoObjsAdded As DocObjects.RhinoObject() =
                RhinoDoc.ActiveDoc.Objects.AllObjectsSince(vLastSerialNumber)
            ' The sweep counts as successful only if exactly one Brep appears after the last
            ' section.
            If vRhinoObjsAdded Is Nothing OrElse vRhinoObjsAdded.Length <> 1 Then Exit Try
            If vRhinoObjsAdded(0).ObjectType <> DocObjects.ObjectType.Brep Then Exit Try
            vObjId = vRhinoObjsAdded(0).Id
            vBreplResult = lib_Cast.Brep(vRhinoObjsAdded(0))
        Catch ex As Exception
        End Try
        '---delete everithing added to doc
        If vRail1Id <> System.Guid.Empty Then RhinoDoc.ActiveDoc.Objects.Delete(vRail1Id, True)
        If vRail2Id <> System.Guid.Empty Then RhinoDoc.ActiveDoc.Objects.Delete(vRail2Id, True)
        ' The sections and the result are removed along with both rails, whether the sweep
        ' succeeded or not.
        If vSectionIds IsNot Nothing Then
            For i = 0 To vSectionIds.Count - 1
                Rhino.RhinoDoc.ActiveDoc.Objects.Delete(vSectionIds(i), True)
            Next
        End If
        If vObjId <> System.Guid.Empty Then RhinoDoc.ActiveDoc.Objects.Delete(vObjId, True)

        ' Redraw comes back on even when the Try left early, before it was ever turned off.
        RhinoDoc.ActiveDoc.Views.RedrawEnabled = True
        Return vBreplResult

    End Function

#End Region

    ''' <summary>
    ''' Returns one plane per location, placed at the location point, with its normal along the
    ''' rail's tangent as seen along ivDirection and its Y axis along ivDirection. CloneSweep uses
    ''' these planes both to cut the source object and as target frames on the new rail. Any failing
    ''' location makes the whole call return Nothing.
    ''' </summary>
    Private Shared Function SweepSectionsPlane(ivRailCurve As Rhino.Geometry.Curve,
                                              ivLocations As List(Of Rhino.Geometry.Point3d),
                                              ivDirection As Rhino.Geometry.Vector3d,
                                              ivFlipY As Boolean) As List(Of Rhino.Geometry.Plane)
        Try

            Dim vVectorT As Vector3d
            Dim VParameter As Double
            Dim vPlanes As List(Of Plane)
            Dim vObjAttributes As New Rhino.DocObjects.ObjectAttributes With {.ColorSource = ObjectColorSource.ColorFromObject, .LayerIndex = Rhino.RhinoDoc.ActiveDoc.Layers.CurrentLayerIndex}
            Dim vPlaneForUnitizedCurve As Rhino.Geometry.Plane
            Dim vTransformMatrix As Rhino.Geometry.Transform
            Dim vVectorForPlaneZAxis As Vector3d
            '---Duplicate Rail
            Dim vRailCrv As Curve
            vRailCrv = ivRailCurve.DuplicateCurve
            vVectorForPlaneZAxis = New Vector3d(ivDirection)
            '---Create project curve XY
            Dim vProjCrv As Curve
            vProjCrv = vRailCrv.DuplicateCurve
            ' Flattening the rail onto the plane through the origin normal to ivDirection makes
            ' every tangent perpendicular to ivDirection, so the frame axes built below come out
            ' square.
            vTransformMatrix = Transform.PlanarProjection(New Plane(Point3d.Origin, ivDirection))
            vProjCrv.Transform(vTransformMatrix)
            '---Create Plane for sections
            vPlanes = New List(Of Plane)
            For i As Integer = 0 To ivLocations.Count - 1
                ' The closest point is searched on the flattened curve, but the plane is placed at
                ' the location itself, not at the curve point found.
                If Not vProjCrv.ClosestPoint(ivLocations(i), VParameter) Then Exit Try
                vVectorT = vProjCrv.TangentAt(VParameter)
                If Not vVectorT.IsValid Then Exit Try
                ' The first frame has X along the flattened tangent and Y along ivDirection, so
                ' its normal points sideways from the rail.
                vPlaneForUnitizedCurve = New Plane(ivLocations(i), vVectorT, vVectorForPlaneZAxis)
                If Not vPlaneForUnitizedCurve.IsValid Then Exit Try
                ' A quarter turn (π/2 radians) about that Y axis swings the old X axis into the
                ' normal, so the plane now faces along the rail: the normal equals the tangent and
                ' X points sideways.
                vTransformMatrix = Transform.Rotation(1.5707963267948966, vPlaneForUnitizedCurve.YAxis, vPlaneForUnitizedCurve.Origin)
                vPlaneForUnitizedCurve.Transform(vTransformMatrix)
                If ivFlipY Then
                    ' Flipping adds a half turn about Y, reversing X and the normal while Y stays
                    ' put, so sections mapped onto this plane come out turned half a turn about
                    ' ivDirection, with their sides swapped.
                    vTransformMatrix = Transform.Rotation(3.141592653589793, vPlaneForUnitizedCurve.YAxis, vPlaneForUnitizedCurve.Origin)
                    vPlaneForUnitizedCurve.Transform(vTransformMatrix)
                End If
                vPlanes.Add(vPlaneForUnitizedCurve)
            Next
            '---Plane that specifies Rotation
            SweepSectionsPlane = vPlanes
            Exit Function
        Catch ex As Exception
        End Try
        Return Nothing
    End Function


End Class
