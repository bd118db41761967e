' Opens the export options dialog through the plug-in's ShowOptionsDialog, adds a section in the
' edit-section dialog, moves it, changes the decimal resolution and confirms with OK, then reads a
' new cp_IOPoints to see what was saved. The constructor loads the common part before each test,
' and the test resets the common settings at its end so the saved sections don't reach other
' tests.
Imports xPoints4Rhino_Common
Imports xPoints4Rhino_Export

Public Class ExportDialogTests

    Public Sub New()
        LoadCommon()
    End Sub

    <Fact>
    Public Sub ExportOptionsDialogAddsASectionAndOKSavesTheSettings()
        Dim lvPlugIn As New xPoints4RhinoPlugin()
        Dim lvError As String = Nothing
        Assert.Equal(Rhino.PlugIns.LoadReturnCode.Success, lvPlugIn.Load(lvError))
        AnswerDialog(Of wf_ExportPoints)(Sub() lvPlugIn.ShowOptionsDialog(IntPtr.Zero, "", "xyz"),
                                         Sub(lvForm)
                                             ' The saved defaults give one section named
                                             ' Coordinates and the magnet layer Magnet.
                                             Assert.Equal({"Coordinates"}, lvForm.lvContent.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
                                             Assert.Equal("Magnet", lvForm.tbLayerMagnet.Text)

                                             AnswerDialog(Of wf_ExportPoints_EditSection)(Sub() lvForm.tsContent_Add.PerformClick(),
                                                                                          Sub(lvEdit)
                                                                                              lvEdit.tbName.Text = "Head"
                                                                                              lvEdit.tbOnCoordinate.Text = "; [DATE(yyyy)]"
                                                                                              lvEdit.btOK.PerformClick()
                                                                                          End Sub)
                                             ' The new section is appended after Coordinates; the
                                             ' Up click then puts it first, as the saved order
                                             ' read below shows.
                                             Assert.Equal({"Coordinates", "Head"}, Enumerable.Range(0, lvForm.Data.Content.Count).Select(Function(i) lvForm.Data.Content(i).Name))
                                             lvForm.tsContent_Up.PerformClick()
                                             lvForm.numDecimalResolution.Value = 5
                                             lvForm.btOK.PerformClick()
                                         End Sub)

        ' A new cp_IOPoints reads the saved settings, so these checks pass only if OK stored the
        ' order, the coordinate line and the resolution.
        Dim lvRead As New cp_IOPoints()
        Assert.Equal({"Head", "Coordinates"}, Enumerable.Range(0, lvRead.Content.Count).Select(Function(i) lvRead.Content(i).Name))
        Assert.Equal({"; [DATE(yyyy)]"}, lvRead.Content(0).OnCoordinate.Cast(Of String))
        Assert.Equal(5, lvRead.DecimalResolution)
        xPoints4Rhino_Common.My.MySettings.Default.Reset()
    End Sub

End Class
