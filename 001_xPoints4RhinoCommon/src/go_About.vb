''' <summary>
''' Shows the About box with the licence information of a plug-in.
''' </summary>
Public Module go_About

    ''' <summary>
    ''' Opens wf_About for the plug-in and waits until it is closed.
    ''' </summary>
    Public Sub ShowLicenseInfo(ByVal ivPlugIn As obj_PlugIn)
        Using lvForm As New wf_About(ivPlugIn)
            lvForm.ShowDialog()
        End Using
    End Sub

End Module
