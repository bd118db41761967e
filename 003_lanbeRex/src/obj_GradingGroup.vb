' Holds an ordered collection of grading group items, with indexed access, validation and unique
' default names. Both constructors call InitializeMe first; if construction throws, the list stays
' Nothing. After that, Count, Add and the indexer throw and IsValid returns False. The copy
' constructor rebuilds each source item through the item copy constructor.
Imports System
Imports System.ComponentModel
Imports Microsoft.Win32.SafeHandles
Public NotInheritable Class obj_GradingGroup
    Implements IDisposable

    ' Flag: Has Dispose already been called?
    Dim _disposed As Boolean = False

    ' Smart pointer.
    Dim _handle As New SafeFileHandle(IntPtr.Zero, True)
    Private _objlist As List(Of obj_GradingGroupItem)

    'Others
    Public Sub New()
        Try
            InitializeMe()
        Catch ex As Exception
            _objlist = Nothing
        End Try
    End Sub
    Public Sub New(ByVal item As obj_GradingGroup)
        Try
            InitializeMe()

            If item IsNot Nothing Then
                For x As Integer = 0 To item.Count - 1
                    Dim xtmpItem As New obj_GradingGroupItem(item(x))
                    Me.Add(xtmpItem)
                Next
            End If

        Catch ex As Exception
            _objlist = Nothing
        End Try
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Dispose of unmanaged resources.
        Dispose(True)

        ' Suppress finalization.
        GC.SuppressFinalize(Me)
    End Sub
    Protected Sub Dispose(disposing As Boolean)

        ' Repeated Dispose calls return here, so the handle is disposed only once.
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
    Default Public Property Item(index As Integer) As obj_GradingGroupItem
        Get
            ' Out-of-range reads return Nothing instead of throwing.
            If index < 0 Or index > _objlist.Count() - 1 Then
                Return Nothing
            Else
                Return _objlist(index)
            End If
        End Get
        Set(value As obj_GradingGroupItem)
            _objlist(index) = value
        End Set
    End Property
    Public ReadOnly Property Count() As Integer
        Get
            Return _objlist.Count
        End Get
    End Property
    Public Function IsValid() As Boolean
        Try
            If _objlist Is Nothing Then Exit Try

            ' Every item must be valid; an empty collection counts as valid.
            For x As Integer = 0 To _objlist.Count - 1
                If Not _objlist(x).IsValid Then Exit Try
            Next

            Return True
        Catch ex As Exception
        End Try

        Return False
    End Function
    Public Sub Add(ByVal item As obj_GradingGroupItem)
        _objlist.Add(item)
    End Sub
    Public Sub AddRange(ByVal collection As obj_GradingGroup)
        For X As Integer = 0 To collection.Count - 1
            Me.Add(collection(X))
        Next
    End Sub
    Public Sub AddRange(ByVal collection As List(Of obj_GradingGroupItem))
        For X As Integer = 0 To collection.Count - 1
            Me.Add(collection(X))
        Next
    End Sub
    Public Sub Clear()
        _objlist.Clear()
    End Sub
    Public Sub Remove(ByVal item As obj_GradingGroupItem)
        _objlist.Remove(item)
    End Sub
    Public Function GetName() As String
        Try
            Return GetName("Group")
        Catch ex As Exception

        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the base name plus " #" and the smallest positive number no item name already uses,
    ''' compared case-insensitively. Example: with items "Group #1" and "group #2", GetName()
    ''' returns "Group #3".
    ''' </summary>
    Public Function GetName(ByVal ivvBaseName As String) As String
        Try
            Dim x As Integer = 0
            Do
                x += 1
                For t As Integer = 0 To _objlist.Count - 1
                    ' A match abandons this candidate number and restarts the outer loop with the
                    ' next one.
                    If _objlist(t).Name.ToUpper = (ivvBaseName & " #" & x.ToString).ToUpper Then Continue Do
                Next
                Exit Do
            Loop

            Return ivvBaseName & " #" & x.ToString
        Catch ex As Exception
        End Try

        Return Nothing
    End Function
    Private Sub InitializeMe()

        On Error Resume Next

        _objlist = New List(Of obj_GradingGroupItem)
    End Sub

End Class
