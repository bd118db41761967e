' Checks the value types XYZ, LWH, IJK, XYZIJKD and exPlane. Each must read back from the text and
' XML it writes, reject text meant for another type or another major version, and respond to
' transforms as a point or as a direction. Parsing writes into a ByRef variable, which is left as
' Nothing when parsing fails.
Imports Rhino.Geometry
Imports lanbeRex

Public Class ValueTypeTests

    <Fact>
    Public Sub ValueTypesReadBackTheirTextAndXML()
        Dim lvPoint As New XYZ(1.25, -2, 3)
        Dim lvSize As New LWH(250, 95.5, 0)
        Dim lvDirection As New IJK(0, 0.6, 0.8)
        Dim lvNormal As New XYZIJKD(1, 2, 3, 0, 0.6, 0.8, 1.5)
        ' A plane named "Side", turned a quarter about Z and placed at (5,2,0).
        Dim lvPlane As New exPlane("Side", New exPlane(New Plane(New Point3d(5, 2, 0), New Vector3d(0, 1, 0), New Vector3d(-1, 0, 0))))

        Dim lvXYZ As XYZ = Nothing, lvLWH As LWH = Nothing, lvIJK As IJK = Nothing
        Dim lvXYZIJKD As XYZIJKD = Nothing, lvExPlane As exPlane = Nothing
        ' Each value is written with a number of decimals and parsed back, then compared with a
        ' tolerance no finer than those decimals.
        Assert.True(XYZ.TryParse(lvPoint.ToString(4), lvXYZ) AndAlso lvXYZ.Equals(lvPoint, 0.0001))
        Assert.True(XYZ.ParseXML(lvPoint.ToXML(4), lvXYZ) AndAlso lvXYZ.Equals(lvPoint, 0.0001))
        Assert.True(LWH.TryParse(lvSize.ToString(3), lvLWH) AndAlso lvLWH.Equals(lvSize, 0.001))
        Assert.True(LWH.ParseXML(lvSize.ToXML(3), lvLWH) AndAlso lvLWH.Equals(lvSize, 0.001))
        Assert.True(IJK.TryParse(lvDirection.ToString(3), lvIJK) AndAlso lvIJK.Equals(lvDirection, 0.001))
        Assert.True(XYZIJKD.TryParse(lvNormal.ToString(3), lvXYZIJKD) AndAlso lvXYZIJKD.Equals(lvNormal, 0.001))
        Assert.True(XYZIJKD.ParseXML(lvNormal.ToXML(3), lvXYZIJKD) AndAlso lvXYZIJKD.Equals(lvNormal, 0.001))
        ' exPlane.Equals takes a distance tolerance and an angle tolerance, and the name must
        ' survive as well.
        Assert.True(exPlane.TryParse(lvPlane.ToString(6), lvExPlane) AndAlso lvExPlane.Equals(lvPlane, 0.001, 0.1))
        Assert.Equal("Side", lvExPlane.Name)
        Assert.True(exPlane.ParseXML(lvPlane.ToXML(6), lvExPlane) AndAlso lvExPlane.Equals(lvPlane, 0.001, 0.1))
        Assert.Equal("Side", lvExPlane.Name)
    End Sub

    <Fact>
    Public Sub ParsersTakeOnlyTheirOwnFormsAndMajorVersion7()
        Dim lvXYZ As XYZ = Nothing, lvLWH As LWH = Nothing
        ' Comma text is accepted by XYZ but not by LWH. Mixing an apostrophe with commas is
        ' rejected and leaves the output as Nothing.
        Assert.True(XYZ.TryParse("1,2,3", lvXYZ))
        Assert.False(LWH.TryParse("1,2,3", lvLWH))
        Assert.False(XYZ.TryParse("1'2,3", lvXYZ))
        Assert.Null(lvXYZ)

        Dim lvXML As String = New XYZ(1, 2, 3).ToXML(3)
        ' Changing the major version from 7 to 6 makes ParseXML fail.
        Assert.False(XYZ.ParseXML(lvXML.Replace("<Version>7.", "<Version>6."), lvXYZ))
        Assert.Null(lvXYZ)
        ' A missing <Y> element is read as 0.
        Assert.True(XYZ.ParseXML(lvXML.Replace("<Y>2.000</Y>", ""), lvXYZ))
        Assert.True(lvXYZ.Equals(New XYZ(1, 0, 3), 0.001))
    End Sub

    <Fact>
    Public Sub TransformsMovePointsAndTurnDirections()
        Dim lvTurn As Transform = Transform.Rotation(Math.PI / 2, New Point3d(0, 0, 0))
        ' A quarter turn about Z moves the point from (2,0,0) to (0,2,0) and turns the direction
        ' from X to Y, leaving the last value 1.5 unchanged.
        Dim lvNormal As New XYZIJKD(2, 0, 0, 1, 0, 0, 1.5)
        lvNormal.Transform(lvTurn)
        Assert.True(lvNormal.Equals(New XYZIJKD(0, 2, 0, 0, 1, 0, 1.5), 0.000001))

        Dim lvDirection As New IJK(0, 0, 1)
        ' A translation leaves a direction unchanged.
        lvDirection.Transform(Transform.Translation(5, 5, 5))
        Assert.True(lvDirection.Equals(IJK.ZAxis, 0.000001))

        Dim lvPlane As exPlane = exPlane.WorldXY
        Dim lvTilted As Plane = Plane.WorldXY
        ' A 0.5 degree turn passes with an angle tolerance of 1.0 and fails with 0.1, so the angle
        ' tolerance is in degrees.
        lvTilted.Transform(Transform.Rotation(Rhino.RhinoMath.ToRadians(0.5), New Point3d(0, 0, 0)))
        Assert.True(lvPlane.Equals(lvTilted, 0.001, 1.0))
        Assert.False(lvPlane.Equals(lvTilted, 0.001, 0.1))
        ' The last value is compared too: 1.5 against 1.6 with a tolerance of 0.01 is unequal.
        Assert.False(lvNormal.Equals(New XYZIJKD(0, 2, 0, 0, 1, 0, 1.6), 0.01))
    End Sub

End Class
