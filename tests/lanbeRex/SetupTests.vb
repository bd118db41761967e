' Covers setup and environment pieces: the system-requirement version check, a dockbar whose panel
' opens only once the application has initialised, the arm device with no driver, and grading
' setups built from document objects or from text. The grading-setup tests create and delete a
' temp file for the NC settings. NCText builds the apostrophe-separated NC settings text around a
' given file path.
Imports Rhino
Imports Rhino.Geometry
Imports Rhino.UI
Imports lanbeRex

Public Class SetupTests

    <Fact>
    Public Sub RequirementsAskTheSameMajorAndAtLeastTheMinor()
        ' The running version must share the major and reach the requested minor. These cases pass
        ' up to 7.5.9 and fail at 7.6, at a different major, or with Nothing.
        Assert.True(New obj_SystemRequirements(New Version(7, 4)).IsValid())
        Assert.True(New obj_SystemRequirements(New Version(7, 5, 9)).IsValid())
        Assert.False(New obj_SystemRequirements(New Version(7, 6)).IsValid())
        Assert.False(New obj_SystemRequirements(New Version(6, 0)).IsValid())
        Assert.False(New obj_SystemRequirements(CType(Nothing, Version)).IsValid())
    End Sub

    <Fact>
    Public Sub DockbarOpensItsPanelOnceRhinoHasStarted()
        ' A fresh Guid, so this panel cannot already be open.
        Dim lvPanel As Guid = Guid.NewGuid()
        Panels.OpenPanel(PanelIds.Materials)
        Using lvDockbar As New obj_Dockbar(Nothing, lvPanel, obj_Dockbar.ePanelMode.Sibling, GetType(UserControl), "Last", Nothing)
            Assert.False(Panels.IsPanelVisible(lvPanel))
            ' The panel is expected to appear only after Initialized is raised, not when the
            ' dockbar is constructed.
            RhinoApp.RaiseInitialized()
            Assert.True(Panels.IsPanelVisible(lvPanel))
        End Using
    End Sub

    <Fact>
    Public Sub ArmWithoutItsDriverStaysDisconnected()
        Dim lvChanges As New List(Of eConnection)
        Using lvArm As New obj_ARMDevice()
            AddHandler lvArm.OnConnectionChanged, Sub(c) lvChanges.Add(c)
            ' With a zero handle, the device is expected to stay Disconnected with an empty serial
            ' number.
            lvArm.Connect(IntPtr.Zero)
            Assert.Equal(eConnection.Disconnected, lvArm.Connection)
            Assert.Equal("", lvArm.SerialNumber)
        End Using
        ' At least one change event fired, and every one reported Disconnected.
        Assert.NotEmpty(lvChanges)
        Assert.All(lvChanges, Sub(c) Assert.Equal(eConnection.Disconnected, c))
        ' ListTipProfiles is expected to return only "Default" and to set the ByRef serial to
        ' Nothing.
        Dim lvSerial As String = "123"
        Assert.Equal({"Default"}, obj_ARMDevice.ListTipProfiles(lvSerial))
        Assert.Null(lvSerial)
    End Sub

    Private Shared Function NCText(ivFile As String) As String
        ' Three flags, then the file path, then the remaining fields exactly as written.
        Return "True'False'True'" & ivFile & "'.'B'C'LI'WI'HI'LS'WS'HS"
    End Function

    <Fact>
    Public Sub GradingSetupMeasuresTheBottomCurveAndIsValidWhenComplete()
        Dim lvDoc As New RhinoDoc()
        ' A closed 12 by 30 rectangle in the XY plane.
        Dim lvBottom As Guid = lvDoc.Objects.AddCurve(New PolylineCurve({New Point3d(0, 0, 0), New Point3d(12, 0, 0), New Point3d(12, 30, 0), New Point3d(0, 30, 0), New Point3d(0, 0, 0)}))
        Dim lvLast As Guid = lvDoc.Objects.AddCurve(New LineCurve(New Point3d(0, 0, 0), New Point3d(0, 30, 40)))
        Dim lvFile As String = Path.Combine(Path.GetTempPath(), "lanbeRex_SetupTests_nc.txt")
        ' An empty file, so the NC file exists while the test runs; Finally deletes it.
        File.WriteAllText(lvFile, "")
        Try
            Dim lvNC As obj_GradingNC = Nothing
            Assert.True(obj_GradingNC.TryParse(NCText(lvFile), lvNC))
            Dim lvSetup As New obj_GradingSetup With {
                .BottomCurve = lvDoc.Objects.Find(lvBottom),
                .MainOrigin = Point3d.Origin,
                .SizesVector = New Line(New Point3d(0, 0, 0), New Point3d(10, 0, 0)),
                .Increments = New LWH(6.67, 1.5, 1.5),
                .NCGrading = lvNC}
            ' Measured from the bottom curve: 30 for length, and 12 for each of the other two
            ' measures.
            Assert.True(lvSetup.Dimensions.Equals(New LWH(30, 12, 12), 0.000001))
            ' Nothing to grade and no groups yet, so the setup is not valid.
            Assert.False(lvSetup.IsValid())

            lvSetup.ObjsToGrade.Add(lvDoc.Objects.Find(lvLast))
            Dim lvScale As New obj_GradingGroupScale(obj_GradingGroupScale.eScaleType.AverageXY)
            lvSetup.GroupList.Add(New obj_GradingGroupItem(lvSetup.GroupList.GetName(), lvSetup.ObjsToGrade, New Point3d(0, 15, 0), lvScale))
            ' With one group present, the next generated name is "Group #2".
            Assert.Equal("Group #2", lvSetup.GroupList.GetName())
            Assert.True(lvSetup.IsValid())
            ' A copy made with the copy constructor keeps the setup valid.
            Assert.True(New obj_GradingSetup(lvSetup).IsValid())

            ' A group with no objects makes the whole setup invalid.
            lvSetup.GroupList.Add(New obj_GradingGroupItem("Toe", New List(Of DocObjects.RhinoObject), Point3d.Origin, lvScale))
            Assert.False(lvSetup.IsValid())
        Finally
            File.Delete(lvFile)
        End Try
    End Sub

    <Fact>
    Public Sub GradingSetupFromTextNeedsEveryPart()
        Dim lvFile As String = Path.Combine(Path.GetTempPath(), "lanbeRex_SetupTests_text.txt")
        Dim lvSetup As New obj_GradingSetup("6.67'1.5'1.5", "37'36'42'1", NCText(lvFile))
        Assert.Equal(Point3d.Origin, lvSetup.MainOrigin)
        Assert.True(lvSetup.Increments.Equals(New LWH(6.67, 1.5, 1.5), 0.000001))
        Assert.Equal(lvFile, lvSetup.NCGrading.File.FullName)
        Assert.Equal(NCText(lvFile), lvSetup.NCGrading.ToString())
        ' This NC file was never created, so NCGrading is invalid while its text still reads back
        ' unchanged.
        Assert.False(lvSetup.NCGrading.IsValid())

        ' NC text with only three fields, or increments with only two values, leave MainOrigin
        ' unset.
        Assert.False(New obj_GradingSetup("6.67'1.5'1.5", "37'36'42'1", "True'False'True").MainOrigin.IsValid)
        Assert.False(New obj_GradingSetup("6.67'1.5", "37'36'42'1", NCText(lvFile)).MainOrigin.IsValid)
    End Sub

End Class
