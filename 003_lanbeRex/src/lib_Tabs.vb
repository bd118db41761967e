Imports System.Windows.Forms

Imports Rhino




Public NotInheritable Class lib_Tabs


#Region " GENERIC Functions"

    ''' <summary>
    ''' Click on a [TAB] button that runs a script
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="ivCmds"></param>
    ''' <returns>NULL for PASSED else a message error string</returns>
    ''' <remarks></remarks>
    Public Shared Function ScriptFromTab(ByVal sender As Object, ByVal ivCmds As System.Collections.Generic.List(Of String)) As String

        ' sender must be a ToolStripItem. Otherwise the cast throws and its message is returned
        ' instead of Nothing.
        Try

            ' -> RUNSCRIPT ansewers TRUE if a Script was able to run and false otherwise


            ' Treat the button like a toolbar or menu item
            Dim lToolstripItem As ToolStripItem = DirectCast(sender, ToolStripItem)

            '[1] Disable the owning ToolStrip
            lToolstripItem.Owner.Enabled = False

            '[2] Set focus to MAIN VIEWPORT window ::
            ' set the focus to the Main Rhino window
            ' meaning the LOSS of focus from the Tab to avoid any conflicts for FORMS to update GEOMETRY INFOS
            Rhino.RhinoApp.SetFocusToMainWindow()

            '[3] Enable the   owning ToolStrip
            lToolstripItem.Owner.Enabled = True

            '[4] Run each Command strinf - like a Rhino Macro
            For ix As Integer = 0 To ivCmds.Count - 1
                ' Commands run in list order. RunScript's result is ignored, so a failed command
                ' does not stop the ones after it.
                Rhino.RhinoApp.RunScript(ivCmds(ix), False)
            Next

            Return Nothing

        Catch ex As Exception
            Return ex.Message
        End Try

    End Function

#End Region


End Class
