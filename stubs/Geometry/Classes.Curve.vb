' Stand-in of RhinoCommon (Rhino can't run here): the Rhino.Geometry curve classes the project
' calls, written from its callers. Every curve is the polyline through its points; the parameter
' of a curve is the vertex index (point i at t = i, domain 0 .. point count - 1), the same for
' PointAt, ClosestPoint, DivideBy*, Trim, Split and ChangeClosedCurveSeam. Heavy kernel work
' (offset, extend, rebuild, fit, fillet, blend, projection, tween) answers as a failed operation.

Namespace Rhino.Geometry

    Public Class Curve
        Inherits GeometryBase

        Friend Const Tiny As Double = 0.000000000001

        Friend Pts As New List(Of Point3d)

        Friend Sub New()
        End Sub

        Friend Sub New(points As IEnumerable(Of Point3d))
            If points IsNot Nothing Then Pts.AddRange(points)
        End Sub

        Public Overrides ReadOnly Property ObjectType As DocObjects.ObjectType
            Get
                Return DocObjects.ObjectType.Curve
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                If Pts.Count < 2 Then Return False
                For Each p In Pts
                    If Not p.IsValid Then Return False
                Next
                Return GetLength() > 0
            End Get
        End Property

        Public ReadOnly Property IsClosed As Boolean
            Get
                Return Pts.Count >= 4 AndAlso Pts(0).DistanceTo(Pts(Pts.Count - 1)) <= Tiny AndAlso GetLength() > 0
            End Get
        End Property

        Public ReadOnly Property Degree As Integer
            Get
                ' Fixed at 1 in this stub, even for a curve made by CreateInterpolatedCurve with a
                ' higher degree, where RhinoCommon reports the degree of the fitted NURBS curve.
                Return 1
            End Get
        End Property

        Public ReadOnly Property PointAtStart As Point3d
            Get
                Return Pts(0)
            End Get
        End Property

        Public ReadOnly Property PointAtEnd As Point3d
            Get
                Return Pts(Pts.Count - 1)
            End Get
        End Property

        Public ReadOnly Property TangentAtStart As Vector3d
            Get
                Return TangentAt(0)
            End Get
        End Property

        Public ReadOnly Property TangentAtEnd As Vector3d
            Get
                Return TangentAt(Pts.Count - 1)
            End Get
        End Property

        Friend Overrides Sub DeepCopy()
            Pts = New List(Of Point3d)(Pts)
        End Sub

        Friend Overrides Function BoxPoints() As IEnumerable(Of Point3d)
            Return Pts
        End Function

        Friend Overrides Sub Move(xform As Transform)
            MoveAll(Pts, xform)
        End Sub

        Public Overridable Function DuplicateCurve() As Curve
            Return CType(Duplicate(), Curve)
        End Function

        Public Function ToNurbsCurve() As NurbsCurve
            If Pts.Count < 2 Then Return Nothing
            Return New NurbsCurve(Pts)
        End Function

        ' A curve of the same kind through other points.
        Friend Function NewLike(points As IEnumerable(Of Point3d)) As Curve
            Dim c = DuplicateCurve()
            c.Pts = New List(Of Point3d)(points)
            Return c
        End Function

        Public Function Reverse() As Boolean
            Pts.Reverse()
            Return True
        End Function

        Public Function IsPolyline() As Boolean
            Return Pts.Count >= 2
        End Function

        Public Function TryGetPolyline(ByRef polyline As Polyline) As Boolean
            If Pts.Count < 2 Then Return False
            polyline = New Polyline(Pts)
            Return True
        End Function

        Public Function IsLinear() As Boolean
            Return IsLinear(0.000000001)
        End Function

        Friend Function IsLinear(tolerance As Double) As Boolean
            If Pts.Count < 2 OrElse IsClosed Then Return False
            Dim a = Pts(0), b = Pts(Pts.Count - 1)
            If a.DistanceTo(b) <= Tiny Then Return False
            For Each p In Pts
                If DistToSegment(p, a, b) > tolerance Then Return False
            Next
            Return True
        End Function

        Public Function IsCircle() As Boolean
            Return False
        End Function

        Public Function IsEllipse() As Boolean
            Return False
        End Function

        Public Function TryGetEllipse(ByRef ellipse As Ellipse) As Boolean
            Return False
        End Function

#Region "Evaluation"

        ' Segment index and fraction of parameter t, clamped to the curve.
        Private Sub Locate(t As Double, ByRef i As Integer, ByRef f As Double)
            Dim last = Pts.Count - 1
            If t <= 0 Then i = 0 : f = 0 : Return
            If t >= last Then i = last - 1 : f = 1 : Return
            i = CInt(Math.Floor(t))
            f = t - i
        End Sub

        Public Function PointAt(t As Double) As Point3d
            If Pts.Count = 1 Then Return Pts(0)
            Dim i As Integer, f As Double
            Locate(t, i, f)
            Return Lerp(Pts(i), Pts(i + 1), f)
        End Function

        Public Function TangentAt(t As Double) As Vector3d
            If Pts.Count < 2 Then Return Vector3d.Unset
            Dim i As Integer, f As Double
            Locate(t, i, f)
            ' A zero-length segment takes the direction of the nearest real one.
            For d = 0 To Pts.Count - 2
                For Each k In {i + d, i - d}
                    If k >= 0 AndAlso k <= Pts.Count - 2 AndAlso Pts(k).DistanceTo(Pts(k + 1)) > Tiny Then
                        Return Direction(Pts(k), Pts(k + 1))
                    End If
                Next
            Next
            Return Vector3d.Unset
        End Function

        Public Function GetLength() As Double
            Dim l = 0.0
            For i = 0 To Pts.Count - 2
                l += Pts(i).DistanceTo(Pts(i + 1))
            Next
            Return l
        End Function

        Public Function GetLength(subdomain As Interval) As Double
            Return Math.Abs(LengthAt(subdomain.T1) - LengthAt(subdomain.T0))
        End Function

        ' Arc length from the start to parameter t.
        Friend Function LengthAt(t As Double) As Double
            If Pts.Count < 2 Then Return 0
            Dim i As Integer, f As Double
            Locate(t, i, f)
            Dim l = 0.0
            For k = 0 To i - 1
                l += Pts(k).DistanceTo(Pts(k + 1))
            Next
            Return l + f * Pts(i).DistanceTo(Pts(i + 1))
        End Function

        ' Parameter at arc length s from the start, clamped to the curve.
        Friend Function ParameterAtLength(s As Double) As Double
            If Pts.Count < 2 OrElse s <= 0 Then Return 0
            Dim l = 0.0
            For i = 0 To Pts.Count - 2
                Dim seg = Pts(i).DistanceTo(Pts(i + 1))
                If seg > 0 AndAlso l + seg >= s Then Return i + (s - l) / seg
                l += seg
            Next
            Return Pts.Count - 1
        End Function

        Public Function PointAtLength(length As Double) As Point3d
            Return PointAt(ParameterAtLength(length))
        End Function

        Public Function PointAtNormalizedLength(length As Double) As Point3d
            Return PointAt(ParameterAtLength(length * GetLength()))
        End Function

        Public Function ClosestPoint(testPoint As Point3d, ByRef t As Double) As Boolean
            If Pts.Count < 2 OrElse Not testPoint.IsValid Then Return False
            Dim best = Double.MaxValue
            For i = 0 To Pts.Count - 2
                Dim f = SegmentFraction(testPoint, Pts(i), Pts(i + 1))
                Dim d = testPoint.DistanceTo(Lerp(Pts(i), Pts(i + 1), f))
                If d < best Then best = d : t = i + f
            Next
            Return True
        End Function

        ' Parameters at equal arc lengths: count segments; a closed curve does not repeat its start.
        Public Function DivideByCount(segmentCount As Integer, includeEnds As Boolean) As Double()
            Dim points As Point3d() = Nothing
            Return DivideByCount(segmentCount, includeEnds, points)
        End Function

        Public Function DivideByCount(segmentCount As Integer, includeEnds As Boolean, ByRef points As Point3d()) As Double()
            points = Nothing
            If segmentCount < 1 OrElse Not IsValid Then Return Nothing
            Dim total = GetLength()
            Dim lengths As New List(Of Double)
            For k = 0 To segmentCount
                If k = segmentCount AndAlso IsClosed Then Exit For
                If Not includeEnds AndAlso (k = 0 OrElse k = segmentCount) Then Continue For
                lengths.Add(total * k / segmentCount)
            Next
            Return AtLengths(lengths, points)
        End Function

        Public Function DivideByLength(segmentLength As Double, includeEnds As Boolean) As Double()
            Dim points As Point3d() = Nothing
            Return DivideByLength(segmentLength, includeEnds, points)
        End Function

        Public Function DivideByLength(segmentLength As Double, includeEnds As Boolean, ByRef points As Point3d()) As Double()
            points = Nothing
            If segmentLength <= 0 OrElse Not IsValid Then Return Nothing
            Dim total = GetLength()
            If segmentLength > total Then Return Nothing
            Dim lengths As New List(Of Double)
            Dim k = If(includeEnds, 0, 1)
            Do
                Dim s = k * segmentLength
                If s > total + total * 0.000000001 Then Exit Do
                ' A division landing on the end counts as the end point.
                If Math.Abs(s - total) <= total * 0.000000001 Then
                    If includeEnds AndAlso Not IsClosed Then lengths.Add(total)
                    Exit Do
                End If
                lengths.Add(s)
                k += 1
            Loop
            If lengths.Count = 0 Then Return Nothing
            Return AtLengths(lengths, points)
        End Function

        Private Function AtLengths(lengths As List(Of Double), ByRef points As Point3d()) As Double()
            Dim ts = lengths.Select(Function(s) ParameterAtLength(s)).ToArray()
            points = ts.Select(Function(t) PointAt(t)).ToArray()
            Return ts
        End Function

#End Region

#Region "Shape"

        Public Function ToPolyline(mainSegmentCount As Integer, subSegmentCount As Integer, maxAngleRadians As Double,
                                   maxChordLengthRatio As Double, maxAspectRatio As Double, tolerance As Double,
                                   minEdgeLength As Double, maxEdgeLength As Double, keepStartPoint As Boolean) As PolylineCurve
            ' Of the nine arguments only maxEdgeLength is used: each segment is cut into equal
            ' parts no longer than it, while RhinoCommon also applies the angle, chord, aspect,
            ' tolerance and minimum-length limits. For example, a segment of length 10 with
            ' maxEdgeLength 4 gives Ceiling(2.5) = 3 parts of about 3.33.
            If Not IsValid Then Return Nothing
            Dim result As New List(Of Point3d) From {Pts(0)}
            For i = 0 To Pts.Count - 2
                Dim parts = 1
                Dim seg = Pts(i).DistanceTo(Pts(i + 1))
                If maxEdgeLength > 0 AndAlso seg > maxEdgeLength Then parts = CInt(Math.Ceiling(seg / maxEdgeLength))
                For k = 1 To parts
                    AddPoint(result, Lerp(Pts(i), Pts(i + 1), k / parts))
                Next
            Next
            Return New PolylineCurve(result)
        End Function

        ' Drops inner vertices that end a segment shorter than the tolerance.
        Public Function RemoveShortSegments(tolerance As Double) As Boolean
            If Pts.Count < 3 Then Return False
            Dim kept As New List(Of Point3d) From {Pts(0)}
            For i = 1 To Pts.Count - 2
                If kept(kept.Count - 1).DistanceTo(Pts(i)) >= tolerance AndAlso Pts(i).DistanceTo(Pts(Pts.Count - 1)) >= tolerance Then kept.Add(Pts(i))
            Next
            kept.Add(Pts(Pts.Count - 1))
            If kept.Count = Pts.Count Then Return False
            Pts = kept
            Return True
        End Function

        Public Function IsPlanar(tolerance As Double) As Boolean
            Dim plane As Plane
            Return TryGetPlane(plane, tolerance)
        End Function

        ' The plane through the curve: origin at the start, normal from the points (its largest
        ' component made positive). A straight curve lies in a plane through its line.
        Public Function TryGetPlane(ByRef plane As Plane, tolerance As Double) As Boolean
            If Not IsValid Then Return False
            Dim n As Vector3d
            If IsLinear(tolerance) Then
                Dim d = Direction(Pts(0), Pts(Pts.Count - 1))
                n = If(Math.Abs(d.Z) < 0.9, Cross(d, New Vector3d(0, 0, 1)), Cross(d, New Vector3d(1, 0, 0)))
            Else
                n = PointsNormal()
                If n.X = 0 AndAlso n.Y = 0 AndAlso n.Z = 0 Then Return False
                Dim o = Pts(0)
                For Each p In Pts
                    If Math.Abs((p.X - o.X) * n.X + (p.Y - o.Y) * n.Y + (p.Z - o.Z) * n.Z) > tolerance Then Return False
                Next
            End If
            plane = New Plane(Pts(0), n)
            Return True
        End Function

        ' Unit normal of the points (Newell's sum over the closed outline).
        Private Function PointsNormal() As Vector3d
            Dim x = 0.0, y = 0.0, z = 0.0
            For i = 0 To Pts.Count - 1
                Dim a = Pts(i), b = Pts((i + 1) Mod Pts.Count)
                x += (a.Y - b.Y) * (a.Z + b.Z)
                y += (a.Z - b.Z) * (a.X + b.X)
                z += (a.X - b.X) * (a.Y + b.Y)
            Next
            Dim l = Math.Sqrt(x * x + y * y + z * z)
            If l <= Tiny Then Return New Vector3d(0, 0, 0)
            x /= l : y /= l : z /= l
            Dim big = If(Math.Abs(x) >= Math.Abs(y) AndAlso Math.Abs(x) >= Math.Abs(z), x, If(Math.Abs(y) >= Math.Abs(z), y, z))
            If big < 0 Then x = -x : y = -y : z = -z
            Return New Vector3d(x, y, z)
        End Function

        Public Function ClosedCurveOrientation(upDirection As Plane) As CurveOrientation
            If Not IsClosed Then Return CurveOrientation.Undefined
            Dim o = upDirection.Origin, xa = upDirection.XAxis, ya = upDirection.YAxis
            Dim area = 0.0
            For i = 0 To Pts.Count - 2
                Dim a = Pts(i), b = Pts(i + 1)
                Dim ax = (a.X - o.X) * xa.X + (a.Y - o.Y) * xa.Y + (a.Z - o.Z) * xa.Z
                Dim ay = (a.X - o.X) * ya.X + (a.Y - o.Y) * ya.Y + (a.Z - o.Z) * ya.Z
                Dim bx = (b.X - o.X) * xa.X + (b.Y - o.Y) * xa.Y + (b.Z - o.Z) * xa.Z
                Dim by = (b.X - o.X) * ya.X + (b.Y - o.Y) * ya.Y + (b.Z - o.Z) * ya.Z
                area += ax * by - bx * ay
            Next
            If area > 0 Then Return CurveOrientation.CounterClockwise
            If area < 0 Then Return CurveOrientation.Clockwise
            Return CurveOrientation.Undefined
        End Function

        ' The closed curve starts and ends at parameter t afterwards; its parameters restart at 0.
        Public Function ChangeClosedCurveSeam(t As Double) As Boolean
            If Not IsClosed Then Return False
            Dim last = Pts.Count - 1
            Dim result = Span(t, last)
            For Each p In Span(0, t)
                AddPoint(result, p)
            Next
            result(result.Count - 1) = result(0)
            If result.Count < 4 Then Return False
            Pts = result
            Return True
        End Function

        ' Moves the end onto the start when the gap is within the tolerance.
        Public Function MakeClosed(tolerance As Double) As Boolean
            If IsClosed Then Return True
            If Pts.Count < 3 Then Return False
            Dim gap = Pts(0).DistanceTo(Pts(Pts.Count - 1))
            If tolerance > 0 AndAlso gap > tolerance Then Return False
            If gap <= Tiny Then Return False
            If Pts.Count = 3 Then
                Pts.Add(Pts(0))
            Else
                Pts(Pts.Count - 1) = Pts(0)
            End If
            Return IsClosed
        End Function

#End Region

#Region "Pieces"

        ' The points of the curve from parameter a to parameter b (a <= b).
        Private Function Span(a As Double, b As Double) As List(Of Point3d)
            Dim result As New List(Of Point3d) From {PointAt(a)}
            For i = CInt(Math.Floor(a)) + 1 To CInt(Math.Ceiling(b)) - 1
                If i > a AndAlso i < b Then AddPoint(result, Pts(i))
            Next
            AddPoint(result, PointAt(b))
            Return result
        End Function

        Private Function Piece(points As List(Of Point3d)) As Curve
            If points.Count < 2 Then Return Nothing
            Dim c = NewLike(points)
            If c.GetLength() <= 0 Then Return Nothing
            Return c
        End Function

        ' From t0 to t1; on a closed curve t0 > t1 runs across the seam.
        Public Function Trim(t0 As Double, t1 As Double) As Curve
            If Not IsValid Then Return Nothing
            Dim last = Pts.Count - 1
            t0 = Math.Max(0, Math.Min(last, t0)) : t1 = Math.Max(0, Math.Min(last, t1))
            If t0 < t1 Then Return Piece(Span(t0, t1))
            If t0 > t1 AndAlso IsClosed Then
                Dim result = Span(t0, last)
                For Each p In Span(0, t1)
                    AddPoint(result, p)
                Next
                Return Piece(result)
            End If
            Return Nothing
        End Function

        ' Removes the given length from one or both ends.
        Public Function Trim(side As CurveEnd, length As Double) As Curve
            If Not IsValid OrElse length < 0 Then Return Nothing
            Dim total = GetLength()
            Dim a = 0.0, b = total
            If side = CurveEnd.Start OrElse side = CurveEnd.Both Then a = length
            If side = CurveEnd.End OrElse side = CurveEnd.Both Then b = total - length
            If a >= b Then Return Nothing
            Return Piece(Span(ParameterAtLength(a), ParameterAtLength(b)))
        End Function

        Public Function Split(t As Double) As Curve()
            Return Split(New Double() {t})
        End Function

        ' Pieces between the parameters; the ends (and a closed curve's seam) always bound a piece.
        Public Function Split(t As IEnumerable(Of Double)) As Curve()
            If Not IsValid OrElse t Is Nothing Then Return Nothing
            Dim last = Pts.Count - 1
            Dim cuts = t.Where(Function(x) x > 0.000000001 AndAlso x < last - 0.000000001).Distinct().OrderBy(Function(x) x).ToList()
            If cuts.Count = 0 Then Return Nothing
            cuts.Insert(0, 0)
            cuts.Add(last)
            Dim result As New List(Of Curve)
            For i = 0 To cuts.Count - 2
                Dim c = Piece(Span(cuts(i), cuts(i + 1)))
                If c IsNot Nothing Then result.Add(c)
            Next
            Return result.ToArray()
        End Function

#End Region

#Region "Heavy kernel work: answers as failed"

        Public Function ClosestPoints(otherCurve As Curve, ByRef pointOnThisCurve As Point3d, ByRef pointOnOtherCurve As Point3d) As Boolean
            Return False
        End Function

        Public Function Extend(side As CurveEnd, length As Double, style As CurveExtensionStyle) As Curve
            Return Nothing
        End Function

        Public Function Extend(side As CurveEnd, style As CurveExtensionStyle, endPoint As Point3d) As Curve
            Return Nothing
        End Function

        Public Function Rebuild(pointCount As Integer, degree As Integer, preserveTangents As Boolean) As NurbsCurve
            Return Nothing
        End Function

        Public Function Fit(degree As Integer, fitTolerance As Double, angleTolerance As Double) As Curve
            Return Nothing
        End Function

        Public Function Offset(plane As Plane, distance As Double, tolerance As Double, cornerStyle As CurveOffsetCornerStyle) As Curve()
            Return Nothing
        End Function

        Public Function Split(cutter As Brep, tolerance As Double, angleToleranceRadians As Double) As Curve()
            Return Nothing
        End Function

        Public Function Split(cutter As Surface, tolerance As Double, angleToleranceRadians As Double) As Curve()
            Return Nothing
        End Function

        Public Shared Function CreateBlendCurve(curveA As Curve, curveB As Curve, continuity As BlendContinuity, bulgeA As Double, bulgeB As Double) As Curve
            Return Nothing
        End Function

        Public Shared Function CreateFillet(curve0 As Curve, curve1 As Curve, radius As Double, t0Base As Double, t1Base As Double) As Arc
            Return Nothing
        End Function

        Public Shared Function ProjectToBrep(curve As Curve, brep As Brep, direction As Vector3d, tolerance As Double) As Curve()
            Return New Curve() {}
        End Function

        Public Shared Function ProjectToMesh(curve As Curve, mesh As Mesh, direction As Vector3d, tolerance As Double) As Curve()
            Return New Curve() {}
        End Function

        Public Shared Function CreateTweenCurvesWithSampling(curve0 As Curve, curve1 As Curve, numCurves As Integer, numSamples As Integer, tolerance As Double) As Curve()
            Return New Curve() {}
        End Function

#End Region

#Region "Creation and joining"

        ' The polyline through the points (consecutive repeats dropped); Nothing under 2 points.
        Public Shared Function CreateInterpolatedCurve(points As IEnumerable(Of Point3d), degree As Integer) As Curve
            ' The degree is ignored here and the result runs straight from point to point, whereas
            ' RhinoCommon fits a smooth curve of the given degree through the points.
            If points Is Nothing Then Return Nothing
            Dim result As New List(Of Point3d)
            For Each p In points
                AddPoint(result, p)
            Next
            If result.Count < 2 Then Return Nothing
            Return New NurbsCurve(result)
        End Function

        Public Shared Function CreateInterpolatedCurve(points As IEnumerable(Of Point3d), degree As Integer, knots As CurveKnotStyle) As Curve
            ' The knot style is ignored here, while RhinoCommon uses it to space the parameters of
            ' the fitted curve.
            Return CreateInterpolatedCurve(points, degree)
        End Function

        Public Shared Function CreateInterpolatedCurve(points As IEnumerable(Of Point3d), degree As Integer, knots As CurveKnotStyle, startTangent As Vector3d, endTangent As Vector3d) As Curve
            ' The knot style and both end tangents are ignored here, while RhinoCommon makes the
            ' curve start and end along the given tangents.
            Return CreateInterpolatedCurve(points, degree)
        End Function

        Public Shared Function JoinCurves(inputCurves As IEnumerable(Of Curve)) As Curve()
            Return JoinCurves(inputCurves, 0)
        End Function

        ' Chains curves whose ends meet within the tolerance (reversing pieces as needed) into
        ' polylines; a curve that meets nothing comes back as a copy.
        Public Shared Function JoinCurves(inputCurves As IEnumerable(Of Curve), joinTolerance As Double) As Curve()
            If inputCurves Is Nothing Then Return New Curve() {}
            Dim tol = Math.Max(joinTolerance, 0.000000001)
            Dim left = inputCurves.Where(Function(c) c IsNot Nothing AndAlso c.IsValid).Select(Function(c) c.DuplicateCurve()).ToList()
            Dim result As New List(Of Curve)
            Do While left.Count > 0
                Dim chain = left(0)
                left.RemoveAt(0)
                Dim pts As New List(Of Point3d)(chain.Pts)
                Dim joined = False
                Dim grown = Not chain.IsClosed
                Do While grown
                    grown = False
                    If pts(0).DistanceTo(pts(pts.Count - 1)) <= tol AndAlso pts.Count >= 3 Then Exit Do
                    For i = 0 To left.Count - 1
                        Dim c = left(i)
                        If c.IsClosed Then Continue For
                        Dim cp As New List(Of Point3d)(c.Pts)
                        Dim last = pts(pts.Count - 1)
                        If last.DistanceTo(cp(0)) <= tol OrElse last.DistanceTo(cp(cp.Count - 1)) <= tol Then
                            If last.DistanceTo(cp(0)) > tol Then cp.Reverse()
                            For k = 1 To cp.Count - 1
                                pts.Add(cp(k))
                            Next
                        ElseIf pts(0).DistanceTo(cp(cp.Count - 1)) <= tol OrElse pts(0).DistanceTo(cp(0)) <= tol Then
                            If pts(0).DistanceTo(cp(cp.Count - 1)) > tol Then cp.Reverse()
                            cp.RemoveAt(cp.Count - 1)
                            pts.InsertRange(0, cp)
                        Else
                            Continue For
                        End If
                        left.RemoveAt(i)
                        joined = True
                        grown = True
                        Exit For
                    Next
                Loop
                If joined Then
                    If pts.Count >= 4 AndAlso pts(0).DistanceTo(pts(pts.Count - 1)) <= tol Then pts(pts.Count - 1) = pts(0)
                    result.Add(New PolylineCurve(pts))
                Else
                    result.Add(chain)
                End If
            Loop
            Return result.ToArray()
        End Function

#End Region

#Region "Helpers"

        Friend Shared Sub AddPoint(list As List(Of Point3d), p As Point3d)
            If list.Count = 0 OrElse list(list.Count - 1).DistanceTo(p) > Tiny Then list.Add(p)
        End Sub

        Friend Shared Function Lerp(a As Point3d, b As Point3d, f As Double) As Point3d
            Return New Point3d(a.X + (b.X - a.X) * f, a.Y + (b.Y - a.Y) * f, a.Z + (b.Z - a.Z) * f)
        End Function

        Friend Shared Function Direction(a As Point3d, b As Point3d) As Vector3d
            Dim l = a.DistanceTo(b)
            If l <= 0 Then Return New Vector3d(0, 0, 0)
            Return New Vector3d((b.X - a.X) / l, (b.Y - a.Y) / l, (b.Z - a.Z) / l)
        End Function

        Friend Shared Function Cross(a As Vector3d, b As Vector3d) As Vector3d
            Return New Vector3d(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X)
        End Function

        ' Fraction (0..1) of the point on segment a-b nearest p.
        Friend Shared Function SegmentFraction(p As Point3d, a As Point3d, b As Point3d) As Double
            Dim dx = b.X - a.X, dy = b.Y - a.Y, dz = b.Z - a.Z
            Dim ll = dx * dx + dy * dy + dz * dz
            If ll <= 0 Then Return 0
            Dim f = ((p.X - a.X) * dx + (p.Y - a.Y) * dy + (p.Z - a.Z) * dz) / ll
            Return Math.Max(0, Math.Min(1, f))
        End Function

        Friend Shared Function DistToSegment(p As Point3d, a As Point3d, b As Point3d) As Double
            Return p.DistanceTo(Lerp(a, b, SegmentFraction(p, a, b)))
        End Function

#End Region

    End Class

    Public Class LineCurve
        Inherits Curve

        Public Sub New(line As Line)
            MyBase.New(New Point3d() {line.From, line.To})
        End Sub

        Public Sub New(from As Point3d, [to] As Point3d)
            MyBase.New(New Point3d() {from, [to]})
        End Sub
    End Class

    Public Class PolylineCurve
        Inherits Curve

        Public Sub New(points As IEnumerable(Of Point3d))
            MyBase.New(points)
        End Sub

        Public Sub New(polyline As Polyline)
            For i = 0 To polyline.Count - 1
                Pts.Add(polyline(i))
            Next
        End Sub
    End Class

    ' The same polyline-based curve; made by interpolation and by the value types' ToNurbsCurve.
    Public Class NurbsCurve
        Inherits Curve

        Friend Sub New(ivPoints As IEnumerable(Of Point3d))
            MyBase.New(ivPoints)
        End Sub
    End Class

End Namespace
