' Holds nine double measurements of a last and gives it fixed starting values, a round trip
' through apostrophe-joined text, comparison within a tolerance and a validity check. ToString
' writes the fields in one fixed order and TryParse reads them back by index in that same order,
' so the two must change together. Equals and IsValid both fall back to a shared tolerance
' constant. A failed construction is reported by a Size of -1 rather than by an exception. The
' only disposable state is a handle created over a zero pointer, which Dispose releases once.
Imports Microsoft.Win32.SafeHandles
Imports torleRex
Partial Public NotInheritable Class obj_LastDimensions
    Implements IDisposable

    ''' <summary>
    ''' Nine measurements of one last, written as text joined by apostrophes.
    ''' </summary>
    Private _disposed As Boolean = False
    ''' <summary>
    ''' Created in both constructors around IntPtr.Zero with ownership set to True, and released
    ''' only through Dispose(True).
    ''' </summary>
    Private _handle As SafeFileHandle

    ''' <summary>
    ''' Starts from the InitializeMe defaults, and no exception escapes because any failure is
    ''' caught and turned into the -1 Size marker.
    ''' </summary>
    Public Sub New()
        _handle = New SafeFileHandle(IntPtr.Zero, True)
        Try
            InitializeMe()
            Exit Sub
        Catch ex As Exception
        End Try
        ' A Size of -1 marks a failed construction; IsValid rejects it because Size must be
        ' positive.
        _Size = -1
    End Sub
    ''' <summary>
    ''' Loads the defaults first, then copies all nine measurements through the source's properties,
    ''' so later changes to item do not reach this object.
    ''' </summary>
    Public Sub New(ByVal item As obj_LastDimensions)
        _handle = New SafeFileHandle(IntPtr.Zero, True)
        Try
            InitializeMe()
            ' A null item leaves the InitializeMe defaults in place.
            If item IsNot Nothing Then
                _Size = item.Size
                _StickLength = item.StickLength
                _BottomLength = item.BottomLength
                _Width = item.Width
                _Ball = item.Ball
                _Waist = item.Waist
                _Instep = item.Instep
                _Toe = item.Toe
                _Heel = item.Heel
            End If
            Exit Sub
        Catch ex As Exception
        End Try
        _Size = -1
    End Sub

    Overrides Function ToString() As String
        ' Twelve decimal places unless a resolution is given.
        Return ToString(cDefaultDecimalResolution)
    End Function
    ''' <summary>
    ''' Returns Nothing instead of throwing if formatting fails, so callers must check the result
    ''' before splitting or storing it. The text holds eight apostrophes, one after each field from
    ''' Size through Toe.
    ''' </summary>
    Overloads Function ToString(ByVal ivDecimalResolution As Integer) As String
        Try
            ' The field order here must match the indices read in TryParse. Heel has no trailing
            ' apostrophe, so nine fields split into exactly nine pieces.
            Dim lvString As String = lib_Math.FormatNumber(_Size, ivDecimalResolution) & "'"
            lvString &= lib_Math.FormatNumber(_StickLength, ivDecimalResolution) & "'"
            lvString &= lib_Math.FormatNumber(_BottomLength, ivDecimalResolution) & "'"
            lvString &= lib_Math.FormatNumber(_Width, ivDecimalResolution) & "'"
            lvString &= lib_Math.FormatNumber(_Ball, ivDecimalResolution) & "'"
            lvString &= lib_Math.FormatNumber(_Waist, ivDecimalResolution) & "'"
            lvString &= lib_Math.FormatNumber(_Instep, ivDecimalResolution) & "'"
            lvString &= lib_Math.FormatNumber(_Toe, ivDecimalResolution) & "'"
            lvString &= lib_Math.FormatNumber(_Heel, ivDecimalResolution)
            Return lvString
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
    Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Compares with a tolerance of 0.001.
        Return [Equals](obj, cDefaultTolerance)
    End Function

    ''' <summary>
    ''' True when obj is an obj_LastDimensions whose measurements lie within ivTolerance of these.
    ''' </summary>
    Public Overloads Function Equals(obj As Object, ivTolerance As Double) As Boolean
        ' Any obj that is not this type, including Nothing, fails the cast and yields False.
        Dim item As obj_LastDimensions = TryCast(obj, obj_LastDimensions)
        If item Is Nothing Then Return False
        ' All nine fields must come back OnTolerance. AndAlso stops at the first field that does
        ' not, so a Size that differs by more than ivTolerance returns False without checking the
        ' other eight.
        Return torleRex.lib_Math.IsOnTolerance(_Size, item.Size, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance AndAlso
               torleRex.lib_Math.IsOnTolerance(_StickLength, item.StickLength, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance AndAlso
               torleRex.lib_Math.IsOnTolerance(_BottomLength, item.BottomLength, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance AndAlso
               torleRex.lib_Math.IsOnTolerance(_Width, item.Width, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance AndAlso
               torleRex.lib_Math.IsOnTolerance(_Ball, item.Ball, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance AndAlso
               torleRex.lib_Math.IsOnTolerance(_Waist, item.Waist, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance AndAlso
               torleRex.lib_Math.IsOnTolerance(_Instep, item.Instep, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance AndAlso
               torleRex.lib_Math.IsOnTolerance(_Toe, item.Toe, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance AndAlso
               torleRex.lib_Math.IsOnTolerance(_Heel, item.Heel, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance
    End Function

    ''' <summary>
    ''' Runs the disposing path and then suppresses finalization, since the handle has already been
    ''' released.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Sub Dispose(ByVal disposing As Boolean)
        ' The flag makes repeated Dispose calls harmless, so the handle is disposed at most once.
        If _disposed Then Exit Sub
        If disposing Then
            _handle.Dispose()
        End If
        _disposed = True
    End Sub

#Region "Public Members"
    '*********************************************************
    'Data
    Public Property Size() As Double
        Get
            Return _Size
        End Get
        Set(Value As Double)
            _Size = Value
        End Set
    End Property
    Public Property StickLength() As Double
        Get
            Return _StickLength
        End Get
        Set(Value As Double)
            _StickLength = Value
        End Set
    End Property
    Public Property BottomLength() As Double
        Get
            Return _BottomLength
        End Get
        Set(Value As Double)
            _BottomLength = Value
        End Set
    End Property
    Public Property Width() As Double
        Get
            Return _Width
        End Get
        Set(Value As Double)
            _Width = Value
        End Set
    End Property
    Public Property Ball() As Double
        Get
            Return _Ball
        End Get
        Set(Value As Double)
            _Ball = Value
        End Set
    End Property
    Public Property Waist() As Double
        Get
            Return _Waist
        End Get
        Set(Value As Double)
            _Waist = Value
        End Set
    End Property
    Public Property Instep() As Double
        Get
            Return _Instep
        End Get
        Set(Value As Double)
            _Instep = Value
        End Set
    End Property
    Public Property Toe() As Double
        Get
            Return _Toe
        End Get
        Set(Value As Double)
            _Toe = Value
        End Set
    End Property
    Public Property Heel() As Double
        Get
            Return _Heel
        End Get
        Set(Value As Double)
            _Heel = Value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same default tolerance as the one-argument Equals.
    ''' </summary>
    Public Overloads Function IsValid() As Boolean
        Return IsValid(cDefaultTolerance)
    End Function
    ''' <summary>
    ''' With the defaults, Size 45 is positive and the smallest checked field is Width at 100, so a
    ''' fresh object passes for any ivTolerance below 100. Setting Waist to 0, or the -1 Size from a
    ''' failed constructor, returns False. Any exception also yields False.
    ''' </summary>
    Public Overloads Function IsValid(ByVal ivTolerance As Double) As Boolean
        Try
            ' Size only has to be positive, while the other fields must exceed ivTolerance. Toe
            ' and Heel are not checked, so their zero defaults pass.
            If _Size <= 0 Then Exit Try
            If _StickLength <= ivTolerance Then Exit Try
            If _BottomLength <= ivTolerance Then Exit Try
            If _Width <= ivTolerance Then Exit Try
            If _Ball <= ivTolerance Then Exit Try
            If _Waist <= ivTolerance Then Exit Try
            If _Instep <= ivTolerance Then Exit Try
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Does not call IsValid, so a True result means only that nine numbers were read, and the
    ''' values may still fail the range checks.
    ''' </summary>
    Overloads Shared Function TryParse(ByVal ivString As String, ByRef item As obj_LastDimensions) As Boolean
        Try
            If String.IsNullOrWhiteSpace(ivString) Then Exit Try
            ' item is created before any check, and every failure path resets it to Nothing.
            item = New obj_LastDimensions
            ' Char.Parse turns the one-character string into the apostrophe delimiter. Empty
            ' pieces from adjacent apostrophes still count toward the nine and then fail in
            ' DoubleTryParse.
            Dim bits() As String = ivString.Split(Char.Parse("'"))
            ' Exactly nine pieces are needed, so a missing field or a trailing apostrophe fails.
            ' Example: 45'300'300'100'250'300'400'0'0.
            If bits Is Nothing OrElse bits.Length <> 9 Then Exit Try
            '*********************************************************
            'Size
            If lib_Math.DoubleTryParse(bits(0), item.Size) = False Then Exit Try
            'StickLength
            If lib_Math.DoubleTryParse(bits(1), item.StickLength) = False Then Exit Try
            'BottomLength
            If lib_Math.DoubleTryParse(bits(2), item.BottomLength) = False Then Exit Try
            'Width
            If lib_Math.DoubleTryParse(bits(3), item.Width) = False Then Exit Try
            'Ball
            If lib_Math.DoubleTryParse(bits(4), item.Ball) = False Then Exit Try
            'Waist
            If lib_Math.DoubleTryParse(bits(5), item.Waist) = False Then Exit Try
            'Instep
            If lib_Math.DoubleTryParse(bits(6), item.Instep) = False Then Exit Try
            'Toe
            If lib_Math.DoubleTryParse(bits(7), item.Toe) = False Then Exit Try
            'Heel
            If lib_Math.DoubleTryParse(bits(8), item.Heel) = False Then Exit Try

            ' Reached only when all nine pieces parsed. Each property passed ByRef above is
            ' written back through its setter once DoubleTryParse returns, which is how the fields
            ' get filled.
            Return True
        Catch ex As Exception
        End Try
        ' Every early exit ends here, including null or whitespace input where item was never
        ' created, so callers never receive a partly filled object and any value they passed in is
        ' overwritten.
        item = Nothing
        Return False
    End Function
#End Region

#Region "Private Members"
    '*********************************************************
    Private _Size As Double
    ''' <summary>
    ''' Together with _Size above and down to _Heel, these fields back the properties one to one and
    ''' are read directly by ToString, Equals and IsValid.
    ''' </summary>
    Private _StickLength As Double
    Private _BottomLength As Double
    Private _Width As Double
    Private _Ball As Double
    Private _Waist As Double
    Private _Instep As Double
    Private _Toe As Double
    Private _Heel As Double

    ''' <summary>
    ''' Sets the values both constructors start from. On Error Resume Next means an error in one
    ''' assignment would not stop the rest. With these values IsValid passes under its default
    ''' tolerance as long as that tolerance is below 100.
    ''' </summary>
    Private Sub InitializeMe()
        On Error Resume Next
        '*********************************************************
        _Size = 45.0
        _StickLength = 300
        _BottomLength = 300
        _Width = 100
        _Ball = 250
        _Waist = 300
        _Instep = 400
        _Toe = 0
        _Heel = 0
    End Sub
#End Region
End Class
