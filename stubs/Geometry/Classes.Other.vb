' Stand-in of RhinoCommon (Rhino can't run here): annotations, the geometry kinds lib_Cast tests
' for, Rhino.Geometry.Intersect and Rhino.Geometry.Morphs, written from the project's callers.
' Curve/curve and curve/line intersections are real (all curves are polylines here); the other
' intersections, projections and the morph answer as failed operations.

Namespace Rhino.Geometry

    ' Annotations keep their plane and text; Transform moves the plane.
    Public Class AnnotationBase
        Inherits GeometryBase

        Friend AnnotationPlane As Plane = Plane.WorldXY
        Friend RichText As String = ""
        Friend DefiningPoints As New List(Of Point3d)

        Public Property ParentDimensionStyle As DocObjects.DimensionStyle

        Public Overrides ReadOnly Property ObjectType As DocObjects.ObjectType
            Get
                Return DocObjects.ObjectType.Annotation
            End Get
        End Property

        Public Sub SetRichText(text As String, dimstyle As DocObjects.DimensionStyle)
            RichText = text
        End Sub

        Friend Overrides Sub DeepCopy()
            DefiningPoints = New List(Of Point3d)(DefiningPoints)
        End Sub

        Friend Overrides Function BoxPoints() As IEnumerable(Of Point3d)
            Return DefiningPoints
        End Function

        Friend Overrides Sub Move(xform As Transform)
            Dim p = AnnotationPlane
            p.Transform(xform)
            AnnotationPlane = p
            MoveAll(DefiningPoints, xform)
        End Sub
    End Class

    Public Class LinearDimension
        Inherits AnnotationBase

        Public Shared Function Create(dimType As AnnotationType, dimStyle As DocObjects.DimensionStyle, plane As Plane, horizontal As Vector3d,
                                      defPoint1 As Point3d, defPoint2 As Point3d, dimLinePoint As Point3d, rotationInPlane As Double) As LinearDimension
            ' Only the plane, the style and the three points are stored here. dimType, horizontal
            ' and rotationInPlane are ignored, while RhinoCommon uses them to set the kind and
            ' orientation of the dimension.
            If Not plane.IsValid OrElse Not defPoint1.IsValid OrElse Not defPoint2.IsValid OrElse Not dimLinePoint.IsValid Then Return Nothing
            Dim d As New LinearDimension With {.AnnotationPlane = plane, .ParentDimensionStyle = dimStyle}
            d.DefiningPoints.AddRange({defPoint1, defPoint2, dimLinePoint})
            Return d
        End Function
    End Class

    Public Class Leader
        Inherits AnnotationBase

        Private _Points2D As Point2d() = {}

        Public Property Points2D As Point2d()
            Get
                Return _Points2D
            End Get
            Set(value As Point2d())
                _Points2D = If(value, New Point2d() {})
            End Set
        End Property

        Friend Overrides Function BoxPoints() As IEnumerable(Of Point3d)
            Dim pl = AnnotationPlane
            Return _Points2D.Select(Function(q) New Point3d(pl.Origin.X + q.X * pl.XAxis.X + q.Y * pl.YAxis.X,
                                                            pl.Origin.Y + q.X * pl.XAxis.Y + q.Y * pl.YAxis.Y,
                                                            pl.Origin.Z + q.X * pl.XAxis.Z + q.Y * pl.YAxis.Z))
        End Function
    End Class

    ' Kinds the project only tests for and duplicates.
    Public Class DetailView
        Inherits GeometryBase
    End Class

    Public Class Hatch
        Inherits GeometryBase
    End Class

    Public Class Light
        Inherits GeometryBase
    End Class

    Public Class MorphControl
        Inherits GeometryBase
    End Class

    Public Class InstanceReferenceGeometry
        Inherits GeometryBase
    End Class

    Public Class Point3dGrid
        Inherits GeometryBase
    End Class

End Namespace

Namespace Rhino.Geometry.Intersect

    ''' <summary>
    ''' Each event keeps only the curveA side (its point and parameter), while RhinoCommon's events
    ''' also report the point and parameter on curveB.
    ''' </summary>
    Public Class IntersectionEvent
        Friend Sub New(isPoint As Boolean, pointA As Point3d, parameterA As Double, Optional overlapEnd As Point3d? = Nothing)
            Me.IsPoint = isPoint
            Me.PointA = pointA
            Me.ParameterA = parameterA
            Me.OverlapEnd = If(overlapEnd, pointA)
        End Sub

        Public ReadOnly Property IsPoint As Boolean
        Public ReadOnly Property PointA As Point3d
        Friend ReadOnly Property ParameterA As Double
        Friend ReadOnly Property OverlapEnd As Point3d

        ' True when p is this event's point or lies on its overlap.
        Friend Function Covers(p As Point3d, tol As Double) As Boolean
            Return Curve.DistToSegment(p, PointA, OverlapEnd) <= tol
        End Function
    End Class

    Public Class CurveIntersections
        Implements IEnumerable(Of IntersectionEvent)

        Private ReadOnly _Events As List(Of IntersectionEvent)

        Friend Sub New(events As IEnumerable(Of IntersectionEvent))
            _Events = events.ToList()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _Events.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As IntersectionEvent
            Get
                Return _Events(index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of IntersectionEvent) Implements IEnumerable(Of IntersectionEvent).GetEnumerator
            Return _Events.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public NotInheritable Class Intersection

        Private Shared ReadOnly NoEvents As New List(Of IntersectionEvent)

        ' Segment against segment: a crossing within the tolerance is a point event; parallel
        ' segments lying on each other give an overlap event at the start of the shared part.
        ' Events are ordered along curveA; a point reached twice (at a shared vertex) or lying on
        ' an overlap is not repeated.
        Public Shared Function CurveCurve(curveA As Curve, curveB As Curve, tolerance As Double, overlapTolerance As Double) As CurveIntersections
            If curveA Is Nothing OrElse curveB Is Nothing OrElse Not curveA.IsValid OrElse Not curveB.IsValid Then Return New CurveIntersections(NoEvents)
            ' overlapTolerance is ignored in this stub. Both crossings and overlaps are judged
            ' against tolerance alone, while RhinoCommon uses the second tolerance for overlaps.
            Dim tol = Math.Max(tolerance, 0.000000001)
            Dim found As New List(Of IntersectionEvent)
            Dim a = curveA.Pts, b = curveB.Pts
            For i = 0 To a.Count - 2
                For j = 0 To b.Count - 2
                    Dim ev = SegmentSegment(a(i), a(i + 1), b(j), b(j + 1), tol)
                    If ev Is Nothing Then Continue For
                    ev = New IntersectionEvent(ev.IsPoint, ev.PointA, i + ev.ParameterA, ev.OverlapEnd)
                    If ev.IsPoint Then
                        If found.Any(Function(e) e.Covers(ev.PointA, tol)) Then Continue For
                    Else
                        found.RemoveAll(Function(e) e.IsPoint AndAlso ev.Covers(e.PointA, tol))
                    End If
                    found.Add(ev)
                Next
            Next
            Return New CurveIntersections(found.OrderBy(Function(e) e.ParameterA))
        End Function

        Public Shared Function CurveLine(curve As Curve, line As Line, tolerance As Double, overlapTolerance As Double) As CurveIntersections
            Return CurveCurve(curve, New LineCurve(line), tolerance, overlapTolerance)
        End Function

        ' The event on segment p0-p1 (ParameterA as its fraction) or Nothing.
        Private Shared Function SegmentSegment(p0 As Point3d, p1 As Point3d, q0 As Point3d, q1 As Point3d, tol As Double) As IntersectionEvent
            Dim ux = p1.X - p0.X, uy = p1.Y - p0.Y, uz = p1.Z - p0.Z
            Dim vx = q1.X - q0.X, vy = q1.Y - q0.Y, vz = q1.Z - q0.Z
            Dim wx = p0.X - q0.X, wy = p0.Y - q0.Y, wz = p0.Z - q0.Z
            Dim aa = ux * ux + uy * uy + uz * uz, bb = ux * vx + uy * vy + uz * vz, cc = vx * vx + vy * vy + vz * vz
            Dim dd = ux * wx + uy * wy + uz * wz, ee = vx * wx + vy * wy + vz * wz
            If aa <= 0 OrElse cc <= 0 Then Return Nothing
            Dim den = aa * cc - bb * bb
            If den <= 0.000000000001 * aa * cc Then
                ' Parallel: an overlap when q lies on p's line within the tolerance.
                If LineDistance(q0, p0, p1) > tol Then Return Nothing
                Dim f0 = Along(q0, p0, p1), f1 = Along(q1, p0, p1)
                Dim lo = Math.Max(0, Math.Min(f0, f1)), hi = Math.Min(1, Math.Max(f0, f1))
                If lo > hi Then Return Nothing
                Dim isPoint = (hi - lo) * Math.Sqrt(aa) <= tol
                Return New IntersectionEvent(isPoint, Curve.Lerp(p0, p1, lo), lo, Curve.Lerp(p0, p1, hi))
            End If
            Dim s = Math.Max(0, Math.Min(1, (bb * ee - cc * dd) / den))
            Dim t = Math.Max(0, Math.Min(1, (bb * s + ee) / cc))
            s = Math.Max(0, Math.Min(1, (bb * t - dd) / aa))
            Dim pa = Curve.Lerp(p0, p1, s), pb = Curve.Lerp(q0, q1, t)
            If pa.DistanceTo(pb) > tol Then Return Nothing
            Return New IntersectionEvent(True, pa, s)
        End Function

        Private Shared Function Along(p As Point3d, a As Point3d, b As Point3d) As Double
            Dim dx = b.X - a.X, dy = b.Y - a.Y, dz = b.Z - a.Z
            Return ((p.X - a.X) * dx + (p.Y - a.Y) * dy + (p.Z - a.Z) * dz) / (dx * dx + dy * dy + dz * dz)
        End Function

        Private Shared Function LineDistance(p As Point3d, a As Point3d, b As Point3d) As Double
            Return p.DistanceTo(Curve.Lerp(a, b, Along(p, a, b)))
        End Function

        Public Shared Function CurvePlane(curve As Curve, plane As Plane, tolerance As Double) As CurveIntersections
            Return New CurveIntersections(NoEvents)
        End Function

        Public Shared Function CurveSurface(curve As Curve, surface As Surface, tolerance As Double, overlapTolerance As Double) As CurveIntersections
            Return New CurveIntersections(NoEvents)
        End Function

        Public Shared Function CurveBrep(curve As Curve, brep As Brep, tolerance As Double, ByRef overlapCurves As Curve(), ByRef intersectionPoints As Point3d()) As Boolean
            overlapCurves = New Curve() {}
            intersectionPoints = New Point3d() {}
            Return False
        End Function

        Public Shared Function BrepBrep(brepA As Brep, brepB As Brep, tolerance As Double, ByRef intersectionCurves As Curve(), ByRef intersectionPoints As Point3d()) As Boolean
            intersectionCurves = New Curve() {}
            intersectionPoints = New Point3d() {}
            Return False
        End Function

        Public Shared Function BrepPlane(brep As Brep, plane As Plane, tolerance As Double, ByRef intersectionCurves As Curve(), ByRef intersectionPoints As Point3d()) As Boolean
            intersectionCurves = New Curve() {}
            intersectionPoints = New Point3d() {}
            Return False
        End Function

        Public Shared Function MeshPlane(mesh As Mesh, plane As Plane) As Polyline()
            Return Nothing
        End Function

        Public Shared Function MeshLine(mesh As Mesh, line As Line, ByRef faceIds As Integer()) As Point3d()
            faceIds = New Integer() {}
            Return New Point3d() {}
        End Function

        Public Shared Function ProjectPointsToBreps(breps As IEnumerable(Of Brep), points As IEnumerable(Of Point3d), direction As Vector3d, tolerance As Double) As Point3d()
            Return New Point3d() {}
        End Function

        Public Shared Function ProjectPointsToMeshes(meshes As IEnumerable(Of Mesh), points As IEnumerable(Of Point3d), direction As Vector3d, tolerance As Double) As Point3d()
            Return New Point3d() {}
        End Function
    End Class

End Namespace

Namespace Rhino.Geometry.Morphs

    Public Class SporphSpaceMorph
        Implements IDisposable

        Public Sub New(surface0 As Surface, surface1 As Surface)
        End Sub

        Public Property PreserveStructure As Boolean

        Public Function Morph(geometry As GeometryBase) As Boolean
            Return False
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
