' xUnit tests for the shared library, covering saved settings, XML round trips of import/export
' templates and their content sections, the validity rules of options and templates, plug-in
' loading and the Options and About dialogs. Each test class instance first calls LoadCommon, so
' MyPlugin and MyOptions are set up before any test body runs. Several tests write user settings
' and end with MySettings.Default.Reset(), so that later tests read the defaults again. The dialog
' tests work the WinForms controls directly, through PerformClick, with the AnswerDialog helper
' for modal dialogs and WaitFor for labels that are filled in asynchronously.
Imports System.Collections.Specialized
Imports Rhino
Imports Rhino.FileIO
Imports Rhino.PlugIns
Imports lanbeRex
Imports xPoints4Rhino_Common

Public Class CommonTests

    Public Sub New()
        LoadCommon()
    End Sub

    <Fact>
    Public Sub SavedSettingsAreWhatANewTemplateReads()
        ' Setting the fields and calling SaveSettings lets a second, freshly constructed template
        ' show that the constructor reads the saved values back.
        Dim lvTemplate As New cp_IOPoints()
        lvTemplate.Format = cp_IOPoints.eDataFormat.Explicit
        lvTemplate.DecimalSeparator = ","
        lvTemplate.UnitsCoordinates = UnitSystem.Inches
        lvTemplate.Transladation = New XYZ(1.5, -2, 3)
        lvTemplate.LayerNormals = "N"
        lvTemplate.SaveSettings()

        Dim lvRead As New cp_IOPoints()
        Assert.Equal(cp_IOPoints.eDataFormat.Explicit, lvRead.Format)
        Assert.Equal(",", lvRead.DecimalSeparator)
        Assert.Equal(UnitSystem.Inches, lvRead.UnitsCoordinates)
        Assert.True(lvRead.Transladation.Equals(New XYZ(1.5, -2, 3), 0.001))
        Assert.Equal("N", lvRead.LayerNormals)
        xPoints4Rhino_Common.My.MySettings.Default.Reset()
    End Sub

    <Fact>
    Public Sub TemplateRoundTripsThroughXML()
        Dim lvTemplate As New cp_IOPoints()
        lvTemplate.HeaderEnd = "END"
        lvTemplate.ColumnValues = New List(Of Integer) From {3, 2, 1, 4, 5, 6, 7}
        lvTemplate.Rotation3D = New XYZ(0, 0, 90)
        lvTemplate.Tolerance = 0.05

        Dim lvRead As cp_IOPoints = Nothing
        ' Besides the round trip, the last assertion shows that ParseXML returns False once the
        ' version element no longer starts with "1.", so text written for another major version is
        ' refused.
        Assert.True(cp_IOPoints.ParseXML(lvTemplate.ToXML(), lvRead))
        Assert.Equal("END", lvRead.HeaderEnd)
        Assert.Equal({3, 2, 1, 4, 5, 6, 7}, lvRead.ColumnValues)
        Assert.True(lvRead.Rotation3D.Equals(New XYZ(0, 0, 90), 0.001))
        Assert.Equal(0.05, lvRead.Tolerance, 6)
        Assert.Equal(lvTemplate.Content.ToXML(), lvRead.Content.ToXML())
        Assert.False(cp_IOPoints.ParseXML(lvTemplate.ToXML().Replace("<Version>1.", "<Version>2."), lvRead))
    End Sub

    <Fact>
    Public Sub ContentSectionsRoundTripAndNeedABodyWithLines()
        Dim lvHead As New obj_ContentItem() With {.Name = "Head", .Type = obj_ContentItem.eSectionType.Head}
        lvHead.OnCoordinate.Add("; [DATE(yyyy)]")
        Dim lvBody As New obj_ContentItem() With {.Name = "Points", .Type = obj_ContentItem.eSectionType.Body}
        Dim lvList As New obj_ContentList()
        lvList.Add(lvHead)
        lvList.Add(lvBody)
        ' A list holding only a head and a body whose lines are all empty is not valid. Adding one
        ' coordinate line to the body makes it valid, and removing the body makes it invalid
        ' again.
        Assert.False(lvList.IsValid())

        lvBody.OnCoordinate.Add("X[X] Y[Y] Z[Z]")
        lvBody.OnObjectEnd.Add("END")
        Assert.True(lvList.IsValid())
        Dim lvRead As obj_ContentList = Nothing
        Assert.True(obj_ContentList.ParseXML(lvList.ToXML(), lvRead))
        Assert.Equal(2, lvRead.Count)
        Assert.Equal(obj_ContentItem.eSectionType.Body, lvRead(1).Type)
        Assert.Equal({"X[X] Y[Y] Z[Z]"}, lvRead(1).OnCoordinate.Cast(Of String))
        Assert.Equal({"END"}, lvRead(1).OnObjectEnd.Cast(Of String))
        Assert.True(lvRead.IsValid())

        lvList.Remove(lvBody)
        Assert.False(lvList.IsValid())
    End Sub

    <Fact>
    Public Sub OptionsSaveAndNeedADescriptionAndExtensions()
        Dim lvOptions As New obj_Options()
        ' Options with nothing set are valid. Clearing the extensions of loaded options makes them
        ' invalid.
        Assert.True(lvOptions.IsValid())
        lvOptions.Description = "Points"
        lvOptions.Extensions = New List(Of String) From {"asc"}
        lvOptions.Save()
        Dim lvRead As New obj_Options()
        Assert.Equal("Points", lvRead.Description)
        Assert.Equal({"asc"}, lvRead.Extensions)

        lvRead.Extensions.Clear()
        Assert.False(lvRead.IsValid())
        xPoints4Rhino_Common.My.MySettings.Default.Reset()
    End Sub

    <Fact>
    Public Sub EmptySavedExtensionsFallBackToTheDefaultOnes()
        ' An empty extension list is saved, yet the loaded plug-in still offers the default
        ' "*.xyz; *.pts; *.txt" filter, so an empty saved list is replaced by the defaults.
        Dim lvOptions As New obj_Options() With {.Extensions = New List(Of String)}
        lvOptions.Save()
        Dim lvPlugIn As New xPoints4Rhino_Import.xPoints4RhinoPlugin()
        Dim lvError As String = Nothing
        Assert.Equal(LoadReturnCode.Success, lvPlugIn.Load(lvError))
        Assert.Equal({"ASCII XYZ Files (*.xyz; *.pts; *.txt)"}, lvPlugIn.GetFileTypes(New FileReadOptions()).Descriptions)
        xPoints4Rhino_Common.My.MySettings.Default.Reset()
    End Sub

    <Fact>
    Public Sub EachPlugInAnswersRhinoWithItsOwnProduct()
        Dim lvImport As New xPoints4Rhino_Import.xPoints4RhinoPlugin()
        Dim lvExport As New xPoints4Rhino_Export.xPoints4RhinoPlugin()
        Dim lvError As String = Nothing
        Assert.Equal(LoadReturnCode.Success, lvImport.Load(lvError))
        Assert.Equal(LoadReturnCode.Success, lvExport.Load(lvError))

        ' MyPlugin shows whichever plug-in last asked for file types. After the import plug-in
        ' does, its product name and its help and update URLs on the local test site apply. After
        ' the export plug-in does, its own name applies.
        lvImport.GetFileTypes(New FileReadOptions())
        Assert.Equal("xPoints4RhinoImport", MyPlugin.License.AppInfo.AssemblyInfo.ProductName)
        Assert.Equal("http://127.0.0.1:8765/xpoints4rhinoimport/1/help/", MyPlugin.AppInfo.RemoteVersionHelp())
        Assert.Equal("http://127.0.0.1:8765/xpoints4rhinoimport/1/files/updates/xpoints4rhinoimport1.xml", MyPlugin.AppInfo.RemoteVersionUpdateInfo())

        lvExport.GetFileTypes(New FileWriteOptions())
        Assert.Equal("xPoints4RhinoExport", MyPlugin.License.AppInfo.AssemblyInfo.ProductName)

        Dim lvProduct As String = Nothing
        ' Reading a file through the import plug-in opens the About dialog. The handler records
        ' the product while the dialog is open and waits until the licence label has left "Please
        ' wait..." before closing it, so the asynchronous licence check ends before the test goes
        ' on.
        AnswerDialog(Of wf_About)(Sub() lvImport.Read(Path.Combine(Path.GetTempPath(), "CommonTests.xyz"), 0, RhinoDoc.ActiveDoc, New FileReadOptions()),
                                  Sub(lvAbout)
                                      lvProduct = MyPlugin.License.AppInfo.AssemblyInfo.ProductName
                                      WaitFor(Function() lvAbout.lbLicenseInfo.Text <> "Please wait...")
                                      lvAbout.Close()
                                  End Sub)
        Assert.Equal("xPoints4RhinoImport", lvProduct)
    End Sub

    <Fact>
    Public Sub OptionsDialogEditsTheExtensions()
        Using lvForm As New wf_Options(MyPlugin, MyOptions)
            lvForm.Show()
            Assert.Equal("ASCII XYZ Files", lvForm.tbDescription.Text)
            Assert.Equal({"xyz", "pts", "txt"}, lvForm.lvExtensions.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))

            AnswerDialog(Of wf_Options_EditExtension)(Sub() lvForm.tsExtensions_Add.PerformClick(),
                                                      Sub(lvEdit)
                                                          ' A value containing "/" keeps OK disabled. "asc" is
                                                          ' accepted and appended after the three default
                                                          ' extensions.
                                                          lvEdit.tbExtension.Text = "a/b"
                                                          Assert.False(lvEdit.btOK.Enabled)
                                                          lvEdit.tbExtension.Text = "asc"
                                                          lvEdit.btOK.PerformClick()
                                                      End Sub)
            Assert.Equal({"xyz", "pts", "txt", "asc"}, lvForm.Data.Extensions)

            ' Deleting the selected first item removes "xyz". An empty description disables OK,
            ' while a non-empty one allows OK to close the dialog with DialogResult.OK.
            lvForm.lvExtensions.Items(0).Selected = True
            lvForm.tsExtensions_Delete.PerformClick()
            lvForm.tbDescription.Text = ""
            Assert.False(lvForm.btOK.Enabled)
            lvForm.tbDescription.Text = "Points"
            lvForm.btOK.PerformClick()
            Assert.Equal(DialogResult.OK, lvForm.DialogResult)
            Assert.Equal("Points", lvForm.Data.Description)
            Assert.Equal({"pts", "txt", "asc"}, lvForm.Data.Extensions)
        End Using
    End Sub

    <Fact>
    Public Sub OptionsDialogRestoresTheDefaults()
        Dim lvOptions As New obj_Options() With {.Description = "Points", .Extensions = New List(Of String) From {"asc"}}
        lvOptions.Save()
        ' The first session creates the data folder while loading.
        If MyPlugin.AppInfo.AppData.Exists Then MyPlugin.AppInfo.AppData.Delete(True)
        Dim lvNews As String = Path.Combine(LoadCommon().AppInfo.AppData.FullName, "Web", "news.html")
        File.WriteAllText(lvNews, "news")
        ' A fresh obj_Options already shows the saved "Points", since it reads the saved settings.
        ' Restore Defaults puts back the default description and extensions, and the Web folder
        ' still exists afterwards but no longer holds the news file.
        Using lvForm As New wf_Options(MyPlugin, New obj_Options())
            lvForm.Show()
            Assert.Equal("Points", lvForm.tbDescription.Text)
            lvForm.btRestoreDefaults.PerformClick()
            Assert.Equal("ASCII XYZ Files", lvForm.tbDescription.Text)
            Assert.Equal({"xyz", "pts", "txt"}, lvForm.Data.Extensions)
            Assert.True(MyPlugin.AppInfo.AppData.GetDirectories("Web").Any())
            Assert.False(File.Exists(lvNews))
        End Using
    End Sub

    <Fact>
    Public Sub AboutShowsTheVersionAndTheMissingLicenceAndClosesOnClick()
        Using lvForm As New wf_About(MyPlugin)
            lvForm.Show()
            Assert.True(WaitFor(Function() lvForm.lbLicenseInfo.Text <> "Please wait..."))
            Assert.Equal("Version " & GetType(xPoints4Rhino_Import.xPoints4RhinoPlugin).Assembly.GetName().Version.ToString(), lvForm.lbAppVersion.Text)
            Assert.Equal("Unable to validate local clock", lvForm.lbLicenseInfo.Text)
            Assert.True(lvForm.btBuyLicense.Visible)

            ' OnMouseDown is protected on Control, so it is called through reflection to fake a
            ' left click on the logo. The form then counts as closed if it is disposed or no
            ' longer visible.
            GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(lvForm.pbLogo, {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
            Assert.True(lvForm.IsDisposed OrElse Not lvForm.Visible)
        End Using
    End Sub

End Class
