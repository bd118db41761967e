' Round-trips lists of command steps through XML and applies them to Rhino geometry, checking the
' exact coordinates that chained transforms and curve edits produce. ApplyCommand works on the
' geometry variable it is given, so steps run in list order and each one sees the previous result.
' The other tests cover four behaviours: conditions compare raw text, a failing step leaves the
' geometry as it was, list parsing drops an unknown command, and a changed version is rejected.
Imports Rhino
Imports Rhino.Geometry
Imports lanbeRex

Public Class CommandTests

    ''' <summary>
    ''' A closed 4 × 4 square in the XY plane whose fifth point repeats the first, so the curve
    ''' starts and ends at (0,0,0).
    ''' </summary>
    Private Shared Function Square() As GeometryBase
        Return New PolylineCurve({New Point3d(0, 0, 0), New Point3d(4, 0, 0), New Point3d(4, 4, 0), New Point3d(0, 4, 0), New Point3d(0, 0, 0)})
    End Function

    <Fact>
    Public Sub StepsSurviveXmlAndApplyToACurve()
        Dim lvSteps As New obj_CommandList
        lvSteps.Add(New obj_CommandItem With {.CommandType = obj_CommandItem.eCommandType.Move, .Point = New XYZ(10, 0, 5)})
        lvSteps.Add(New obj_CommandItem With {.CommandType = obj_CommandItem.eCommandType.Rotate, .Plane = exPlane.WorldXY, .Value = 90})
        lvSteps.Add(New obj_CommandItem With {.CommandType = obj_CommandItem.eCommandType.Mirror, .Plane = New exPlane(New XYZ(0, 0, 0), New XYZ(0, 1, 0), New XYZ(0, 0, 1))})
        lvSteps.Add(New obj_CommandItem With {.CommandType = obj_CommandItem.eCommandType.ToPlane, .Plane = New exPlane(New XYZ(0, 0, 1), New XYZ(1, 0, 1), New XYZ(0, 1, 1))})
        lvSteps.Add(New obj_CommandItem With {.CommandType = obj_CommandItem.eCommandType.CrvStartPoint, .Point = New XYZ(4, 14, 6)})
        lvSteps.Add(New obj_CommandItem With {.CommandType = obj_CommandItem.eCommandType.CrvDivideByCount, .Value = 8})

        Dim lvRead As obj_CommandList = Nothing
        ' The list must come back from its own XML equal to the original, so the steps applied
        ' below are the parsed ones.
        Assert.True(obj_CommandList.ParseXML(lvSteps.ToXML(6), lvRead))
        Assert.True(lvRead.Equals(lvSteps))

        ' Traced on the square: Move gives x 10..14, y 0..4, z 5. Rotate 90 about world Z gives x
        ' −4..0, y 10..14. Mirror in the plane spanned by Y and Z flips x back to 0..4. ToPlane
        ' onto the plane raised to z 1 lifts z to 6. The result is the box checked below.
        Dim lvGeometry As GeometryBase = Square()
        For i As Integer = 0 To lvRead.Count - 1
            Assert.True(lvRead(i).ApplyCommand(lvGeometry, 0.001), lvRead(i).ToListViewString())
        Next
        Dim lvPolyline As Polyline = Nothing
        Assert.True(CType(lvGeometry, Curve).TryGetPolyline(lvPolyline))
        ' Dividing the closed curve by 8 gives 9 points with the last equal to the first, and
        ' CrvStartPoint has moved the start to the corner (4,14,6).
        Assert.Equal(9, lvPolyline.Count)
        Assert.True(lvPolyline(0).DistanceTo(New Point3d(4, 14, 6)) < 0.000001)
        Assert.Equal(lvPolyline(0), lvPolyline(8))
        Dim lvBox As BoundingBox = lvGeometry.GetBoundingBox(True)
        Assert.True(lvBox.Min.DistanceTo(New Point3d(0, 10, 6)) < 0.000001)
        Assert.True(lvBox.Max.DistanceTo(New Point3d(4, 14, 6)) < 0.000001)
    End Sub

    <Fact>
    Public Sub StepWhosePlaneIsNoExPlaneWorksOnWorldXY()
        Dim lvGeometry As GeometryBase = New LineCurve(New Point3d(1, 0, 0), New Point3d(2, 0, 0))
        ' A plain string in Plane is not an exPlane, so the steps use WorldXY: (1,0,0) moves to
        ' (11,0,0), and a 90° turn about the origin takes it to (0,11,0).
        Assert.True(New obj_CommandItem With {.CommandType = obj_CommandItem.eCommandType.Move, .Point = New XYZ(10, 0, 0), .Plane = "Top"}.ApplyCommand(lvGeometry, 0.001))
        Assert.True(New obj_CommandItem With {.CommandType = obj_CommandItem.eCommandType.Rotate, .Plane = "Top", .Value = 90}.ApplyCommand(lvGeometry, 0.001))
        Assert.True(CType(lvGeometry, Curve).PointAtStart.DistanceTo(New Point3d(0, 11, 0)) < 0.000001)
    End Sub

    <Fact>
    Public Sub ConditionsCompareRawText()
        Dim lvItem As New obj_CommandItem
        ' Empty text passes. Spaces around the operator stay part of the operands, so "a = a"
        ' fails. A second operator fails, and so does no operator.
        Assert.True(lvItem.EvaluateCondition(""))
        Assert.True(lvItem.EvaluateCondition("a=a"))
        Assert.True(lvItem.EvaluateCondition("a<>b"))
        Assert.False(lvItem.EvaluateCondition("a = a"))
        Assert.False(lvItem.EvaluateCondition("a=b"))
        Assert.False(lvItem.EvaluateCondition("a=b=c"))
        Assert.False(lvItem.EvaluateCondition("a"))
    End Sub

    <Fact>
    Public Sub FailedCurveStepLeavesTheGeometry()
        Dim lvOpen As GeometryBase = New PolylineCurve({New Point3d(0, 0, 0), New Point3d(4, 0, 0), New Point3d(4, 4, 0)})
        Dim lvStep As New obj_CommandItem With {.CommandType = obj_CommandItem.eCommandType.CrvStartPoint, .Point = New XYZ(4, 0, 0)}
        ' On this open curve the start-point step fails, and the start stays at the origin.
        Assert.False(lvStep.ApplyCommand(lvOpen, 0.001))
        Assert.Equal(New Point3d(0, 0, 0), CType(lvOpen, Curve).PointAtStart)

        Dim lvPoint As GeometryBase = New Rhino.Geometry.Point(New Point3d(1, 2, 3))
        Dim lvDivide As New obj_CommandItem With {.CommandType = obj_CommandItem.eCommandType.CrvDivideByCount, .Value = 4}
        ' Dividing a point is refused, and the variable still holds the original Point.
        Assert.False(lvDivide.ApplyCommand(lvPoint, 0.001))
        Assert.IsType(Of Rhino.Geometry.Point)(lvPoint)
    End Sub

    <Fact>
    Public Sub ListXmlSkipsAnUnreadableStepAndRejectsAnotherVersion()
        Dim lvSteps As New obj_CommandList
        lvSteps.Add(New obj_CommandItem With {.CommandType = obj_CommandItem.eCommandType.Move, .Point = New XYZ(1, 2, 3)})
        lvSteps.Add(New obj_CommandItem With {.CommandType = obj_CommandItem.eCommandType.CrvDivideByCount, .Value = 5})
        Dim lvXML As String = lvSteps.ToXML(3)

        Dim lvRead As obj_CommandList = Nothing
        ' Renaming one command to an unknown type drops just that step, and parsing still succeeds
        ' with the remaining divide step.
        Assert.True(obj_CommandList.ParseXML(lvXML.Replace("<CommandType>Move</CommandType>", "<CommandType>Jump</CommandType>"), lvRead))
        Assert.Equal(1, lvRead.Count)
        Assert.Equal(obj_CommandItem.eCommandType.CrvDivideByCount, lvRead(0).CommandType)

        ' Changing the version prefix in the XML makes parsing fail and sets the output list to
        ' Nothing.
        Assert.False(obj_CommandList.ParseXML(lvXML.Replace("<Version>7.", "<Version>6."), lvRead))
        Assert.Null(lvRead)
    End Sub

End Class
