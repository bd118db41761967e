' Stand-in of RhinoCommon (Rhino can't run here): the Rhino.Geometry Line, Polyline, BoundingBox, Box,
' Circle, Arc, Ellipse, Sphere and Cylinder the project calls, written from its callers.
' Curves made from them are polylines (NurbsCurve built from points); Breps are Nothing.
Option Strict On

Namespace Rhino.Geometry

    Public Structure Line
        Public Property From As Point3d
        Public Property [To] As Point3d

        Public Sub New([from] As Point3d, [to] As Point3d)
            Me.From = [from] : Me.To = [to]
        End Sub
        Public Sub New(start As Point3d, span As Vector3d)
            Me.From = start : Me.To = start + span
        End Sub
        Public Sub New(start As Point3d, direction As Vector3d, length As Double)
            Dim d As Vector3d = direction
            If Not d.Unitize() Then d = Vector3d.Zero
            Me.From = start : Me.To = start + d * length
        End Sub

        Public Shared ReadOnly Property Unset As Line
            Get
                Return New Line(Point3d.Unset, Point3d.Unset)
            End Get
        End Property

        Public Property FromX As Double
            Get
                Return From.X
            End Get
            Set(value As Double)
                From = New Point3d(value, From.Y, From.Z)
            End Set
        End Property
        Public Property FromY As Double
            Get
                Return From.Y
            End Get
            Set(value As Double)
                From = New Point3d(From.X, value, From.Z)
            End Set
        End Property
        Public Property FromZ As Double
            Get
                Return From.Z
            End Get
            Set(value As Double)
                From = New Point3d(From.X, From.Y, value)
            End Set
        End Property
        Public Property ToX As Double
            Get
                Return [To].X
            End Get
            Set(value As Double)
                [To] = New Point3d(value, [To].Y, [To].Z)
            End Set
        End Property
        Public Property ToY As Double
            Get
                Return [To].Y
            End Get
            Set(value As Double)
                [To] = New Point3d([To].X, value, [To].Z)
            End Set
        End Property
        Public Property ToZ As Double
            Get
                Return [To].Z
            End Get
            Set(value As Double)
                [To] = New Point3d([To].X, [To].Y, value)
            End Set
        End Property

        Public ReadOnly Property Direction As Vector3d
            Get
                Return [To] - From
            End Get
        End Property
        Private ReadOnly Property UnitTangent As Vector3d
            Get
                Dim d As Vector3d = Direction
                d.Unitize()
                Return d
            End Get
        End Property
        Public ReadOnly Property Length As Double
            Get
                Return From.DistanceTo([To])
            End Get
        End Property
        Public ReadOnly Property IsValid As Boolean
            Get
                Return From.IsValid AndAlso [To].IsValid AndAlso From <> [To]
            End Get
        End Property

        Public Function PointAt(t As Double) As Point3d
            Return From + Direction * t
        End Function

        Private Function ClosestParameter(testPoint As Point3d) As Double
            Dim d As Vector3d = Direction
            Dim dd As Double = d * d
            If dd <= 0 Then Return 0
            Return ((testPoint - From) * d) / dd
        End Function
        Public Function ClosestPoint(testPoint As Point3d, limitToFiniteSegment As Boolean) As Point3d
            Dim t As Double = ClosestParameter(testPoint)
            If limitToFiniteSegment Then t = Math.Max(0.0, Math.Min(1.0, t))
            Return PointAt(t)
        End Function

        Public Sub Flip()
            Dim p As Point3d = From
            From = [To] : [To] = p
        End Sub

        ' Lengthens (or, with negative values, shortens) the line at each end.
        Public Function Extend(startLength As Double, endLength As Double) As Boolean
            If Not IsValid Then Return False
            Dim u As Vector3d = UnitTangent
            Dim a As Point3d = From - u * startLength, b As Point3d = [To] + u * endLength
            From = a : [To] = b
            Return True
        End Function

        ' Makes the (infinite) line span the whole box: from the lowest to the highest projection of its
        ' corners, plus additionalLength at both ends.
        Public Function ExtendThroughBox(box As BoundingBox, additionalLength As Double) As Boolean
            If Not IsValid OrElse Not box.IsValid Then Return False
            Dim tMin As Double = Double.MaxValue, tMax As Double = Double.MinValue
            For Each c As Point3d In box.GetCorners()
                Dim t As Double = ClosestParameter(c)
                tMin = Math.Min(tMin, t) : tMax = Math.Max(tMax, t)
            Next
            Dim u As Vector3d = UnitTangent
            Dim a As Point3d = PointAt(tMin) - u * additionalLength, b As Point3d = PointAt(tMax) + u * additionalLength
            From = a : [To] = b
            Return True
        End Function
        Public Function ExtendThroughBox(box As BoundingBox) As Boolean
            Return ExtendThroughBox(box, 0.0)
        End Function

        Public Function Transform(xform As Transform) As Boolean
            If Not xform.IsValid Then Return False
            From = xform * From : [To] = xform * [To]
            Return True
        End Function

        Public Function ToNurbsCurve() As NurbsCurve
            If Not IsValid Then Return Nothing
            Return New NurbsCurve({From, [To]})
        End Function

        Public Overrides Function ToString() As String
            Return String.Format("{0},{1}", From, [To])
        End Function
        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is Line AndAlso Me = DirectCast(obj, Line)
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return From.GetHashCode() Xor [To].GetHashCode()
        End Function

        Public Shared Operator =(a As Line, b As Line) As Boolean
            Return a.From = b.From AndAlso a.To = b.To
        End Operator
        Public Shared Operator <>(a As Line, b As Line) As Boolean
            Return Not a = b
        End Operator
    End Structure

    Public Class Polyline
        Inherits List(Of Point3d)

        Public Sub New()
        End Sub
        Public Sub New(collection As IEnumerable(Of Point3d))
            MyBase.New(collection)
        End Sub

        ' At least two points and no zero-length segment.
        Public ReadOnly Property IsValid As Boolean
            Get
                If Count < 2 Then Return False
                For i As Integer = 0 To Count - 1
                    If Not Me(i).IsValid Then Return False
                    If i > 0 AndAlso Me(i) = Me(i - 1) Then Return False
                Next
                Return True
            End Get
        End Property

        Public Function GetSegments() As Line()
            If Count < 2 Then Return Nothing
            Dim segs(Count - 2) As Line
            For i As Integer = 0 To Count - 2
                segs(i) = New Line(Me(i), Me(i + 1))
            Next
            Return segs
        End Function

        Public Function ToNurbsCurve() As NurbsCurve
            If Count < 2 Then Return Nothing
            Return New NurbsCurve(Me)
        End Function
    End Class

    Public Structure BoundingBox
        Public Property Min As Point3d
        Public Property Max As Point3d

        Public Sub New(min As Point3d, max As Point3d)
            Me.Min = min : Me.Max = max
        End Sub

        Public Shared ReadOnly Property Unset As BoundingBox
            Get
                Return New BoundingBox(Point3d.Unset, Point3d.Unset)
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                Return Min.IsValid AndAlso Max.IsValid AndAlso Min.X <= Max.X AndAlso Min.Y <= Max.Y AndAlso Min.Z <= Max.Z
            End Get
        End Property
        Public ReadOnly Property Center As Point3d
            Get
                Return New Point3d((Min.X + Max.X) / 2, (Min.Y + Max.Y) / 2, (Min.Z + Max.Z) / 2)
            End Get
        End Property
        Public ReadOnly Property Diagonal As Vector3d
            Get
                Return Max - Min
            End Get
        End Property
        ' Surface area of the box.
        Public ReadOnly Property Area As Double
            Get
                Dim d As Vector3d = Diagonal
                Return 2 * (d.X * d.Y + d.Y * d.Z + d.Z * d.X)
            End Get
        End Property

        ' Bottom face counterclockwise, then top face.
        Friend Function GetCorners() As Point3d()
            Return {New Point3d(Min.X, Min.Y, Min.Z), New Point3d(Max.X, Min.Y, Min.Z), New Point3d(Max.X, Max.Y, Min.Z), New Point3d(Min.X, Max.Y, Min.Z),
                    New Point3d(Min.X, Min.Y, Max.Z), New Point3d(Max.X, Min.Y, Max.Z), New Point3d(Max.X, Max.Y, Max.Z), New Point3d(Min.X, Max.Y, Max.Z)}
        End Function

        Public Sub Union(other As BoundingBox)
            If Not other.IsValid Then Return
            If Not IsValid Then
                Min = other.Min : Max = other.Max
                Return
            End If
            Min = New Point3d(Math.Min(Min.X, other.Min.X), Math.Min(Min.Y, other.Min.Y), Math.Min(Min.Z, other.Min.Z))
            Max = New Point3d(Math.Max(Max.X, other.Max.X), Math.Max(Max.Y, other.Max.Y), Math.Max(Max.Z, other.Max.Z))
        End Sub
        Public Sub Inflate(amount As Double)
            Inflate(amount, amount, amount)
        End Sub
        Public Sub Inflate(xAmount As Double, yAmount As Double, zAmount As Double)
            If Not IsValid Then Return
            Min = New Point3d(Min.X - xAmount, Min.Y - yAmount, Min.Z - zAmount)
            Max = New Point3d(Max.X + xAmount, Max.Y + yAmount, Max.Z + zAmount)
        End Sub

        ' Becomes the box around the transformed corners.
        Public Function Transform(xform As Transform) As Boolean
            If Not IsValid OrElse Not xform.IsValid Then Return False
            Dim b As BoundingBox = Unset
            For Each c As Point3d In GetCorners()
                Dim p As Point3d = xform * c
                b.Union(New BoundingBox(p, p))
            Next
            Min = b.Min : Max = b.Max
            Return True
        End Function

        Public Function ToBrep() As Brep
            ' Always gives Nothing in this stub, whereas RhinoCommon's BoundingBox.ToBrep builds a
            ' closed box Brep from a valid box.
            Return Nothing
        End Function

        Public Overrides Function ToString() As String
            Return String.Format("{0} - {1}", Min, Max)
        End Function
    End Structure

    ' A box is a plane with an interval along each of its axes.
    Public Structure Box
        Public Property Plane As Plane
        Public Property X As Interval
        Public Property Y As Interval
        Public Property Z As Interval

        Private Sub New(basePlane As Plane, xSize As Interval, ySize As Interval, zSize As Interval)
            Me.Plane = basePlane : Me.X = xSize : Me.Y = ySize : Me.Z = zSize
        End Sub
        Public Sub New(bbox As BoundingBox)
            If Not bbox.IsValid Then
                Me.Plane = Plane.Unset : Me.X = New Interval(RhinoMath.UnsetValue, RhinoMath.UnsetValue)
                Me.Y = Me.X : Me.Z = Me.X
                Return
            End If
            Me.Plane = Plane.WorldXY
            Me.X = New Interval(bbox.Min.X, bbox.Max.X)
            Me.Y = New Interval(bbox.Min.Y, bbox.Max.Y)
            Me.Z = New Interval(bbox.Min.Z, bbox.Max.Z)
        End Sub

        Public Shared ReadOnly Property Unset As Box
            Get
                Dim u As New Interval(RhinoMath.UnsetValue, RhinoMath.UnsetValue)
                Return New Box(Plane.Unset, u, u, u)
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                Return Plane.IsValid AndAlso X.IsValid AndAlso Y.IsValid AndAlso Z.IsValid AndAlso X.T0 <= X.T1 AndAlso Y.T0 <= Y.T1 AndAlso Z.T0 <= Z.T1
            End Get
        End Property

        Friend Function GetCorners() As Point3d()
            Return {Plane.PointAt(X.T0, Y.T0, Z.T0), Plane.PointAt(X.T1, Y.T0, Z.T0), Plane.PointAt(X.T1, Y.T1, Z.T0), Plane.PointAt(X.T0, Y.T1, Z.T0),
                    Plane.PointAt(X.T0, Y.T0, Z.T1), Plane.PointAt(X.T1, Y.T0, Z.T1), Plane.PointAt(X.T1, Y.T1, Z.T1), Plane.PointAt(X.T0, Y.T1, Z.T1)}
        End Function

        ' Works for transforms that keep the box rectangular (rigid motions, uniform scaling, mirrors).
        Public Function Transform(xform As Transform) As Boolean
            If Not IsValid OrElse Not xform.IsValid Then Return False
            Dim c() As Point3d = GetCorners()
            Dim o As Point3d = xform * c(0)
            Dim dx As Vector3d = xform * c(1) - o, dy As Vector3d = xform * c(3) - o, dz As Vector3d = xform * c(4) - o
            Dim p As New Plane(o, dx, dy)
            If Not p.IsValid Then Return False
            Dim lz As Double = dz * p.ZAxis
            If lz < 0 Then
                ' A mirror: flip the frame so the box keeps a right-handed plane.
                p = New Plane(o, dy, dx)
                Plane = p : X = New Interval(0, dy.Length) : Y = New Interval(0, dx.Length) : Z = New Interval(0, -lz)
            Else
                Plane = p : X = New Interval(0, dx.Length) : Y = New Interval(0, dy.Length) : Z = New Interval(0, lz)
            End If
            Return True
        End Function

        Public Function ToBrep() As Brep
            ' Always gives Nothing here, unlike RhinoCommon, where Box.ToBrep returns a closed
            ' Brep of the box.
            Return Nothing
        End Function
    End Structure

    Public Structure Circle
        Public Property Plane As Plane
        Public Property Radius As Double

        Public Sub New(plane As Plane, radius As Double)
            Me.Plane = plane : Me.Radius = radius
        End Sub
        Public Sub New(center As Point3d, radius As Double)
            Dim p As Plane = Plane.WorldXY
            p.Origin = center
            Me.Plane = p : Me.Radius = radius
        End Sub
        ' The circle through three points.
        Public Sub New(point1 As Point3d, point2 As Point3d, point3 As Point3d)
            Dim a As Vector3d = point2 - point1, b As Vector3d = point3 - point1
            Dim n As Vector3d = Vector3d.CrossProduct(a, b)
            Dim nn As Double = n * n
            If nn <= 0 OrElse Not point1.IsValid OrElse Not point2.IsValid OrElse Not point3.IsValid Then
                Me.Plane = Plane.Unset : Me.Radius = RhinoMath.UnsetValue
                Return
            End If
            Dim c As Point3d = point1 + (Vector3d.CrossProduct(n, a) * (b * b) + Vector3d.CrossProduct(b, n) * (a * a)) / (2 * nn)
            Me.Plane = New Plane(c, point1 - c, Vector3d.CrossProduct(n, point1 - c))
            Me.Radius = c.DistanceTo(point1)
        End Sub

        Public Shared ReadOnly Property Unset As Circle
            Get
                Return New Circle(Plane.Unset, RhinoMath.UnsetValue)
            End Get
        End Property

        Public Property Center As Point3d
            Get
                Return Plane.Origin
            End Get
            Set(value As Point3d)
                Dim p As Plane = Plane
                p.Origin = value
                Plane = p
            End Set
        End Property
        Public ReadOnly Property IsValid As Boolean
            Get
                Return Plane.IsValid AndAlso RhinoMath.IsValidDouble(Radius) AndAlso Radius > 0
            End Get
        End Property

        Private Function PointAt(t As Double) As Point3d
            Return Plane.PointAt(Radius * Math.Cos(t), Radius * Math.Sin(t))
        End Function

        Private Function ClosestParameter(testPoint As Point3d, ByRef t As Double) As Boolean
            Dim v As Vector3d = testPoint - Center
            Dim x As Double = v * Plane.XAxis, y As Double = v * Plane.YAxis
            t = If(x = 0 AndAlso y = 0, 0.0, Math.Atan2(y, x))
            If t < 0 Then t += 2 * Math.PI
            Return IsValid
        End Function
        Public Function ClosestPoint(testPoint As Point3d) As Point3d
            Dim t As Double
            If Not ClosestParameter(testPoint, t) Then Return Point3d.Unset
            Return PointAt(t)
        End Function

        ' A closed polygon through points of the circle.
        Public Function ToNurbsCurve() As NurbsCurve
            If Not IsValid Then Return Nothing
            ' RhinoCommon returns an exact rational degree-2 NURBS circle here, but this stub
            ' gives only a 64-segment polygon whose vertices lie on the circle, so lengths, areas
            ' and points between vertices come out slightly smaller or off the true curve.
            Return New NurbsCurve(ArcPoints(Plane, Radius, 0, 2 * Math.PI))
        End Function

        ' Points along an arc, 64 segments per full turn (at least 4), the last at endAngle.
        Friend Shared Function ArcPoints(plane As Plane, radius As Double, startAngle As Double, endAngle As Double) As List(Of Point3d)
            Dim n As Integer = Math.Max(4, CInt(Math.Ceiling(64 * Math.Abs(endAngle - startAngle) / (2 * Math.PI))))
            Dim pts As New List(Of Point3d)
            For i As Integer = 0 To n
                Dim a As Double = startAngle + (endAngle - startAngle) * i / n
                pts.Add(plane.PointAt(radius * Math.Cos(a), radius * Math.Sin(a)))
            Next
            If Math.Abs(endAngle - startAngle) >= 2 * Math.PI Then pts(n) = pts(0)
            Return pts
        End Function
    End Structure

    Public Structure Arc
        Public Property Plane As Plane
        Public Property Radius As Double
        Public Property AngleDomain As Interval

        Public ReadOnly Property IsValid As Boolean
            Get
                Return Plane.IsValid AndAlso Radius > 0 AndAlso AngleDomain.IsValid AndAlso AngleDomain.Length > 0
            End Get
        End Property
        Public ReadOnly Property StartPoint As Point3d
            Get
                Return PointAt(AngleDomain.T0)
            End Get
        End Property
        Public ReadOnly Property EndPoint As Point3d
            Get
                Return PointAt(AngleDomain.T1)
            End Get
        End Property

        Private Function PointAt(t As Double) As Point3d
            Return Plane.PointAt(Radius * Math.Cos(t), Radius * Math.Sin(t))
        End Function

        Public Function ToNurbsCurve() As NurbsCurve
            If Not IsValid Then Return Nothing
            ' As with Circle, RhinoCommon gives an exact rational NURBS arc, while this stub gives
            ' a polygon through sampled arc points.
            Return New NurbsCurve(Circle.ArcPoints(Plane, Radius, AngleDomain.T0, AngleDomain.T1))
        End Function
    End Structure

    Public Structure Ellipse
        Public Property Plane As Plane
        Public Property Radius1 As Double
        Public Property Radius2 As Double

        Public ReadOnly Property IsValid As Boolean
            Get
                Return Plane.IsValid AndAlso RhinoMath.IsValidDouble(Radius1) AndAlso RhinoMath.IsValidDouble(Radius2) AndAlso Radius1 > 0 AndAlso Radius2 > 0
            End Get
        End Property
    End Structure

    Public Structure Sphere
        Public Property EquatorialPlane As Plane
        Public Property Radius As Double

        Public Sub New(center As Point3d, radius As Double)
            Dim p As Plane = Plane.WorldXY
            p.Origin = center
            Me.EquatorialPlane = p : Me.Radius = radius
        End Sub

        Public ReadOnly Property Center As Point3d
            Get
                Return EquatorialPlane.Origin
            End Get
        End Property
        Public ReadOnly Property IsValid As Boolean
            Get
                Return EquatorialPlane.IsValid AndAlso RhinoMath.IsValidDouble(Radius) AndAlso Radius > 0
            End Get
        End Property
    End Structure

    ' A cylinder: base circle's plane and radius, and heights along its normal from Height1 to Height2.
    Public Structure Cylinder
        Public Property BasePlane As Plane
        Public Property Radius As Double
        Public Property Height1 As Double
        Public Property Height2 As Double

        Public Sub New(baseCircle As Circle, height As Double)
            Me.BasePlane = baseCircle.Plane : Me.Radius = baseCircle.Radius : Me.Height1 = 0 : Me.Height2 = height
        End Sub

        Public Shared ReadOnly Property Unset As Cylinder
            Get
                Return New Cylinder With {.BasePlane = Plane.Unset, .Radius = RhinoMath.UnsetValue, .Height1 = RhinoMath.UnsetValue, .Height2 = RhinoMath.UnsetValue}
            End Get
        End Property

        Public ReadOnly Property Center As Point3d
            Get
                Return BasePlane.Origin
            End Get
        End Property
        Public ReadOnly Property TotalHeight As Double
            Get
                Return Height2 - Height1
            End Get
        End Property
        Public ReadOnly Property IsValid As Boolean
            Get
                Return BasePlane.IsValid AndAlso RhinoMath.IsValidDouble(Radius) AndAlso Radius > 0 AndAlso
                       RhinoMath.IsValidDouble(Height1) AndAlso RhinoMath.IsValidDouble(Height2) AndAlso Height1 <> Height2
            End Get
        End Property

        Public Function ToBrep(capBottom As Boolean, capTop As Boolean) As Brep
            ' Both cap flags are ignored and the result is always Nothing in this stub, whereas
            ' RhinoCommon's Cylinder.ToBrep returns a cylinder Brep, capped at the ends the flags
            ' ask for.
            Return Nothing
        End Function
    End Structure

End Namespace
