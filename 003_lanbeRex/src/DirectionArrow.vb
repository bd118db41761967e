' Holds an arrow as a Rhino point and a direction vector, which both constructors copy in by
' value. Each constructor first resets both fields to Unset through InitializeMe. Any exception
' during setup leaves the location Unset, so IsValid reports the failure. Dispose releases a
' placeholder handle once.
Option Explicit On


#Region "Namespaces"
Imports Rhino
Imports Rhino.Geometry
Imports Rhino.Input.Custom
Imports Rhino.Input
Imports Rhino.DocObjects
#End Region


<System.Serializable()>
Public NotInheritable Class DirectionArrow
    Implements IDisposable

    Private _disposed As Boolean = False
    ''' <summary>
    ''' The handle wraps a zero pointer and is left out of serialization; Dispose(True) is the only
    ''' place it is released.
    ''' </summary>
    <System.NonSerialized()>
    Dim _handle As New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True)

    Private _Location As Point3d
    Private _Direction As Vector3d


    ''' <summary>
    ''' Passing Nothing throws on item.Location; the exception is swallowed and both fields stay
    ''' Unset.
    ''' </summary>
    Public Sub New(item As DirectionArrow)
        Try
            InitializeMe()

            _Location = item.Location
            _Direction = item.Direction

            Return
        Catch ex As Exception
        End Try

        _Location = Point3d.Unset
    End Sub

    Public Sub New(ivLocation As Point3d,
                   ivDirection As Vector3d)
        Try
            InitializeMe()

            _Location = New Point3d(ivLocation)
            _Direction = New Vector3d(ivDirection)

            Return
        Catch ex As Exception
        End Try

        _Location = Point3d.Unset
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    Protected Sub Dispose(disposing As Boolean)
        ' This guard makes repeated Dispose calls harmless.
        If _disposed Then Return

        If disposing Then
            If _handle IsNot Nothing Then _handle.Dispose()
            ' Free any other managed objects here.
        End If

        ' Free any unmanaged objects here.
        _disposed = True
    End Sub


    Public Property Location() As Point3d
        Get
            Return _Location
        End Get
        Set(ByVal Value As Point3d)
            _Location = Value
        End Set
    End Property

    Public Property Direction() As Vector3d
        Get
            Return _Direction
        End Get
        Set(ByVal Value As Vector3d)
            _Direction = Value
        End Set
    End Property


    Public Function IsValid() As Boolean
        Try
            ' Exit Try jumps past the Catch to the final Return False, so either Unset field
            ' yields False.
            If _Location.IsValid = False Then Exit Try
            If _Direction.IsValid = False Then Exit Try

            Return True
        Catch ex As Exception
        End Try

        Return False
    End Function


    Private Sub InitializeMe()
        ' On Error Resume Next keeps the reset from raising; the constructors rely on both fields
        ' being Unset before they assign.
        On Error Resume Next

        _Location = Point3d.Unset
        _Direction = Vector3d.Unset
    End Sub

End Class
