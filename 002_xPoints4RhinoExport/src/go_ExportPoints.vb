' Turns selected Rhino geometry into a text file by expanding a template of token lines once per
' exported coordinate. go_ExportPoints_FilterObjects sorts the selection by type and layer path
' into coordinate sources, normal sources, thickness sources and magnets, then hands off to
' exportPoints. exportPoints samples each coordinate source into a list of exObjInfo (location,
' orientation plane, thickness) and aligns normals. It marks failures with text dots, applies the
' optional translation, rotation and unit scaling, and stores formatted bounding-box, translation
' and rotation strings in module fields. It then walks the template sections and calls
' ReplaceExpressions per line; that function reads those fields and the current object and
' coordinate indexes, so they must be set before it runs, and it advances the line counter and
' last-written values as it goes.
Imports torleRex.lib_IO
Imports lanbeRex
Imports xPoints4Rhino_Common
Imports Rhino
Imports Rhino.Geometry
Imports Rhino.DocObjects


Module go_ExportPoints

    ''' <summary>
    ''' Number of decimals handed to lib_Math.FormatNumber for every number that reaches the file;
    ''' copied from the settings before any template line is expanded.
    ''' </summary>
    Private _DecimalResolution As Integer
    ''' <summary>
    ''' Text put in place of '.' in formatted numbers; when it is '.' the formatted text is left as
    ''' it is.
    ''' </summary>
    Private _DecimalSeparator As String
    ''' <summary>
    ''' Taken once per export, so every [DATE(...)] token in one file shows the same instant.
    ''' </summary>
    Private _Date As Date
    ''' <summary>
    ''' Union of the bounding boxes of all selected objects, moved by the translation and the unit
    ''' scale in step with the coordinates; IF[XMIN...] style conditions compare against its raw
    ''' values.
    ''' </summary>
    Private _BBox As BoundingBox
    ''' <summary>
    ''' Formatted bounding box: minimum X, Y, Z in slots 0 to 2 and maximum X, Y, Z in slots 3 to 5.
    ''' </summary>
    Private _BBoxStr() As String
    ''' <summary>
    ''' Number the next [N] token receives; starts at 1, goes up once per line that holds [N], and
    ''' is stepped back after expansion so it holds the count of numbered lines for [NT].
    ''' </summary>
    Private _LineCounter As Integer
    ''' <summary>
    ''' Zero-based object and coordinate positions and the current object's coordinate count live at
    ''' module level because exportPoints loops with them directly and ReplaceExpressions reads them
    ''' for [P], [C], [CT] and IF conditions.
    ''' </summary>
    Private _ObjectIndex As Integer
    Private _CoordinateIndex As Integer
    Private _CoordinateCount As Integer
    ''' <summary>
    ''' Collects messages about unknown expressions, operators or numbers met while expanding
    ''' template lines, plus the per-kind failure counts; replaced by a new list at the start of
    ''' each export.
    ''' </summary>
    Private _DebugErrors As List(Of String)

    ''' <summary>
    ''' Formatted translation X, Y, Z; the [XT], [YT], [ZT] tokens and their IF conditions use
    ''' these.
    ''' </summary>
    Private _Transladation_Str() As String

    ''' <summary>
    ''' Unit normal of WorldXY after the global rotation; the numbers serve IF[IT...] style
    ''' comparisons and the strings fill [IT], [JT], [KT].
    ''' </summary>
    Private _Rotation_IJK() As Double
    Private _Rotation_IJK_Str() As String

    ''' <summary>
    ''' Euler ZYZ angles of the global rotation, in radians here and in degrees below, each kept as
    ''' a number for IF conditions and as text for tokens.
    ''' </summary>
    Private _Rotation_Euler_Radians() As Double
    Private _Rotation_Euler_Radians_Str() As String

    Private _Rotation_Euler_Degrees() As Double
    Private _Rotation_Euler_Degrees_Str() As String

    ''' <summary>
    ''' Yaw, pitch and roll of the global rotation, in radians here and degrees below, read by the
    ''' ψ, θ and φ tokens.
    ''' </summary>
    Private _Rotation_TaitBryan_Radians() As Double
    Private _Rotation_TaitBryan_Radians_Str() As String

    Private _Rotation_TaitBryan_Degrees() As Double
    Private _Rotation_TaitBryan_Degrees_Str() As String


    ''' <summary>
    ''' Last text written for each suppressible value; a [!name] token whose new text equals the
    ''' stored one is removed from the line instead. They are reset before template expansion so the
    ''' first occurrence always prints.
    ''' </summary>
    Private _Last_XYZ(2) As String
    Private _Last_Thickness As String
    Private _Last_IJK(2) As String
    Private _Last_Euler_Radians(2) As String
    Private _Last_Euler_Degrees(2) As String
    Private _Last_TaitBryan_Radians(2) As String
    Private _Last_TaitBryan_Degrees(2) As String

    Private Class exLine
        Private _Line As Line
        Private _Color As System.Drawing.Color
        Friend Sub New(ivLine As Line, ivObjAttributes As ObjectAttributes)
            _Line = New Rhino.Geometry.Line(ivLine.From, ivLine.To)
            ' The object's own colour counts only when its colour source is the object; for every
            ' other colour source the layer colour is used.
            If ivObjAttributes.ColorSource = ObjectColorSource.ColorFromObject Then
                _Color = ivObjAttributes.ObjectColor
            Else
                _Color = RhinoDoc.ActiveDoc.Layers(ivObjAttributes.LayerIndex).Color
            End If
        End Sub
        Friend Property Line As Line
            Get
                Line = _Line
            End Get
            Set(value As Line)
                _Line = value
            End Set
        End Property
        Friend Property Color As System.Drawing.Color
            Get
                Color = _Color
            End Get
            Set(value As System.Drawing.Color)
                _Color = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' One exported coordinate: its position, the plane whose axes and normal give its orientation,
    ''' the measured thickness, and whether the plane's normal came from a 3D object and so may be
    ''' replaced by normal unification.
    ''' </summary>
    Private Class exObjInfo

        Private _Location As Point3d
        Private _PlaneOnObject As Plane
        Private _Thickness As Double
        Private _NormalsFromObject As Boolean

        Friend Sub New(ivLocation As Point3d, ivPlaneOnObject As Plane, ivThickness As Double, ivUnifyNormals As Boolean)
            _Location = New Point3d(ivLocation)
            ' The plane is rebuilt from its origin and x and y axes, so its normal follows from
            ' those two axes.
            _PlaneOnObject = New Plane(ivPlaneOnObject.Origin, ivPlaneOnObject.XAxis, ivPlaneOnObject.YAxis)
            _Thickness = ivThickness
            ' The flag marks planes whose normal came from lib_3D.NormalAt, the only ones that
            ' unification later overwrites.
            _NormalsFromObject = ivUnifyNormals
        End Sub
        Friend Property Location As Point3d
            Get
                Location = _Location
            End Get
            Set(value As Point3d)
                _Location = value
            End Set
        End Property
        Friend Property PlaneOnObject As Plane
            Get
                PlaneOnObject = _PlaneOnObject
            End Get
            Set(value As Plane)
                _PlaneOnObject = value
            End Set
        End Property
        Friend Property Thickness As Double
            Get
                Thickness = _Thickness
            End Get
            Set(value As Double)
                _Thickness = value
            End Set
        End Property
        Friend Property NormalsFromObject As Boolean
            Get
                NormalsFromObject = _NormalsFromObject
            End Get
            Set(value As Boolean)
                _NormalsFromObject = value
            End Set
        End Property

        ''' <summary>
        ''' Applies a transform to location, plane and thickness together, returning False if the
        ''' transform is invalid, a step fails or an exception occurs; the callers in this module do
        ''' not check the result.
        ''' </summary>
        Friend Function Transform(vTrans As Transform) As Boolean
            Try
                If Not vTrans.IsValid Then GoTo ReturnFalse
                ' Thickness is carried as a segment along the plane normal so it follows the
                ' transform: thickness 2 under a scale of 0.001 becomes 0.002, while a translation
                ' keeps it at 2. A thickness of 0 gives a zero-length line that fails IsValid, so
                ' it stays 0.
                Dim res_line As New Line(_PlaneOnObject.Origin, _PlaneOnObject.Normal, _Thickness)
                If res_line.IsValid Then
                    If Not res_line.Transform(vTrans) Then GoTo ReturnFalse
                    _Thickness = res_line.Length
                End If
                ' _Location is a structure field, so Transform changes the stored point in place.
                _Location.Transform(vTrans)
                If Not _PlaneOnObject.Transform(vTrans) Then GoTo ReturnFalse
                Transform = True
            Catch ex As Exception
                GoTo ReturnFalse
            End Try
            Exit Function
ReturnFalse:
            Transform = False
        End Function
    End Class

    ''' <summary>
    ''' Samples, orients, transforms and formats the coordinates prepared by
    ''' go_ExportPoints_FilterObjects, then writes the file. Returns Nothing on success, the file
    ''' writer's message, or an exception message with stack trace; pressing Esc during sampling or
    ''' writing returns Nothing without writing the file.
    ''' </summary>
    Friend Function exportPoints(ivCP As cp_IOPoints) As String
        Dim xERR_TotalMessage As String = Nothing
        Try
            ' Empty input is reported by throwing, which the Catch at the end turns into the
            ' returned text with stack trace.
            If ivCP.Objects.Count = 0 Then Throw New Exception(MyPlugin.d.Get("No valid objects to export. Unable To proceed."))
            If ivCP.CoordinateObjs.Count = 0 Then Throw New Exception(MyPlugin.d.Get("No valid objects to export. Unable To proceed."))

            Dim xDateTime As Date = Now
            Dim xAttr As New Rhino.DocObjects.ObjectAttributes
            xAttr.ColorSource = ObjectColorSource.ColorFromObject
            Dim xCoordinates() As Rhino.Geometry.Point3d
            Dim xPointCloud As Rhino.Geometry.PointCloud
            Dim xLine As Line
            Dim xPoly As Rhino.Geometry.Polyline
            Dim xCrv As Rhino.Geometry.Curve
            Dim xSrf As Rhino.Geometry.Surface
            Dim xBrep As Rhino.Geometry.Brep
            Dim xObjInfoSubList As List(Of exObjInfo)
            Dim xMesh As Rhino.Geometry.Mesh
            Dim xExtrusion As Rhino.Geometry.Extrusion
            Dim xola_Translation As Rhino.Geometry.Transform
            Dim xRotation As Rhino.Geometry.Transform

            Dim xrot_CombinePlane As Rhino.Geometry.Plane
            Dim xNormal As Vector3d
            Dim xMsg As String
            Dim xBBox As BoundingBox
            Dim xList_GeometryBase As List(Of Rhino.Geometry.GeometryBase)
            Dim xList_GeometryBase_Thickness As List(Of Rhino.Geometry.GeometryBase)
            Dim xExLine_Normals As List(Of exLine)
            Dim xExLine_Thickness As List(Of exLine)
            Dim xContentLines As List(Of String)
            Dim xMinDeltaAngle As Double
            Dim xCurveSegment As Integer = 0


            _DebugErrors = New List(Of String)
            ' All distance matches, such as finding coloured lines at a point, use the larger of
            ' the export tolerance and the plugin tolerance: 0.0001 and 0.001 give 0.001.
            ' GetPlaneAt rejects a tolerance of zero or less.
            xMinDeltaAngle = ivCP.Tolerance
            If xMinDeltaAngle < MyPlugin.Tolerance Then xMinDeltaAngle = MyPlugin.Tolerance

            xList_GeometryBase = New List(Of GeometryBase)
            xExLine_Normals = New List(Of exLine)
            ' Curves among the normal objects are reduced to the straight line between their ends
            ' plus their colour; everything else is duplicated as geometry for surface normal
            ' lookup.
            If Not ivCP.NormalObjs Is Nothing OrElse ivCP.NormalObjs.Count > 0 Then
                For xI = 0 To ivCP.NormalObjs.Count - 1
                    If ivCP.NormalObjs(xI).ObjectType = Rhino.DocObjects.ObjectType.Curve Then
                        xCrv = lib_Cast.Curve(ivCP.NormalObjs(xI))
                        xLine = New Line(xCrv.PointAtStart, xCrv.PointAtEnd)
                        xExLine_Normals.Add(New exLine(xLine, ivCP.NormalObjs(xI).Attributes))
                    Else
                        xList_GeometryBase.Add(ivCP.NormalObjs(xI).Geometry.Duplicate)
                    End If
                Next
            End If
            ' Magnets are emptied when no 3D normal geometry exists, so they are neither counted
            ' below nor passed to unification.
            If xList_GeometryBase.Count = 0 Then ivCP.MagnetObjs = New List(Of Brep)

            ' Without any normal source the thickness objects are dropped too, which leaves every
            ' coordinate, point clouds included, with thickness 0.
            If xList_GeometryBase.Count = 0 AndAlso xExLine_Normals.Count = 0 Then ivCP.ThicknessObjs = New List(Of RhinoObject)
            If xList_GeometryBase.Count > 0 OrElse xExLine_Normals.Count > 0 Then
                xMsg = MyPlugin.d.Get("Found {0} object(s) for normals.")
                RhinoApp.WriteLine(String.Format(xMsg, (xList_GeometryBase.Count + xExLine_Normals.Count).ToString))
            End If

            xList_GeometryBase_Thickness = New List(Of GeometryBase)
            xExLine_Thickness = New List(Of exLine)
            ' Thickness curves become lines the same way; in GetThicknessPlaneAt their end points,
            ' not their colours, decide a match.
            If Not ivCP.ThicknessObjs Is Nothing AndAlso ivCP.ThicknessObjs.Count > 0 Then
                For xI = 0 To ivCP.ThicknessObjs.Count - 1
                    If ivCP.ThicknessObjs(xI).ObjectType = Rhino.DocObjects.ObjectType.Curve Then
                        xCrv = lib_Cast.Curve(ivCP.ThicknessObjs(xI))
                        xLine = New Line(xCrv.PointAtStart, xCrv.PointAtEnd)
                        xExLine_Thickness.Add(New exLine(xLine, ivCP.ThicknessObjs(xI).Attributes))
                    Else
                        xList_GeometryBase_Thickness.Add(ivCP.ThicknessObjs(xI).Geometry.Duplicate)
                    End If
                Next
            End If
            If xList_GeometryBase_Thickness.Count > 0 OrElse xExLine_Thickness.Count > 0 Then
                xMsg = MyPlugin.d.Get("Found {0} object(s) for thickness.")
                RhinoApp.WriteLine(String.Format(xMsg, (xList_GeometryBase_Thickness.Count + xExLine_Thickness.Count).ToString))
            End If

            If ivCP.MagnetObjs.Count > 0 Then
                xMsg = MyPlugin.d.Get("Found {0} object(s) for normals magnet.")
                RhinoApp.WriteLine(String.Format(xMsg, (ivCP.MagnetObjs.Count).ToString))
            End If

            xMsg = MyPlugin.d.Get("Found {0} valid object(s) to export.")
            RhinoApp.WriteLine(String.Format(xMsg, (ivCP.CoordinateObjs.Count).ToString))
            If ivCP.CoordinateObjs.Count = 0 Then
                xERR_TotalMessage = xMsg
                GoTo ReturnError
            End If


            ' The box covers every selected object, including normal and thickness objects, not
            ' only the coordinate sources; the first valid box seeds it and the rest are merged
            ' in.
            _BBox = BoundingBox.Unset
            For xI = 0 To ivCP.Objects.Count - 1
                xBBox = ivCP.Objects(xI).Geometry.GetBoundingBox(True)
                If Not _BBox.IsValid Then
                    _BBox = New BoundingBox(xBBox.Min, xBBox.Max)
                Else
                    _BBox.Union(xBBox)
                End If
            Next

            ' One inner list per coordinate object in selection order; objects that yield no
            ' coordinates are left out, so positions here need not match CoordinateObjs.
            Dim xObjsInfo As New List(Of List(Of exObjInfo))
            ' Failure positions per kind, later marked in the document with XYZ, IJK and D text
            ' dots.
            Dim xErrors_Coordinates As New List(Of Point3d)
            Dim xErrors_NormalIJK As New List(Of Point3d)
            Dim xErrors_Thickness As New List(Of Point3d)

            For xObjI = 0 To ivCP.CoordinateObjs.Count - 1
                xObjInfoSubList = New List(Of exObjInfo)
                ' A point or a text dot yields exactly one coordinate.
                If ivCP.CoordinateObjs(xObjI).ObjectType = Rhino.DocObjects.ObjectType.Point Or ivCP.CoordinateObjs(xObjI).ObjectType = Rhino.DocObjects.ObjectType.TextDot Then
                    '////// XYZ
                    If EscPressed() Then GoTo ReturnError

                    ' Prompt updates are throttled: the timer restarts each time the prompt is
                    ' refreshed, so the prompt changes about once a second rather than per
                    ' coordinate.
                    If (Now).Subtract(xDateTime).Seconds >= 1 Then
                        xMsg = MyPlugin.d.Get("Computing object {0}/{1} coordinate 1/1. Please wait...")
                        RhinoApp.SetCommandPrompt(String.Format(xMsg, (xObjI + 1).ToString, ivCP.CoordinateObjs.Count.ToString))
                        xDateTime = Now
                    End If

                    Dim xLocation As Point3d = Point3d.Unset
                    ' WorldXY is the orientation when no normal source exists, so such coordinates
                    ' export I, J, K as 0, 0, 1.
                    Dim xPlaneOnObject As Plane = Rhino.Geometry.Plane.WorldXY
                    Dim xObjThickness As Double = 0
                    Dim xObjUnifyNormals As Boolean = False

                    If ivCP.CoordinateObjs(xObjI).ObjectType = ObjectType.Point Then
                        xLocation = lib_Cast.Point3d(ivCP.CoordinateObjs(xObjI))
                    Else
                        xLocation = lib_Cast.TextDot(ivCP.CoordinateObjs(xObjI)).Point
                    End If

                    '////////////////////////////////////////////////
                    '//////// NORMALS IJK
                    If xList_GeometryBase.Count > 0 OrElse xExLine_Normals.Count > 0 Then
                        ' No tangent is known for an isolated point, so a plane from a 3D object
                        ' is oriented by its normal alone, and a red or green line gives no plane
                        ' here.
                        xPlaneOnObject = GetPlaneAt(xLocation, Vector3d.Unset, xList_GeometryBase, xExLine_Normals, xMinDeltaAngle, xObjUnifyNormals)

                        ' The invalid plane is still stored, and thickness is not measured for it.
                        If Not xPlaneOnObject.IsValid Then
                            xErrors_NormalIJK.Add(New Point3d(xLocation))
                        End If

                        '//////// NORMALS IJK
                        '////////////////////////////////////////////////


                        '////////////////////////////////////////////////
                        '//////// THICKNESS
                        If xPlaneOnObject.IsValid AndAlso (xList_GeometryBase_Thickness.Count > 0 OrElse xExLine_Thickness.Count > 0) Then
                            ' Thickness is the distance from this plane's origin, which may be the
                            ' point on the normal object rather than the coordinate, to the origin
                            ' of the plane found on the thickness sources.
                            Dim xPlaneVectors As Plane = GetThicknessPlaneAt(xPlaneOnObject.Origin, xNormal, xList_GeometryBase_Thickness, xExLine_Thickness, xMinDeltaAngle)
                            If xPlaneVectors.IsValid Then
                                xObjThickness = xPlaneOnObject.Origin.DistanceTo(xPlaneVectors.Origin)
                            Else
                                xErrors_Thickness.Add(New Point3d(xLocation))
                            End If
                        End If
                        '//////// THICKNESS
                        '////////////////////////////////////////////////
                    End If
                    xObjInfoSubList.Add(New exObjInfo(xLocation, xPlaneOnObject, xObjThickness, xObjUnifyNormals))
                ElseIf ivCP.CoordinateObjs(xObjI).ObjectType = ObjectType.PointSet Then

                    '////// PointSet
                    xPointCloud = lib_Cast.PointSet(ivCP.CoordinateObjs(xObjI))
                    For xPointI = 0 To xPointCloud.Count - 1

                        If EscPressed() Then GoTo ReturnError

                        If (Now).Subtract(xDateTime).Seconds >= 1 Then
                            xMsg = MyPlugin.d.Get("Computing object {0}/{1} coordinate {2}/{3}. Please wait...")
                            RhinoApp.SetCommandPrompt(String.Format(xMsg, (xObjI + 1).ToString, ivCP.CoordinateObjs.Count.ToString, (xPointI + 1).ToString, xPointCloud.Count.ToString))
                            xDateTime = Now
                        End If

                        ' Point-cloud coordinates take their orientation from the normal stored
                        ' with each point; normal objects and coloured lines are not consulted,
                        ' and NormalsFromObject stays False so unification leaves them alone.
                        Dim xLocation As Point3d = xPointCloud(xPointI).Location

                        '////////////////////////////////////////////////
                        '//////// NORMALS IJK
                        Dim xPlaneOnObject As Plane = New Plane(xPointCloud(xPointI).Location, xPointCloud(xPointI).Normal)
                        Dim xObjThickness As Double = 0
                        Dim xObjUnifyNormals As Boolean = False

                        ' An unusable stored normal is logged as an IJK failure even when no
                        ' normal objects were selected.
                        If Not xPlaneOnObject.IsValid Then
                            xErrors_NormalIJK.Add(New Point3d(xLocation))
                        End If

                        '//////// NORMALS IJK
                        '////////////////////////////////////////////////


                        '////////////////////////////////////////////////
                        '//////// THICKNESS
                        If xPlaneOnObject.IsValid Then
                            If xList_GeometryBase_Thickness.Count > 0 OrElse xExLine_Thickness.Count > 0 Then
                                Dim xPlaneVectors As Plane = GetThicknessPlaneAt(xPlaneOnObject.Origin, xNormal, xList_GeometryBase_Thickness, xExLine_Thickness, xMinDeltaAngle)
                                If xPlaneVectors.IsValid Then
                                    xObjThickness = xPlaneOnObject.Origin.DistanceTo(xPlaneVectors.Origin)
                                Else
                                    xErrors_Thickness.Add(New Point3d(xLocation))
                                End If
                            End If
                        End If
                        '//////// THICKNESS
                        '////////////////////////////////////////////////


                        xObjInfoSubList.Add(New exObjInfo(xLocation, xPlaneOnObject, xObjThickness, xObjUnifyNormals))
                    Next

                ElseIf ivCP.CoordinateObjs(xObjI).ObjectType = ObjectType.Curve Then

                    '////// Curve
                    xCrv = lib_Cast.Curve(ivCP.CoordinateObjs(xObjI))

                    ' Both are cleared so nothing from the previous curve carries over.
                    xPoly = Nothing
                    xCoordinates = Nothing
                    ' A curve that already is a polyline exports its own vertices, whatever the
                    ' coordinates method.
                    If xCrv.IsPolyline Then
                        '//////// IS POLYLINE
                        If Not xCrv.TryGetPolyline(xPoly) Then
                            xErrors_Coordinates.Add(xCrv.PointAtStart)
                            ' Continue For moves to the next coordinate object, so this curve adds
                            ' no inner list.
                            Continue For
                        End If
                        ReDim xCoordinates(xPoly.Count - 1)
                        xPoly.CopyTo(xCoordinates)
                    Else
                        '//////// IS CURVE
                        Dim xPoli As Rhino.Geometry.PolylineCurve = xCrv.ToPolyline(0, 0, 0, 0, 0, ivCP.Tolerance, ivCP.Tolerance, ivCP.Tolerance * 100, True)
                        xPoli.RemoveShortSegments(ivCP.Tolerance)
                        If Not xPoli.TryGetPolyline(xPoly) Then
                            xErrors_Coordinates.Add(xCrv.PointAtStart)
                            Continue For
                        End If

                        '//////// CREATE COORDINATES
                        If ivCP.CoordinatesMethod = cp_IOPoints.eCoordinatesMethod.Uniform Then
                            xCoordinates = Nothing
                            Dim xLen As Double = xCrv.GetLength
                            If xLen > ivCP.DistanceBetweenCoordinates Then
                                ' Segment count is length over spacing rounded by CInt, with at
                                ' least 3: length 10 and spacing 3 give 3.33, so 3 segments;
                                ' spacing 4 gives 2.5, which CInt rounds to even, 2, raised to 3.
                                xCurveSegment = CInt(xLen / ivCP.DistanceBetweenCoordinates)
                                If xCurveSegment < 3 Then xCurveSegment = 3

                                ' DivideByCount with ends included returns count + 1 parameters on
                                ' an open curve, 4 for 3 segments, and count on a closed one,
                                ' where the end would repeat the start; the closed case then
                                ' appends a copy of the first point so the output ends where it
                                ' began.
                                Dim xParams() As Double = xCrv.DivideByCount(xCurveSegment, True)
                                ReDim xCoordinates(xParams.Length - 1)
                                For xI = 0 To xParams.Length - 1
                                    xCoordinates(xI) = xCrv.PointAt(xParams(xI))
                                Next
                                If xCrv.IsClosed = True Then
                                    ReDim Preserve xCoordinates(xCoordinates.Length)
                                    xCoordinates(xCoordinates.Length - 1) = New Point3d(xCoordinates(0))
                                End If
                            Else
                                ' A curve no longer than the spacing exports only its start and
                                ' end.
                                ReDim xCoordinates(1)
                                xCoordinates(0) = xCrv.PointAtStart
                                xCoordinates(1) = xCrv.PointAtEnd
                            End If
                        Else
                            ' The other method exports the approximation's vertices, so point
                            ' density follows the curve's bending.
                            ReDim xCoordinates(xPoly.Count - 1)
                            xPoly.CopyTo(xCoordinates)
                        End If
                    End If

                    For xPointI = 0 To xCoordinates.Length - 1

                        If EscPressed() Then GoTo ReturnError

                        If (Now).Subtract(xDateTime).Seconds >= 1 Then
                            xMsg = MyPlugin.d.Get("Computing object {0}/{1} coordinate {2}/{3}. Please wait...")
                            RhinoApp.SetCommandPrompt(String.Format(xMsg, (xObjI + 1).ToString, ivCP.CoordinateObjs.Count.ToString, (xPointI + 1).ToString, xCoordinates.Length.ToString))
                            xDateTime = Now
                        End If

                        Dim xLocation As Point3d = xCoordinates(xPointI)
                        Dim xPlaneOnObject As Plane = Rhino.Geometry.Plane.WorldXY
                        Dim xObjThickness As Double = 0
                        Dim xObjUnifyNormals As Boolean = False

                        '////////////////////////////////////////////////
                        '//////// NORMALS IJK
                        If xList_GeometryBase.Count > 0 OrElse xExLine_Normals.Count > 0 Then
                            ' The tangent is the chord to the next coordinate; the last coordinate
                            ' uses the chord from the previous one, built backwards and then
                            ' flipped, so it still points along the curve. Coordinates (0,0,0) and
                            ' (5,0,0) both get tangent (5,0,0).
                            If xPointI < xCoordinates.Length - 1 Then
                                xLine = New Line(xCoordinates(xPointI), xCoordinates(xPointI + 1))
                                xNormal = xLine.Direction
                            Else
                                xLine = New Line(xCoordinates(xPointI), xCoordinates(xPointI - 1))
                                xLine.Flip()
                                xNormal = xLine.Direction
                            End If

                            ' With a tangent known, the plane's x-axis follows the curve wherever
                            ' GetPlaneAt combines tangent and normal.
                            xPlaneOnObject = GetPlaneAt(xLocation, xNormal, xList_GeometryBase, xExLine_Normals, xMinDeltaAngle, xObjUnifyNormals)


                            If Not xPlaneOnObject.IsValid Then
                                xErrors_NormalIJK.Add(New Point3d(xLocation))
                            End If
                            '//////// NORMALS IJK
                            '////////////////////////////////////////////////

                            '////////////////////////////////////////////////
                            '//////// THICKNESS
                            If xPlaneOnObject.IsValid Then
                                If xList_GeometryBase_Thickness.Count > 0 OrElse xExLine_Thickness.Count > 0 Then
                                    Dim xPlaneVectors As Plane = GetThicknessPlaneAt(xPlaneOnObject.Origin, xNormal, xList_GeometryBase_Thickness, xExLine_Thickness, xMinDeltaAngle)
                                    If xPlaneVectors.IsValid Then
                                        xObjThickness = xPlaneOnObject.Origin.DistanceTo(xPlaneVectors.Origin)
                                    Else
                                        xErrors_Thickness.Add(New Point3d(xLocation))
                                    End If
                                End If
                            End If
                            '//////// THICKNESS
                            '////////////////////////////////////////////////
                        End If

                        xObjInfoSubList.Add(New exObjInfo(xLocation, xPlaneOnObject, xObjThickness, xObjUnifyNormals))
                    Next
                End If
                ' Only objects that produced coordinates are kept.
                If xObjInfoSubList IsNot Nothing AndAlso xObjInfoSubList.Count > 0 Then xObjsInfo.Add(xObjInfoSubList)
            Next

            '////////////////////////
            '//////// NORMALIZE NORMALS
            Dim xFound As Boolean = False
            ' Unification runs only if at least one plane took its normal from a 3D object; planes
            ' from coloured lines or point clouds never trigger it.
            For xI = 0 To xObjsInfo.Count - 1
                For xJ = 0 To xObjsInfo(xI).Count - 1
                    If xObjsInfo(xI)(xJ).NormalsFromObject Then
                        xFound = True
                        Exit For
                    End If
                Next
                If xFound Then Exit For
            Next

            If xFound Then
                Dim xBreps As New List(Of Rhino.Geometry.Brep)
                Dim xMeshes As New List(Of Rhino.Geometry.Mesh)
                ' The 3D normal objects are gathered as breps, converting surfaces, extrusions and
                ' SubDs, while meshes are kept apart; other geometry types are ignored here.
                For xI = 0 To xList_GeometryBase.Count - 1
                    If xList_GeometryBase(xI).ObjectType = Rhino.DocObjects.ObjectType.Brep Then
                        xBrep = lib_Cast.Brep(xList_GeometryBase(xI))
                        xBreps.Add(xBrep)
                    ElseIf xList_GeometryBase(xI).ObjectType = Rhino.DocObjects.ObjectType.Surface Then
                        xSrf = lib_Cast.Surface(xList_GeometryBase(xI))
                        xBreps.Add(xSrf.ToBrep)
                    ElseIf xList_GeometryBase(xI).ObjectType = Rhino.DocObjects.ObjectType.Extrusion Then
                        xExtrusion = lib_Cast.Extrusion(xList_GeometryBase(xI))
                        xBreps.Add(xExtrusion.ToBrep)
                    ElseIf xList_GeometryBase(xI).ObjectType = Rhino.DocObjects.ObjectType.SubD Then
                        xBrep = lib_Cast.SubD(xList_GeometryBase(xI)).ToBrep(Rhino.Geometry.SubDToBrepOptions.Default)
                        xBreps.Add(xBrep)
                    ElseIf xList_GeometryBase(xI).ObjectType = Rhino.DocObjects.ObjectType.Mesh Then
                        xMesh = lib_Cast.Mesh(xList_GeometryBase(xI))
                        xMeshes.Add(xMesh)
                    End If
                Next

                Dim xUnifyErrors As Integer = 0
                ' Each coordinate object is unified on its own, passing all of its planes so
                ' lib_3D.NormalsUnify sees the whole sequence together with the magnets.
                For xC = 0 To xObjsInfo.Count - 1

                    Dim xPlanesFromObject As New List(Of Rhino.Geometry.Plane)
                    For xP = 0 To xObjsInfo(xC).Count - 1
                        xPlanesFromObject.Add(xObjsInfo(xC)(xP).PlaneOnObject)
                    Next

                    Dim xErrorPoints As List(Of Point3d) = Nothing
                    Dim xPlanes_Unified As List(Of Plane)
                    xPlanes_Unified = lib_3D.NormalsUnify(xPlanesFromObject, xBreps, xMeshes, MyPlugin.Tolerance, xErrorPoints, ivCP.MagnetObjs)

                    ' A missing result, or one whose count differs from the input, counts as a
                    ' failure for the object and leaves its planes as they were, since results are
                    ' matched to coordinates by position.
                    If xPlanes_Unified Is Nothing OrElse xPlanes_Unified.Count <> xObjsInfo(xC).Count Then
                        xUnifyErrors += 1
                    Else
                        If xErrorPoints IsNot Nothing AndAlso xErrorPoints.Count > 0 Then
                            For xK = 0 To xErrorPoints.Count - 1
                                xErrors_NormalIJK.Add(xErrorPoints(xK))
                            Next
                        End If
                        ' Only planes flagged as coming from an object are replaced; those from
                        ' coloured lines keep their drawn orientation even though they were passed
                        ' in.
                        For xP = 0 To xObjsInfo(xC).Count - 1
                            If xObjsInfo(xC)(xP).NormalsFromObject Then
                                xObjsInfo(xC)(xP).PlaneOnObject = New Rhino.Geometry.Plane(xPlanes_Unified(xP))
                            End If
                        Next
                    End If
                Next
                If xUnifyErrors > 0 Then
                    xMsg = MyPlugin.d.Get("Failed to uniformize {0} object(s) normals.")
                    RhinoApp.WriteLine(String.Format(xMsg, xUnifyErrors.ToString))
                End If
            End If

            Dim xDebugItemCount As Integer = 0
            '///////////////////////
            '//////// DEBUG ERRORS BUILD
            If xErrors_Coordinates.Count > 0 Then
                xMsg = MyPlugin.d.Get("Failed to compute {0} coordinates.")
                _DebugErrors.Add(String.Format(xMsg, xErrors_Coordinates.Count.ToString))
                xDebugItemCount += xErrors_Coordinates.Count
                For xI = 0 To xErrors_Coordinates.Count - 1
                    RhinoDoc.ActiveDoc.Objects.AddTextDot(New TextDot("XYZ", xErrors_Coordinates(xI)))
                Next
            End If
            If xErrors_NormalIJK.Count > 0 Then
                xMsg = MyPlugin.d.Get("Failed to compute {0} normals.")
                _DebugErrors.Add(String.Format(xMsg, xErrors_NormalIJK.Count.ToString))
                xDebugItemCount += xErrors_NormalIJK.Count
                For xI = 0 To xErrors_NormalIJK.Count - 1
                    RhinoDoc.ActiveDoc.Objects.AddTextDot(New TextDot("IJK", xErrors_NormalIJK(xI)))
                Next
            End If
            If xErrors_Thickness.Count > 0 Then
                xMsg = MyPlugin.d.Get("Failed to compute {0} thickness.")
                _DebugErrors.Add(String.Format(xMsg, xErrors_Thickness.Count.ToString))
                xDebugItemCount += xErrors_Thickness.Count
                For xI = 0 To xErrors_Thickness.Count - 1
                    RhinoDoc.ActiveDoc.Objects.AddTextDot(New TextDot("D", xErrors_Thickness(xI)))
                Next
            End If

            ' The total is the sum of the three failure lists.
            If xDebugItemCount > 0 Then
                xMsg = MyPlugin.d.Get("Found {0} export errors.")
                RhinoApp.WriteLine(String.Format(xMsg, xDebugItemCount.ToString))
            End If
            '//////// DEBUG ERRORS BUILD
            '///////////////////////

            '///////////////////////
            '//////// TRANSFORMATIONS
            If (ivCP.Transladation.X <> 0) Or
            (ivCP.Transladation.Y <> 0) Or
            (ivCP.Transladation.Z <> 0) Or
            (ivCP.Rotation3D.X <> 0) Or
            (ivCP.Rotation3D.Y <> 0) Or
            (ivCP.Rotation3D.Z <> 0) Then
                '///////////////////////////
                '//////// TRANSLADATION
                xola_Translation = Rhino.Geometry.Transform.Unset
                ' The translation stays Unset, and is skipped, unless some component is non-zero.
                If (ivCP.Transladation.X <> 0) Or
                (ivCP.Transladation.Y <> 0) Or
                (ivCP.Transladation.Z <> 0) Then
                    xola_Translation = Rhino.Geometry.Transform.Translation(ivCP.Transladation.X, ivCP.Transladation.Y, ivCP.Transladation.Z)
                End If
                If xola_Translation.IsValid Then
                    ' The bounding box moves with the coordinates so [XMIN] and related tokens
                    ' report translated values.
                    _BBox.Transform(xola_Translation)
                End If

                ' Translation is applied before rotation, so each rotation pivots on the
                ' translated location.
                For xI = 0 To xObjsInfo.Count - 1
                    For xJ = 0 To xObjsInfo(xI).Count - 1
                        If xola_Translation.IsValid Then
                            xObjsInfo(xI)(xJ).Transform(xola_Translation)
                        End If

                        '//////////////////////////////
                        '//////// ROTATE ON NORMAL
                        xRotation = Rhino.Geometry.Transform.Unset
                        ' Each non-zero angle, in degrees, turns a WorldXY copy about the world X,
                        ' then Y, then Z axis through the coordinate's location; the inverse of
                        ' the WorldXY-to-result mapping is then applied to the stored plane.
                        ' Pivoting on the location keeps a plane whose origin is that location in
                        ' place while its axes turn opposite to the given angles. The location
                        ' itself is not rotated.
                        If (ivCP.Rotation3D.X <> 0) Or (ivCP.Rotation3D.Y <> 0) Or (ivCP.Rotation3D.Z <> 0) Then
                            xrot_CombinePlane = Rhino.Geometry.Plane.WorldXY

                            If ivCP.Rotation3D.X <> 0 Then
                                Dim xtrans As Rhino.Geometry.Transform = Rhino.Geometry.Transform.Rotation(Rhino.RhinoMath.ToRadians(ivCP.Rotation3D.X), Rhino.Geometry.Vector3d.XAxis, xObjsInfo(xI)(xJ).Location)
                                If xtrans.IsValid Then
                                    xrot_CombinePlane.Transform(xtrans)
                                End If
                            End If

                            If ivCP.Rotation3D.Y <> 0 Then
                                Dim xtrans As Rhino.Geometry.Transform = Rhino.Geometry.Transform.Rotation(Rhino.RhinoMath.ToRadians(ivCP.Rotation3D.Y), Rhino.Geometry.Vector3d.YAxis, xObjsInfo(xI)(xJ).Location)
                                If xtrans.IsValid Then
                                    xrot_CombinePlane.Transform(xtrans)
                                End If
                            End If

                            If ivCP.Rotation3D.Z <> 0 Then
                                Dim xtrans As Rhino.Geometry.Transform = Rhino.Geometry.Transform.Rotation(Rhino.RhinoMath.ToRadians(ivCP.Rotation3D.Z), Rhino.Geometry.Vector3d.ZAxis, xObjsInfo(xI)(xJ).Location)
                                If xtrans.IsValid Then
                                    xrot_CombinePlane.Transform(xtrans)
                                End If
                            End If

                            Dim xTransMatrix As Rhino.Geometry.Transform = Rhino.Geometry.Transform.PlaneToPlane(Rhino.Geometry.Plane.WorldXY, xrot_CombinePlane)
                            ' If the inverse cannot be computed, xRotation stays Unset and the
                            ' plane is left as it was.
                            xTransMatrix.TryGetInverse(xRotation)
                            If xRotation.IsValid Then
                                Dim xPlaneOnObject As Rhino.Geometry.Plane = xObjsInfo(xI)(xJ).PlaneOnObject
                                xPlaneOnObject.Transform(xRotation)
                                xObjsInfo(xI)(xJ).PlaneOnObject = xPlaneOnObject
                            End If

                        End If
                        '//////// ROTATE ON NORMAL
                        '//////////////////////////////

                    Next
                Next
            End If

            '//////// Scale WorldModel
            Dim xMetersPerUnit_Coordinates As Double = RhinoMath.MetersPerUnit(ivCP.UnitsCoordinates)
            ' Scale factor is document metres per unit over output metres per unit, about the
            ' world origin: a millimetre model written in metres uses 0.001, so x = 2500 becomes
            ' 2.5. Thickness scales through exObjInfo.Transform.
            Dim xMetersPerUnit_3dm As Double = RhinoMath.MetersPerUnit(RhinoDoc.ActiveDoc.ModelUnitSystem)
            If xMetersPerUnit_3dm <> xMetersPerUnit_Coordinates Then
                Dim xMatrix_Scale As Transform = Transform.Scale(Point3d.Origin, xMetersPerUnit_3dm * (1 / xMetersPerUnit_Coordinates))
                For xI = 0 To xObjsInfo.Count - 1
                    For xJ = 0 To xObjsInfo(xI).Count - 1
                        xObjsInfo(xI)(xJ).Transform(xMatrix_Scale)
                    Next
                Next
                ' The bounding box and the translation are scaled too, so their tokens use the
                ' output units.
                _BBox.Transform(xMatrix_Scale)
                ivCP.Transladation.Transform(xMatrix_Scale)
            End If
            '//////// Scale WorldModel

            '//////// TRANSFORMATIONS
            '///////////////////////

            _DecimalResolution = ivCP.DecimalResolution
            _DecimalSeparator = ivCP.DecimalSeparator
            ' Line numbering restarts at 1 for each export.
            _LineCounter = 1

            _Date = Now
            ' Every number below is formatted the same way: FormatNumber with the chosen decimals,
            ' then '.' swapped for the separator if it differs, so with ',' a value formatted as
            ' 12.5 is written 12,5.
            _BBoxStr = New String(5) {}
            Dim xValue As Double
            Dim xValueStr As String

            xValue = _BBox.Min.X
            xValueStr = torleRex.lib_Math.FormatNumber(xValue, _DecimalResolution)
            If ivCP.DecimalSeparator <> "." AndAlso xValueStr.IndexOf(".") >= 0 Then
                xValueStr = xValueStr.Replace(".", ivCP.DecimalSeparator)
            End If
            _BBoxStr(0) = xValueStr

            xValue = _BBox.Min.Y
            xValueStr = torleRex.lib_Math.FormatNumber(xValue, _DecimalResolution)
            If ivCP.DecimalSeparator <> "." AndAlso xValueStr.IndexOf(".") >= 0 Then
                xValueStr = xValueStr.Replace(".", ivCP.DecimalSeparator)
            End If
            _BBoxStr(1) = xValueStr

            xValue = _BBox.Min.Z
            xValueStr = torleRex.lib_Math.FormatNumber(xValue, _DecimalResolution)
            If ivCP.DecimalSeparator <> "." AndAlso xValueStr.IndexOf(".") >= 0 Then
                xValueStr = xValueStr.Replace(".", ivCP.DecimalSeparator)
            End If
            _BBoxStr(2) = xValueStr

            xValue = _BBox.Max.X
            xValueStr = torleRex.lib_Math.FormatNumber(xValue, _DecimalResolution)
            If ivCP.DecimalSeparator <> "." AndAlso xValueStr.IndexOf(".") >= 0 Then
                xValueStr = xValueStr.Replace(".", ivCP.DecimalSeparator)
            End If
            _BBoxStr(3) = xValueStr


            xValue = _BBox.Max.Y
            xValueStr = torleRex.lib_Math.FormatNumber(xValue, _DecimalResolution)
            If ivCP.DecimalSeparator <> "." AndAlso xValueStr.IndexOf(".") >= 0 Then
                xValueStr = xValueStr.Replace(".", ivCP.DecimalSeparator)
            End If
            _BBoxStr(4) = xValueStr

            xValue = _BBox.Max.Z
            xValueStr = torleRex.lib_Math.FormatNumber(xValue, _DecimalResolution)
            If ivCP.DecimalSeparator <> "." AndAlso xValueStr.IndexOf(".") >= 0 Then
                xValueStr = xValueStr.Replace(".", ivCP.DecimalSeparator)
            End If
            _BBoxStr(5) = xValueStr


            _Transladation_Str = New String(2) {}

            xValue = ivCP.Transladation.X
            xValueStr = torleRex.lib_Math.FormatNumber(xValue, _DecimalResolution)
            If ivCP.DecimalSeparator <> "." AndAlso xValueStr.IndexOf(".") >= 0 Then
                xValueStr = xValueStr.Replace(".", ivCP.DecimalSeparator)
            End If
            _Transladation_Str(0) = xValueStr

            xValue = ivCP.Transladation.Y
            xValueStr = torleRex.lib_Math.FormatNumber(xValue, _DecimalResolution)
            If ivCP.DecimalSeparator <> "." AndAlso xValueStr.IndexOf(".") >= 0 Then
                xValueStr = xValueStr.Replace(".", ivCP.DecimalSeparator)
            End If
            _Transladation_Str(1) = xValueStr

            xValue = ivCP.Transladation.Z
            xValueStr = torleRex.lib_Math.FormatNumber(xValue, _DecimalResolution)
            If ivCP.DecimalSeparator <> "." AndAlso xValueStr.IndexOf(".") >= 0 Then
                xValueStr = xValueStr.Replace(".", ivCP.DecimalSeparator)
            End If
            _Transladation_Str(2) = xValueStr


            '////////////////////////////////////////////////
            '//////// TRANSFORM UNIT VECTORS
            '//////////////////////////////
            '//////// ROTATE ON NORMAL
            xrot_CombinePlane = Rhino.Geometry.Plane.WorldXY
            ' The global rotation is rebuilt about the world origin as Rz·Ry·Rx, so a point is
            ' turned about X first, then Y, then Z, the same order as the per-coordinate rotation.
            ' The variables named for translation and rotation are reused here to hold the Y and X
            ' rotations.
            Dim xrot_Tx As Rhino.Geometry.Transform = Rhino.Geometry.Transform.Rotation(Rhino.RhinoMath.ToRadians(ivCP.Rotation3D.Z), Rhino.Geometry.Vector3d.ZAxis, Point3d.Origin)
            xola_Translation = Rhino.Geometry.Transform.Rotation(Rhino.RhinoMath.ToRadians(ivCP.Rotation3D.Y), Rhino.Geometry.Vector3d.YAxis, Point3d.Origin)
            xRotation = Rhino.Geometry.Transform.Rotation(Rhino.RhinoMath.ToRadians(ivCP.Rotation3D.X), Rhino.Geometry.Vector3d.XAxis, Point3d.Origin)
            Dim xtx As Rhino.Geometry.Transform = xrot_Tx * xola_Translation * xRotation
            xrot_CombinePlane.Transform(xtx)
            ' The rotated WorldXY normal gives the IJK values: a rotation of 90 degrees about X
            ' alone turns (0,0,1) into (0,-1,0).
            xNormal = xrot_CombinePlane.Normal
            xNormal.Unitize()

            _Rotation_IJK = New Double(2) {}
            _Rotation_IJK_Str = New String(2) {}
            xValueStr = torleRex.lib_Math.FormatNumber(xNormal.X, _DecimalResolution)
            If ivCP.DecimalSeparator <> "." AndAlso xValueStr.IndexOf(".") >= 0 Then
                xValueStr = xValueStr.Replace(".", ivCP.DecimalSeparator)
            End If
            _Rotation_IJK(0) = xNormal.X
            _Rotation_IJK_Str(0) = xValueStr

            xValueStr = torleRex.lib_Math.FormatNumber(xNormal.Y, _DecimalResolution)
            If ivCP.DecimalSeparator <> "." AndAlso xValueStr.IndexOf(".") >= 0 Then
                xValueStr = xValueStr.Replace(".", ivCP.DecimalSeparator)
            End If
            _Rotation_IJK(1) = xNormal.Y
            _Rotation_IJK_Str(1) = xValueStr

            xValueStr = torleRex.lib_Math.FormatNumber(xNormal.Z, _DecimalResolution)
            If ivCP.DecimalSeparator <> "." AndAlso xValueStr.IndexOf(".") >= 0 Then
                xValueStr = xValueStr.Replace(".", ivCP.DecimalSeparator)
            End If
            _Rotation_IJK(2) = xNormal.Z
            _Rotation_IJK_Str(2) = xValueStr

            '//////// Euler Angles

            Dim xAngle_X As Double
            Dim xAngle_Y As Double
            Dim xAngle_Z As Double

            '//////// REAL ANGLE
            xtx = Rhino.Geometry.Transform.PlaneToPlane(Rhino.Geometry.Plane.WorldXY, xrot_CombinePlane)
            If xtx.GetEulerZYZ(xAngle_X, xAngle_Y, xAngle_Z) Then
            Else
                xAngle_X = 0
                xAngle_Y = 0
                xAngle_Z = 0
            End If

            _Rotation_Euler_Radians = New Double(2) {}
            _Rotation_Euler_Radians_Str = New String(2) {}
            xValueStr = torleRex.lib_Math.FormatNumber(xAngle_X, _DecimalResolution)
            If ivCP.DecimalSeparator <> "." AndAlso xValueStr.IndexOf(".") >= 0 Then xValueStr = xValueStr.Replace(".", ivCP.DecimalSeparator)
            _Rotation_Euler_Radians(0) = xAngle_X
            _Rotation_Euler_Radians_Str(0) = xValueStr
            xValueStr = torleRex.lib_Math.FormatNumber(xAngle_Y, _DecimalResolution)
            If ivCP.DecimalSeparator <> "." AndAlso xValueStr.IndexOf(".") >= 0 Then xValueStr = xValueStr.Replace(".", ivCP.DecimalSeparator)
            _Rotation_Euler_Radians(1) = xAngle_Y
            _Rotation_Euler_Radians_Str(1) = xValueStr
            xValueStr = torleRex.lib_Math.FormatNumber(xAngle_Z, _DecimalResolution)
            If ivCP.DecimalSeparator <> "." AndAlso xValueStr.IndexOf(".") >= 0 Then xValueStr = xValueStr.Replace(".", ivCP.DecimalSeparator)
            _Rotation_Euler_Radians(2) = xAngle_Z
            _Rotation_Euler_Radians_Str(2) = xValueStr


            _Rotation_Euler_Degrees = New Double(2) {}
            _Rotation_Euler_Degrees_Str = New String(2) {}
            ' Degrees are converted from the radian values just stored, so both sets describe the
            ' same angles.
            xAngle_X = Rhino.RhinoMath.ToDegrees(xAngle_X)
            xValueStr = torleRex.lib_Math.FormatNumber(xAngle_X, _DecimalResolution)
            If ivCP.DecimalSeparator <> "." AndAlso xValueStr.IndexOf(".") >= 0 Then xValueStr = xValueStr.Replace(".", ivCP.DecimalSeparator)
            _Rotation_Euler_Degrees(0) = xAngle_X
            _Rotation_Euler_Degrees_Str(0) = xValueStr
            xAngle_Y = Rhino.RhinoMath.ToDegrees(xAngle_Y)
            xValueStr = torleRex.lib_Math.FormatNumber(xAngle_Y, _DecimalResolution)
            If ivCP.DecimalSeparator <> "." AndAlso xValueStr.IndexOf(".") >= 0 Then xValueStr = xValueStr.Replace(".", ivCP.DecimalSeparator)
            _Rotation_Euler_Degrees(1) = xAngle_Y
            _Rotation_Euler_Degrees_Str(1) = xValueStr
            xAngle_Z = Rhino.RhinoMath.ToDegrees(xAngle_Z)
            xValueStr = torleRex.lib_Math.FormatNumber(xAngle_Z, _DecimalResolution)
            If ivCP.DecimalSeparator <> "." AndAlso xValueStr.IndexOf(".") >= 0 Then xValueStr = xValueStr.Replace(".", ivCP.DecimalSeparator)
            _Rotation_Euler_Degrees(2) = xAngle_Z
            _Rotation_Euler_Degrees_Str(2) = xValueStr

            ' Yaw, pitch and roll come from the same mapping, with zeros on failure.
            If xtx.GetYawPitchRoll(xAngle_X, xAngle_Y, xAngle_Z) Then
            Else
                xAngle_X = 0
                xAngle_Y = 0
                xAngle_Z = 0
            End If

            _Rotation_TaitBryan_Radians = New Double(2) {}
            _Rotation_TaitBryan_Radians_Str = New String(2) {}
            xValueStr = torleRex.lib_Math.FormatNumber(xAngle_X, _DecimalResolution)
            If ivCP.DecimalSeparator <> "." AndAlso xValueStr.IndexOf(".") >= 0 Then xValueStr = xValueStr.Replace(".", ivCP.DecimalSeparator)
            _Rotation_TaitBryan_Radians(0) = xAngle_X
            _Rotation_TaitBryan_Radians_Str(0) = xValueStr
            xValueStr = torleRex.lib_Math.FormatNumber(xAngle_Y, _DecimalResolution)
            If ivCP.DecimalSeparator <> "." AndAlso xValueStr.IndexOf(".") >= 0 Then xValueStr = xValueStr.Replace(".", ivCP.DecimalSeparator)
            _Rotation_TaitBryan_Radians(1) = xAngle_Y
            _Rotation_TaitBryan_Radians_Str(1) = xValueStr
            xValueStr = torleRex.lib_Math.FormatNumber(xAngle_Z, _DecimalResolution)
            If ivCP.DecimalSeparator <> "." AndAlso xValueStr.IndexOf(".") >= 0 Then xValueStr = xValueStr.Replace(".", ivCP.DecimalSeparator)
            _Rotation_TaitBryan_Radians(2) = xAngle_Z
            _Rotation_TaitBryan_Radians_Str(2) = xValueStr

            _Rotation_TaitBryan_Degrees = New Double(2) {}
            _Rotation_TaitBryan_Degrees_Str = New String(2) {}
            xAngle_X = Rhino.RhinoMath.ToDegrees(xAngle_X)
            xValueStr = torleRex.lib_Math.FormatNumber(xAngle_X, _DecimalResolution)
            If ivCP.DecimalSeparator <> "." AndAlso xValueStr.IndexOf(".") >= 0 Then xValueStr = xValueStr.Replace(".", ivCP.DecimalSeparator)
            _Rotation_TaitBryan_Degrees(0) = xAngle_X
            _Rotation_TaitBryan_Degrees_Str(0) = xValueStr
            xAngle_Y = Rhino.RhinoMath.ToDegrees(xAngle_Y)
            xValueStr = torleRex.lib_Math.FormatNumber(xAngle_Y, _DecimalResolution)
            If ivCP.DecimalSeparator <> "." AndAlso xValueStr.IndexOf(".") >= 0 Then xValueStr = xValueStr.Replace(".", ivCP.DecimalSeparator)
            _Rotation_TaitBryan_Degrees(1) = xAngle_Y
            _Rotation_TaitBryan_Degrees_Str(1) = xValueStr
            xAngle_Z = Rhino.RhinoMath.ToDegrees(xAngle_Z)
            xValueStr = torleRex.lib_Math.FormatNumber(xAngle_Z, _DecimalResolution)
            If ivCP.DecimalSeparator <> "." AndAlso xValueStr.IndexOf(".") >= 0 Then xValueStr = xValueStr.Replace(".", ivCP.DecimalSeparator)
            _Rotation_TaitBryan_Degrees(2) = xAngle_Z
            _Rotation_TaitBryan_Degrees_Str(2) = xValueStr
            '//////// RESETTING VARIABLES
            _Last_XYZ = New String(2) {}
            _Last_IJK = New String(2) {}
            _Last_Euler_Radians = New String(2) {}
            _Last_Euler_Degrees = New String(2) {}
            _Last_TaitBryan_Radians = New String(2) {}
            _Last_TaitBryan_Degrees = New String(2) {}
            _Last_Thickness = ""

            '///////////////////////////////////////////////////////
            '//////// Get Content Lines
            xContentLines = New List(Of String)
            ' Sections are expanded in template order: a head section writes its coordinate lines
            ' once with no coordinate, a body section repeats its start, per-coordinate and end
            ' lines for every object, and other section types add nothing.
            For xT = 0 To ivCP.Content.Count - 1

                ' Indexes are reset per section, so head lines see object 1 and coordinate 1 in
                ' [P] and IF conditions. With no sampled coordinates, reading the first object
                ' throws and the export returns the error text.
                _CoordinateIndex = 0
                _CoordinateCount = xObjsInfo(0).Count
                _ObjectIndex = 0


                If ivCP.Content(xT).Type = obj_ContentItem.eSectionType.Head Then
                    For xI = 0 To ivCP.Content(xT).OnCoordinate.Count - 1
                        Dim xTxt As String = ReplaceExpressions(ivCP.Content(xT).OnCoordinate(xI), Nothing)
                        ' A blank or Nothing result means the line was dropped by a false IF
                        ' condition, an error or a removal that emptied it, so nothing is added.
                        If Not String.IsNullOrWhiteSpace(xTxt) Then
                            xContentLines.Add(xTxt)
                        End If
                    Next
                ElseIf ivCP.Content(xT).Type = obj_ContentItem.eSectionType.Body Then

                    ' The module fields themselves serve as loop counters, which is how
                    ' ReplaceExpressions knows the current object and coordinate.
                    For _ObjectIndex = 0 To xObjsInfo.Count - 1

                        _CoordinateCount = xObjsInfo(_ObjectIndex).Count
                        For xI = 0 To ivCP.Content(xT).OnObjectStart.Count - 1
                            ' Object start lines see the object's first coordinate and end lines
                            ' its last, so coordinate tokens there repeat those values and also
                            ' update the last-written values used by [!name].
                            Dim xTxt As String = ReplaceExpressions(ivCP.Content(xT).OnObjectStart(xI), xObjsInfo(_ObjectIndex)(0))
                            If Not String.IsNullOrWhiteSpace(xTxt) Then
                                xContentLines.Add(xTxt)
                            End If
                        Next

                        For _CoordinateIndex = 0 To xObjsInfo(_ObjectIndex).Count - 1

                            ' Cancelling here abandons the export before the file is touched.
                            If EscPressed() Then GoTo ReturnError


                            If (Now).Subtract(xDateTime).Seconds >= 1 Then
                                xMsg = MyPlugin.d.Get("Writing object {0}/{1} coordinate {2}/{3}. Please wait...")
                                RhinoApp.SetCommandPrompt(String.Format(xMsg, (_ObjectIndex + 1).ToString, xObjsInfo.Count.ToString, (_CoordinateIndex + 1).ToString, xObjsInfo(_ObjectIndex).Count.ToString))
                                xDateTime = Now
                            End If

                            For xI = 0 To ivCP.Content(xT).OnCoordinate.Count - 1
                                Dim xTxt As String = ReplaceExpressions(ivCP.Content(xT).OnCoordinate(xI), xObjsInfo(_ObjectIndex)(_CoordinateIndex))
                                If Not String.IsNullOrWhiteSpace(xTxt) Then
                                    xContentLines.Add(xTxt)
                                End If
                            Next
                        Next

                        For xI = 0 To ivCP.Content(xT).OnObjectEnd.Count - 1
                            Dim xTxt As String = ReplaceExpressions(ivCP.Content(xT).OnObjectEnd(xI), xObjsInfo(_ObjectIndex)(xObjsInfo(_ObjectIndex).Count - 1))
                            If Not String.IsNullOrWhiteSpace(xTxt) Then
                                xContentLines.Add(xTxt)
                            End If
                        Next
                    Next
                End If
            Next
            ' ReplaceExpressions advances the counter after each numbered line, so stepping back
            ' leaves the number of numbered lines: three lines with [N] leave it at 4, and [NT]
            ' becomes 3.
            _LineCounter -= 1

            '///////////////////////////////////////////////////////
            '//////// Update Line Numbers
            For xI = 0 To xContentLines.Count - 1
                ' [NT] can be filled only now, once the total is known; the earlier [N]
                ' replacement never touches it because the bracket must follow the N directly.
                If xContentLines(xI).IndexOf("[NT]") >= 0 Then
                    xContentLines(xI) = xContentLines(xI).Replace("[NT]", _LineCounter.ToString)
                End If
            Next


            ' Any existing file is deleted first; WriteTextFileByLine returns Nothing on success
            ' or an error message, which is passed back.
            If ivCP.File.Exists Then ivCP.File.Delete()
            xERR_TotalMessage = torleRex.lib_IO.WriteTextFileByLine(xContentLines, ivCP.File.FullName, False, System.Text.Encoding.UTF8)
            If Not xERR_TotalMessage Is Nothing Then
                exportPoints = xERR_TotalMessage
                Exit Function
            End If

            exportPoints = Nothing
        Catch ex As Exception
            xERR_TotalMessage = ex.Message & System.Environment.NewLine & ex.StackTrace
            GoTo ReturnError
        End Try
        Exit Function
ReturnError:
        exportPoints = xERR_TotalMessage
    End Function
    ''' <summary>
    ''' Sorts ivCP.Objects into roles by object type and layer path, trims the role lists against
    ''' what the template uses, reports unsupported input, and then runs exportPoints, returning its
    ''' result.
    ''' </summary>
    Friend Function go_ExportPoints_FilterObjects(ivCP As cp_IOPoints) As String
        Dim xERR_TotalMessage As String = Nothing
        Dim xMsg As String

        Try

            '///////////////////////////////////////////////
            '//////// INPUT ERROR CONDITIONAL
            If ivCP.Objects Is Nothing OrElse ivCP.Objects.Count = 0 Then
                Throw New Exception(MyPlugin.d.Get("No valid objects to export. Unable To proceed."))
            End If
            '//////// INPUT ERROR CONDITIONAL
            '///////////////////////////////////////////////

            ivCP.NormalObjs = New List(Of RhinoObject)
            ' Role lists start empty on each call, while CoordinateObjs is only added to.
            ivCP.ThicknessObjs = New List(Of RhinoObject)
            ivCP.MagnetObjs = New List(Of Rhino.Geometry.Brep)

            Dim xBrep As Rhino.Geometry.Brep
            Dim xObjLayer As Rhino.DocObjects.Layer
            Dim xObjNormalCount As Integer = 0
            Dim xMagnetMeshCount As Integer = 0
            Dim xErrorObjsCount As Integer = 0
            For xObjI = 0 To ivCP.Objects.Count - 1
                ' Layer matches are case-insensitive substring tests on the full layer path, so a
                ' setting of 'normals' also matches a path such as 'Parts::Normals Top'.
                xObjLayer = RhinoDoc.ActiveDoc.Layers(ivCP.Objects(xObjI).Attributes.LayerIndex)

                ' 3D objects never become coordinates: on a thickness layer they measure
                ' thickness, on a magnet layer they become magnet breps, and anywhere else they
                ' supply normals. The thickness test comes first, so a path matching both names
                ' counts as thickness.
                If ivCP.Objects(xObjI).ObjectType = ObjectType.Brep Or
                   ivCP.Objects(xObjI).ObjectType = ObjectType.Surface Or
                   ivCP.Objects(xObjI).ObjectType = ObjectType.Extrusion Or
                   ivCP.Objects(xObjI).ObjectType = ObjectType.SubD Or
                   ivCP.Objects(xObjI).ObjectType = ObjectType.Mesh Then

                    If xObjLayer.FullPath.ToLower.IndexOf(ivCP.LayerThickness.ToLower) >= 0 Then
                        ivCP.ThicknessObjs.Add(ivCP.Objects(xObjI))
                    ElseIf xObjLayer.FullPath.ToLower.IndexOf(ivCP.LayerMagnet.ToLower) >= 0 Then
                        xBrep = Nothing
                        ' Meshes cannot be magnets; they are only counted so a message can be
                        ' printed, while every other 3D type is converted to a brep.
                        If ivCP.Objects(xObjI).ObjectType = ObjectType.Mesh Then
                            xMagnetMeshCount += 1
                        ElseIf ivCP.Objects(xObjI).ObjectType = ObjectType.Brep Then
                            xBrep = lib_Cast.Brep(ivCP.Objects(xObjI))
                        ElseIf ivCP.Objects(xObjI).ObjectType = ObjectType.Surface Then
                            xBrep = lib_Cast.Surface(ivCP.Objects(xObjI)).ToBrep
                        ElseIf ivCP.Objects(xObjI).ObjectType = ObjectType.Extrusion Then
                            xBrep = lib_Cast.Extrusion(ivCP.Objects(xObjI)).ToBrep
                        ElseIf ivCP.Objects(xObjI).ObjectType = ObjectType.SubD Then
                            xBrep = lib_Cast.SubD(ivCP.Objects(xObjI)).ToBrep(Rhino.Geometry.SubDToBrepOptions.Default)
                        End If
                        If Not xBrep Is Nothing Then ivCP.MagnetObjs.Add(xBrep)
                    Else
                        ivCP.NormalObjs.Add(ivCP.Objects(xObjI))
                        xObjNormalCount += 1
                    End If
                ElseIf ivCP.Objects(xObjI).ObjectType = ObjectType.Curve Then  'curve
                    ' Only straight curves can act as normal or thickness lines, with the normals
                    ' layer tested first; curved ones, and straight ones on other layers, are
                    ' exported as coordinates.
                    If lib_Cast.Curve(ivCP.Objects(xObjI).Geometry).IsLinear() Then

                        If xObjLayer.FullPath.ToLower.IndexOf(ivCP.LayerNormals.ToLower) >= 0 Then
                            ivCP.NormalObjs.Add(ivCP.Objects(xObjI))
                        ElseIf xObjLayer.FullPath.ToLower.IndexOf(ivCP.LayerThickness.ToLower) >= 0 Then
                            ivCP.ThicknessObjs.Add(ivCP.Objects(xObjI))
                        Else
                            ivCP.CoordinateObjs.Add(ivCP.Objects(xObjI).DuplicateGeometry)
                        End If
                    Else
                        ivCP.CoordinateObjs.Add(ivCP.Objects(xObjI).DuplicateGeometry)
                    End If

                ElseIf ivCP.Objects(xObjI).ObjectType = ObjectType.Point Or
                    ivCP.Objects(xObjI).ObjectType = ObjectType.TextDot Or
                    ivCP.Objects(xObjI).ObjectType = ObjectType.PointSet Then
                    ' Coordinate sources are stored as duplicated geometry, not as document
                    ' objects.
                    ivCP.CoordinateObjs.Add(ivCP.Objects(xObjI).DuplicateGeometry)
                Else
                    ' Anything else is counted for the message below and skipped.
                    xErrorObjsCount += 1
                End If
            Next

            ' If the template uses no normal tokens or no normal source was found, normals,
            ' magnets and thickness are all dropped. Magnets are also dropped when the normal
            ' sources are only straight lines, because the count here covers 3D normal objects
            ' only.
            If Not ivCP.Content.ExistsFlags(cp_IOPoints.FlagsNormals) OrElse ivCP.NormalObjs.Count = 0 Then
                ivCP.NormalObjs = New List(Of RhinoObject)
                ivCP.MagnetObjs = New List(Of Rhino.Geometry.Brep)
                ivCP.ThicknessObjs = New List(Of RhinoObject)
            Else
                If xObjNormalCount = 0 Then ivCP.MagnetObjs = New List(Of Brep)
            End If
            ' Thickness sources are dropped when the template uses no thickness token or none were
            ' found.
            If Not ivCP.Content.ExistsFlags(cp_IOPoints.FlagsThickness) OrElse ivCP.ThicknessObjs.Count = 0 Then
                ivCP.ThicknessObjs = New List(Of RhinoObject)
            End If


            If xMagnetMeshCount > 0 Then
                xMsg = MyPlugin.d.Get("Mesh objects are not supported for normals magnets.")
                RhinoApp.WriteLine(xMsg)
            End If
            If xErrorObjsCount > 0 Then
                xMsg = MyPlugin.d.Get("Only 3d objects, curves, points, pointsets and textdots are supported.")
                RhinoApp.WriteLine(xMsg)
            End If
            '///////////////////////////////////////////////
            '//////// SELECT AND TRANSFORM COORDINATE OBJECTS
            '///////////////////////////////////////////////

            go_ExportPoints_FilterObjects = exportPoints(ivCP)
        Catch ex As Exception
            xERR_TotalMessage = ex.Message & System.Environment.NewLine & ex.StackTrace
            GoTo ReturnError
        End Try
        Exit Function
ReturnError:
        go_ExportPoints_FilterObjects = xERR_TotalMessage
    End Function

    ''' <summary>
    ''' Expands one template line for the current position: an optional leading IF[...] condition,
    ''' [DATE(...)] tokens, whole-file tokens, coordinate tokens when ivCoordinate is given, [N],
    ''' and finally [$number] reformatting. Returns Nothing when the line must be dropped: empty
    ''' input, a false or malformed condition, a line emptied by a removal, or an exception.
    ''' </summary>
    Private Function ReplaceExpressions(ivContentLine As String, ivCoordinate As exObjInfo) As String
        Try
            If String.IsNullOrEmpty(ivContentLine) Then GoTo ReturnError
            Dim xImportantIndex As Integer
            Dim xFind As String
            Dim xMsg As String

            '//////////////////////////////////////////////
            '/////// IF CONDITIONALS
            Dim xImportant As String = ivContentLine
            ' A condition counts only at the very start of the line and ends at the first ']' in
            ' the line; elsewhere 'IF[' is left as text.
            xImportantIndex = xImportant.IndexOf("IF[")
            Dim xIf_bracket As Integer = xImportant.IndexOf("]")
            If xImportantIndex = 0 AndAlso xIf_bracket > xImportantIndex Then
                Dim xIf_Expression As String = Nothing
                Dim xIf_V1 As String = Nothing
                Dim xIf_operator As String = Nothing

                xFind = xImportant.Substring(xImportantIndex + "IF[".Length, xIf_bracket - xImportantIndex - "IF[".Length)
                If String.IsNullOrEmpty(xFind) Then GoTo ReturnError
                ' The name is cut off by known prefixes of one to four characters and the rest
                ' holds operator and value, as in 'C>=2' giving name C and rest '>=2'; an unknown
                ' name is logged and drops the line.
                If xFind.StartsWith("N") OrElse
                    xFind.StartsWith("P") OrElse
                    xFind.StartsWith("C") Then
                    xIf_Expression = xFind.Substring(0, 1)
                    xIf_V1 = xFind.Substring(1, xFind.Length - 1)
                ElseIf xFind.StartsWith("XMIN") OrElse
                    xFind.StartsWith("YMIN") OrElse
                    xFind.StartsWith("ZMIN") OrElse
                    xFind.StartsWith("XMAX") OrElse
                    xFind.StartsWith("YMAX") OrElse
                    xFind.StartsWith("ZMAX") Then
                    xIf_Expression = xFind.Substring(0, 4)
                    xIf_V1 = xFind.Substring(4, xFind.Length - 4)
                ElseIf xFind.StartsWith("XT") OrElse
                    xFind.StartsWith("YT") OrElse
                    xFind.StartsWith("ZT") Then
                    xIf_Expression = xFind.Substring(0, 2)
                    xIf_V1 = xFind.Substring(2, xFind.Length - 2)
                ElseIf xFind.StartsWith("IT") OrElse
                    xFind.StartsWith("JT") OrElse
                    xFind.StartsWith("KT") Then
                    xIf_Expression = xFind.Substring(0, 2)
                    xIf_V1 = xFind.Substring(2, xFind.Length - 2)
                ElseIf xFind.StartsWith("αTR") OrElse xFind.StartsWith("βTR") OrElse xFind.StartsWith("γTR") Then
                    xIf_Expression = xFind.Substring(0, 3)
                    xIf_V1 = xFind.Substring(3, xFind.Length - 3)
                ElseIf xFind.StartsWith("αTD") OrElse xFind.StartsWith("βTD") OrElse xFind.StartsWith("γTD") Then
                    xIf_Expression = xFind.Substring(0, 3)
                    xIf_V1 = xFind.Substring(3, xFind.Length - 3)
                ElseIf xFind.StartsWith("ψTR") OrElse xFind.StartsWith("θTR") OrElse xFind.StartsWith("φTR") Then
                    xIf_Expression = xFind.Substring(0, 3)
                    xIf_V1 = xFind.Substring(3, xFind.Length - 3)
                ElseIf xFind.StartsWith("ψTD") OrElse xFind.StartsWith("θTD") OrElse xFind.StartsWith("φTD") Then
                    xIf_Expression = xFind.Substring(0, 3)
                    xIf_V1 = xFind.Substring(3, xFind.Length - 3)
                Else
                    xMsg = MyPlugin.d.Get("Expression '{0}' unknown.")
                    _DebugErrors.Add(String.Format(xMsg, xFind))
                    GoTo ReturnError
                End If
                If String.IsNullOrEmpty(xIf_Expression) Then GoTo ReturnError
                If String.IsNullOrEmpty(xIf_V1) Then GoTo ReturnError

                ' Two-character operators are tested before one-character ones, so '>=5' reads as
                ' >= and 5, not > and '=5'.
                If xIf_V1.StartsWith(">=") Then
                    xIf_operator = ">="
                    xIf_V1 = xIf_V1.Substring(2)
                ElseIf xIf_V1.StartsWith("<=") Then
                    xIf_operator = "<="
                    xIf_V1 = xIf_V1.Substring(2)
                ElseIf xIf_V1.StartsWith("<>") Then
                    xIf_operator = "<>"
                    xIf_V1 = xIf_V1.Substring(2)
                ElseIf xIf_V1.StartsWith("=") Then
                    xIf_operator = "="
                    xIf_V1 = xIf_V1.Substring(1, xIf_V1.Length - 1)
                ElseIf xIf_V1.StartsWith(">") Then
                    xIf_operator = ">"
                    xIf_V1 = xIf_V1.Substring(1, xIf_V1.Length - 1)
                ElseIf xIf_V1.StartsWith("<") Then
                    xIf_operator = "<"
                    xIf_V1 = xIf_V1.Substring(1, xIf_V1.Length - 1)
                Else
                    xMsg = MyPlugin.d.Get("Operator '{0}' unknown.")
                    _DebugErrors.Add(String.Format(xMsg, xIf_V1))
                    GoTo ReturnError
                End If
                If String.IsNullOrEmpty(xIf_operator) Then GoTo ReturnError
                If String.IsNullOrEmpty(xIf_V1) Then GoTo ReturnError
                ' A value that is not numeric is logged and drops the line.
                If Not IsNumeric(xIf_V1) Then
                    xMsg = MyPlugin.d.Get("Text '{0}' is not a number.")
                    _DebugErrors.Add(String.Format(xMsg, xIf_V1))
                    GoTo ReturnError
                End If

                Dim xThis_value As Double
                Dim xCompare_value As Double
                ' Line, object and coordinate conditions compare one-based positions as whole
                ' numbers; N uses the number the next [N] would receive.
                If xIf_Expression = "N" OrElse xIf_Expression = "P" OrElse xIf_Expression = "C" Then

                    ' A fractional value such as 2.5 makes Convert.ToInt32 throw, which drops the
                    ' line through the outer Catch.
                    xCompare_value = Convert.ToInt32(xIf_V1)

                    If xIf_Expression = "N" Then
                        xThis_value = _LineCounter
                    ElseIf xIf_Expression = "P" Then
                        xThis_value = _ObjectIndex + 1
                    ElseIf xIf_Expression = "C" Then
                        xThis_value = _CoordinateIndex + 1
                    End If
                Else
                    ' The bounding-box, translation and rotation names compare as numbers.

                    xCompare_value = Convert.ToDouble(xIf_V1)

                    If xIf_Expression = "XMIN" Then
                        xThis_value = _BBox.Min.X
                    ElseIf xIf_Expression = "YMIN" Then
                        xThis_value = _BBox.Min.Y
                    ElseIf xIf_Expression = "ZMIN" Then
                        xThis_value = _BBox.Min.Z
                    ElseIf xIf_Expression = "XMAX" Then
                        xThis_value = _BBox.Max.X
                    ElseIf xIf_Expression = "YMAX" Then
                        xThis_value = _BBox.Max.Y
                    ElseIf xIf_Expression = "ZMAX" Then
                        xThis_value = _BBox.Max.Z
                    ElseIf xIf_Expression = "XT" Then
                        ' Bounding-box values compare unrounded, while the translation compares
                        ' through its formatted text, so its rounding applies.
                        xThis_value = CDbl(_Transladation_Str(0))
                    ElseIf xIf_Expression = "YT" Then
                        xThis_value = CDbl(_Transladation_Str(1))
                    ElseIf xIf_Expression = "ZT" Then
                        xThis_value = CDbl(_Transladation_Str(2))
                    ElseIf xIf_Expression = "IT" Then
                        xThis_value = _Rotation_IJK(0)
                    ElseIf xIf_Expression = "JT" Then
                        xThis_value = _Rotation_IJK(1)
                    ElseIf xIf_Expression = "KT" Then
                        xThis_value = _Rotation_IJK(2)
                    ElseIf xIf_Expression = "αTR" Then
                        xThis_value = _Rotation_Euler_Radians(0)
                    ElseIf xIf_Expression = "βTR" Then
                        xThis_value = _Rotation_Euler_Radians(1)
                    ElseIf xIf_Expression = "γTR" Then
                        xThis_value = _Rotation_Euler_Radians(2)
                    ElseIf xIf_Expression = "αTD" Then
                        xThis_value = _Rotation_Euler_Degrees(0)
                    ElseIf xIf_Expression = "βTD" Then
                        xThis_value = _Rotation_Euler_Degrees(1)
                    ElseIf xIf_Expression = "γTD" Then
                        xThis_value = _Rotation_Euler_Degrees(2)
                    ElseIf xIf_Expression = "ψTR" Then
                        xThis_value = _Rotation_TaitBryan_Radians(0)
                    ElseIf xIf_Expression = "θTR" Then
                        xThis_value = _Rotation_TaitBryan_Radians(1)
                    ElseIf xIf_Expression = "φTR" Then
                        xThis_value = _Rotation_TaitBryan_Radians(2)
                    ElseIf xIf_Expression = "ψTD" Then
                        xThis_value = _Rotation_TaitBryan_Degrees(0)
                    ElseIf xIf_Expression = "θTD" Then
                        xThis_value = _Rotation_TaitBryan_Degrees(1)
                    ElseIf xIf_Expression = "φTD" Then
                        xThis_value = _Rotation_TaitBryan_Degrees(2)
                    End If
                End If

                ' A true condition strips the IF[...] part and the spaces after it; a false one
                ' drops the line. 'IF[C=1] G0 X[X]' keeps 'G0 X[X]' for the first coordinate and
                ' is dropped for the others.
                If xIf_operator = "=" Then
                    If xThis_value = xCompare_value Then
                        GoTo intructionOk
                    Else
                        GoTo ReturnError
                    End If
                ElseIf xIf_operator = ">" Then
                    If xThis_value > xCompare_value Then
                        GoTo intructionOk
                    Else
                        GoTo ReturnError
                    End If
                ElseIf xIf_operator = "<" Then
                    If xThis_value < xCompare_value Then
                        GoTo intructionOk
                    Else
                        GoTo ReturnError
                    End If
                ElseIf xIf_operator = ">=" Then
                    If xThis_value >= xCompare_value Then
                        GoTo intructionOk
                    Else
                        GoTo ReturnError
                    End If
                ElseIf xIf_operator = "<=" Then
                    If xThis_value <= xCompare_value Then
                        GoTo intructionOk
                    Else
                        GoTo ReturnError
                    End If
                ElseIf xIf_operator = "<>" Then
                    If xThis_value <> xCompare_value Then
                        GoTo intructionOk
                    Else
                        GoTo ReturnError
                    End If
                End If
intructionOk:
                xImportant = xImportant.Substring(xIf_bracket + 1)
                xImportant = xImportant.TrimStart()
            End If
            '/////// IF CONDITIONALS
            '//////////////////////////////////////////////


            '//////////////////////
            '//////// DATE
            Dim xImportantEnd As Integer

            Do While True
                ' Each [DATE(format)] becomes the export time in that .NET format, such as
                ' [DATE(yyyy-MM-dd)]; the format stops at the first ')', and Replace handles
                ' repeats of the same token at once. A format that makes ToString throw ends the
                ' scan and leaves the token as it is.
                xImportantIndex = xImportant.IndexOf("[DATE(")
                If xImportantIndex < 0 Then Exit Do
                xFind = xImportant.Substring(xImportantIndex)
                xImportantEnd = xFind.IndexOf(")]")
                If xImportantEnd <= 0 Then Exit Do
                Dim xFindInst As String = xFind.Substring(0, xImportantEnd + ")]".Length)
                Dim xToFormat As String = xFindInst.Substring(xFindInst.IndexOf("(") + 1)

                xToFormat = xToFormat.Substring(0, xToFormat.IndexOf(")"))
                Try
                    xToFormat = _Date.ToString(xToFormat)
                    xImportant = xImportant.Replace(xFindInst, xToFormat)
                Catch ex As Exception
                    Exit Do
                End Try
            Loop
            '//////// DATE
            '//////////////////////


            '//////////////////////////////////////////////////////
            '//////// For no-cordinate values
            '//////////////////////////////////////////////////////
            '//////// BBOX
            If xImportant.IndexOf("[XMIN]") >= 0 Then
                ' Bounding-box tokens also set the last-written X, Y or Z, so a following [!X]
                ' with the same text is suppressed.
                _Last_XYZ(0) = _BBoxStr(0)
                xImportant = xImportant.Replace("[XMIN]", _BBoxStr(0))
            End If
            If xImportant.IndexOf("[YMIN]") >= 0 Then
                _Last_XYZ(1) = _BBoxStr(1)
                xImportant = xImportant.Replace("[YMIN]", _BBoxStr(1))
            End If
            If xImportant.IndexOf("[ZMIN]") >= 0 Then
                _Last_XYZ(2) = _BBoxStr(2)
                xImportant = xImportant.Replace("[ZMIN]", _BBoxStr(2))
            End If
            If xImportant.IndexOf("[XMAX]") >= 0 Then
                _Last_XYZ(0) = _BBoxStr(3)
                xImportant = xImportant.Replace("[XMAX]", _BBoxStr(3))
            End If
            If xImportant.IndexOf("[YMAX]") >= 0 Then
                _Last_XYZ(1) = _BBoxStr(4)
                xImportant = xImportant.Replace("[YMAX]", _BBoxStr(4))
            End If
            If xImportant.IndexOf("[ZMAX]") >= 0 Then
                _Last_XYZ(2) = _BBoxStr(5)
                xImportant = xImportant.Replace("[ZMAX]", _BBoxStr(5))
            End If
            '//////// BBOX
            '//////// Current Object
            If xImportant.IndexOf("[P]") >= 0 Then xImportant = xImportant.Replace("[P]", (_ObjectIndex + 1).ToString)
            '//////// Current Object
            '//////// Translate Point
            If xImportant.IndexOf("[XT]") >= 0 Then xImportant = xImportant.Replace("[XT]", _Transladation_Str(0))
            If xImportant.IndexOf("[YT]") >= 0 Then xImportant = xImportant.Replace("[YT]", _Transladation_Str(1))
            If xImportant.IndexOf("[ZT]") >= 0 Then xImportant = xImportant.Replace("[ZT]", _Transladation_Str(2))
            ' These whole-file tokens are replaced in every line, with or without a coordinate.
            If xImportant.IndexOf("[IT]") >= 0 Then xImportant = xImportant.Replace("[IT]", _Rotation_IJK_Str(0))
            If xImportant.IndexOf("[JT]") >= 0 Then xImportant = xImportant.Replace("[JT]", _Rotation_IJK_Str(1))
            If xImportant.IndexOf("[KT]") >= 0 Then xImportant = xImportant.Replace("[KT]", _Rotation_IJK_Str(2))
            If xImportant.IndexOf("[αTR]") >= 0 Then xImportant = xImportant.Replace("[αTR]", _Rotation_Euler_Radians_Str(0))
            If xImportant.IndexOf("[βTR]") >= 0 Then xImportant = xImportant.Replace("[βTR]", _Rotation_Euler_Radians_Str(1))
            If xImportant.IndexOf("[γTR]") >= 0 Then xImportant = xImportant.Replace("[γTR]", _Rotation_Euler_Radians_Str(2))
            If xImportant.IndexOf("[αTD]") >= 0 Then xImportant = xImportant.Replace("[αTD]", _Rotation_Euler_Degrees_Str(0))
            If xImportant.IndexOf("[βTD]") >= 0 Then xImportant = xImportant.Replace("[βTD]", _Rotation_Euler_Degrees_Str(1))
            If xImportant.IndexOf("[γTD]") >= 0 Then xImportant = xImportant.Replace("[γTD]", _Rotation_Euler_Degrees_Str(2))
            If xImportant.IndexOf("[ψTR]") >= 0 Then xImportant = xImportant.Replace("[ψTR]", _Rotation_TaitBryan_Radians_Str(0))
            If xImportant.IndexOf("[θTR]") >= 0 Then xImportant = xImportant.Replace("[θTR]", _Rotation_TaitBryan_Radians_Str(1))
            If xImportant.IndexOf("[φTR]") >= 0 Then xImportant = xImportant.Replace("[φTR]", _Rotation_TaitBryan_Radians_Str(2))
            If xImportant.IndexOf("[ψTD]") >= 0 Then xImportant = xImportant.Replace("[ψTD]", _Rotation_TaitBryan_Degrees_Str(0))
            If xImportant.IndexOf("[θTD]") >= 0 Then xImportant = xImportant.Replace("[θTD]", _Rotation_TaitBryan_Degrees_Str(1))
            If xImportant.IndexOf("[φTD]") >= 0 Then xImportant = xImportant.Replace("[φTD]", _Rotation_TaitBryan_Degrees_Str(2))
            '//////// Translate Point
            '//////////////////////////////////////////////////////
            '//////// For no-cordinate values
            '//////////////////////////////////////////////////////

            If Not ivCoordinate Is Nothing Then

                '//////////////////////////////////////////////////////
                '//////// For cordinate values
                '//////////////////////////////////////////////////////
                If xImportant.IndexOf("[C]") >= 0 Then xImportant = xImportant.Replace("[C]", (_CoordinateIndex + 1).ToString)
                ' [C] is one-based and [CT] is the current object's coordinate count.
                If xImportant.IndexOf("[CT]") >= 0 Then xImportant = xImportant.Replace("[CT]", _CoordinateCount.ToString)
                If xImportant.IndexOf("[X]") >= 0 OrElse xImportant.IndexOf("[!X]") >= 0 Then
                    ' A blank result means a removal emptied the line, which is then dropped.
                    xImportant = ReplaceConditionalExpression(xImportant, "X", ivCoordinate.Location.X, _Last_XYZ(0))
                    If String.IsNullOrWhiteSpace(xImportant) Then GoTo ReturnError
                End If
                If xImportant.IndexOf("[Y]") >= 0 OrElse xImportant.IndexOf("[!Y]") >= 0 Then
                    xImportant = ReplaceConditionalExpression(xImportant, "Y", ivCoordinate.Location.Y, _Last_XYZ(1))
                    If String.IsNullOrWhiteSpace(xImportant) Then GoTo ReturnError
                End If
                If xImportant.IndexOf("[Z]") >= 0 OrElse xImportant.IndexOf("[!Z]") >= 0 Then
                    xImportant = ReplaceConditionalExpression(xImportant, "Z", ivCoordinate.Location.Z, _Last_XYZ(2))
                    If String.IsNullOrWhiteSpace(xImportant) Then GoTo ReturnError
                End If

                '///////////////////////////////////////
                '//////// IJK
                '//////// MUST ROTATE ON CONTENT FLAG NORMALS
                Dim xI_norm As New IJK(ivCoordinate.PlaneOnObject.Normal)
                ' I, J, K come from the plane's normal, after any rotation and unification, passed
                ' through the IJK type and unitized.
                xI_norm.Unitize()
                If xImportant.IndexOf("[I]") >= 0 OrElse xImportant.IndexOf("[!I]") >= 0 Then
                    xImportant = ReplaceConditionalExpression(xImportant, "I", xI_norm.I, _Last_IJK(0))
                    If String.IsNullOrWhiteSpace(xImportant) Then GoTo ReturnError
                End If
                If xImportant.IndexOf("[J]") >= 0 OrElse xImportant.IndexOf("[!J]") >= 0 Then
                    xImportant = ReplaceConditionalExpression(xImportant, "J", xI_norm.J, _Last_IJK(1))
                    If String.IsNullOrWhiteSpace(xImportant) Then GoTo ReturnError
                End If
                If xImportant.IndexOf("[K]") >= 0 OrElse xImportant.IndexOf("[!K]") >= 0 Then
                    xImportant = ReplaceConditionalExpression(xImportant, "K", xI_norm.K, _Last_IJK(2))
                    If String.IsNullOrWhiteSpace(xImportant) Then GoTo ReturnError
                End If


                '//////////////////////////////////////////////////////
                '//////// EulerZYZ Angles
                '//////// MUST ROTATE ON CONTENT FLAG NORMALS
                Dim xola_Translation As Rhino.Geometry.Transform = Rhino.Geometry.Transform.Translation(-ivCoordinate.PlaneOnObject.OriginX, -ivCoordinate.PlaneOnObject.OriginY, -ivCoordinate.PlaneOnObject.OriginZ)
                ' The plane is moved to the world origin so the WorldXY-to-plane mapping is a pure
                ' rotation, from which the per-coordinate Euler ZYZ and yaw-pitch-roll angles are
                ' read; a failed decomposition gives zeros.
                Dim xPlane As New Rhino.Geometry.Plane(ivCoordinate.PlaneOnObject)
                xPlane.Transform(xola_Translation)

                Dim xtx As Rhino.Geometry.Transform = Rhino.Geometry.Transform.PlaneToPlane(Rhino.Geometry.Plane.WorldXY, xPlane)

                Dim xAngle_X As Double
                Dim xAngle_Y As Double
                Dim xAngle_Z As Double
                If xtx.GetEulerZYZ(xAngle_X, xAngle_Y, xAngle_Z) Then
                Else
                    xAngle_X = 0
                    xAngle_Y = 0
                    xAngle_Z = 0
                End If

                If xImportant.IndexOf("[αR]") >= 0 OrElse xImportant.IndexOf("[!αR]") >= 0 Then
                    xImportant = ReplaceConditionalExpression(xImportant, "αR", xAngle_X, _Last_Euler_Radians(0))
                    If String.IsNullOrWhiteSpace(xImportant) Then GoTo ReturnError
                End If
                If xImportant.IndexOf("[βR]") >= 0 OrElse xImportant.IndexOf("[!βR]") >= 0 Then
                    xImportant = ReplaceConditionalExpression(xImportant, "βR", xAngle_Y, _Last_Euler_Radians(1))
                    If String.IsNullOrWhiteSpace(xImportant) Then GoTo ReturnError
                End If
                If xImportant.IndexOf("[γR]") >= 0 OrElse xImportant.IndexOf("[!γR]") >= 0 Then
                    xImportant = ReplaceConditionalExpression(xImportant, "γR", xAngle_Z, _Last_Euler_Radians(2))
                    If String.IsNullOrWhiteSpace(xImportant) Then GoTo ReturnError
                End If

                ' Degrees are converted from the same radians, so the R and D forms always agree.
                Dim xAngDegree As Double = Rhino.RhinoMath.ToDegrees(xAngle_X)
                If xImportant.IndexOf("[αD]") >= 0 OrElse xImportant.IndexOf("[!αD]") >= 0 Then
                    xImportant = ReplaceConditionalExpression(xImportant, "αD", xAngDegree, _Last_Euler_Degrees(0))
                    If String.IsNullOrWhiteSpace(xImportant) Then GoTo ReturnError
                End If
                xAngDegree = Rhino.RhinoMath.ToDegrees(xAngle_Y)
                If xImportant.IndexOf("[βD]") >= 0 OrElse xImportant.IndexOf("[!βD]") >= 0 Then
                    xImportant = ReplaceConditionalExpression(xImportant, "βD", xAngDegree, _Last_Euler_Degrees(1))
                    If String.IsNullOrWhiteSpace(xImportant) Then GoTo ReturnError
                End If
                xAngDegree = Rhino.RhinoMath.ToDegrees(xAngle_Z)
                If xImportant.IndexOf("[γD]") >= 0 OrElse xImportant.IndexOf("[!γD]") >= 0 Then
                    xImportant = ReplaceConditionalExpression(xImportant, "γD", xAngDegree, _Last_Euler_Degrees(2))
                    If String.IsNullOrWhiteSpace(xImportant) Then GoTo ReturnError
                End If

                If xtx.GetYawPitchRoll(xAngle_X, xAngle_Y, xAngle_Z) Then
                Else

                    xAngle_X = 0
                    xAngle_Y = 0
                    xAngle_Z = 0
                End If

                If xImportant.IndexOf("[ψR]") >= 0 OrElse xImportant.IndexOf("[!ψR]") >= 0 Then
                    xImportant = ReplaceConditionalExpression(xImportant, "ψR", xAngle_X, _Last_TaitBryan_Radians(0))
                    If String.IsNullOrWhiteSpace(xImportant) Then GoTo ReturnError
                End If
                If xImportant.IndexOf("[θR]") >= 0 OrElse xImportant.IndexOf("[!θR]") >= 0 Then
                    xImportant = ReplaceConditionalExpression(xImportant, "θR", xAngle_Y, _Last_TaitBryan_Radians(1))
                    If String.IsNullOrWhiteSpace(xImportant) Then GoTo ReturnError
                End If
                If xImportant.IndexOf("[φR]") >= 0 OrElse xImportant.IndexOf("[!φR]") >= 0 Then
                    xImportant = ReplaceConditionalExpression(xImportant, "φR", xAngle_Z, _Last_TaitBryan_Radians(2))
                    If String.IsNullOrWhiteSpace(xImportant) Then GoTo ReturnError
                End If

                xAngDegree = Rhino.RhinoMath.ToDegrees(xAngle_X)
                If xImportant.IndexOf("[ψD]") >= 0 OrElse xImportant.IndexOf("[!ψD]") >= 0 Then
                    xImportant = ReplaceConditionalExpression(xImportant, "ψD", xAngDegree, _Last_TaitBryan_Degrees(0))
                    If String.IsNullOrWhiteSpace(xImportant) Then GoTo ReturnError
                End If
                xAngDegree = Rhino.RhinoMath.ToDegrees(xAngle_Y)
                If xImportant.IndexOf("[θD]") >= 0 OrElse xImportant.IndexOf("[!θD]") >= 0 Then
                    xImportant = ReplaceConditionalExpression(xImportant, "θD", xAngDegree, _Last_TaitBryan_Degrees(1))
                    If String.IsNullOrWhiteSpace(xImportant) Then GoTo ReturnError
                End If
                xAngDegree = Rhino.RhinoMath.ToDegrees(xAngle_Z)
                If xImportant.IndexOf("[φD]") >= 0 OrElse xImportant.IndexOf("[!φD]") >= 0 Then
                    xImportant = ReplaceConditionalExpression(xImportant, "φD", xAngDegree, _Last_TaitBryan_Degrees(2))
                    If String.IsNullOrWhiteSpace(xImportant) Then GoTo ReturnError
                End If

                '//////// MUST ROTATE ON CONTENT FLAG NORMALS

                If xImportant.IndexOf("[D]") >= 0 OrElse xImportant.IndexOf("[!D]") >= 0 Then
                    ' [D] is the measured thickness, 0 where none was found.
                    xImportant = ReplaceConditionalExpression(xImportant, "D", ivCoordinate.Thickness, _Last_Thickness)
                    If String.IsNullOrWhiteSpace(xImportant) Then GoTo ReturnError
                End If
                '//////// MUST ROTATE ON CONTENT FLAG NORMALS
                '///////////////////////////////////////

                '//////////////////////////////////////////////////////
                '//////// For cordinate values
                '//////////////////////////////////////////////////////
            End If

            '//////// LineCounter
            If xImportant.IndexOf("[N]") >= 0 Then
                ' Every [N] in one line gets the same number, and the counter advances once per
                ' line, not per token.
                xImportant = xImportant.Replace("[N]", _LineCounter.ToString)
                _LineCounter += 1
            End If

            '/////////////////////////////
            '//////// FORMAT NUMBERS
            Dim xNumToFormat As List(Of torleRex.obj_FindReplace) = New List(Of torleRex.obj_FindReplace)
            Dim xImportantIndexOld As Integer = 0
            Do While True
                ' Each [$value] token has its inner text, '$' included, checked with IsNumeric;
                ' numeric ones are reformatted with the export decimals and separator, others are
                ' left as typed. Replacements are collected first and applied after the scan so
                ' the search positions stay valid.
                xImportantIndex = xImportant.IndexOf("[$", xImportantIndexOld)
                If xImportantIndex < 0 Then Exit Do
                xFind = xImportant.Substring(xImportantIndex)
                xImportantEnd = xFind.IndexOf("]")
                ' The search resumes past the "[$" so the same token is not found again.
                xImportantIndexOld = xImportantIndex + "[$".Length

                If xImportantEnd > 0 Then
                    Dim xFindInst As String = xFind.Substring(0, xImportantEnd + "]".Length)
                    xFind = xFindInst.Substring(1, xFindInst.Length - 2)

                    If IsNumeric(xFind) Then
                        Dim xValueStr As String = torleRex.lib_Math.FormatNumber(CDbl(xFind), _DecimalResolution)
                        If _DecimalSeparator <> "." AndAlso xValueStr.IndexOf(".") >= 0 Then xValueStr = xValueStr.Replace(".", _DecimalSeparator)
                        xNumToFormat.Add(New torleRex.obj_FindReplace(xFindInst, xValueStr))
                    End If
                End If
            Loop
            If xNumToFormat.Count > 0 Then
                For xFindI = 0 To xNumToFormat.Count - 1
                    xImportant = xImportant.Replace(xNumToFormat(xFindI).Find, xNumToFormat(xFindI).Replace)
                Next
            End If
            '//////// FORMAT NUMBERS
            '/////////////////////////////

            ReplaceExpressions = xImportant
            Exit Function
        Catch ex As Exception
        End Try
ReturnError:
        ReplaceExpressions = Nothing
    End Function
    ''' <summary>
    ''' Replaces [name] or [!name] with the formatted value. With [!name], a value whose text equals
    ''' the last one written is removed along with its surroundings and the stored value is kept;
    ''' otherwise the new text becomes the last value. Comparing text means values that round to the
    ''' same digits count as equal. Any exception returns the line unchanged.
    ''' </summary>
    Private Function ReplaceConditionalExpression(ivThisLine As String, ivExpression As String, ivValue As Double, ByRef iovLastValue As String) As String
        Try
            Dim xNewLine As String = Nothing
            Dim xValueStr As String = torleRex.lib_Math.FormatNumber(ivValue, _DecimalResolution)
            If _DecimalSeparator <> "." AndAlso xValueStr.IndexOf(".") >= 0 Then xValueStr = xValueStr.Replace(".", _DecimalSeparator)
            If ivThisLine.IndexOf("[!" & ivExpression & "]") >= 0 Then
                If xValueStr = iovLastValue Then
                    xNewLine = RemoveConditionalExpression(ivThisLine, ivExpression)
                Else
                    iovLastValue = xValueStr
                    xNewLine = ivThisLine.Replace("[!" & ivExpression & "]", xValueStr)
                End If
            Else
                iovLastValue = xValueStr
                xNewLine = ivThisLine.Replace("[" & ivExpression & "]", xValueStr)
            End If
            ReplaceConditionalExpression = xNewLine
            Exit Function
        Catch ex As Exception
        End Try
        ReplaceConditionalExpression = ivThisLine
    End Function

    ''' <summary>
    ''' Finds the orientation plane at a location, first from coloured lines touching it, then from
    ''' the 3D normal objects. Returns Plane.Unset on invalid input or failure; iovNormalFromObject
    ''' is True only when the 3D objects gave the normal.
    ''' </summary>
    Private Function GetPlaneAt(ivLocation As Point3d, ivTangent As Vector3d, ivObjs3d As List(Of GeometryBase), ivPlaneVectors As List(Of exLine), ivTolerance As Double, ByRef iovNormalFromObject As Boolean) As Plane
        Try

            If Not ivLocation.IsValid Then GoTo ReturnError
            If ivTolerance <= 0 Then GoTo ReturnError
            iovNormalFromObject = False

            Dim xNormalOnObj As Point3d = Point3d.Unset
            Dim xNormalIJK As Vector3d = Vector3d.Unset

            If Not ivPlaneVectors Is Nothing AndAlso ivPlaneVectors.Count > 0 Then

                Dim xP1 As Point3d
                Dim xP2 As Point3d
                Dim xPlaneVectors_R As Vector3d = Vector3d.Unset
                Dim xPlaneVectors_G As Vector3d = Vector3d.Unset
                Dim xPlaneVectors_B As Vector3d = Vector3d.Unset
                Dim xPlaneVectors_Other As Vector3d = Vector3d.Unset
                Dim xMyPlaneVectors As Plane = Plane.Unset
                ' Lines whose ends are both farther than the tolerance are ignored; for the rest
                ' the colour picks the role, and a later line of the same colour overwrites an
                ' earlier one. Each direction runs from the line's start to its end.
                For xVectorI = 0 To ivPlaneVectors.Count - 1

                    xP1 = ivPlaneVectors(xVectorI).Line.From
                    xP2 = ivPlaneVectors(xVectorI).Line.To

                    If Not xP1.DistanceTo(ivLocation) <= ivTolerance AndAlso Not xP2.DistanceTo(ivLocation) <= ivTolerance Then Continue For

                    If torleRex.lib_Math.ColorEquals(ivPlaneVectors(xVectorI).Color, System.Drawing.Color.Red, 20, True) Then
                        xPlaneVectors_R = ivPlaneVectors(xVectorI).Line.Direction
                    ElseIf torleRex.lib_Math.ColorEquals(ivPlaneVectors(xVectorI).Color, System.Drawing.Color.Green, 20, True) Then
                        xPlaneVectors_G = ivPlaneVectors(xVectorI).Line.Direction
                    ElseIf torleRex.lib_Math.ColorEquals(ivPlaneVectors(xVectorI).Color, System.Drawing.Color.Blue, 20, True) Then
                        xPlaneVectors_B = ivPlaneVectors(xVectorI).Line.Direction
                    Else
                        xPlaneVectors_Other = ivPlaneVectors(xVectorI).Line.Direction
                    End If
                Next

                '//////////////////////////////////////////////////////////////////
                '//////////////////////////////////////////////////////////////////
                '//////// IF THERE'S A IF=1 LINE ON THE LOC OF THIS POINT.
                If xPlaneVectors_R.IsValid Then
                    ' A red line is the tangent; with neither green nor blue no plane is built
                    ' here, and red becomes the x-axis of the plane taken from the 3D objects.
                    ivTangent = New Vector3d(xPlaneVectors_R)

                    If xPlaneVectors_G.IsValid Then
                        ' With red and green, the plane is rebuilt with the reversed red-by-green
                        ' normal as second vector before the quarter turn, so the result's normal
                        ' is opposite the cross product: red (1,0,0) and green (0,1,0) give normal
                        ' (0,0,-1).
                        xMyPlaneVectors = New Plane(ivLocation, xPlaneVectors_R, xPlaneVectors_G)
                        Dim ix As Vector3d = xMyPlaneVectors.ZAxis
                        ix.Reverse()
                        xMyPlaneVectors = New Plane(ivLocation, xPlaneVectors_R, ix)
                        xMyPlaneVectors.Rotate(Math.PI * -0.5, xMyPlaneVectors.XAxis)
                    ElseIf xPlaneVectors_B.IsValid Then
                        ' New Plane(origin, x, y) followed by a -90 degree turn about the plane's
                        ' x-axis yields a plane whose x-axis is the first vector and whose normal
                        ' is the second: red along (1,0,0) and blue along (0,0,1) give WorldXY.
                        ' The same pattern is used below wherever a direction and a normal are
                        ' combined.
                        xMyPlaneVectors = New Plane(ivLocation, xPlaneVectors_R, xPlaneVectors_B)
                        xMyPlaneVectors.Rotate(Math.PI * -0.5, xMyPlaneVectors.XAxis)
                    End If

                ElseIf xPlaneVectors_G.IsValid Then
                    ' Green without red is the x-axis with blue as normal; green alone builds
                    ' nothing and the 3D objects decide.
                    If xPlaneVectors_B.IsValid Then
                        xMyPlaneVectors = New Plane(ivLocation, xPlaneVectors_G, xPlaneVectors_B)
                        xMyPlaneVectors.Rotate(Math.PI * -0.5, xMyPlaneVectors.XAxis)
                    End If

                ElseIf xPlaneVectors_B.IsValid Then
                    ' Blue alone is the normal, with the passed tangent as x-axis when there is
                    ' one; lines of any other colour act the same way.
                    If ivTangent.IsValid Then
                        xMyPlaneVectors = New Plane(ivLocation, ivTangent, xPlaneVectors_B)
                        xMyPlaneVectors.Rotate(Math.PI * -0.5, xMyPlaneVectors.XAxis)
                    Else
                        xMyPlaneVectors = New Plane(ivLocation, xPlaneVectors_B)
                    End If

                ElseIf xPlaneVectors_Other.IsValid Then
                    If ivTangent.IsValid Then
                        xMyPlaneVectors = New Plane(ivLocation, ivTangent, xPlaneVectors_Other)
                        xMyPlaneVectors.Rotate(Math.PI * -0.5, xMyPlaneVectors.XAxis)
                    Else
                        xMyPlaneVectors = New Plane(ivLocation, xPlaneVectors_Other)
                    End If
                End If
                ' An invalid plane from the lines, such as one from parallel directions, falls
                ' through to the 3D objects.
                If xMyPlaneVectors.IsValid Then
                    GetPlaneAt = xMyPlaneVectors
                    Exit Function
                End If
                '//////// IF THERE'S A IF=1 LINE ON THE LOC OF THIS POINT.
                '//////////////////////////////////////////////////////////////////
                '//////////////////////////////////////////////////////////////////

            End If

            ' The plane's origin is xNormalOnObj as set by lib_3D.NormalAt, not the query
            ' location, which is why thickness is measured from the plane's origin.
            xNormalIJK = lib_3D.NormalAt(ivLocation, ivObjs3d, xNormalOnObj, ivTolerance)
            Dim xCombinePlane As Plane
            If Not xNormalIJK.IsValid Then GoTo ReturnError
            xNormalIJK.Unitize()
            ' Only this path marks the plane for later unification.
            iovNormalFromObject = True
            If ivTangent.IsValid Then
                xCombinePlane = New Plane(xNormalOnObj, ivTangent, xNormalIJK)
                xCombinePlane.Rotate(Math.PI * -0.5, xCombinePlane.XAxis)
            Else
                xCombinePlane = New Plane(xNormalOnObj, xNormalIJK)
            End If
            GetPlaneAt = xCombinePlane
            Exit Function
        Catch ex As Exception
        End Try
ReturnError:
        GetPlaneAt = Plane.Unset
    End Function

    ''' <summary>
    ''' Returns the plane on the thickness objects at a point. A thickness line with an end at the
    ''' point gives a plane at its other end, so the line's length is the thickness; otherwise
    ''' GetPlaneAt finds the plane. Only the plane's origin counts.
    ''' </summary>
    Private Function GetThicknessPlaneAt(ivLocation As Point3d, ivTangent As Vector3d, ivObjs3d As List(Of GeometryBase), ivLines As List(Of exLine), ivTolerance As Double) As Plane
        ' The first line in list order with an end within tolerance decides, the start being
        ' tested before the end; the Z-axis normal only serves to make the plane valid.
        For Each xLine As exLine In ivLines
            If xLine.Line.From.DistanceTo(ivLocation) <= ivTolerance Then Return New Plane(xLine.Line.To, Vector3d.ZAxis)
            If xLine.Line.To.DistanceTo(ivLocation) <= ivTolerance Then Return New Plane(xLine.Line.From, Vector3d.ZAxis)
        Next
        ' By the time GetPlaneAt runs no line has an end within tolerance, so its colour branch
        ' matches nothing and the plane comes from the 3D thickness objects.
        Return GetPlaneAt(ivLocation, ivTangent, ivObjs3d, ivLines, ivTolerance, Nothing)
    End Function

    ''' <summary>
    ''' Removes a [!name] token together with a name letter just before it and one of two equal
    ''' surrounding characters, then trims if the token touched the line's start or end. For X, 'G1
    ''' X[!X] Y[!Y]' grows the removal to ' X[!X]' and returns 'G1 Y[!Y]'.
    ''' </summary>
    Private Function RemoveConditionalExpression(ivThisLine As String, ivExpression As String) As String
        Try
            If String.IsNullOrWhiteSpace(ivThisLine) Then GoTo ReturnError
            If String.IsNullOrWhiteSpace(ivExpression) Then GoTo ReturnError
            Dim xToRemove As String = "[!" & ivExpression & "]"
            Dim xToRemoveI As Integer
            Dim xReplXToRemove As String
            Do While True
                xToRemoveI = ivThisLine.IndexOf(xToRemove)
                Try
                    ' At the line's start both checks throw and are skipped by their empty Catch
                    ' blocks; at its end only this first check does.
                    If ivThisLine.Substring(xToRemoveI - 1, 1) = ivThisLine.Substring(xToRemoveI + xToRemove.Length, 1) Then
                        xToRemove = " " & xToRemove
                        Continue Do
                    End If
                Catch ex As Exception
                End Try
                Try
                    ' Only a one-character name can equal the single preceding character, so
                    ' multi-character names such as αR never take a prefix with them.
                    If ivThisLine.Substring(xToRemoveI - 1, 1) = ivExpression Then
                        xToRemove = ivExpression & xToRemove
                        Continue Do
                    End If
                Catch ex As Exception
                End Try
                Exit Do
            Loop
            xReplXToRemove = ivThisLine.Replace(xToRemove, "")
            ' Trimming applies only when the grown token began at position 0 or ended the line.
            If xToRemoveI = 0 Then xReplXToRemove = xReplXToRemove.TrimStart
            If xToRemoveI + xToRemove.Length = ivThisLine.Length Then xReplXToRemove = xReplXToRemove.TrimEnd
            RemoveConditionalExpression = xReplXToRemove
            Exit Function
        Catch ex As Exception
        End Try
ReturnError:
        RemoveConditionalExpression = ivThisLine
    End Function

End Module
