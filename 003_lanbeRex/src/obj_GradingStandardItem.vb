' Holds one grading standard: an Id, a user-visible name, an edit flag, a size range from Minimum
' to Maximum in whole or half steps, and the per-size increments of the last dimensions.
' ComputeSizes walks that range and derives each size's dimensions from a base set by applying the
' increments to the size difference. SizeValidate snaps a single size onto the same grid and
' range. ToString and TryParse are inverse forms of one seven-field line separated by "~", whose
' last field holds the increments in their own apostrophe-separated form. Every constructor runs
' InitializeMe first, so fields carry defaults before any copy, and a failure leaves _Id Nothing
' so that IsValid rejects the item.
Imports torleRex

Public NotInheritable Class obj_GradingStandardItem : Implements IDisposable

#Region "Private Fields"
    Private _disposed As Boolean = False
    ''' <summary>
    ''' Owned handle wrapping a zero pointer; it is the one thing Dispose(True) releases.
    ''' </summary>
    Private _handle As Microsoft.Win32.SafeHandles.SafeFileHandle = New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True)
    Private _Id As String
    Private _AllowEdit As Boolean
    Private _UserName As String
    Private _Increments As obj_LastIncrements
    ''' <summary>
    ''' True means sizes run in steps of 0.5, otherwise in whole steps; both SizeValidate and
    ''' ComputeSizes read it.
    ''' </summary>
    Private _HalfSize As Boolean
    Private _Minimum As Double
    Private _Maximum As Double
#End Region

    Sub New()
        Try
            InitializeMe()
            Exit Sub
        Catch ex As Exception
        End Try
        ' Reached after an exception; a Nothing Id makes IsValid return False for this item.
        _Id = Nothing
    End Sub
    ''' <summary>
    ''' Copies another item field by field and gives the copy its own obj_LastIncrements. If the
    ''' source's increments are Nothing or invalid, the 1.0 defaults from InitializeMe stay, and a
    ''' Nothing source yields a default item.
    ''' </summary>
    Sub New(item As obj_GradingStandardItem)
        Try
            InitializeMe()
            If item IsNot Nothing Then
                _AllowEdit = item.AllowEdit
                ' A Nothing Id in the source throws here and ends in the Catch, leaving _Id
                ' Nothing.
                _Id = item.Id.ToString
                _UserName = item.UserName
                If item.Increments IsNot Nothing AndAlso item.Increments.IsValid Then _Increments = New obj_LastIncrements(item.Increments)
                _HalfSize = item.HalfSize
                _Minimum = item.Minimum
                _Maximum = item.Maximum
            End If
            Exit Sub
        Catch ex As Exception
        End Try
        _Id = Nothing
    End Sub
    ''' <summary>
    ''' Builds an item from explicit values and clones the increments rather than sharing them, as
    ''' the copy constructor does; a Nothing ivId throws and the Catch clears _Id.
    ''' </summary>
    Sub New(ivAllowEdit As Boolean, ivId As String, ivUserName As String, ivIncrements As obj_LastIncrements, ivHalfSize As Boolean, ivMinimum As Double, ivMaximum As Double)
        Try
            InitializeMe()
            _AllowEdit = ivAllowEdit '------------ Usually True
            _Id = ivId.ToString
            _UserName = ivUserName
            If ivIncrements IsNot Nothing AndAlso ivIncrements.IsValid Then _Increments = New obj_LastIncrements(ivIncrements)

            _HalfSize = ivHalfSize
            _Minimum = ivMinimum
            _Maximum = ivMaximum
            Exit Sub
        Catch ex As Exception
        End Try
        _Id = Nothing
    End Sub

    Public Overrides Function ToString() As String
        Return ToString(cDefaultDecimalResolution)
    End Function
    ''' <summary>
    ''' Writes the seven "~"-separated fields that TryParse reads back: AllowEdit, lower-case Id,
    ''' UserName, HalfSize, then Minimum and Maximum to one decimal, then the increments to
    ''' ivDecimalResolution decimals. A UserName containing "~" yields more than seven fields, which
    ''' TryParse rejects.
    ''' </summary>
    Public Overloads Function ToString(ivDecimalResolution As Integer) As String
        Try
            Dim iStr As String = _AllowEdit.ToString & "~"
            iStr &= _Id.ToString.ToLower & "~" & _UserName & "~"
            iStr &= _HalfSize.ToString & "~"
            iStr &= lib_Math.FormatNumber(_Minimum, 1) & "~"
            iStr &= lib_Math.FormatNumber(_Maximum, 1) & "~"
            ' The increments put apostrophes between their values, so they stay a single field
            ' here.
            iStr &= _Increments.ToString(ivDecimalResolution)
            Return iStr
        Catch ex As Exception
        End Try
        ' Returned when any step throws, for example when _Increments is Nothing.
        Return Nothing
    End Function
    Overrides Function Equals(obj As Object) As Boolean
        Return Equals(obj, cDefaultTolerance)
    End Function

    ''' <summary>
    ''' True when obj is an obj_GradingStandardItem with the same Id (ignoring case), name and flags and its range and increments within ivTolerance.
    ''' </summary>
    Public Overloads Function Equals(obj As Object, ivTolerance As Double) As Boolean
        Dim item As obj_GradingStandardItem = TryCast(obj, obj_GradingStandardItem)
        If item Is Nothing Then Return False
        Return _AllowEdit = item.AllowEdit AndAlso String.Equals(_Id, item.Id, StringComparison.OrdinalIgnoreCase) AndAlso _UserName = item.UserName AndAlso
               _HalfSize = item.HalfSize AndAlso torleRex.lib_Math.IsOnTolerance(_Minimum, item.Minimum, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance AndAlso torleRex.lib_Math.IsOnTolerance(_Maximum, item.Maximum, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance AndAlso
               _Increments.Equals(item.Increments, ivTolerance)
    End Function

#Region "Destructor"
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Repeated calls do nothing more: the handle is released only when the first call passes
    ''' disposing True, and every call marks the object disposed.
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

    Public Property Id As String
        Get
            Return _Id
        End Get
        Set(value As String)
            _Id = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only from outside; TryParse fills the private field directly.
    ''' </summary>
    Public ReadOnly Property AllowEdit As Boolean
        Get
            Return _AllowEdit
        End Get
    End Property

    Public Property UserName As String
        Get
            Return _UserName
        End Get
        Set(value As String)
            _UserName = value
        End Set
    End Property

    Public Property Increments As obj_LastIncrements
        Get
            Return _Increments
        End Get
        Set(value As obj_LastIncrements)
            _Increments = value
        End Set
    End Property

    Public Property HalfSize As Boolean
        Get
            Return _HalfSize
        End Get
        Set(value As Boolean)
            _HalfSize = value
        End Set
    End Property

    Public Property Minimum As Double
        Get
            Return _Minimum
        End Get
        Set(value As Double)
            _Minimum = value
        End Set
    End Property

    Public Property Maximum As Double
        Get
            Return _Maximum
        End Get
        Set(value As Double)
            _Maximum = value
        End Set
    End Property

    ''' <summary>
    ''' Valid when Id and UserName are non-blank, Minimum does not exceed Maximum and the increments
    ''' pass their own check. A default item fails because InitializeMe leaves UserName empty, and
    ''' any exception, such as Nothing increments, gives False.
    ''' </summary>
    Function IsValid() As Boolean
        Try
            If String.IsNullOrWhiteSpace(_Id) Then Return False
            If String.IsNullOrWhiteSpace(_UserName) Then Return False
            If _Minimum > _Maximum Then Return False
            Return _Increments.IsValid()
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Snaps ivValue onto the size grid, clamps it to Minimum..Maximum and returns -1 if anything
    ''' throws.
    ''' </summary>
    Function SizeValidate(ivValue As Double) As Decimal
        Try
            Dim iVal As String = ivValue.ToString(Globalization.CultureInfo.InvariantCulture) 'the decimal point is "." in every culture
            Dim iDecim As Double
            ' CInt rounds to the nearest whole number and sends halves to the even one, so 6.5
            ' gives 6 and 7.5 gives 8.
            If _HalfSize = False Then iVal = CInt(ivValue).ToString
            If _HalfSize = True Then
                ' For a fractional value the first decimal digit decides: 7.24 gives 7.0, 7.34
                ' gives 7.5 and 7.84 gives 8.0.
                If lib_Math.IsInteger(iVal) = False Then
                    Dim iStrVal As String = iVal.ToString
                    Dim iParts As String() = iStrVal.Split(".")
                    iParts(1) = iParts(1).Substring(0, 1)
                    If iParts(1) <> "0" And iParts(1) <> "5" Then
                        '--- change to .0 or .5
                        Dim Num1 As Integer = CInt(iParts(0).ToString)
                        Dim Num2 As Integer = CInt(iParts(1).ToString)
                        ' Digits 1 and 2 round down, 3 to 7 go to .5, and 8 and 9 round up to the
                        ' next whole size.
                        If Num2 < 3 Then
                            iVal = Num1.ToString + ".0"
                        ElseIf Num2 >= 3 And Num2 <= 7 Then
                            iVal = Num1.ToString + ".5"
                        Else
                            iVal = (Num1 + 1).ToString + ".0"
                        End If
                    End If
                End If
            End If
            ' Val always reads "." as the decimal point, which matches the invariant formatting
            ' above.
            iDecim = Val(iVal)
            ' With the default range of 1 to 50 and whole sizes, 0.4 becomes 1 and 62 becomes 50.
            If iDecim < _Minimum Then iDecim = _Minimum
            If iDecim > _Maximum Then iDecim = _Maximum
            Return New Decimal(iDecim)
        Catch ex As Exception
        End Try
        Return -1.0
    End Function

    ''' <summary>
    ''' Builds one obj_LastDimensions for each size from Minimum to Maximum in steps of 1, or of 0.5
    ''' with HalfSize, so the default range of 1 to 50 yields 50 or 99 candidates. Only candidates
    ''' that pass IsValid(ivTolerance) are added, and Nothing is returned if anything throws, for
    ''' example with Nothing base dimensions or increments.
    ''' </summary>
    Function ComputeSizes(ivBaseDimensions As obj_LastDimensions, ivTolerance As Double) As obj_LastDimensionList
        Try
            Dim iDimProgr As obj_LastDimensions
            Dim iStickLength As Double
            Dim iBottomLength As Double
            Dim iWidth As Double
            Dim iBall As Double
            Dim iWaist As Double
            Dim iInstep As Double
            Dim iMainDim As Double = 1.0
            If _HalfSize Then iMainDim = 0.5
            Dim iDimList As New obj_LastDimensionList
            For I As Double = _Minimum To _Maximum Step iMainDim

                iDimProgr = New obj_LastDimensions
                iDimProgr.Size = I
                ' Each dimension is the base value minus the increment times (base size minus this
                ' size). With base size 40, base stick length 260 and increment 6, size 38 gives
                ' 248 and size 42 gives 272.
                iStickLength = ivBaseDimensions.Size - I
                iStickLength = ivBaseDimensions.StickLength - ((_Increments.StickLength) * (iStickLength))
                ' Sizes far below the base can drive a value negative, so it is clamped to zero.
                If iStickLength < 0.0 Then iStickLength = 0.0
                iDimProgr.StickLength = iStickLength
                iBottomLength = ivBaseDimensions.Size - I
                ' Bottom length is graded with the StickLength increment, since obj_LastIncrements
                ' has no separate value for it.
                iBottomLength = ivBaseDimensions.BottomLength - ((_Increments.StickLength) * (iBottomLength))
                If iBottomLength < 0.0 Then iBottomLength = 0.0
                iDimProgr.BottomLength = iBottomLength

                iWidth = ivBaseDimensions.Size - I
                iWidth = ivBaseDimensions.Width - ((_Increments.Width) * (iWidth))
                If iWidth < 0.0 Then iWidth = 0.0
                iDimProgr.Width = iWidth

                iBall = ivBaseDimensions.Size - I
                iBall = ivBaseDimensions.Ball - ((_Increments.Ball) * (iBall))
                If iBall < 0.0 Then iBall = 0.0
                iDimProgr.Ball = iBall

                iWaist = ivBaseDimensions.Size - I
                iWaist = ivBaseDimensions.Waist - ((_Increments.Waist) * (iWaist))
                If iWaist < 0.0 Then iWaist = 0.0
                iDimProgr.Waist = iWaist

                iInstep = ivBaseDimensions.Size - I
                iInstep = ivBaseDimensions.Instep - ((_Increments.Instep) * (iInstep))
                If iInstep < 0.0 Then iInstep = 0.0
                iDimProgr.Instep = iInstep

                ' Toe and heel are copied unchanged into every size.
                iDimProgr.Toe = ivBaseDimensions.Toe
                iDimProgr.Heel = ivBaseDimensions.Heel

                If iDimProgr.IsValid(ivTolerance) = True Then iDimList.Add(iDimProgr)
            Next

            Return iDimList
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

#End Region

#Region "Shared methods"

    ''' <summary>
    ''' Reads the seven-field line written by ToString. Any failure, including a wrong field count,
    ''' sets item to Nothing and returns False, even if some fields were already filled.
    ''' </summary>
    Public Shared Function TryParse(ivString As String, ByRef item As obj_GradingStandardItem) As Boolean
        Try
            If String.IsNullOrWhiteSpace(ivString) Then GoTo QuitError
            item = New obj_GradingStandardItem
            Dim List As String() = ivString.Split(CChar("~"))
            If List Is Nothing OrElse List.Length <> 7 Then GoTo QuitError

            Dim iGuid As Guid
            ' AllowEdit has no setter, so the private field is parsed into directly.
            If Boolean.TryParse(List(0), item._AllowEdit) = False Then GoTo QuitError
            If Guid.TryParse(List(1), iGuid) = False Then GoTo QuitError
            ' The Id must parse as a Guid and is stored in Guid.ToString's lower-case hyphenated
            ' form.
            item.Id = iGuid.ToString
            item.UserName = List(2)
            ' Visual Basic copies a property passed ByRef in and writes it back after the call
            ' returns.
            If Boolean.TryParse(List(3), item.HalfSize) = False Then GoTo QuitError
            If lib_Math.DoubleTryParse(List(4), item.Minimum) = False Then GoTo QuitError
            If lib_Math.DoubleTryParse(List(5), item.Maximum) = False Then GoTo QuitError
            If obj_LastIncrements.TryParse(List(6), item.Increments) = False Then GoTo QuitError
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
    ''' Defaults are a fresh Guid Id, not editable, an empty name, unit increments, whole sizes and
    ''' a range of 1 to 50.
    ''' </summary>
    Private Sub InitializeMe()
        On Error Resume Next
        _Id = Guid.NewGuid.ToString
        _AllowEdit = False
        _UserName = ""
        _Increments = New obj_LastIncrements
        _HalfSize = False
        _Minimum = 1.0
        _Maximum = 50.0
    End Sub

#End Region

End Class
