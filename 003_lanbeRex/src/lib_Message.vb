''' <summary>
''' Error reports of the helpers. They are called from loops, so an error becomes a line on the
''' command line, not a dialog.
''' </summary>
Public NotInheritable Class lib_Message

    Public Shared Sub ErrMsgBox(ByVal ivException As Exception)
        Rhino.RhinoApp.WriteLine(ivException.Message)
    End Sub

End Class
