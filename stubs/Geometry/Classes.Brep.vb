' Stand-in of RhinoCommon (Rhino can't run here): the Rhino.Geometry surface, Brep, mesh, extrusion
' and SubD classes the project calls, written from its callers. The only surfaces made here are
' extrusions of a curve along a vector (u = the curve's parameter, v from 0 to 1 along the
' vector), which evaluate for real; closest points, booleans, sweeps, caps and rebuilds answer as
' failed operations.

Namespace Rhino.Geometry

    ''' <summary>
    ''' Every surface here is an extrusion held as a profile curve plus a path vector, and the other
    ''' classes build on that. A Brep keeps a list of BrepFace copies of such surfaces, takes its
    ''' edges and bounding box from those faces, and moves them face by face. Copying goes through
    ''' Duplicate and DeepCopy, which give a Surface its own profile and a Brep its own faces. Move
    ''' turns the path as a direction, so a pure translation changes only the profile.
    ''' </summary>
    Public Class Surface
        Inherits GeometryBase

        Friend Profile As Curve
        Friend Path As Vector3d

        Friend Sub New()
        End Sub

        Friend Sub New(source As Surface)
            If source IsNot Nothing AndAlso source.Profile IsNot Nothing Then
                Profile = source.Profile.DuplicateCurve()
                Path = source.Path
            End If
        End Sub

        Public Overrides ReadOnly Property ObjectType As DocObjects.ObjectType
            Get
                Return DocObjects.ObjectType.Surface
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                Return Profile IsNot Nothing AndAlso Profile.IsValid AndAlso Path.IsValid AndAlso Not Path.IsZero
            End Get
        End Property

        Public Shared Function CreateExtrusion(profileCurve As Curve, direction As Vector3d) As Surface
            If profileCurve Is Nothing OrElse Not profileCurve.IsValid OrElse Not direction.IsValid OrElse direction.IsZero Then Return Nothing
            Return New Surface() With {.Profile = profileCurve.DuplicateCurve(), .Path = direction}
        End Function

        Friend Overrides Sub DeepCopy()
            If Profile IsNot Nothing Then Profile = Profile.DuplicateCurve()
        End Sub

        Friend Overrides Function BoxPoints() As IEnumerable(Of Point3d)
            If Profile Is Nothing Then Return New Point3d() {}
            Return Profile.Pts.Concat(Profile.Pts.Select(Function(p) Shift(p, 1)))
        End Function

        Friend Overrides Sub Move(xform As Transform)
            If Profile Is Nothing Then Return
            Path = MovedVector(Path, xform)
            Profile.Move(xform)
        End Sub

        Private Function Shift(p As Point3d, v As Double) As Point3d
            Return New Point3d(p.X + Path.X * v, p.Y + Path.Y * v, p.Z + Path.Z * v)
        End Function

        Public Function PointAt(u As Double, v As Double) As Point3d
            If Not IsValid Then Return Point3d.Unset
            Return Shift(Profile.PointAt(u), v)
        End Function

        Public Function NormalAt(u As Double, v As Double) As Vector3d
            If Not IsValid Then Return Vector3d.Unset
            Dim n = Curve.Cross(Profile.TangentAt(u), Path)
            Dim l = Math.Sqrt(n.X * n.X + n.Y * n.Y + n.Z * n.Z)
            If l <= 0 Then Return Vector3d.Unset
            Return New Vector3d(n.X / l, n.Y / l, n.Z / l)
        End Function

        ' Direction 0: the curve along u at v = constantParameter; 1: the line along v at u.
        Public Function IsoCurve(direction As Integer, constantParameter As Double) As Curve
            If Not IsValid Then Return Nothing
            If direction = 0 Then
                Return Profile.NewLike(Profile.Pts.Select(Function(p) Shift(p, constantParameter)))
            End If
            Dim p0 = Profile.PointAt(constantParameter)
            Return New LineCurve(p0, Shift(p0, 1))
        End Function

        Public Function ToBrep() As Brep
            If Not IsValid Then Return Nothing
            Return Brep.CreateFromSurface(Me)
        End Function

        Public Function ToNurbsSurface() As NurbsSurface
            If Not IsValid Then Return Nothing
            Return New NurbsSurface(Me)
        End Function

        Public Function ClosestPoint(testPoint As Point3d, ByRef u As Double, ByRef v As Double) As Boolean
            Return False
        End Function

        Public Function Rebuild(uDegree As Integer, vDegree As Integer, uPointCount As Integer, vPointCount As Integer) As NurbsSurface
            Return Nothing
        End Function

        ' The edges of the extrusion: bottom, top, and the side lines at the curve's ends.
        Friend Function Edges() As List(Of Curve)
            Dim result As New List(Of Curve)
            If Not IsValid Then Return result
            result.Add(Profile.DuplicateCurve())
            result.Add(IsoCurve(0, 1))
            result.Add(IsoCurve(1, 0))
            If Not Profile.IsClosed Then result.Add(IsoCurve(1, Profile.Pts.Count - 1))
            Return result
        End Function
    End Class

    Public Class NurbsSurface
        Inherits Surface

        Friend Sub New(source As Surface)
            MyBase.New(source)
        End Sub
    End Class

    Public Class Extrusion
        Inherits Surface

        Public Overrides ReadOnly Property ObjectType As DocObjects.ObjectType
            Get
                Return DocObjects.ObjectType.Extrusion
            End Get
        End Property
    End Class

    Public Class BrepFace
        Inherits Surface

        Friend Sub New(source As Surface)
            MyBase.New(source)
        End Sub

        Public Function DuplicateSurface() As Surface
            Return New Surface(Me)
        End Function

        ''' <summary>
        ''' IsPointOnFace always answers Exterior in this stub, whatever the parameters. RhinoCommon
        ''' tests the point against the face's trim loops and can also answer Interior or Boundary.
        ''' </summary>
        Public Function IsPointOnFace(u As Double, v As Double) As PointFaceRelation
            Return PointFaceRelation.Exterior
        End Function
    End Class

    Public Class BrepEdge
        Inherits Curve

        Friend Sub New(points As IEnumerable(Of Point3d))
            MyBase.New(points)
        End Sub

        Public Overrides Function DuplicateCurve() As Curve
            Return New NurbsCurve(Pts)
        End Function
    End Class

    Public Class BrepLoop
        Inherits GeometryBase
    End Class

    Public Class Brep
        Inherits GeometryBase

        Private _Faces As New List(Of BrepFace)

        Public Overrides ReadOnly Property ObjectType As DocObjects.ObjectType
            Get
                Return DocObjects.ObjectType.Brep
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                Return _Faces.Count > 0 AndAlso _Faces.All(Function(f) f.IsValid)
            End Get
        End Property

        Public ReadOnly Property Faces As Collections.BrepFaceList
            Get
                Return New Collections.BrepFaceList(_Faces)
            End Get
        End Property

        ''' <summary>
        ''' Each read builds new edge objects from every face's bottom, top and side curves, with
        ''' nothing shared between faces. In RhinoCommon the edges belong to the brep's topology,
        ''' and two joined faces use one edge.
        ''' </summary>
        Public ReadOnly Property Edges As Collections.BrepEdgeList
            Get
                Dim list As New List(Of BrepEdge)
                For Each f In _Faces
                    For Each c In f.Edges()
                        list.Add(New BrepEdge(c.Pts))
                    Next
                Next
                Return New Collections.BrepEdgeList(list)
            End Get
        End Property

        ''' <summary>
        ''' IsSolid is always False in this stub, even for a closed extrusion, whereas RhinoCommon
        ''' answers True for a closed, manifold brep.
        ''' </summary>
        Public ReadOnly Property IsSolid As Boolean
            Get
                Return False
            End Get
        End Property

        Public Shared Function CreateFromSurface(surface As Surface) As Brep
            If surface Is Nothing OrElse Not surface.IsValid Then Return Nothing
            Dim b As New Brep
            b._Faces.Add(New BrepFace(surface))
            Return b
        End Function

        ' Puts the faces of all the breps into one brep (nothing is joined).
        Public Shared Function MergeBreps(brepsToMerge As IEnumerable(Of Brep), tolerance As Double) As Brep
            If brepsToMerge Is Nothing Then Return Nothing
            Dim b As New Brep
            For Each one In brepsToMerge
                If one IsNot Nothing Then b._Faces.AddRange(one.DuplicateBrep()._Faces)
            Next
            If b._Faces.Count = 0 Then Return Nothing
            Return b
        End Function

        Public Function DuplicateBrep() As Brep
            Return CType(Duplicate(), Brep)
        End Function

        Friend Overrides Sub DeepCopy()
            _Faces = _Faces.Select(Function(f) New BrepFace(f)).ToList()
        End Sub

        Friend Overrides Function BoxPoints() As IEnumerable(Of Point3d)
            Return _Faces.SelectMany(Function(f) f.BoxPoints())
        End Function

        Friend Overrides Sub Move(xform As Transform)
            For Each f In _Faces
                f.Move(xform)
            Next
        End Sub

        Public Function ClosestPoint(testPoint As Point3d) As Point3d
            Return Point3d.Unset
        End Function

        Public Function ClosestPoint(testPoint As Point3d, ByRef pointOnBrep As Point3d, ByRef ci As ComponentIndex,
                                     ByRef s As Double, ByRef t As Double, maximumDistance As Double, ByRef normal As Vector3d) As Boolean
            Return False
        End Function

        Public Function CapPlanarHoles(tolerance As Double) As Brep
            Return Nothing
        End Function

        Public Shared Function CreateBooleanUnion(breps As IEnumerable(Of Brep), tolerance As Double) As Brep()
            Return Nothing
        End Function

        Public Shared Function CreateBooleanDifference(firstBrep As Brep, secondBrep As Brep, tolerance As Double) As Brep()
            Return Nothing
        End Function

        Public Shared Function CreateBooleanDifference(firstSet As IEnumerable(Of Brep), secondSet As IEnumerable(Of Brep), tolerance As Double) As Brep()
            Return Nothing
        End Function

        Public Shared Function CreateBooleanIntersection(firstBrep As Brep, secondBrep As Brep, tolerance As Double) As Brep()
            Return Nothing
        End Function

        Public Shared Function CreateBooleanIntersection(firstSet As IEnumerable(Of Brep), secondSet As IEnumerable(Of Brep), tolerance As Double) As Brep()
            Return Nothing
        End Function

        Public Shared Function CreateFromSweep(rail As Curve, crossSections As IEnumerable(Of Curve), closed As Boolean, tolerance As Double) As Brep()
            Return Nothing
        End Function
    End Class

    Public Class Mesh
        Inherits GeometryBase

        Friend Verts As New List(Of Point3f)

        Public Overrides ReadOnly Property ObjectType As DocObjects.ObjectType
            Get
                Return DocObjects.ObjectType.Mesh
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                Return Verts.Count > 0
            End Get
        End Property

        Public ReadOnly Property Vertices As Collections.MeshVertexList
            Get
                Return New Collections.MeshVertexList(Verts)
            End Get
        End Property

        Public Function DuplicateMesh() As Mesh
            Return CType(Duplicate(), Mesh)
        End Function

        Friend Overrides Sub DeepCopy()
            Verts = New List(Of Point3f)(Verts)
        End Sub

        Friend Overrides Function BoxPoints() As IEnumerable(Of Point3d)
            Return Verts.Select(Function(p) New Point3d(p.X, p.Y, p.Z))
        End Function

        Friend Overrides Sub Move(xform As Transform)
            For i = 0 To Verts.Count - 1
                Dim p = Moved(New Point3d(Verts(i).X, Verts(i).Y, Verts(i).Z), xform)
                Verts(i) = New Point3f(CSng(p.X), CSng(p.Y), CSng(p.Z))
            Next
        End Sub

        ' The vertices of a cube whose faces carry an n x n grid, pushed out onto the sphere.
        Public Shared Function CreateQuadSphere(sphere As Sphere, subdivisions As Integer) As Mesh
            ' Only vertices are made, with no faces, unlike the quad mesh RhinoCommon builds, and
            ' subdivisions 0 is taken as 1. Shared edge and corner points are kept once through
            ' the seen set, so n = 1 gives the 8 cube corners and n = 2 gives 26 points (6·n²+2).
            If subdivisions < 0 OrElse Not sphere.IsValid Then Return Nothing
            Dim n = Math.Max(1, subdivisions)
            Dim c = sphere.Center, r = sphere.Radius
            Dim m As New Mesh
            Dim seen As New HashSet(Of String)
            For axis = 0 To 2
                For Each s In {-1.0, 1.0}
                    For i = 0 To n
                        For j = 0 To n
                            Dim a = -1 + 2.0 * i / n, b = -1 + 2.0 * j / n
                            Dim x = If(axis = 0, s, a), y = If(axis = 1, s, If(axis = 0, a, b)), z = If(axis = 2, s, b)
                            If Not seen.Add(x.ToString("R") & "," & y.ToString("R") & "," & z.ToString("R")) Then Continue For
                            Dim l = Math.Sqrt(x * x + y * y + z * z)
                            m.Verts.Add(New Point3f(CSng(c.X + r * x / l), CSng(c.Y + r * y / l), CSng(c.Z + r * z / l)))
                        Next
                    Next
                Next
            Next
            Return m
        End Function

        Public Function ClosestPoint(testPoint As Point3d, ByRef pointOnMesh As Point3d, ByRef normalAtPoint As Vector3d, maximumDistance As Double) As Integer
            Return -1
        End Function
    End Class

    Public Class SubD
        Inherits GeometryBase

        Public Overrides ReadOnly Property ObjectType As DocObjects.ObjectType
            Get
                Return DocObjects.ObjectType.SubD
            End Get
        End Property

        ''' <summary>
        ''' ToBrep always gives Nothing in this stub, whatever the options, whereas RhinoCommon
        ''' converts the SubD into a brep.
        ''' </summary>
        Public Function ToBrep(options As SubDToBrepOptions) As Brep
            Return Nothing
        End Function
    End Class

    Public Class SubDToBrepOptions
        Public Shared ReadOnly Property [Default] As New SubDToBrepOptions
    End Class

End Namespace

Namespace Rhino.Geometry.Collections

    Public Class BrepFaceList
        Implements IEnumerable(Of BrepFace)

        Private ReadOnly _Items As List(Of BrepFace)

        Friend Sub New(items As List(Of BrepFace))
            _Items = items
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As BrepFace
            Get
                Return _Items(index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of BrepFace) Implements IEnumerable(Of BrepFace).GetEnumerator
            Return _Items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class BrepEdgeList
        Implements IEnumerable(Of BrepEdge)

        Private ReadOnly _Items As List(Of BrepEdge)

        Friend Sub New(items As List(Of BrepEdge))
            _Items = items
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As BrepEdge
            Get
                Return _Items(index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of BrepEdge) Implements IEnumerable(Of BrepEdge).GetEnumerator
            Return _Items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ' The mesh's own vertex list: setting an item changes the mesh.
    Public Class MeshVertexList
        Private ReadOnly _Items As List(Of Point3f)

        Friend Sub New(items As List(Of Point3f))
            _Items = items
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _Items.Count
            End Get
        End Property

        Default Public Property Item(index As Integer) As Point3f
            Get
                Return _Items(index)
            End Get
            Set(value As Point3f)
                _Items(index) = value
            End Set
        End Property
    End Class

End Namespace
