' Tests the import plug-in. Most tests write text to one temp file and import it through Import,
' which builds a cp_IOPoints for the file, applies the setup lambda and calls go_Import3DPoints;
' the result is Nothing on success and the error text otherwise. Results are read back from the
' active document: Objects lists all objects, LayerOf gives an object's layer path, and Vertices
' and Curves turn polylines into 'x y z' text so the asserts compare strings. A test that imports
' more than once replaces RhinoDoc.ActiveDoc in between, so each check sees only the latest
' import.
Imports System.Globalization
Imports Rhino
Imports Rhino.DocObjects
Imports Rhino.FileIO
Imports Rhino.Geometry
Imports Rhino.PlugIns
Imports lanbeRex
Imports xPoints4Rhino_Common
Imports xPoints4Rhino_Import

Public Class ImportTests

    Private ReadOnly _File As String = Path.Combine(Path.GetTempPath(), "ImportTests.txt")

    Public Sub New()
        LoadCommon()
    End Sub

    ''' <summary>
    ''' Writes the text to the test file and imports it with the saved settings as ivSetup changes them.
    ''' </summary>
    Private Function Import(ByVal ivText As String, ByVal ivSetup As Action(Of cp_IOPoints)) As String
        File.WriteAllText(_File, ivText)
        Using lvCP As New cp_IOPoints()
            lvCP.File = New FileInfo(_File)
            ivSetup(lvCP)
            Return go_ImportPoints.go_Import3DPoints(lvCP)
        End Using
    End Function

    ''' <summary>
    ''' Maps the first three values to x, y and z and sets positions 4 to 7 to 0, for files with
    ''' three values per line. It returns the same instance so it can be chained inside a setup
    ''' lambda.
    ''' </summary>
    Private Shared Function XYZOnly(ByVal ivCP As cp_IOPoints) As cp_IOPoints
        ivCP.ColumnValues = New List(Of Integer) From {1, 2, 3, 0, 0, 0, 0}
        Return ivCP
    End Function

    Private Shared Function Objects() As RhinoObject()
        Return RhinoDoc.ActiveDoc.Objects.GetObjectList(ObjectType.AnyObject).ToArray()
    End Function

    Private Shared Function LayerOf(ByVal ivObject As RhinoObject) As String
        Return RhinoDoc.ActiveDoc.Layers(ivObject.Attributes.LayerIndex).FullPath
    End Function

    Private Shared Function Text(ByVal ivPoint As Point3d) As String
        ' Formats each value with up to three decimals in the invariant culture, so 1.5 prints as
        ' 1.5 and 2 as 2 whatever the machine culture.
        Return String.Format(CultureInfo.InvariantCulture, "{0:0.###} {1:0.###} {2:0.###}", ivPoint.X, ivPoint.Y, ivPoint.Z)
    End Function

    Private Shared Function Vertices(ByVal ivObject As RhinoObject) As String()
        Dim lvPolyline As Polyline = Nothing
        ' A curve that is not a polyline fails the test here instead of giving vertices.
        Assert.True(CType(ivObject.Geometry, Curve).TryGetPolyline(lvPolyline))
        Return lvPolyline.Select(Function(p) Text(p)).ToArray()
    End Function

    ''' <summary>
    ''' The curves on the layer, each as its vertices "x y z|x y z|...".
    ''' </summary>
    Private Shared Function Curves(Optional ByVal ivLayer As String = "Default") As String()
        ' Layers are matched by full path, so sub-layers are requested as Default::Normals.
        Return Objects().Where(Function(o) LayerOf(o) = ivLayer).Select(Function(o) String.Join("|", Vertices(o))).ToArray()
    End Function

    <Fact>
    Public Sub PlugInLoadsOffersItsFileTypesAndSavesTheOptionsOnShutdown()
        Dim lvPlugIn As New xPoints4RhinoPlugin()
        Dim lvError As String = Nothing
        Assert.Equal(LoadReturnCode.Success, lvPlugIn.Load(lvError))
        Assert.Equal("xPoints4RhinoImport", MyPlugin.AppInfo.AssemblyInfo.ProductName)

        Dim lvTypes As FileTypeList = lvPlugIn.GetFileTypes(New FileReadOptions())
        Assert.Equal({"ASCII XYZ Files (*.xyz; *.pts; *.txt)"}, lvTypes.Descriptions)
        Assert.Equal({"xyz", "pts", "txt"}, lvTypes.Extensions(0))

        MyOptions.Description = "Points"
        ' Shutdown saves MyOptions; a new obj_Options reads it back, and the reset keeps it from
        ' other tests.
        lvPlugIn.Shutdown()
        Assert.Equal("Points", New obj_Options().Description)
        xPoints4Rhino_Common.My.MySettings.Default.Reset()
    End Sub

    <Fact>
    Public Sub ReadFileWithoutLicenceShowsTheLicenceInfoAndImportsNothing()
        File.WriteAllText(_File, "1,2,3,0,0,1,0" & vbLf & "4,5,6,0,0,1,0" & vbLf)
        Dim lvShown As Boolean = False
        Dim lvRead As Boolean = True
        ' Without a licence, Read shows the About form with its clock message, returns False and
        ' adds no object.
        AnswerDialog(Of wf_About)(Sub() lvRead = xPoints4RhinoPlugin.Instance.Read(_File, 0, RhinoDoc.ActiveDoc, New FileReadOptions()),
                                  Sub(lvAbout)
                                      lvShown = WaitFor(Function() lvAbout.lbLicenseInfo.Text = "Unable to validate local clock")
                                      lvAbout.Close()
                                  End Sub)
        Assert.True(lvShown)
        Assert.False(lvRead)
        Assert.Empty(Objects())
    End Sub

    <Fact>
    Public Sub ColumnsFileImportsAPolylineOnTheCurrentLayer()
        Assert.Null(Import("1,5;2;3" & vbLf & "4;5,25;-6" & vbLf,
                           Sub(lvCP)
                               XYZOnly(lvCP).Format = cp_IOPoints.eDataFormat.Columns
                               lvCP.ASCIIColumnSplitter = 59
                               lvCP.DecimalSeparator = ","
                           End Sub))
        Dim lvObject As RhinoObject = Objects().Single()
        Assert.Equal("Default", LayerOf(lvObject))
        Assert.Equal({"1.5 2 3", "4 5.25 -6"}, Vertices(lvObject))
    End Sub

    <Fact>
    Public Sub ExplicitFileSkipsTheHeaderAndIgnoredLinesAndBreaksIntoTwoObjects()
        ' Traced: the lines up to END HEADER are skipped and the line starting with ; is ignored.
        ' A record with missing values takes them from the previous record, so X4 gives 4 2 3 and
        ' Z8 gives 5 6 8. The --- line ends the first polyline and starts the second.
        Dim lvText As String = String.Join(vbLf, "HEADER X9 Y9 Z9", "END HEADER", "X1 Y2 Z3", "; X8 Y8 Z8", "X4", "---", "X5 Y6 Z7", "Z8")
        Assert.Null(Import(lvText, Sub(lvCP)
                                       lvCP.Format = cp_IOPoints.eDataFormat.Explicit
                                       lvCP.HeaderEnd = "END HEADER"
                                       lvCP.LinesToIgnore = New Specialized.StringCollection() From {";"}
                                       lvCP.GeometryBreak = "---"
                                   End Sub))
        Assert.Equal({"1 2 3|4 2 3", "5 6 7|5 6 8"}, Curves())
    End Sub

    <Fact>
    Public Sub BreakLineThatIsNoRecordKeepsTheDefaults()
        ' The NEXT line is not a record; it only splits the four points into two two-point
        ' polylines.
        Assert.Null(Import("0,0,0" & vbLf & "1,0,0" & vbLf & "NEXT" & vbLf & "2,0,0" & vbLf & "3,0,0" & vbLf,
                           Sub(lvCP) XYZOnly(lvCP).GeometryBreak = "NEXT"))
        Assert.Equal({"0 0 0|1 0 0", "2 0 0|3 0 0"}, Objects().Select(Function(o) String.Join("|", Vertices(o))))
    End Sub

    <Fact>
    Public Sub DelimitersJoinARecordOverSeveralLines()
        ' A record runs from ( to ), so (X1 and Y2 Z3) join into one point.
        Assert.Null(Import("(X1" & vbLf & "Y2 Z3)" & vbLf & "(X4 Y5" & vbLf & "Z6)" & vbLf,
                           Sub(lvCP)
                               lvCP.Format = cp_IOPoints.eDataFormat.Explicit
                               lvCP.StartDelimiter = "("
                               lvCP.EndDelimiter = ")"
                           End Sub))
        Assert.Equal({"1 2 3", "4 5 6"}, Vertices(Objects().Single()))

        RhinoDoc.ActiveDoc = New RhinoDoc()
        ' With only a start delimiter, each ( begins a new record, and the two lines still give
        ' the same two points.
        Assert.Null(Import("(X1 Y2 Z3" & vbLf & "(X4 Y5 Z6" & vbLf & vbLf,
                           Sub(lvCP)
                               lvCP.Format = cp_IOPoints.eDataFormat.Explicit
                               lvCP.StartDelimiter = "("
                           End Sub))
        Assert.Equal({"1 2 3", "4 5 6"}, Vertices(Objects().Single()))
    End Sub

    <Fact>
    Public Sub OutputObjectGivesLinesPointsOrACurve()
        ' Three points are shared by the four imports that follow; every import after the first
        ' goes into a new document, so only its own objects are counted.
        Const lvText As String = "0,0,0" & vbLf & "1,0,0" & vbLf & "1,1,0" & vbLf

        ' Lines makes one two-point curve per consecutive pair: 0 0 0 to 1 0 0, then 1 0 0 to 1 1
        ' 0.
        Assert.Null(Import(lvText, Sub(lvCP) XYZOnly(lvCP).OutputObject = cp_IOPoints.eOutputObject.Lines))
        Assert.Equal({"0 0 0|1 0 0", "1 0 0|1 1 0"}, Curves())

        RhinoDoc.ActiveDoc = New RhinoDoc()
        ' Points makes one point object per record.
        Assert.Null(Import(lvText, Sub(lvCP) XYZOnly(lvCP).OutputObject = cp_IOPoints.eOutputObject.Points))
        Assert.Equal({"0 0 0", "1 0 0", "1 1 0"}, Objects().Select(Function(o) Text(CType(o.Geometry, Rhino.Geometry.Point).Location)))

        RhinoDoc.ActiveDoc = New RhinoDoc()
        ' Curve makes one curve running from the first point to the last.
        Assert.Null(Import(lvText, Sub(lvCP) XYZOnly(lvCP).OutputObject = cp_IOPoints.eOutputObject.Curve))
        Dim lvCurve As Curve = CType(Objects().Single().Geometry, Curve)
        Assert.Equal("0 0 0", Text(lvCurve.PointAtStart))
        Assert.Equal("1 1 0", Text(lvCurve.PointAtEnd))

        RhinoDoc.ActiveDoc = New RhinoDoc()
        ' The lone point 5 5 5 comes before the break, yet only one object results: the curve
        ' through the three points after NEXT.
        Assert.Null(Import("5,5,5" & vbLf & "NEXT" & vbLf & lvText,
                           Sub(lvCP)
                               XYZOnly(lvCP).OutputObject = cp_IOPoints.eOutputObject.Curve
                               lvCP.GeometryBreak = "NEXT"
                           End Sub))
        Assert.Equal("1 1 0", Text(CType(Objects().Single().Geometry, Curve).PointAtEnd))
    End Sub

    <Fact>
    Public Sub DirectionsAddMarkersAndThicknessLinesOnSubLayers()
        ' Worked example: direction 1 0 0 with HairSize 1 gives a marker from 0 0 0 to 1 0 0 on
        ' Default::Normals. Thickness 2 gives a line of length 2 against the direction, to -2 0 0,
        ' on Default::Thickness. The second point does the same along the Y axis with thickness 3.
        Assert.Null(Import("0,0,0,1,0,0,2" & vbLf & "10,0,0,0,1,0,3" & vbLf,
                           Sub(lvCP)
                               lvCP.ColumnValues = New List(Of Integer) From {1, 2, 3, 4, 5, 6, 7}
                               lvCP.HairSize = 1
                           End Sub))
        Assert.Equal({"0 0 0|10 0 0"}, Curves())
        Assert.Equal({"0 0 0|1 0 0", "10 0 0|10 1 0"}, Curves("Default::Normals"))
        Assert.Equal({"0 0 0|-2 0 0", "10 0 0|10 -3 0"}, Curves("Default::Thickness"))
        ' Object order and colours: the black polyline, then the two blue markers, then the two
        ' brown thickness lines.
        Assert.Equal({"Black", "Blue", "Blue", "Brown", "Brown"}, Objects().Select(Function(o) o.Attributes.ObjectColor.Name))
    End Sub

    <Fact>
    Public Sub EulerAnglesInDegreesAndTaitBryanAnglesInRadiansTurnTheMarkers()
        ' Euler angles 90 0 0 in degrees give each point two markers of length 1: a blue one along
        ' Z and a red one along Y.
        Assert.Null(Import("0,0,0,90,0,0" & vbLf & "1,0,0,90,0,0" & vbLf,
                           Sub(lvCP)
                               lvCP.ColumnValues = New List(Of Integer) From {1, 2, 3, 4, 5, 6, 0}
                               lvCP.UnitsDirection = cp_IOPoints.eUnitsDirection.EulerAngles
                               lvCP.AngleType = cp_IOPoints.eAngleType.Degrees
                           End Sub))
        Assert.Equal({"0 0 0|0 0 1", "0 0 0|0 1 0", "1 0 0|1 0 1", "1 0 0|1 1 0"}, Curves("Default::Normals"))
        Assert.Equal({"Black", "Blue", "Red", "Blue", "Red"}, Objects().Select(Function(o) o.Attributes.ObjectColor.Name))

        RhinoDoc.ActiveDoc = New RhinoDoc()
        ' Tait-Bryan angles 0 0 π/2 in radians turn the markers to 0 -1 0 and 1 0 0 instead.
        Assert.Null(Import("0,0,0,0,0,1.5707963267949" & vbLf & "1,0,0,0,0,1.5707963267949" & vbLf,
                           Sub(lvCP)
                               lvCP.ColumnValues = New List(Of Integer) From {1, 2, 3, 4, 5, 6, 0}
                               lvCP.UnitsDirection = cp_IOPoints.eUnitsDirection.TaitBryan
                               lvCP.AngleType = cp_IOPoints.eAngleType.Radians
                           End Sub))
        Assert.Equal({"0 0 0|0 -1 0", "0 0 0|1 0 0", "1 0 0|1 -1 0", "1 0 0|2 0 0"}, Curves("Default::Normals"))
    End Sub

    <Fact>
    Public Sub DefaultSettingsReadTheSampleAndWhatTheExportWritesWithThem()
        ' The reset makes the defaults apply, and the sample path is relative to the test's output
        ' folder. Read with the defaults, the sample gives one three-vertex polyline. The defaults
        ' export it as comma-separated values with three decimals, and reading that file back into
        ' a new document gives the same polyline.
        xPoints4Rhino_Common.My.MySettings.Default.Reset()
        Using lvCP As New cp_IOPoints()
            lvCP.File = New FileInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../example/sample.xyz"))
            Assert.Null(go_ImportPoints.go_Import3DPoints(lvCP))
        End Using
        Assert.Equal({"1 2 0|4 2 0|4 6 0"}, Curves())

        Using lvCP As New cp_IOPoints()
            lvCP.File = New FileInfo(_File)
            lvCP.Objects.AddRange(Objects())
            Assert.Null(xPoints4Rhino_Export.go_ExportPoints.go_ExportPoints_FilterObjects(lvCP))
        End Using
        Assert.Equal({"1.000,2.000,0.000", "4.000,2.000,0.000", "4.000,6.000,0.000"}, File.ReadAllLines(_File))
        RhinoDoc.ActiveDoc = New RhinoDoc()
        Using lvCP As New cp_IOPoints()
            lvCP.File = New FileInfo(_File)
            Assert.Null(go_ImportPoints.go_Import3DPoints(lvCP))
        End Using
        Assert.Equal({"1 2 0|4 2 0|4 6 0"}, Curves())
    End Sub

    <Fact>
    Public Sub InchFileIsScaledIntoTheMillimetreDocumentBeforeTheTranslation()
        ' Worked numbers: 1 and 2 inches become 25.4 and 50.8 millimetres, and the translation 5.4
        ' then comes off each X, giving 20 and 45.4.
        Assert.Null(Import("1,0,0" & vbLf & "2,0,0" & vbLf,
                           Sub(lvCP)
                               XYZOnly(lvCP).UnitsCoordinates = UnitSystem.Inches
                               lvCP.Transladation = New XYZ(5.4, 0, 0)
                           End Sub))
        Assert.Equal({"20 0 0", "45.4 0 0"}, Vertices(Objects().Single()))
    End Sub

    <Fact>
    Public Sub ToleranceDropsARepeatedPoint()
        ' The point 0,0,0.0005 lies within the tolerance 0.001 of the point before it and is
        ' dropped.
        Assert.Null(Import("0,0,0" & vbLf & "0,0,0.0005" & vbLf & "1,0,0" & vbLf,
                           Sub(lvCP) XYZOnly(lvCP).Tolerance = 0.001))
        Assert.Equal({"0 0 0", "1 0 0"}, Vertices(Objects().Single()))
    End Sub

    <Fact>
    Public Sub FileWithNothingReadableSaysSoAndAddsNothing()
        ' Lines with no readable values give the no-entities message naming the file, and nothing
        ' is added.
        Assert.Equal("No entities found in file '" & _File & "'.", Import("abc" & vbLf & "def" & vbLf, AddressOf XYZOnly))
        Assert.Empty(Objects())
    End Sub

    <Fact>
    Public Sub OptionsDialogOpensFromTheHostAndOnlyOKSavesTheSettings()
        ' Cancel leaves the saved header end empty even though the field was changed.
        AnswerDialog(Of wf_ImportPoints)(Sub() xPoints4RhinoPlugin.Instance.ShowOptionsDialog(IntPtr.Zero, "ASCII XYZ Files", "xyz"),
                                         Sub(lvForm)
                                             lvForm.tbHeaderEnd.Text = "CANCELLED"
                                             lvForm.btCancel.PerformClick()
                                         End Sub)
        Assert.Equal("", New cp_IOPoints().HeaderEnd)

        ' OK saves the dialog: index 0 of the format box is stored as Explicit, and the splitter
        ' and header end are stored as typed.
        AnswerDialog(Of wf_ImportPoints)(Sub() xPoints4RhinoPlugin.Instance.ShowOptionsDialog(IntPtr.Zero, "ASCII XYZ Files", "xyz"),
                                         Sub(lvForm)
                                             lvForm.tbHeaderEnd.Text = "END"
                                             lvForm.cbFormat.SelectedIndex = 0
                                             lvForm.numColumnSplitter.Value = 59
                                             lvForm.btOK.PerformClick()
                                         End Sub)
        Dim lvRead As New cp_IOPoints()
        Assert.Equal("END", lvRead.HeaderEnd)
        Assert.Equal(cp_IOPoints.eDataFormat.Explicit, lvRead.Format)
        Assert.Equal(59, lvRead.ASCIIColumnSplitter)
        xPoints4Rhino_Common.My.MySettings.Default.Reset()
    End Sub

    <Fact>
    Public Sub TemplateSavedAsThenOpenedGivesBackTheSettingsAndDefaultRestoresThem()
        Dim lvTemplate As String = Path.Combine(Path.GetTempPath(), "ImportTests.xml")
        File.Delete(lvTemplate)
        Using lvForm As New wf_ImportPoints(New cp_IOPoints())
            lvForm.Show()
            lvForm.tbHeaderEnd.Text = "END"
            lvForm.tbExplicitValuesX.Text = "A"
            lvForm.tbLinesToIgnore.Lines = {";", "#"}
            lvForm.numColumnValuesI.Value = 4
            lvForm.numTolerance.Value = 0.05D
            ' Save As writes the form's values to the template file given to the file dialog.
            AnswerFileDialog(Sub() lvForm.tsmiTemplatesSaveAs.PerformClick(), lvTemplate)
            Assert.True(File.Exists(lvTemplate))

            ' Defaults put back the default values, and opening the template restores what was
            ' saved, including the tolerance 0.05 and both ignore lines in the form's data.
            lvForm.tsmiTemplatesDefaults.PerformClick()
            Assert.Equal({"", "X", "0", "0.0010"}, {lvForm.tbHeaderEnd.Text, lvForm.tbExplicitValuesX.Text, lvForm.numColumnValuesI.Text, lvForm.numTolerance.Text})

            AnswerFileDialog(Sub() lvForm.tsmiTemplatesOpen.PerformClick(), lvTemplate)
            Assert.Equal({"END", "A", "4", "0.0500"}, {lvForm.tbHeaderEnd.Text, lvForm.tbExplicitValuesX.Text, lvForm.numColumnValuesI.Text, lvForm.numTolerance.Text})
            Assert.Equal(0.05, lvForm.Data.Tolerance, 6)
            Assert.Equal({";", "#"}, lvForm.Data.LinesToIgnore.Cast(Of String))

            ' The template's tolerance is replaced by a far smaller value. Opening it brings up a
            ' message box, picked out by a type declared inside MessageBox, and leaves OK
            ' disabled.
            File.WriteAllText(lvTemplate, System.Text.RegularExpressions.Regex.Replace(File.ReadAllText(lvTemplate), "<Tolerance>[^<]*", "<Tolerance>0.00000000000000000001"))
            AnswerDialog(Of Form)(Sub() AnswerFileDialog(Sub() lvForm.tsmiTemplatesOpen.PerformClick(), lvTemplate),
                                  Sub(lvMessage) lvMessage.Close(),
                                  Function(lvMessage) lvMessage.GetType().DeclaringType Is GetType(MessageBox))
            Assert.False(lvForm.btOK.Enabled)
            lvForm.Close()
        End Using
        ' Removes the template and resets the settings so neither reaches another test.
        File.Delete(lvTemplate)
        xPoints4Rhino_Common.My.MySettings.Default.Reset()
    End Sub

    <Fact>
    Public Sub OpeningAFileThatIsNoTemplateSaysSoAndKeepsTheSettings()
        File.WriteAllText(_File, "X1 Y2 Z3")
        Using lvForm As New wf_ImportPoints(New cp_IOPoints())
            lvForm.Show()
            lvForm.tbHeaderEnd.Text = "END"
            Dim lvSaid As Boolean = False
            ' Opening a file of point data as a template brings up a message box and keeps the
            ' header end typed before it.
            AnswerDialog(Of Form)(Sub() AnswerFileDialog(Sub() lvForm.tsmiTemplatesOpen.PerformClick(), _File),
                                  Sub(lvMessage)
                                      lvSaid = True
                                      lvMessage.Close()
                                  End Sub,
                                  Function(lvMessage) lvMessage.GetType().DeclaringType Is GetType(MessageBox))
            Assert.True(lvSaid)
            Assert.Equal("END", lvForm.Data.HeaderEnd)
            lvForm.Close()
        End Using
        ' The reset keeps the typed settings from reaching other tests.
        xPoints4Rhino_Common.My.MySettings.Default.Reset()
    End Sub

End Class
