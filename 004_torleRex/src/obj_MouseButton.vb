' Classifies a mouse click from timing. SetClickStart is called on press and SetClickEnd on
' release, after which ClickType reports the result. Both thresholds come from the system
' double-click time.
Imports Microsoft.Win32.SafeHandles
Imports System.Windows.Forms
Public NotInheritable Class obj_MouseButton
    Implements IDisposable

    Private _ClickStart, _ClickEnd, _LastClickEnd As Date
    Public Enum eClickType
        Unset
        Normal
        DoubleClick
        LongClick
    End Enum

#Region "Standard functions"

#End Region

#Region "IDisposable Support"
    Private _disposed As Boolean = False
    Private _handle As SafeFileHandle = New SafeFileHandle(IntPtr.Zero, True)

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Sub Dispose(disposing As Boolean)
        If Not Me._disposed Then
            If disposing Then
                Me._handle.Dispose()
            End If

            Me._disposed = True
        End If
    End Sub
#End Region

    Public Sub New()
        _ClickType = eClickType.Unset

    End Sub

    Public Sub SetClickStart()
        _ClickStart = Now
        _ClickEnd = Nothing
        _ClickType = eClickType.Unset
    End Sub
    Public Sub SetClickEnd()
        _ClickEnd = Now
        ' A press held for at least the double-click time is a long click. Otherwise a release
        ' within that time of the previous release is a double click: with 500 ms, a 120 ms press
        ' ending 300 ms after the last release counts as DoubleClick.
        If _ClickEnd.Subtract(_ClickStart).TotalMilliseconds >= SystemInformation.DoubleClickTime Then
            _ClickType = eClickType.LongClick
        Else
            If _ClickEnd.Subtract(_LastClickEnd).TotalMilliseconds <= SystemInformation.DoubleClickTime Then
                _ClickType = eClickType.DoubleClick
            Else
                _ClickType = eClickType.Normal
            End If
        End If

        ' This is updated after every release, long clicks included. Before the first release it
        ' holds the default date, so the first click is Normal.
        _LastClickEnd = Now
    End Sub
    Private _ClickType As eClickType
    Public ReadOnly Property ClickType As eClickType
        Get
            Return _ClickType
        End Get
    End Property

#Region "Properties"

#End Region


End Class
