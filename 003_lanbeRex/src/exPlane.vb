' Describes a plane by three absolute points: an origin and one point along each of the X and Y
' directions. It converts between that form, Rhino planes, a tilde-separated string and XML.
' Constructors start from the world-XY defaults set by InitializeMe and then overwrite what the
' input supplies; an exception sets the origin Unset so IsValid fails. Plane() rebuilds a Rhino
' plane from the three points on every call, and XAxis, YAxis, ZAxis, Normal and Equals all go
' through it. ToString pairs with TryParse, and ToXML pairs with ParseXML.
Option Explicit On
Imports Rhino.Geometry


<System.Serializable()>
Partial Public NotInheritable Class exPlane
    Implements IDisposable

    Private _disposed As Boolean = False
    ''' <summary>
    ''' Placeholder handle over a zero pointer, released only by Dispose(True).
    ''' </summary>
    Dim _handle As New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True)

    Private _Name As String
    ''' <summary>
    ''' These are positions, not directions: the X direction is _XPoint minus _Origin.
    ''' </summary>
    Private _Origin As XYZ
    Private _XPoint As XYZ
    Private _YPoint As XYZ


    Public Sub New()
        Try
            InitializeMe()

            Return
        Catch ex As Exception
        End Try

        _Origin = XYZ.Unset
    End Sub


    ''' <summary>
    ''' Only non-null, valid points are copied and any other keeps its InitializeMe default, so
    ''' copying a partly Unset plane still gives a usable one; a Nothing item leaves every default
    ''' in place.
    ''' </summary>
    Public Sub New(item As exPlane)
        Try
            InitializeMe()

            If item IsNot Nothing Then
                _Name = item.Name
                If item.Origin IsNot Nothing Then
                    If item.Origin.IsValid Then _Origin = New XYZ(item.Origin)
                End If

                If item.XPoint IsNot Nothing Then
                    If item.XPoint.IsValid Then _XPoint = New XYZ(item.XPoint)
                End If

                If item.YPoint IsNot Nothing Then
                    If item.YPoint.IsValid Then _YPoint = New XYZ(item.YPoint)
                End If
            End If

            Return
        Catch ex As Exception
        End Try

        _Origin = XYZ.Unset
    End Sub


    ''' <summary>
    ''' Each unit axis is turned into a point by translating it by the origin; for example, origin
    ''' (2,3,0) and X axis (1,0,0) give XPoint (3,3,0).
    ''' </summary>
    Public Sub New(ivPlane As Plane)
        Try
            InitializeMe()

            _Origin = New XYZ(ivPlane.Origin)

            Dim ivMatrix As Transform = Transform.Translation(ivPlane.Origin.X, ivPlane.Origin.Y, ivPlane.Origin.Z)

            Dim ivPoint As New Point3d(ivPlane.XAxis)
            ivPoint.Transform(ivMatrix)
            _XPoint = New XYZ(ivPoint)

            ivPoint = New Point3d(ivPlane.YAxis)
            ivPoint.Transform(ivMatrix)
            _YPoint = New XYZ(ivPoint)

            Return
        Catch ex As Exception
        End Try

        _Origin = XYZ.Unset
    End Sub


    ''' <summary>
    ''' ivPlane.XAxis and YAxis come from its rebuilt Plane(), so they are unit and orthogonal, and
    ''' the new points sit one unit from the origin whatever spacing ivPlane stored. A Nothing
    ''' ivPlane throws after the name is set, leaving that name with an Unset origin.
    ''' </summary>
    Public Sub New(ivName As String,
                   ivPlane As exPlane)
        Try
            InitializeMe()

            _Name = ivName

            _Origin = New XYZ(ivPlane.Origin)

            Dim ivMatrix As Transform = Transform.Translation(ivPlane.Origin.X, ivPlane.Origin.Y, ivPlane.Origin.Z)

            Dim ivPoint As New Point3d(ivPlane.XAxis)
            ivPoint.Transform(ivMatrix)
            _XPoint = New XYZ(ivPoint)

            ivPoint = New Point3d(ivPlane.YAxis)
            ivPoint.Transform(ivMatrix)
            _YPoint = New XYZ(ivPoint)

            Return
        Catch ex As Exception
        End Try

        _Origin = XYZ.Unset
    End Sub


    ''' <summary>
    ''' Unlike the IJK overload, these arguments are already absolute points; a null or invalid one
    ''' keeps its default.
    ''' </summary>
    Public Sub New(ivOrigin As XYZ,
                   ivXPoint As XYZ,
                   ivYPoint As XYZ)
        Try
            InitializeMe()

            If ivOrigin IsNot Nothing Then
                If ivOrigin.IsValid Then _Origin = New XYZ(ivOrigin)
            End If

            If ivXPoint IsNot Nothing Then
                If ivXPoint.IsValid Then _XPoint = New XYZ(ivXPoint)
            End If

            If ivYPoint IsNot Nothing Then
                If ivYPoint.IsValid Then _YPoint = New XYZ(ivYPoint)
            End If

            Return
        Catch ex As Exception
        End Try

        _Origin = XYZ.Unset
    End Sub


    ''' <summary>
    ''' Direction components are added to the origin without unitizing, so origin (1,1,1) with X
    ''' direction (0,2,0) gives XPoint (1,3,1).
    ''' </summary>
    Public Sub New(ivOrigin As XYZ,
                   ivXDirection As IJK,
                   ivYDirection As IJK)
        Try
            InitializeMe()

            _Origin = New XYZ(ivOrigin)

            Dim ivMatrix As Transform = Transform.Translation(ivOrigin.X, ivOrigin.Y, ivOrigin.Z)

            Dim xDir As New Point3d(ivXDirection.I, ivXDirection.J, ivXDirection.K)
            xDir.Transform(ivMatrix)
            _XPoint = New XYZ(xDir)

            Dim yDir As New Point3d(ivYDirection.I, ivYDirection.J, ivYDirection.K)
            yDir.Transform(ivMatrix)
            _YPoint = New XYZ(yDir)

            Return
        Catch ex As Exception
        End Try

        _Origin = XYZ.Unset
    End Sub


    Public Overrides Function ToString() As String
        Return ToString(cDefaultDecimalResolution)
    End Function

    ''' <summary>
    ''' The output is origin~xpoint~ypoint, with ~name appended only for a non-blank name. A name
    ''' containing ~ produces more than four fields, which TryParse rejects. If any point is
    ''' Nothing, the exception path returns Nothing.
    ''' </summary>
    Public Overloads Function ToString(ivDecimalResolution As Integer) As String
        Try
            Dim output As String = _Origin.ToString(ivDecimalResolution) & "~"
            output &= _XPoint.ToString(ivDecimalResolution) & "~"
            output &= _YPoint.ToString(ivDecimalResolution)

            If String.IsNullOrWhiteSpace(_Name) = False Then
                output &= "~" & _Name
            End If

            Return output
        Catch ex As Exception
        End Try

        Return Nothing
    End Function

    Public Overloads Overrides Function Equals(obj As Object) As Boolean
        Return Me.Equals(obj, cDefaultTolerance, cDefaultToleranceAngle)
    End Function

    ''' <summary>
    ''' True when obj, an exPlane or a Rhino plane, has its origin within ivTolerance and its X and Y
    ''' axes within ivAngleToleranceDegrees of this plane's. The names are not compared.
    ''' </summary>
    Public Overloads Function Equals(obj As Object, ivTolerance As Double, ivAngleToleranceDegrees As Double) As Boolean
        ' Both sides are rebuilt through Plane(), so only the resulting frames are compared and
        ' not the stored point spacing; an invalid rebuild on either side gives False.
        Dim lvOther As Plane
        If TypeOf obj Is exPlane Then
            lvOther = DirectCast(obj, exPlane).Plane()
        ElseIf TypeOf obj Is Plane Then
            lvOther = DirectCast(obj, Plane)
        Else
            Return False
        End If
        Dim lvThis As Plane = Me.Plane()
        If Not lvThis.IsValid OrElse Not lvOther.IsValid Then Return False
        ' VectorAngle works in radians, so the degree tolerance is converted first.
        Dim lvAngle As Double = Rhino.RhinoMath.ToRadians(ivAngleToleranceDegrees)
        Return lvThis.Origin.DistanceTo(lvOther.Origin) <= ivTolerance AndAlso
               Vector3d.VectorAngle(lvThis.XAxis, lvOther.XAxis) <= lvAngle AndAlso
               Vector3d.VectorAngle(lvThis.YAxis, lvOther.YAxis) <= lvAngle
    End Function


    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    Protected Sub Dispose(disposing As Boolean)
        ' This guard makes a second Dispose a no-op.
        If _disposed Then Return

        If disposing Then
            _handle.Dispose()
            ' Free any other managed objects here.
        End If

        ' Free any unmanaged objects here.
        _disposed = True
    End Sub


    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property


    ''' <summary>
    ''' This setter stores the caller's reference, while the XPoint and YPoint setters store a copy,
    ''' so later changes to a caller's XYZ show up through Origin only.
    ''' </summary>
    Public Property Origin() As XYZ
        Get
            Return _Origin
        End Get
        Set(ByVal Value As XYZ)
            _Origin = Value
        End Set
    End Property

    Public Property XPoint() As XYZ
        Get
            Return _XPoint
        End Get
        Set(ByVal Value As XYZ)
            _XPoint = New XYZ(Value)
        End Set
    End Property

    Public Property YPoint() As XYZ
        Get
            Return _YPoint
        End Get
        Set(ByVal Value As XYZ)
            _YPoint = New XYZ(Value)
        End Set
    End Property


    Public Function IsValid() As Boolean
        ' If a point is Nothing, for example after Origin is set to Nothing, the call throws and
        ' the Catch path returns False.
        Try
            If _Origin.IsValid = False Then Return False
            If _XPoint.IsValid = False Then Return False
            If _YPoint.IsValid = False Then Return False

            Return True
        Catch ex As Exception
        End Try

        Return False
    End Function

    ''' <summary>
    ''' The Version element carries the application version, which ParseXML checks by major number;
    ''' _Name is inserted as it stands.
    ''' </summary>
    Public Function ToXML(ivDecimalResolution As Integer) As String
        Try
            Dim itemName As String = Me.GetType.Name

            Dim content As String = "<" & itemName & ">" & Environment.NewLine

            content &= "<" & "Version" & ">" & My.Application.Info.Version.ToString & "</" & "Version" & ">" & Environment.NewLine

            content &= "<" & "Name" & ">" & _Name & "</" & "Name" & ">" & Environment.NewLine

            content &= "<" & "Origin" & ">" & Environment.NewLine & _Origin.ToXML(ivDecimalResolution) & Environment.NewLine & "</" & "Origin" & ">" & Environment.NewLine

            content &= "<" & "XPoint" & ">" & Environment.NewLine & _XPoint.ToXML(ivDecimalResolution) & Environment.NewLine & "</" & "XPoint" & ">" & Environment.NewLine

            content &= "<" & "YPoint" & ">" & Environment.NewLine & _YPoint.ToXML(ivDecimalResolution) & Environment.NewLine & "</" & "YPoint" & ">" & Environment.NewLine

            content &= "</" & itemName & ">"

            Return content
        Catch ex As Exception
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the structure's X axis, which is a unit vector.
    ''' </summary>
    Public Function XAxis() As Vector3d
        Return Me.Plane.XAxis
    End Function

    ''' <summary>
    ''' Returns the structure's Y axis, which is a unit vector.
    ''' </summary>
    Public Function YAxis() As Vector3d
        Return Me.Plane.YAxis
    End Function

    ''' <summary>
    ''' Z axis of the structure, which is perpendicular to both the X and Y axes.
    ''' </summary>
    Public Function ZAxis() As Vector3d
        Return Me.Plane.ZAxis
    End Function


    ''' <summary>
    ''' Rhino's three-argument constructor unitizes the X direction and makes Y perpendicular to it
    ''' within the plane of both directions, so YAxis is the orthogonalized direction rather than
    ''' the stored one. A point equal to the origin gives an invalid zero-length line, and parallel
    ''' directions give an invalid plane; both cases return Plane.Unset.
    ''' </summary>
    Public Function Plane() As Plane
        Try
            Dim lineX As New Line(Me.Origin.Point3d, Me.XPoint.Point3d)
            If lineX.IsValid = False Then Exit Try

            Dim lineY As New Line(Me.Origin.Point3d, Me.YPoint.Point3d)
            If lineY.IsValid = False Then Exit Try

            Dim p3d As New Rhino.Geometry.Plane(_Origin.Point3d, lineX.Direction, lineY.Direction)
            If p3d.IsValid = False Then Exit Try

            Return p3d
        Catch ex As Exception
        End Try

        Return Rhino.Geometry.Plane.Unset
    End Function

    Public Function Normal() As Vector3d
        Return Plane.Normal
    End Function


    ''' <summary>
    ''' The coordinates of _XPoint and _YPoint are scaled as vectors from the world origin, and
    ''' _Origin takes no part; for example, XPoint (3,0,0) becomes (1,0,0). The Boolean from
    ''' Vector3d.Unitize is ignored, so a zero point stays zero and True is still returned.
    ''' </summary>
    Public Function Unitize() As Boolean
        Try
            Dim vect As New Vector3d(_XPoint.X, _XPoint.Y, _XPoint.Z)
            vect.Unitize()
            _XPoint = New XYZ(vect.X, vect.Y, vect.Z)

            vect = New Vector3d(_YPoint.X, _YPoint.Y, _YPoint.Z)
            vect.Unitize()
            _YPoint = New XYZ(vect.X, vect.Y, vect.Z)

            Return True
        Catch ex As Exception
        End Try

        Return False
    End Function

    ''' <summary>
    ''' The getter starts from the defaults and then marks all three points Unset, so both IsValid
    ''' and Plane() fail on the result.
    ''' </summary>
    Public Shared ReadOnly Property Unset() As exPlane
        Get
            Dim item As New exPlane
            item._Origin = XYZ.Unset
            item._XPoint = XYZ.Unset
            item._YPoint = XYZ.Unset
            Return item
        End Get
    End Property

    ''' <summary>
    ''' Each read builds a new instance, so callers can change the result without affecting later
    ''' reads.
    ''' </summary>
    Public Shared ReadOnly Property WorldXY() As exPlane
        Get
            Dim i As New XYZ(0, 0, 0)
            Dim x As New XYZ(1, 0, 0)
            Dim y As New XYZ(0, 1, 0)

            Return New exPlane(i, x, y)
        End Get
    End Property


    ''' <summary>
    ''' On any failure, including blank input, item is set to Nothing. The points are parsed
    ''' straight into item's properties, which VB writes back through the setters, so XPoint and
    ''' YPoint store copies.
    ''' </summary>
    Public Shared Function TryParse(ivString As String, ByRef item As exPlane) As Boolean
        Try
            If String.IsNullOrWhiteSpace(ivString) Then Exit Try

            item = New exPlane

            Dim element() As String = ivString.Split(Char.Parse("~"))
            If element Is Nothing Then Exit Try
            ' Three fields mean no name; a fourth field is taken as the name verbatim.
            If (element.Length = 3 Or
                element.Length = 4) = False Then Exit Try

            If XYZ.TryParse(element(0), item.Origin) = False Then Exit Try
            If XYZ.TryParse(element(1), item.XPoint) = False Then Exit Try
            If XYZ.TryParse(element(2), item.YPoint) = False Then Exit Try

            If element.Length = 4 Then
                item.Name = element(3)
            End If

            Return True
        Catch ex As Exception
        End Try

        item = Nothing
        Return False
    End Function

    ''' <summary>
    ''' Only a Version element with major number 7 is read. An unparseable version or any other
    ''' major falls out of the Select, returning False with item set to Nothing.
    ''' </summary>
    Public Shared Function ParseXML(ivXMLContent As String, ByRef item As exPlane) As Boolean
        Try
            Dim defaultValue As New exPlane
            item = New exPlane


            'Get Version from XML content
            Dim i As Integer = 0
            Dim elContent As String = torleRex.lib_XML.GetElement(i, "Version", ivXMLContent)

            Dim strVers As Version = Nothing
            If Version.TryParse(elContent, strVers) = False Then Exit Try

            Select Case strVers.Major
                Case 7
                    Dim elName As String

                    'Read Name
                    i = 0
                    elName = torleRex.lib_XML.GetElement(i, "Name", ivXMLContent)
                    item.Name = elName

                    'Read Origin
                    i = 0
                    elName = torleRex.lib_XML.GetElement(i, "Origin", ivXMLContent)
                    ' A point that fails to parse takes the InitializeMe default held by
                    ' defaultValue, so a missing element still yields a plane.
                    If XYZ.ParseXML(elName, item.Origin) = False Then item.Origin = defaultValue.Origin

                    'Read XPoint
                    i = 0
                    elName = torleRex.lib_XML.GetElement(i, "XPoint", ivXMLContent)
                    If XYZ.ParseXML(elName, item.XPoint) = False Then item.XPoint = defaultValue.XPoint

                    'Read YPoint
                    i = 0
                    elName = torleRex.lib_XML.GetElement(i, "YPoint", ivXMLContent)
                    If XYZ.ParseXML(elName, item.YPoint) = False Then item.YPoint = defaultValue.YPoint

                    Return True
            End Select
        Catch ex As Exception
        End Try

        item = Nothing
        Return False
    End Function


    Private Sub InitializeMe()
        ' These defaults form the world XY plane; every constructor and ParseXML's fallback start
        ' from them.
        On Error Resume Next

        _Name = ""
        _Origin = XYZ.Origin
        _XPoint = New XYZ(1, 0, 0)
        _YPoint = New XYZ(0, 1, 0)
    End Sub

End Class
