' Stand-in of RhinoCommon (Rhino can't run here): RhinoMath, UnitSystem and the Rhino.Geometry
' points, vectors, intervals, enums and ComponentIndex the project calls, written from its callers.
Option Strict On

Namespace Rhino

    ''' <summary>
    ''' Only None through Miles and Unset are declared here. RhinoCommon's UnitSystem has further
    ''' members, such as CustomUnits, Yards and Nanometers, so a unit with such a name fails
    ''' Enum.TryParse against this stub.
    ''' </summary>
    Public Enum UnitSystem As Integer
        None = 0
        Microns = 1
        Millimeters = 2
        Centimeters = 3
        Meters = 4
        Kilometers = 5
        Microinches = 6
        Mils = 7
        Inches = 8
        Feet = 9
        Miles = 10
        Unset = 255
    End Enum

    Public NotInheritable Class RhinoMath
        Private Sub New()
        End Sub

        Public Const Epsilon As Double = 2.2204460492503131E-16
        Public Const UnsetValue As Double = -1.23432101234321E+308

        Public Shared Function ToRadians(degrees As Double) As Double
            Return degrees * Math.PI / 180.0
        End Function

        Public Shared Function ToDegrees(radians As Double) As Double
            Return radians * 180.0 / Math.PI
        End Function

        Public Shared Function IsValidDouble(x As Double) As Boolean
            Return x <> UnsetValue AndAlso Not Double.IsNaN(x) AndAlso Not Double.IsInfinity(x)
        End Function

        Public Shared Function MetersPerUnit(units As UnitSystem) As Double
            Select Case units
                Case UnitSystem.Microns : Return 0.000001
                Case UnitSystem.Millimeters : Return 0.001
                Case UnitSystem.Centimeters : Return 0.01
                Case UnitSystem.Meters : Return 1.0
                Case UnitSystem.Kilometers : Return 1000.0
                Case UnitSystem.Microinches : Return 0.0000000254
                Case UnitSystem.Mils : Return 0.0000254
                Case UnitSystem.Inches : Return 0.0254
                Case UnitSystem.Feet : Return 0.3048
                Case UnitSystem.Miles : Return 1609.344
                Case Else : Return 1.0
            End Select
        End Function
    End Class

End Namespace

Namespace Rhino.Geometry

    Public Structure Point3d
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
        Public Sub New(point As Point3d)
            Me.New(point.X, point.Y, point.Z)
        End Sub
        Public Sub New(vector As Vector3d)
            Me.New(vector.X, vector.Y, vector.Z)
        End Sub

        Public Shared ReadOnly Property Origin As Point3d
            Get
                Return New Point3d(0, 0, 0)
            End Get
        End Property
        Public Shared ReadOnly Property Unset As Point3d
            Get
                Return New Point3d(RhinoMath.UnsetValue, RhinoMath.UnsetValue, RhinoMath.UnsetValue)
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                Return RhinoMath.IsValidDouble(X) AndAlso RhinoMath.IsValidDouble(Y) AndAlso RhinoMath.IsValidDouble(Z)
            End Get
        End Property

        Public Function DistanceTo(other As Point3d) As Double
            If Not IsValid OrElse Not other.IsValid Then Return 0
            Return (other - Me).Length
        End Function

        Public Sub Transform(xform As Transform)
            Dim p As Point3d = xform * Me
            X = p.X : Y = p.Y : Z = p.Z
        End Sub

        Public Overrides Function ToString() As String
            ' Formats with the current culture, unlike RhinoCommon, which writes each coordinate
            ' with the invariant culture. Under a comma decimal separator, 1.5 appears here as
            ' 1,5, and the three values run together.
            Return String.Format("{0},{1},{2}", X, Y, Z)
        End Function
        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is Point3d AndAlso Me = DirectCast(obj, Point3d)
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return X.GetHashCode() Xor (Y.GetHashCode() << 2) Xor (Z.GetHashCode() >> 2)
        End Function

        Public Shared Operator =(a As Point3d, b As Point3d) As Boolean
            Return a.X = b.X AndAlso a.Y = b.Y AndAlso a.Z = b.Z
        End Operator
        Public Shared Operator <>(a As Point3d, b As Point3d) As Boolean
            Return Not a = b
        End Operator
        Public Shared Operator -(a As Point3d, b As Point3d) As Vector3d
            Return New Vector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
        End Operator
        Public Shared Operator +(a As Point3d, b As Vector3d) As Point3d
            Return New Point3d(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
        End Operator
        Public Shared Operator -(a As Point3d, b As Vector3d) As Point3d
            Return New Point3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
        End Operator
        Public Shared Narrowing Operator CType(v As Vector3d) As Point3d
            Return New Point3d(v.X, v.Y, v.Z)
        End Operator
        Public Shared Narrowing Operator CType(p As Point3d) As Vector3d
            Return New Vector3d(p.X, p.Y, p.Z)
        End Operator
        Public Shared Widening Operator CType(p As Point3f) As Point3d
            Return New Point3d(p.X, p.Y, p.Z)
        End Operator
    End Structure

    Public Structure Point3f
        Public Property X As Single
        Public Property Y As Single
        Public Property Z As Single

        Public Sub New(x As Single, y As Single, z As Single)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("{0},{1},{2}", X, Y, Z)
        End Function
    End Structure

    Public Structure Point2d
        Public Property X As Double
        Public Property Y As Double

        Public Sub New(x As Double, y As Double)
            Me.X = x : Me.Y = y
        End Sub

        Public Shared ReadOnly Property Origin As Point2d
            Get
                Return New Point2d(0, 0)
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                Return RhinoMath.IsValidDouble(X) AndAlso RhinoMath.IsValidDouble(Y)
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return String.Format("{0},{1}", X, Y)
        End Function
    End Structure

    Public Structure Vector3d
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
        Public Sub New(vector As Vector3d)
            Me.New(vector.X, vector.Y, vector.Z)
        End Sub

        Public Shared ReadOnly Property Zero As Vector3d
            Get
                Return New Vector3d(0, 0, 0)
            End Get
        End Property
        Public Shared ReadOnly Property XAxis As Vector3d
            Get
                Return New Vector3d(1, 0, 0)
            End Get
        End Property
        Public Shared ReadOnly Property YAxis As Vector3d
            Get
                Return New Vector3d(0, 1, 0)
            End Get
        End Property
        Public Shared ReadOnly Property ZAxis As Vector3d
            Get
                Return New Vector3d(0, 0, 1)
            End Get
        End Property
        Public Shared ReadOnly Property Unset As Vector3d
            Get
                Return New Vector3d(RhinoMath.UnsetValue, RhinoMath.UnsetValue, RhinoMath.UnsetValue)
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                Return RhinoMath.IsValidDouble(X) AndAlso RhinoMath.IsValidDouble(Y) AndAlso RhinoMath.IsValidDouble(Z)
            End Get
        End Property
        Public ReadOnly Property IsZero As Boolean
            Get
                Return X = 0 AndAlso Y = 0 AndAlso Z = 0
            End Get
        End Property
        Public ReadOnly Property Length As Double
            Get
                Return Math.Sqrt(X * X + Y * Y + Z * Z)
            End Get
        End Property
        Public ReadOnly Property IsUnitVector As Boolean
            Get
                Return IsValid AndAlso Math.Abs(Length - 1.0) <= 0.000000001
            End Get
        End Property

        Public Function Unitize() As Boolean
            Dim l As Double = Length
            If Not IsValid OrElse l <= Double.Epsilon Then Return False
            X /= l : Y /= l : Z /= l
            Return True
        End Function

        Public Function Reverse() As Boolean
            If Not IsValid Then Return False
            X = -X : Y = -Y : Z = -Z
            Return True
        End Function

        Public Sub Transform(xform As Transform)
            Dim v As Vector3d = xform * Me
            X = v.X : Y = v.Y : Z = v.Z
        End Sub

        ' 1 parallel, -1 antiparallel, 0 neither (or a zero vector).
        Public Function IsParallelTo(other As Vector3d, angleTolerance As Double) As Integer
            Dim l As Double = Length * other.Length
            If l <= 0 OrElse Not IsValid OrElse Not other.IsValid Then Return 0
            Dim c As Double = (Me * other) / l
            Dim cosTol As Double = Math.Cos(angleTolerance)
            If c >= cosTol Then Return 1
            If c <= -cosTol Then Return -1
            Return 0
        End Function

        Public Shared Function CrossProduct(a As Vector3d, b As Vector3d) As Vector3d
            Return New Vector3d(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X)
        End Function

        ' Angle in [0, pi]; RhinoMath.UnsetValue for a zero vector.
        Public Shared Function VectorAngle(a As Vector3d, b As Vector3d) As Double
            If Not a.Unitize() OrElse Not b.Unitize() Then Return RhinoMath.UnsetValue
            Dim c As Double = Math.Max(-1.0, Math.Min(1.0, a * b))
            Return Math.Acos(c)
        End Function

        ' Counterclockwise angle from a to b seen in the plane (looking down its normal), in [0, 2pi).
        Public Shared Function VectorAngle(a As Vector3d, b As Vector3d, plane As Plane) As Double
            Dim ax As Double = a * plane.XAxis, ay As Double = a * plane.YAxis
            Dim bx As Double = b * plane.XAxis, by As Double = b * plane.YAxis
            If (ax = 0 AndAlso ay = 0) OrElse (bx = 0 AndAlso by = 0) Then Return RhinoMath.UnsetValue
            Dim ang As Double = Math.Atan2(by, bx) - Math.Atan2(ay, ax)
            If ang < 0 Then ang += 2 * Math.PI
            If ang >= 2 * Math.PI Then ang -= 2 * Math.PI
            Return ang
        End Function

        Public Overrides Function ToString() As String
            Return String.Format("{0},{1},{2}", X, Y, Z)
        End Function
        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is Vector3d AndAlso Me = DirectCast(obj, Vector3d)
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return X.GetHashCode() Xor (Y.GetHashCode() << 2) Xor (Z.GetHashCode() >> 2)
        End Function

        Public Shared Operator =(a As Vector3d, b As Vector3d) As Boolean
            Return a.X = b.X AndAlso a.Y = b.Y AndAlso a.Z = b.Z
        End Operator
        Public Shared Operator <>(a As Vector3d, b As Vector3d) As Boolean
            Return Not a = b
        End Operator
        Public Shared Operator +(a As Vector3d, b As Vector3d) As Vector3d
            Return New Vector3d(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
        End Operator
        Public Shared Operator -(a As Vector3d, b As Vector3d) As Vector3d
            Return New Vector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
        End Operator
        Public Shared Operator -(a As Vector3d) As Vector3d
            Return New Vector3d(-a.X, -a.Y, -a.Z)
        End Operator
        Public Shared Operator *(a As Vector3d, t As Double) As Vector3d
            Return New Vector3d(a.X * t, a.Y * t, a.Z * t)
        End Operator
        Public Shared Operator *(t As Double, a As Vector3d) As Vector3d
            Return a * t
        End Operator
        Public Shared Operator /(a As Vector3d, t As Double) As Vector3d
            Return New Vector3d(a.X / t, a.Y / t, a.Z / t)
        End Operator
        ' Dot product.
        Public Shared Operator *(a As Vector3d, b As Vector3d) As Double
            Return a.X * b.X + a.Y * b.Y + a.Z * b.Z
        End Operator
    End Structure

    Public Structure Interval
        Public Property T0 As Double
        Public Property T1 As Double

        Public Sub New(t0 As Double, t1 As Double)
            Me.T0 = t0 : Me.T1 = t1
        End Sub

        Public ReadOnly Property Length As Double
            Get
                Return T1 - T0
            End Get
        End Property
        Public ReadOnly Property IsValid As Boolean
            Get
                Return RhinoMath.IsValidDouble(T0) AndAlso RhinoMath.IsValidDouble(T1)
            End Get
        End Property
    End Structure

    Public Structure ComponentIndex
        Public Property ComponentIndexType As ComponentIndexType
        Public Property Index As Integer
    End Structure

    ''' <summary>
    ''' Only the Brep kinds are declared here. RhinoCommon also has mesh, polycurve and other
    ''' component kinds.
    ''' </summary>
    Public Enum ComponentIndexType As Integer
        InvalidType = 0
        BrepVertex = 1
        BrepEdge = 2
        BrepFace = 3
        BrepTrim = 4
        BrepLoop = 5
    End Enum

    Public Enum CurveOrientation As Integer
        Undefined = 0
        Clockwise = -1
        CounterClockwise = 1
    End Enum

    Public Enum PointFaceRelation As Integer
        Exterior = 0
        Interior = 1
        Boundary = 2
    End Enum

    Public Enum CurveEnd As Integer
        None = 0
        Start = 1
        [End] = 2
        Both = 3
    End Enum

    Public Enum CurveExtensionStyle As Integer
        Line = 0
        Arc = 1
        Smooth = 2
    End Enum

    ''' <summary>
    ''' RhinoCommon also has the periodic styles UniformPeriodic, ChordPeriodic and
    ''' ChordSquareRootPeriodic, which this stub lacks.
    ''' </summary>
    Public Enum CurveKnotStyle As Integer
        Uniform = 0
        Chord = 1
        ChordSquareRoot = 2
    End Enum

    Public Enum CurveOffsetCornerStyle As Integer
        None = 0
        Sharp = 1
        Round = 2
        Smooth = 3
        Chamfer = 4
    End Enum

    Public Enum BlendContinuity As Integer
        Position = 0
        Tangency = 1
        Curvature = 2
    End Enum

    ''' <summary>
    ''' RhinoCommon's AnnotationType has further members, among them Ordinate, Text and Leader,
    ''' which this stub lacks.
    ''' </summary>
    Public Enum AnnotationType As Integer
        Unset = 0
        Aligned = 1
        Angular = 2
        Diameter = 3
        Radius = 4
        Rotated = 5
    End Enum

End Namespace
