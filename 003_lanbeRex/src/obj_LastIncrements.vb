' Holds five per-size increments, for stick length, width, ball, waist and instep, that a grading
' standard applies at each size step. ToString writes them separated by apostrophes and TryParse
' reads that form back, which lets the grading item nest them inside its own "~" line. IsValid
' judges the values by the first non-zero one. A failed constructor sets StickLength to -1 so that
' check fails.
Imports torleRex

Public NotInheritable Class obj_LastIncrements : Implements IDisposable

#Region "Private Fields"
    Private _disposed As Boolean = False
    Private _handle As Microsoft.Win32.SafeHandles.SafeFileHandle = New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True)
    Private _StickLength As Double
    Private _Width As Double
    Private _Ball As Double
    Private _Waist As Double
    Private _Instep As Double
#End Region

    Sub New()
        Try
            InitializeMe()
            Exit Sub
        Catch ex As Exception
        End Try
        ' Reached after an exception; a negative StickLength makes IsValid return False.
        _StickLength = -1.0
    End Sub

    ''' <summary>
    ''' A Nothing source leaves the 1.0 defaults from InitializeMe in place.
    ''' </summary>
    Sub New(item As obj_LastIncrements)
        Try
            InitializeMe()
            If item IsNot Nothing Then
                _StickLength = item.StickLength
                _Width = item.Width
                _Ball = item.Ball
                _Waist = item.Waist
                _Instep = item.Instep
            End If
            Exit Sub
        Catch ex As Exception
        End Try
        _StickLength = -1.0
    End Sub

    Public Overrides Function ToString() As String
        Return ToString(cDefaultDecimalResolution)
    End Function
    ''' <summary>
    ''' Each value is formatted to ivDecimalResolution decimals and joined by apostrophes, giving
    ''' the five fields TryParse expects.
    ''' </summary>
    Public Overloads Function ToString(ivDecimalResolution As Integer) As String
        Try
            Dim iStr As String = lib_Math.FormatNumber(_StickLength, ivDecimalResolution) + "'"
            iStr &= lib_Math.FormatNumber(_Width, ivDecimalResolution) + "'"
            iStr &= lib_Math.FormatNumber(_Ball, ivDecimalResolution) + "'"
            iStr &= lib_Math.FormatNumber(_Waist, ivDecimalResolution) + "'"
            iStr &= lib_Math.FormatNumber(_Instep, ivDecimalResolution)
            Return iStr
        Catch ex As Exception
        End Try
        ' Returned if formatting throws.
        Return Nothing
    End Function
    Overrides Function Equals(obj As Object) As Boolean
        Return Equals(obj, cDefaultTolerance)
    End Function

    ''' <summary>
    ''' True when obj is an obj_LastIncrements whose increments lie within ivTolerance of these.
    ''' </summary>
    Public Overloads Function Equals(obj As Object, ivTolerance As Double) As Boolean
        Dim item As obj_LastIncrements = TryCast(obj, obj_LastIncrements)
        If item Is Nothing Then Return False
        Return torleRex.lib_Math.IsOnTolerance(_StickLength, item.StickLength, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance AndAlso
               torleRex.lib_Math.IsOnTolerance(_Width, item.Width, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance AndAlso
               torleRex.lib_Math.IsOnTolerance(_Ball, item.Ball, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance AndAlso
               torleRex.lib_Math.IsOnTolerance(_Waist, item.Waist, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance AndAlso
               torleRex.lib_Math.IsOnTolerance(_Instep, item.Instep, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance
    End Function

#Region "Destructor"
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The handle is released only when the first call passes disposing True; every call marks the
    ''' object disposed.
    ''' </summary>
    Protected Overloads Sub Dispose(disposing As Boolean)

        If Not Me._disposed Then
            If disposing Then
                Me._handle.Dispose()
            End If
        End If
        _disposed = True
    End Sub
#End Region

#Region "Public Properties"

    Public Property StickLength As Double
        Get
            Return _StickLength
        End Get
        Set(value As Double)
            _StickLength = value
        End Set
    End Property
    Public Property Width As Double
        Get
            Return _Width
        End Get
        Set(value As Double)
            _Width = value
        End Set
    End Property
    Public Property Ball As Double
        Get
            Return _Ball
        End Get
        Set(value As Double)
            _Ball = value
        End Set
    End Property
    Public Property Waist As Double
        Get
            Return _Waist
        End Get
        Set(value As Double)
            _Waist = value
        End Set
    End Property
    Public Property Instep As Double
        Get
            Return _Instep
        End Get
        Set(value As Double)
            _Instep = value
        End Set
    End Property

    ''' <summary>
    ''' Checks the values in order and stops at the first non-zero one: a negative value fails and a
    ''' positive one passes. So (0, 2, -1, 0, 0) is valid because Width decides before Ball is read,
    ''' and all zeros are valid too.
    ''' </summary>
    Function IsValid() As Boolean
        Try
            If _StickLength < 0.0 Then Return False
            If _StickLength > 0.0 Then Return True
            If _Width < 0.0 Then Return False
            If _Width > 0.0 Then Return True
            If _Ball < 0.0 Then Return False
            If _Ball > 0.0 Then Return True
            If _Waist < 0.0 Then Return False
            If _Waist > 0.0 Then Return True
            If _Instep < 0.0 Then Return False
            If _Instep > 0.0 Then Return True
            ' Reached only when all five values are zero.
            Return True
        Catch ex As Exception
        End Try
        ' Returned only if a comparison throws.
        Return False
    End Function

#End Region

#Region "Public shared properties/methods"

    ''' <summary>
    ''' Expects exactly five apostrophe-separated numbers. A bad field or a wrong count sets item to
    ''' Nothing and returns False, even after earlier fields were filled.
    ''' </summary>
    Public Shared Function TryParse(ivString As String, ByRef item As obj_LastIncrements) As Boolean
        Try
            If String.IsNullOrWhiteSpace(ivString) Then GoTo QuitError

            item = New obj_LastIncrements
            Dim List As String() = ivString.Split(CChar("'"))
            If List Is Nothing OrElse List.Length <> 5 Then GoTo QuitError

            ' Each property is passed ByRef and written back after the call, so the item fills as
            ' parsing goes on.
            If Not lib_Math.DoubleTryParse(List(0), item.StickLength) Then GoTo QuitError
            If Not lib_Math.DoubleTryParse(List(1), item.Width) Then GoTo QuitError
            If Not lib_Math.DoubleTryParse(List(2), item.Ball) Then GoTo QuitError
            If Not lib_Math.DoubleTryParse(List(3), item.Waist) Then GoTo QuitError
            If Not lib_Math.DoubleTryParse(List(4), item.Instep) Then GoTo QuitError

            Return True
        Catch ex As Exception
        End Try
QuitError:
        item = Nothing
        Return False
    End Function

#End Region

#Region "Private methods"

    ''' <summary>
    ''' Sets every increment to 1.0, which IsValid accepts.
    ''' </summary>
    Private Sub InitializeMe()
        On Error Resume Next
        _StickLength = 1.0
        _Width = 1.0
        _Ball = 1.0
        _Waist = 1.0
        _Instep = 1.0
    End Sub

#End Region

End Class
