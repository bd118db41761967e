' Pairs a list of XYZIJKD points with a Rhino curve. Both constructors start from an empty list
' and no curve, then add what they are given and keep a duplicate of the curve so the caller's
' curve is not shared. If anything throws, the list is set to Nothing so IsValid reports False.
Option Explicit On


#Region "Namespaces"
Imports Rhino
Imports Rhino.Geometry
Imports Rhino.Input.Custom
Imports Rhino.Input
Imports Rhino.DocObjects
#End Region


<System.Serializable()>
Public NotInheritable Class exSpline
    Implements IDisposable

    Private _disposed As Boolean = False
    Dim _handle As New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True)

    Private _Points As List(Of XYZIJKD)
    Private _Curve As Rhino.Geometry.Curve


    ''' <summary>
    ''' The copy constructor needs item.Curve to be set: a Nothing curve throws on DuplicateCurve
    ''' and leaves the list Nothing.
    ''' </summary>
    Public Sub New(item As exSpline)
        Try
            InitializeMe()

            If item IsNot Nothing Then
                _Points.AddRange(item.Points)
                _Curve = item.Curve.DuplicateCurve
            End If

            Return
        Catch ex As Exception
        End Try

        _Points = Nothing
    End Sub

    Public Sub New(ivPoints As List(Of XYZIJKD),
                   ivCurve As Rhino.Geometry.Curve)
        Try
            InitializeMe()

            If ivPoints IsNot Nothing AndAlso
                ivPoints.Count > 0 Then
                _Points.AddRange(ivPoints)
            End If

            ' A missing or invalid curve is skipped and the curve stays Nothing, which IsValid
            ' rejects.
            If ivCurve IsNot Nothing Then
                If ivCurve.IsValid Then
                    _Curve = ivCurve.DuplicateCurve
                End If
            End If

            Return
        Catch ex As Exception
        End Try

        _Points = Nothing
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    Protected Sub Dispose(disposing As Boolean)
        If _disposed Then Return

        If disposing Then
            _handle.Dispose()
            ' Free any other managed objects here.
        End If

        ' Free any unmanaged objects here.
        _disposed = True
    End Sub


    ''' <summary>
    ''' The getter returns the live list, so a caller adding to it changes this spline directly.
    ''' </summary>
    Public Property Points() As List(Of XYZIJKD)
        Get
            Return _Points
        End Get
        Set(ByVal Value As List(Of XYZIJKD))
            _Points = Value
        End Set
    End Property

    Public Property Curve() As Rhino.Geometry.Curve
        Get
            Return _Curve
        End Get
        Set(ByVal Value As Rhino.Geometry.Curve)
            _Curve = Value
        End Set
    End Property


    ''' <summary>
    ''' An empty point list passes; only a Nothing list, an invalid point, or a missing or invalid
    ''' curve fails.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            If _Points Is Nothing Then Return False
            For i As Integer = 0 To _Points.Count - 1
                If _Points(i).IsValid = False Then Return False
            Next i

            If _Curve Is Nothing Then Exit Try
            If _Curve.IsValid = False Then Exit Try

            Return True
        Catch ex As Exception
        End Try

        Return False
    End Function


    Private Sub InitializeMe()
        On Error Resume Next

        _Points = New List(Of XYZIJKD)
        _Curve = Nothing
    End Sub

End Class
