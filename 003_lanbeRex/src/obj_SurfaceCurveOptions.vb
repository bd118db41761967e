' Holds a choice of how a surface curve is simplified, with its parameters: no simplification, a
' rebuild to a point count, or a refit to a distance and angle tolerance. It converts this to and
' from a text of four apostrophe-separated fields. The parameterless and four-argument
' constructors first load every field from DefaultProperties through InitializeMe, while the copy
' constructor only copies fields. The minimum tolerance values are read from RhinoDoc.ActiveDoc
' when each instance is created. IsValid checks only the parameters that belong to the chosen
' option.
Imports System.Math
Imports Rhino
Imports Rhino.Geometry
Imports torleRex
Partial Public NotInheritable Class obj_SurfaceCurveOptions : Implements IDisposable
    Private _disposed As Boolean = False
    Private _handle As New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True)
    Private _RebuildPoints_MinValue As Int32 = 3
    ''' <summary>
    ''' Read again for every new instance, so instances made under different document settings can
    ''' carry different minimums.
    ''' </summary>
    Private _RefitTolerance_MinValue As Double = RhinoDoc.ActiveDoc.ModelAbsoluteTolerance
    Private _RefitToleranceAngle_MinValue As Double = RhinoDoc.ActiveDoc.ModelAngleToleranceDegrees
    Public Enum eSurfaceCurveOptions
        Unset
        DoNotSimplify
        Rebuild
        Refit
    End Enum
    Public Sub New()
        Try
            InitializeMe()
            Return
        Catch ex As Exception

        End Try
        ' Reached only if initialization throws, because the Return above skips it otherwise;
        ' leaving the option Unset makes IsValid report False.
        _Option = eSurfaceCurveOptions.Unset
    End Sub
    ''' <summary>
    ''' Does not call InitializeMe, so _default stays Nothing. Passing Nothing leaves the option
    ''' Unset (0) and the numbers at zero, which DefaultProperties relies on.
    ''' </summary>
    Public Sub New(ByVal item As obj_SurfaceCurveOptions)
        Try
            If item Is Nothing = False Then
                With item
                    Me._Option = .Option
                    Me._RebuildPoints = .RebuildPoints
                    Me._RefitTolerance = .RefitTolerance
                    Me._RefitToleranceAngle = .RefitToleranceAngle

                End With
            End If
            Return
        Catch ex As Exception

        End Try
        _Option = eSurfaceCurveOptions.Unset
    End Sub
    Public Sub New(ByVal ivSurfaceCurveOptions As eSurfaceCurveOptions, ivRebuildPoints As Int32, ByVal ivRefitTolerance As Double, ByVal ivRefitToleranceAngle As Double)
        Try
            ' Defaults are loaded first and then overwritten. The arguments are not range-checked,
            ' so callers use IsValid for that.
            InitializeMe()
            With Me
                ._Option = ivSurfaceCurveOptions
                ._RebuildPoints = ivRebuildPoints
                ._RefitTolerance = ivRefitTolerance
                ._RefitToleranceAngle = ivRefitToleranceAngle
            End With
            Return
        Catch ex As Exception

        End Try
        _Option = eSurfaceCurveOptions.Unset
    End Sub
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return Me.Equals(obj, cDefaultTolerance)
    End Function

    ''' <summary>
    ''' True when obj is an obj_SurfaceCurveOptions with the same option and points and its tolerances within ivTolerance.
    ''' </summary>
    Public Overloads Function Equals(obj As Object, ivTolerance As Double) As Boolean
        Dim item As obj_SurfaceCurveOptions = TryCast(obj, obj_SurfaceCurveOptions)
        If item Is Nothing Then Return False
        ' Option and point count must match exactly. The same ivTolerance bounds both the distance
        ' tolerance and the angle in degrees.
        Return _Option = item.[Option] AndAlso _RebuildPoints = item.RebuildPoints AndAlso
               torleRex.lib_Math.IsOnTolerance(_RefitTolerance, item.RefitTolerance, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance AndAlso torleRex.lib_Math.IsOnTolerance(_RefitToleranceAngle, item.RefitToleranceAngle, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance
    End Function

    Public Overrides Function ToString() As String
        Return ToString(cDefaultDecimalResolution)
    End Function

    Public Overloads Function ToString(ByVal ivDecimalResolution As Int32) As String
        Try
            ' The option is written as its integer, for example Refit gives 3. The fields follow
            ' in the order TryParse reads them back.
            ToString = CInt(_Option).ToString & "'"
            ToString &= _RebuildPoints.ToString & "'"
            ToString &= _RefitTolerance.FormatNumber(ivDecimalResolution) & "'"
            ToString &= _RefitToleranceAngle.FormatNumber(ivDecimalResolution)
        Catch ex As Exception
            ' A formatting failure yields Nothing rather than a partial string.
            ToString = Nothing
        End Try
    End Function
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' _disposed is set even when disposing is False. The only resource released is _handle, which
    ''' wraps a zero handle.
    ''' </summary>
    Protected Sub Dispose(ByVal disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                Me._handle.Dispose()
            End If
        End If
        _disposed = True
    End Sub

    ''' <summary>
    ''' These minimums are fixed per instance when it is constructed and cannot be changed.
    ''' </summary>
    Public ReadOnly Property RebuildPoints_MinValue As Int32
        Get
            Return Me._RebuildPoints_MinValue
        End Get
    End Property
    Public ReadOnly Property RefitTolerance_MinValue As Double
        Get
            Return Me._RefitTolerance_MinValue
        End Get
    End Property
    Public ReadOnly Property RefitToleranceAngle_MinValue As Double
        Get
            Return Me._RefitToleranceAngle_MinValue
        End Get
    End Property
    ''' <summary>
    ''' DoNotSimplify is always valid, and the angle is never checked. For example, Rebuild with 2
    ''' points fails against the minimum of 3, while Refit fails when its tolerance is below the
    ''' document's absolute tolerance.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            If Me._Option = eSurfaceCurveOptions.Unset Then
                Return False
            ElseIf Me._Option = eSurfaceCurveOptions.Rebuild Then
                If Me._RebuildPoints < Me._RebuildPoints_MinValue Then Return False
            ElseIf Me._Option = eSurfaceCurveOptions.Refit Then
                If Me._RefitTolerance < Me._RefitTolerance_MinValue Then Return False
            End If
            Return True
        Catch ex As Exception

        End Try
        Return False
    End Function
    Private _Option As eSurfaceCurveOptions
    Public Property [Option]() As eSurfaceCurveOptions
        Get
            Return Me._Option
        End Get
        Set(ByVal value As eSurfaceCurveOptions)
            Me._Option = value
        End Set
    End Property
    Private _RebuildPoints As Int32
    Public Property RebuildPoints() As Int32
        Get
            Return Me._RebuildPoints
        End Get
        Set(ByVal value As Int32)
            Me._RebuildPoints = value
        End Set
    End Property
    Private _RefitTolerance As Double
    Public Property RefitTolerance() As Double
        Get
            Return Me._RefitTolerance
        End Get
        Set(ByVal value As Double)
            Me._RefitTolerance = value
        End Set
    End Property
    Private _RefitToleranceAngle As Double
    Public Property RefitToleranceAngle() As Double
        Get
            Return Me._RefitToleranceAngle
        End Get
        Set(ByVal value As Double)
            Me._RefitToleranceAngle = value
        End Set
    End Property
    ''' <summary>
    ''' Item is replaced by a new defaulted instance before parsing. On any failure it is set to
    ''' Nothing, so a caller never receives a half-filled object.
    ''' </summary>
    Public Shared Function TryParse(ByVal ivString As String, ByRef item As obj_SurfaceCurveOptions) As Boolean
        Try
            If String.IsNullOrWhiteSpace(ivString) Then GoTo ErrorHandler
            item = New obj_SurfaceCurveOptions
            With item
                ' Exactly four fields are required. For example, "2'50'0.01'1" gives Rebuild with
                ' 50 points, whereas three or five fields fall through to ErrorHandler.
                Dim mParts() As String = ivString.Split(Char.Parse("'"))
                If mParts IsNot Nothing Then
                    If mParts.Length = 4 Then
                        ' Passing a property ByRef makes VB copy the parsed value back through the
                        ' setter. Enum.TryParse accepts either a name or a number such as 2.
                        If System.Enum.TryParse(mParts(0), item.Option) = False Then GoTo ErrorHandler
                        If Integer.TryParse(mParts(1), item.RebuildPoints) = False Then GoTo ErrorHandler
                        If torleRex.lib_Math.DoubleTryParse(mParts(2), item.RefitTolerance) = False Then GoTo ErrorHandler
                        If torleRex.lib_Math.DoubleTryParse(mParts(3), item.RefitToleranceAngle) = False Then GoTo ErrorHandler
                        Return True
                    End If
                End If
            End With
        Catch ex As Exception

        End Try
' Reached by GoTo on bad input, or by falling through after an exception or a wrong field count.
ErrorHandler:
        item = Nothing
        Return False
    End Function
    Public Shared Function DefaultProperties() As obj_SurfaceCurveOptions
        ' The copy constructor with Nothing is used because the parameterless constructor calls
        ' InitializeMe, which calls this function again and would recurse without end.
        DefaultProperties = New obj_SurfaceCurveOptions(Nothing)
        With DefaultProperties
            .Option = eSurfaceCurveOptions.DoNotSimplify
            .RebuildPoints = 50
            ' The minimums come from this new instance, so the defaults match the active
            ' document's tolerances.
            .RefitTolerance = ._RefitTolerance_MinValue
            .RefitToleranceAngle = ._RefitToleranceAngle_MinValue
        End With
    End Function
    ''' <summary>
    ''' The defaults snapshot is set only by constructors that run InitializeMe.
    ''' </summary>
    Private _default As obj_SurfaceCurveOptions
    Private Sub InitializeMe()
        ' Each failing line is skipped. If DefaultProperties fails, _default is Nothing and every
        ' following line errors too, leaving Unset and zero values.
        On Error Resume Next
        _default = DefaultProperties()
        _Option = _default.Option
        _RebuildPoints = _default.RebuildPoints
        _RefitTolerance = _default.RefitTolerance
        _RefitToleranceAngle = _default.RefitToleranceAngle
    End Sub
End Class
