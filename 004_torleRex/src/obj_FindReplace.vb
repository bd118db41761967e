''' <summary>
''' One find/replace pair for lib_IO.FindAndReplace.
''' </summary>
Public NotInheritable Class obj_FindReplace

    Public Property Find As String
    Public Property Replace As String

    Public Sub New(ByVal ivFind As String, ByVal ivReplace As String)
        Find = ivFind
        Replace = ivReplace
    End Sub

End Class
