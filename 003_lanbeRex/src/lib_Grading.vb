' Computes the dimensions of every size in a grading range, and the per-axis scale factors that
' bring a bottom curve and a ball curve to target lengths. Grading_Compute steps outward from a
' reference size, keeps the sizes that fall inside the start–end range, and grades each dimension
' linearly from the reference dimensions. Grading_ComputeScaleFactors iteratively tunes an X scale
' and a shared Y/Z scale until both scaled curve lengths are on tolerance. The GetDimensions and
' ComputeDimensions overloads measure bounding boxes of solids, of a flattened or unrolled bottom
' curve, or of the bottom curve together with companion objects. Every method swallows exceptions
' and returns Nothing or an Unset value on failure.
Imports torleRex

Public NotInheritable Class lib_Grading
    ''' <summary>
    ''' Returns Nothing for a zero step, invalid dimensions or increments, or a non-positive
    ''' tolerance. The reference size is always included, even when it lies outside the start–end
    ''' range.
    ''' </summary>
    Public Shared Function Grading_Compute(ByVal ivReference As Double, ByVal ivStart As Double, ByVal ivEnd As Double, ByVal ivStep As Double, ByVal ivDimensions As LWH, ByVal ivIncrements As LWH, ByVal ivTolerance As Double) As obj_SizeList
        Try
            If ivStep = 0.0 Then Exit Try
            If ivDimensions Is Nothing OrElse Not ivDimensions.IsValid Then Exit Try
            If ivIncrements Is Nothing OrElse Not ivIncrements.IsValid Then Exit Try
            If ivTolerance <= 0.0 Then Exit Try

            Dim lSizeList As New obj_SizeList

            'Calculer les tailles positives
            Dim xSize As Double
            Dim ltmpAllSize As New List(Of Double)
            xSize = ivReference
            ' Walks downward and stops before going negative. Example: reference 40, step 1, range
            ' 36 to 46 adds 39, 38, 37 and 36, then keeps stepping without adding until it passes
            ' 0.
            Do
                xSize -= ivStep
                If xSize < 0 Then Exit Do
                If xSize >= ivStart And xSize <= ivEnd Then ltmpAllSize.Add(xSize)
            Loop

            'Calculer les tailles negatives
            xSize = ivReference
            Do
                xSize += ivStep
                ' Walks upward and stops once past end plus one step. In the same example 41 to 46
                ' are added, 47 fails the range test, and 48 ends the loop.
                If xSize > ivEnd + ivStep Then Exit Do
                If xSize >= ivStart And xSize <= ivEnd Then ltmpAllSize.Add(xSize)
            Loop

            ' Neither walk includes the reference, so it is added here. Sorting merges the
            ' descending and ascending runs, giving 36 to 46 in order.
            ltmpAllSize.Add(ivReference)
            ltmpAllSize.Sort()

            'calculer le labs et le width de chaque taille
            Dim lwh As LWH
            For x As Integer = 0 To ltmpAllSize.Count - 1
                ' The reference size gets the unmodified dimensions and False as its flag; every
                ' other size gets True and graded dimensions.
                If ltmpAllSize(x) = ivReference Then
                    lSizeList.Add(New obj_SizeItem(False, ivReference, ivDimensions))
                Else
                    lwh = New LWH
                    ' A reference dimension at or below tolerance, such as a zero height, stays 0
                    ' for all sizes instead of being graded.
                    If ivDimensions.Length <= ivTolerance Then
                        lwh.Length = 0
                    Else
                        ' Reference value plus the signed size difference times the per-size
                        ' increment. Example: length 250, increment 6.5, size 42 against reference
                        ' 40 gives 250 + 2 × 6.5 = 263, and size 38 gives 237.
                        lwh.Length = ivDimensions.Length + ((ltmpAllSize(x) - ivReference) * ivIncrements.Length)
                    End If

                    If ivDimensions.Width <= ivTolerance Then
                        lwh.Width = 0
                    Else
                        lwh.Width = ivDimensions.Width + ((ltmpAllSize(x) - ivReference) * ivIncrements.Width)
                    End If

                    If ivDimensions.Height <= ivTolerance Then
                        lwh.Height = 0
                    Else
                        lwh.Height = ivDimensions.Height + ((ltmpAllSize(x) - ivReference) * ivIncrements.Height)
                    End If

                    ' Sizes far below the reference can produce negative values, which are clamped
                    ' to 0.
                    If lwh.Length < 0 Then lwh.Length = 0
                    If lwh.Width < 0 Then lwh.Width = 0
                    If lwh.Height < 0 Then lwh.Height = 0

                    lSizeList.Add(New obj_SizeItem(True, ltmpAllSize(x), lwh))
                End If
            Next

            Return lSizeList

        Catch ex As Exception
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Unpacks the range into the scalar overload. A Nothing range throws inside the Try and yields
    ''' Nothing.
    ''' </summary>
    Public Shared Function Grading_Compute(ByVal ivSizeRange As obj_GradingRange, ByVal ivDimensions As LWH, ByVal ivIncrements As LWH, ByVal ivTolerance As Double) As obj_SizeList
        Try
            Return Grading_Compute(ivSizeRange.Reference, ivSizeRange.Start, ivSizeRange.End, ivSizeRange.Step, ivDimensions, ivIncrements, ivTolerance)
        Catch ex As Exception
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Returns LWH.Unset in four cases: invalid input, a bottom curve whose Z extent exceeds its X
    ''' extent (when Y is not the dominant extent), an Unset tolerance result, or no solution within
    ''' 100000 iterations.
    ''' </summary>
    Public Shared Function Grading_ComputeScaleFactors(ByVal ivBottomCurve As Rhino.DocObjects.RhinoObject, ByVal ivBottomCurveLen As Double, ByVal ivBallCurve As Rhino.DocObjects.RhinoObject, ByVal ivBallCurveLen As Double, ByVal ivTolerance As Double) As LWH
        Try
            If ivBottomCurve Is Nothing OrElse Not ivBottomCurve.IsValid Then Exit Try
            If ivBottomCurveLen <= 0.0 Then Exit Try

            If ivBallCurve Is Nothing OrElse Not ivBallCurve.IsValid Then Exit Try
            If ivBallCurveLen <= 0.0 Then Exit Try

            If ivTolerance <= 0.0 Then Exit Try
            ' The checks use a tenth of the given tolerance, and each correction step is a
            ' thousandth of that. With tolerance 0.1, lengths are compared at 0.01 and each scale
            ' moves by 0.00001 per iteration.
            ivTolerance /= 10.0

            Dim xScaleFactor As New Rhino.Geometry.Point3d(1, 1, 1)


            'Make sure hone curve's length is on plan XY and horizontal
            Dim lBottomCrv As Rhino.Geometry.Curve = lib_Cast.Curve(ivBottomCurve)
            Dim lBallCrv As Rhino.Geometry.Curve = lib_Cast.Curve(ivBallCurve)

            Dim lBbox As Rhino.Geometry.BoundingBox = lBottomCrv.GetBoundingBox(True)
            Dim lToPlanXY As Rhino.Geometry.Transform
            ' The plane sits at the bottom curve's start, so scaling about it leaves that point
            ' fixed. The rotation below uses the same centre.
            Dim lWorldXY As New Rhino.Geometry.Plane(lBottomCrv.PointAtStart, Rhino.Geometry.Vector3d.XAxis, Rhino.Geometry.Vector3d.YAxis)

            ' Makes X the dominant horizontal direction. If the Y extent is larger, both curves
            ' are turned a quarter turn about the start point, taking Y onto X.
            If lBbox.Max.Y - lBbox.Min.Y > lBbox.Max.X - lBbox.Min.X Then
                lToPlanXY = Rhino.Geometry.Transform.Rotation(Rhino.Geometry.Vector3d.YAxis, Rhino.Geometry.Vector3d.XAxis, lBottomCrv.PointAtStart)

                lBottomCrv.Transform(lToPlanXY)
                lBallCrv.Transform(lToPlanXY)

            ElseIf lBbox.Max.Z - lBbox.Min.Z > lBbox.Max.X - lBbox.Min.X Then
                Exit Try
            Else
                ' Transform.Unset is not valid, and that is how the final axis mapping knows no
                ' rotation was applied.
                lToPlanXY = Rhino.Geometry.Transform.Unset
            End If

            Dim lBottomCrvWithNewLen, lBallCrvWithNewLen As Rhino.Geometry.Curve
            Dim lAutoCalcXScale, lAutoCalcYZScale As Double
            Dim lScaleTransfo As Rhino.Geometry.Transform

            ' Plain length ratios are used as starting guesses, e.g. 260 over 250 gives 1.04. X
            ' and Y/Z are scaled independently, so neither factor alone sets a curve's length and
            ' refinement is needed.
            lAutoCalcXScale = ivBottomCurveLen / lBottomCrv.GetLength()
            lAutoCalcYZScale = ivBallCurveLen / lBallCrv.GetLength()

            Dim i As Integer = 0

            Dim lResult As lib_Math.eToleranceResult


            'Calculate XScale for bottom curve
            Do
                i += 1
                If i > 100000 Then Exit Try

                ' Fresh copies on each pass make every trial scale apply to the unscaled curves
                ' rather than compounding.
                lBottomCrvWithNewLen = lBottomCrv.DuplicateCurve
                lBallCrvWithNewLen = lBallCrv.DuplicateCurve

                lScaleTransfo = Rhino.Geometry.Transform.Scale(lWorldXY, lAutoCalcXScale, lAutoCalcYZScale, lAutoCalcYZScale)
                lBottomCrvWithNewLen.Transform(lScaleTransfo)
                lBallCrvWithNewLen.Transform(lScaleTransfo)

                ' The X scale is tuned until the bottom curve is on tolerance; only then is the
                ' ball curve checked and the Y/Z scale nudged. That nudge can push the bottom
                ' curve off again, so the loop exits only when both match in the same pass.
                lResult = lib_Math.IsOnTolerance(lBottomCrvWithNewLen.GetLength, ivBottomCurveLen, ivTolerance)
                Select Case lResult
                    Case lib_Math.eToleranceResult.Unset
                        Return LWH.Unset
                    Case lib_Math.eToleranceResult.Lower
                        lAutoCalcXScale += ivTolerance / 1000
                    Case lib_Math.eToleranceResult.Higher
                        lAutoCalcXScale -= ivTolerance / 1000
                    Case lib_Math.eToleranceResult.OnTolerance
                        lResult = lib_Math.IsOnTolerance(lBallCrvWithNewLen.GetLength, ivBallCurveLen, ivTolerance)
                        Select Case lResult
                            Case lib_Math.eToleranceResult.Unset
                                Return LWH.Unset
                            Case lib_Math.eToleranceResult.OnTolerance
                                Exit Do
                            Case lib_Math.eToleranceResult.Lower
                                lAutoCalcYZScale += ivTolerance / 1000
                            Case lib_Math.eToleranceResult.Higher
                                lAutoCalcYZScale -= ivTolerance / 1000
                        End Select
                End Select
            Loop


            ' After a rotation, the X-axis scale belongs to world Y and the Y/Z scale to world X.
            ' Z keeps the Y/Z scale either way.
            If lToPlanXY.IsValid Then
                xScaleFactor.X = lAutoCalcYZScale
                xScaleFactor.Y = lAutoCalcXScale
                xScaleFactor.Z = lAutoCalcYZScale
            Else
                xScaleFactor.X = lAutoCalcXScale
                xScaleFactor.Y = lAutoCalcYZScale
                xScaleFactor.Z = lAutoCalcYZScale
            End If

            Return New LWH(xScaleFactor.X, xScaleFactor.Y, xScaleFactor.Z)
        Catch ex As Exception
        End Try

        Return LWH.Unset
    End Function
    ''' <summary>
    ''' Unions the boxes of meshes, surfaces and breps. If none of them yields a valid box, it falls
    ''' back to unioning all objects. An empty or Nothing list gives Unset.
    ''' </summary>
    Public Shared Function GetDimensions(ByVal ivObjects As List(Of Rhino.DocObjects.RhinoObject)) As Rhino.Geometry.BoundingBox
        Try
            If ivObjects Is Nothing OrElse ivObjects.Count = 0 Then Exit Try

            Dim xBbox As Rhino.Geometry.BoundingBox = Rhino.Geometry.BoundingBox.Unset
            For z As Integer = 0 To ivObjects.Count - 1
                If (ivObjects(z).ObjectType = Rhino.DocObjects.ObjectType.Mesh) Or
                    (ivObjects(z).ObjectType = Rhino.DocObjects.ObjectType.Surface) Or
                    (ivObjects(z).ObjectType = Rhino.DocObjects.ObjectType.Brep) Then
                    If Not xBbox.IsValid Then
                        xBbox = ivObjects(z).Geometry.GetBoundingBox(True)
                    Else
                        Dim lTmpBbox As Rhino.Geometry.BoundingBox = ivObjects(z).Geometry.GetBoundingBox(True)
                        If lTmpBbox.IsValid Then xBbox.Union(lTmpBbox)
                    End If
                End If
            Next
            If xBbox.IsValid Then Return xBbox

            For z As Integer = 0 To ivObjects.Count - 1
                If Not xBbox.IsValid Then
                    xBbox = ivObjects(z).Geometry.GetBoundingBox(True)
                Else
                    Dim lTmpBbox As Rhino.Geometry.BoundingBox = ivObjects(z).Geometry.GetBoundingBox(True)
                    If lTmpBbox.IsValid Then xBbox.Union(lTmpBbox)
                End If
            Next
            If xBbox.IsValid Then Return xBbox

        Catch ex As Exception
        End Try

        Return Rhino.Geometry.BoundingBox.Unset
    End Function
    ''' <summary>
    ''' Flattens the bottom curve to world XY and returns it through iovSmashedCrv. The result is
    ''' the longer planar extent as Length, the shorter as Width and 0 as Height.
    ''' </summary>
    Public Shared Function GetDimensions(ByVal ivBottomCurve As Rhino.DocObjects.RhinoObject, ByRef iovSmashedCrv As Rhino.Geometry.Curve, ByVal ivTolerance As Double, ByVal ivToleranceAngle As Double) As LWH
        Try
            If ivBottomCurve Is Nothing OrElse Not ivBottomCurve.IsValid Then Exit Try
            If ivTolerance <= 0.0 Then Exit Try
            If ivToleranceAngle <= 0.0 Then Exit Try

            Dim lBottomCrv As Rhino.Geometry.Curve = lib_Cast.Curve(ivBottomCurve)
            Dim lBbox As Rhino.Geometry.BoundingBox

            Dim lPlan As Rhino.Geometry.Plane
            If lBottomCrv.TryGetPlane(lPlan, ivTolerance) Then
                Dim lToPlanXY As Rhino.Geometry.Transform = Rhino.Geometry.Transform.PlanarProjection(Rhino.Geometry.Plane.WorldXY)
                iovSmashedCrv = lBottomCrv.DuplicateCurve
                iovSmashedCrv.Transform(lToPlanXY)
            Else
                'Split curve at angle into two curves
                Dim lSplitBottomCurves As List(Of Rhino.Geometry.Curve) = lib_BottomCurve.SplitAtQuadrants(lBottomCrv, ivTolerance, ivToleranceAngle)
                ' A non-planar curve must split into exactly two pieces, or measurement fails.
                If lSplitBottomCurves Is Nothing OrElse lSplitBottomCurves.Count <> 2 Then Exit Try

                'Check if two curve's start point are reversed
                Dim lDiff1 As Double = lSplitBottomCurves(0).PointAtStart.DistanceTo(lSplitBottomCurves(1).PointAtStart)
                Dim lDiff2 As Double = lSplitBottomCurves(0).PointAtStart.DistanceTo(lSplitBottomCurves(1).PointAtEnd)
                ' Reverses the second piece when its end is nearer the first piece's start than
                ' its own start, so both pieces run the same way before tweening.
                If lDiff1 > lDiff2 Then lSplitBottomCurves(1).Reverse()


                ' The sample count is half the first piece's length, e.g. 300 gives 150. Exactly
                ' one middle curve is requested and required.
                Dim lSubd As Integer = CInt(lSplitBottomCurves(0).GetLength() / 2.0)
                Dim lTween As Rhino.Geometry.Curve() = Rhino.Geometry.Curve.CreateTweenCurvesWithSampling(lSplitBottomCurves(0), lSplitBottomCurves(1), 1, lSubd, ivTolerance)
                If lTween Is Nothing OrElse lTween.Count <> 1 Then Exit Try

                'Determine si "l'axe de cambrure" est davantage vertical ou horizontal
                Dim lTransfo As Rhino.Geometry.Transform
                lBbox = lBottomCrv.GetBoundingBox(True)
                If (lBbox.Max.X - lBbox.Min.X > lBbox.Max.Y - lBbox.Min.Y) Then
                    lTransfo = Rhino.Geometry.Transform.PlanarProjection(Rhino.Geometry.Plane.WorldZX)
                Else
                    lTransfo = Rhino.Geometry.Transform.PlanarProjection(Rhino.Geometry.Plane.WorldYZ)
                End If

                lTween(0).Transform(lTransfo)

                Dim lExtVLen As Double = lTween(0).GetLength
                ' Ten equal-length segments give eleven parameters. Trimming from the second to
                ' the tenth keeps the middle 80 percent, and the result is then extended straight
                ' by a fifth of the full length at each end.
                Dim lDivParams As Double() = lTween(0).DivideByLength(lExtVLen / 10.0, True)

                Dim lVShort As Rhino.Geometry.Curve
                lVShort = lTween(0).Trim(lDivParams(1), lDivParams(9))
                lVShort = lVShort.Extend(Rhino.Geometry.CurveEnd.Both, lExtVLen / 5.0, Rhino.Geometry.CurveExtensionStyle.Line)

                ' The unroll subdivision count is a tenth of the middle curve's length, e.g. 200
                ' gives 20.
                Dim lSubD2 As Integer = CInt(lExtVLen / 10.0)

                'Projection de la courbe dans le plan XY
                lTransfo = Rhino.Geometry.Transform.PlanarProjection(Rhino.Geometry.Plane.WorldXY)
                lBottomCrv.Transform(lTransfo)

                'Unsmash the bottom curve
                iovSmashedCrv = lib_BottomCurve.Unroll(lBottomCrv, lVShort, lSubD2, ivTolerance, ivToleranceAngle)
            End If

            'Calculer les dimensions
            lBbox = iovSmashedCrv.GetBoundingBox(True)
            Dim lDim As LWH
            ' A 270 by 95 box gives Length 270 and Width 95, whichever axis is longer.
            If (lBbox.Max.X - lBbox.Min.X > lBbox.Max.Y - lBbox.Min.Y) Then
                lDim = New LWH((lBbox.Max.X - lBbox.Min.X), (lBbox.Max.Y - lBbox.Min.Y), 0.0)
            Else
                lDim = New LWH((lBbox.Max.Y - lBbox.Min.Y), (lBbox.Max.X - lBbox.Min.X), 0.0)
            End If

            If lDim.IsValid Then Return lDim

        Catch ex As Exception
        End Try

        ' Reached only on failure. It clears the ByRef output so the caller gets no partial curve.
        iovSmashedCrv = Nothing
        Return LWH.Unset
    End Function
    ''' <summary>
    ''' Length and Width come from the bottom curve's XY extents, longer first. Height is the Z
    ''' extent after unioning OptAllObjects. Smashed input is not measured and returns Unset.
    ''' </summary>
    Public Shared Function ComputeDimensions(ByVal ivBottomCurve As Rhino.DocObjects.RhinoObject, ByVal ivSmashed As Boolean, Optional ByVal OptAllObjects As List(Of Rhino.DocObjects.RhinoObject) = Nothing) As LWH
        Try
            If ivBottomCurve Is Nothing OrElse Not ivBottomCurve.IsValid Then Exit Try

            Dim xDimensions As LWH = LWH.Unset

            If ivSmashed Then Exit Try

            Dim xBbox As Rhino.Geometry.BoundingBox = ivBottomCurve.Geometry.GetBoundingBox(True)
            If (xBbox.Max.X - xBbox.Min.X > xBbox.Max.Y - xBbox.Min.Y) Then
                xDimensions.Length = (xBbox.Max.X - xBbox.Min.X)
                xDimensions.Width = (xBbox.Max.Y - xBbox.Min.Y)
            Else
                xDimensions.Length = (xBbox.Max.Y - xBbox.Min.Y)
                xDimensions.Width = (xBbox.Max.X - xBbox.Min.X)
            End If

            If OptAllObjects IsNot Nothing Then
                For x As Integer = 0 To OptAllObjects.Count - 1
                    Dim lTmpBbox As Rhino.Geometry.BoundingBox = OptAllObjects(x).Geometry.GetBoundingBox(True)
                    xBbox.Union(lTmpBbox)
                Next
            End If

            ' Example: the curve spans Z 0 to 0 and a companion reaches Z 120, so Height is 120.
            xDimensions.Height = (xBbox.Max.Z - xBbox.Min.Z)

            Return xDimensions

        Catch ex As Exception
        End Try

        Return LWH.Unset
    End Function
    ''' <summary>
    ''' Resolves ids in the active document and delegates to the object overload. An unknown bottom
    ''' id returns Unset. An unknown extra id adds Nothing to the list, which makes the delegate
    ''' throw and also return Unset.
    ''' </summary>
    Public Shared Function ComputeDimensions(ByVal ivBottomCurve As Guid, ByVal ivSmashed As Boolean, Optional ByVal OptAllObjects As List(Of Guid) = Nothing) As LWH
        Try
            If Not ivBottomCurve.ToString.ToLower = Guid.Empty.ToString.ToLower Then
                Dim xBottomObj As Rhino.DocObjects.RhinoObject = Rhino.RhinoDoc.ActiveDoc.Objects.Find(ivBottomCurve)
                If xBottomObj Is Nothing Then Return LWH.Unset

                Dim xAllObjs As List(Of Rhino.DocObjects.RhinoObject) = New List(Of Rhino.DocObjects.RhinoObject)
                If OptAllObjects IsNot Nothing Then
                    For x As Integer = 0 To OptAllObjects.Count - 1
                        Dim xAObj As Rhino.DocObjects.RhinoObject = Rhino.RhinoDoc.ActiveDoc.Objects.Find(OptAllObjects(x))
                        xAllObjs.Add(xAObj)
                    Next
                End If

                Return ComputeDimensions(xBottomObj, ivSmashed, xAllObjs)
            End If

        Catch ex As Exception
        End Try

        Return LWH.Unset
    End Function
End Class
