' Describes a box as an axis-aligned bounding box plus an origin plane and a destination plane,
' and produces the placed geometry on demand. Each constructor first resets all three fields to
' Unset through InitializeMe, then copies the supplied values into freshly built structures. Brep
' and Box both build the geometry from the bounding box in its own coordinates and then apply the
' plane-to-plane transform that maps OriginPlane onto DestinationPlane, so every field must be
' valid to get a result. IsValid checks the same three fields, so callers can test before asking
' for geometry.
Imports Rhino
Imports Rhino.Geometry
Public NotInheritable Class exBox : Implements IDisposable
    Private _disposed As Boolean = False
    ''' <summary>
    ''' Handle wrapping a zero pointer; it is released by the first explicit Dispose.
    ''' </summary>
    Private _handle As New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True)
    Public Sub New()
        Try
            InitializeMe()
            Return
        Catch ex As Exception
            'no error - if unset
        End Try
        ' Reached only when InitializeMe throws; the bounding box is forced to Unset so IsValid
        ' reports False.
        _BoundingBox = BoundingBox.Unset
    End Sub
    Public Sub New(ByVal item As exBox)
        Try
            'just lazy copy of all properties
            InitializeMe()
            ' A Nothing source keeps the Unset values set by InitializeMe, giving an object whose
            ' IsValid is False.
            If item IsNot Nothing Then
                With item.BoundingBox
                    _BoundingBox = New BoundingBox(.Min, .Max)
                End With
                With item.OriginPlane
                    ' The Plane constructor takes the origin and the X and Y axes and derives the
                    ' normal from those two axes.
                    _OriginPlane = New Plane(.Origin, .XAxis, .YAxis)
                End With
                With item.DestinationPlane
                    _DestinationPlane = New Plane(.Origin, .XAxis, .YAxis)
                End With
            End If
            Return
        Catch ex As Exception

        End Try
        _BoundingBox = BoundingBox.Unset
    End Sub
    Public Sub New(ByVal ivBoundingBox As BoundingBox, ivOriginPlane As Plane, ivDestinationPlane As Plane)
        Try
            InitializeMe()
            With ivBoundingBox
                _BoundingBox = New BoundingBox(.Min, .Max)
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
        _BoundingBox = BoundingBox.Unset
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Later calls skip the handle release because _disposed is already True; a call with disposing
    ''' False also skips it but still marks the object disposed.
    ''' </summary>
    Protected Sub Dispose(ByVal disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                Me._handle.Dispose()
            End If
        End If
        _disposed = True
    End Sub
    Private _BoundingBox As BoundingBox
    Public ReadOnly Property BoundingBox() As BoundingBox
        Get
            Return Me._BoundingBox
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
            If Me._BoundingBox.IsValid = False Then Return False
            If Me._OriginPlane.IsValid = False Then Return False
            If Me._DestinationPlane.IsValid = False Then Return False
            Return True
        Catch ex As Exception

        End Try
        Return False
    End Function
    Public Function Brep() As Brep
        Try
            ' PlaneToPlane maps OriginPlane onto DestinationPlane; an Unset plane gives an invalid
            ' transform, so Nothing is returned before any geometry is built.
            Dim mTransf As Transform = Rhino.Geometry.Transform.PlaneToPlane(_OriginPlane, _DestinationPlane)
            If mTransf.IsValid = False Then Return Nothing
            Dim mBoundingBox As BoundingBox = New BoundingBox(_BoundingBox.Min, _BoundingBox.Max)
            If mBoundingBox.IsValid = False Then Return Nothing
            Dim mBrep As Brep = mBoundingBox.ToBrep
            If mBrep Is Nothing Then Return Nothing
            ' The brep is built axis-aligned in origin coordinates and then moved; for example, a
            ' 0..1 cube with origin at world XY and a destination plane at (10,0,0) with the same
            ' axes ends up spanning 10..11 in X.
            mBrep.Transform(mTransf)
            Return mBrep
        Catch ex As Exception

        End Try
        Return Nothing
    End Function
    Public Function Box() As Box
        Try
            Dim mTransf As Transform = Rhino.Geometry.Transform.PlaneToPlane(_OriginPlane, _DestinationPlane)
            ' Box is a structure, so every failure returns Box.Unset rather than Nothing; callers
            ' test IsValid on the result.
            If mTransf.IsValid = False Then Return Rhino.Geometry.Box.Unset
            Dim mBoundingBox As BoundingBox = New BoundingBox(_BoundingBox.Min, _BoundingBox.Max)
            If mBoundingBox.IsValid = False Then Return Rhino.Geometry.Box.Unset
            Dim mBox As Box = New Box(mBoundingBox)
            If mBox.IsValid = False Then Return Rhino.Geometry.Box.Unset
            mBox.Transform(mTransf)
            Return mBox
        Catch ex As Exception

        End Try
        Return Rhino.Geometry.Box.Unset
    End Function
    Private Sub InitializeMe()
        On Error Resume Next
        _BoundingBox = BoundingBox.Unset
        _OriginPlane = Plane.Unset
        _DestinationPlane = Plane.Unset

    End Sub

End Class
