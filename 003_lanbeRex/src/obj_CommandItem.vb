' Represents one step of a geometry command list: a command kind plus the parameters that kind
' needs (condition text, variable name and value, point, number, plane, curve orientation, start
' quadrant, extension style). ParseXML rebuilds an item from the XML that ToXML writes, and both
' handle only the fields the command kind uses, so the per-kind branches in ToXML, ParseXML,
' IsValid, ToListViewString and ApplyCommand must be kept in step. ApplyCommand performs the step
' on geometry passed by reference, either transforming it in place or replacing it with a new
' curve. The methods wrapped in Try blocks swallow exceptions and report failure through False or
' Nothing rather than throwing.
Imports torleRex
Imports torleRex.lib_Math
Imports System.Environment
Imports Microsoft.Win32
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.InteropServices
Imports Rhino.UI
Imports Rhino
Imports Rhino.Commands
Imports System.Collections.Generic
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect
Imports System.Linq

Partial Public NotInheritable Class obj_CommandItem
    Implements IDisposable

    ''' <summary>
    ''' Set once Dispose(Boolean) has run, so later calls skip releasing the handle again.
    ''' </summary>
    Private _disposed As Boolean = False
    ''' <summary>
    ''' Owned handle wrapping a zero pointer (ownsHandle is True); it is the only resource Dispose
    ''' releases.
    ''' </summary>
    Private _handle As SafeHandles.SafeFileHandle = New SafeHandles.SafeFileHandle(IntPtr.Zero, True)

    ''' <summary>
    ''' ToXML stores the member name, not the number, and ParseXML reads it back with Enum.TryParse,
    ''' so a renamed member no longer parses from existing XML.
    ''' </summary>
    Public Enum eCommandType
        Unset = 0
        SetVar = 5
        ToPlane = 10
        Move = 11
        Rotate = 12
        Mirror = 13
        CrvStartPoint = 20
        CrvStartQuad = 21
        CrvOrientation = 22
        CrvOverlap = 23
        CrvToPolyline = 30
        CrvDivideByLength = 31
        CrvDivideByCount = 32
        CrvApproach = 40
        CrvRetract = 41
    End Enum

    ''' <summary>
    ''' Side of the curve's bounding box that CrvStartQuad probes: North is the Max.Y edge, South
    ''' Min.Y, East Max.X and West Min.X.
    ''' </summary>
    Public Enum eCrvQuadrants
        Unset = 0
        North = 1
        South = 2
        East = 3
        West = 4
    End Enum

    ''' <summary>
    ''' All fields take the defaults from InitializeMe; the catch path still forces Unset so IsValid
    ''' reports False.
    ''' </summary>
    Public Sub New()
        Try
            InitializeMe()
            Return
        Catch ex As Exception
        End Try
        Me._CommandType = eCommandType.Unset
    End Sub

    ''' <summary>
    ''' Point and exPlane are rebuilt as new objects, so editing the copy's geometry does not touch
    ''' the source; a plane held as text is shared, since strings are immutable. Passing Nothing
    ''' yields a default item. If anything throws, only the command type is reset to Unset, and
    ''' fields already copied stay.
    ''' </summary>
    Public Sub New(ByVal item As obj_CommandItem)
        Try
            InitializeMe()
            If item Is Nothing = False Then
                Me._CommandType = item.CommandType
                Me._Condition = item.Condition
                Me._VariableName = item.VariableName
                Me._VariableValue = item.VariableValue
                ' A missing or invalid source point leaves the XYZ.Unset default from
                ' InitializeMe.
                If item.Point Is Nothing = False AndAlso item.Point.IsValid = True Then Me._Point = New XYZ(item.Point)
                Me._Value = item.Value
                ' The plane slot holds either a plane given as text or an exPlane; any other type
                ' is not copied, and the default unset exPlane stays.
                If TypeOf (item.Plane) Is String Then
                    Dim s As String = item.Plane
                    Me._Plane = s
                ElseIf TypeOf (item.Plane) Is exPlane Then
                    Dim p As exPlane = item.Plane
                    Me._Plane = New exPlane(p)
                End If
                Me._CurveOrientation = item.CurveOrientation
                Me._CurveQuadrant = item.CurveQuadrant
                Me._CurveExtensionStyle = item.CurveExtensionStyle
            End If
            Return
        Catch ex As Exception
        End Try
        Me._CommandType = eCommandType.Unset
    End Sub

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Uses the library's default distance and angle tolerances.
        Return Equals(obj, cDefaultTolerance, cDefaultToleranceAngle)
    End Function

    ''' <summary>
    ''' True when obj is an obj_CommandItem with the same command, condition, variable and curve
    ''' options, its value and point within ivTolerance and its plane within both tolerances. A
    ''' point or plane left unset on both sides counts as equal.
    ''' </summary>
    Public Overloads Function Equals(obj As Object, ivTolerance As Double, ivAngleToleranceDegrees As Double) As Boolean
        Dim item As obj_CommandItem = TryCast(obj, obj_CommandItem)
        If item Is Nothing Then Return False
        ' Text and enum fields must match exactly; only the number, the point and the plane use
        ' tolerances.
        If _CommandType <> item.CommandType OrElse _Condition <> item.Condition OrElse _VariableName <> item.VariableName OrElse
           _VariableValue <> item.VariableValue OrElse _CurveOrientation <> item.CurveOrientation OrElse
           _CurveQuadrant <> item.CurveQuadrant OrElse _CurveExtensionStyle <> item.CurveExtensionStyle Then Return False
        ' Any IsOnTolerance result other than OnTolerance counts as different.
        If IsOnTolerance(_Value, item.Value, ivTolerance) <> eToleranceResult.OnTolerance Then Return False
        ' Two invalid points count as equal; otherwise the points must match within ivTolerance,
        ' so a valid point against an invalid one is a mismatch.
        If Not (_Point.IsValid = False AndAlso item.Point.IsValid = False) AndAlso Not _Point.Equals(item.Point, ivTolerance) Then Return False
        If TypeOf _Plane Is exPlane AndAlso TypeOf item.Plane Is exPlane Then
            Dim lvPlane As exPlane = _Plane
            Return (lvPlane.IsValid = False AndAlso item.Plane.IsValid = False) OrElse lvPlane.Equals(item.Plane, ivTolerance, ivAngleToleranceDegrees)
        End If
        ' Any other mix, such as two planes given as text, falls back to Object.Equals: strings
        ' compare by value, and an exPlane against a string is unequal.
        Return Object.Equals(_Plane, item.Plane)
    End Function

    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) Sub.
        Dispose(True)
        ' Nothing is left for a finalizer to do once the managed handle is released.
        System.GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The handle is released only on a first call made with disposing True; the flag below is set
    ''' on every call, whatever value disposing has.
    ''' </summary>
    Protected Sub Dispose(ByVal disposing As Boolean)
        If (Me._disposed = False) Then
            If disposing = True Then
                'Dispose of any managed resources here if necessary
                Me._handle.Dispose()
            End If
            ' If disposing is false, only the following code is executed.
            ' Note that this is not thread safe.
        End If
        Me._disposed = True
    End Sub

    ''' <summary>
    ''' Selects the branch that every per-kind method takes.
    ''' </summary>
    Private _CommandType As eCommandType
    Public Property CommandType As eCommandType
        Get
            Return _CommandType
        End Get
        Set(value As eCommandType)
            _CommandType = value
        End Set
    End Property
    ''' <summary>
    ''' Text tested by EvaluateCondition and shown as an IF(...) prefix by ToListViewString;
    ''' ParseXML sets it only when it is not blank, so a blank condition stays "".
    ''' </summary>
    Private _Condition As String
    Public Property Condition As String
        Get
            Return _Condition
        End Get
        Set(value As String)
            _Condition = value
        End Set
    End Property
    ''' <summary>
    ''' Key that SetVar looks up in the variable list, adding it when absent.
    ''' </summary>
    Private _VariableName As String
    Public Property VariableName As String
        Get
            Return _VariableName
        End Get
        Set(value As String)
            _VariableName = value
        End Set
    End Property
    Private _VariableValue As String
    Public Property VariableValue As String
        Get
            Return _VariableValue
        End Get
        Set(value As String)
            _VariableValue = value
        End Set
    End Property

    ''' <summary>
    ''' Used as a translation vector by Move, as the seam target by CrvStartPoint, and only as a
    ''' direction by CrvApproach and CrvRetract.
    ''' </summary>
    Private _Point As XYZ
    Public Property Point As XYZ
        Get
            Return _Point
        End Get
        Set(value As XYZ)
            _Point = value
        End Set
    End Property

    ''' <summary>
    ''' Single number whose meaning depends on the command: degrees for Rotate, overlap length for
    ''' CrvOverlap, tolerance and minimum edge length for CrvToPolyline, target segment length for
    ''' CrvDivideByLength, segment count for CrvDivideByCount, and extension length for CrvApproach
    ''' and CrvRetract.
    ''' </summary>
    Private _Value As Double
    Public Property Value As Double
        Get
            Return _Value
        End Get
        Set(value As Double)
            _Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed Object because it holds either an exPlane or a plane given as text; ApplyCommand uses
    ''' WorldXY whenever it is not an exPlane, and ToListViewString shows the text as it is.
    ''' </summary>
    Private _Plane As Object
    Public Property Plane As Object
        Get
            Return _Plane
        End Get
        Set(value As Object)
            _Plane = value
        End Set
    End Property

    ''' <summary>
    ''' Target winding for CrvOrientation, compared with the curve's ClosedCurveOrientation in the
    ''' item's plane.
    ''' </summary>
    Private _CurveOrientation As CurveOrientation
    Public Property CurveOrientation As CurveOrientation
        Get
            Return _CurveOrientation
        End Get
        Set(value As CurveOrientation)
            _CurveOrientation = value
        End Set
    End Property

    Private _CurveQuadrant As eCrvQuadrants
    Public Property CurveQuadrant As eCrvQuadrants
        Get
            Return _CurveQuadrant
        End Get
        Set(value As eCrvQuadrants)
            _CurveQuadrant = value
        End Set
    End Property

    ''' <summary>
    ''' ApplyCommand converts it by name into RhinoCommon's CurveExtensionStyle.
    ''' </summary>
    Private _CurveExtensionStyle As eCurveExtensionStyle
    Public Property CurveExtensionStyle As eCurveExtensionStyle
        Get
            Return _CurveExtensionStyle
        End Get
        Set(value As eCurveExtensionStyle)
            _CurveExtensionStyle = value
        End Set
    End Property

    ''' <summary>
    ''' Checks only the parameters the current kind uses and returns True as soon as they are
    ''' usable; any branch that does not return falls through to False. Unset is never valid,
    ''' CrvToPolyline and CrvDivideByLength are valid whatever Value holds, and a kind not listed
    ''' here counts as valid.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            If Me._CommandType = eCommandType.Unset Then
            ElseIf Me._CommandType = eCommandType.SetVar Then
                If String.IsNullOrWhiteSpace(_VariableName) Then
                Else : Return True
                End If
            ElseIf Me._CommandType = eCommandType.ToPlane Then
                ' For the plane kinds, an exPlane must be valid, and any other object passes as
                ' long as ToString yields text; a Nothing plane throws inside ToString and ends in
                ' False through the catch.
                If TypeOf (Me._Plane) Is exPlane Then
                    Dim ivPlane As exPlane = Me._Plane
                    If ivPlane.IsValid = True Then Return True
                Else
                    If Me._Plane.ToString Is Nothing Then
                    Else : Return True
                    End If
                End If
            ElseIf Me._CommandType = eCommandType.Move Then
                If Me._Point.IsValid = True Then Return True
            ElseIf Me._CommandType = eCommandType.Rotate Then
                If TypeOf (Me._Plane) Is exPlane Then
                    Dim ivPlane As exPlane = Me._Plane
                    If ivPlane.IsValid = True Then Return True
                Else
                    If Me._Plane.ToString Is Nothing Then
                    Else : Return True
                    End If
                End If
            ElseIf Me._CommandType = eCommandType.Mirror Then
                If TypeOf (Me._Plane) Is exPlane Then
                    Dim ivPlane As exPlane = Me._Plane
                    If ivPlane.IsValid = True Then Return True
                Else
                    If Me._Plane.ToString Is Nothing Then
                    Else : Return True
                    End If
                End If
            ElseIf Me._CommandType = eCommandType.CrvStartPoint Then
                If Me._Point.IsValid = True Then
                    Return True
                End If
            ElseIf Me._CommandType = eCommandType.CrvStartQuad Then
                If Me._CurveQuadrant = eCrvQuadrants.Unset Then
                Else : Return True
                End If
            ElseIf Me._CommandType = eCommandType.CrvOrientation Then
                ' Compares with Nothing, which is the enum's zero value; any other orientation
                ' passes.
                If Me._CurveOrientation = Nothing Then
                Else : Return True
                End If
            ElseIf Me._CommandType = eCommandType.CrvOverlap Then
                ' Only NaN is rejected; zero and negative values pass.
                If Double.IsNaN(_Value) = True Then
                Else : Return True
                End If
            ElseIf Me._CommandType = eCommandType.CrvToPolyline Then
                Return True
            ElseIf Me._CommandType = eCommandType.CrvDivideByLength Then
                Return True
            ElseIf Me._CommandType = eCommandType.CrvDivideByCount Then
                If Double.IsNaN(_Value) = True Then
                Else : Return True
                End If
            ElseIf Me._CommandType = eCommandType.CrvApproach Or Me._CommandType = eCommandType.CrvRetract Then
                If Me._Point.IsValid = True Then
                    If Me._CurveExtensionStyle = eCurveExtensionStyle.Unset Then
                    Else : Return True
                    End If
                End If
            Else : Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Builds the XML by string concatenation: a root element named after the class, then Version,
    ''' CommandType and Condition, then only the elements the command kind needs, matching what
    ''' ParseXML reads back. ivDecimalResolution sets the decimals for numbers, except for
    ''' CrvDivideByCount, which always writes its count with none. Returns Nothing if any part
    ''' throws.
    ''' </summary>
    Public Function ToXML(ByVal ivDecimalResolution As Integer) As String
        Try
            'store the values

            Dim sXML As String
            Dim sObject As String = Me.GetType.Name
            sXML = "<" & sObject & ">" & NewLine
            Dim s As String = "Version"
            ' ParseXML rejects any document whose major version is not 7, so the assembly version
            ' written here has to stay in step with that check.
            sXML = sXML & "<" & s & ">" & My.Application.Info.Version.ToString & "</" & s & ">" & NewLine
            s = "CommandType"
            sXML = sXML & "<" & s & ">" & Me._CommandType.ToString & "</" & s & ">" & NewLine
            s = "Condition"
            ' Written even when empty, so every document has a Condition element.
            sXML = sXML & "<" & s & ">" & Me._Condition & "</" & s & ">" & NewLine
            '- - - - - - - - - - - - - - 

            If Me._CommandType = eCommandType.SetVar Then
                s = "VariableName"
                ' Only SetVar writes the variable fields; other kinds drop them, so a variable
                ' name set on a Move item is lost on a round trip.
                sXML = sXML & "<" & s & ">" & Me._VariableName.ToString & "</" & s & ">" & NewLine
                s = "VariableValue"
                sXML = sXML & "<" & s & ">" & Me._VariableValue.ToString & "</" & s & ">" & NewLine
            ElseIf Me._CommandType = eCommandType.ToPlane Then
                ' Each helper's output ends with a line break, so the elements follow one per
                ' line.
                sXML = sXML & XML_Plane(ivDecimalResolution)
                'do not use temp point
                'do not use temp value
            ElseIf Me._CommandType = eCommandType.Move Then
                sXML = sXML & XML_Point(ivDecimalResolution)
            ElseIf Me._CommandType = eCommandType.Rotate Then
                sXML = sXML & XML_Plane(ivDecimalResolution)
                sXML = sXML & XML_Val(ivDecimalResolution)
            ElseIf Me._CommandType = eCommandType.Mirror Then
                sXML = sXML & XML_Plane(ivDecimalResolution)
                'do not use temp point
                'do not use temp value
            ElseIf Me._CommandType = eCommandType.CrvStartPoint Then
                sXML = sXML & XML_Point(ivDecimalResolution)
                'do not use temp value
            ElseIf Me._CommandType = eCommandType.CrvStartQuad Then
                ' Quadrant and orientation are stored by enum name.
                sXML = sXML & XML_CurveQuadrant(ivDecimalResolution)
            ElseIf Me._CommandType = eCommandType.CrvOrientation Then
                ' CrvOrientation stores the plane as well, since the winding is measured in it.
                sXML = sXML & XML_Plane(ivDecimalResolution)
                sXML = sXML & XML_CurveOrientation(ivDecimalResolution)
            ElseIf Me._CommandType = eCommandType.CrvOverlap Then
                'do not use temp point
                sXML = sXML & XML_Val(ivDecimalResolution)
            ElseIf Me._CommandType = eCommandType.CrvToPolyline Then
                'do not use temp point
                sXML = sXML & XML_Val(ivDecimalResolution)
            ElseIf Me._CommandType = eCommandType.CrvDivideByLength Then
                'do not use temp point
                sXML = sXML & XML_Val(ivDecimalResolution)
            ElseIf Me._CommandType = eCommandType.CrvDivideByCount Then
                'do not use temp point
                sXML = sXML & XML_Val(0)
            ElseIf Me._CommandType = eCommandType.CrvApproach Or Me._CommandType = eCommandType.CrvRetract Then
                ' Approach and retract need all three values: the direction point, the length and
                ' the style.
                sXML = sXML & XML_Point(ivDecimalResolution)
                sXML = sXML & XML_Val(ivDecimalResolution)
                sXML = sXML & XML_CurveExtensionStyle(ivDecimalResolution)
            End If
            ' Unset and unlisted kinds produce only the header elements inside the root.
            sXML = sXML & "</" & sObject & ">"
            Return sXML
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Public Function ToListViewString() As String
        Try
            Dim ivRes As String = Nothing
            If String.IsNullOrWhiteSpace(Me._Condition) = False Then
                ivRes = ivRes & "IF(" & Me._Condition & ") > "
            End If
            ivRes = ivRes & Me._CommandType.ToString
            Dim sPlane As String = ""
            ' A valid exPlane is named after the world plane it matches within the default
            ' tolerances, tested in the order YZ, ZX, XY; other valid planes show as Custom and
            ' invalid ones as Unset.
            If Me._Plane Is Nothing = False AndAlso TypeOf Me._Plane Is exPlane Then
                Dim p As exPlane = Me._Plane
                If p Is Nothing = False AndAlso p.IsValid Then
                    If p.Equals(Rhino.Geometry.Plane.WorldYZ, cDefaultTolerance, cDefaultToleranceAngle) = True Then
                        sPlane = "WorldYZ"
                    ElseIf p.Equals(Rhino.Geometry.Plane.WorldZX, cDefaultTolerance, cDefaultToleranceAngle) = True Then
                        sPlane = "WorldZX"
                    ElseIf p.Equals(Rhino.Geometry.Plane.WorldXY, cDefaultTolerance, cDefaultToleranceAngle) = True Then
                        sPlane = "WorldXY"
                    Else : sPlane = "Custom"
                    End If
                Else : sPlane = "Unset"
                End If
            Else : sPlane = Me._Plane.ToString
            End If
            Dim sPoint As String = "Unset"
            If Me._Point Is Nothing = False AndAlso Me._Point.IsValid = True Then
                ' Point shown with two decimals.
                sPoint = Me._Point.ToString(2)
            End If
            If Me._CommandType = eCommandType.SetVar Then
                Return ivRes & " [" & Me._VariableName & "]=" & Me._VariableValue
            ElseIf Me._CommandType = eCommandType.ToPlane Then
                Return ivRes & " @" & sPlane
            ElseIf Me._CommandType = eCommandType.Move Then
                Return ivRes & " ^" & sPoint
            ElseIf Me._CommandType = eCommandType.Rotate Then
                Return ivRes & " ∠" & FormatNumber(Me._Value, 2) & "° @" & sPlane
            ElseIf Me._CommandType = eCommandType.Mirror Then
                Return ivRes & " @" & sPlane
            ElseIf Me._CommandType = eCommandType.CrvStartPoint Then
                Return ivRes & " ^" & sPoint
            ElseIf Me._CommandType = eCommandType.CrvStartQuad Then
                Return ivRes & " α" & Me._CurveQuadrant.ToString
            ElseIf Me._CommandType = eCommandType.CrvOrientation Then
                Return ivRes & " §" & Me._CurveOrientation.ToString & " @" & sPlane
            ElseIf Me._CommandType = eCommandType.CrvOverlap Then
                ' FormatNumber follows the current culture, so separators vary by machine; the mm
                ' suffix is fixed text.
                Return ivRes & " " & FormatNumber(Me._Value, 2) & "mm"
            ElseIf Me._CommandType = eCommandType.CrvToPolyline Then
                Return ivRes & " " & FormatNumber(Me._Value, 2) & "mm"
            ElseIf Me._CommandType = eCommandType.CrvDivideByLength Then
                Return ivRes & " " & FormatNumber(Me._Value, 2) & "mm"
            ElseIf Me._CommandType = eCommandType.CrvDivideByCount Then
                ' The count is shown with no decimals.
                Return ivRes & " " & FormatNumber(Me._Value, 0)
            ElseIf Me._CommandType = eCommandType.CrvApproach Or Me._CommandType = eCommandType.CrvRetract Then
                Return ivRes & " " & Me._CurveExtensionStyle.ToString & " ^" & sPoint & " " & FormatNumber(Me._Value, 2) & "mm"
            End If
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Applies this step to iovGeoBase. Transform kinds change the object in place through
    ''' GeometryBase.Transform and return its result; curve kinds work on a duplicate and replace
    ''' iovGeoBase with a new object only on success. Returns False when a curve kind gets a
    ''' non-curve, when parameters are not usable, and on any exception.
    ''' </summary>
    Public Function ApplyCommand(ByRef iovGeoBase As GeometryBase, ByVal ivTolerance As Double, Optional optVariableList As Object = Nothing) As Boolean
        Try
            Dim tran As Rhino.Geometry.Transform = Rhino.Geometry.Transform.Unset
            Dim ivPlane As exPlane = Nothing
            ' Plane is used only when it is an exPlane; a plane given as text falls back to
            ' WorldXY, and execution stops in the debugger here when one is attached.
            If TypeOf Plane Is exPlane Then
                ivPlane = Plane
            Else : ivPlane = exPlane.WorldXY
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
            End If
            Dim ivGeoPlane As Rhino.Geometry.Plane = ivPlane.Plane()
            Dim ivPoint As Rhino.Geometry.Point3d = Me._Point.Point3d
            Dim iovInitialCurve As Rhino.Geometry.Curve = Nothing
            ' The duplicate lets curve kinds edit freely; it stays Nothing for non-curves, which
            ' makes every curve branch skip and end in False.
            If iovGeoBase.ObjectType = DocObjects.ObjectType.Curve Then iovInitialCurve = iovGeoBase.Duplicate
            If Me._CommandType = eCommandType.SetVar Then
                ' The variable list is reached late-bound through IndexOf, Add and an indexer with
                ' a Value member. An existing name has its value overwritten, a new name is added,
                ' and the geometry is not touched.
                If optVariableList Is Nothing Then
                    Return False
                Else
                    Dim ivOrdinalIndex As Object = optVariableList.IndexOf(Me._VariableName)
                    If ivOrdinalIndex < 0 Then
                        optVariableList.Add(Me._VariableName, Me._VariableValue, False)
                    Else : optVariableList(ivOrdinalIndex).Value = Me._VariableValue
                    End If
                End If
                Return True
            ElseIf Me._CommandType = eCommandType.ToPlane Then
                If ivGeoPlane.IsValid = True Then
                    ' Maps world XY onto the plane, so geometry is placed relative to the plane as
                    ' it was to the world; a plane with world axes and origin (10,0,0) shifts the
                    ' object 10 along X.
                    tran = Rhino.Geometry.Transform.PlaneToPlane(Rhino.Geometry.Plane.WorldXY, ivGeoPlane)
                    Return iovGeoBase.Transform(tran)
                End If
            ElseIf Me._CommandType = eCommandType.Move Then
                If ivPoint.IsValid = True Then
                    ' The point is used as a vector from the origin: point (5,0,0) moves the
                    ' object 5 along X.
                    tran = Rhino.Geometry.Transform.Translation(ivPoint.X, ivPoint.Y, ivPoint.Z)
                    Return iovGeoBase.Transform(tran)
                End If
            ElseIf Me._CommandType = eCommandType.Rotate Then
                If ivGeoPlane.IsValid = True Then
                    ' Value is in degrees about the plane's Z axis through its origin; 90 turns
                    ' the plane's X direction onto its Y direction.
                    tran = Rhino.Geometry.Transform.Rotation(RhinoMath.ToRadians(Me._Value), ivGeoPlane.ZAxis, ivGeoPlane.Origin)
                    Return iovGeoBase.Transform(tran)
                End If
            ElseIf Me._CommandType = eCommandType.Mirror Then
                If ivGeoPlane.IsValid = True Then
                    ' Reflects across the plane itself, through its origin and normal.
                    tran = Rhino.Geometry.Transform.Mirror(ivGeoPlane.Origin, ivGeoPlane.Normal)
                    Return iovGeoBase.Transform(tran)
                End If
            ElseIf Me._CommandType = eCommandType.CrvStartPoint Then
                ' Moves the seam to the curve point closest to Point; failure of either the
                ' closest-point search or the seam change returns False.
                If iovInitialCurve IsNot Nothing = True And ivPoint.IsValid = True Then
                    Dim t As Double
                    Dim b As Boolean = iovInitialCurve.ClosestPoint(ivPoint, t)
                    If b = False Then Return False
                    Dim x As Point3d = iovInitialCurve.PointAt(t)
                    b = iovInitialCurve.ChangeClosedCurveSeam(t)
                    If b = False Then Return False
                    ' Only now is the caller's geometry replaced.
                    iovGeoBase = iovInitialCurve.Duplicate
                    Return True
                End If
            ElseIf Me._CommandType = eCommandType.CrvStartQuad Then
                If iovInitialCurve IsNot Nothing = True Then
                    ' Accurate bounding box in world coordinates.
                    Dim oOBBox As Rhino.Geometry.BoundingBox = iovInitialCurve.GetBoundingBox(True)
                    Dim oPtStart As Rhino.Geometry.Point3d, oPtEnd As Rhino.Geometry.Point3d, oCurveBox As Rhino.Geometry.Line
                    If Me._CurveQuadrant = eCrvQuadrants.North Then
                        oPtStart = New Rhino.Geometry.Point3d(oOBBox.Min.X - ivTolerance * 2, oOBBox.Max.Y - ivTolerance * 2, oOBBox.Min.Z - ivTolerance * 2)
                        oPtEnd = New Rhino.Geometry.Point3d(oOBBox.Max.X + ivTolerance * 2, oOBBox.Max.Y - ivTolerance * 2, oOBBox.Min.Z - ivTolerance * 2)
                        oCurveBox = New Rhino.Geometry.Line(oPtStart, oPtEnd)
                    ElseIf Me._CurveQuadrant = eCrvQuadrants.South Then 'line from Min.X to Max.X at Min.Y
                        oPtStart = New Rhino.Geometry.Point3d(oOBBox.Min.X - ivTolerance * 2, oOBBox.Min.Y + ivTolerance * 2, oOBBox.Min.Z - ivTolerance * 2)
                        oPtEnd = New Rhino.Geometry.Point3d(oOBBox.Max.X + ivTolerance * 2, oOBBox.Min.Y + ivTolerance * 2, oOBBox.Min.Z - ivTolerance * 2)
                        oCurveBox = New Rhino.Geometry.Line(oPtStart, oPtEnd)
                    ElseIf Me._CurveQuadrant = eCrvQuadrants.East Then
                        oPtStart = New Rhino.Geometry.Point3d(oOBBox.Max.X - ivTolerance * 2, oOBBox.Min.Y - ivTolerance * 2, oOBBox.Min.Z - ivTolerance * 2)
                        oPtEnd = New Rhino.Geometry.Point3d(oOBBox.Max.X - ivTolerance * 2, oOBBox.Max.Y + ivTolerance * 2, oOBBox.Min.Z - ivTolerance * 2)
                        oCurveBox = New Rhino.Geometry.Line(oPtStart, oPtEnd)
                    ElseIf Me._CurveQuadrant = eCrvQuadrants.West Then
                        oPtStart = New Rhino.Geometry.Point3d(oOBBox.Min.X + ivTolerance * 2, oOBBox.Min.Y - ivTolerance * 2, oOBBox.Min.Z - ivTolerance * 2)
                        oPtEnd = New Rhino.Geometry.Point3d(oOBBox.Min.X + ivTolerance * 2, oOBBox.Max.Y + ivTolerance * 2, oOBBox.Min.Z - ivTolerance * 2)
                        oCurveBox = New Rhino.Geometry.Line(oPtStart, oPtEnd)
                    End If
                    ' The line is extruded upward from 2×tolerance below the box to 2×tolerance
                    ' above it, so the surface spans the curve's full height; for a flat curve
                    ' that height is 4×tolerance.
                    Dim oPtOOBBOX As New Rhino.Geometry.Point3d(0.0, 0.0, oOBBox.Min.Z - ivTolerance * 2)
                    Dim oPtOOBBOXEnd As New Rhino.Geometry.Point3d(0.0, 0.0, oOBBox.Max.Z + ivTolerance * 2)
                    Dim oVectorAxis As New Rhino.Geometry.Line(oPtOOBBOX, oPtOOBBOXEnd)
                    Dim oSurface As Rhino.Geometry.Surface = Rhino.Geometry.Surface.CreateExtrusion(oCurveBox.ToNurbsCurve, oVectorAxis.Direction)
                    Dim oIntersectionResults As Rhino.Geometry.Intersect.CurveIntersections = Rhino.Geometry.Intersect.Intersection.CurveSurface(iovInitialCurve, oSurface, ivTolerance, ivTolerance)
                    ' No crossing means there is nowhere to place the seam.
                    If oIntersectionResults Is Nothing = True OrElse oIntersectionResults.Count = 0 Then Return False
                    If oIntersectionResults.Count = 0 Then
                        ivPoint = New Rhino.Geometry.Point3d(oIntersectionResults.Item(0).PointA)
                    Else : ivPoint = lib_GeoMath.MidPoint(oIntersectionResults.Item(0).PointA, oIntersectionResults.Item(oIntersectionResults.Count - 1).PointA)
                    End If
                    Dim B As Boolean
                    Dim t As Double
                    ' The seam goes to the curve point nearest the midpoint of the first and last
                    ' crossings; crossings at x 2 and x 8 on the North line give a target near x 5
                    ' at the top. The seam change then works as in CrvStartPoint.
                    B = iovInitialCurve.ClosestPoint(ivPoint, t)
                    If B = False Then Return False
                    Dim x As Point3d = iovInitialCurve.PointAt(t)
                    B = iovInitialCurve.ChangeClosedCurveSeam(t)
                    If B = False Then Return False
                    iovGeoBase = iovInitialCurve.Duplicate
                    Return True
                End If
            ElseIf Me._CommandType = eCommandType.CrvOrientation Then
                If iovInitialCurve IsNot Nothing = True And ivGeoPlane.IsValid = True Then
                    ' The winding is measured in the plane; a curve that already has the target
                    ' winding is left unchanged and counts as success.
                    Dim ivCrvNormal As Rhino.Geometry.CurveOrientation = iovInitialCurve.ClosedCurveOrientation(ivGeoPlane)
                    If ivCrvNormal <> Me._CurveOrientation Then
                        If iovInitialCurve.Reverse = False Then Return False
                        iovGeoBase = iovInitialCurve.Duplicate
                    End If
                    Return True
                End If
            ElseIf Me._CommandType = eCommandType.CrvOverlap Then
                If iovInitialCurve IsNot Nothing = True Then
                    ' Open curves pass through unchanged.
                    If iovInitialCurve.IsClosed = True Then
                        ' Parameters are taken every Value/2 along the curve, ends included; the
                        ' split must give at least three pieces.
                        Dim dblParameters() As Double = iovInitialCurve.DivideByLength(Me._Value / 2, True)
                        Dim ivSplitCurves() As Curve = iovInitialCurve.Split(dblParameters)
                        If ivSplitCurves Is Nothing OrElse ivSplitCurves.Length < 3 Then Return False
                        ' Divides the pieces into two groups. With 5 pieces the index is 2: the
                        ' first group is pieces 0, 1, 2 and 4, the second is pieces 3, 4 and 0, so
                        ' the first and last pieces appear in both. CInt rounds halves to even, so
                        ' 4 pieces give 3/2 = 1.5, which becomes 2.
                        Dim ivSplitPointIndex As Integer = CInt((ivSplitCurves.Length() - 1) / 2)
                        Dim gListGeoms As New List(Of Rhino.Geometry.Curve)
                        For i As Integer = 0 To ivSplitPointIndex
                            gListGeoms.Add(ivSplitCurves(i))
                        Next
                        gListGeoms.Add(ivSplitCurves(ivSplitCurves.Length() - 1))
                        ' Each group, and then the two results, must join into exactly one curve,
                        ' or the command fails.
                        Dim gJoinedGeoms() As Rhino.Geometry.Curve = Rhino.Geometry.Curve.JoinCurves(gListGeoms)
                        If gJoinedGeoms Is Nothing OrElse gJoinedGeoms.Length <> 1 Then Return False
                        gListGeoms = New List(Of Rhino.Geometry.Curve)
                        For i As Integer = ivSplitPointIndex + 1 To ivSplitCurves.Length() - 1
                            gListGeoms.Add(ivSplitCurves(i))
                        Next
                        gListGeoms.Add(ivSplitCurves(0))
                        Dim gJoinedGeoms2() As Rhino.Geometry.Curve = Rhino.Geometry.Curve.JoinCurves(gListGeoms)
                        If gJoinedGeoms2 Is Nothing OrElse gJoinedGeoms2.Length <> 1 Then Return False
                        gListGeoms = New List(Of Rhino.Geometry.Curve)
                        gListGeoms.Add(gJoinedGeoms.First)
                        gListGeoms.Add(gJoinedGeoms2.First)
                        Dim gJoinedGeoms3() As Rhino.Geometry.Curve = Rhino.Geometry.Curve.JoinCurves(gListGeoms)
                        If gJoinedGeoms3 Is Nothing OrElse gJoinedGeoms3.Length <> 1 Then Return False
                        ' The single joined curve replaces the working copy.
                        iovInitialCurve = gJoinedGeoms3.First.DuplicateCurve
                    End If
                    iovGeoBase = iovInitialCurve.Duplicate
                    Return True
                End If
            ElseIf Me._CommandType = eCommandType.CrvToPolyline Then
                If iovInitialCurve IsNot Nothing = True Then
                    ' The arguments, in RhinoCommon's order, are: no forced segment counts; no
                    ' angle, chord-ratio or aspect limits; Value as the tolerance and the minimum
                    ' edge length; 100×Value as the maximum edge length; and the start point kept.
                    ' Value 0.5 gives tolerance 0.5 and edges from 0.5 to 50. A Nothing result
                    ' throws on Duplicate and ends in False.
                    Dim poly As Rhino.Geometry.PolylineCurve = iovInitialCurve.ToPolyline(0, 0, 0.0, 0.0, 0.0, Me._Value, Me._Value, Me._Value * 100.0, True)
                    iovGeoBase = poly.Duplicate
                    Return True
                End If
            ElseIf Me._CommandType = eCommandType.CrvDivideByLength Then
                If iovInitialCurve IsNot Nothing = True Then
                    ' Segment count is length/Value rounded by CInt and never below 3: length 100
                    ' with Value 30 gives 3, and with Value 12 gives 8. Value 0 gives infinity,
                    ' which CInt cannot convert, so the command fails.
                    Dim ivSegments As Integer = CInt(iovInitialCurve.GetLength() / Me._Value)
                    If ivSegments < 3 Then ivSegments = 3
                    Dim iovPoints() As Rhino.Geometry.Point3d = Nothing
                    ' Divides into equal-length segments rather than stepping by Value, so the
                    ' real segment length is length/count.
                    Dim iovValue() As Double = iovInitialCurve.DivideByCount(ivSegments, True, iovPoints)
                    'Create polyline matching original division length
                    Dim ivPolylineCrv As New Rhino.Geometry.PolylineCurve(iovPoints)
                    ' When the curve is closed but the division points do not close the polyline,
                    ' ReDim to an upper bound of Length adds one slot, and the first point is
                    ' copied into it: 8 points become 9, with the ninth equal to the first.
                    If iovInitialCurve.IsClosed = True And ivPolylineCrv.IsClosed = False Then
                        ReDim Preserve iovPoints(iovPoints.Length)
                        iovPoints(iovPoints.Length() - 1) = New Rhino.Geometry.Point3d(iovPoints(0))
                        ivPolylineCrv = New Rhino.Geometry.PolylineCurve(iovPoints)
                    End If
                    iovGeoBase = ivPolylineCrv.Duplicate
                    Return True
                End If
            ElseIf Me._CommandType = eCommandType.CrvDivideByCount Then
                If iovInitialCurve IsNot Nothing = True Then
                    ' Value is the segment count, rounded by CInt and raised to 3 when smaller:
                    ' 2.6 rounds to 3, and 7.5 rounds to 8.
                    Dim ivSegments As Integer = CInt(Me._Value)
                    If ivSegments < 3 Then ivSegments = 3
                    Dim iovPoints() As Rhino.Geometry.Point3d = Nothing
                    Dim iovValue() As Double = iovInitialCurve.DivideByCount(ivSegments, True, iovPoints)
                    'Create polyline matching original division length
                    Dim ivPolylineCrv As New Rhino.Geometry.PolylineCurve(iovPoints)
                    ' Closed curves get their polyline closed the same way as in
                    ' CrvDivideByLength.
                    If iovInitialCurve.IsClosed = True And ivPolylineCrv.IsClosed = False Then
                        ReDim Preserve iovPoints(iovPoints.Length)
                        iovPoints(iovPoints.Length() - 1) = New Rhino.Geometry.Point3d(iovPoints(0))
                        ivPolylineCrv = New Rhino.Geometry.PolylineCurve(iovPoints)
                    End If
                    iovGeoBase = ivPolylineCrv.Duplicate
                    Return True
                End If
            ElseIf Me._CommandType = eCommandType.CrvApproach Or Me._CommandType = eCommandType.CrvRetract Then

                If iovInitialCurve IsNot Nothing = True Then
                    ' Approach extends the start of the curve, Retract its end.
                    Dim ivCurveEnd As CurveEnd = CurveEnd.Start
                    If Me._CommandType = eCommandType.CrvRetract Then ivCurveEnd = CurveEnd.End
                    Dim rhinoExtensionStyle As Rhino.Geometry.CurveExtensionStyle
                    ' Converts by name into RhinoCommon's style, so both enums need matching
                    ' names; a failed parse leaves rhinoExtensionStyle at its default.
                    Dim isParsed As Boolean = System.Enum.TryParse(_CurveExtensionStyle.ToString, rhinoExtensionStyle)
                    ' The start and end of a closed curve coincide, so the curve is cut tolerance
                    ' before its end and the longer piece is kept; with length 100 and tolerance
                    ' 0.01, the kept piece is about 99.99 long.
                    If iovInitialCurve.IsClosed Then
                        Dim t As Double
                        ivPoint = iovInitialCurve.PointAtLength(iovInitialCurve.GetLength() - ivTolerance)
                        iovInitialCurve.ClosestPoint(ivPoint, t)
                        Dim ivSplitCurves() As Curve = iovInitialCurve.Split(t)
                        If ivSplitCurves Is Nothing OrElse ivSplitCurves.Length <> 2 Then Return False
                        If ivSplitCurves(0).GetLength() > ivSplitCurves(1).GetLength() Then
                            iovInitialCurve = ivSplitCurves(0).DuplicateCurve()
                        Else : iovInitialCurve = ivSplitCurves(1).DuplicateCurve()
                        End If
                    End If

                    ' Line style extends along the end tangent by Value and needs no point.
                    If rhinoExtensionStyle = Rhino.Geometry.CurveExtensionStyle.Line Then
                        iovInitialCurve = iovInitialCurve.Extend(ivCurveEnd, Me._Value, Rhino.Geometry.CurveExtensionStyle.Line)
                    Else
                        ' Point is used only as a direction: the target lies Value away from the
                        ' curve end being extended along it, whatever the point's own length.
                        Dim straightPlaneForRetract As Vector3d = New Vector3d(Me._Point.Point3d.X, Me._Point.Point3d.Y, Me._Point.Point3d.Z)
                        ' The extension target is measured from whichever end is being extended.
                        Dim extendedEndPoint As Point3d = If(ivCurveEnd = CurveEnd.Start, iovInitialCurve.PointAtStart, iovInitialCurve.PointAtEnd)
                        Dim newLineForRetract As Line = New Line(extendedEndPoint, straightPlaneForRetract, Me._Value)
                        Dim curvea As Curve = iovInitialCurve.Extend(ivCurveEnd, rhinoExtensionStyle, newLineForRetract.To)
                        ' An extension is accepted only if the curve grew by at most 1.5×Value;
                        ' otherwise the opposite direction is tried once, and if that also
                        ' overshoots, the command fails. With length 100 and Value 10, results up
                        ' to 115 are kept.
                        If curvea.GetLength() > iovInitialCurve.GetLength() + Me._Value * 1.5 Then
                            straightPlaneForRetract.Reverse()
                            newLineForRetract = New Line(extendedEndPoint, straightPlaneForRetract, Me._Value)
                            curvea = iovInitialCurve.Extend(ivCurveEnd, rhinoExtensionStyle, newLineForRetract.To)
                            If curvea.GetLength() > iovInitialCurve.GetLength() + Me._Value * 1.5 Then
                                Return False
                            End If
                        End If
                        iovInitialCurve = curvea.DuplicateCurve()
                    End If
                    ' Extend can return Nothing in the Line branch, which ends in False here.
                    If iovInitialCurve Is Nothing = True Then Return False
                    iovGeoBase = iovInitialCurve.Duplicate
                    Return True
                End If
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Tests a condition of the form left=right or left&lt;&gt;right by plain text comparison, with
    ''' no trimming and no variable lookup; it reads no field of the item. Blank text counts as
    ''' true. "a=a" is True, "a&lt;&gt;a" is False, and "a = a" compares "a " with " a" and is
    ''' False. Text with neither operator, or with the operator twice as in "a=b=c", is False.
    ''' </summary>
    Public Function EvaluateCondition(ByVal ivCondition As String) As Boolean
        Try
            If String.IsNullOrWhiteSpace(ivCondition) = True Then Return True
            Dim sDevider As String = Nothing
            Dim ivSplitValues() As String = Nothing
            ' "<>" is looked for first, so text holding both operators is treated as an
            ' inequality.
            If ivCondition.IndexOf("<>") >= 0 Then
                sDevider = "<>"
            ElseIf ivCondition.IndexOf("=") >= 0 Then
                sDevider = "="
            End If
            If sDevider Is Nothing Then Return False
            ivSplitValues = ivCondition.Split(New String() {sDevider}, StringSplitOptions.None)
            If ivSplitValues Is Nothing OrElse ivSplitValues.Length <> 2 Then Return False
            If sDevider = "=" Then
                Return ivSplitValues(0) = ivSplitValues(1)
            Else : Return ivSplitValues(0) <> ivSplitValues(1)
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Rebuilds an item from XML written by ToXML. The major version must be 7 and the command type
    ''' must parse; otherwise item is set to Nothing and False is returned. Missing or unparsable
    ''' per-kind fields fall back to the defaults of a new item instead of failing, so a damaged
    ''' element still yields True with a default value.
    ''' </summary>
    Public Shared Function ParseXML(ByVal ivXMLContent As String, ByRef item As obj_CommandItem) As Boolean
        Try
            ' A fresh item supplies the fallback values.
            Dim defaultItem As New obj_CommandItem
            item = New obj_CommandItem
            Dim s As String
            Dim i As Integer
            Dim b As Boolean

            'version
            i = 0 : s = lib_XML.GetElement(i, "Version", ivXMLContent)
            Dim oVersion As Version = Nothing
            ' Exit Try jumps past the Try block to where item is cleared.
            If Version.TryParse(s, oVersion) = False Then Exit Try
            If oVersion.Major <> 7 Then Exit Try

            'commandtype
            i = 0 : s = lib_XML.GetElement(i, "CommandType", ivXMLContent)
            ' Passing a property ByRef works because Visual Basic copies the parsed value back
            ' into it after the call; the same holds for the other TryParse calls on the item's
            ' properties.
            b = [Enum].TryParse(s, item.CommandType)
            If b = False Then Exit Try
            'condition
            i = 0 : s = lib_XML.GetElement(i, "Condition", ivXMLContent)
            ' A blank value leaves the empty-string default.
            If String.IsNullOrWhiteSpace(s) = False Then item.Condition = s

            If item.CommandType = eCommandType.SetVar Then
                i = 0 : s = lib_XML.GetElement(i, "VariableName", ivXMLContent)
                If String.IsNullOrWhiteSpace(s) = False Then item.VariableName = s
                'value
                i = 0 : s = lib_XML.GetElement(i, "VariableValue", ivXMLContent)
                If String.IsNullOrWhiteSpace(s) = False Then item.VariableValue = s

            ElseIf item.CommandType = eCommandType.ToPlane Then
                i = 0 : s = lib_XML.GetElement(i, "Plane", ivXMLContent)
                ' A plane that fails to parse is replaced with the default unset exPlane.
                b = exPlane.ParseXML(s, item.Plane)
                If b = False Then item.Plane = defaultItem.Plane
            ElseIf item.CommandType = eCommandType.Move Then
                i = 0 : s = lib_XML.GetElement(i, "Point", ivXMLContent)
                b = XYZ.ParseXML(s, item.Point)
                If b = False Then item.Point = defaultItem.Point

            ElseIf item.CommandType = eCommandType.Rotate Then
                i = 0 : s = lib_XML.GetElement(i, "Plane", ivXMLContent)
                b = exPlane.ParseXML(s, item.Plane)
                If b = False Then item.Plane = defaultItem.Plane
                'value
                i = 0 : s = lib_XML.GetElement(i, "Value", ivXMLContent)
                b = lib_Math.DoubleTryParse(s, item.Value)
                If b = False Then item.Value = defaultItem.Value
            ElseIf item.CommandType = eCommandType.Mirror Then
                i = 0 : s = lib_XML.GetElement(i, "Plane", ivXMLContent)
                b = exPlane.ParseXML(s, item.Plane)
                If b = False Then item.Plane = defaultItem.Plane

            ElseIf item.CommandType = eCommandType.CrvStartPoint Then
                i = 0 : s = lib_XML.GetElement(i, "Point", ivXMLContent)
                b = XYZ.ParseXML(s, item.Point)
                If b = False Then item.Point = defaultItem.Point
            ElseIf item.CommandType = eCommandType.CrvStartQuad Then
                i = 0 : s = lib_XML.GetElement(i, "CurveQuadrant", ivXMLContent)
                b = [Enum].TryParse(s, item.CurveQuadrant)
                If b = False Then item.CurveQuadrant = defaultItem.CurveQuadrant

            ElseIf item.CommandType = eCommandType.CrvOrientation Then
                're-create plane
                i = 0 : s = lib_XML.GetElement(i, "Plane", ivXMLContent)
                b = exPlane.ParseXML(s, item.Plane)
                If b = False Then item.Plane = defaultItem.Plane
                'value
                i = 0 : s = lib_XML.GetElement(i, "CurveOrientation", ivXMLContent)
                b = [Enum].TryParse(s, item.CurveOrientation)
                If b = False Then item.CurveOrientation = defaultItem.CurveOrientation

            ElseIf item.CommandType = eCommandType.CrvOverlap Then
                'value
                i = 0 : s = lib_XML.GetElement(i, "Value", ivXMLContent)
                b = lib_Math.DoubleTryParse(s, item.Value)
                If b = False Then item.Value = defaultItem.Value
            ElseIf item.CommandType = eCommandType.CrvToPolyline Then
                'value
                i = 0 : s = lib_XML.GetElement(i, "Value", ivXMLContent)
                b = lib_Math.DoubleTryParse(s, item.Value)
                If b = False Then item.Value = defaultItem.Value
            ElseIf item.CommandType = eCommandType.CrvDivideByLength Then
                'value
                i = 0 : s = lib_XML.GetElement(i, "Value", ivXMLContent)
                b = lib_Math.DoubleTryParse(s, item.Value)
                If b = False Then item.Value = defaultItem.Value
            ElseIf item.CommandType = eCommandType.CrvDivideByCount Then
                'value
                i = 0 : s = lib_XML.GetElement(i, "Value", ivXMLContent)
                ' Parsed as an integer, matching the zero-decimal form that ToXML writes; text
                ' with decimals fails and leaves Value at 0.
                b = Integer.TryParse(s, item.Value)
                If b = False Then item.Value = defaultItem.Value
            ElseIf item.CommandType = eCommandType.CrvApproach Or item.CommandType = eCommandType.CrvRetract Then
                'point 
                i = 0 : s = lib_XML.GetElement(i, "Point", ivXMLContent)
                b = XYZ.ParseXML(s, item.Point)
                If b = False Then item.Point = defaultItem.Point
                'value
                i = 0 : s = lib_XML.GetElement(i, "Value", ivXMLContent)
                b = lib_Math.DoubleTryParse(s, item.Value)
                If b = False Then item.Value = defaultItem.Value
                'curve extension style
                i = 0 : s = lib_XML.GetElement(i, "CurveExtensionStyle", ivXMLContent)
                b = [Enum].TryParse(s, item.CurveExtensionStyle)
                If b = False Then item.CurveExtensionStyle = defaultItem.CurveExtensionStyle
            End If
            ' Kinds with no extra fields, and Unset, succeed with only the header read.
            Return True
        Catch ex As Exception
        End Try
        item = Nothing
        Return False
    End Function

    ''' <summary>
    ''' On Error Resume Next lets each assignment run even if an earlier one fails. These defaults
    ''' are also the fallbacks that ParseXML applies: North quadrant, Arc extension style, Value 0,
    ''' and an unset point and plane.
    ''' </summary>
    Private Sub InitializeMe()
        On Error Resume Next
        Me._CommandType = eCommandType.Unset
        Me._Condition = ""
        Me._VariableName = ""
        Me._VariableValue = ""
        ' Unset, so IsValid fails for the point kinds until a point is set.
        Me._Point = XYZ.Unset
        Me._Value = 0.0
        Me._Plane = exPlane.Unset
        Me._CurveOrientation = Rhino.Geometry.CurveOrientation.Undefined
        Me._CurveQuadrant = eCrvQuadrants.North
        Me._CurveExtensionStyle = eCurveExtensionStyle.Arc
    End Sub

    ''' <summary>
    ''' Wraps the plane's own XML in a Plane element. A Rhino Plane stored here is converted to an
    ''' exPlane first. A plane held as text cannot be converted, so this returns Nothing, and ToXML,
    ''' which concatenates Nothing as empty text, writes no Plane element.
    ''' </summary>
    Private Function XML_Plane(ByVal ivDecimalResolution As Integer) As String
        Try
            Dim oPlane As exPlane = Nothing
            If TypeOf Me._Plane Is exPlane Then
                oPlane = Me._Plane
            Else
                Dim p As Rhino.Geometry.Plane = Me._Plane
                oPlane = New exPlane(p)
            End If
            Dim s As String = "Plane"
            Return "<" & s & ">" & Environment.NewLine &
                oPlane.ToXML(ivDecimalResolution) & Environment.NewLine &
                "</" & s & ">" & Environment.NewLine
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Wraps the point's own XML in a Point element; returns Nothing on failure.
    ''' </summary>
    Private Function XML_Point(ByVal ivDecimalResolution As Integer) As String
        Try
            Dim s As String = "Point"
            Return "<" & s & ">" & Environment.NewLine &
                Me._Point.ToXML(ivDecimalResolution) & Environment.NewLine &
                "</" & s & ">" & Environment.NewLine
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' FormatNumber rounds to ivDecimalResolution decimals: 12.3456 with 2 gives 12.35.
    ''' </summary>
    Private Function XML_Val(ByVal ivDecimalResolution As Integer) As String
        Try
            Dim s As String = "Value"
            Return "<" & s & ">" & FormatNumber(Me._Value, ivDecimalResolution) & "</" & s & ">" & Environment.NewLine
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Written by name, to match Enum.TryParse in ParseXML.
    ''' </summary>
    Private Function XML_CurveQuadrant(ByVal ivDecimalResolution As Integer) As String
        Try
            Dim s As String = "CurveQuadrant"
            Return "<" & s & ">" & Me._CurveQuadrant.ToString & "</" & s & ">" & Environment.NewLine
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Written by name, to match Enum.TryParse in ParseXML.
    ''' </summary>
    Private Function XML_CurveOrientation(ByVal ivDecimalResolution As Integer) As String
        Try
            Dim s As String = "CurveOrientation"
            Return "<" & s & ">" & Me._CurveOrientation.ToString & "</" & s & ">" & Environment.NewLine
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Written by name; ApplyCommand and ParseXML both rely on that name.
    ''' </summary>
    Private Function XML_CurveExtensionStyle(ByVal ivDecimalResolution As Integer) As String
        Try
            Dim s As String = "CurveExtensionStyle"
            Return "<" & s & ">" & Me._CurveExtensionStyle.ToString & "</" & s & ">" & Environment.NewLine
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

End Class
