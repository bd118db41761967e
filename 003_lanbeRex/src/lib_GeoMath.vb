Imports Rhino
Imports Rhino.Geometry


''' <summary>
''' Mathematic Library with functions like len, angle or area calculation.
''' </summary>
''' <remarks>Library of lanbeRex</remarks>
Public NotInheritable Class lib_GeoMath

#Region "Methods_Private"

#End Region


#Region "Methods_Public"

    ''' <summary>
    ''' '''  Calculates angle between two 2d points in radiant
    ''' </summary>
    ''' <param name="ivPt1"></param>
    ''' <param name="ivPt2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Angle(ivPt1 As Point2d, ivPt2 As Point2d) As Double

        ' Returns the direction from ivPt1 to ivPt2, measured counterclockwise from the positive X
        ' axis and normalized to the range 0 to 2π.
        Try

            Dim dx As Double = ivPt2.X - ivPt1.X
            Dim dY As Double = ivPt2.Y - ivPt1.Y

            'calculate hypotenuse with PYTHAGORAS
            Dim Hypotenuse As Double = Math.Sqrt((dx ^ 2) + (dY ^ 2))
            Dim sintheta As Double = Math.Abs(dY / Hypotenuse)
            Dim costheta As Double = Math.Abs(dx / Hypotenuse)
            ' A dx of 0 gives ±Infinity, so Atan yields ±π/2 without throwing; identical points
            ' give 0/0 = NaN, which flows through as the result.
            Dim tantheta As Double = dY / dx
            Dim ArcTanTheta As Double = Math.Atan(tantheta)


            ' Atan only covers -π/2 to π/2, so the quadrant of (dx, dY) picks the correction:
            ' dx=-1, dY=1 gives Atan(-1) = -π/4, plus π = 3π/4; dx=1, dY=-1 gives -π/4 plus 2π =
            ' 7π/4.
            If dx >= 0 And dY >= 0 Then 'oben rechts
            ElseIf dx < 0 And dY >= 0 Then 'oben links
                ArcTanTheta = Math.PI + ArcTanTheta
            ElseIf dx < 0 And dY < 0 Then 'unten links
                ArcTanTheta = Math.PI + ArcTanTheta
            ElseIf dx >= 0 And dY < 0 Then 'unten rechts
                ArcTanTheta = 2 * Math.PI + ArcTanTheta
            Else
            End If

            Angle = ArcTanTheta
        Catch ex As Exception
            GoTo EndSub
        End Try

        Return Angle

EndSub:
        Return Double.NaN

    End Function

    ''' <summary>
    ''' Ignores Z and measures the angle between the points projected onto the XY plane.
    ''' </summary>
    Public Shared Function Angle(ivPt1 As Point3d, ivPt2 As Point3d) As Double

        Try
            Dim Pt1 As Point2d = New Point2d(ivPt1.X, ivPt1.Y)
            Dim Pt2 As Point2d = New Point2d(ivPt2.X, ivPt2.Y)
            Angle = Angle(Pt1, Pt2)
        Catch ex As Exception
            GoTo EndSub
        End Try

        Return Angle

EndSub:
        Return Double.NaN

    End Function

    Public Shared Function MidPoint(ivLine As Line) As Point3d

        Try
            ' Each coordinate is From minus half the From-To difference, which is their average:
            ' From (0,0,0) and To (4,2,0) give (2,1,0).
            Dim x As Double = ivLine.From.X - ((ivLine.From.X - ivLine.To.X) / 2)
            Dim y As Double = ivLine.From.Y - ((ivLine.From.Y - ivLine.To.Y) / 2)
            Dim z As Double = ivLine.From.Z - ((ivLine.From.Z - ivLine.To.Z) / 2)
            MidPoint = New Point3d(x, y, z)
            Return MidPoint
        Catch ex As Exception
            GoTo EndSub
        End Try

EndSub:
        Return Point3d.Unset

    End Function

    Public Shared Function MidPoint(ivPt1 As Point3d, vPt2 As Point3d) As Point3d

        Try
            ' Delegates to the Line overload so both midpoint forms share one formula.
            Dim tmpViewLine As New Line(ivPt1, vPt2)
            MidPoint = lib_GeoMath.MidPoint(tmpViewLine)
            Return MidPoint
        Catch ex As Exception
            GoTo EndSub
        End Try

EndSub:
        Return Point3d.Unset

    End Function

    ''' <summary>
    ''' Search the point in the middle of a curve. If the curve is a closed or periodic closed curve,
    ''' the target point should be on the opposite site of the start/end point
    ''' </summary>
    ''' <param name="ivCurve"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function MidPoint(ivCurve As Curve) As Point3d
        Try
            Dim dLen As Double = ivCurve.GetLength
            Dim pts() As Point3d = Nothing
            ' includeEnds False leaves out the start point, so pts(0) is the point at half the arc
            ' length; if no points come back, indexing pts throws and the result is Point3d.Unset.
            ivCurve.DivideByLength(dLen / 2, False, pts)
            Return pts(0)

        Catch ex As Exception
            GoTo EndSub
        End Try

EndSub:
        Return Point3d.Unset


    End Function

    ''' <summary>
    ''' Tries the line through every pair of distinct points and keeps the tightest fit; iovAverage
    ''' receives the winning mean inlier distance, or stays Double.MaxValue when no pair qualifies,
    ''' in which case Line.Unset is returned.
    ''' </summary>
    Public Shared Function AverageLine(ivPoints As List(Of Point3d), ByRef iovAverage As Double) As Line
        Try
            Dim Line_ As Line = Line.Unset
            Dim pt As Point3d
            Dim tmpLine As Line
            Dim PtCloud As PointCloud = New PointCloud(ivPoints)
            Dim BB_ As BoundingBox = PtCloud.GetBoundingBox(True)
            ' Grows the box so extended candidate lines reach well past every point; the returned
            ' line spans this enlarged box rather than the input points.
            BB_.Inflate(BB_.Diagonal.Length)

            iovAverage = Double.MaxValue

            For i = 0 To ivPoints.Count - 2
                ' j starts at i, but that self-pair is dropped by the tolerance test below, as is
                ' any pair closer than the model absolute tolerance.
                For j = i To ivPoints.Count - 1

                    If ivPoints(i).DistanceTo(ivPoints(j)) <= RhinoDoc.ActiveDoc.ModelAbsoluteTolerance Then
                    Else

                        tmpLine = New Line(ivPoints(i), ivPoints(j))
                        tmpLine.ExtendThroughBox(BB_)
                        Dim dist_ As Double = 0
                        Dim num As Integer = 0
                        For n = 0 To ivPoints.Count - 1
                            ' False measures to the infinite line, not the finite segment.
                            pt = tmpLine.ClosestPoint(ivPoints(n), False)
                            Dim dist = pt.DistanceTo(ivPoints(n))
                            ' Points within 100 times the model absolute tolerance count as
                            ' inliers; the two defining points lie on the line, so num is at least
                            ' 2 and the division below has a nonzero divisor.
                            If dist < RhinoDoc.ActiveDoc.ModelAbsoluteTolerance * 100 Then
                                num += 1
                                dist_ += dist
                            End If
                        Next
                        dist_ /= num
                        ' A candidate needs a strict majority of inliers: with 5 points num must
                        ' be 3 or more, since 5 / 2 is 2.5.
                        If num > ivPoints.Count / 2 Then
                            If dist_ < iovAverage Then
                                iovAverage = dist_
                                Line_ = New Line(tmpLine.From, tmpLine.To)
                            End If
                        End If
                    End If
                Next
            Next
            Return Line_

        Catch ex As Exception
            GoTo EndSub
        End Try

EndSub:
        Return Line.Unset

    End Function

    ''' <summary>
    ''' Fits circles through spaced point triples and keeps the one with the smallest mean distance
    ''' from all points, reporting that mean in iovAverage.
    ''' </summary>
    Public Shared Function AverageCircle(ivPoints As List(Of Point3d), ByRef iovAverage As Double) As Circle
        Try


            Dim Circle_ As Circle = Circle.Unset
            Dim pt As Point3d
            Dim tmpCircle As Circle
            iovAverage = Double.MaxValue
            ' num is the point count divided by 3, rounded down: 10 points give num 3.
            Dim num As Integer = (ivPoints.Count - (ivPoints.Count Mod 3)) / 3
            Dim b As Integer

            ' The loop runs num+1 times, taking points i, i+num and i+2·num with the last index
            ' clamped, so with 9 points i=3 uses 3, 6 and 8. An empty list throws on the first
            ' index and returns Circle.Unset.
            For i = 0 To num
                b = i + num * 2
                If b > ivPoints.Count - 1 Then b = ivPoints.Count - 1
                tmpCircle = New Circle(ivPoints(i), ivPoints(i + num), ivPoints(b))

                Dim dist_ As Double = 0
                Dim num_ As Integer = 0
                For n = 0 To ivPoints.Count - 1
                    pt = tmpCircle.ClosestPoint(ivPoints(n))
                    Dim dist = pt.DistanceTo(ivPoints(n))
                    ' Every point is counted, so num_ equals the point count and the majority test
                    ' below passes for any non-empty list; dist_ becomes the mean distance over
                    ' all points.
                    num_ += 1
                    dist_ += dist

                Next
                dist_ /= num_
                If num_ > ivPoints.Count / 2 Then
                    If dist_ < iovAverage Then
                        iovAverage = dist_
                        ' The three-point circle is kept with its own plane, so its
                        ' orientation follows the points.
                        Circle_ = tmpCircle
                    End If
                End If
            Next
            Return Circle_

        Catch ex As Exception
            GoTo EndSub
        End Try

EndSub:
        Return Circle.Unset

    End Function


    ''' <summary>
    ''' Linear scan; the strict comparison keeps the first of equally distant points, and an empty
    ''' list returns Point3d.Unset.
    ''' </summary>
    Public Shared Function ClosestPoint(ivPt3D As Point3d, ivPoints As List(Of Point3d)) As Point3d
        Try
            Dim ClosestPt As Point3d = Point3d.Unset
            Dim dMinDist As Double = Double.MaxValue
            Dim Pt As Point3d
            Dim ptDist As Double
            For i As Integer = 0 To ivPoints.Count - 1
                Pt = ivPoints(i)
                ptDist = Pt.DistanceTo(ivPt3D)
                If dMinDist > ptDist Then
                    dMinDist = ptDist
                    ClosestPt = New Point3d(Pt)
                End If
            Next
            Return ClosestPt

        Catch ex As Exception
            GoTo EndSub
        End Try

EndSub:
        Return Point3d.Unset
    End Function


    Public Shared Function AverageDistance(ivPoints As List(Of Point3d), ivTestPoint As Point3d) As Double
        Try
            Dim total_dist As Double
            For i = 0 To ivPoints.Count - 1
                ' Each distance is divided by the count before summing: distances 2 and 4 give 1 +
                ' 2 = 3. An empty list skips the loop and returns 0.
                total_dist += ivTestPoint.DistanceTo(ivPoints(i)) / ivPoints.Count
            Next
            AverageDistance = total_dist
        Catch ex As Exception
            GoTo EndSub
        End Try


        Return AverageDistance

EndSub:
        Return Double.NaN
    End Function

    ''' <summary>
    ''' Converts ivValue from ivUnits into the active document's model units using meters-per-unit
    ''' ratios: 5 meters into a millimeter document is 5 × (1 / 0.001) = 5000.
    ''' </summary>
    Public Shared Function ToDocUnits(ivUnits As UnitSystem, ivValue As Double, Optional optDecimalResolution As Integer = 9) As Decimal
        Try
            Dim tmpValue As Decimal
            Dim dScaleDocUnits As Double = Rhino.RhinoMath.MetersPerUnit(Rhino.RhinoDoc.ActiveDoc.ModelUnitSystem)
            Dim dScaleContentUnits As Double = Rhino.RhinoMath.MetersPerUnit(ivUnits)
            Dim s As String
            tmpValue = ivValue * (dScaleContentUnits / dScaleDocUnits)
            ' Formats to optDecimalResolution + 1 decimal places and parses back, rounding the
            ' Decimal; both steps follow the current culture's number format.
            s = FormatNumber(tmpValue.ToString, optDecimalResolution + 1)
            tmpValue = Decimal.Parse(s)
            ToDocUnits = tmpValue
        Catch ex As Exception
            GoTo EndSub
        End Try
        Return ToDocUnits
' Nothing as a Decimal is 0, so a failed conversion reads as zero.
EndSub:
        Return Nothing
    End Function


    Public Shared Function ToLocalUnits(ivUnits As UnitSystem, ivValue As Double, Optional optDecimalResolution As Integer = 9) As Decimal
        Try
            Dim tmpValue As Decimal
            Dim dScaleDocUnits As Double = Rhino.RhinoMath.MetersPerUnit(Rhino.RhinoDoc.ActiveDoc.ModelUnitSystem)
            Dim dScaleContentUnits As Double = Rhino.RhinoMath.MetersPerUnit(ivUnits)
            Dim s As String
            tmpValue = ivValue * (dScaleDocUnits / dScaleContentUnits)
            s = FormatNumber(tmpValue.ToString, optDecimalResolution + 1)
            tmpValue = Decimal.Parse(s)
            ToLocalUnits = tmpValue
        Catch ex As Exception
            GoTo EndSub
        End Try

        Return ToLocalUnits
EndSub:
        Return Nothing
    End Function


    Public Shared Function ToMetricUnits(ivUnits As UnitSystem, ivValue As Double) As Decimal
        Try
            Dim dScaleContentUnits As Double = Rhino.RhinoMath.MetersPerUnit(ivUnits)
            Dim tmpValue As Decimal
            ' Dividing by 0.001 turns meters into millimeters, so 2 inches give 2 / 0.001 × 0.0254
            ' = 50.8; unlike the other conversions, no rounding is applied.
            tmpValue = ivValue / 0.001 * dScaleContentUnits

            Return tmpValue
        Catch ex As Exception
            GoTo EndSub
        End Try

        Return ToMetricUnits
EndSub:
        Return Nothing

    End Function

    ''' <summary>
    ''' Converts UnitSystem into unit string
    ''' </summary>
    ''' <param name="ivUnits"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UnitsToShortString(ivUnits As UnitSystem) As String

        Try
            ' Ten unit systems are mapped; any other value leaves the Select without returning and
            ' falls through to EndSub, giving Nothing.
            Select Case ivUnits
                Case UnitSystem.Millimeters : Return "mm"
                Case UnitSystem.Centimeters : Return "cm"
                Case UnitSystem.Meters : Return "m"
                Case UnitSystem.Kilometers : Return "km"
                Case UnitSystem.Inches : Return "in"
                Case UnitSystem.Feet : Return "ft"
                Case UnitSystem.Miles : Return "mi"
                Case UnitSystem.Microns : Return "mic"
                Case UnitSystem.Microinches : Return "microinch(es)"
                Case UnitSystem.Mils : Return "mil(s)"
            End Select
        Catch ex As Exception
            GoTo EndSub
        End Try

EndSub:
        Return Nothing
    End Function

#End Region

End Class
