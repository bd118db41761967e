' Stand-in of RhinoCommon (Rhino can't run here): the Rhino.Geometry Plane and Transform (4x4 matrix)
' value types the project calls, written from its callers.
Option Strict On

Namespace Rhino.Geometry

    ''' <summary>
    ''' Imitates RhinoCommon's Plane and 4x4 Transform value types, built on the Vector3d and
    ''' Point3d arithmetic of the companion file. Plane.Transform maps the origin and the two axis
    ''' tips through a Transform, then rebuilds the frame with the three-vector constructor, and
    ''' Plane.Rotate feeds it a Transform.Rotation. Transform builders such as PlaneToPlane and the
    ''' plane-based Scale compose frame matrices made by FromColumns with the inverse from
    ''' TryGetInverse.
    ''' </summary>
    Public Structure Plane
        Public Property Origin As Point3d
        Public Property XAxis As Vector3d
        Public Property YAxis As Vector3d
        Public Property ZAxis As Vector3d

        Public Sub New(other As Plane)
            Me.Origin = other.Origin : Me.XAxis = other.XAxis : Me.YAxis = other.YAxis : Me.ZAxis = other.ZAxis
        End Sub

        ' X axis: world X projected onto the plane (world Y when the normal is close to world X).
        Public Sub New(origin As Point3d, normal As Vector3d)
            Me.Origin = origin
            Dim z As Vector3d = normal
            If Not z.Unitize() Then
                Me.XAxis = Vector3d.Unset : Me.YAxis = Vector3d.Unset : Me.ZAxis = Vector3d.Unset
                Return
            End If
            Dim a As Vector3d = If(Math.Abs(z.X) > 0.9, Vector3d.YAxis, Vector3d.XAxis)
            Dim x As Vector3d = a - z * (a * z)
            x.Unitize()
            Me.ZAxis = z : Me.XAxis = x : Me.YAxis = Vector3d.CrossProduct(z, x)
        End Sub

        Public Sub New(origin As Point3d, xDirection As Vector3d, yDirection As Vector3d)
            Me.Origin = origin
            Dim x As Vector3d = xDirection
            Dim z As Vector3d = Vector3d.CrossProduct(xDirection, yDirection)
            If Not x.Unitize() OrElse Not z.Unitize() Then
                Me.XAxis = Vector3d.Unset : Me.YAxis = Vector3d.Unset : Me.ZAxis = Vector3d.Unset
                Return
            End If
            Me.XAxis = x : Me.ZAxis = z : Me.YAxis = Vector3d.CrossProduct(z, x)
        End Sub

        Public Sub New(origin As Point3d, xPoint As Point3d, yPoint As Point3d)
            Me.New(origin, xPoint - origin, yPoint - origin)
        End Sub

        Public Shared ReadOnly Property WorldXY As Plane
            Get
                Return New Plane With {.Origin = Point3d.Origin, .XAxis = Vector3d.XAxis, .YAxis = Vector3d.YAxis, .ZAxis = Vector3d.ZAxis}
            End Get
        End Property
        Public Shared ReadOnly Property WorldYZ As Plane
            Get
                Return New Plane With {.Origin = Point3d.Origin, .XAxis = Vector3d.YAxis, .YAxis = Vector3d.ZAxis, .ZAxis = Vector3d.XAxis}
            End Get
        End Property
        Public Shared ReadOnly Property WorldZX As Plane
            Get
                Return New Plane With {.Origin = Point3d.Origin, .XAxis = Vector3d.ZAxis, .YAxis = Vector3d.XAxis, .ZAxis = Vector3d.YAxis}
            End Get
        End Property
        Public Shared ReadOnly Property Unset As Plane
            Get
                Return New Plane With {.Origin = Point3d.Unset, .XAxis = Vector3d.Unset, .YAxis = Vector3d.Unset, .ZAxis = Vector3d.Unset}
            End Get
        End Property

        Public ReadOnly Property Normal As Vector3d
            Get
                Return ZAxis
            End Get
        End Property

        Public Property OriginX As Double
            Get
                Return Origin.X
            End Get
            Set(value As Double)
                Origin = New Point3d(value, Origin.Y, Origin.Z)
            End Set
        End Property
        Public Property OriginY As Double
            Get
                Return Origin.Y
            End Get
            Set(value As Double)
                Origin = New Point3d(Origin.X, value, Origin.Z)
            End Set
        End Property
        Public Property OriginZ As Double
            Get
                Return Origin.Z
            End Get
            Set(value As Double)
                Origin = New Point3d(Origin.X, Origin.Y, value)
            End Set
        End Property

        ' Valid: a right-handed orthonormal frame at a valid origin.
        Public ReadOnly Property IsValid As Boolean
            Get
                If Not Origin.IsValid OrElse Not XAxis.IsValid OrElse Not YAxis.IsValid OrElse Not ZAxis.IsValid Then Return False
                Const tol As Double = 0.000001
                If Math.Abs(XAxis.Length - 1) > tol OrElse Math.Abs(YAxis.Length - 1) > tol OrElse Math.Abs(ZAxis.Length - 1) > tol Then Return False
                If Math.Abs(XAxis * YAxis) > tol OrElse Math.Abs(YAxis * ZAxis) > tol OrElse Math.Abs(ZAxis * XAxis) > tol Then Return False
                Return Vector3d.CrossProduct(XAxis, YAxis) * ZAxis > 0
            End Get
        End Property

        ''' <summary>
        ''' In RhinoCommon, Plane.PointAt is public. Here both overloads are Friend, so they cannot
        ''' be called from outside this assembly.
        ''' </summary>
        Friend Function PointAt(u As Double, v As Double) As Point3d
            Return Origin + XAxis * u + YAxis * v
        End Function
        Friend Function PointAt(u As Double, v As Double, w As Double) As Point3d
            Return Origin + XAxis * u + YAxis * v + ZAxis * w
        End Function

        ' Signed distance along the normal.
        Public Function DistanceTo(point As Point3d) As Double
            Return (point - Origin) * ZAxis
        End Function

        ' Transforms origin and axis points, then rebuilds the frame from the new x and y directions.
        Public Function Transform(xform As Transform) As Boolean
            If Not xform.IsValid OrElse Not IsValid Then Return False
            Dim o As Point3d = xform * Origin
            Dim px As Point3d = xform * (Origin + XAxis)
            Dim py As Point3d = xform * (Origin + YAxis)
            Dim p As New Plane(o, px - o, py - o)
            If Not p.IsValid Then Return False
            Origin = p.Origin : XAxis = p.XAxis : YAxis = p.YAxis : ZAxis = p.ZAxis
            Return True
        End Function

        Public Function Rotate(angle As Double, axis As Vector3d) As Boolean
            Return Transform(Geometry.Transform.Rotation(angle, axis, Origin))
        End Function

        Public Overrides Function ToString() As String
            Return String.Format("Origin={0} XAxis={1}, YAxis={2}, ZAxis={3}", Origin, XAxis, YAxis, ZAxis)
        End Function
        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is Plane AndAlso Me = DirectCast(obj, Plane)
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return Origin.GetHashCode() Xor ZAxis.GetHashCode()
        End Function

        Public Shared Operator =(a As Plane, b As Plane) As Boolean
            Return a.Origin = b.Origin AndAlso a.XAxis = b.XAxis AndAlso a.YAxis = b.YAxis AndAlso a.ZAxis = b.ZAxis
        End Operator
        Public Shared Operator <>(a As Plane, b As Plane) As Boolean
            Return Not a = b
        End Operator
    End Structure

    ' Row-major 4x4 matrix acting on column vectors: p' = M * p.
    Public Structure Transform
        Public Property M00 As Double
        Public Property M01 As Double
        Public Property M02 As Double
        Public Property M03 As Double
        Public Property M10 As Double
        Public Property M11 As Double
        Public Property M12 As Double
        Public Property M13 As Double
        Public Property M20 As Double
        Public Property M21 As Double
        Public Property M22 As Double
        Public Property M23 As Double
        Public Property M30 As Double
        Public Property M31 As Double
        Public Property M32 As Double
        Public Property M33 As Double

        ' Diagonal matrix.
        Public Sub New(diagonalValue As Double)
            M00 = diagonalValue : M11 = diagonalValue : M22 = diagonalValue : M33 = diagonalValue
        End Sub

        Default Public Property Item(row As Integer, column As Integer) As Double
            Get
                Select Case row * 4 + column
                    Case 0 : Return M00
                    Case 1 : Return M01
                    Case 2 : Return M02
                    Case 3 : Return M03
                    Case 4 : Return M10
                    Case 5 : Return M11
                    Case 6 : Return M12
                    Case 7 : Return M13
                    Case 8 : Return M20
                    Case 9 : Return M21
                    Case 10 : Return M22
                    Case 11 : Return M23
                    Case 12 : Return M30
                    Case 13 : Return M31
                    Case 14 : Return M32
                    Case 15 : Return M33
                End Select
                Throw New IndexOutOfRangeException()
            End Get
            Set(value As Double)
                Select Case row * 4 + column
                    Case 0 : M00 = value
                    Case 1 : M01 = value
                    Case 2 : M02 = value
                    Case 3 : M03 = value
                    Case 4 : M10 = value
                    Case 5 : M11 = value
                    Case 6 : M12 = value
                    Case 7 : M13 = value
                    Case 8 : M20 = value
                    Case 9 : M21 = value
                    Case 10 : M22 = value
                    Case 11 : M23 = value
                    Case 12 : M30 = value
                    Case 13 : M31 = value
                    Case 14 : M32 = value
                    Case 15 : M33 = value
                    Case Else : Throw New IndexOutOfRangeException()
                End Select
            End Set
        End Property

        Public Shared ReadOnly Property Identity As Transform
            Get
                Return New Transform(1.0)
            End Get
        End Property
        Public Shared ReadOnly Property Unset As Transform
            Get
                Dim t As Transform
                For i As Integer = 0 To 15
                    t(i \ 4, i Mod 4) = RhinoMath.UnsetValue
                Next
                Return t
            End Get
        End Property

        ' Valid: every entry a valid number and the bottom row not all zero.
        Public ReadOnly Property IsValid As Boolean
            Get
                For i As Integer = 0 To 15
                    If Not RhinoMath.IsValidDouble(Me(i \ 4, i Mod 4)) Then Return False
                Next
                Return M30 <> 0 OrElse M31 <> 0 OrElse M32 <> 0 OrElse M33 <> 0
            End Get
        End Property

        ' The 3x3 part [a b c] as columns plus a translation t.
        Private Shared Function FromColumns(a As Vector3d, b As Vector3d, c As Vector3d, t As Vector3d) As Transform
            Dim m As Transform = Identity
            m.M00 = a.X : m.M01 = b.X : m.M02 = c.X : m.M03 = t.X
            m.M10 = a.Y : m.M11 = b.Y : m.M12 = c.Y : m.M13 = t.Y
            m.M20 = a.Z : m.M21 = b.Z : m.M22 = c.Z : m.M23 = t.Z
            Return m
        End Function

        ' Linear 3x3 map L about a center point: p' = L (p - c) + c.
        Private Shared Function AboutCenter(l As Transform, center As Point3d) As Transform
            Dim c As New Vector3d(center.X, center.Y, center.Z)
            Dim lc As Vector3d = l * c
            l.M03 = c.X - lc.X : l.M13 = c.Y - lc.Y : l.M23 = c.Z - lc.Z
            Return l
        End Function

        Public Shared Function Translation(dx As Double, dy As Double, dz As Double) As Transform
            Dim t As Transform = Identity
            t.M03 = dx : t.M13 = dy : t.M23 = dz
            Return t
        End Function
        Public Shared Function Translation(motion As Vector3d) As Transform
            Return Translation(motion.X, motion.Y, motion.Z)
        End Function

        ' Right-handed rotation by angle (radians) about the axis through center.
        Public Shared Function Rotation(angleRadians As Double, rotationAxis As Vector3d, rotationCenter As Point3d) As Transform
            Return Rotation(Math.Sin(angleRadians), Math.Cos(angleRadians), rotationAxis, rotationCenter)
        End Function
        Private Shared Function Rotation(sinAngle As Double, cosAngle As Double, rotationAxis As Vector3d, rotationCenter As Point3d) As Transform
            Dim u As Vector3d = rotationAxis
            If Not u.Unitize() Then Return Identity
            Dim s As Double = sinAngle, c As Double = cosAngle, k As Double = 1 - cosAngle
            Dim r As Transform = Identity
            r.M00 = c + u.X * u.X * k : r.M01 = u.X * u.Y * k - u.Z * s : r.M02 = u.X * u.Z * k + u.Y * s
            r.M10 = u.Y * u.X * k + u.Z * s : r.M11 = c + u.Y * u.Y * k : r.M12 = u.Y * u.Z * k - u.X * s
            r.M20 = u.Z * u.X * k - u.Y * s : r.M21 = u.Z * u.Y * k + u.X * s : r.M22 = c + u.Z * u.Z * k
            Return AboutCenter(r, rotationCenter)
        End Function
        ' About the world Z axis through center.
        Public Shared Function Rotation(angleRadians As Double, rotationCenter As Point3d) As Transform
            Return Rotation(angleRadians, Vector3d.ZAxis, rotationCenter)
        End Function
        ' The rotation about center that turns the direction startDirection into endDirection.
        Public Shared Function Rotation(startDirection As Vector3d, endDirection As Vector3d, rotationCenter As Point3d) As Transform
            Dim a As Vector3d = startDirection, b As Vector3d = endDirection
            If Not a.Unitize() OrElse Not b.Unitize() Then Return Identity
            Dim axis As Vector3d = Vector3d.CrossProduct(a, b)
            Dim s As Double = axis.Length, c As Double = a * b
            If s < 0.000000000001 Then
                If c > 0 Then Return Identity
                ' Opposite directions: half turn about any axis perpendicular to a.
                Dim p As Vector3d = If(Math.Abs(a.X) > 0.9, Vector3d.YAxis, Vector3d.XAxis)
                axis = Vector3d.CrossProduct(a, p)
                Return Rotation(0.0, -1.0, axis, rotationCenter)
            End If
            Return Rotation(s, c, axis, rotationCenter)
        End Function

        ' R = RotZ(alpha) * RotY(beta) * RotZ(gamma), about the world origin.
        Public Shared Function RotationZYZ(alpha As Double, beta As Double, gamma As Double) As Transform
            Return Rotation(alpha, Vector3d.ZAxis, Point3d.Origin) * Rotation(beta, Vector3d.YAxis, Point3d.Origin) * Rotation(gamma, Vector3d.ZAxis, Point3d.Origin)
        End Function
        ' R = RotZ(yaw) * RotY(pitch) * RotX(roll), about the world origin.
        Public Shared Function RotationZYX(yaw As Double, pitch As Double, roll As Double) As Transform
            Return Rotation(yaw, Vector3d.ZAxis, Point3d.Origin) * Rotation(pitch, Vector3d.YAxis, Point3d.Origin) * Rotation(roll, Vector3d.XAxis, Point3d.Origin)
        End Function

        ' Maps plane0's frame onto plane1's frame.
        Public Shared Function PlaneToPlane(plane0 As Plane, plane1 As Plane) As Transform
            If Not plane0.IsValid OrElse Not plane1.IsValid Then Return Unset
            Dim f0 As Transform = FromColumns(plane0.XAxis, plane0.YAxis, plane0.ZAxis, CType(plane0.Origin, Vector3d))
            Dim f1 As Transform = FromColumns(plane1.XAxis, plane1.YAxis, plane1.ZAxis, CType(plane1.Origin, Vector3d))
            Dim inv0 As Transform
            If Not f0.TryGetInverse(inv0) Then Return Unset
            Return f1 * inv0
        End Function

        ' Orthogonal projection onto the plane.
        Public Shared Function PlanarProjection(plane As Plane) As Transform
            Dim n As Vector3d = plane.ZAxis
            If Not n.Unitize() OrElse Not plane.Origin.IsValid Then Return Unset
            Dim p As Transform = FromColumns(Vector3d.XAxis - n * n.X, Vector3d.YAxis - n * n.Y, Vector3d.ZAxis - n * n.Z, Vector3d.Zero)
            Return AboutCenter(p, plane.Origin)
        End Function

        Public Shared Function Scale(anchor As Point3d, scaleFactor As Double) As Transform
            Dim s As New Transform(scaleFactor)
            s.M33 = 1
            Return AboutCenter(s, anchor)
        End Function

        ' Scales by x, y, z along the plane's axes, keeping its origin.
        Public Shared Function Scale(plane As Plane, xScaleFactor As Double, yScaleFactor As Double, zScaleFactor As Double) As Transform
            If Not plane.IsValid Then Return Unset
            Dim f As Transform = FromColumns(plane.XAxis, plane.YAxis, plane.ZAxis, CType(plane.Origin, Vector3d))
            Dim inv As Transform
            If Not f.TryGetInverse(inv) Then Return Unset
            Dim s As Transform = Identity
            s.M00 = xScaleFactor : s.M11 = yScaleFactor : s.M22 = zScaleFactor
            Return f * s * inv
        End Function

        ' Reflection in the plane through pointOnMirrorPlane with the given normal.
        Public Shared Function Mirror(pointOnMirrorPlane As Point3d, normalToMirrorPlane As Vector3d) As Transform
            Dim n As Vector3d = normalToMirrorPlane
            If Not n.Unitize() Then Return Identity
            Dim m As Transform = FromColumns(Vector3d.XAxis - n * (2 * n.X), Vector3d.YAxis - n * (2 * n.Y), Vector3d.ZAxis - n * (2 * n.Z), Vector3d.Zero)
            Return AboutCenter(m, pointOnMirrorPlane)
        End Function

        ' Gauss-Jordan with partial pivoting.
        Public Function TryGetInverse(ByRef inverseTransform As Transform) As Boolean
            inverseTransform = Identity
            If Not IsValid Then Return False
            Dim a(3, 7) As Double
            For r As Integer = 0 To 3
                For c As Integer = 0 To 3
                    a(r, c) = Me(r, c)
                    a(r, c + 4) = If(r = c, 1.0, 0.0)
                Next
            Next
            For col As Integer = 0 To 3
                Dim piv As Integer = col
                For r As Integer = col + 1 To 3
                    If Math.Abs(a(r, col)) > Math.Abs(a(piv, col)) Then piv = r
                Next
                If Math.Abs(a(piv, col)) < 1.0E-300 Then Return False
                If piv <> col Then
                    For c As Integer = 0 To 7
                        Dim tmp As Double = a(col, c) : a(col, c) = a(piv, c) : a(piv, c) = tmp
                    Next
                End If
                Dim d As Double = a(col, col)
                For c As Integer = 0 To 7
                    a(col, c) /= d
                Next
                For r As Integer = 0 To 3
                    If r <> col AndAlso a(r, col) <> 0 Then
                        Dim f As Double = a(r, col)
                        For c As Integer = 0 To 7
                            a(r, c) -= f * a(col, c)
                        Next
                    End If
                Next
            Next
            Dim inv As Transform
            For r As Integer = 0 To 3
                For c As Integer = 0 To 3
                    inv(r, c) = a(r, c + 4)
                Next
            Next
            inverseTransform = inv
            Return True
        End Function

        ' True when the 3x3 part is a rotation (orthonormal, determinant +1); the translation is ignored.
        Private Function IsRotation() As Boolean
            If Not IsValid Then Return False
            Dim c0 As New Vector3d(M00, M10, M20), c1 As New Vector3d(M01, M11, M21), c2 As New Vector3d(M02, M12, M22)
            Const tol As Double = 0.000001
            If Math.Abs(c0.Length - 1) > tol OrElse Math.Abs(c1.Length - 1) > tol OrElse Math.Abs(c2.Length - 1) > tol Then Return False
            If Math.Abs(c0 * c1) > tol OrElse Math.Abs(c1 * c2) > tol OrElse Math.Abs(c2 * c0) > tol Then Return False
            If M30 <> 0 OrElse M31 <> 0 OrElse M32 <> 0 OrElse M33 <> 1 Then Return False
            Return Vector3d.CrossProduct(c0, c1) * c2 > 0
        End Function

        ' Inverse of RotationZYZ: beta in [0, pi], alpha and gamma in (-pi, pi].
        Public Function GetEulerZYZ(ByRef alpha As Double, ByRef beta As Double, ByRef gamma As Double) As Boolean
            alpha = 0 : beta = 0 : gamma = 0
            If Not IsRotation() Then Return False
            Dim c As Double = Math.Max(-1.0, Math.Min(1.0, M22))
            beta = Math.Acos(c)
            Dim s As Double = Math.Sqrt(M02 * M02 + M12 * M12)
            If s > 0.000000001 Then
                alpha = Math.Atan2(M12, M02)
                gamma = Math.Atan2(M21, -M20)
            ElseIf c > 0 Then
                beta = 0 : alpha = Math.Atan2(M10, M00)
            Else
                beta = Math.PI : alpha = Math.Atan2(-M10, -M00)
            End If
            Return True
        End Function

        ' Inverse of RotationZYX: pitch in [-pi/2, pi/2], yaw and roll in (-pi, pi].
        Public Function GetYawPitchRoll(ByRef yaw As Double, ByRef pitch As Double, ByRef roll As Double) As Boolean
            yaw = 0 : pitch = 0 : roll = 0
            If Not IsRotation() Then Return False
            pitch = Math.Asin(Math.Max(-1.0, Math.Min(1.0, -M20)))
            Dim cp As Double = Math.Sqrt(M21 * M21 + M22 * M22)
            If cp > 0.000000001 Then
                yaw = Math.Atan2(M10, M00)
                roll = Math.Atan2(M21, M22)
            Else
                yaw = Math.Atan2(-M01, M11)
            End If
            Return True
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is Transform AndAlso Me = DirectCast(obj, Transform)
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return M00.GetHashCode() Xor M11.GetHashCode() Xor M22.GetHashCode() Xor M03.GetHashCode() Xor M13.GetHashCode() Xor M23.GetHashCode()
        End Function

        Public Shared Operator =(a As Transform, b As Transform) As Boolean
            For i As Integer = 0 To 15
                If a(i \ 4, i Mod 4) <> b(i \ 4, i Mod 4) Then Return False
            Next
            Return True
        End Operator
        Public Shared Operator <>(a As Transform, b As Transform) As Boolean
            Return Not a = b
        End Operator
        Public Shared Operator *(a As Transform, b As Transform) As Transform
            Dim m As Transform
            For r As Integer = 0 To 3
                For c As Integer = 0 To 3
                    m(r, c) = a(r, 0) * b(0, c) + a(r, 1) * b(1, c) + a(r, 2) * b(2, c) + a(r, 3) * b(3, c)
                Next
            Next
            Return m
        End Operator
        Public Shared Operator *(m As Transform, p As Point3d) As Point3d
            Dim x As Double = m.M00 * p.X + m.M01 * p.Y + m.M02 * p.Z + m.M03
            Dim y As Double = m.M10 * p.X + m.M11 * p.Y + m.M12 * p.Z + m.M13
            Dim z As Double = m.M20 * p.X + m.M21 * p.Y + m.M22 * p.Z + m.M23
            Dim w As Double = m.M30 * p.X + m.M31 * p.Y + m.M32 * p.Z + m.M33
            If w <> 0 AndAlso w <> 1 Then x /= w : y /= w : z /= w
            Return New Point3d(x, y, z)
        End Operator
        ' Vectors ignore the translation.
        Public Shared Operator *(m As Transform, v As Vector3d) As Vector3d
            Return New Vector3d(m.M00 * v.X + m.M01 * v.Y + m.M02 * v.Z,
                                m.M10 * v.X + m.M11 * v.Y + m.M12 * v.Z,
                                m.M20 * v.X + m.M21 * v.Y + m.M22 * v.Z)
        End Operator
    End Structure

End Namespace
