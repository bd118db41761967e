' Represents one graded group: a named list of Rhino objects, an origin point and a scale setting,
' with a validity check over all four. Every constructor first resets through InitializeMe, giving
' an empty list, no name, an Unset scale and an Unset origin. A constructor that throws leaves the
' object list Nothing, which IsValid rejects.
Imports System
Imports Microsoft.Win32.SafeHandles
Public NotInheritable Class obj_GradingGroupItem
    Implements IDisposable

    ' Flag: Has Dispose already been called?
    Dim _disposed As Boolean = False

    ' Smart pointer.
    Dim _handle As New SafeFileHandle(IntPtr.Zero, True)

    'Grading Object
    Private _Objects As List(Of Rhino.DocObjects.RhinoObject)
    Private _Name As String
    Private _ScaleType As obj_GradingGroupScale
    Private _Origin As Rhino.Geometry.Point3d

    'Others
    Public Sub New()
        Try
            InitializeMe()
        Catch ex As Exception
            _Objects = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Name, origin and scale are copied, but the object list is taken by reference. Both items
    ''' therefore share one list, and a change made through either shows in both.
    ''' </summary>
    Public Sub New(ByVal item As obj_GradingGroupItem)
        Try
            InitializeMe()

            If item IsNot Nothing Then
                _Name = item.Name
                _Objects = item.Objects
                _Origin = New Rhino.Geometry.Point3d(item.Origin)

                ' An invalid source scale is not copied, so the default Unset scale remains and
                ' the copy fails IsValid.
                If item.ScaleType IsNot Nothing AndAlso item.ScaleType.IsValid Then
                    _ScaleType = New obj_GradingGroupScale(item.ScaleType)
                End If
            End If
        Catch ex As Exception
            _Objects = Nothing
        End Try
    End Sub
    Public Sub New(ByVal ivName As String,
                   ByVal ivObjects As List(Of Rhino.DocObjects.RhinoObject),
                   ByVal ivOrigin As Rhino.Geometry.Point3d,
                   ByVal ivScaleType As obj_GradingGroupScale)
        Try
            InitializeMe()

            _Name = ivName
            ' The given objects are copied into this item's own list. A Nothing argument throws,
            ' leaving Objects Nothing.
            _Objects.AddRange(ivObjects)
            _Origin = New Rhino.Geometry.Point3d(ivOrigin)

            If ivScaleType IsNot Nothing AndAlso ivScaleType.IsValid Then
                _ScaleType = New obj_GradingGroupScale(ivScaleType)
            End If
        Catch ex As Exception
            _Objects = Nothing
        End Try
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Dispose of unmanaged resources.
        Dispose(True)

        ' Suppress finalization.
        GC.SuppressFinalize(Me)
    End Sub
    Protected Sub Dispose(disposing As Boolean)

        If _disposed Then
            Exit Sub
        End If

        If disposing Then
            _handle.Dispose()
            ' Free any other managed objects here.
        End If

        ' Free any unmanaged objects here.
        _disposed = True
    End Sub
    Public Property Objects() As List(Of Rhino.DocObjects.RhinoObject)
        Get
            Return _Objects
        End Get
        Set(value As List(Of Rhino.DocObjects.RhinoObject))
            _Objects = value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property
    Public Property ScaleType() As obj_GradingGroupScale
        Get
            Return _ScaleType
        End Get
        Set(value As obj_GradingGroupScale)
            _ScaleType = value
        End Set
    End Property
    Public Property Origin() As Rhino.Geometry.Point3d
        Get
            Return _Origin
        End Get
        Set(value As Rhino.Geometry.Point3d)
            _Origin = value
        End Set
    End Property
    ''' <summary>
    ''' Requires at least one object, a non-blank name, a valid scale and a valid origin. A Nothing
    ''' ScaleType throws inside the Try and yields False.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            If _Objects Is Nothing OrElse _Objects.Count = 0 Then Exit Try
            If String.IsNullOrWhiteSpace(_Name) Then Exit Try
            If Not _ScaleType.IsValid Then Exit Try
            If Not _Origin.IsValid Then Exit Try

            Return True
        Catch ex As Exception
        End Try

        Return False
    End Function
    Private Sub InitializeMe()

        On Error Resume Next

        _Objects = New List(Of Rhino.DocObjects.RhinoObject)
        _Name = Nothing
        _ScaleType = New obj_GradingGroupScale
        _Origin = Rhino.Geometry.Point3d.Unset
    End Sub

End Class
