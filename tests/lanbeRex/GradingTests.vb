' Round-trips grading data through its string, CSV and XML forms and checks sizes computed from a
' reference size plus per-size increments. Each test builds an object, writes it out, parses it
' back with the matching ParseXML, ParseCSV or TryParse, and compares the result using Equals with
' a measurement tolerance where one is offered. One test repeats size snapping under several
' cultures, and another shows which rows of an older CSV layout are still read.
Imports System.Collections.Specialized
Imports lanbeRex

Public Class GradingTests

    Private Shared Function GradedTable() As obj_GradingIO
        Dim lvRange As obj_GradingRange = Nothing
        ' The range 40, 38, 42, 1 is read back from its own XML before use, so the table is built
        ' from parsed data.
        Assert.True(obj_GradingRange.ParseXML(New obj_GradingRange(40, 38, 42, 1).ToXML(2), lvRange))
        Dim lvSizes As obj_SizeList = lib_Grading.Grading_Compute(lvRange, New LWH(250, 95, 0), New LWH(6.5, 1.5, 0), 0.001)
        ' The reference dimensions 250 × 95 grow by 6.5 and 1.5 per size step.
        Return New obj_GradingIO(New LWH(250, 95, 0), lvRange, New LWH(6.5, 1.5, 0), lvSizes)
    End Function

    ''' <summary>
    ''' Compares the tables field by field, using 0.001 tolerance on measurements, and names the
    ''' index of any size that fails.
    ''' </summary>
    Private Shared Sub AssertSameTable(ivExpected As obj_GradingIO, ivRead As obj_GradingIO)
        Assert.Equal(ivExpected.GradingType, ivRead.GradingType)
        Assert.True(ivRead.Dimensions.Equals(ivExpected.Dimensions, 0.001) AndAlso ivRead.Increments.Equals(ivExpected.Increments, 0.001))
        Assert.True(ivRead.SizeRange.Equals(ivExpected.SizeRange))
        Assert.Equal(ivExpected.SizeList.Count, ivRead.SizeList.Count)
        For lvI As Integer = 0 To ivExpected.SizeList.Count - 1
            Assert.True(ivRead.SizeList(lvI).Equals(ivExpected.SizeList(lvI), 0.001), "size " & lvI)
        Next
    End Sub

    <Fact>
    Public Sub GradingComputeGradesSizesAroundTheReference()
        Dim lvRange As obj_GradingRange = Nothing
        Assert.True(obj_GradingRange.TryParse(New obj_GradingRange(40, 38, 42, 1).ToString(2), lvRange))
        Dim lvSizes As obj_SizeList = lib_Grading.Grading_Compute(lvRange, New LWH(250, 95, 0), New LWH(6.5, 1.5, 0), 0.001)

        Dim lvRead As obj_SizeList = Nothing
        Assert.True(obj_SizeList.ParseXML(lvSizes.ToXML(3), lvRead))
        ' Sizes 38 to 42 in steps of 1 give 5 rows. The reference size 40 sits at index 2 and is
        ' stored disabled.
        Assert.Equal(5, lvRead.Count)
        Assert.Equal(2, lvRead.IndexOf(40.0))
        Assert.False(lvRead(2).Enabled)
        ' Size 41 is one step up: 250 + 6.5 = 256.5 and 95 + 1.5 = 96.5. Size 38 is two steps
        ' down: 250 − 13 = 237 and 95 − 3 = 92. The 0.01 difference below exceeds the 0.001
        ' tolerance.
        Assert.True(lvRead(3).Equals(New obj_SizeItem(True, 41, New LWH(256.5, 96.5, 0)), 0.001))
        Assert.True(lvRead(0).Equals(New obj_SizeItem(True, 38, New LWH(237, 92, 0)), 0.001))
        Assert.False(lvRead(0).Equals(New obj_SizeItem(True, 38, New LWH(237.01, 92, 0)), 0.001))
        ' Remove finds a new copy of the last row, so it matches by value.
        lvRead.Remove(New obj_SizeItem(lvRead(4)))
        Assert.Equal(4, lvRead.Count)
    End Sub

    <Fact>
    Public Sub GradingSystemsReadBackFromSettingsAndXML()
        Dim lvSystems As New obj_GradingSystems
        lvSystems.Add(New obj_GradingSystemItem("Base", 1.5D, 0.5D, 0D))
        lvSystems.Add(New obj_GradingSystemItem("base (2)", 2D, 0D, 0.25D))

        Dim lvFromSettings As obj_GradingSystems = Nothing
        ' The settings string collection and the XML must each restore the same two systems,
        ' keeping every Id and the case of each name.
        Assert.True(obj_GradingSystems.TryParse(lvSystems.ToStringCollection(3), lvFromSettings))
        Dim lvFromXML As obj_GradingSystems = Nothing
        Assert.True(obj_GradingSystems.ParseXML(lvSystems.ToXML(3), lvFromXML))
        For Each lvRead As obj_GradingSystems In {lvFromSettings, lvFromXML}
            Assert.Equal(2, lvRead.Count)
            Assert.True(lvRead.IsValid)
            Assert.Equal(lvSystems(1).Id, lvRead(1).Id)
            Assert.Equal("base (2)", lvRead(1).UserName)
            Assert.True(lvRead(1).Increments.Equals(New LWH(2, 0, 0.25), 0.001))
        Next
        ' "Base" and "base (2)" count as taken regardless of case, so the next free name is "Base
        ' (3)". A name not yet used comes back unchanged.
        Assert.Equal("Base (3)", lvFromXML.GetUnusedName("Base"))
        Assert.Equal("Other", lvFromXML.GetUnusedName("Other"))
    End Sub

    <Fact>
    Public Sub GradingStandardReadsBackAndComputesSizes()
        Dim lvIncrements As obj_LastIncrements = Nothing
        Assert.True(obj_LastIncrements.TryParse(New obj_LastIncrements With {.StickLength = 6.5, .Width = 2}.ToString(3), lvIncrements))
        Dim lvStandard As New obj_GradingStandardItem(True, Guid.NewGuid.ToString.ToUpper, "Paris", lvIncrements, True, 44, 46)

        Dim lvRead As obj_GradingStandardItem = Nothing
        Assert.True(obj_GradingStandardItem.TryParse(lvStandard.ToString(3), lvRead))
        Assert.True(lvRead.AllowEdit)
        Assert.True(lvRead.Equals(lvStandard, 0.001))

        Dim lvBase As obj_LastDimensions = Nothing
        Assert.True(obj_LastDimensions.TryParse("45'300'290'100'250'300'400'5'7", lvBase))
        Dim lvList As obj_LastDimensionList = Nothing
        ' Sizes 44 to 46 in half steps give 5 rows, with 44.5 at index 1. That row lies half a
        ' size below the base at 45, e.g. 300 − 0.5 × 6.5 = 296.75 and 100 − 0.5 × 2 = 99.
        Assert.True(obj_LastDimensionList.TryParse(lvRead.ComputeSizes(lvBase, 0.001).ToString(3), lvList))
        Assert.Equal(5, lvList.Count)
        Assert.True(lvList(1).Equals(New obj_LastDimensions With {.Size = 44.5, .StickLength = 296.75, .BottomLength = 286.75, .Width = 99, .Ball = 249.5, .Waist = 299.5, .Instep = 399.5, .Toe = 5, .Heel = 7}, 0.001))
        Assert.Equal(46, lvList(4).Size)
    End Sub

    <Fact>
    Public Sub SizeValidateSnapsToTheStepAndClampsToTheRangeInEveryCulture()
        Dim lvCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            For Each lvName As String In {"en-US", "de-DE", "it-IT"}
                ' Snapping must not depend on the decimal separator, so every culture repeats the
                ' same checks. Finally restores the thread's original culture even if an assertion
                ' fails.
                Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(lvName)
                Dim lvHalf As New obj_GradingStandardItem(True, Guid.NewGuid.ToString, "Half", New obj_LastIncrements, True, 36, 46)
                ' With half sizes, values snap to the nearest 0.5: 40.2 to 40, 40.3 to 40.5 and
                ' 40.8 to 41. Results clamp to 36..46. Without half sizes, 40.6 rounds to 41.
                Assert.Equal(40.0D, lvHalf.SizeValidate(40.2))
                Assert.Equal(40.5D, lvHalf.SizeValidate(40.3))
                Assert.Equal(41.0D, lvHalf.SizeValidate(40.8))
                Assert.Equal(46D, lvHalf.SizeValidate(50))
                Assert.Equal(36D, lvHalf.SizeValidate(30))
                lvHalf.HalfSize = False
                Assert.Equal(41D, lvHalf.SizeValidate(40.6))
            Next
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = lvCulture
        End Try
    End Sub

    <Fact>
    Public Sub SamplesReadBackFromXML()
        Dim lvSamples As New obj_SampleList
        lvSamples.Add(New obj_Sample(1.5, -2, 3))
        lvSamples.Add(New obj_Sample(4, 5, 6.25))

        Dim lvRead As obj_SampleList = Nothing
        Assert.True(obj_SampleList.ParseXML(lvSamples.ToXML(3), lvRead))
        Assert.Equal(2, lvRead.Count)
        Assert.True(lvRead(0).Equals(lvSamples(0), 0.001) AndAlso lvRead(1).Equals(lvSamples(1), 0.001))
    End Sub

    <Fact>
    Public Sub SurfaceCurveOptionsReadBackTheirText()
        Dim lvOptions As New obj_SurfaceCurveOptions(obj_SurfaceCurveOptions.eSurfaceCurveOptions.Refit, 20, 0.05, 2)
        Dim lvRead As obj_SurfaceCurveOptions = Nothing
        Assert.True(obj_SurfaceCurveOptions.TryParse(lvOptions.ToString(3), lvRead))
        Assert.True(lvRead.Equals(lvOptions, 0.001))
        Assert.True(lvRead.IsValid)
        ' A refit tolerance of 0.0001 makes the options invalid and no longer equal to the
        ' original.
        lvRead.RefitTolerance = 0.0001
        Assert.False(lvRead.IsValid)
        Assert.False(lvRead.Equals(lvOptions, 0.001))
    End Sub

    <Fact>
    Public Sub GradingIOReadsBackCSVAndXML()
        Dim lvTable As obj_GradingIO = GradedTable()
        Assert.True(lvTable.IsValid)

        Dim lvFromCSV As obj_GradingIO = Nothing
        ' The table must survive both CSV and XML with the same grading type, dimensions,
        ' increments, range and every size.
        Assert.True(obj_GradingIO.ParseCSV(lvTable.ToCSV(3), lvFromCSV))
        AssertSameTable(lvTable, lvFromCSV)
        Dim lvFromXML As obj_GradingIO = Nothing
        Assert.True(obj_GradingIO.ParseXML(lvTable.ToXML(3), lvFromXML))
        AssertSameTable(lvTable, lvFromXML)
    End Sub

    <Fact>
    Public Sub GradingIOReadsALegacyCSV()
        ' The older layout separates fields with semicolons and accepts a comma decimal mark, as
        ' in "6,5". The row for size 40 carries a third measurement, which is read into the last
        ' field. The "41" row has no measurements and is dropped, which leaves 2 sizes.
        Dim lvLegacy As String = String.Join(Environment.NewLine, {
            "Version;CSV v2",
            "Method;LengthWidthHeight",
            "Dimensions;250;95",
            "Increments;6,5;1.5",
            "Grading Range;40;38;42;1",
            "Size;True;38;237;92",
            "Size;False;40;250;95;10",
            "Size;True;41"})
        Dim lvRead As obj_GradingIO = Nothing
        Assert.True(obj_GradingIO.ParseCSV(lvLegacy, lvRead))
        Assert.True(lvRead.IsValid)
        Assert.True(lvRead.Increments.Equals(New LWH(6.5, 1.5, 0), 0.001))
        Assert.True(lvRead.SizeRange.Equals(New obj_GradingRange(40, 38, 42, 1)))
        Assert.Equal(2, lvRead.SizeList.Count)
        Assert.True(lvRead.SizeList(1).Equals(New obj_SizeItem(False, 40, New LWH(250, 95, 10)), 0.001))

        ' Replacing the format tag with a version number makes the CSV rejected and sets the
        ' output to Nothing.
        Assert.False(obj_GradingIO.ParseCSV(lvLegacy.Replace("CSV v2", "6.0.0.0"), lvRead))
        Assert.Null(lvRead)
    End Sub

End Class
