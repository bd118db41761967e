' Previews vertical sections through a set of breps while the user moves the cursor. Each move
' sends a line through the cursor along the camera direction, takes a hit point on the first brep
' it meets, and cuts every brep with a plane through that point. The constructor copies the breps
' and unions their bounding boxes so the probe line can span all of them. ComputeSection refreshes
' the shared Location and BrepsSection fields on mouse move and mouse down, and OnDynamicDraw
' draws whatever BrepsSection holds. SectionAt does the cutting and joining and can also be called
' on its own.
Imports Rhino
Imports Rhino.DocObjects
Imports Rhino.Input.Custom
Imports Rhino.Geometry
Imports Rhino.Display

Public NotInheritable Class gp_GetSurfaceSection
    Inherits GetPoint

    Private _Breps As New List(Of Brep)
    ''' <summary>
    ''' Union of all brep boxes; ComputeSection stretches the probe line across it.
    ''' </summary>
    Private _BrepBBox As BoundingBox = BoundingBox.Unset
    Private _Tolerance As Double
    ''' <summary>
    ''' Horizontal direction the section plane contains; together with world Z it fixes the plane.
    ''' </summary>
    Private _Direction As Vector3d = Vector3d.Unset
    ''' <summary>
    ''' Last cursor point from OnMouseMove; OnMouseDown reuses it.
    ''' </summary>
    Private _CursorLocation As Point3d = Point3d.Unset
    Private _BrepsSection As List(Of Curve)
    ''' <summary>
    ''' Hit point the current section passes through; it stays Unset until a probe hits.
    ''' </summary>
    Private _Location As Point3d

    Public Sub New(ByVal ivBreps As List(Of Brep), ByVal ivDirection As Vector3d, ByVal ivTolerance As Double)

        'INIT
        Try
            InitializeMe()
            If Not ivBreps Is Nothing Then
                For i As Integer = 0 To ivBreps.Count - 1
                    _Breps.Add(ivBreps(i).DuplicateBrep)
                    If i = 0 Then
                        ' The first box seeds the union, because a Union with an Unset box would
                        ' not give the first brep's box.
                        _BrepBBox = ivBreps(i).GetBoundingBox(True)
                    Else
                        Dim aBBox As BoundingBox = ivBreps(i).GetBoundingBox(True)
                        _BrepBBox.Union(aBBox)
                    End If
                Next
            End If
            _Tolerance = ivTolerance
            _Direction = ivDirection
            _BrepsSection = New List(Of Curve)
        Catch ex As Exception
            ' On failure Location is left Unset, so IsValid reports False.
            GoTo degault
        End Try
        Exit Sub
degault:
        _Location = Point3d.Unset
InvalidInputs:
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As GetPointMouseEventArgs)
        Try
            'update section list
            ComputeSection(e.Viewport)
        Catch ex As Exception
        End Try
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As GetPointMouseEventArgs)
        Try
            'update section plane
            _CursorLocation = e.Point
            'update section list
            ComputeSection(e.Viewport)
        Catch ex As Exception
        End Try
        MyBase.OnMouseMove(e)
    End Sub

    Protected Overrides Sub OnDynamicDraw(ByVal e As GetPointDrawEventArgs)
        Try
            If RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.IsParallelProjection = False Then
                RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.ChangeToParallelProjection(True)
            End If
            If _BrepsSection IsNot Nothing Then
                For i As Integer = 0 To _BrepsSection.Count - 1
                    e.Display.DrawCurve(_BrepsSection(i), ApplicationSettings.AppearanceSettings.TrackingColor)
                Next
            End If
        Catch ex As Exception
        End Try
        MyBase.OnDynamicDraw(e)
    End Sub

    Public ReadOnly Property BrepsSection() As List(Of Curve)
        Get
            Return _BrepsSection
        End Get
    End Property
    Public ReadOnly Property Location() As Point3d
        Get
            Return _Location
        End Get
    End Property

    ''' <summary>
    ''' An empty section list still counts as valid as long as a hit point exists.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            If _Location.IsValid = False Then GoTo InvalidInputs
            Dim aBreps As List(Of Curve) = _BrepsSection
            If aBreps Is Nothing Then GoTo InvalidInputs
            For i As Integer = 0 To aBreps.Count - 1
                If aBreps(i).IsValid = False Then GoTo InvalidInputs
            Next
            Return True
InvalidInputs:
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    Shared Function SectionAt(ByVal ivBrepList As List(Of Brep), ByVal ivBrepBBox As BoundingBox, ByVal ivLocation As Point3d, ByVal ivDirection As Vector3d, ByVal ivTolerance As Double) As List(Of Curve)
        Try
            ' X axis is the direction and Y is world Z, so the plane is vertical. For example,
            ' direction (1,0,0) gives the world XZ plane through the location.
            Dim aPlane As New Plane(ivLocation, ivDirection, Vector3d.ZAxis)

            Dim aCurves() As Curve = Nothing
            Dim aPts() As Point3d = Nothing
            Dim sectionCrvList As New List(Of Curve)
            For i As Integer = 0 To ivBrepList.Count - 1
                'GET BREP SECTION
                aCurves = Nothing
                aPts = Nothing
                ' Curves from every brep are pooled so pieces that meet across brep boundaries can
                ' be joined below.
                Dim bx As Boolean = _
                Intersect.Intersection.BrepPlane(ivBrepList(i), aPlane, ivTolerance, aCurves, aPts)
                If Not aCurves Is Nothing Then
                    For j As Integer = 0 To aCurves.Length - 1
                        sectionCrvList.Add(aCurves(j))
                    Next
                End If
            Next

            'CHECK CURVE LIST
            If sectionCrvList.Count < 1 Then Return New List(Of Curve)

            'JOIN CURVE LIST
            Dim aCurves1() As Curve = Curve.JoinCurves(sectionCrvList.ToArray, ivTolerance)
            Dim aSectionList As New List(Of Curve)
            For i As Integer = 0 To aCurves1.Length - 1
                ' Fragments no longer than the tolerance are dropped.
                If aCurves1(i).GetLength > ivTolerance Then
                    aSectionList.Add(aCurves1(i))
                End If
            Next
            Return aSectionList
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    'private procedures
    Private Sub InitializeMe()
        On Error Resume Next
        _BrepsSection = New List(Of Curve)
        _Location = Point3d.Unset
        If RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.IsParallelProjection = False Then
            RhinoDoc.ActiveDoc.Views.ActiveView.ActiveViewport.ChangeToParallelProjection(True)
        End If
        _Breps = New List(Of Brep)
        _BrepBBox = BoundingBox.Unset
        _Tolerance = cDefaultTolerance
        _Direction = Vector3d.Unset
        _CursorLocation = Point3d.Unset
    End Sub

    Private Sub ComputeSection(ByVal e As RhinoViewport)
        Try
            ' Clearing first means a miss draws nothing, while Location keeps the previous hit.
            _BrepsSection.Clear()
            ' The line starts at its point and is only one direction-length long, so it must be
            ' extended to reach the breps.
            Dim aLine As New Line(_CursorLocation, e.CameraDirection)
            ' Extends the line to cross the whole combined box, with a margin of ten tolerances.
            aLine.ExtendThroughBox(_BrepBBox, _Tolerance * 10)
            Dim aCurves() As Curve = Nothing
            Dim aPts() As Point3d = Nothing
            For i = 0 To _Breps.Count - 1
                aCurves = Nothing
                aPts = Nothing
                Dim aIsBrep As Boolean _
                = Intersect.Intersection.CurveBrep(aLine.ToNurbsCurve, _Breps(i), _Tolerance, aCurves, aPts)
                ' Only the first brep that yields intersection points is used; later breps are not
                ' probed.
                If aPts.Length > 0 Then Exit For
            Next
            If aPts.Length < 1 Then Exit Sub
            ' The first returned intersection point becomes the section location.
            _Location = New Point3d(aPts(0))
            _BrepsSection = SectionAt(_Breps, _BrepBBox, _Location, _Direction, _Tolerance)
        Catch ex As Exception
        End Try
    End Sub
    
End Class
