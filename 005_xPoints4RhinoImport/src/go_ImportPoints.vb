' Imports a text file of 3D points into the active Rhino document as polylines, separate lines,
' points or interpolated curves, and can also draw direction and thickness markers.
' go_Import3DPoints works in passes. First it reads the file and cuts its lines into records by
' header, delimiter and break settings, with help from IgnoreLine and AddToList. Next it turns
' each record into a point with GetLineCoordinates, which reads numbers through GetValue. Last it
' groups, rescales and moves the points and adds the objects. The module field _LineChars is set
' at the start of each import and read by AddToList, and values missing from a record are taken
' from the previous valid record, so the order of records matters.
Imports System.Drawing
Imports System.IO
Imports Rhino
Imports Rhino.Geometry
Imports torleRex.lib_Math
Imports lanbeRex.lib_GeoMath
Imports lanbeRex.lib_Rhino
Imports xPoints4Rhino_Common._Declares

Module go_ImportPoints
    ''' <summary>
    ''' Characters trimmed from both ends of every record by AddToList. It is filled from
    ''' lib_Convert.LineChars at the start of each import, so AddToList depends on go_Import3DPoints
    ''' having set it first.
    ''' </summary>
    Private _LineChars As Char()

    ''' <summary>
    ''' Returns Nothing when the import ends without warnings, "Cancel" when Esc is pressed, a
    ''' formatted message when nothing was found or some groups were skipped, and the exception text
    ''' with its stack trace on any failure. Each group is added as soon as it is built, so objects
    ''' added before a cancel or failure stay in the document.
    ''' </summary>
    Friend Function go_Import3DPoints(ByVal ivCP As xPoints4Rhino_Common.cp_IOPoints) As String
        Dim mMsg As String = Nothing

        Dim m3DPoint As lanbeRex.XYZIJKD
        Dim mCrvLast As Curve
        Dim mNewGeometry As Generic.List(Of Generic.List(Of lanbeRex.XYZIJKD))
        Dim mCoordinatesContent As String()
        Dim mWarnings As Integer
        Dim mLayerIndex As Integer
        Dim mLine As Line
        Dim mTransf, mTransfBack As Transform
        Dim mPlane, mPlaneNew As Plane
        Dim mPnt3d As Point3d
        Dim mPoint3dList As Generic.List(Of Point3d)
        Dim mVctNormals As Generic.List(Of Point3d)
        Dim mVctThickness As Generic.List(Of Double)
        Dim mGeometry As Generic.List(Of GeometryBase)
        Dim mPlaneList As Generic.List(Of Plane)
        Dim mLineList As Generic.List(Of Line)
        Dim mAtts As DocObjects.ObjectAttributes

        Try
            Dim mHasNormal, mHasThicknes As Boolean
            Dim mVct As Vector3d
            Dim mPoint As Rhino.Geometry.Point
            Dim mCoordinatesContent_List As Generic.List(Of String)
            Dim mLastPrgBarUpdate As DateTime = Now
            Dim mMetersPerFileUnit, mMetersPerModelUnit As Double
            Dim mPointLast As lanbeRex.XYZIJKD

            _LineChars = torleRex.lib_Convert.LineChars

            mAtts = New Rhino.DocObjects.ObjectAttributes With {.ColorSource = Rhino.DocObjects.ObjectColorSource.ColorFromObject}
            mNewGeometry = New Generic.List(Of Generic.List(Of lanbeRex.XYZIJKD))

            mMsg = Nothing
            ' Gives the defaults for the first record: any column or tag it lacks takes its value
            ' from this origin point.
            mPointLast = lanbeRex.XYZIJKD.Origin
            RhinoApp.WriteLine(String.Format(MyPlugin.d.Get("Reading file '{0}'. Please wait..."),
                                             ivCP.File.FullName))
            mLastPrgBarUpdate = Now

            Dim mRhGeometryList As New Generic.List(Of lanbeRex.XYZIJKD)

            Dim mFileContent As String = torleRex.lib_IO.ReadTextFile(ivCP.File.FullName, mMsg)

            ' The read helper reports problems through the ByRef message rather than by throwing.
            ' Raising it here sends it to the Catch, which returns it together with a stack trace.
            If Not mMsg Is Nothing Then
                Throw New Exception(mMsg)
            End If

            mCoordinatesContent = mFileContent.Split(Environment.NewLine)

            mCoordinatesContent_List = New Generic.List(Of String)

            ' mBufferReadLines is True while a record opened by StartDelimiter is still waiting
            ' for its EndDelimiter. While it is set, lines gather in mStringBuffer instead of
            ' being flushed one by one.
            Dim mBufferReadLines As Boolean = False
            Dim mStringBuffer As String = Nothing

            ' Without a HeaderEnd marker every line is data. With one, every line up to and
            ' including the first line that contains the marker is skipped.
            Dim mHeaderPassed As Boolean = True

            If Not String.IsNullOrWhiteSpace(ivCP.HeaderEnd) Then
                mHeaderPassed = False
            End If

            For mFor As Integer = 0 To mCoordinatesContent.Length - 1
                ' A cancel in this pass returns before anything has been added to the document.
                If EscPressed() Then
                    go_Import3DPoints = "Cancel"
                    Exit Function
                End If

                ' The prompt is refreshed only when at least a second has passed since the last
                ' refresh, not on every line.
                If Now.Subtract(mLastPrgBarUpdate).Seconds >= 1 Then
                    RhinoApp.SetCommandPrompt(String.Format(MyPlugin.d.Get("Reading line {0} of {1}. Please wait..."),
                                                            mFor.ToString,
                                                            mCoordinatesContent.Length.ToString))
                    mLastPrgBarUpdate = Now
                End If

                If mHeaderPassed = False Then
                    'Is starting line of geometry data
                    If mCoordinatesContent(mFor).IndexOf(ivCP.HeaderEnd) >= 0 Then
                        ' The marker line itself is not read as data; reading starts with the next
                        ' line.
                        mHeaderPassed = True
                    End If
                Else
                    ' A blank line, or one containing any LinesToIgnore entry, closes an open
                    ' multi-line record. The flush below then stores whatever was buffered, and
                    ' the ignored line itself is dropped.
                    If IgnoreLine(mCoordinatesContent(mFor), ivCP.LinesToIgnore) Then
                        mBufferReadLines = False
                    ElseIf Not String.IsNullOrWhiteSpace(ivCP.GeometryBreak) AndAlso mCoordinatesContent(mFor).IndexOf(ivCP.GeometryBreak) >= 0 Then
                        mBufferReadLines = False

                        'Store as control point
                        mStringBuffer += mCoordinatesContent(mFor) & Chr(10)
                    Else
                        'Avoid conditions multiline
                        mStringBuffer += mCoordinatesContent(mFor) & Chr(10)

                        ' Without a StartDelimiter, mBufferReadLines stays False and each line
                        ' becomes its own record. EndDelimiter is only checked inside this block,
                        ' so on its own it has no effect.
                        If Not String.IsNullOrWhiteSpace(ivCP.StartDelimiter) Then
                            ' Example with StartDelimiter "(" and EndDelimiter ")": the line P(1 2
                            ' 3) is buffered with a trailing line feed. The text after "(" is
                            ' kept, then the text before ")" is kept, and 1 2 3 is flushed as one
                            ' record. If ")" only appears on a later line, the lines in between
                            ' are joined by line feeds into a single record.
                            If mStringBuffer.IndexOf(ivCP.StartDelimiter) >= 0 Then
                                ' A new start delimiter while a record is still open means the
                                ' previous record never got its end delimiter. The text before the
                                ' new delimiter is flushed as that record, and the buffer restarts
                                ' at the delimiter.
                                If mBufferReadLines Then
                                    Dim mPrevRecord As String = mStringBuffer.Substring(0, mStringBuffer.IndexOf(ivCP.StartDelimiter))
                                    AddToList(mPrevRecord, mCoordinatesContent_List)
                                    mStringBuffer = mStringBuffer.Substring(mStringBuffer.IndexOf(ivCP.StartDelimiter))
                                End If

                                mBufferReadLines = True

                                If mStringBuffer.EndsWith(ivCP.StartDelimiter) Then
                                    mStringBuffer = Nothing
                                Else
                                    ' Only the text after the first start delimiter is kept, so a
                                    ' prefix such as a record label is discarded.
                                    mStringBuffer = mStringBuffer.Substring(mStringBuffer.IndexOf(ivCP.StartDelimiter) + ivCP.StartDelimiter.Length)
                                End If
                            End If

                            If Not String.IsNullOrWhiteSpace(ivCP.EndDelimiter) Then
                                If mBufferReadLines Then
                                    ' Reaching the end delimiter closes the record. Text after it
                                    ' on the same line is discarded, and the flush below stores
                                    ' the rest.
                                    If mStringBuffer.IndexOf(ivCP.EndDelimiter) >= 0 Then
                                        mBufferReadLines = False

                                        If mStringBuffer.StartsWith(ivCP.EndDelimiter) Then
                                            mStringBuffer = Nothing
                                        Else
                                            mStringBuffer = mStringBuffer.Substring(0, mStringBuffer.IndexOf(ivCP.EndDelimiter))
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Records are flushed whenever no delimited record is open. AddToList ignores
                    ' an empty buffer and clears the buffer after storing it.
                    If mBufferReadLines = False Then
                        AddToList(mStringBuffer, mCoordinatesContent_List)
                    End If
                End If
            Next

            ' Second pass: each record is parsed into a point and the points are grouped. A group
            ' ends at a break record or at the end of the list.
            For mFor As Integer = 0 To mCoordinatesContent_List.Count - 1
                If EscPressed() Then
                    go_Import3DPoints = "Cancel"
                    Exit Function
                End If

                If Now.Subtract(mLastPrgBarUpdate).Seconds >= 1 Then
                    RhinoApp.SetCommandPrompt(String.Format(MyPlugin.d.Get("Importing point {0} of {1}. Please wait..."),
                                                            mFor.ToString,
                                                            mCoordinatesContent_List.Count.ToString))
                    mLastPrgBarUpdate = Now
                End If

                ' Break records are found by the same substring test as in the first pass. An
                ' empty group is never stored, so consecutive breaks do not create empty groups.
                If Not String.IsNullOrWhiteSpace(ivCP.GeometryBreak) AndAlso mCoordinatesContent_List(mFor).IndexOf(ivCP.GeometryBreak) >= 0 Then
                    If mRhGeometryList.Count > 0 Then
                        mNewGeometry.Add(mRhGeometryList)
                        ' A fresh list is started so that the group just stored is not extended by
                        ' later points.
                        mRhGeometryList = New Generic.List(Of lanbeRex.XYZIJKD)
                    End If

                    ' A break record ends the current group. Its parsed values become the defaults
                    ' for columns or tags missing from the next record; one that fails to parse
                    ' (a plain "NEXT") leaves them as they were.
                    m3DPoint = GetLineCoordinates(mCoordinatesContent_List(mFor), mPointLast, ivCP)
                    If m3DPoint.Location.IsValid Then mPointLast = m3DPoint
                Else

                    ' A record that does not parse, such as one naming a column past the end of
                    ' its line, is dropped without a warning and leaves the defaults unchanged.
                    m3DPoint = GetLineCoordinates(mCoordinatesContent_List(mFor), mPointLast, ivCP)

                    If m3DPoint.Location.IsValid Then
                        ' The point just read becomes the default for the next record's missing
                        ' values, so a file may give only the coordinates that change.
                        mPointLast = New lanbeRex.XYZIJKD(m3DPoint)

                        If mRhGeometryList Is Nothing OrElse mRhGeometryList.Count = 0 Then
                            mRhGeometryList = New Generic.List(Of lanbeRex.XYZIJKD) From {m3DPoint}
                        Else
                            mRhGeometryList.Add(m3DPoint)
                        End If
                    End If
                End If
            Next

            ' Stores the last group, which has no break record after it.
            If mRhGeometryList.Count > 0 Then
                mNewGeometry.Add(mRhGeometryList)
                mRhGeometryList = New Generic.List(Of lanbeRex.XYZIJKD)
            End If

            ' Normals count as present when any point in any group has a direction other than (0,
            ' 0, 1). A single such point turns direction output on for every group of the import.
            mHasNormal = False

            For mFor As Integer = 0 To mNewGeometry.Count - 1
                For mFor2 As Integer = 0 To mNewGeometry(mFor).Count - 1
                    If mNewGeometry(mFor)(mFor2).Direction.I <> 0 Or
                        mNewGeometry(mFor)(mFor2).Direction.J <> 0 Or
                        mNewGeometry(mFor)(mFor2).Direction.K <> 1 Then
                        mHasNormal = True
                        Exit For
                    End If
                Next

                If mHasNormal Then
                    Exit For
                End If
            Next

            mHasThicknes = False

            ' Thickness is only looked for when normals are present. If every direction is (0, 0,
            ' 1), D values are never checked and no thickness lines are drawn; otherwise one
            ' non-zero D anywhere turns thickness on for all groups.
            If mHasNormal Then
                For mFor As Integer = 0 To mNewGeometry.Count - 1
                    For mFor2 As Integer = 0 To mNewGeometry(mFor).Count - 1
                        If mNewGeometry(mFor)(mFor2).Thickness <> 0 Then
                            mHasThicknes = True
                            Exit For
                        End If
                    Next

                    If mHasThicknes Then
                        Exit For
                    End If
                Next
            End If

            'Change Units
            mMetersPerFileUnit = RhinoMath.MetersPerUnit(ivCP.UnitsCoordinates)
            mMetersPerModelUnit = RhinoMath.MetersPerUnit(RhinoDoc.ActiveDoc.ModelUnitSystem)

            ' The scale factor is file meters per unit over model meters per unit. For a
            ' millimetre file in a metre model it is 0.001 / 1, so X = 2500 becomes 2.5. Only X, Y
            ' and Z are scaled; direction values and D keep their file values.
            If mMetersPerFileUnit <> mMetersPerModelUnit Then
                For mFor As Integer = 0 To mNewGeometry.Count - 1
                    For mFor2 As Integer = 0 To mNewGeometry(mFor).Count - 1
                        mPnt3d.X = mNewGeometry(mFor)(mFor2).X * (mMetersPerFileUnit / mMetersPerModelUnit)
                        mPnt3d.Y = mNewGeometry(mFor)(mFor2).Y * (mMetersPerFileUnit / mMetersPerModelUnit)
                        mPnt3d.Z = mNewGeometry(mFor)(mFor2).Z * (mMetersPerFileUnit / mMetersPerModelUnit)

                        mNewGeometry(mFor)(mFor2).X = mPnt3d.X
                        mNewGeometry(mFor)(mFor2).Y = mPnt3d.Y
                        mNewGeometry(mFor)(mFor2).Z = mPnt3d.Z
                    Next
                Next
            End If

            'Transladation and rotation
            If ivCP.Transladation.X <> 0 Or
                ivCP.Transladation.Y <> 0 Or
                ivCP.Transladation.Z <> 0 Or
                ivCP.Rotation3D.X <> 0 Or
                ivCP.Rotation3D.Y <> 0 Or
                ivCP.Rotation3D.Z <> 0 Then
                ' This runs after the unit conversion, so Transladation is taken in model units.
                ' For each point a plane starts at WorldXY, is moved by Transladation, and is then
                ' turned by angles in degrees about lines parallel to X, Y and Z, in that order.
                ' Those lines pass through the point's own location, so every point needs its own
                ' plane.
                For mFor As Integer = 0 To mNewGeometry.Count - 1
                    For mFor2 As Integer = 0 To mNewGeometry(mFor).Count - 1
                        mPlane = Plane.WorldXY

                        If ivCP.Transladation.X <> 0 Or
                           ivCP.Transladation.Y <> 0 Or
                           ivCP.Transladation.Z <> 0 Then
                            mTransf = Transform.Translation(ivCP.Transladation.X,
                                                            ivCP.Transladation.Y,
                                                            ivCP.Transladation.Z)
                            If mTransf.IsValid Then
                                mPlane.Transform(mTransf)
                            End If
                        End If

                        If ivCP.Rotation3D.X <> 0 Then
                            mTransf = Transform.Rotation(RhinoMath.ToRadians(ivCP.Rotation3D.X),
                                                         Vector3d.XAxis,
                                                         mNewGeometry(mFor)(mFor2).Point3d)
                            If mTransf.IsValid Then
                                mPlane.Transform(mTransf)
                            End If
                        End If

                        If ivCP.Rotation3D.Y <> 0 Then
                            mTransf = Transform.Rotation(RhinoMath.ToRadians(ivCP.Rotation3D.Y),
                                                         Vector3d.YAxis,
                                                         mNewGeometry(mFor)(mFor2).Point3d)
                            If mTransf.IsValid Then
                                mPlane.Transform(mTransf)
                            End If
                        End If

                        If ivCP.Rotation3D.Z <> 0 Then
                            mTransf = Transform.Rotation(RhinoMath.ToRadians(ivCP.Rotation3D.Z),
                                                         Vector3d.ZAxis,
                                                         mNewGeometry(mFor)(mFor2).Point3d)
                            If mTransf.IsValid Then
                                mPlane.Transform(mTransf)
                            End If
                        End If

                        ' PlaneToPlane maps the moved plane back onto WorldXY, so the point
                        ' receives the inverse of the plane's motion. Example with Transladation
                        ' (10, 0, 0) and no rotation: the plane sits at (10, 0, 0), and a point at
                        ' (15, 0, 0) ends at (5, 0, 0). The point stays unchanged when the
                        ' transform cannot be inverted.
                        mTransf = Transform.PlaneToPlane(mPlane, Plane.WorldXY)
                        If mTransf.TryGetInverse(mTransfBack) Then
                            mNewGeometry(mFor)(mFor2).Transform(mTransf)
                        End If
                    Next
                Next
            End If

            ' Third pass: each group is filtered and turned into document objects right away, so a
            ' cancel here leaves the groups already added in the document.
            For mFor As Integer = 0 To mNewGeometry.Count - 1
                If EscPressed() Then
                    go_Import3DPoints = "Cancel"
                    Exit Function
                End If

                If Now.Subtract(mLastPrgBarUpdate).Seconds >= 1 Then
                    RhinoApp.SetCommandPrompt(String.Format(MyPlugin.d.Get("Importing object {0} of {1}. Please wait..."),
                                                            mFor.ToString,
                                                            mNewGeometry.Count.ToString))

                    mLastPrgBarUpdate = Now
                End If

                ' Kept coordinates, and when present their directions and thicknesses, go into
                ' parallel lists that share one index. Directions are stored as Point3d and
                ' converted back to Vector3d when the planes are built.
                mPoint3dList = New Generic.List(Of Point3d)
                mVctNormals = New Generic.List(Of Point3d)
                mVctThickness = New Generic.List(Of Double)

                'Filtra Pontos
                For mFor2 As Integer = 0 To mNewGeometry(mFor).Count - 1
                    mPnt3d = mNewGeometry(mFor)(mFor2).Location.Point3d

                    ' A point is kept only if it lies at least Tolerance from the last kept point,
                    ' not from the last point read. Example with Tolerance 0.01: of (0,0,0),
                    ' (0.005,0,0) and (1,0,0), the first and third are kept. A Tolerance of 0
                    ' keeps every point. Directions and thicknesses are added only together with a
                    ' kept point, which keeps the lists aligned.
                    If mPoint3dList.Count = 0 OrElse
                        mPnt3d.DistanceTo(mPoint3dList(mPoint3dList.Count - 1)) >= ivCP.Tolerance Then

                        mPoint3dList.Add(mPnt3d)

                        If mHasNormal Then
                            mVctNormals.Add(CType(mNewGeometry(mFor)(mFor2).Direction.Vector3d,
                                                Point3d))

                            If mHasThicknes Then
                                mVctThickness.Add(mNewGeometry(mFor)(mFor2).D)
                            End If
                        End If
                    End If
                Next

                mGeometry = New Generic.List(Of GeometryBase)
                mPlaneList = New Generic.List(Of Plane)
                mLineList = New Generic.List(Of Line)

                If ivCP.OutputObject = xPoints4Rhino_Common.cp_IOPoints.eOutputObject.Polyline Then
                    ' The whole filtered group becomes one polyline, cast to a curve by
                    ' lib_Cast.Curve.
                    mCrvLast = lanbeRex.lib_Cast.Curve(New Polyline(mPoint3dList))

                    mGeometry.Add(mCrvLast.Duplicate)
                ElseIf ivCP.OutputObject = xPoints4Rhino_Common.cp_IOPoints.eOutputObject.Lines Then
                    ' One separate line is made for each consecutive pair, so n kept points give n
                    ' - 1 lines and a single point gives none.
                    For mFor2 As Integer = 0 To mPoint3dList.Count - 2
                        mLine = New Line(mPoint3dList(mFor2), mPoint3dList(mFor2 + 1))

                        mGeometry.Add(mLine.ToNurbsCurve)
                    Next
                ElseIf ivCP.OutputObject = xPoints4Rhino_Common.cp_IOPoints.eOutputObject.Points Then
                    For mFor2 As Integer = 0 To mPoint3dList.Count - 1
                        mPoint = New Rhino.Geometry.Point(mPoint3dList(mFor2))

                        mGeometry.Add(mPoint.Duplicate)
                    Next
                ElseIf ivCP.OutputObject = xPoints4Rhino_Common.cp_IOPoints.eOutputObject.Curve Then
                    ' CreateInterpolatedCurve returns Nothing when the points cannot be
                    ' interpolated. The group then adds no curve.
                    mCrvLast = Curve.CreateInterpolatedCurve(mPoint3dList, 3)
                    If Not mCrvLast Is Nothing Then
                        mGeometry.Add(mCrvLast.Duplicate)
                    End If
                End If

                ' A count mismatch between points and directions adds a warning and moves to the
                ' next group. This happens before anything of the group is added, so its main
                ' geometry is skipped too, because the document adds come later in the loop.
                If mHasNormal Then
                    If mPoint3dList.Count <> mVctNormals.Count Then
                        mWarnings += 1
                        Continue For
                    Else
                        For mFor2 As Integer = 0 To mVctNormals.Count - 1
                            ' In IJK mode the three direction values form a normal vector: the
                            ' plane sits at the point with that vector as its Z axis, and the
                            ' Plane constructor chooses its X axis.
                            If ivCP.UnitsDirection = xPoints4Rhino_Common.cp_IOPoints.eUnitsDirection.IJK Then
                                mPlaneNew = New Plane(mPoint3dList(mFor2), CType(mVctNormals(mFor2), Vector3d))
                                mPlaneList.Add(mPlaneNew)
                            Else
                                ' In the angle modes the three direction values are angles. The
                                ' plane starts as WorldXY at the origin, is rotated there, and
                                ' only then is moved to the point, so the rotation never swings
                                ' the point around the origin. Any mode other than the two angle
                                ' kinds leaves the plane unrotated.
                                mPlaneNew = Plane.WorldXY
                                mTransf = Transform.Translation(mPoint3dList(mFor2).X,
                                                                mPoint3dList(mFor2).Y,
                                                                mPoint3dList(mFor2).Z)

                                If ivCP.UnitsDirection = xPoints4Rhino_Common.cp_IOPoints.eUnitsDirection.EulerAngles Then
                                    If ivCP.AngleType = xPoints4Rhino_Common.cp_IOPoints.eAngleType.Degrees Then
                                        ' In Euler mode I, J and K are passed in that order as the
                                        ' three ZYZ angles. Degrees converts each one to radians;
                                        ' otherwise the values are used as radians.
                                        Dim mZRotation_Radians As Double = RhinoMath.ToRadians(mVctNormals(mFor2).X)
                                        Dim mYRotation_Radians As Double = RhinoMath.ToRadians(mVctNormals(mFor2).Y)
                                        Dim mXRotation_Radians As Double = RhinoMath.ToRadians(mVctNormals(mFor2).Z)

                                        mTransfBack = Transform.RotationZYZ(mZRotation_Radians, mYRotation_Radians, mXRotation_Radians)
                                    Else
                                        mTransfBack = Transform.RotationZYZ(mVctNormals(mFor2).X,
                                                                        mVctNormals(mFor2).Y,
                                                                        mVctNormals(mFor2).Z)
                                    End If

                                    mPlaneNew.Transform(mTransfBack)
                                ElseIf ivCP.UnitsDirection = xPoints4Rhino_Common.cp_IOPoints.eUnitsDirection.TaitBryan Then
                                    If ivCP.AngleType = xPoints4Rhino_Common.cp_IOPoints.eAngleType.Degrees Then
                                        ' In Tait-Bryan mode I, J and K are passed in that order
                                        ' as the Z, Y and X angles of RotationZYX.
                                        Dim mZAxisRotation_Radians As Double = RhinoMath.ToRadians(mVctNormals(mFor2).X)
                                        Dim mYAxisRotation_Radians As Double = RhinoMath.ToRadians(mVctNormals(mFor2).Y)
                                        Dim mXAxisRotation_Radians As Double = RhinoMath.ToRadians(mVctNormals(mFor2).Z)

                                        mTransfBack = Transform.RotationZYX(mZAxisRotation_Radians, mYAxisRotation_Radians, mXAxisRotation_Radians)
                                    Else
                                        mTransfBack = Transform.RotationZYX(mVctNormals(mFor2).X,
                                                                        mVctNormals(mFor2).Y,
                                                                        mVctNormals(mFor2).Z)
                                    End If

                                    mPlaneNew.Transform(mTransfBack)
                                End If

                                mPlaneNew.Transform(mTransf)

                                mPlaneList.Add(New Plane(mPlaneNew))
                            End If
                        Next

                        ' A thickness line starts at the point and runs against the plane's Z axis
                        ' for length D. Example: point (0, 0, 5), normal (0, 0, 1) and D = 2 give
                        ' a line from (0, 0, 5) to (0, 0, 3). A count mismatch adds a warning and
                        ' skips the group before anything of it is added.
                        If mHasThicknes Then
                            If mPlaneList.Count <> mVctThickness.Count Then
                                mWarnings += 1
                                Continue For
                            Else
                                For mFor2 As Integer = 0 To mVctThickness.Count - 1
                                    mVct = mPlaneList(mFor2).ZAxis
                                    mVct.Reverse()
                                    mLine = New Line(mPlaneList(mFor2).Origin, mVct, mVctThickness(mFor2))
                                    mLineList.Add(mLine)
                                Next
                            End If
                        End If
                    End If
                End If

                ' Main geometry goes on the current layer, and that layer index is looked up again
                ' through Layer_GetIndex for every group.
                mLayerIndex = Layer_GetIndex(RhinoDoc.ActiveDoc.Layers.CurrentLayer.FullPath)
                mAtts = New Rhino.DocObjects.ObjectAttributes With {.LayerIndex = mLayerIndex}

                For mFor2 As Integer = 0 To mGeometry.Count - 1
                    RhinoDoc.ActiveDoc.Objects.Add(mGeometry(mFor2), mAtts)
                Next

                If mPlaneList.Count > 0 Then
                    ' Normal markers go on a sublayer named LayerNormals under the current layer,
                    ' or on the current layer when no name is set. ColorFromObject makes the
                    ' colours set below show.
                    If Not String.IsNullOrWhiteSpace(ivCP.LayerNormals) Then
                        mLayerIndex = Layer_GetIndex(RhinoDoc.ActiveDoc.Layers.CurrentLayer.FullPath & "::" & ivCP.LayerNormals)
                    Else
                        mLayerIndex = Layer_GetIndex(RhinoDoc.ActiveDoc.Layers.CurrentLayer.FullPath)
                    End If

                    mAtts = New Rhino.DocObjects.ObjectAttributes With {.LayerIndex = mLayerIndex,
                        .ColorSource = Rhino.DocObjects.ObjectColorSource.ColorFromObject}

                    ' Each point gets a blue line of length HairSize along the plane's Z axis. In
                    ' the angle modes a red line along the X axis is added as well, showing the
                    ' turn about Z that a normal alone cannot show.
                    For mFor2 As Integer = 0 To mPlaneList.Count - 1
                        mLine = New Line(mPlaneList(mFor2).Origin,
                                         mPlaneList(mFor2).ZAxis,
                                         ivCP.HairSize)

                        ' The same attribute object is reused for every marker, and its colour is
                        ' set right before each AddLine.
                        mAtts.ObjectColor = System.Drawing.Color.Blue

                        RhinoDoc.ActiveDoc.Objects.AddLine(mLine, mAtts)

                        If ivCP.UnitsDirection = xPoints4Rhino_Common.cp_IOPoints.eUnitsDirection.EulerAngles Or ivCP.UnitsDirection = xPoints4Rhino_Common.cp_IOPoints.eUnitsDirection.TaitBryan Then
                            mLine = New Line(mPlaneList(mFor2).Origin,
                                             mPlaneList(mFor2).XAxis,
                                             ivCP.HairSize)

                            mAtts.ObjectColor = System.Drawing.Color.Red

                            RhinoDoc.ActiveDoc.Objects.AddLine(mLine, mAtts)
                        End If
                    Next
                End If

                If mLineList.Count > 0 Then
                    ' Thickness lines are drawn in brown, on the LayerThickness sublayer when that
                    ' name is set and on the current layer otherwise.
                    If Not ivCP.LayerThickness Is Nothing AndAlso ivCP.LayerThickness.Length > 0 Then
                        mLayerIndex = Layer_GetIndex(RhinoDoc.ActiveDoc.Layers.CurrentLayer.FullPath & "::" & ivCP.LayerThickness)
                    Else
                        mLayerIndex = Layer_GetIndex(RhinoDoc.ActiveDoc.Layers.CurrentLayer.FullPath)
                    End If

                    mAtts = New Rhino.DocObjects.ObjectAttributes With {.LayerIndex = mLayerIndex,
                        .ColorSource = Rhino.DocObjects.ObjectColorSource.ColorFromObject,
                        .ObjectColor = System.Drawing.Color.Brown}

                    For mFor2 As Integer = 0 To mLineList.Count - 1
                        RhinoDoc.ActiveDoc.Objects.AddLine(mLineList(mFor2), mAtts)
                    Next
                End If
            Next

            ' Warnings come first: the error message is returned whenever any group was skipped.
            ' Groups filtered down to no geometry still count as found, so the empty message
            ' appears only when no record parsed to a valid point.
            If mNewGeometry.Count = 0 OrElse mWarnings > 0 Then
                If mWarnings = 0 Then
                    mMsg = MyPlugin.d.Get("No entities found in file '{0}'.")
                    mMsg = String.Format(mMsg, ivCP.File.FullName)
                Else
                    mMsg = MyPlugin.d.Get("File '{0}' with {1} error(s).")
                    mMsg = String.Format(mMsg, ivCP.File.FullName, mWarnings)
                End If

                go_Import3DPoints = mMsg
                Exit Function
            Else
                mMsg = MyPlugin.d.Get("File '{0}' successfully read.")
                RhinoApp.WriteLine(String.Format(mMsg, ivCP.File.FullName))
            End If

            ' Nothing tells the caller that the import succeeded.
            go_Import3DPoints = Nothing
        Catch ex As Exception
            ' Any exception, including the one raised for a read error, is returned as text with
            ' its stack trace rather than rethrown.
            go_Import3DPoints = ex.Message & Environment.NewLine & ex.StackTrace
        End Try
    End Function

    ''' <summary>
    ''' Stores a finished record and resets the caller's buffer through ByRef. Nothing or an empty
    ''' string adds nothing. The length test runs before the trim, so a buffer holding only
    ''' _LineChars characters is stored as an empty record. Exceptions are swallowed without a
    ''' message.
    ''' </summary>
    Private Sub AddToList(ByRef iovStringBuffer As String,
                            ByRef iovCoordinatesContent As Generic.List(Of String))
        Try
            If iovStringBuffer Is Nothing OrElse iovStringBuffer.Length = 0 Then
                Exit Sub
            End If

            ' Only the two ends are trimmed, so line feeds that join the lines of a multi-line
            ' record stay inside it.
            iovStringBuffer = iovStringBuffer.TrimStart(_LineChars)
            iovStringBuffer = iovStringBuffer.TrimEnd(_LineChars)

            iovCoordinatesContent.Add(iovStringBuffer)
            iovStringBuffer = Nothing
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Parses one record into position, direction and D according to the chosen format, taking any
    ''' value the record does not supply from ivLastPt. It returns XYZIJKD.Unset, which the caller
    ''' drops when its Location is not valid, for any of these: a value that is present but
    ''' unreadable, a column number past the end of the split line, or any exception.
    ''' </summary>
    Private Function GetLineCoordinates(ByVal ivLineText As String,
                                      ByVal ivLastPt As lanbeRex.XYZIJKD,
                                      ByVal ivCP As xPoints4Rhino_Common.cp_IOPoints) As lanbeRex.XYZIJKD
        Dim mX, mY, mZ, mI, mJ, mK, mThickness As Double
        Dim mLineText As String

        Try
            mLineText = ivLineText

            If ivCP.Format = xPoints4Rhino_Common.cp_IOPoints.eDataFormat.Columns Then
                ' Columns are split on a single character. Repeated splitters produce empty
                ' fields, which still count when columns are numbered: "1  2" split on a space
                ' gives three fields.
                Dim mSplitter As Char = torleRex.lib_Convert.ToChar(ivCP.ASCIIColumnSplitter)
                Dim mColumnValues() As String = mLineText.Split(mSplitter)

                If mColumnValues Is Nothing OrElse mColumnValues.Length = 0 Then
                    GoTo ExitErr
                End If

                'X
                If ivCP.ColumnValues(0) = 0 Then
                    mX = ivLastPt.X
                ElseIf ivCP.ColumnValues(0) <= mColumnValues.Length Then
                    ' GetValue reads the first number in the field and ignores the text around it,
                    ' so a field such as X=10 still gives 10.
                    mX = GetValue(mColumnValues(ivCP.ColumnValues(0) - 1), ivCP.DecimalSeparator).ToString
                    If Double.IsNaN(mX) Then
                        GoTo ExitErr
                    End If
                Else
                    GoTo ExitErr
                End If

                'Y
                If ivCP.ColumnValues(1) = 0 Then
                    mY = ivLastPt.Y
                ElseIf ivCP.ColumnValues(1) <= mColumnValues.Length Then
                    mY = GetValue(mColumnValues(ivCP.ColumnValues(1) - 1), ivCP.DecimalSeparator).ToString
                    If Double.IsNaN(mY) Then
                        GoTo ExitErr
                    End If
                Else
                    GoTo ExitErr
                End If

                'Z
                If ivCP.ColumnValues(2) = 0 Then
                    mZ = ivLastPt.Z
                ElseIf ivCP.ColumnValues(2) <= mColumnValues.Length Then
                    mZ = GetValue(mColumnValues(ivCP.ColumnValues(2) - 1), ivCP.DecimalSeparator).ToString
                    If Double.IsNaN(mZ) Then
                        GoTo ExitErr
                    End If
                Else
                    GoTo ExitErr
                End If

                'I
                If ivCP.ColumnValues(3) = 0 Then
                    mI = ivLastPt.I
                ElseIf ivCP.ColumnValues(3) <= mColumnValues.Length Then
                    mI = GetValue(mColumnValues(ivCP.ColumnValues(3) - 1), ivCP.DecimalSeparator).ToString
                    If Double.IsNaN(mI) Then
                        GoTo ExitErr
                    End If
                Else
                    GoTo ExitErr
                End If

                'J
                If ivCP.ColumnValues(4) = 0 Then
                    mJ = ivLastPt.J
                ElseIf ivCP.ColumnValues(4) <= mColumnValues.Length Then
                    mJ = GetValue(mColumnValues(ivCP.ColumnValues(4) - 1), ivCP.DecimalSeparator).ToString
                    If Double.IsNaN(mJ) Then
                        GoTo ExitErr
                    End If
                Else
                    GoTo ExitErr
                End If

                'K
                If ivCP.ColumnValues(5) = 0 Then
                    mK = ivLastPt.K
                ElseIf ivCP.ColumnValues(5) <= mColumnValues.Length Then
                    mK = GetValue(mColumnValues(ivCP.ColumnValues(5) - 1), ivCP.DecimalSeparator).ToString
                    If Double.IsNaN(mK) Then
                        GoTo ExitErr
                    End If
                Else
                    GoTo ExitErr
                End If

                'Thickness
                If ivCP.ColumnValues(6) = 0 Then
                    mThickness = ivLastPt.D
                ElseIf ivCP.ColumnValues(6) <= mColumnValues.Length Then
                    mThickness = GetValue(mColumnValues(ivCP.ColumnValues(6) - 1), ivCP.DecimalSeparator).ToString
                    If Double.IsNaN(mThickness) Then
                        GoTo ExitErr
                    End If
                Else
                    GoTo ExitErr
                End If
            Else
                ' In the tag format every value starts as NaN, so a NaN after the scan means that
                ' tag was not found, and only those values fall back to the previous point.
                mX = Double.NaN
                mY = Double.NaN
                mZ = Double.NaN
                mI = Double.NaN
                mJ = Double.NaN
                mK = Double.NaN
                mThickness = Double.NaN

                ' Every position of the record is tested against each of the seven tags, in
                ' ExplicitValues order X, Y, Z, I, J, K, D. A later occurrence of a tag overwrites
                ' an earlier one, and a tag also matches inside other text. Example with tags X,
                ' Y, Z and separator ".": the record X10.5 Y-2 Z3 gives 10.5, -2 and 3, with
                ' direction and D from the previous point.
                For mFor As Integer = 0 To mLineText.Length - 1
                    If Not ivCP.ExplicitValues(0) Is Nothing AndAlso ivCP.ExplicitValues(0).Length > 0 Then
                        ' The tag must be followed by at least one character, so a tag at the very
                        ' end of the record is ignored.
                        If mFor + ivCP.ExplicitValues(0).Length <= mLineText.Length - 1 Then
                            If mLineText.Substring(mFor, ivCP.ExplicitValues(0).Length) = ivCP.ExplicitValues(0) Then
                                ' Reading starts one character after the tag's first character.
                                ' For a longer tag, GetValue passes over the rest of it as leading
                                ' text, unless it contains digits, signs or the decimal separator,
                                ' and stops at the first non-numeric character after the number.
                                mX = GetValue(mLineText.Substring(mFor + 1), ivCP.DecimalSeparator).ToString
                                If Double.IsNaN(mX) Then
                                    GoTo ExitErr
                                End If
                            End If
                        End If
                    End If

                    If Not ivCP.ExplicitValues(1) Is Nothing AndAlso ivCP.ExplicitValues(1).Length > 0 Then
                        If mFor + ivCP.ExplicitValues(1).Length <= mLineText.Length - 1 Then
                            If mLineText.Substring(mFor, ivCP.ExplicitValues(1).Length) = ivCP.ExplicitValues(1) Then
                                mY = GetValue(mLineText.Substring(mFor + 1), ivCP.DecimalSeparator).ToString
                                If Double.IsNaN(mY) Then
                                    GoTo ExitErr
                                End If
                            End If
                        End If
                    End If

                    If Not ivCP.ExplicitValues(2) Is Nothing AndAlso ivCP.ExplicitValues(2).Length > 0 Then
                        If mFor + ivCP.ExplicitValues(2).Length <= mLineText.Length - 1 Then
                            If mLineText.Substring(mFor, ivCP.ExplicitValues(2).Length) = ivCP.ExplicitValues(2) Then
                                mZ = GetValue(mLineText.Substring(mFor + 1), ivCP.DecimalSeparator).ToString
                                If Double.IsNaN(mZ) Then
                                    GoTo ExitErr
                                End If
                            End If
                        End If
                    End If

                    If Not ivCP.ExplicitValues(3) Is Nothing AndAlso ivCP.ExplicitValues(3).Length > 0 Then
                        If mFor + ivCP.ExplicitValues(3).Length <= mLineText.Length - 1 Then
                            If mLineText.Substring(mFor, ivCP.ExplicitValues(3).Length) = ivCP.ExplicitValues(3) Then
                                mI = GetValue(mLineText.Substring(mFor + 1), ivCP.DecimalSeparator).ToString
                                If Double.IsNaN(mI) Then
                                    GoTo ExitErr
                                End If
                            End If
                        End If
                    End If

                    If Not ivCP.ExplicitValues(4) Is Nothing AndAlso ivCP.ExplicitValues(4).Length > 0 Then
                        If mFor + ivCP.ExplicitValues(4).Length <= mLineText.Length - 1 Then
                            If mLineText.Substring(mFor, ivCP.ExplicitValues(4).Length) = ivCP.ExplicitValues(4) Then
                                mJ = GetValue(mLineText.Substring(mFor + 1), ivCP.DecimalSeparator).ToString
                                If Double.IsNaN(mJ) Then
                                    GoTo ExitErr
                                End If
                            End If
                        End If
                    End If

                    If Not ivCP.ExplicitValues(5) Is Nothing AndAlso ivCP.ExplicitValues(5).Length > 0 Then
                        If mFor + ivCP.ExplicitValues(5).Length <= mLineText.Length - 1 Then
                            If mLineText.Substring(mFor, ivCP.ExplicitValues(5).Length) = ivCP.ExplicitValues(5) Then
                                mK = GetValue(mLineText.Substring(mFor + 1), ivCP.DecimalSeparator).ToString
                                If Double.IsNaN(mK) Then
                                    GoTo ExitErr
                                End If
                            End If
                        End If
                    End If

                    If Not ivCP.ExplicitValues(6) Is Nothing AndAlso ivCP.ExplicitValues(6).Length > 0 Then
                        If mFor + ivCP.ExplicitValues(6).Length <= mLineText.Length - 1 Then
                            If mLineText.Substring(mFor, ivCP.ExplicitValues(6).Length) = ivCP.ExplicitValues(6) Then
                                mThickness = GetValue(mLineText.Substring(mFor + 1), ivCP.DecimalSeparator).ToString
                                If Double.IsNaN(mThickness) Then
                                    GoTo ExitErr
                                End If
                            End If
                        End If
                    End If
                Next

                ' Only tags that were not found fall back to the previous point; a found tag that
                ' failed to read has already left through ExitErr.
                If Double.IsNaN(mX) Then
                    mX = ivLastPt.X
                End If

                If Double.IsNaN(mY) Then
                    mY = ivLastPt.Y
                End If

                If Double.IsNaN(mZ) Then
                    mZ = ivLastPt.Z
                End If

                If Double.IsNaN(mI) Then
                    mI = ivLastPt.I
                End If

                If Double.IsNaN(mJ) Then
                    mJ = ivLastPt.J
                End If

                If Double.IsNaN(mK) Then
                    mK = ivLastPt.K
                End If

                If Double.IsNaN(mThickness) Then
                    mThickness = ivLastPt.D
                End If
            End If

            ' This is the success path; Exit Function keeps the Unset assignment below from
            ' overwriting the result.
            GetLineCoordinates = New lanbeRex.XYZIJKD(mX, mY, mZ, mI, mJ, mK, mThickness)
            Exit Function
        Catch ex As Exception
        End Try
' Reached by GoTo on any unreadable value, and by falling out of the Catch after an exception.
ExitErr:
        GetLineCoordinates = lanbeRex.XYZIJKD.Unset
    End Function

    ''' <summary>
    ''' Extracts the first number in a text as a Double, or returns NaN when none parses or an
    ''' exception occurs. Text before the number is skipped, and the scan stops at the first
    ''' character that cannot continue it, so exponents are not read: 1e5 gives 1. Example with
    ''' separator ",": in "  X-12,5mm" the spaces and X are skipped, the minus is taken, 12,5 is
    ''' built, and the scan stops at m, giving -12.5.
    ''' </summary>
    Private Function GetValue(ByVal ivValue As String,
                            ByVal ivDecimalSeparator As String) As Double
        Dim mValue As Double

        Try
            Dim mStringNumeric As String = Nothing
            Dim mIsNegative As Boolean = False
            Dim mNumericStarted As Boolean = False

            ' The separator is compared by character code. Because Select Case takes the first
            ' Case that matches, a "+" or "-" separator would be read as a sign.
            Dim mDecimalSeparatorCode As Integer = torleRex.lib_Convert.toASCII(ivDecimalSeparator)

            ivValue.Trim()

            For i As Integer = 0 To ivValue.Length - 1
                Dim mChartoASCII As Integer = Asc(ivValue.Substring(i, 1))

                Select Case mChartoASCII
                    ' A sign is accepted only before any digit or separator. A sign after the
                    ' number has started ends it, so 5-3 reads as 5.
                    Case 43, 45
                        'é sinal
                        If mNumericStarted Then
                            Exit For
                        Else
                            If mChartoASCII = 45 Then
                                mIsNegative = True
                            End If

                            mNumericStarted = True
                        End If
                    ' A second separator ends the number, so 1.2.3 reads as 1.2 with separator
                    ' ".". A leading separator gets a 0 in front, so .5 becomes 0.5.
                    Case mDecimalSeparatorCode
                        'é separador decimal
                        If Not mStringNumeric Is Nothing AndAlso
                            mStringNumeric.IndexOf(ivDecimalSeparator) >= 0 Then
                            Exit For
                        Else
                            If String.IsNullOrWhiteSpace(mStringNumeric) Then
                                mStringNumeric += "0"
                            End If

                            mStringNumeric += ivDecimalSeparator
                            mNumericStarted = True
                        End If
                    Case 48 To 57
                        'É número
                        mStringNumeric += ivValue.Substring(i, 1)
                        mNumericStarted = True
                    Case Else
                        If mNumericStarted Then
                            'Interrompe laço
                            Exit For
                        Else
                            'Ignora caracter
                        End If
                End Select
            Next

            ' Normalizing to "." prepares the text for DoubleTryParse. The sign is put back only
            ' now because the digits were collected without it.
            If ivDecimalSeparator <> "." Then
                mStringNumeric = Replace(mStringNumeric, ivDecimalSeparator, ".")
            End If

            If mIsNegative Then
                mStringNumeric = "-" & mStringNumeric
            End If

            ' DoubleTryParse decides how a text without digits, such as a lone "-", is treated. On
            ' failure the result is NaN, which callers treat as a bad value.
            If DoubleTryParse(mStringNumeric, mValue) Then
                GetValue = mValue
            Else
                GetValue = Double.NaN
            End If

            Exit Function
        Catch ex As Exception
        End Try

        GetValue = Double.NaN
    End Function

    Private Function IgnoreLine(ByVal vContentLine As String,
                                ByVal ivLinesToIgnore As Specialized.StringCollection) As Boolean
        Try
            If String.IsNullOrWhiteSpace(vContentLine) Then
                IgnoreLine = True
                Exit Function
            End If

            If Not ivLinesToIgnore Is Nothing AndAlso ivLinesToIgnore.Count > 0 Then
                For mFor As Integer = 0 To ivLinesToIgnore.Count - 1
                    If Not String.IsNullOrWhiteSpace(ivLinesToIgnore(mFor)) Then
                        If vContentLine.IndexOf(ivLinesToIgnore(mFor)) >= 0 Then
                            IgnoreLine = True
                            Exit Function
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
        End Try

        IgnoreLine = False
    End Function
End Module
