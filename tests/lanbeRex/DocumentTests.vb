' Checks the lib_Rhino document helpers against fresh RhinoDoc instances, covering layer paths and
' inherited layer state, grouped copies, name and style lookups, osnap settings, localized text
' and curve repair. Each test creates its own document and then calls the helpers without passing
' it, so the expectations rely on the helpers acting on the document just created. The repair
' tests run obj_RepairCurves over two nearly closed pieces to check success, cancellation and
' failure, and they dispose the repairer each time.
Imports Rhino
Imports Rhino.DocObjects
Imports Rhino.Geometry
Imports lanbeRex

Public Class DocumentTests

    <Fact>
    Public Sub LayerPathBuildsTheBranchOnceAndFindsItAgain()
        Dim lvDoc As New RhinoDoc()
        ' Asking for a nested path creates each missing parent. A path with spaces and single
        ' colons resolves to the same layer, and a blank path yields −1.
        Dim lvLeft As Integer = lib_Rhino.Layer_GetIndex("Last::Side::Left")
        Assert.Equal("Last::Side::Left", lvDoc.Layers(lvLeft).FullPath)
        Assert.Equal(lvLeft, lib_Rhino.Layer_GetIndex(" Last:Side:Left "))
        ' "Last::Side" was created along the way, so the helper finds that layer instead of making
        ' another.
        Assert.Equal(lvDoc.Layers.FindByFullPath("Last::Side", -1), lib_Rhino.Layer_GetIndex("Last::Side"))
        Assert.Equal(-1, lib_Rhino.Layer_GetIndex(" "))
    End Sub

    <Fact>
    Public Sub HiddenOrLockedParentPassesDown()
        Dim lvDoc As New RhinoDoc()
        Dim lvLeft As Integer = lib_Rhino.Layer_GetIndex("Last::Side::Left")
        Dim lvLast As Layer = lvDoc.Layers(lvDoc.Layers.FindByFullPath("Last", -1))
        ' State is read through parents: hiding and locking "Last" makes its grandchild report
        ' hidden and locked, while layer 0 stays unlocked.
        lvLast.IsVisible = False
        lvLast.IsLocked = True
        Assert.False(lib_Rhino.Layer_IsVisible(lvLeft))
        Assert.True(lib_Rhino.Layer_IsLocked(lvLeft))
        Assert.False(lib_Rhino.Layer_IsLocked(0))

        ' Forcing the child visible also switches its hidden parent back on.
        lib_Rhino.Layer_ForceVisibility(lvLeft)
        Assert.True(lvLast.IsVisible)
        Assert.True(lib_Rhino.Layer_IsVisible(lvLeft))
    End Sub

    <Fact>
    Public Sub CopiesGoIntoNewGroupsTogether()
        Dim lvDoc As New RhinoDoc()
        lvDoc.Groups.Add("Heel")
        Dim lvAttributes As New ObjectAttributes With {.Name = "Heel"}
        ' Both originals are named "Heel" and share the group "Heel" at index 0.
        lvAttributes.AddToGroup(lvDoc.Groups.FindName("Heel").Index)
        Dim lvA As RhinoObject = lvDoc.Objects.Find(lvDoc.Objects.Add(New LineCurve(New Point3d(0, 0, 0), New Point3d(1, 0, 0)), lvAttributes))
        Dim lvB As RhinoObject = lvDoc.Objects.Find(lvDoc.Objects.Add(New LineCurve(New Point3d(0, 1, 0), New Point3d(1, 1, 0)), lvAttributes))

        Dim lvNewIds As List(Of Guid) = Nothing
        ' Copying both objects in one call gives one new group, "Heel1", that holds both copies.
        ' The originals stay in group 0.
        Assert.Equal(2, lib_Rhino.CopyObjects(New List(Of RhinoObject) From {lvA, lvB}, lvNewIds))
        Dim lvGroup As Integer = lvDoc.Groups.FindName("Heel1").Index
        Assert.Equal({lvGroup}, lvDoc.Objects.Find(lvNewIds(0)).Attributes.GetGroupList())
        Assert.Equal({lvGroup}, lvDoc.Objects.Find(lvNewIds(1)).Attributes.GetGroupList())
        Assert.Equal({0}, lvA.Attributes.GetGroupList())
        ' By default names match regardless of case, finding the two originals and the two copies.
        ' With the second argument True, the upper-case "HEEL" finds nothing.
        Assert.Equal(4, lib_Rhino.FindByName("HEEL").Length)
        Assert.Empty(lib_Rhino.FindByName("HEEL", True))
        ' "Heel" and "Heel1" are taken, so the next free group name is "Heel2".
        Assert.Equal("Heel2", lib_Rhino.Group_GetName("Heel"))
    End Sub

    <Fact>
    Public Sub DimStyleIsFoundByNameOrFallsBackToTheCurrent()
        Dim lvDoc As New RhinoDoc()
        lvDoc.DimStyles.Add(New DimensionStyle With {.Name = "Last Text"}, False)
        ' The added style lands at index 1 and is found regardless of case. An unknown style name
        ' falls back to the current style, and an unknown font family gives Nothing.
        Assert.Equal(1, lib_Rhino.Font("last text").Index)
        Assert.Equal(1, lib_Rhino.DimStyles_Index("LAST TEXT"))
        Assert.Equal(lvDoc.DimStyles.Current.Index, lib_Rhino.DimStyles_Index("No Such Style"))
        Assert.Null(lib_Rhino.Font("No Such Font Family"))
    End Sub

    <Fact>
    Public Sub OsnapStatesAreSetAndRestored()
        ApplicationSettings.ModelAidSettings.Osnap = False
        ApplicationSettings.ModelAidSettings.Ortho = False
        ApplicationSettings.CursorTooltipSettings.TooltipsEnabled = False
        ' Constructing the states object applies the requested osnap, ortho and tooltip settings
        ' immediately. RestoreStates puts back the values that were in place before, here all
        ' False.
        Dim lvStates As New obj_OsnapStates_CursorTooltip(True, ApplicationSettings.OsnapModes.None, False, False, False, True)
        Assert.True(ApplicationSettings.ModelAidSettings.Osnap)
        Assert.True(ApplicationSettings.ModelAidSettings.Ortho)
        Assert.True(ApplicationSettings.CursorTooltipSettings.TooltipsEnabled)
        lvStates.RestoreStates()
        Assert.False(ApplicationSettings.ModelAidSettings.Osnap)
        Assert.False(ApplicationSettings.ModelAidSettings.Ortho)
        Assert.False(ApplicationSettings.CursorTooltipSettings.TooltipsEnabled)
    End Sub

    <Fact>
    Public Sub LocalizedTextIsFoundInEitherLanguage()
        Dim lvPairs() As Rhino.UI.LocalizeStringPair = {New Rhino.UI.LocalizeStringPair("Left", "Sinistra"), New Rhino.UI.LocalizeStringPair("Right", "Destra")}
        ' A pair matches on either of its two texts, ignoring case. No match gives −1.
        Assert.Equal(1, lib_Rhino.IndexOfLocalizeString(lvPairs, "destra"))
        Assert.Equal(0, lib_Rhino.IndexOfLocalizeString(lvPairs, "LEFT"))
        Assert.Equal(-1, lib_Rhino.IndexOfLocalizeString(lvPairs, "Up"))
        Using lvCombo As New ComboBox
            lvCombo.Items.AddRange(lvPairs)
            Assert.Equal(1, lib_Rhino.IndexOfLocalizeString(lvCombo, "Right"))
            ' Once the combo holds an item that is not a pair, the lookup returns −1 even for text
            ' that a pair would match.
            lvCombo.Items.Add("plain text")
            Assert.Equal(-1, lib_Rhino.IndexOfLocalizeString(lvCombo, "Right"))
        End Using
    End Sub

    ''' <summary>
    ''' Two open pieces in a new document: a square's halves whose ends meet but for the gap at the end.
    ''' </summary>
    Private Shared Function Pieces(ByVal ivGap As Double) As List(Of Guid)
        Dim lvDoc As New RhinoDoc()
        ' The second piece stops ivGap short of the first piece's start at the origin, so a gap of
        ' 0 would close the square.
        Return New List(Of Guid) From {lvDoc.Objects.AddCurve(New PolylineCurve({New Point3d(0, 0, 0), New Point3d(10, 0, 0), New Point3d(10, 10, 0)})),
                                       lvDoc.Objects.AddCurve(New PolylineCurve({New Point3d(10, 10, 0), New Point3d(0, 10, 0), New Point3d(0, ivGap, 0)}))}
    End Function

    <Fact>
    Public Sub OpenPiecesThatMeetAreRepairedIntoOneClosedCurve()
        Using lvRepair As New obj_RepairCurves(Pieces(0.005))
            ' The 0.005 gap is wider than the 0.001 tolerance passed in, yet the repair succeeds
            ' and closes the 10 × 10 square with length 40.
            Assert.True(lvRepair.Repair(0.001))
            Assert.True(lvRepair.ClosedCurve.IsClosed)
            Assert.Equal(40, lvRepair.ClosedCurve.GetLength(), 2)
        End Using
    End Sub

    <Fact>
    Public Sub CancelledRepairLeavesNoCurve()
        Using lvRepair As New obj_RepairCurves(Pieces(0.005))
            ' A tiny step makes the join passes up to MaxTolerance last about a second.
            Dim lvRepaired As Boolean = True
            Dim lvWorker As ComponentModel.BackgroundWorker = Nothing
            ' Repair runs while its progress form is shown. The callback keeps the form's worker
            ' and clicks Cancel.
            AnswerDialog(Of wf_RepairCurves_Process)(Sub() lvRepaired = lvRepair.Repair(0.00000001),
                                                     Sub(lvForm)
                                                         lvWorker = lvForm.bkWorker
                                                         lvForm.btCancel.PerformClick()
                                                     End Sub)
            Assert.False(lvRepaired)
            ' Cancelling makes Repair return False. Waiting for the worker to stop before reading
            ' ClosedCurve keeps the check from racing the background join.
            Assert.True(WaitFor(Function() Not lvWorker.IsBusy))
            Assert.Null(lvRepair.ClosedCurve)
        End Using
    End Sub

    <Fact>
    Public Sub PiecesThatDoNotMeetAreNotRepaired()
        Using lvRepair As New obj_RepairCurves(Pieces(1))
            ' A gap of 1 is too wide to bridge, so the repair fails and ClosedCurve stays Nothing.
            Assert.False(lvRepair.Repair(0.001))
            Assert.Null(lvRepair.ClosedCurve)
        End Using
    End Sub

End Class
