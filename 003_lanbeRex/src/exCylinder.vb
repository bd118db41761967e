' Describes a cylinder together with an origin plane and a destination plane, and turns them into
' a placed, capped brep. Constructors reset every field to Unset through InitializeMe, then copy
' the given cylinder by center, radius and height and the planes by origin and axes. Brep rebuilds
' the cylinder, converts it with both caps and applies the plane-to-plane transform from
' OriginPlane to DestinationPlane. It returns Nothing at the first invalid step.
Imports Rhino
Imports Rhino.Geometry
Public NotInheritable Class exCylinder : Implements IDisposable

    Private _disposed As Boolean = False
    Private _handle As New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True)
    Public Sub New()
        Try
            InitializeMe()
            Return
        Catch ex As Exception
            'no error - if unset
        End Try
        _Cylinder = Cylinder.Unset
    End Sub
    Public Sub New(ByVal item As exCylinder)
        Try
            'just lazy copy of all properties
            InitializeMe()
            If item IsNot Nothing Then

                With item.Cylinder
                    ' New Circle(center, radius) lies parallel to the world XY plane, so the copy
                    ' keeps center, radius and height but not the source cylinder's axis
                    ' direction.
                    _Cylinder = New Cylinder(New Circle(.Center, .Radius), .TotalHeight)
                End With
                With item.OriginPlane
                    _OriginPlane = New Plane(.Origin, .XAxis, .YAxis)
                End With
                With item.DestinationPlane
                    _DestinationPlane = New Plane(.Origin, .XAxis, .YAxis)
                End With
            End If
            Return
        Catch ex As Exception

        End Try
        ' Reached only when a copy step throws; the cylinder is left Unset so IsValid is False.
        _Cylinder = Cylinder.Unset
    End Sub
    Public Sub New(ByVal ivCylinder As Cylinder, ivOriginPlane As Plane, ivDestinationPlane As Plane)
        Try
            InitializeMe()
            With ivCylinder
                _Cylinder = New Cylinder(New Circle(.Center, .Radius), .TotalHeight)
            End With
            With ivOriginPlane
                _OriginPlane = New Plane(.Origin, .XAxis, .YAxis)
            End With
            With ivDestinationPlane
                _DestinationPlane = New Plane(.Origin, .XAxis, .YAxis)
            End With
            Return
        Catch ex As Exception
        End Try
        _Cylinder = Cylinder.Unset
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Sub Dispose(ByVal disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                Me._handle.Dispose()
            End If
        End If
        _disposed = True
    End Sub
    Private _Cylinder As Cylinder
    Public ReadOnly Property Cylinder() As Cylinder
        Get
            Return Me._Cylinder
        End Get
    End Property
    Private _OriginPlane As Plane
    Public ReadOnly Property OriginPlane() As Plane
        Get
            Return Me._OriginPlane
        End Get
    End Property
    Private _DestinationPlane As Plane
    Public ReadOnly Property DestinationPlane() As Plane
        Get
            Return Me._DestinationPlane
        End Get
    End Property

    Public Function IsValid() As Boolean
        Try
            If Me._Cylinder.IsValid = False Then Return False
            If Me._OriginPlane.IsValid = False Then Return False
            If Me._DestinationPlane.IsValid = False Then Return False
            Return True
        Catch ex As Exception

        End Try
        Return False
    End Function
    Public Function Brep() As Brep
        Try
            ' An Unset origin or destination plane gives an invalid transform and stops here with
            ' Nothing.
            Dim mTransf As Transform = Rhino.Geometry.Transform.PlaneToPlane(_OriginPlane, _DestinationPlane)
            If mTransf.IsValid = False Then Return Nothing
            Dim mCylinder As Rhino.Geometry.Cylinder = New Cylinder(New Circle(_Cylinder.Center, _Cylinder.Radius), _Cylinder.Height2)
            If mCylinder.IsValid = False Then Return Nothing
            ' ToBrep(True, True) caps both ends, giving a closed solid; an invalid result is
            ' rejected before the transform is applied.
            Dim mBrep As Brep = mCylinder.ToBrep(True, True)
            If mBrep.IsValid = False Then Return Nothing
            mBrep.Transform(mTransf)
            Return mBrep
        Catch ex As Exception

        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Runs first in every constructor, so a failure partway through copying still leaves the
    ''' remaining fields Unset rather than at their default structure values.
    ''' </summary>
    Private Sub InitializeMe()
        On Error Resume Next
        _Cylinder = Cylinder.Unset
        _OriginPlane = Plane.Unset
        _DestinationPlane = Plane.Unset

    End Sub

End Class
