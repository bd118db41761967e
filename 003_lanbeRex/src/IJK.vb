Option Explicit On
Option Strict On
Option Infer Off
Imports System
Imports torleRex.lib_Math
Imports torleRex.lib_Convert
Imports torleRex.lib_XML

Public NotInheritable Class IJK
    Implements IDisposable
    ''' <summary>
    ''' Guards Dispose(Boolean) so the handle is released at most once.
    ''' </summary>
    Private _disposed As Boolean = False
    ''' <summary>
    ''' Wraps a zero handle with ownership set; within this class it is only ever released by
    ''' Dispose.
    ''' </summary>
    Private _handle As Microsoft.Win32.SafeHandles.SafeFileHandle = New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True)
    ''' <summary>
    ''' These initial 1s are overwritten with 0 by InitializeMe in every constructor before any
    ''' argument is applied.
    ''' </summary>
    Private _I As System.Double = 1
    Private _J As System.Double = 1
    Private _K As System.Double = 1

    Sub New()
        Try
            Initializeme
        Catch ex As Exception
            GoTo InitializeReturnNaN
        End Try
        Exit Sub
        InitializeReturnNaN:
        _I = System.Double.NaN
    End Sub

    ''' <summary>
    ''' Copies the three components of item, so the new instance shares no state with it; a Nothing
    ''' item leaves the zero vector from InitializeMe.
    ''' </summary>
    Sub New(ByVal item As IJK)
        Try
            Initializeme
            If item Is Nothing Then Exit Sub
            _I = item.I
            _J = item.J
            _K = item.K
        Catch ex As Exception
            GoTo InitializeReturnNaN
        End Try
        Exit Sub
        InitializeReturnNaN:
        _I = System.Double.NaN
    End Sub

    Sub New(ByVal ivI As System.Double, ByVal ivJ As System.Double, ByVal ivK As System.Double)
        Try
            Initializeme
            _I = ivI
            _J = ivJ
            _K = ivK
        Catch ex As Exception
            GoTo InitializeReturnNaN
        End Try
        Exit Sub
        InitializeReturnNaN:
        _I = System.Double.NaN
    End Sub

    ''' <summary>
    ''' Takes X, Y and Z of the Rhino vector as I, J and K.
    ''' </summary>
    Sub New(ByVal ivVector3d As Rhino.Geometry.Vector3d)
        Try
            Initializeme
            _I = ivVector3d.X
            _J = ivVector3d.Y
            _K = ivVector3d.Z
        Catch ex As Exception
            GoTo InitializeReturnNaN
        End Try
        Exit Sub
        InitializeReturnNaN:
        _I = System.Double.NaN
    End Sub

    Public Overrides Function ToString() As String
        ToString = ToString(cDefaultDecimalResolution)
    End Function

    ''' <summary>
    ''' Joins the three formatted components with apostrophes, the separator TryParse tries first;
    ''' returns Nothing if formatting throws.
    ''' </summary>
    Public Overloads Function ToString(ByVal ivDecimalResolution As Integer) As String
        Try
            Dim L As String = FormatNumber(_I, ivDecimalResolution) & "'"
            L &= FormatNumber(_J, ivDecimalResolution) & "'"
            L &= FormatNumber(_K, ivDecimalResolution)
            ToString = L
            Exit Function
        Catch ex As Exception
        End Try
        ToString = Nothing
    End Function

    ''' <summary>
    ''' Uses cDefaultTolerance, so equality is approximate and checked per component.
    ''' </summary>
    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
        Return Me.Equals(obj, cDefaultTolerance)
    End Function

    ''' <summary>
    ''' True when obj is an IJK whose components lie within ivTolerance of these.
    ''' </summary>
    Public Overloads Function Equals(obj As Object, ivTolerance As Double) As Boolean
        Dim item As IJK = TryCast(obj, IJK)
        If item Is Nothing Then Return False
        ' Each component is compared on its own; the result is True only when all three report
        ' OnTolerance, so any other eToleranceResult on a single axis makes the whole comparison
        ' False.
        Return torleRex.lib_Math.IsOnTolerance(_I, item.I, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance AndAlso
               torleRex.lib_Math.IsOnTolerance(_J, item.J, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance AndAlso
               torleRex.lib_Math.IsOnTolerance(_K, item.K, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance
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

    Public Property I() As System.Double
        Get
            I = _I
        End Get
        Set(ByVal ivData As System.Double)
            _I = ivData
        End Set
    End Property

    Public Property J() As System.Double
        Get
            J = _J
        End Get
        Set(ByVal ivData As System.Double)
            _J = ivData
        End Set
    End Property

    Public Property K() As System.Double
        Get
            K = _K
        End Get
        Set(ByVal ivData As System.Double)
            _K = ivData
        End Set
    End Property

    ''' <summary>
    ''' Computed on a fresh Rhino vector at each call; neither this nor Length is cached.
    ''' </summary>
    Public ReadOnly Property IsUnitVector As Boolean
        Get
            IsUnitVector = Vector3d.IsUnitVector
        End Get
    End Property

    Public ReadOnly Property Length As Double
        Get
            Length = Vector3d.Length
        End Get
    End Property

    ''' <summary>
    ''' Rejects NaN in any component, anything Rhino's Vector3d.IsValid refuses, and the zero
    ''' vector. A default-constructed IJK and Unset are therefore both invalid.
    ''' </summary>
    Function IsValid() As Boolean
        Try
            If System.Double.IsNaN(_I) Then GoTo ReturnFalse
            If System.Double.IsNaN(_J) Then GoTo ReturnFalse
            If System.Double.IsNaN(_K) Then GoTo ReturnFalse

            Dim L As New Rhino.Geometry.Vector3d(_I, _J, _K)
            If L.IsValid = False Then GoTo ReturnFalse
            If L.IsZero = True Then GoTo ReturnFalse
            IsValid = True
            Exit Function
        Catch ex As Exception
        End Try
        ReturnFalse:
        IsValid = False
    End Function

    ''' <summary>
    ''' Edits a Rhino copy and writes it back only when Rhino reports success; on False or an
    ''' exception the components are left unchanged.
    ''' </summary>
    Function Reverse() As Boolean
        Try
            Dim L As Rhino.Geometry.Vector3d = Vector3d()
            If L.Reverse Then
                _I = L.X
                _J = L.Y
                _K = L.Z
                Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Scales to length 1 through a Rhino copy. Rhino refuses to unitize a zero vector, in which
    ''' case False is returned and the components stay as they were.
    ''' </summary>
    Function Unitize() As Boolean
        Try
            Dim L As Rhino.Geometry.Vector3d = Vector3d()
            If L.Unitize Then
                _I = L.X
                _J = L.Y
                _K = L.Z
                Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    Function IsZero() As Boolean
        Return Vector3d.IsZero
    End Function

    ''' <summary>
    ''' Skips the default Transform value and any transform Rhino reports invalid. Otherwise the
    ''' components are transformed as a Rhino vector and copied back, and an exception leaves them
    ''' unchanged.
    ''' </summary>
    Sub Transform(ByVal xform As Rhino.Geometry.Transform)
        Try
            If xform = Nothing OrElse xform.IsValid = False Then Exit Sub
            Dim L As Rhino.Geometry.Vector3d = Vector3d()
            L.Transform(xform)
            _I = L.X
            _J = L.Y
            _K = L.Z
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns Vector3d.Unset only if construction throws.
    ''' </summary>
    Function Vector3d() As Rhino.Geometry.Vector3d
        Try
            Return New Rhino.Geometry.Vector3d(_I, _J, _K)
        Catch ex As Exception
        End Try
        Vector3d = Rhino.Geometry.Vector3d.Unset
    End Function

    Function Point3d() As Rhino.Geometry.Point3d
        Try
            Return New Rhino.Geometry.Point3d(_I, _J, _K)
        Catch ex As Exception
        End Try
        Point3d = Rhino.Geometry.Point3d.Unset
    End Function

    ''' <summary>
    ''' Gives the same values as ToString but separated by commas, which TryParse also accepts.
    ''' </summary>
    Public Function ToCommandLineString(ByVal ivDecimalResolution As Integer) As String
        Try
            Dim Li As String = FormatNumber(_I, ivDecimalResolution)
            Dim Lj As String = FormatNumber(_J, ivDecimalResolution)
            Dim Lk As String = FormatNumber(_K, ivDecimalResolution)

            Return Li & "," & Lj & "," & Lk
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Has NaN components, so IsValid is False for it; each call builds a new instance.
    ''' </summary>
    Public Shared ReadOnly Property Unset As IJK
        Get
            Return New IJK(System.Double.NaN, System.Double.NaN, System.Double.NaN)
        End Get
    End Property

    ''' <summary>
    ''' Each axis property returns a new instance, so a caller can modify it without affecting
    ''' anyone else.
    ''' </summary>
    Public Shared ReadOnly Property XAxis As IJK
        Get
            Return New IJK(1, 0, 0)
        End Get
    End Property

    Public Shared ReadOnly Property YAxis As IJK
        Get
            Return New IJK(0, 1, 0)
        End Get
    End Property

    Public Shared ReadOnly Property ZAxis As IJK
        Get
            Return New IJK(0, 0, 1)
        End Get
    End Property

    ''' <summary>
    ''' Tries the apostrophe form first and falls back to commas only when that split does not give
    ''' exactly three parts. For example, "1'2'3" splits on apostrophes, while "1,2,3" gives one
    ''' apostrophe part and is then split on commas. A null or blank string, or any part failing
    ''' DoubleTryParse, sets item to Nothing and returns False.
    ''' </summary>
    Public Shared Function TryParse(ByVal ivString As String, ByRef item As IJK) As Boolean
        Try
            If String.IsNullOrWhiteSpace(ivString) Then GoTo ReturnFalse

            item = New IJK

            Dim L() As String = ivString.Split(Char.Parse("'"))
            If L Is Nothing OrElse L.Length <> 3 Then
                L = ivString.Split(Char.Parse(","))
                If L Is Nothing OrElse L.Length <> 3 Then GoTo ReturnFalse
            End If

            ' Because item.I is passed ByRef, VB copies the property into a temporary and writes
            ' it back through the setter after the call.
            If DoubleTryParse(L(0), item.I) = False Then GoTo ReturnFalse
            If DoubleTryParse(L(1), item.J) = False Then GoTo ReturnFalse
            If DoubleTryParse(L(2), item.K) = False Then GoTo ReturnFalse
            TryParse = True
            Exit Function
        Catch ex As Exception
        End Try
        ReturnFalse:
        item = Nothing
        TryParse = False
    End Function

    ''' <summary>
    ''' Accepts only content whose Version element has major number 7; an unparsable or other
    ''' version sets item to Nothing and returns False. Within version 7, an I, J or K whose text
    ''' does not parse takes 0 from the default DirectiveItem, so Version 7.1.0 with only
    ''' &lt;K&gt;1&lt;/K&gt; gives (0,0,1).
    ''' </summary>
    Public Shared Function ParseXML(ByVal ivXMLContent As String, ByRef item As IJK) As Boolean
        Try
            Dim DirectiveItem As New IJK
            item = New IJK

            Dim L As String
            Dim Li As Integer = 0
            L = GetElement(Li, "Version", ivXMLContent)
            Dim Lv As System.Version = Nothing
            If System.Version.TryParse(L, Lv) = False Then GoTo ReturnFalse
            ' Li is reset to 0 before each lookup, so every element is searched from the same
            ' start whatever value GetElement may leave in it.
            If Lv.Major = 7 Then
                '7.x.x
                Li = 0
                L = GetElement(Li, "I", ivXMLContent)
                If DoubleTryParse(L, item.I) = False Then item.I = DirectiveItem.I

                Li = 0
                L = GetElement(Li, "J", ivXMLContent)
                If DoubleTryParse(L, item.J) = False Then item.J = DirectiveItem.J

                Li = 0
                L = GetElement(Li, "K", ivXMLContent)
                If DoubleTryParse(L, item.K) = False Then item.K = DirectiveItem.K

                Return True
            End If
        Catch ex As Exception
        End Try
        ReturnFalse:
        item = Nothing
        ParseXML = False
    End Function

    ''' <summary>
    ''' Runs first in every constructor and sets the zero vector; On Error Resume Next keeps any
    ''' failure here from reaching the constructor.
    ''' </summary>
    Private Sub InitializeMe()
        On Error Resume Next
        'Di base non ci sono calcoli da fare, includere qui
        'gli eventuali calcoli da eseguire alla variazione di uno o più parametri
        _I = 0
        _J = 0
        _K = 0
    End Sub

End Class
