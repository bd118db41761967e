' Holds the settings for one grading run: export flags, a ComputeProcedures switch, the target
' file, a decimal separator and eight size, increment and scale codes. It also turns them into a
' single apostrophe-delimited line and back. ToString writes the thirteen fields in a fixed order,
' and TryParse reads them back by position, so the two must change together. IsValid only passes
' when procedures are to be computed and the file exists on disk. The constructors, ToString and
' TryParse all swallow exceptions and fall back to default or Nothing results instead of throwing.
Imports torleRex

Public NotInheritable Class obj_GradingNC
    Implements IDisposable
    Private _disposed As Boolean = False
    ''' <summary>
    ''' A handle wrapping IntPtr.Zero whose only use in this class is to be released once by
    ''' Dispose(disposing).
    ''' </summary>
    Private _handle As New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True)
    Private _ExportCSV As Boolean
    Private _ExportXML As Boolean
    Private _ComputeProcedures As Boolean
    Private _File As IO.FileInfo
    Private _DecimalSeparator As String
    Private _BaseSizeCode As String
    Private _CurrentSizeCode As String
    Private _LengthIncrementCode As String
    Private _WidthIncrementCode As String
    Private _HeightIncrementCode As String
    Private _LengthScaleCode As String
    Private _WidthScaleCode As String
    Private _HeightScaleCode As String

    ''' <summary>
    ''' InitializeMe leaves both export flags and ComputeProcedures False with no file. If it
    ''' throws, the lines after the Try run instead, leaving ComputeProcedures True and File
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        Try
            InitializeMe()
            Exit Sub
        Catch ex As Exception

        End Try
        _ComputeProcedures = True
        _File = Nothing
    End Sub

    ''' <summary>
    ''' Copies every setting from item; a Nothing item gives the same state as the default
    ''' constructor. If anything throws partway, fields already copied stay and ComputeProcedures is
    ''' forced True with File cleared.
    ''' </summary>
    Public Sub New(ByVal item As obj_GradingNC)
        Try
            InitializeMe()
            If item IsNot Nothing Then
                _ExportCSV = item.ExportCSV
                _ExportXML = item.ExportXML
                _ComputeProcedures = item.ComputeProcedures
                ' Builds a new FileInfo from the full path, so the copy does not hold the source's
                ' FileInfo object.
                If item.File IsNot Nothing Then _File = New IO.FileInfo(item.File.FullName)
                _DecimalSeparator = item.DecimalSeparator
                _BaseSizeCode = item.BaseSizeCode
                _CurrentSizeCode = item.CurrentSizeCode
                _LengthIncrementCode = item.LengthIncrementCode
                _WidthIncrementCode = item.WidthIncrementCode
                _HeightIncrementCode = item.HeightIncrementCode
                _LengthScaleCode = item.LengthScaleCode
                _WidthScaleCode = item.WidthScaleCode
                _HeightScaleCode = item.HeightScaleCode
            End If
            Exit Sub
        Catch ex As Exception

        End Try
        _ComputeProcedures = True
        _File = Nothing
    End Sub
    ''' <summary>
    ''' Field order here is the positional contract TryParse relies on: three Booleans, file path,
    ''' separator, then the eight codes.
    ''' </summary>
    Public Overrides Function ToString() As String
        Try
            Dim FileString As String = Nothing
            If _File IsNot Nothing Then FileString = _File.FullName.ToString
            ' For example, CSV on, XML off, procedures on, no file and all codes Nothing gives
            ' "True'False'True''''''''''''": thirteen pieces, with empty text for every Nothing
            ' value.
            Dim out As String = _ExportCSV.ToString & "'"
            out &= _ExportXML.ToString & "'"
            out &= _ComputeProcedures.ToString & "'"
            out &= FileString & "'"
            out &= _DecimalSeparator & "'"
            out &= _BaseSizeCode & "'"
            out &= _CurrentSizeCode & "'"
            out &= _LengthIncrementCode & "'"
            out &= _WidthIncrementCode & "'"
            out &= _HeightIncrementCode & "'"
            out &= _LengthScaleCode & "'"
            out &= _WidthScaleCode & "'"
            out &= _HeightScaleCode
            Return out
        Catch ex As Exception

        End Try
        ' Reached only if building the string throws.
        Return Nothing
    End Function
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' The _disposed flag makes repeated Dispose calls do nothing after the first.
    ''' </summary>
    Protected Sub Dispose(ByVal disposing As Boolean)
        If _disposed Then Return
        If disposing Then
            _handle.Dispose()
        End If
        _disposed = True
    End Sub
    Public Property ExportCSV() As Boolean
        Get
            Return _ExportCSV
        End Get
        Set(ByVal value As Boolean)
            _ExportCSV = value
        End Set
    End Property
    Public Property ExportXML() As Boolean
        Get
            Return _ExportXML
        End Get
        Set(ByVal value As Boolean)
            _ExportXML = value
        End Set
    End Property
    Public Property ComputeProcedures() As Boolean
        Get
            Return _ComputeProcedures
        End Get
        Set(ByVal value As Boolean)
            _ComputeProcedures = value
        End Set
    End Property
    Public Property File() As IO.FileInfo
        Get
            Return _File
        End Get
        Set(ByVal value As IO.FileInfo)
            _File = value
        End Set
    End Property
    Public Property DecimalSeparator() As String
        Get
            Return _DecimalSeparator
        End Get
        Set(ByVal value As String)
            _DecimalSeparator = value
        End Set
    End Property
    Public Property BaseSizeCode() As String
        Get
            Return _BaseSizeCode
        End Get
        Set(ByVal value As String)
            _BaseSizeCode = value
        End Set
    End Property
    Public Property CurrentSizeCode() As String
        Get
            Return _CurrentSizeCode
        End Get
        Set(ByVal value As String)
            _CurrentSizeCode = value
        End Set
    End Property
    Public Property LengthIncrementCode() As String
        Get
            Return _LengthIncrementCode
        End Get
        Set(ByVal value As String)
            _LengthIncrementCode = value
        End Set
    End Property
    Public Property WidthIncrementCode() As String
        Get
            Return _WidthIncrementCode
        End Get
        Set(ByVal value As String)
            _WidthIncrementCode = value
        End Set
    End Property
    Public Property HeightIncrementCode() As String
        Get
            Return _HeightIncrementCode
        End Get
        Set(ByVal value As String)
            _HeightIncrementCode = value
        End Set
    End Property
    Public Property LengthScaleCode() As String
        Get
            Return _LengthScaleCode
        End Get
        Set(ByVal value As String)
            _LengthScaleCode = value
        End Set
    End Property
    Public Property WidthScaleCode() As String
        Get
            Return _WidthScaleCode
        End Get
        Set(ByVal value As String)
            _WidthScaleCode = value
        End Set
    End Property
    Public Property HeightScaleCode() As String
        Get
            Return _HeightScaleCode
        End Get
        Set(ByVal value As String)
            _HeightScaleCode = value
        End Set
    End Property
    ''' <summary>
    ''' A Nothing file or ComputeProcedures False both give False before the disk is checked;
    ''' otherwise the result is FileInfo.Exists at call time.
    ''' </summary>
    Public Function IsValid() As Boolean
        If _ComputeProcedures AndAlso _File IsNot Nothing Then
            Return _File.Exists
        End If
        Return False
    End Function
    ''' <summary>
    ''' Inverse of ToString. Any value containing an apostrophe adds extra pieces, so the line fails
    ''' the count check below.
    ''' </summary>
    Public Shared Function TryParse(ByVal ivString As String, ByRef item As obj_GradingNC) As Boolean
        Try
            If String.IsNullOrWhiteSpace(ivString) Then Exit Try
            item = New obj_GradingNC
            Dim Sz As String() = ivString.Split(Char.Parse("'"))
            ' Exactly thirteen pieces are required, matching the thirteen fields ToString writes.
            If Sz Is Nothing OrElse Not Sz.Length = 13 Then Exit Try
            ' The first three pieces must be Boolean text such as "True" or "False"; anything else
            ' fails the whole parse.
            If Not Boolean.TryParse(Sz(0), item.ExportCSV) Then Exit Try
            If Not Boolean.TryParse(Sz(1), item.ExportXML) Then Exit Try
            If Not Boolean.TryParse(Sz(2), item.ComputeProcedures) Then Exit Try
            ' An empty path piece leaves File Nothing, so a line written with no file reads back
            ' with no file.
            If Sz(3).Length > 0 Then item.File = New IO.FileInfo(Sz(3))
            ' String fields are taken as-is, so a value that was Nothing when written reads back
            ' as an empty string, not Nothing.
            item.DecimalSeparator = Sz(4)
            item.BaseSizeCode = Sz(5)
            item.CurrentSizeCode = Sz(6)
            item.LengthIncrementCode = Sz(7)
            item.WidthIncrementCode = Sz(8)
            item.HeightIncrementCode = Sz(9)
            item.LengthScaleCode = Sz(10)
            item.WidthScaleCode = Sz(11)
            item.HeightScaleCode = Sz(12)
            Return True
        Catch ex As Exception

        End Try
        ' Every failure path, including a blank input, clears item so callers never get a
        ' half-filled object.
        item = Nothing
        Return False
    End Function

    ''' <summary>
    ''' Only the flags and the file are reset; the separator and code strings keep the type default
    ''' Nothing.
    ''' </summary>
    Private Sub InitializeMe()
        On Error Resume Next
        _ExportCSV = False
        _ExportXML = False
        _ComputeProcedures = False
        _File = Nothing
    End Sub
End Class
