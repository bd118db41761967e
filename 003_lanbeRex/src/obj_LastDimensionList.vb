' Holds an ordered list of obj_LastDimensions and converts it to and from a text form in which
' each item's own string is followed by "~". The constructors create the inner list, and the copy
' constructor builds a new obj_LastDimensions from each entry of the source. If construction
' throws, the list is left as Nothing, after which Item, Add, Count and Clear throw. Disposal
' releases an owned SafeFileHandle that wraps a zero pointer.
Imports Microsoft.Win32.SafeHandles
Public NotInheritable Class obj_LastDimensionList
    Implements IDisposable

    Private _disposed As Boolean = False
    Private _handle As SafeFileHandle

    Public Sub New()
        _handle = New SafeFileHandle(IntPtr.Zero, True)
        Try
            InitializeMe()
            Exit Sub
        Catch ex As Exception
        End Try
        _objlist = Nothing
    End Sub
    Public Sub New(ByVal item As obj_LastDimensionList)
        _handle = New SafeFileHandle(IntPtr.Zero, True)
        Try
            InitializeMe()
            If item IsNot Nothing Then
                For c As Integer = 0 To item.Count - 1
                    Dim lvCurveInfo As New obj_LastDimensions(item(c))
                    Add(lvCurveInfo)
                Next
            End If
            Exit Sub
        Catch ex As Exception
        End Try
        _objlist = Nothing
    End Sub

    Overrides Function ToString() As String
        Return ToString(cDefaultDecimalResolution)
    End Function
    ''' <summary>
    ''' An empty list returns Nothing rather than an empty string, because lvString starts as
    ''' Nothing and is never appended to; two items give "a~b~", with a trailing separator.
    ''' </summary>
    Overloads Function ToString(ByVal ivDecimalResolution As Integer) As String
        Try
            Dim lvString As String = Nothing
            For c As Integer = 0 To Count() - 1
                lvString &= Me(c).ToString(ivDecimalResolution) & "~"
            Next
            Return lvString
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Sub Dispose(ByVal disposing As Boolean)
        ' Calls after the first do nothing, so the handle is disposed only once.
        If _disposed Then Exit Sub
        If disposing Then
            _handle.Dispose()
        End If
        _disposed = True
    End Sub

#Region "Public Members"
    '*********************************************************
    'Data
    Function IsValid() As Boolean
        ' An empty list counts as valid; a missing list or any invalid item gives False.
        Try
            If _objlist Is Nothing Then Exit Try
            For c As Integer = 0 To _objlist.Count() - 1
                If _objlist(c).IsValid() = False Then Exit Try
            Next
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function
    Default Public Property Item(ByVal index As Integer) As obj_LastDimensions
        Get
            Return _objlist(index)
        End Get
        Set(ByVal value As obj_LastDimensions)
            _objlist(index) = value
        End Set
    End Property
    Sub Add(ByVal item_to_add As obj_LastDimensions)
        _objlist.Add(item_to_add)
    End Sub
    Overloads Function Count() As Integer
        Return _objlist.Count()
    End Function
    Overloads Sub Clear()
        _objlist.Clear()
    End Sub

    ''' <summary>
    ''' Empty or whitespace text, or an exception, sets item to Nothing and returns False. Otherwise
    ''' the text is split at each "~", and pieces that obj_LastDimensions.TryParse rejects are
    ''' skipped, so the result is True even when no piece parsed and the list is empty.
    ''' </summary>
    Overloads Shared Function TryParse(ByVal ivString As String, ByRef item As obj_LastDimensionList) As Boolean
        Try
            If String.IsNullOrWhiteSpace(ivString) Then Exit Try
            item = New obj_LastDimensionList
            Dim bits() As String = ivString.Split(Char.Parse("~"))
            If bits Is Nothing OrElse bits.Length = 0 Then Exit Try

            For c As Integer = 0 To bits.Length - 1
                Dim lvCurveBit As obj_LastDimensions = Nothing
                If obj_LastDimensions.TryParse(bits(c), lvCurveBit) Then
                    item.Add(lvCurveBit)
                End If
            Next
            Return True
        Catch ex As Exception
        End Try
        item = Nothing
        Return False
    End Function
#End Region

#Region "Private Members"
    '*********************************************************
    'Data
    Private _objlist As List(Of obj_LastDimensions)
    Private Sub InitializeMe()
        ' On Error Resume Next keeps InitializeMe from raising an error to the constructors.
        On Error Resume Next
        '*********************************************************
        'Data
        _objlist = New List(Of obj_LastDimensions)

    End Sub
#End Region
End Class
