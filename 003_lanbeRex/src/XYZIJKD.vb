' Combines a location (XYZ), a direction (IJK) and a thickness D into one value, an oriented point
' or plane with a depth. Each constructor first runs InitializeMe, which sets a new XYZ, the
' X-axis direction and zero thickness, and then overwrites parts of it. A failure replaces the
' location with XYZ.Unset. The X to K and D properties forward into the contained Location and
' Direction objects. Text goes out through ToString or ToXML and back through TryParse or
' ParseXML, and Rhino geometry comes in through constructors and goes out through Point3d,
' Vector3d and Plane.
Option Explicit On
Option Strict On
Option Infer Off
Imports System
Imports System.Windows.Forms
Imports System.Runtime.InteropServices


Imports torleRex.lib_Math
Imports torleRex.lib_Convert
Imports torleRex.lib_XML

Public NotInheritable Class XYZIJKD
    Implements IDisposable
    ''' <summary>
    ''' Guards Dispose(Boolean) so the handle is released at most once.
    ''' </summary>
    Private _disposed As Boolean = False
    Private _handle As Microsoft.Win32.SafeHandles.SafeFileHandle = New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True)
    ''' <summary>
    ''' Assigned by InitializeMe before any other constructor logic; X, Y and Z read and write this
    ''' object directly.
    ''' </summary>
    Private _Location As XYZ
    ''' <summary>
    ''' Starts as a fresh X-axis IJK; I, J and K forward into it, and Transform may replace it with
    ''' a new instance.
    ''' </summary>
    Private _Direction As IJK
    Private _Thickness As System.Double

    ''' <summary>
    ''' Yields the X-axis direction at the default XYZ location with zero thickness.
    ''' </summary>
    Sub New()
        Try
            Initializeme
        Catch ex As Exception
            GoTo InitializeReturnNaN
        End Try
        Exit Sub
        InitializeReturnNaN:
        _Location = XYZ.Unset
    End Sub

    ''' <summary>
    ''' Makes a deep copy: location and direction are rebuilt with their copy constructors, so later
    ''' edits to item do not reach this instance. A Nothing item leaves the defaults.
    ''' </summary>
    Sub New(ByVal item As XYZIJKD)
        Try
            Initializeme
            If item Is Nothing Then Exit Sub
            _Location = New XYZ(item.Location)
            _Direction = New IJK(item.Direction)
            _Thickness = item.Thickness
        Catch ex As Exception
            GoTo InitializeReturnNaN
        End Try
        Exit Sub
        InitializeReturnNaN:
        _Location = XYZ.Unset
    End Sub

    ''' <summary>
    ''' Writes the seven values into the location and direction objects that InitializeMe has just
    ''' created, rather than allocating new ones.
    ''' </summary>
    Sub New(ByVal ivX As System.Double, ByVal ivY As System.Double, ByVal ivZ As System.Double,
            ByVal ivI As System.Double, ByVal ivJ As System.Double, ByVal ivK As System.Double,
            ByVal ivT As System.Double)
        Try
            Initializeme
            _Location.X = ivX
            _Location.Y = ivY
            _Location.Z = ivZ
            _Direction.I = ivI
            _Direction.J = ivJ
            _Direction.K = ivK
            _Thickness = ivT
        Catch ex As Exception
            GoTo InitializeReturnNaN
        End Try
        Exit Sub
        InitializeReturnNaN:
        _Location = XYZ.Unset
    End Sub

    ''' <summary>
    ''' Copies both arguments through the XYZ and IJK copy constructors instead of keeping the
    ''' references; by IJK's copy constructor, a Nothing direction gives the zero vector.
    ''' </summary>
    Sub New(ByVal ivLocation As XYZ, ByVal ivDirection As IJK, ByVal ivThickness As System.Double)
        Try
            Initializeme
            _Location = New XYZ(ivLocation)
            _Direction = New IJK(ivDirection)
            _Thickness = ivThickness
        Catch ex As Exception
            GoTo InitializeReturnNaN
        End Try
        Exit Sub
        InitializeReturnNaN:
        _Location = XYZ.Unset
    End Sub

    Sub New(ByVal ivLocation As Rhino.Geometry.Point3d, ByVal ivDirection As Rhino.Geometry.Vector3d, ByVal ivThickness As System.Double)
        Try
            Initializeme
            _Location = New XYZ(ivLocation)
            _Direction = New IJK(ivDirection)
            _Thickness = ivThickness
        Catch ex As Exception
            GoTo InitializeReturnNaN
        End Try
        Exit Sub
        InitializeReturnNaN:
        _Location = XYZ.Unset
    End Sub

    ''' <summary>
    ''' Thickness stays 0 from InitializeMe.
    ''' </summary>
    Sub New(ByVal ivLocation As Rhino.Geometry.Point3d, ByVal ivDirection As Rhino.Geometry.Vector3d)
        Try
            Initializeme
            _Location = New XYZ(ivLocation)
            _Direction = New IJK(ivDirection)
        Catch ex As Exception
            GoTo InitializeReturnNaN
        End Try
        Exit Sub
        InitializeReturnNaN:
        _Location = XYZ.Unset
    End Sub

    ''' <summary>
    ''' Takes the plane's origin as location and its normal as direction; thickness stays 0.
    ''' </summary>
    Sub New(ByVal ivPlane As Rhino.Geometry.Plane)
        Try
            Initializeme
            _Location = New XYZ(ivPlane.Origin)
            _Direction = New IJK(ivPlane.Normal)
        Catch ex As Exception
            GoTo InitializeReturnNaN
        End Try
        Exit Sub
        InitializeReturnNaN:
        _Location = XYZ.Unset
    End Sub

    Public Overrides Function ToString() As String
        ToString = ToString(cDefaultDecimalResolution)
    End Function

    ''' <summary>
    ''' Produces seven apostrophe-separated values in the order X, Y, Z, I, J, K, D, the same order
    ''' and separator TryParse expects; returns Nothing if formatting throws.
    ''' </summary>
    Public Overloads Function ToString(ByVal ivDecimalResolution As Integer) As String
        Try
            Dim L As String = FormatNumber(_Location.X, ivDecimalResolution) & "'"
            L &= FormatNumber(_Location.Y, ivDecimalResolution) & "'"
            L &= FormatNumber(_Location.Z, ivDecimalResolution) & "'"
            L &= FormatNumber(_Direction.I, ivDecimalResolution) & "'"
            L &= FormatNumber(_Direction.J, ivDecimalResolution) & "'"
            L &= FormatNumber(_Direction.K, ivDecimalResolution) & "'"
            L &= FormatNumber(_Thickness, ivDecimalResolution)
            ToString = L
            Exit Function
        Catch ex As Exception
        End Try
        ToString = Nothing
    End Function

    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
        Return Me.Equals(obj, cDefaultTolerance)
    End Function

    ''' <summary>
    ''' True when obj is an XYZIJKD whose location, direction and thickness lie within ivTolerance of these.
    ''' </summary>
    Public Overloads Function Equals(obj As Object, ivTolerance As Double) As Boolean
        Dim item As XYZIJKD = TryCast(obj, XYZIJKD)
        If item Is Nothing Then Return False
        ' Location and direction reuse their own tolerant Equals with the same tolerance, and
        ' thickness must also be OnTolerance, so all seven values must match within ivTolerance.
        Return _Location.Equals(item.Location, ivTolerance) AndAlso _Direction.Equals(item.Direction, ivTolerance) AndAlso
               torleRex.lib_Math.IsOnTolerance(_Thickness, item.Thickness, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Sub Dispose(ByVal disposing As Boolean)

        ' Check to see if Dispose has already been called.
        If _disposed Then Exit Sub

        ' If disposing equals true, dispose all managed
        ' and unmanaged resources.
        If disposing Then
            ' Dispose managed resources.
            _handle.Dispose()
        End If

        ' Note disposing has been done.
        _disposed = True

    End Sub

    ''' <summary>
    ''' Getter and setter pass the reference itself, with no copy, unlike the constructors.
    ''' </summary>
    Public Property Location() As XYZ
        Get
            Location = _Location
        End Get
        Set(ByVal ivData As XYZ)
            _Location = ivData
        End Set
    End Property

    ''' <summary>
    ''' Returns and stores the IJK instance itself, so edits made through the returned object change
    ''' this direction, and a direction assigned here stays shared with the caller.
    ''' </summary>
    Public Property Direction() As IJK
        Get
            Direction = _Direction
        End Get
        Set(ByVal ivData As IJK)
            _Direction = ivData
        End Set
    End Property

    Public Property Thickness() As System.Double
        Get
            Thickness = _Thickness
        End Get
        Set(ByVal ivData As System.Double)
            _Thickness = ivData
        End Set
    End Property

    ''' <summary>
    ''' X, Y and Z forward to the location object and I, J and K to the direction object; ParseXML
    ''' writes through these.
    ''' </summary>
    Public Property X() As System.Double
        Get
            X = _Location.X
        End Get
        Set(ByVal ivData As System.Double)
            _Location.X = ivData
        End Set
    End Property

    Public Property Y() As System.Double
        Get
            Y = _Location.Y
        End Get
        Set(ByVal ivData As System.Double)
            _Location.Y = ivData
        End Set
    End Property

    Public Property Z() As System.Double
        Get
            Z = _Location.Z
        End Get
        Set(ByVal ivData As System.Double)
            _Location.Z = ivData
        End Set
    End Property

    Public Property I() As System.Double
        Get
            I = _Direction.I
        End Get
        Set(ByVal ivData As System.Double)
            _Direction.I = ivData
        End Set
    End Property

    Public Property J() As System.Double
        Get
            J = _Direction.J
        End Get
        Set(ByVal ivData As System.Double)
            _Direction.J = ivData
        End Set
    End Property

    Public Property K() As System.Double
        Get
            K = _Direction.K
        End Get
        Set(ByVal ivData As System.Double)
            _Direction.K = ivData
        End Set
    End Property

    ''' <summary>
    ''' A second name for Thickness, matching the D element of the XML form.
    ''' </summary>
    Public Property D() As System.Double
        Get
            D = _Thickness
        End Get
        Set(ByVal ivData As System.Double)
            _Thickness = ivData
        End Set
    End Property

    ''' <summary>
    ''' True only when location and direction pass their own IsValid and thickness is not NaN; zero
    ''' or negative thickness is allowed. Because IJK.IsValid rejects a zero vector, Unset and an
    ''' instance built from a zero direction are both invalid.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            If _Location.IsValid Then
                If _Direction.IsValid Then
                    Return System.Double.IsNaN(_Thickness) = False
                End If
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Writes one flat element named after the runtime type, holding Version and then X, Y, Z, I,
    ''' J, K and D, one per line; returns Nothing if anything throws.
    ''' </summary>
    Public Function ToXML(ByVal ivDecimalResolution As Integer) As String
        ToXML = Nothing
        Try
            Dim L As String
            Dim LTitle As String = Me.GetType.Name
            L = "<" & LTitle & ">" & Environment.NewLine
            Dim LField As String
            '---------------------------------------------------Version
            LField = "Version"
            ' Stamps the running application's version. ParseXML reads back only major version 7,
            ' so output from an application with another major version is rejected on reading.
            L &= "<" & LField & ">" & My.Application.Info.Version.ToString & "</" & LField & ">" & Environment.NewLine
            '---------------------------------------------------X
            LField = "X"
            L &= "<" & LField & ">" & FormatNumber(_Location.X, ivDecimalResolution) & "</" & LField & ">" & Environment.NewLine
            '---------------------------------------------------Y
            LField = "Y"
            L &= "<" & LField & ">" & FormatNumber(_Location.Y, ivDecimalResolution) & "</" & LField & ">" & Environment.NewLine
            '---------------------------------------------------Z
            LField = "Z"
            L &= "<" & LField & ">" & FormatNumber(_Location.Z, ivDecimalResolution) & "</" & LField & ">" & Environment.NewLine
            '---------------------------------------------------I
            LField = "I"
            L &= "<" & LField & ">" & FormatNumber(_Direction.I, ivDecimalResolution) & "</" & LField & ">" & Environment.NewLine
            '---------------------------------------------------J
            LField = "J"
            L &= "<" & LField & ">" & FormatNumber(_Direction.J, ivDecimalResolution) & "</" & LField & ">" & Environment.NewLine
            '---------------------------------------------------K
            LField = "K"
            L &= "<" & LField & ">" & FormatNumber(_Direction.K, ivDecimalResolution) & "</" & LField & ">" & Environment.NewLine
            '---------------------------------------------------d
            LField = "D"
            L &= "<" & LField & ">" & FormatNumber(_Thickness, ivDecimalResolution) & "</" & LField & ">" & Environment.NewLine
            '---------------------------------------------------
            L &= "</" & LTitle & ">"
            Return L
        Catch ex As Exception

        End Try
    End Function

    Public Function Point3d() As Rhino.Geometry.Point3d
        Return _Location.Point3d
    End Function

    Public Function Vector3d() As Rhino.Geometry.Vector3d
        Return _Direction.Vector3d
    End Function

    ''' <summary>
    ''' Builds a Rhino plane from the location, with the direction as its normal.
    ''' </summary>
    Public Function Plane() As Rhino.Geometry.Plane
        Return New Rhino.Geometry.Plane(_Location.Point3d, _Direction.Vector3d)
    End Function

    ''' <summary>
    ''' Moves location and direction together by treating them as a line of length 1 that starts at
    ''' the location. The transformed start becomes the new location, and the transformed
    ''' start-to-end vector becomes the new direction. For example, location (1,2,3) and direction
    ''' (0,0,5) translated by (10,0,0) give the line (11,2,3)-(11,2,4), so the location becomes
    ''' (11,2,3) and the direction (0,0,1): the direction's original length is not kept. Thickness
    ''' is not touched.
    ''' </summary>
    Public Sub Transform(ByVal transformation As Rhino.Geometry.Transform)
        Try
            ' Skips the default Transform value and any transform Rhino reports invalid, leaving
            ' everything unchanged.
            If transformation = Nothing OrElse transformation.IsValid = False Then Exit Sub

            Dim L As Rhino.Geometry.Line = Nothing
            ' A zero direction cannot define the line, so the Z axis is used only to carry the
            ' location through the transform, and the direction then stays zero.
            If _Direction.IsZero _
            Then L = New Rhino.Geometry.Line(_Location.Point3d, Rhino.Geometry.Vector3d.ZAxis, 1) _
            Else L = New Rhino.Geometry.Line(_Location.Point3d, Vector3d, 1)

            L.Transform(transformation)
            _Location.X = L.FromX
            _Location.Y = L.FromY
            _Location.Z = L.FromZ
            ' The direction is replaced with a new IJK rather than edited, so an IJK a caller
            ' holds through Direction keeps its old values.
            If _Direction.IsZero = False Then _Direction = New IJK(L.Direction)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' IJK.Unset has NaN components, so IsValid reports False for this value.
    ''' </summary>
    Public Shared ReadOnly Property Unset As XYZIJKD
        Get
            Return New XYZIJKD(XYZ.Unset, IJK.Unset, 0)
        End Get
    End Property

    ''' <summary>
    ''' Z-axis direction at XYZ.Origin with zero thickness, built new at each call.
    ''' </summary>
    Public Shared ReadOnly Property Origin As XYZIJKD
        Get
            Return New XYZIJKD(XYZ.Origin, IJK.ZAxis, 0)
        End Get
    End Property

    ''' <summary>
    ''' Needs exactly seven apostrophe-separated parts in ToString's order; unlike IJK there is no
    ''' comma fallback. For example, "0'0'0'0'0'1'2" gives location (0,0,0), the Z axis and
    ''' thickness 2. Blank input or any unparsable part sets item to Nothing and returns False.
    ''' </summary>
    Public Shared Function TryParse(ByVal ivString As String, ByRef item As XYZIJKD) As Boolean
        Try
            If String.IsNullOrWhiteSpace(ivString) Then GoTo ReturnFalse

            item = New XYZIJKD

            Dim L() As String = ivString.Split(Char.Parse("'"))
            If L Is Nothing OrElse L.Length <> 7 Then GoTo ReturnFalse
            ' The nested properties are passed ByRef, so VB reads each value into a temporary and
            ' writes it back through Location.X and the others after the call.
            If DoubleTryParse(L(0), item.Location.X) = False Then GoTo ReturnFalse   'Punto di InserimentoX
            If DoubleTryParse(L(1), item.Location.Y) = False Then GoTo ReturnFalse   'Punto di InserimentoY
            If DoubleTryParse(L(2), item.Location.Z) = False Then GoTo ReturnFalse   'Punto di InserimentoZ
            If DoubleTryParse(L(3), item.Direction.I) = False Then GoTo ReturnFalse
            If DoubleTryParse(L(4), item.Direction.J) = False Then GoTo ReturnFalse
            If DoubleTryParse(L(5), item.Direction.K) = False Then GoTo ReturnFalse
            If DoubleTryParse(L(6), item.Thickness) = False Then GoTo ReturnFalse

            TryParse = True
            Exit Function

        Catch ex As Exception
        End Try
        ReturnFalse:
        item = Nothing
        TryParse = False
    End Function

    ''' <summary>
    ''' Reads only major version 7 and, like IJK.ParseXML, yields Nothing and False for any other
    ''' version. An element whose text does not parse takes its value from a default-constructed
    ''' instance, so the direction falls back to (1,0,0) and thickness to 0. For example, Version
    ''' 7.0 with only &lt;D&gt;5&lt;/D&gt; gives the X axis and thickness 5.
    ''' </summary>
    Public Shared Function ParseXML(ByVal ivXMLContent As String, ByRef item As XYZIJKD) As Boolean
        Try
            If String.IsNullOrWhiteSpace(ivXMLContent) Then GoTo ReturnFalse

            item = New XYZIJKD
            Dim DirectiveItem As New XYZIJKD

            Dim L As String
            Dim Li As Integer = 0
            L = GetElement(Li, "Version", ivXMLContent)
            Dim Lv As System.Version = Nothing
            If System.Version.TryParse(L, Lv) = False Then GoTo ReturnFalse

            ' Li is reset to 0 before each lookup, so every element is searched from the same
            ' start.
            If Lv.Major = 7 Then
                '7.x.x
                Li = 0
                L = GetElement(Li, "X", ivXMLContent)
                If DoubleTryParse(L, item.X) = False Then item.X = DirectiveItem.X

                Li = 0
                L = GetElement(Li, "Y", ivXMLContent)
                If DoubleTryParse(L, item.Y) = False Then item.Y = DirectiveItem.Y

                Li = 0
                L = GetElement(Li, "Z", ivXMLContent)
                If DoubleTryParse(L, item.Z) = False Then item.Z = DirectiveItem.Z

                Li = 0
                L = GetElement(Li, "I", ivXMLContent)
                If DoubleTryParse(L, item.I) = False Then item.I = DirectiveItem.I

                Li = 0
                L = GetElement(Li, "J", ivXMLContent)
                If DoubleTryParse(L, item.J) = False Then item.J = DirectiveItem.J

                Li = 0
                L = GetElement(Li, "K", ivXMLContent)
                If DoubleTryParse(L, item.K) = False Then item.K = DirectiveItem.K

                Li = 0
                L = GetElement(Li, "D", ivXMLContent)
                If DoubleTryParse(L, item.D) = False Then item.D = DirectiveItem.D

                Return True
            End If
        Catch ex As Exception
        End Try
        ReturnFalse:
        item = Nothing
        ParseXML = False
    End Function

    ''' <summary>
    ''' Gives a non-zero default direction, so unlike a default IJK, a default instance has a
    ''' direction that passes IJK.IsValid. IJK.XAxis builds a new instance at each call, so
    ''' instances never share it.
    ''' </summary>
    Private Sub InitializeMe()
        On Error Resume Next
        _Location = New XYZ
        _Direction = IJK.XAxis
        _Thickness = 0
    End Sub

End Class
