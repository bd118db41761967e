' Tests the export plug-in by writing the active Rhino document to one temp file and comparing the
' file's lines. The constructor gives each test a new document with the plug-in loaded. Each test
' adds geometry and then calls Export, which puts every document object and the given sections
' into a cp_IOPoints, lets an optional setup lambda adjust it and then runs the export. ExportBody
' narrows this to one Body section built by Section. The expected lines cover the section tokens:
' counters, conditions, repeat suppression, number literals, units, transforms, normals and
' thickness.
Imports System.Collections.Specialized
Imports Rhino
Imports Rhino.DocObjects
Imports Rhino.FileIO
Imports Rhino.Geometry
Imports Rhino.PlugIns
Imports lanbeRex
Imports xPoints4Rhino_Common
Imports xPoints4Rhino_Export

Public Class ExportTests

    ''' <summary>
    ''' One temp file serves every test; the constructor deletes it so File.Exists checks see only
    ''' what the current test wrote.
    ''' </summary>
    Private ReadOnly _File As String = Path.Combine(Path.GetTempPath(), "ExportTests.txt")

    ''' <summary>
    ''' Rhino's part: a new document and the export plug-in loaded, which sets MyOptions and MyPlugin.
    ''' </summary>
    Public Sub New()
        ' A new document per test keeps objects added by other tests out of the export.
        RhinoDoc.ActiveDoc = New RhinoDoc()
        Dim lvError As String = Nothing
        If New xPoints4RhinoPlugin().Load(lvError) <> LoadReturnCode.Success Then Throw New Exception(lvError)
        File.Delete(_File)
    End Sub

    ''' <summary>
    ''' Builds a section named after its type, for example Body, with all three line collections
    ''' created empty, so omitted start or end lines export as nothing.
    ''' </summary>
    Private Shared Function Section(ByVal ivType As obj_ContentItem.eSectionType, ByVal ivOnCoordinate As String(), Optional ByVal ivOnObjectStart As String() = Nothing, Optional ByVal ivOnObjectEnd As String() = Nothing) As obj_ContentItem
        Dim lvItem As New obj_ContentItem() With {.Name = ivType.ToString(), .Type = ivType, .OnCoordinate = New StringCollection(), .OnObjectStart = New StringCollection(), .OnObjectEnd = New StringCollection()}
        lvItem.OnCoordinate.AddRange(ivOnCoordinate)
        If ivOnObjectStart IsNot Nothing Then lvItem.OnObjectStart.AddRange(ivOnObjectStart)
        If ivOnObjectEnd IsNot Nothing Then lvItem.OnObjectEnd.AddRange(ivOnObjectEnd)
        Return lvItem
    End Function

    ''' <summary>
    ''' Exports the document's objects as WriteFile does behind the licence check, through the
    ''' sections and the saved settings as ivSetup changes them; returns the error text.
    ''' </summary>
    Private Function Export(ByVal ivSections As obj_ContentItem(), Optional ByVal ivSetup As Action(Of cp_IOPoints) = Nothing) As String
        Using lvCP As New cp_IOPoints()
            lvCP.File = New FileInfo(_File)
            ' Every object of the active document goes into the export, in the order GetObjectList
            ' returns them; the expected lines follow the order in which the tests added the
            ' objects.
            lvCP.Objects.AddRange(RhinoDoc.ActiveDoc.Objects.GetObjectList(ObjectType.AnyObject))
            lvCP.Content = New obj_ContentList()
            For Each lvSection In ivSections
                lvCP.Content.Add(lvSection)
            Next
            ' Runs after the sections are set, so a setup can change units, separator, resolution
            ' or transforms on top of the saved settings.
            If ivSetup IsNot Nothing Then ivSetup(lvCP)
            Return go_ExportPoints.go_ExportPoints_FilterObjects(lvCP)
        End Using
    End Function

    ''' <summary>
    ''' Exports through one Body section with the coordinate lines and returns the file's lines.
    ''' </summary>
    Private Function ExportBody(ByVal ivOnCoordinate As String(), Optional ByVal ivSetup As Action(Of cp_IOPoints) = Nothing) As String()
        ' Asserting that there is no error before reading makes a failed export show its message
        ' rather than a missing-file exception.
        Assert.Null(Export({Section(obj_ContentItem.eSectionType.Body, ivOnCoordinate)}, ivSetup))
        Return File.ReadAllLines(_File)
    End Function

    Private Shared Sub AddPolyline(ByVal ParamArray ivPoints As Point3d())
        RhinoDoc.ActiveDoc.Objects.AddCurve(New PolylineCurve(ivPoints))
    End Sub

    <Fact>
    Public Sub PlugInLoadsOffersItsFileTypesAndSavesTheOptionsOnShutdown()
        Dim lvPlugIn As New xPoints4RhinoPlugin()
        Dim lvError As String = Nothing
        Assert.Equal(LoadReturnCode.Success, lvPlugIn.Load(lvError))
        Assert.Equal("xPoints4RhinoExport", MyPlugin.AppInfo.AssemblyInfo.ProductName)

        Dim lvTypes As FileTypeList = lvPlugIn.GetFileTypes(New FileWriteOptions())
        Assert.Equal({"ASCII XYZ Files (*.xyz; *.pts; *.txt)"}, lvTypes.Descriptions)
        ' Exactly one file type is offered, with its three extensions in this order.
        Assert.Equal({"xyz", "pts", "txt"}, lvTypes.Extensions(0))

        MyOptions.Description = "Points"
        ' Shutdown saves MyOptions, so a new obj_Options reads the description back; the reset
        ' afterwards keeps it from other tests.
        lvPlugIn.Shutdown()
        Assert.Equal("Points", New obj_Options().Description)
        xPoints4Rhino_Common.My.MySettings.Default.Reset()
    End Sub

    <Fact>
    Public Sub WriteFileWithoutLicenceShowsTheLicenceInfoAndWritesNothing()
        RhinoDoc.ActiveDoc.Objects.Add(New Point(New Point3d(1, 2, 3)))
        Dim lvShown As Boolean = False
        Dim lvResult As WriteFileResult = WriteFileResult.Success
        ' Without a licence, Write shows the About form. The handler waits for its clock message
        ' and closes it, and Write returns Failure without creating the file.
        AnswerDialog(Of wf_About)(Sub() lvResult = xPoints4RhinoPlugin.Instance.Write(_File, 0, RhinoDoc.ActiveDoc, New FileWriteOptions()),
                                  Sub(lvAbout)
                                      lvShown = WaitFor(Function() lvAbout.lbLicenseInfo.Text = "Unable to validate local clock")
                                      lvAbout.Close()
                                  End Sub)
        Assert.True(lvShown)
        Assert.Equal(WriteFileResult.Failure, lvResult)
        Assert.False(File.Exists(_File))
    End Sub

    <Fact>
    Public Sub PointsAndAPolylineGoThroughTheHeadAndBodySections()
        RhinoDoc.ActiveDoc.Objects.Add(New Point(New Point3d(1, 2, 3)))
        AddPolyline(New Point3d(0, 0, 0), New Point3d(10, 0, 0), New Point3d(10, 5, -1.5))
        ' Worked example: the Head line is written once at the top. [N] then numbers the point 1
        ' and the three polyline vertices 2 to 4, each value with three decimals under the saved
        ' settings.
        Assert.Null(Export({Section(obj_ContentItem.eSectionType.Head, {"; POINTS"}),
                            Section(obj_ContentItem.eSectionType.Body, {"[N] X[X] Y[Y] Z[Z]"})}))
        Assert.Equal({"; POINTS", "1 X1.000 Y2.000 Z3.000", "2 X0.000 Y0.000 Z0.000", "3 X10.000 Y0.000 Z0.000", "4 X10.000 Y5.000 Z-1.500"},
                     File.ReadAllLines(_File))
    End Sub

    <Fact>
    Public Sub RepeatedValuesAndFalseConditionsLeaveOutTheirText()
        AddPolyline(New Point3d(0, 0, 0), New Point3d(5, 0, 0), New Point3d(5, 3, 0))
        ' Traced: IF[C=1] writes its text only before the first coordinate and writes no line at
        ' all when false. A [!Y] or [!Z] equal to the previous value is dropped together with its
        ' letter, so the second vertex gives only X5.000 and the third only Y3.000. IF[N>2] adds
        ' '; more' after the second and third coordinate lines but not after the first.
        Assert.Equal({"; start", "N1 G1 X0.000 Y0.000 Z0.000", "N2 G1 X5.000", "; more", "N3 G1 Y3.000", "; more"},
                     ExportBody({"IF[C=1]; start", "N[N] G1 X[!X] Y[!Y] Z[!Z]", "IF[N>2]; more"}))
    End Sub

    <Fact>
    Public Sub NumberTokensAtTheLineEndAndSideBySideAreFormatted()
        RhinoDoc.ActiveDoc.Objects.Add(New Point(New Point3d(1, 2, 3)))
        ' [$2.5] prints the number 2.5 at the set resolution. Two such tokens side by side give
        ' 1.000 and 2.000 with no space between them, and the trailing semicolon is kept.
        Assert.Equal({"F2.500", "1.0002.000;"}, ExportBody({"F[$2.5]", "[$1][$2];"}))
    End Sub

    <Fact>
    Public Sub CountersNumberTheLinesObjectsAndCoordinatesAndUniformKeepsAPolylinesVertices()
        RhinoDoc.ActiveDoc.Objects.Add(New Point(New Point3d(1, 2, 3)))
        AddPolyline(New Point3d(0, 0, 0), New Point3d(100, 0, 0), New Point3d(100, 50, 0))
        ' Worked numbers: [NT] is the total of 4 coordinate lines, and [P] numbers the objects 1
        ' and 2 in the start lines. [C]/[CT] count each object's coordinates: 1/1 for the point,
        ' and 1/3 to 3/3 for the polyline. With Uniform at distance 30, the 150-long polyline
        ' still gives only its three vertices.
        Assert.Null(Export({Section(obj_ContentItem.eSectionType.Head, {"; [NT] lines"}),
                            Section(obj_ContentItem.eSectionType.Body, {"[N] [C]/[CT] X[X]"}, {"O[P]"}, {"END"})},
                           Sub(lvCP)
                               lvCP.CoordinatesMethod = cp_IOPoints.eCoordinatesMethod.Uniform
                               lvCP.DistanceBetweenCoordinates = 30
                           End Sub))
        Assert.Equal({"; 4 lines", "O1", "1 1/1 X1.000", "END", "O2", "2 1/3 X0.000", "3 2/3 X100.000", "4 3/3 X100.000", "END"},
                     File.ReadAllLines(_File))
    End Sub

    <Fact>
    Public Sub CommaResolutionAndInchesFormatTheMillimetreDocument()
        ' 25.4, -12.7 and 6.35 millimetres become 1, -0.5 and 0.25 inches, written with two
        ' decimals and a comma.
        RhinoDoc.ActiveDoc.Objects.Add(New Point(New Point3d(25.4, -12.7, 6.35)))
        Assert.Equal({"1,00 -0,50 0,25"},
                     ExportBody({"[X] [Y] [Z]"}, Sub(lvCP)
                                                     lvCP.DecimalSeparator = ","
                                                     lvCP.DecimalResolution = 2
                                                     lvCP.UnitsCoordinates = UnitSystem.Inches
                                                 End Sub))
    End Sub

    <Fact>
    Public Sub TranslationMovesThePointsAndRotationTurnsTheirNormals()
        RhinoDoc.ActiveDoc.Objects.Add(New Point(New Point3d(1, 2, 3)))
        ' The point moves from X 1 to 11 while Y and Z stay the same, so the 90 degree rotation
        ' turns only the normal, which comes out as 0 1 0. [XT] gives the translation's X of 10.
        Assert.Equal({"11.000 2.000 3.000 0.000 1.000 0.000 10.000"},
                     ExportBody({"[X] [Y] [Z] [I] [J] [K] [XT]"}, Sub(lvCP)
                                                                      lvCP.Transladation = New XYZ(10, 0, 0)
                                                                      lvCP.Rotation3D = New XYZ(90, 0, 0)
                                                                  End Sub))
    End Sub

    <Fact>
    Public Sub TranslationAndRotationNamesCompareInConditionsAndKeepTheirDegreesInInches()
        RhinoDoc.ActiveDoc.Objects.Add(New Point(New Point3d(1, 2, 3)))
        ' A translation of 254 mm reads as 10 in inches, while the rotation of 90 stays in degrees
        ' and gives [JT] -1. Conditions compare these names: XT>5 holds, XT<5 fails and drops the
        ' 'short' line, and JT<-0.5 holds.
        Assert.Equal({"10.000 0.000 -1.000 0.000", "turned"},
                     ExportBody({"IF[XT>5][XT] [IT] [JT] [KT]", "IF[XT<5]short", "IF[JT<-0.5]turned"}, Sub(lvCP)
                                                                                                            lvCP.Transladation = New XYZ(254, 0, 0)
                                                                                                            lvCP.Rotation3D = New XYZ(90, 0, 0)
                                                                                                            lvCP.UnitsCoordinates = UnitSystem.Inches
                                                                                                        End Sub))
    End Sub

    <Fact>
    Public Sub BlueVectorLinesOnTheNormalsLayerGiveTheNormalAndItsAngles()
        Dim lvNormals As Integer = RhinoDoc.ActiveDoc.Layers.Add(New Layer With {.Name = "Normals", .Color = Drawing.Color.Blue})
        AddPolyline(New Point3d(0, 0, 0), New Point3d(10, 0, 0))
        ' Each normal line starts at a vertex on the blue Normals layer. Its direction 0 -1 1,
        ' scaled to length 1, gives 0 -0.707 0.707 for both vertices, with the degree angles -90,
        ' 45 and 90 and the radian angles 0, 0 and 0.785.
        RhinoDoc.ActiveDoc.Objects.AddLine(New Line(New Point3d(0, 0, 0), New Point3d(0, -1, 1)), New ObjectAttributes With {.LayerIndex = lvNormals})
        RhinoDoc.ActiveDoc.Objects.AddLine(New Line(New Point3d(10, 0, 0), New Point3d(10, -1, 1)), New ObjectAttributes With {.LayerIndex = lvNormals})
        Assert.Equal({"0.000 0.000 -0.707 0.707 -90.000 45.000 90.000 0.000 0.000 0.785", "10.000 0.000 -0.707 0.707 -90.000 45.000 90.000 0.000 0.000 0.785"},
                     ExportBody({"[X] [I] [J] [K] [αD] [βD] [γD] [ψR] [θR] [φR]"}))
    End Sub

    <Fact>
    Public Sub NormalAndThicknessAskedForOnlyAsRepeatSuppressedTokensAreExported()
        Dim lvNormals As Integer = RhinoDoc.ActiveDoc.Layers.Add(New Layer With {.Name = "Normals", .Color = Drawing.Color.Blue})
        Dim lvThickness As Integer = RhinoDoc.ActiveDoc.Layers.Add(New Layer With {.Name = "Thickness"})
        RhinoDoc.ActiveDoc.Objects.Add(New Point(New Point3d(0, 0, 0)))
        RhinoDoc.ActiveDoc.Objects.AddLine(New Line(New Point3d(0, 0, 0), New Point3d(0, -1, 1)), New ObjectAttributes With {.LayerIndex = lvNormals})
        ' The Thickness line from 0 0 0 to 0 1 -1 has length √2, printed as 1.414. On the only
        ' line nothing precedes the tokens, so every [!] token is written.
        RhinoDoc.ActiveDoc.Objects.AddLine(New Line(New Point3d(0, 0, 0), New Point3d(0, 1, -1)), New ObjectAttributes With {.LayerIndex = lvThickness})
        Assert.Equal({"0.000 0.000 -0.707 0.707 1.414"}, ExportBody({"[X] [!I] [!J] [!K] [!D]"}))
    End Sub

    <Fact>
    Public Sub ThicknessLinesOfAnImportedFileExportTheirLengths()
        ' Imported with all seven columns, each line's last value becomes a thickness line whose
        ' length the export returns as [D]: 2, 3 and 1.
        File.WriteAllText(_File, "0,0,0,0,1,0,2" & vbLf & "10,0,0,0,1,0,3" & vbLf & "20,0,0,0,1,0,1" & vbLf)
        Using lvCP As New cp_IOPoints()
            lvCP.File = New FileInfo(_File)
            lvCP.ColumnValues = New List(Of Integer) From {1, 2, 3, 4, 5, 6, 7}
            Assert.Null(xPoints4Rhino_Import.go_ImportPoints.go_Import3DPoints(lvCP))
        End Using
        Assert.Equal({"0.000 1.000 2.000", "10.000 1.000 3.000", "20.000 1.000 1.000"}, ExportBody({"[X] [J] [D]"}))
    End Sub

    <Fact>
    Public Sub PointCloudAndTextDotGiveTheirPointsAndNormals()
        Dim lvCloud As New PointCloud()
        lvCloud.Add(New Point3d(1, 0, 0), New Vector3d(0, 1, 0))
        lvCloud.Add(New Point3d(2, 0, 0), New Vector3d(0, 0, 1))
        RhinoDoc.ActiveDoc.Objects.Add(lvCloud)
        RhinoDoc.ActiveDoc.Objects.AddTextDot(New TextDot("A", New Point3d(3, 4, 5)))
        ' The cloud points give their own normals; the text dot gives its location with the normal
        ' 0 0 1.
        Assert.Equal({"1.000 0.000 0.000 0.000 1.000 0.000", "2.000 0.000 0.000 0.000 0.000 1.000", "3.000 4.000 5.000 0.000 0.000 1.000"},
                     ExportBody({"[X] [Y] [Z] [I] [J] [K]"}))
    End Sub

    <Fact>
    Public Sub UnsupportedObjectIsReportedAndNothingToExportSaysSo()
        Dim lvBody As obj_ContentItem() = {Section(obj_ContentItem.eSectionType.Body, {"[X]"})}
        ' An empty document gives error text that starts with the no-objects message.
        Assert.StartsWith("No valid objects to export. Unable To proceed." & Environment.NewLine, Export(lvBody))

        RhinoDoc.ActiveDoc.Objects.Add(LinearDimension.Create(AnnotationType.Aligned, Nothing, Plane.WorldXY, Vector3d.XAxis, New Point3d(0, 0, 0), New Point3d(1, 0, 0), New Point3d(0, 1, 0), 0))
        Dim lvConsole As TextWriter = Console.Out
        Dim lvOutput As New StringWriter()
        ' Console output is captured to check the note about unsupported objects, and is restored
        ' in Finally even if the assert fails.
        Console.SetOut(lvOutput)
        Try
            Assert.StartsWith("No valid objects to export. Unable To proceed." & Environment.NewLine, Export(lvBody))
        Finally
            Console.SetOut(lvConsole)
        End Try
        Assert.Contains("Only 3d objects, curves, points, pointsets and textdots are supported.", lvOutput.ToString())
        ' Neither failed export creates the file.
        Assert.False(File.Exists(_File))
    End Sub

End Class
