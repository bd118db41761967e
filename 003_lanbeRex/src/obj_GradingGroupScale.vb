' Describes how a grading group is scaled: a scale kind plus a user factor that defaults to 1.0.
' Each constructor resets to Unset and 1.0 before copying another instance or applying its
' arguments, and falls back to Unset if anything throws. IsValid is what the group item uses to
' decide whether a scale is kept.
Imports System
Imports System.Runtime.InteropServices
Imports Microsoft.Win32.SafeHandles
Public NotInheritable Class obj_GradingGroupScale
    Implements IDisposable

    ' Flag: Has Dispose already been called?
    Dim _disposed As Boolean = False

    ' Smart pointer.
    Dim _handle As New SafeFileHandle(IntPtr.Zero, True)

    Public Enum eScaleType
        Unset
        User
        AverageXY
    End Enum

    'Grading Object
    Private _ScaleType As eScaleType = eScaleType.Unset
    Private _UserScale As Double = 1.0

    'Others
    Public Sub New()
        Try
            InitializeMe()
        Catch ex As Exception
            _ScaleType = eScaleType.Unset
        End Try
    End Sub
    Public Sub New(ByVal item As obj_GradingGroupScale)
        Try
            InitializeMe()

            If item IsNot Nothing Then
                _ScaleType = item.ScaleType
                _UserScale = item.UserScale
            End If

        Catch ex As Exception
            _ScaleType = eScaleType.Unset
        End Try
    End Sub
    ''' <summary>
    ''' The factor is stored whatever the kind, so it is also present and checked for AverageXY.
    ''' </summary>
    Public Sub New(ByVal ivScaleType As eScaleType, Optional ByVal optUserScale As Double = 1.0)
        Try
            InitializeMe()

            _ScaleType = ivScaleType
            _UserScale = optUserScale
        Catch ex As Exception
            _ScaleType = eScaleType.Unset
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
    Public Property ScaleType() As eScaleType
        Get
            Return _ScaleType
        End Get
        Set(value As eScaleType)
            _ScaleType = value
        End Set
    End Property
    Public Property UserScale() As Double
        Get
            Return _UserScale
        End Get
        Set(value As Double)
            _UserScale = value
        End Set
    End Property
    ''' <summary>
    ''' Valid only when a kind other than Unset is set and the factor is positive. AverageXY
    ''' therefore still needs a positive UserScale, which the 1.0 default satisfies; a zero or
    ''' negative factor makes any kind invalid.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            If _ScaleType = eScaleType.Unset Then Exit Try
            If _UserScale <= 0.0 Then Exit Try

            Return True
        Catch ex As Exception
        End Try

        Return False
    End Function
    Private Sub InitializeMe()

        On Error Resume Next

        _ScaleType = eScaleType.Unset
        _UserScale = 1.0
    End Sub

End Class
