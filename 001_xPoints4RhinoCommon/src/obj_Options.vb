''' <summary>
''' Holds a description and a list of file extensions, read from application settings and written
''' back to them. The parameterless constructor loads the stored values and falls back to the
''' settings' default values when the stored description is blank or the stored list is empty.
''' Dispose writes the current values back before releasing the handle. The copy constructor gives
''' the new instance its own extension list.
''' </summary>
Public NotInheritable Class obj_Options
    Implements IDisposable

    Private _disposed As Boolean = False
    Private _handle As Microsoft.Win32.SafeHandles.SafeFileHandle =
                         New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True)

    Public Sub New()
        Try
            InitializeMe()
        Catch ex As Exception
        End Try
    End Sub

    Public Sub New(ByVal item As obj_Options)
        Try
            If item IsNot Nothing Then
                With item
                    _default = ._default
                    _Description = .Description
                    ' A fresh list is made so the copy never shares the source's list.
                    _Extensions = New List(Of String)
                    If .Extensions IsNot Nothing AndAlso .Extensions.Count > 0 Then _Extensions.AddRange(.Extensions)
                End With
            End If
        Catch ex As Exception
        End Try
    End Sub

#Region "Dispose"
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Save runs before the disposed check, so every Dispose call writes the settings again.
        Save()
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Sub Dispose(ByVal disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                _handle.Dispose()
            End If

            _disposed = True
        End If
    End Sub
#End Region

    Public Property Description As String

    Public Property Extensions As List(Of String)

    Public Function IsValid() As Boolean
        Try
            ' Exit Try skips to Return False; both a non-blank description and at least one
            ' extension are needed.
            If String.IsNullOrWhiteSpace(_Description) Then Exit Try
            If _Extensions Is Nothing OrElse _Extensions.Count = 0 Then Exit Try
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function

    Public Sub [Save]()
        On Error Resume Next
        With My.Settings
            .obj_Options_Description = _Description
            ' The stored collection is rebuilt each time, so extensions removed from the list
            ' don't stay in settings.
            .obj_Options_Extensions = New Specialized.StringCollection
            For ii_i As Integer = 0 To _Extensions.Count - 1
                .obj_Options_Extensions.Add(_Extensions(ii_i))
            Next
            .Save()
        End With
    End Sub

    Public Shared Function DefaultProperties() As obj_Options
        ' Passing Nothing to the copy constructor skips InitializeMe, which itself calls this
        ' method and would otherwise recurse.
        Dim row As New obj_Options(Nothing)
        Dim ls_val As String = CType(My.Settings.Properties("obj_Options_Description").DefaultValue, String)
        row.Description = ls_val
        row.Extensions = New List(Of String)
        Dim lo_val As Object = My.Settings.Properties("obj_Options_Extensions").DefaultValue
        Dim ls_ As String() = torleRex.lib_Convert.ToStringCollection(CStr(lo_val)).Cast(Of String).ToArray
        For i As Integer = 0 To ls_.Length - 1
            row.Extensions.Add(ls_(i))
        Next

        Return row
    End Function

    Private _default As obj_Options
    Private Sub InitializeMe()
        On Error Resume Next
        _default = obj_Options.DefaultProperties()

        _Description = My.Settings.obj_Options_Description
        If String.IsNullOrWhiteSpace(_Description) Then _Description = _default.Description
        _Extensions = New List(Of String)
        For ii_i As Integer = 0 To My.Settings.obj_Options_Extensions.Count - 1
            _Extensions.Add(My.Settings.obj_Options_Extensions(ii_i))
        Next
        ' The default instance's own list is assigned here, not a copy.
        If _Extensions.Count = 0 Then _Extensions = _default.Extensions
    End Sub
End Class
