''' <summary>
''' Small general helpers.
''' </summary>
Public NotInheritable Class lib_Util

    Private Shared ReadOnly _Random As New Random()

    ''' <summary>
    ''' An opaque colour with random red, green and blue.
    ''' </summary>
    Public Shared Function RandomColor() As Color
        SyncLock _Random
            Return Color.FromArgb(_Random.Next(256), _Random.Next(256), _Random.Next(256))
        End SyncLock
    End Function

End Class
