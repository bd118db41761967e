' Holds every input needed to grade a set of Rhino objects: a closed bottom curve, the objects to
' grade, a main origin, the axis between the first and last size, dimensions, increments, a size
' range, a size list, groups and NC grading. The constructors fill these fields in one step from
' another setup, from three text values, or from RhinoObjects or Guids looked up in the active
' document. The interactive *_Select methods prompt the user and fill one field at a time.
' ObjsToGroup_Select depends on ObjsToGrade being filled first, because its filter only admits
' objects already in that list. IsValid reports True only when every part is present and valid.
Imports SysMath = System.Math
Imports Rhino
Imports Rhino.Geometry
Imports Rhino.Commands
Imports Rhino.DocObjects
Imports Rhino.Input
Imports Rhino.Input.Custom

''' <summary>
''' Owns a SafeFileHandle that Dispose releases; Dispose does not touch the RhinoObjects this setup
''' references.
''' </summary>
Public NotInheritable Class obj_GradingSetup
    Implements IDisposable

#Region "Methods - New, dispose, etc"

    ''' <summary>
    ''' Common initialization
    ''' </summary>
    Public Sub New()
        ' Every constructor has the same shape. A successful run returns inside the Try. An
        ' exception falls through past the Catch to a line that unsets the main origin, and an
        ' unset origin makes IsValid return False.
        Try
            InitializeMe()
            Return
        Catch ex As Exception
        End Try
        ' Reached only when InitializeMe throws.
        _MainOrigin = Point3d.Unset
    End Sub

    ''' <summary>
    ''' Copy constructor. RhinoObject references are shared with item, while the object list and the
    ''' value parts are rebuilt through their own copy constructors. A Nothing item keeps the
    ''' InitializeMe defaults, so the origin stays unset.
    ''' </summary>
    Public Sub New(ByVal item As obj_GradingSetup)
        Try
            ' initialize variables
            InitializeMe()

            If item Is Nothing = False Then

                ' set BottomCurve
                _BottomCurve = item.BottomCurve

                ' set RhinoObjects to grade
                If item.ObjsToGrade Is Nothing Then
                Else
                    ' AddRange fills the fresh list made by InitializeMe, so adding to or removing
                    ' from either setup's list leaves the other untouched, although both lists
                    ' name the same RhinoObjects.
                    _ObjsToGrade.AddRange(item.ObjsToGrade)
                End If

                ' set main origin
                _MainOrigin = New Point3d(item.MainOrigin)

                ' set sizes vector
                _SizesVector = New Line(item._SizesVector.From, item._SizesVector.To)

                ' set dimensions
                If item.Dimensions Is Nothing = True OrElse item.Dimensions.IsValid = False Then
                Else
                    ' Each part checked this way is copied only when it exists and is valid;
                    ' otherwise it keeps the InitializeMe default (LWH.Unset, or a new empty
                    ' object). MainOrigin and SizesVector above are copied without such a check.
                    _Dimensions = New LWH(item.Dimensions)
                End If

                ' set increments
                If item.Increments Is Nothing = True OrElse item.Increments.IsValid = False Then
                Else
                    _Increments = New LWH(item.Increments)
                End If

                ' set sizerange
                If item.SizeRange Is Nothing = True OrElse item.SizeRange.IsValid = False Then
                Else
                    _SizeRange = New obj_GradingRange(item.SizeRange)
                End If

                ' set sizelist
                If item.SizeList Is Nothing = True OrElse item.SizeList.IsValid = False Then
                Else
                    _SizeList = New obj_SizeList(item.SizeList)
                End If

                ' set grouplist
                If item.GroupList Is Nothing = True OrElse item.GroupList.IsValid = False Then
                Else
                    _GroupList = New obj_GradingGroup(item.GroupList)
                End If


                ' set NCGrading
                If item.NCGrading Is Nothing = True OrElse item.NCGrading.IsValid = False Then
                Else
                    _NCGrading = New obj_GradingNC(item.NCGrading)
                End If

            End If
            Return
        Catch ex As Exception
        End Try
        ' Marks a failed copy as invalid through the origin.
        _MainOrigin = Point3d.Unset
    End Sub

    ' new function for conversion tool
    Public Sub New(ByVal ivIncrements As String,
                   ByVal ivSizeRange As String,
                   ByVal ivNCGrading As String)
        ' Conversion constructor built from three text values. Any failed TryParse uses Exit Try
        ' to skip the Return, so the origin ends unset. Even on success, the bottom curve and
        ' object list stay empty, so IsValid stays False until they are assigned.
        Try
            ' initialize variables
            InitializeMe()

            ' set main origin
            _MainOrigin = Point3d.Origin

            ' init dimensions
            _Dimensions = New LWH

            ' parse increments
            If LWH.TryParse(ivIncrements, _Increments) = False Then Exit Try

            ' parse size range
            If obj_GradingRange.TryParse(ivSizeRange, _SizeRange) = False Then Exit Try
            ' Size and group lists are replaced with new empty instances once the range has
            ' parsed.
            _SizeList = New obj_SizeList
            _GroupList = New obj_GradingGroup

            ' initialization
            ' NC Grading
            If obj_GradingNC.TryParse(ivNCGrading, _NCGrading) = False Then Exit Try
            Return
        Catch ex As Exception
        End Try
        ' Reached after a failed parse or an exception.
        _MainOrigin = Point3d.Unset
    End Sub

    ' new function for conversion tool
    Public Sub New(ByVal ivBottomCurve As RhinoObject,
                   ByVal ivObjects As List(Of RhinoObject),
                   ByVal ivDimensions As LWH,
                   ByVal ivIncrements As LWH,
                   ByVal ivSizeRange As obj_GradingRange,
                   ByVal ivSizeList As obj_SizeList)

        ' Conversion constructor taking RhinoObjects. _BottomCurve is written to the field, not
        ' through the BottomCurve property, so Dimensions come from ivDimensions rather than from
        ' the curve's bounding box. Groups and NC grading keep their empty defaults.
        Try
            ' initialize variables
            InitializeMe()

            ' set bottom curve
            _BottomCurve = ivBottomCurve

            ' set objects
            If ivObjects Is Nothing = False AndAlso ivObjects.Count > 0 Then
                ' A Nothing or empty list adds nothing and leaves ObjsToGrade empty.
                _ObjsToGrade.AddRange(ivObjects)
            End If

            ' set main origin
            _MainOrigin = Point3d.Origin

            ' set dimensions
            _Dimensions = New LWH(ivDimensions)

            ' set increments
            _Increments = New LWH(ivIncrements)

            ' set sizerange
            _SizeRange = New obj_GradingRange(ivSizeRange)

            ' set sizelist
            _SizeList = New obj_SizeList(ivSizeList)

            Return
        Catch ex As Exception
        End Try
        _MainOrigin = Point3d.Unset
    End Sub

    ' new function for conversion tool
    Public Sub New(ByVal ivBottomCurve As Guid,
                   ByVal ivObjects As List(Of Guid),
                   ByVal ivDimensions As LWH,
                   ByVal ivIncrements As LWH,
                   ByVal ivSizeRange As obj_GradingRange,
                   ByVal ivSizeList As obj_SizeList)

        ' Same as the RhinoObject overload, except each Guid is resolved in the active Rhino
        ' document. Ids that find no object are skipped, so ObjsToGrade can end up shorter than
        ' ivObjects and BottomCurve can stay Nothing.
        Try
            ' initialize variables
            InitializeMe()

            ' set bottom curve
            Dim gObject As RhinoObject = RhinoDoc.ActiveDoc.Objects.Find(ivBottomCurve)
            If gObject Is Nothing = False Then
                _BottomCurve = gObject
            End If

            ' set objects
            If ivObjects Is Nothing = False AndAlso ivObjects.Count > 0 Then
                For i As Integer = 0 To ivObjects.Count - 1
                    gObject = RhinoDoc.ActiveDoc.Objects.Find(ivObjects(i))
                    ' Find returns Nothing for an id that is not in the document; such ids are
                    ' dropped.
                    If gObject Is Nothing = False Then
                        _ObjsToGrade.Add(gObject)
                    End If
                Next
            End If

            ' set main origin
            _MainOrigin = Point3d.Origin

            ' set dimensions
            _Dimensions = New LWH(ivDimensions)

            ' set increments
            _Increments = New LWH(ivIncrements)

            ' set sizerange
            _SizeRange = New obj_GradingRange(ivSizeRange)

            ' set sizelist
            _SizeList = New obj_SizeList(ivSizeList)

            Return
        Catch ex As Exception
        End Try
        ' Reached only when an exception occurs.
        _MainOrigin = Point3d.Unset
    End Sub

#End Region

#Region "Interface IDisposable Implementation"

#Region "Fields, enums and property storage"

    ' IDisposable: Dependent resources
    Dim _disposed As Boolean = False
    ''' <summary>
    ''' Handle wrapping IntPtr.Zero with ownsHandle set to True; it is released only in
    ''' Dispose(True).
    ''' </summary>
    Dim _handle As Microsoft.Win32.SafeHandles.SafeFileHandle = New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True)

#End Region

#Region "Interface IDisposable Implementation"

    ''' <remarks>By convention, all public classes implementing 
    ''' IDisposable should call this method with the default value of True.</remarks>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Cleanup is already done, so the GC is told not to finalize this instance.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <remarks>By convention, code in this method never throws exceptions by convention. 
    ''' This method performs all potentially throwing operations BEFORE setting the _disposed variable to True 
    ''' this avoids the possibility of double deletion.</remarks>
    Protected Sub Dispose(ByVal disposing As Boolean)
        ' Repeat calls return here, so the handle is disposed at most once.
        If Me._disposed Then Exit Sub

        ' Operations that can never throw exceptions:

        If disposing Then
            ' Operations that can never throw exceptions and only apply to calls from Dispose:
            ' (e.g. Managed Object disposal) here...
            Me._handle.Dispose()
        End If

        '  Operations that can never thrown exceptions and apply to calls from Dispose and the Finalizer:
        '  (e.g. Unmanaged Object disposal) here...
        Me._disposed = True
    End Sub

#End Region

#End Region

    ' BottomCurve
    Private _BottomCurve As RhinoObject

    Public Property BottomCurve As RhinoObject
        Get
            Return _BottomCurve
        End Get
        Set(ByVal value As RhinoObject)
            ' Setting the curve through the property recomputes Dimensions from its bounding box.
            ' The constructors and BottomCurve_Select write _BottomCurve directly, and that leaves
            ' Dimensions unchanged.
            _BottomCurve = value
            UpdateDimensions()
        End Set
    End Property

    ' Objects to scale
    Private _ObjsToGrade As List(Of RhinoObject)

    Public Property ObjsToGrade As List(Of RhinoObject)
        Get
            Return _ObjsToGrade
        End Get
        Set(ByVal value As List(Of RhinoObject))
            ' Stores the caller's list itself and accepts Nothing; IsValid treats Nothing like an
            ' empty selection.
            _ObjsToGrade = value
        End Set
    End Property

    ' Scale origin
    Private _MainOrigin As Point3d

    Public Property MainOrigin As Point3d
        Get
            Return _MainOrigin
        End Get
        Set(ByVal value As Point3d)
            _MainOrigin = value
        End Set
    End Property

    ' Axis between first and last size
    Private _SizesVector As Line

    Public Property SizesVector As Line
        Get
            Return _SizesVector
        End Get
        Set(ByVal value As Line)
            _SizesVector = value
        End Set
    End Property

    ' Dimensions
    Private _Dimensions As LWH

    Public Property Dimensions As LWH
        Get
            Return _Dimensions
        End Get
        Set(ByVal value As LWH)
            _Dimensions = value
        End Set
    End Property

    ' Increments
    Private _Increments As LWH

    Public Property Increments As LWH
        Get
            Return _Increments
        End Get
        Set(ByVal value As LWH)
            _Increments = value
        End Set
    End Property

    ' Ranges
    Private _SizeRange As obj_GradingRange

    Public Property SizeRange As obj_GradingRange
        Get
            Return _SizeRange
        End Get
        Set(ByVal value As obj_GradingRange)
            _SizeRange = value
        End Set
    End Property

    ' Sizes
    Private _SizeList As obj_SizeList

    Public Property SizeList As obj_SizeList
        Get
            Return _SizeList
        End Get
        Set(ByVal value As obj_SizeList)
            _SizeList = value
        End Set
    End Property

    ' Groups
    Private _GroupList As obj_GradingGroup

    Public Property GroupList As obj_GradingGroup
        Get
            Return _GroupList
        End Get
        Set(ByVal value As obj_GradingGroup)
            _GroupList = value
        End Set
    End Property

    ' NC GRADING
    Private _NCGrading As obj_GradingNC

    Public Property NCGrading As obj_GradingNC
        Get
            Return _NCGrading
        End Get
        Set(ByVal value As obj_GradingNC)
            _NCGrading = value
        End Set
    End Property

    ''' <summary>
    ''' Prompts for exactly one closed curve, since the filter rejects everything else, and stores
    ''' it in _BottomCurve. Returns True only when a curve was stored.
    ''' </summary>
    Public Function BottomCurve_Select(ByVal mode As Rhino.Commands.RunMode) As Boolean
        ' A runtime error jumps to L4, which disposes the getter and returns False after the curve
        ' has already been reset to Nothing.
        On Error GoTo L4
        Dim gGetBottomCurve As GetObject = Nothing
        Dim gObject As RhinoObject = Nothing

        ' reset
        _BottomCurve = Nothing

        ' The curve was cleared just above, so a cancelled pick reports False instead of returning
        ' a curve from an earlier call.
        gGetBottomCurve = New GetObject
        With gGetBottomCurve
            .GroupSelect = True
            .SubObjectSelect = False
            .DeselectAllBeforePostSelect = False
            .SetCommandPrompt("Select the bottom curve")
            .SetCustomGeometryFilter(AddressOf BottomCurve_SelectionFilter)
            ' Objects that were selected before the prompt still count as the pick. Unselecting is
            ' left to the explicit UnselectAll at L3.
            .EnableClearObjectsOnEntry(False)
            .EnableUnselectObjectsOnExit(False)
            ' The loop runs once. Cancel jumps to cleanup with the curve still Nothing, and every
            ' other result leaves the loop.
            Do
                ' GetMultiple(1, 1) asks for a minimum and maximum of one object.
                Dim gr As GetResult = .GetMultiple(1, 1)
                If gr = Rhino.Input.GetResult.Cancel Then
                    GoTo L3
                ElseIf gr <> Rhino.Input.GetResult.Object Then
                    Exit Do
                End If
                Exit Do
            Loop

            ' Object(0) is an ObjRef; its Object property gives the RhinoObject in the document.
            If gGetBottomCurve.Object(0) Is Nothing = False Then
                gObject = gGetBottomCurve.Object(0).Object
                If gObject Is Nothing = False Then
                    _BottomCurve = gObject
                End If
            End If
        End With
' Normal exit: the getter keeps the selection on exit, so it is cleared here and the views are
' redrawn.
L3:     ' clear any selected objects
        RhinoDoc.ActiveDoc.Objects.UnselectAll()
        RhinoDoc.ActiveDoc.Views.Redraw()
        gGetBottomCurve.Dispose()
        Return _BottomCurve IsNot Nothing

L4:     If gGetBottomCurve Is Nothing = False Then
            gGetBottomCurve.Dispose()
        End If
        Return False
    End Function

    ''' <summary>
    ''' Replaces ObjsToGrade with a new list and fills it from one multi-selection; the filter
    ''' admits any object. This must run before ObjsToGroup_Select, whose filter accepts only
    ''' members of this list.
    ''' </summary>
    Public Function ObjsToScale_Select(ByVal mode As Rhino.Commands.RunMode) As Boolean
        On Error GoTo L4
        Dim gGetObjsToScale As GetObject = Nothing
        Dim gObject As RhinoObject = Nothing

        ' reset
        _ObjsToGrade = New List(Of RhinoObject)

        gGetObjsToScale = New GetObject
        With gGetObjsToScale
            .GroupSelect = True
            .SubObjectSelect = False
            .DeselectAllBeforePostSelect = False
            .SetCommandPrompt("Select objects to scale")
            .SetCustomGeometryFilter(AddressOf ObjsToScale_SelectionFilter)
            .EnableClearObjectsOnEntry(False)
            .EnableUnselectObjectsOnExit(False)

            Do
                ' GetMultiple(1, 0) asks for at least one object with no upper limit.
                Dim gr As GetResult = .GetMultiple(1, 0)
                If gr = Rhino.Input.GetResult.Cancel Then
                    GoTo L3
                End If
                Exit Do
            Loop

            If gGetObjsToScale.Object(0) Is Nothing = False Then

                ' Picked references whose Object is Nothing are skipped, so the stored count can
                ' be lower than ObjectCount.
                For i As Integer = 0 To gGetObjsToScale.ObjectCount - 1
                    gObject = gGetObjsToScale.Object(i).Object
                    If gObject Is Nothing = False Then
                        _ObjsToGrade.Add(gObject)
                    End If
                Next

            End If
        End With
L3:     ' clear any selected objects
        RhinoDoc.ActiveDoc.Objects.UnselectAll()
        RhinoDoc.ActiveDoc.Views.Redraw()
        gGetObjsToScale.Dispose()
        Return _ObjsToGrade.Count > 0

L4:     If gGetObjsToScale Is Nothing = False Then
            gGetObjsToScale.Dispose()
        End If
        Return False
    End Function

    ''' <summary>
    ''' Asks for one point. Only a Point result stores it; Cancel or any other result leaves the
    ''' origin unset, and IsValid on it then returns False.
    ''' </summary>
    Public Function MainOrigin_Select(ByVal mode As Rhino.Commands.RunMode) As Boolean
        On Error GoTo L3
        Dim gGetMainOriginPoint As GetPoint = Nothing

        ' reset
        _MainOrigin = Point3d.Unset

        gGetMainOriginPoint = New GetPoint
        With gGetMainOriginPoint
            .SetCommandPrompt("Pick the main origin")
            Do
                Dim gr As Rhino.Input.GetResult = .Get()
                If gr = Rhino.Input.GetResult.Point Then
                    _MainOrigin = .Point()
                    Exit Do
                ElseIf gr = Rhino.Input.GetResult.Cancel Then
                    Exit Do
                End If
                Exit Do
            Loop
        End With
        ' clear any selected objects
        RhinoDoc.ActiveDoc.Objects.UnselectAll()
        RhinoDoc.ActiveDoc.Views.Redraw()
        ' The point is a value, so it survives disposing the getter.
        gGetMainOriginPoint.Dispose()
        Return _MainOrigin.IsValid

L3:     If gGetMainOriginPoint Is Nothing = False Then
            gGetMainOriginPoint.Dispose()
        End If
        Return False
    End Function

    ''' <summary>
    ''' Two-step pick of the axis. A plain GetPoint gives the start, then gp_GetLine, seeded with
    ''' that start, gives the end, and its Line becomes _SizesVector. A non-point answer at either
    ''' step leaves the line unset.
    ''' </summary>
    Public Function SizesVector_Select(ByVal mode As Rhino.Commands.RunMode, ByVal ivTolerance As Double) As Boolean
        On Error GoTo L6
        Dim gStartPoint As GetPoint = Nothing
        Dim gEndPoint As gp_GetLine = Nothing

        ' init
        _SizesVector = Line.Unset

        ' get vector start
        gStartPoint = New GetPoint
        With gStartPoint
            .SetCommandPrompt("Pick vector start")
            Do
                Dim gr As Rhino.Input.GetResult = .Get()
                If gr = Rhino.Input.GetResult.Point Then
                    Exit Do
                Else
                    ' Anything but a point at the start skips creating gEndPoint. It stays
                    ' Nothing, which the cleanup checks before disposing.
                    GoTo L5
                End If
            Loop
            ' The start point is passed to gp_GetLine; its Line property is read after the end
            ' pick.
            gEndPoint = New gp_GetLine(.Point)
        End With

        ' get vector end
        gEndPoint.SetCommandPrompt("Pick vector end")
        Do
            Dim gr As Rhino.Input.GetResult = gEndPoint.Get()
            ' get point from mouse
            If gr = Rhino.Input.GetResult.Point Then
                _SizesVector = gEndPoint.Line
                Exit Do
            Else
                Exit Do
            End If
        Loop

L5:     ' clear any selected objects
        RhinoDoc.ActiveDoc.Objects.UnselectAll()
        RhinoDoc.ActiveDoc.Views.Redraw()

        If gStartPoint Is Nothing = False Then gStartPoint.Dispose()
        If gEndPoint Is Nothing = False Then gEndPoint.Dispose()

        RhinoDoc.ActiveDoc.Views.Redraw()
        ' The line must be valid and longer than ivTolerance. Example: with ivTolerance 0.01, a
        ' pick from (0,0,0) to (0,0.005,0) is valid but has length 0.005, so this returns False.
        Return _SizesVector.IsValid AndAlso _SizesVector.Length > ivTolerance

' Runtime errors report failure.
L6:     Return False
    End Function

    ''' <summary>
    ''' Builds one group item named by _GroupList.GetName: first an origin point, then objects that
    ''' pass ObjsToGroup_SelectionFilter. The item is added to _GroupList only after objects are
    ''' picked, and cancelling at either step adds nothing, so each call adds at most one group.
    ''' </summary>
    Public Function ObjsToGroup_Select(ByVal mode As Rhino.Commands.RunMode) As Boolean
        On Error GoTo L7
        Dim gGetOrigin As GetPoint = Nothing
        Dim gGetObjects As GetObject = Nothing

        Dim newGroup As obj_GradingGroupItem = New obj_GradingGroupItem
        newGroup.Name = _GroupList.GetName
        newGroup.Origin = Point3d.Unset

        ' origin
        gGetOrigin = New GetPoint
        With gGetOrigin
            .SetCommandPrompt("Pick the group origin")
            Do
                Dim gr As Rhino.Input.GetResult = .Get()
                If gr = Rhino.Input.GetResult.Point Then
                    newGroup.Origin = .Point()
                    Exit Do
                Else
                    GoTo L6
                End If
            Loop
        End With

        ' check origin
        If newGroup.Origin.IsValid = False Then
            ' A returned point that is not valid also ends the call without adding a group.
            GoTo L6
        End If

        ' objects
        gGetObjects = New GetObject
        With gGetObjects
            .GroupSelect = True
            .SubObjectSelect = False
            .DeselectAllBeforePostSelect = False
            .SetCommandPrompt("Select objects to group")
            .SetCustomGeometryFilter(AddressOf ObjsToGroup_SelectionFilter)
            .EnableClearObjectsOnEntry(False)
            .EnableUnselectObjectsOnExit(False)

            Do
                ' At least one object, with no upper limit.
                Dim gr As GetResult = .GetMultiple(1, 0)
                If gr = Rhino.Input.GetResult.Cancel Then
                    GoTo L6
                End If
                Exit Do
            Loop

            If gGetObjects.Object(0) Is Nothing = False Then

                For i As Integer = 0 To gGetObjects.ObjectCount - 1
                    Dim gObject As RhinoObject = gGetObjects.Object(i).Object
                    If gObject Is Nothing = False Then
                        newGroup.Objects.Add(gObject)
                    End If
                Next

                ' The filter checked candidates only against groups that existed before this call,
                ' since the new item joins the list here.
                _GroupList.Add(newGroup)

            End If
        End With
L6:     ' clear any selected objects
        If gGetOrigin Is Nothing = False Then gGetOrigin.Dispose()
        If gGetObjects Is Nothing = False Then gGetObjects.Dispose()

        RhinoDoc.ActiveDoc.Objects.UnselectAll()
        RhinoDoc.ActiveDoc.Views.Redraw()

        ' True when the new group received at least one object.
        Return newGroup.Objects.Count > 0

' Error path: disposes whichever getters were created.
L7:     If gGetOrigin Is Nothing = False Then gGetOrigin.Dispose()
        If gGetObjects Is Nothing = False Then gGetObjects.Dispose()
        Return False
    End Function

    ''' <summary>
    ''' Bottom curve selection filter
    ''' </summary>
    Private Function BottomCurve_SelectionFilter(ByVal ivRhObj As RhinoObject,
                                                 ByVal geometry As GeometryBase,
                                                 ByVal componentIndex As ComponentIndex) As Boolean
        ' Accepts only curve objects that are closed. Open curves and other object types return
        ' False, and any exception also falls through to False.
        Dim gCurve As Curve
        Try

            ' must be curve
            If ivRhObj.ObjectType = ObjectType.Curve Then
                gCurve = lib_Cast.Curve(ivRhObj)
                If gCurve.IsClosed Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If

        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Objects to scale selection filter
    ''' </summary>
    Private Function ObjsToScale_SelectionFilter(ByVal ivRhObj As RhinoObject,
                                                 ByVal geometry As GeometryBase,
                                                 ByVal componentIndex As ComponentIndex) As Boolean
        ' Places no restriction on what can be graded.
        Try
            ' grading candidates
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Objects to group selection filter
    ''' </summary>
    Private Function ObjsToGroup_SelectionFilter(ByVal ivRhObj As RhinoObject,
                                                 ByVal geometry As GeometryBase,
                                                 ByVal componentIndex As ComponentIndex) As Boolean
        ' Applies two rules: the object must already be in ObjsToGrade, and it must not belong to
        ' any existing group. Ids are compared as upper-cased strings. Example: if ObjsToGrade
        ' holds A and B and group 1 holds A, then A fails the group scan, B passes, and an object
        ' C fails the first check.
        Try
            ' must be a grading candidate
            Dim alreadySelected As Boolean = False
            For i As Integer = 0 To _ObjsToGrade.Count - 1
                If ivRhObj.Id.ToString.ToUpper = _ObjsToGrade.Item(i).Id.ToString.ToUpper Then
                    alreadySelected = True
                    Exit For
                End If
            Next
            If alreadySelected = False Then
                Return False
            End If

            ' already in a group
            For gGroup As Integer = 0 To _GroupList.Count - 1
                ' Scans every object of every existing group for each candidate the user hovers or
                ' picks.
                For gGroupItem As Integer = 0 To _GroupList.Item(gGroup).Objects.Count - 1
                    If ivRhObj.Id.ToString.ToUpper = _GroupList.Item(gGroup).Objects.Item(gGroupItem).Id.ToString.ToUpper Then
                        Return False
                    End If
                Next
            Next

            Return True

        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Each part must be set and individually valid; the first failing check returns False. If a
    ''' part was set to Nothing through its property, calling IsValid on it throws, and that also
    ''' yields False.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            If _BottomCurve Is Nothing = True Then Return False
            ' objects to grade must not be empty
            If _ObjsToGrade Is Nothing = True OrElse _ObjsToGrade.Count = 0 Then Return False
            If _MainOrigin.IsValid = False Then Return False
            ' Line.Unset is not valid, so this passes only after SizesVector_Select succeeded or a
            ' vector was copied or assigned.
            If _SizesVector.IsValid = False Then Return False
            If _Dimensions.IsValid = False Then Return False
            If _Increments.IsValid = False Then Return False
            If _SizeRange.IsValid = False Then Return False
            If _SizeList.IsValid = False Then Return False
            If _GroupList.IsValid = False Then Return False

            ' NC Grading
            If _NCGrading.IsValid = False Then Return False

            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Compares bottom curves by document Id, not by reference. Both Nothing counts as equal and
    ''' exactly one Nothing as different; otherwise the Ids are compared as lower-cased strings. A
    ''' Nothing item throws inside the Try and yields False.
    ''' </summary>
    Public Function EqualsBottomCurve(ByVal item As obj_GradingSetup) As Boolean
        Try
            If item.BottomCurve Is Nothing = True And _BottomCurve Is Nothing = True Then Return True
            If item.BottomCurve Is Nothing = False And _BottomCurve Is Nothing = True Then Return False
            If item.BottomCurve Is Nothing = True And _BottomCurve Is Nothing = False Then Return False
            Return item.BottomCurve.Id.ToString.ToLower = _BottomCurve.Id.ToString.ToLower

        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Resets every field to an empty or unset default. Each constructor calls it first, so any
    ''' part a constructor does not set keeps these values. On Error Resume Next skips a line that
    ''' throws and still sets the later defaults.
    ''' </summary>
    Private Sub InitializeMe()
        ' set resource variables
        On Error Resume Next

        ' bottom curve
        _BottomCurve = Nothing

        ' objects to scale
        _ObjsToGrade = New List(Of RhinoObject)

        ' scale origin
        _MainOrigin = Point3d.Unset

        ' axis between first and last size
        _SizesVector = Line.Unset

        ' dimensions
        _Dimensions = LWH.Unset

        ' increments
        _Increments = LWH.Unset

        ' ranges
        _SizeRange = New obj_GradingRange

        ' sizes
        _SizeList = New obj_SizeList

        ' groups
        _GroupList = New obj_GradingGroup

        ' NC Grading
        _NCGrading = New obj_GradingNC
    End Sub

    ''' <summary>
    ''' Derives Dimensions from the bottom curve's bounding box in world X and Y. The longer extent
    ''' becomes the first LWH value, the shorter the second, and the third is 0; then Height is
    ''' overwritten with Width. Example: a curve spanning 40 in X and 25 in Y gives New LWH(40, 25,
    ''' 0), after which Height takes the Width value. Any exception leaves the previous Dimensions.
    ''' </summary>
    Private Sub UpdateDimensions()
        Try
            ' update dimwidth & dimheight based on bottom curve
            If _BottomCurve Is Nothing = False Then
                ' Passing True asks for an accurate box rather than a quick estimate.
                Dim iBoundingBox As BoundingBox = _BottomCurve.Geometry.GetBoundingBox(True)
                Dim gLWH As LWH
                ' On equal extents the Else branch runs and puts the Y extent first.
                If iBoundingBox.Max.X - iBoundingBox.Min.X > iBoundingBox.Max.Y - iBoundingBox.Min.Y Then
                    gLWH = New LWH(iBoundingBox.Max.X - iBoundingBox.Min.X, iBoundingBox.Max.Y - iBoundingBox.Min.Y, 0.0)
                Else
                    gLWH = New LWH(iBoundingBox.Max.Y - iBoundingBox.Min.Y, iBoundingBox.Max.X - iBoundingBox.Min.X, 0.0)
                End If
                If gLWH Is Nothing = False Then
                    _Dimensions = New LWH(gLWH)
                    _Dimensions.Height = _Dimensions.Width
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
