' Stand-in of RhinoCommon (Rhino can't run here): the Rhino.Geometry base class, points, dots and
' point clouds, and the ObjectType flags, written from the project's callers.

Namespace Rhino.DocObjects

    ''' <summary>
    ''' Geometry objects here follow one flow. Duplicate clones the object member by member and then
    ''' calls DeepCopy, so that subclasses holding lists get their own. Transform turns down an
    ''' invalid transform and otherwise hands it to Move. GetBoundingBox spans the points each
    ''' subclass lists in BoxPoints through BoxOf, which gives BoundingBox.Unset when there are
    ''' none.
    ''' </summary>
    <Flags>
    Public Enum ObjectType As UInteger
        None = 0
        Point = 1
        PointSet = 2
        Curve = 4
        Surface = 8
        Brep = &H10
        Mesh = &H20
        Annotation = &H200
        TextDot = &H2000
        SubD = &H40000
        Cage = &H8000000
        Extrusion = &H40000000
        AnyObject = &HFFFFFFFFUI
    End Enum

End Namespace

Namespace Rhino.Geometry

    Public MustInherit Class GeometryBase
        Implements IDisposable

        Public Overridable ReadOnly Property ObjectType As DocObjects.ObjectType
            Get
                Return DocObjects.ObjectType.None
            End Get
        End Property

        Public Overridable ReadOnly Property IsValid As Boolean
            Get
                Return True
            End Get
        End Property

        ' A copy of the same kind; DeepCopy gives the copy its own lists.
        Public Overridable Function Duplicate() As GeometryBase
            Dim g = CType(MemberwiseClone(), GeometryBase)
            g.DeepCopy()
            Return g
        End Function

        Friend Overridable Sub DeepCopy()
        End Sub

        ' The points that carry the geometry, for the bounding box.
        Friend Overridable Function BoxPoints() As IEnumerable(Of Point3d)
            Return New Point3d() {}
        End Function

        ' Moves the geometry; an invalid transform changes nothing and answers False.
        Public Function Transform(xform As Transform) As Boolean
            If Not xform.IsValid Then Return False
            Move(xform)
            Return True
        End Function

        Friend Overridable Sub Move(xform As Transform)
        End Sub

        ''' <summary>
        ''' The accurate flag is ignored in this stub: the box always spans exactly the points
        ''' BoxPoints lists. RhinoCommon gives a tight box only when accurate is True and may give a
        ''' looser estimate otherwise.
        ''' </summary>
        Public Function GetBoundingBox(accurate As Boolean) As BoundingBox
            Return BoxOf(BoxPoints())
        End Function

        ''' <summary>
        ''' Dispose does nothing in this stub, whereas in RhinoCommon it releases the object's
        ''' native memory.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Friend Shared Function BoxOf(pts As IEnumerable(Of Point3d)) As BoundingBox
            Dim any = False
            Dim x0, y0, z0, x1, y1, z1 As Double
            For Each p In pts
                If Not any Then
                    x0 = p.X : y0 = p.Y : z0 = p.Z : x1 = p.X : y1 = p.Y : z1 = p.Z : any = True
                Else
                    x0 = Math.Min(x0, p.X) : y0 = Math.Min(y0, p.Y) : z0 = Math.Min(z0, p.Z)
                    x1 = Math.Max(x1, p.X) : y1 = Math.Max(y1, p.Y) : z1 = Math.Max(z1, p.Z)
                End If
            Next
            If Not any Then Return BoundingBox.Unset
            Return New BoundingBox(New Point3d(x0, y0, z0), New Point3d(x1, y1, z1))
        End Function

        Friend Shared Function Moved(p As Point3d, xform As Transform) As Point3d
            p.Transform(xform)
            Return p
        End Function

        Friend Shared Sub MoveAll(pts As List(Of Point3d), xform As Transform)
            For i = 0 To pts.Count - 1
                pts(i) = Moved(pts(i), xform)
            Next
        End Sub

        ' A direction moved by a transform: the image of its tip minus the image of the origin.
        Friend Shared Function MovedVector(v As Vector3d, xform As Transform) As Vector3d
            Dim a = Moved(New Point3d(0, 0, 0), xform)
            Dim b = Moved(New Point3d(v.X, v.Y, v.Z), xform)
            Return New Vector3d(b.X - a.X, b.Y - a.Y, b.Z - a.Z)
        End Function
    End Class

    Public Class Point
        Inherits GeometryBase

        Public Property Location As Point3d

        Public Sub New(location As Point3d)
            Me.Location = location
        End Sub

        Public Overrides ReadOnly Property ObjectType As DocObjects.ObjectType
            Get
                Return DocObjects.ObjectType.Point
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                Return Location.IsValid
            End Get
        End Property

        Friend Overrides Function BoxPoints() As IEnumerable(Of Point3d)
            Return New Point3d() {Location}
        End Function

        Friend Overrides Sub Move(xform As Transform)
            Location = Moved(Location, xform)
        End Sub
    End Class

    Public Class TextDot
        Inherits GeometryBase

        Public Property Text As String
        Public Property Point As Point3d

        Public Sub New(text As String, location As Point3d)
            Me.Text = text
            Point = location
        End Sub

        Public Overrides ReadOnly Property ObjectType As DocObjects.ObjectType
            Get
                Return DocObjects.ObjectType.TextDot
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                Return Point.IsValid
            End Get
        End Property

        Friend Overrides Function BoxPoints() As IEnumerable(Of Point3d)
            Return New Point3d() {Point}
        End Function

        Friend Overrides Sub Move(xform As Transform)
            Point = Moved(Point, xform)
        End Sub
    End Class

    Public Class PointCloud
        Inherits GeometryBase

        Friend Pts As New List(Of Point3d)
        Friend Normals As New List(Of Vector3d)

        Public Sub New()
        End Sub

        Public Sub New(points As IEnumerable(Of Point3d))
            For Each p In points
                Add(p)
            Next
        End Sub

        Public Sub New(other As PointCloud)
            Pts.AddRange(other.Pts)
            Normals.AddRange(other.Normals)
        End Sub

        Public Overrides ReadOnly Property ObjectType As DocObjects.ObjectType
            Get
                Return DocObjects.ObjectType.PointSet
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Pts.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As PointCloudItem
            Get
                If index < 0 OrElse index >= Pts.Count Then Throw New IndexOutOfRangeException()
                Return New PointCloudItem(Me, index)
            End Get
        End Property

        Public Sub Add(point As Point3d)
            Add(point, New Vector3d(0, 0, 0))
        End Sub

        Public Sub Add(point As Point3d, normal As Vector3d)
            Pts.Add(point)
            Normals.Add(normal)
        End Sub

        Friend Overrides Sub DeepCopy()
            Pts = New List(Of Point3d)(Pts)
            Normals = New List(Of Vector3d)(Normals)
        End Sub

        Friend Overrides Function BoxPoints() As IEnumerable(Of Point3d)
            Return Pts
        End Function

        Friend Overrides Sub Move(xform As Transform)
            MoveAll(Pts, xform)
            For i = 0 To Normals.Count - 1
                Dim n = Normals(i)
                If n.X <> 0 OrElse n.Y <> 0 OrElse n.Z <> 0 Then
                    n = MovedVector(n, xform)
                    Dim l = Math.Sqrt(n.X * n.X + n.Y * n.Y + n.Z * n.Z)
                    If l > 0 Then n = New Vector3d(n.X / l, n.Y / l, n.Z / l)
                    Normals(i) = n
                End If
            Next
        End Sub
    End Class

    ' One point of a cloud: reads and writes the cloud's own entry.
    Public Class PointCloudItem
        Private ReadOnly _Cloud As PointCloud
        Private ReadOnly _Index As Integer

        Friend Sub New(cloud As PointCloud, index As Integer)
            _Cloud = cloud
            _Index = index
        End Sub

        Public Property Location As Point3d
            Get
                Return _Cloud.Pts(_Index)
            End Get
            Set(value As Point3d)
                _Cloud.Pts(_Index) = value
            End Set
        End Property

        Public Property Normal As Vector3d
            Get
                Return _Cloud.Normals(_Index)
            End Get
            Set(value As Vector3d)
                _Cloud.Normals(_Index) = value
            End Set
        End Property
    End Class

End Namespace
