' Opens a subkey below a given root and returns its subkey names, its value names or one value as
' text. Each call opens its own key and disposes it before returning, so no key stays open between
' calls. Any exception is swallowed, so callers only see Nothing.
Imports Microsoft.Win32

''' <summary>
''' Reads keys and values below a registry root. Each function returns Nothing when the key is
''' missing or can't be read.
''' </summary>
Public NotInheritable Class lib_Registry

    Public Shared Function ListSubKeys(ByVal ivRoot As RegistryKey, ByVal ivKey As String) As List(Of String)
        Try
            Using lvKey As RegistryKey = ivRoot.OpenSubKey(ivKey)
                If lvKey IsNot Nothing Then Return lvKey.GetSubKeyNames().ToList()
            End Using
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Public Shared Function ListValues(ByVal ivRoot As RegistryKey, ByVal ivKey As String) As List(Of String)
        Try
            Using lvKey As RegistryKey = ivRoot.OpenSubKey(ivKey)
                If lvKey IsNot Nothing Then Return lvKey.GetValueNames().ToList()
            End Using
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Public Shared Function GetValue(ByVal ivRoot As RegistryKey, ByVal ivKey As String, ByVal ivName As String) As String
        Try
            Using lvKey As RegistryKey = ivRoot.OpenSubKey(ivKey)
                If lvKey IsNot Nothing Then
                    Dim lvValue As Object = lvKey.GetValue(ivName)
                    ' A missing value name also gives Nothing, the same as a missing key, and a
                    ' value that exists is turned into text with ToString.
                    If lvValue IsNot Nothing Then Return lvValue.ToString
                End If
            End Using
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

End Class
