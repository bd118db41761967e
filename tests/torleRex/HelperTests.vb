' Covers the library helpers: the dictionary read from a semicolon-separated file,
' find-and-replace on text lines, ListView sorting by column, TreeView drag and drop, and number,
' tolerance and date formatting. The form tests show real controls so that handles and node bounds
' exist before the helpers use them.
Imports System.Text
Imports torleRex

Public Class HelperTests

    <Fact>
    Public Sub DictionaryTranslatesFromItsFileAndPassesUnknownText()
        Dim lvFolder As String = Path.Combine(Path.GetTempPath(), "dict_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(lvFolder)
        ' The UTF-16 file holds a comment line, a header of locale IDs naming the columns, and one
        ' entry with an empty translation.
        File.WriteAllText(Path.Combine(lvFolder, "dictionary.csv"), "// comment" & vbCrLf & "1033;1031" & vbCrLf & "Cancel;Abbrechen" & vbCrLf & "Empty;" & vbCrLf, Encoding.Unicode)

        Dim lvDictionary As New obj_Dictionary(1031, lvFolder)
        Assert.Null(lvDictionary.InitializationError)
        ' Lookup ignores case, and an empty translation falls back to the source text.
        Assert.Equal("Abbrechen", lvDictionary.Get("cancel"))
        Assert.Equal("Empty", lvDictionary.Get("Empty"))
        Assert.Equal("Cancel", lvDictionary.ToEnglish("Abbrechen"))

        ' The file has no column for locale 1036, so an error is recorded and text passes through
        ' unchanged.
        Dim lvMissing As New obj_Dictionary(1036, lvFolder)
        Assert.NotNull(lvMissing.InitializationError)
        Assert.Equal("Cancel", lvMissing.Get("Cancel"))
        Assert.Equal(1046, obj_Dictionary.StringToLCID("pt-BR"))
    End Sub

    <Fact>
    Public Sub FindAndReplaceOnATextFile()
        Dim lvFile As String = Path.GetTempFileName()
        File.WriteAllLines(lvFile, {"X[X] Y[Y]", "[X];[X]"})
        Dim lvError As String = Nothing
        Dim lvLines As List(Of String) = lib_IO.ReadTextFileByLine(lvFile, lvError)
        Dim lvPairs As New List(Of obj_FindReplace) From {New obj_FindReplace("[X]", "1.5"), New obj_FindReplace("[Y]", "-2")}

        ' Returns new lines with every pair applied and leaves the input list untouched.
        Assert.Equal({"X1.5 Y-2", "1.5;1.5"}, lib_IO.FindAndReplace(lvLines, lvPairs))
        Assert.Equal("X[X] Y[Y]", lvLines(0))
        ' One Replace per pair would give "ab". The result "a" shows that replacing repeats, as ab
        ' to a turns abbb into abb, then ab, then a.
        Assert.Equal("a", lib_IO.FindAndReplace("abbb", New List(Of obj_FindReplace) From {New obj_FindReplace("ab", "a"), New obj_FindReplace("bb", "b")}))
        ' An empty search text makes the whole call return Nothing.
        Assert.Null(lib_IO.FindAndReplace(lvLines, New List(Of obj_FindReplace) From {New obj_FindReplace("", "x")}))
    End Sub

    <Fact>
    Public Sub ListSortComparesGroupedNumbersAndLeavesTheCulture()
        Dim lvCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' In German culture the comma is the decimal separator, yet "1,200" must sort after 300,
        ' so it is compared as a grouped number.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Using lvForm As New Form(), lvList As New ListView() With {.View = View.Details}
                lvForm.Controls.Add(lvList)
                lvForm.Show()
                lvList.Columns.Add("Length")
                lvList.Items.AddRange({New ListViewItem("1,200"), New ListViewItem("300"), New ListViewItem("20")})
                Dim lvSortingColumn As ColumnHeader = Nothing
                ' The first click on a column sorts ascending and returns that order.
                Assert.Equal(SortOrder.Ascending, lib_Forms.ListView_ColumnClick(lvList, 0, lvSortingColumn))
                Assert.Equal({"20", "300", "1,200"}, lvList.Items.Cast(Of ListViewItem).Select(Function(lvItem) lvItem.Text))
                Assert.Equal("de-DE", Threading.Thread.CurrentThread.CurrentCulture.Name)
            End Using
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = lvCulture
        End Try
    End Sub

    <Fact>
    Public Sub TreeNodeDropsOntoAnotherNodeButNotIntoItself()
        Using lvForm As New Form(), lvTree As New TreeView() With {.Dock = DockStyle.Fill}
            lvForm.Controls.Add(lvTree)
            Dim lvLasts As TreeNode = lvTree.Nodes.Add("Lasts")
            Dim lvSize As TreeNode = lvLasts.Nodes.Add("Size 40")
            Dim lvSoles As TreeNode = lvTree.Nodes.Add("Soles")
            lvTree.ExpandAll()
            lvForm.Show()
            ' Lets the form lay out so that node bounds are real before points are taken from
            ' them.
            Application.DoEvents()
            Dim lvDrop = Sub(ivTarget As TreeNode)
                             ' DragEventArgs carries screen coordinates, so a point inside the
                             ' target node is converted from client coordinates.
                             Dim lvAt As Drawing.Point = lvTree.PointToScreen(New Drawing.Point(ivTarget.Bounds.X + 2, ivTarget.Bounds.Y + ivTarget.Bounds.Height \ 2))
                             lib_Forms.DragDrop_DragDrop(lvTree, New DragEventArgs(New DataObject(lvLasts), 0, lvAt.X, lvAt.Y, DragDropEffects.Move, DragDropEffects.Move))
                         End Sub

            ' Dropping a node onto its own child must change nothing.
            lvDrop(lvSize)
            Assert.Equal({"Lasts", "Soles"}, lvTree.Nodes.Cast(Of TreeNode).Select(Function(lvNode) lvNode.Text))
            Assert.Equal("Size 40", lvLasts.Nodes.Cast(Of TreeNode).Single().Text)
            lvDrop(lvSoles)
            ' Dropping onto another root node moves the dragged node, with its children, under it
            ' and leaves a single root.
            Assert.Equal("Soles\Lasts\Size 40", lvTree.Nodes.Cast(Of TreeNode).Single().Nodes(0).Nodes(0).FullPath)
        End Using
    End Sub

    <Fact>
    Public Sub MathFormatsAndComparesWithinTolerance()
        Assert.Equal("1.50", lib_Math.FormatNumber(1.5, 2))
        ' Half values round to even, so 2.5 gives 2.
        Assert.Equal("2", lib_Math.FormatNumber(2.5, 0))
        Assert.Equal("-0.333", lib_Math.FormatNumber(-1 / 3, 3))
        ' The values differ by 0.42, within 0.5, so they are on tolerance; a larger gap reports
        ' whether the first value is higher or lower.
        Assert.Equal(lib_Math.eToleranceResult.OnTolerance, lib_Math.IsOnTolerance(10.04, 10.46, 0.5))
        Assert.Equal(lib_Math.eToleranceResult.Higher, lib_Math.IsOnTolerance(11, 10, 0.5))
        Assert.Equal(lib_Math.eToleranceResult.Lower, lib_Math.IsOnTolerance(10, 11, 0.5))
        Assert.Equal(5, lib_Math.NrOfDecimalPoints(0.00001))
        Assert.Equal(lib_Math.eToleranceResult.Lower, lib_Math.IsOnTolerance(1.2, 1.4, 0.00001))
        Dim lvDate As Date
        ' Formatting and parsing keep the instant: converting the parsed value to UTC gives back
        ' the original clock time.
        Assert.True(lib_Math.DateTryParse(lib_Math.FormatDate(New Date(2026, 12, 15, 1, 2, 3, DateTimeKind.Utc)), lvDate))
        Assert.Equal(New Date(2026, 12, 15, 1, 2, 3), lvDate.ToUniversalTime)
    End Sub

End Class
