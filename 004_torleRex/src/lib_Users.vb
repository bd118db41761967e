Imports System.Security.Principal

''' <summary>
''' Account of the running user.
''' </summary>
Public NotInheritable Class lib_Users

    ''' <summary>
    ''' True when the process runs with administrator rights; False when that can't be told.
    ''' </summary>
    Public Shared Function IsAdmin() As Boolean
        Try
            Using lvIdentity As WindowsIdentity = WindowsIdentity.GetCurrent()
                Return New WindowsPrincipal(lvIdentity).IsInRole(WindowsBuiltInRole.Administrator)
            End Using
        Catch ex As Exception
        End Try
        Return False
    End Function

End Class
