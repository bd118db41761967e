''' <summary>
''' Holds the global options and plugin objects, both Nothing at first, and polls the Win32
''' GetAsyncKeyState call for the Escape key (virtual key 27). EscPressed returns True only if the
''' key reads as down at first and stays down through three more checks taken 10 ms apart. It
''' returns False in every other case, including any exception.
''' </summary>
Public Module _Declares

    '  =============================================================================
    '   GLOBAL OBJECTS

    Public MyOptions As obj_Options = Nothing
    Public MyPlugin As obj_PlugIn = Nothing

    '  =============================================================================
    '   API
    Private Declare Function GetAsyncKeyState Lib "user32.dll" (vKey As Integer) As Short

    '  =============================================================================
    '   FUNCTIONS for ESCAPE

    Public Function EscPressed() As Boolean
        Try
            If GetAsyncKeyState(27) Then
                For i As Integer = 0 To 2
                    If GetAsyncKeyState(27) = 0 Then Exit Try
                    System.Threading.Thread.Sleep(10)
                Next
                Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function
End Module
