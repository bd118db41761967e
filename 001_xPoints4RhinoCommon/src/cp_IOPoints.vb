' Holds, checks and stores one set of options for an import and export command: how a text file is
' read (format, header and delimiter markers, ignored lines, column or explicit value mappings,
' units, decimal separator, direction encoding, angle type), the translation, rotation and
' tolerance, and the export choices (output object, hair size, spacing method, layer names). The
' values move between three places. My.Settings holds the saved user values, read and checked by
' InitializeMe and written by SaveSettings. The declared setting defaults are read by
' DefaultProperties, and an XML text form is written by ToXML and read by ParseXML. Each loading
' path checks every value and swaps a failing or Unset one for the matching default, and IsValid
' uses the same rules to say whether an instance is complete. CommandOptions runs last in both
' constructors and builds the localized choice lists for the enum options.
Imports System.Collections.Specialized
Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Win32.SafeHandles
Imports Rhino

Imports Rhino.DocObjects
Imports Rhino.Geometry
Imports Rhino.UI

Imports torleRex.lib_Convert
Imports torleRex.lib_Math
Imports torleRex.lib_XML

Imports lanbeRex

''' <summary>
''' Use New() to get the user's saved options, New(item) to copy another instance, DefaultProperties
''' for the declared defaults only, and ParseXML to restore from text. IDisposable only releases the
''' internal file handle; the geometry lists are not touched by Dispose.
''' </summary>
Public Class cp_IOPoints : Implements IDisposable

    ' Public Enumerations

    Public Enum eAngleType
        ''' <summary>
        ''' In every enum of this class, Unset = 0 is the value a new field starts with and means no
        ''' choice was made. IsValid rejects it, the loaders replace it with the default, and
        ''' CommandOptions leaves it out of the choice lists.
        ''' </summary>
        Unset = 0
        Radians = 1
        Degrees = 2
    End Enum

    Public Enum eCoordinatesMethod
        ''' <summary>
        ''' A value of ByChord or Uniform is required. Only Uniform also needs
        ''' DistanceBetweenCoordinates to be at least RhinoMath.Epsilon.
        ''' </summary>
        Unset = 0
        ByChord = 1
        Uniform = 2
    End Enum

    Public Enum eDataFormat
        ''' <summary>
        ''' Explicit is paired with the seven ExplicitValues strings and Columns with the seven
        ''' ColumnValues integers plus a nonzero ASCIIColumnSplitter. IsValid checks only the list
        ''' that belongs to the chosen format.
        ''' </summary>
        Unset = 0
        Explicit = 1
        Columns = 2
    End Enum

    Public Enum eOutputObject
        Unset = 0
        Polyline = 1
        Lines = 2
        Points = 3
        Curve = 4
    End Enum


    Public Enum eUnitsDirection
        ''' <summary>
        ''' With IJK the AngleType may stay Unset. EulerAngles and TaitBryan both require a Radians
        ''' or Degrees angle type in IsValid and in every loader.
        ''' </summary>
        Unset = 0
        IJK = 1
        EulerAngles = 2
        TaitBryan = 3
    End Enum


    ' Private Variables

    Private _disposed As Boolean = False
    ''' <summary>
    ''' Created around a zero pointer with ownership set to True, and released only through
    ''' Dispose(True).
    ''' </summary>
    Private _handle As SafeFileHandle = New SafeFileHandle(IntPtr.Zero, True)

    'COMMAND OPTIONS With KEYWORDS

    Private _Format_Values() As LocalizeStringPair
    ''' <summary>
    ''' These arrays are filled by CommandOptions from the enum names, skipping Unset. They are
    ''' exposed read-only through the matching *_Values properties for building command option
    ''' lists.
    ''' </summary>
    Private _UnitsCoordinates_Values() As LocalizeStringPair
    Private _UnitsDirection_Values() As LocalizeStringPair
    Private _AngleType_Values() As LocalizeStringPair
    Private _OutputObject_Values() As LocalizeStringPair
    Private _CoordinatesMethod_Values() As LocalizeStringPair

    ''' <summary>
    ''' Set only by InitializeMe, so it stays Nothing in instances made by the copy constructor or
    ''' DefaultProperties. InitializeMe's fallbacks read from it, and its lists become this
    ''' instance's lists rather than separate ones.
    ''' </summary>
    Private _default As cp_IOPoints

    'IMPORT

    Private _File As FileInfo
    ''' <summary>
    ''' Holds RhinoObject references. The copy constructor shares these references and does not
    ''' duplicate the objects.
    ''' </summary>
    Private _Objects As List(Of RhinoObject) 'arbitrary curve (line, polyline, arc, circle, ...) reference

    ''' <summary>
    ''' Unlike the RhinoObject lists, this list is copied item by item with Duplicate in the copy
    ''' constructor, so a copy does not share geometry with its source.
    ''' </summary>
    Private _CoordinateObjs As List(Of GeometryBase)
    Private _NormalObjs As List(Of RhinoObject)
    Private _ThicknessObjs As List(Of RhinoObject)
    ''' <summary>
    ''' Breps are duplicated on copy in the same way as CoordinateObjs.
    ''' </summary>
    Private _MagnetObjs As List(Of Brep)

    ''' <summary>
    ''' Selects which of the two mapping lists (ExplicitValues or ColumnValues) IsValid requires to
    ''' hold seven entries.
    ''' </summary>
    Private _Format As eDataFormat
    Private _HeaderEnd As String                    '   header end
    Private _GeometryBreak As String                '   geo to data break
    Private _LinesToIgnore As StringCollection      '   ignore lines with...
    Private _StartDelimiter As String               '   start line with...
    Private _EndDelimiter As String                 '   end line with...

    ''' <summary>
    ''' Must be non-Nothing and pass its own IsValid for this instance to be valid. InitializeMe
    ''' also replaces it when it is empty.
    ''' </summary>
    Private _Content As obj_ContentList

    Private _UnitsCoordinates As UnitSystem
    Private _DecimalSeparator As String

    Private _UnitsDirection As eUnitsDirection
    ''' <summary>
    ''' Stored and saved as an integer; negative values are replaced by the default. It is kept
    ''' apart from the ivDecimalResolution argument that SaveSettings and ToXML use to format
    ''' numbers.
    ''' </summary>
    Private _DecimalResolution As Integer
    Private _AngleType As eAngleType

    ''' <summary>
    ''' Seven strings in Explicit format. ParseXML pads a shorter list with empty strings, and
    ''' InitializeMe replaces any list whose count is not seven.
    ''' </summary>
    Private _ExplicitValues As List(Of String)

    ''' <summary>
    ''' Seven integers in Columns format. ParseXML pads a shorter list with zeros, and InitializeMe
    ''' replaces any list whose count is not seven.
    ''' </summary>
    Private _ColumnValues As List(Of Integer)
    ''' <summary>
    ''' A single byte value; 0 counts as unset. IsValid rejects it in Columns format, and ParseXML
    ''' and InitializeMe replace it.
    ''' </summary>
    Private _ASCIIColumnSplitter As Byte

    ''' <summary>
    ''' Saved as text through XYZ.ToString or XYZ.ToXML. The loaders accept it only when it parses
    ''' and IsValid on it passes.
    ''' </summary>
    Private _Transladation As XYZ
    Private _Rotation3D As XYZ

    ''' <summary>
    ''' Must be at least RhinoMath.Epsilon for IsValid. DefaultProperties falls back to
    ''' MyPlugin.Tolerance when the declared default is smaller.
    ''' </summary>
    Private _Tolerance As Double

    ''' <summary>
    ''' Layer names may be empty; a non-empty name is kept only if Layer.IsValidName accepts it,
    ''' otherwise the loaders use the default name.
    ''' </summary>
    Private _LayerNormals As String
    Private _LayerThickness As String

    'EXPORT

    Private _OutputObject As eOutputObject

    ''' <summary>
    ''' Must be at least RhinoMath.Epsilon, with the same MyPlugin.Tolerance fallback in
    ''' DefaultProperties as Tolerance.
    ''' </summary>
    Private _HairSize As Double
    Private _CoordinatesMethod As eCoordinatesMethod
    ''' <summary>
    ''' Checked only when CoordinatesMethod is Uniform. It is still loaded and replaced when too
    ''' small, whatever the method.
    ''' </summary>
    Private _DistanceBetweenCoordinates As Double

    ''' <summary>
    ''' Follows the same rule as the other layer names: empty is allowed, and a non-empty name must
    ''' pass Layer.IsValidName.
    ''' </summary>
    Private _LayerMagnet As String


    'Constructors

    Public Sub New()
        ' On a failure anywhere in loading, Format is set back to Unset, which makes IsValid
        ' return False for this instance.
        Try
            InitializeMe()
        Catch ex As Exception
            _Format = eDataFormat.Unset
        End Try
    End Sub

    ''' <summary>
    ''' Passing Nothing skips every field copy and only builds the choice lists. DefaultProperties
    ''' depends on this to get an instance without reading the saved user settings.
    ''' </summary>
    Public Sub New(item As cp_IOPoints)
        Try
            If item IsNot Nothing Then
                If item.File IsNot Nothing Then
                    _File = New FileInfo(item.File.FullName)
                End If

                ' Each list is rebuilt even when the source list is Nothing, so a copy never holds
                ' a Nothing list for these members.
                _Objects = New List(Of RhinoObject)
                If item.Objects IsNot Nothing Then
                    If item.Objects.Count >= 0 Then
                        _Objects.AddRange(item.Objects)
                    End If
                End If

                ' Duplicate gives each GeometryBase its own copy, so changing a copy's geometry
                ' does not change the source instance.
                _CoordinateObjs = New List(Of GeometryBase)
                If item.CoordinateObjs IsNot Nothing Then
                    If item.CoordinateObjs.Count >= 0 Then
                        For i As Integer = 0 To item.CoordinateObjs.Count - 1
                            _CoordinateObjs.Add(item.CoordinateObjs(i).Duplicate)
                        Next
                    End If
                End If

                ' Normal and thickness objects are RhinoObject references and are added as they
                ' are, so both instances point to the same document objects.
                _NormalObjs = New List(Of RhinoObject)
                If item.NormalObjs IsNot Nothing Then
                    If item.NormalObjs.Count >= 0 Then
                        For i As Integer = 0 To item.NormalObjs.Count - 1
                            _NormalObjs.Add(item.NormalObjs(i))
                        Next
                    End If
                End If

                _ThicknessObjs = New List(Of RhinoObject)
                If item.ThicknessObjs IsNot Nothing Then
                    If item.ThicknessObjs.Count >= 0 Then
                        For i As Integer = 0 To item.ThicknessObjs.Count - 1
                            _ThicknessObjs.Add(item.ThicknessObjs(i))
                        Next
                    End If
                End If

                ' Breps are duplicated like CoordinateObjs.
                _MagnetObjs = New List(Of Brep)
                If item.MagnetObjs IsNot Nothing Then
                    If item.MagnetObjs.Count >= 0 Then
                        For i As Integer = 0 To item.MagnetObjs.Count - 1
                            _MagnetObjs.Add(item.MagnetObjs(i).Duplicate)
                        Next
                    End If
                End If


                _Format = item.Format
                _HeaderEnd = item.HeaderEnd
                _GeometryBreak = item.GeometryBreak

                ' Copied through ToStringList into a new StringCollection, so later edits to
                ' either instance's collection do not reach the other.
                _LinesToIgnore = New StringCollection
                If item.LinesToIgnore IsNot Nothing Then
                    If item.LinesToIgnore.Count > 0 Then
                        Dim _Items As List(Of String) = ToStringList(item.LinesToIgnore)
                        _LinesToIgnore.AddRange(_Items.ToArray)
                    End If
                End If

                _StartDelimiter = item.StartDelimiter
                _EndDelimiter = item.EndDelimiter

                ' Starts as an empty list and is rebuilt from the source through the
                ' obj_ContentList constructor only when the source has entries.
                _Content = New obj_ContentList
                If item.Content IsNot Nothing Then
                    If item.Content.Count > 0 Then
                        _Content = New obj_ContentList(item.Content)
                    End If
                End If

                _UnitsCoordinates = item.UnitsCoordinates
                _DecimalSeparator = item.DecimalSeparator

                _UnitsDirection = item.UnitsDirection
                _AngleType = item.AngleType
                _DecimalResolution = item.DecimalResolution

                _ExplicitValues = New List(Of String)
                If item.ExplicitValues IsNot Nothing Then
                    If item.ExplicitValues.Count > 0 Then
                        _ExplicitValues.AddRange(item.ExplicitValues)
                    End If
                End If

                _ColumnValues = New List(Of Integer)
                If item.ColumnValues IsNot Nothing Then
                    If item.ColumnValues.Count > 0 Then
                        _ColumnValues.AddRange(item.ColumnValues)
                    End If
                End If

                _ASCIIColumnSplitter = item.ASCIIColumnSplitter

                ' Wrapped in new XYZ objects built from the source values rather than assigned
                ' directly.
                _Transladation = New XYZ(item.Transladation)
                _Rotation3D = New XYZ(item.Rotation3D)
                _Tolerance = item.Tolerance

                _LayerNormals = item.LayerNormals
                _LayerThickness = item.LayerThickness


                _OutputObject = item.OutputObject
                _HairSize = item.HairSize
                _CoordinatesMethod = item.CoordinatesMethod
                _DistanceBetweenCoordinates = item.DistanceBetweenCoordinates

                _LayerMagnet = item.LayerMagnet

            End If

            ' Runs whether or not item was Nothing, so the *_Values arrays are always rebuilt for
            ' this instance.
            CommandOptions()
        Catch ex As Exception
            ' Any exception during the copy leaves Format Unset, so the partly copied instance
            ' fails IsValid.
            _Format = eDataFormat.Unset
        End Try
    End Sub

    ''' <summary>
    ''' Standard dispose pattern: the flag makes repeated calls do nothing after the first, and
    ''' SuppressFinalize stops the runtime from finalizing an already cleaned object.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Managed resources, here only the file handle, are released only when disposing is True,
    ''' meaning the call came from Dispose().
    ''' </summary>
    Protected Sub Dispose(disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                _handle.Dispose()
            End If

            _disposed = True
        End If
    End Sub

    ''' <summary>
    ''' All six *_Values properties return the arrays that CommandOptions filled. They are the same
    ''' arrays, not copies, so callers can change their items.
    ''' </summary>
    Public ReadOnly Property Format_Values As LocalizeStringPair()
        Get
            Return _Format_Values
        End Get
    End Property

    Public ReadOnly Property UnitsCoordinates_Values As LocalizeStringPair()
        Get
            Return _UnitsCoordinates_Values
        End Get
    End Property


    Public ReadOnly Property UnitsDirection_Values As LocalizeStringPair()
        Get
            Return _UnitsDirection_Values
        End Get
    End Property

    Public ReadOnly Property AngleType_Values As LocalizeStringPair()
        Get
            Return _AngleType_Values
        End Get
    End Property

    Public ReadOnly Property OutputObject_Values As LocalizeStringPair()
        Get
            Return _OutputObject_Values
        End Get
    End Property

    Public ReadOnly Property CoordinatesMethod_Values As LocalizeStringPair()
        Get
            Return _CoordinatesMethod_Values
        End Get
    End Property

    'IMPORT

    Public Property File As FileInfo
        Get
            Return _File
        End Get
        Set(value As FileInfo)
            _File = value
        End Set
    End Property


    ''' <summary>
    ''' The setter stores the given list reference, so the caller and this instance share it; the
    ''' same holds for the other list properties.
    ''' </summary>
    Public Property Objects As List(Of RhinoObject) 'arbitrary curve (line, polyline, arc, circle, ...) reference
        Get
            Return _Objects
        End Get
        Set(value As List(Of RhinoObject)) 'arbitrary curve (line, polyline, arc, circle, ...) reference
            _Objects = value
        End Set
    End Property


    Public Property CoordinateObjs() As List(Of GeometryBase)
        Get
            Return _CoordinateObjs
        End Get
        Set(value As List(Of GeometryBase))
            _CoordinateObjs = value
        End Set
    End Property

    Public Property NormalObjs As List(Of RhinoObject)
        Get
            Return _NormalObjs
        End Get
        Set(value As List(Of RhinoObject))
            _NormalObjs = value
        End Set
    End Property

    Public Property ThicknessObjs As List(Of RhinoObject)
        Get
            Return _ThicknessObjs
        End Get
        Set(value As List(Of RhinoObject))
            _ThicknessObjs = value
        End Set
    End Property

    Public Property MagnetObjs As List(Of Brep)
        Get
            Return _MagnetObjs
        End Get
        Set(value As List(Of Brep))
            _MagnetObjs = value
        End Set
    End Property

    ''' <summary>
    ''' The property setters do no checking. Unset or out-of-range values are caught only later, by
    ''' IsValid or by the loaders.
    ''' </summary>
    Public Property Format As eDataFormat
        Get
            Return _Format
        End Get
        Set(value As eDataFormat)
            _Format = value
        End Set
    End Property

    Public Property HeaderEnd As String
        Get
            Return _HeaderEnd
        End Get
        Set(value As String)
            _HeaderEnd = value
        End Set
    End Property


    Public Property GeometryBreak As String
        Get
            Return _GeometryBreak
        End Get
        Set(value As String)
            _GeometryBreak = value
        End Set
    End Property


    Public Property LinesToIgnore As StringCollection
        Get
            Return _LinesToIgnore
        End Get
        Set(value As StringCollection)
            _LinesToIgnore = value
        End Set
    End Property


    Public Property StartDelimiter As String
        Get
            Return _StartDelimiter
        End Get
        Set(value As String)
            _StartDelimiter = value
        End Set
    End Property

    Public Property EndDelimiter As String
        Get
            Return _EndDelimiter
        End Get
        Set(value As String)
            _EndDelimiter = value
        End Set
    End Property


    Public Property Content As obj_ContentList
        Get
            Return _Content
        End Get
        Set(value As obj_ContentList)
            _Content = value
        End Set
    End Property

    Public Property UnitsCoordinates As UnitSystem
        Get
            Return _UnitsCoordinates
        End Get
        Set(value As UnitSystem)
            _UnitsCoordinates = value
        End Set
    End Property

    Public Property DecimalSeparator As String
        Get
            Return _DecimalSeparator
        End Get
        Set(value As String)
            _DecimalSeparator = value
        End Set
    End Property

    Public Property UnitsDirection As eUnitsDirection
        Get
            Return _UnitsDirection
        End Get
        Set(value As eUnitsDirection)
            _UnitsDirection = value
        End Set
    End Property

    Public Property DecimalResolution As Integer
        Get
            Return _DecimalResolution
        End Get
        Set(value As Integer)
            _DecimalResolution = value
        End Set
    End Property

    Public Property AngleType As eAngleType
        Get
            Return _AngleType
        End Get
        Set(value As eAngleType)
            _AngleType = value
        End Set
    End Property

    Public Property ExplicitValues As List(Of String)
        Get
            Return _ExplicitValues
        End Get
        Set(value As List(Of String))
            _ExplicitValues = value
        End Set
    End Property

    Public Property ColumnValues As List(Of Integer)
        Get
            Return _ColumnValues
        End Get
        Set(value As List(Of Integer))
            _ColumnValues = value
        End Set
    End Property

    Public Property ASCIIColumnSplitter As Byte
        Get
            Return _ASCIIColumnSplitter
        End Get
        Set(value As Byte)
            _ASCIIColumnSplitter = value
        End Set
    End Property

    Public Property Transladation As XYZ
        Get
            Return _Transladation
        End Get
        Set(value As XYZ)
            _Transladation = value
        End Set
    End Property

    Public Property Rotation3D As XYZ
        Get
            Return _Rotation3D
        End Get
        Set(value As XYZ)
            _Rotation3D = value
        End Set
    End Property

    Public Property Tolerance As Double
        Get
            Return _Tolerance
        End Get
        Set(value As Double)
            _Tolerance = value
        End Set
    End Property

    Public Property LayerNormals As String
        Get
            Return _LayerNormals
        End Get
        Set(value As String)
            _LayerNormals = value
        End Set
    End Property


    Public Property LayerThickness As String
        Get
            Return _LayerThickness
        End Get
        Set(value As String)
            _LayerThickness = value
        End Set
    End Property

    Public Property OutputObject As eOutputObject
        Get
            Return _OutputObject
        End Get
        Set(value As eOutputObject)
            _OutputObject = value
        End Set
    End Property

    Public Property HairSize As Double
        Get
            Return _HairSize
        End Get
        Set(value As Double)
            _HairSize = value
        End Set
    End Property

    Public Property CoordinatesMethod As eCoordinatesMethod
        Get
            Return _CoordinatesMethod
        End Get
        Set(value As eCoordinatesMethod)
            _CoordinatesMethod = value
        End Set
    End Property

    Public Property DistanceBetweenCoordinates As Double
        Get
            Return _DistanceBetweenCoordinates
        End Get
        Set(value As Double)
            _DistanceBetweenCoordinates = value
        End Set
    End Property

    Public Property LayerMagnet As String
        Get
            Return _LayerMagnet
        End Get
        Set(value As String)
            _LayerMagnet = value
        End Set
    End Property

    ' Methods

    Public Function IsValid() As Boolean
        ' Returns False at the first failed rule. Any exception thrown while checking is caught
        ' and also gives False.
        Try


            'IMPORT


            If _File Is Nothing Then Return False       'file to import



            ' File must be set, but the file itself is not opened or checked for existence here.
            If _Format = eDataFormat.Unset Then Return False

            If _Content Is Nothing OrElse Not _Content.IsValid Then Return False

            ' UnitSystem.None and UnitSystem.Unset both count as "no unit" and are refused.
            If _UnitsCoordinates = UnitSystem.None Or _UnitsCoordinates = UnitSystem.Unset Then Return False
            If _UnitsDirection = eUnitsDirection.Unset Then Return False
            ' An angle type is needed only when directions are given as angles; with IJK
            ' components it may stay Unset.
            If _UnitsDirection <> eUnitsDirection.IJK Then
                If _AngleType = eAngleType.Unset Then Return False
            End If
            ' The separator must be exactly one non-blank character, for example "." or ",". An
            ' empty or two-character value fails.
            If String.IsNullOrWhiteSpace(_DecimalSeparator) Then Return False
            If _DecimalSeparator.Length <> 1 Then Return False
            If _UnitsDirection = eUnitsDirection.Unset Then Return False
            If _UnitsDirection <> eUnitsDirection.IJK AndAlso _AngleType = eAngleType.Unset Then Return False

            If _DecimalResolution < 0 Then Return False


            ' Only the list for the chosen format is checked. With Columns, an ExplicitValues list
            ' of any length is still accepted.
            If _Format = eDataFormat.Explicit Then
                If _ExplicitValues Is Nothing OrElse _ExplicitValues.Count <> 7 Then Return False
            ElseIf _Format = eDataFormat.Columns Then
                If _ColumnValues Is Nothing OrElse _ColumnValues.Count <> 7 Then Return False

                ' A zero splitter byte counts as unset, so Columns format needs an actual
                ' separator value.
                If _ASCIIColumnSplitter = 0 Then Return False
            End If


            ' Epsilon is used as the lower bound, so zero and negative tolerances both fail.
            If _Tolerance < RhinoMath.Epsilon Then Return False

            'EXPORT

            If _OutputObject = eOutputObject.Unset Then Return False
            If _HairSize < RhinoMath.Epsilon Then Return False
            If _CoordinatesMethod = eCoordinatesMethod.Unset Then Return False
            ' The spacing distance matters only for Uniform; with ByChord any distance passes.
            If _CoordinatesMethod = eCoordinatesMethod.Uniform Then
                If _DistanceBetweenCoordinates < RhinoMath.Epsilon Then Return False
            End If


            Return True
        Catch ex As Exception
        End Try

        ' Reached only when an exception was caught.
        Return False
    End Function


    Public Sub SaveSettings()
        ' Uses 8 digits after the decimal point when formatting the numeric settings.
        SaveSettings(8)
    End Sub

    Public Sub SaveSettings(ivDecimalResolution As Integer)

        ' A failing assignment is skipped and the next one still runs, so Save is attempted even
        ' if some values could not be written.
        On Error Resume Next

        My.Settings.cp_IOPoints_Format = _Format.ToString
        My.Settings.cp_IOPoints_HeaderEnd = _HeaderEnd
        My.Settings.cp_IOPoints_GeometryBreak = _GeometryBreak
        My.Settings.cp_IOPoints_LinesToIgnore = _LinesToIgnore
        My.Settings.cp_IOPoints_DelimiterStart = _StartDelimiter
        My.Settings.cp_IOPoints_DelimiterEnd = _EndDelimiter
        ' Content is stored as a StringCollection; InitializeMe reads it back with
        ' obj_ContentList.TryParse.
        My.Settings.cp_IOPoints_Content = _Content.ToStringCollection

        My.Settings.cp_IOPoints_UnitsCoordinates = _UnitsCoordinates.ToString
        My.Settings.cp_IOPoints_DecimalSeparator = _DecimalSeparator
        My.Settings.cp_IOPoints_UnitsDirection = _UnitsDirection.ToString
        My.Settings.cp_IOPoints_AngleType = _AngleType.ToString
        ' The stored resolution is the field itself, not ivDecimalResolution, which only controls
        ' how the numbers below are formatted.
        My.Settings.cp_IOPoints_DecimalResolution = _DecimalResolution

        ' ExplicitValues is stored as a StringCollection, and ColumnValues as the text of each
        ' integer. InitializeMe parses them back and accepts the lists only if each ends up with
        ' seven entries.
        Dim _Values As StringCollection = ToStringCollection(_ExplicitValues)
        My.Settings.cp_IOPoints_ExplicitValues = _Values

        _Values = New StringCollection
        For i As Integer = 0 To _ColumnValues.Count - 1
            _Values.Add(_ColumnValues(i).ToString)
        Next
        My.Settings.cp_IOPoints_ColumnValues = _Values
        My.Settings.cp_IOPoints_ASCIIColumnSplitter = _ASCIIColumnSplitter

        ' Translation, rotation and the three doubles are stored as formatted text. FormatNumber's
        ' second argument is the number of digits after the decimal point.
        My.Settings.cp_IOPoints_Transladation = _Transladation.ToString(ivDecimalResolution)
        My.Settings.cp_IOPoints_Rotation3D = _Rotation3D.ToString(ivDecimalResolution)
        My.Settings.cp_IOPoints_Tolerance = FormatNumber(_Tolerance, ivDecimalResolution)

        My.Settings.cp_IOPoints_LayerNormals = _LayerNormals
        My.Settings.cp_IOPoints_LayerThickness = _LayerThickness


        'EXPORT

        My.Settings.cp_IOPoints_OutputObject = _OutputObject.ToString
        My.Settings.cp_IOPoints_HairSize = FormatNumber(_HairSize, ivDecimalResolution)
        My.Settings.cp_IOPoints_CoordinatesMethod = _CoordinatesMethod.ToString
        My.Settings.cp_IOPoints_DistanceBetweenCoordinates = FormatNumber(_DistanceBetweenCoordinates, ivDecimalResolution)

        My.Settings.cp_IOPoints_LayerMagnet = _LayerMagnet

        ' Persists the user-scoped values so the next parameterless constructor starts from them.
        My.Settings.Save()
    End Sub


    Public Function ToXML() As String
        ' The number of digits comes from MyPlugin.ToleranceResolution rather than from this
        ' instance's DecimalResolution.
        Return (ToXML(MyPlugin.ToleranceResolution))
    End Function

    Public Function ToXML(ivDecimalResolution As Integer) As String
        Try
            Dim content As String
            ' The root tag uses the runtime type name, so an instance of a derived type would get
            ' that type's name as root.
            Dim _Name As String = Me.GetType.Name

            content = "<" & _Name & ">" & Environment.NewLine

            ' The assembly version is written first; ParseXML reads only documents whose version
            ' has major number 1.
            Dim _Version As String = My.Application.Info.Version.ToString
            content &= "<Version>" & _Version & "</Version>" & Environment.NewLine

            ' Import

            Dim _Tag As String
            Dim _Value As String


            _Tag = "Format"
            content &= "<" & _Tag & ">" & Me._Format.ToString & "</" & _Tag & ">" & Environment.NewLine

            _Tag = "HeaderEnd"
            content &= "<" & _Tag & ">" & Me._HeaderEnd & "</" & _Tag & ">" & Environment.NewLine

            _Tag = "GeometryBreak"
            content &= "<" & _Tag & ">" & Me._GeometryBreak & "</" & _Tag & ">" & Environment.NewLine

            _Tag = "LinesToIgnore"
            content &= "<" & _Tag & ">"
            ' Entries are written one per line inside a single element; ParseXML splits that text
            ' again with ToStringList.
            For i As Integer = 0 To Me._LinesToIgnore.Count - 1
                content &= Me._LinesToIgnore(i) & Environment.NewLine
            Next
            ' Removes the newline left after the last entry, along with any other trailing
            ' LineChars characters, so the closing tag follows the text directly.
            content = content.TrimEnd(LineChars)
            content &= "</" & _Tag & ">" & Environment.NewLine

            _Tag = "StartDelimiter"
            content &= "<" & _Tag & ">" & Me._StartDelimiter & "</" & _Tag & ">" & Environment.NewLine

            _Tag = "EndDelimiter"
            content &= "<" & _Tag & ">" & Me._EndDelimiter & "</" & _Tag & ">" & Environment.NewLine

            _Tag = "Content"
            content &= "<" & _Tag & ">" & Environment.NewLine
            ' The nested Content markup comes from obj_ContentList.ToXML and is read back by
            ' obj_ContentList.ParseXML.
            content &= Me._Content.ToXML
            content &= "</" & _Tag & ">" & Environment.NewLine

            _Tag = "UnitsCoordinates"
            content &= "<" & _Tag & ">" & Me._UnitsCoordinates.ToString & "</" & _Tag & ">" & Environment.NewLine

            _Tag = "DecimalSeparator"
            content &= "<" & _Tag & ">" & Me._DecimalSeparator & "</" & _Tag & ">" & Environment.NewLine

            _Tag = "UnitsDirection"
            content &= "<" & _Tag & ">" & Me._UnitsDirection.ToString & "</" & _Tag & ">" & Environment.NewLine

            _Tag = "AngleType"
            content &= "<" & _Tag & ">" & Me._AngleType.ToString & "</" & _Tag & ">" & Environment.NewLine

            _Tag = "DecimalResolution"
            content &= "<" & _Tag & ">" & Me._DecimalResolution.ToString & "</" & _Tag & ">" & Environment.NewLine

            _Tag = "ExplicitValues"
            content &= "<" & _Tag & ">" & Environment.NewLine
            For i As Integer = 0 To Me._ExplicitValues.Count - 1
                ' Items are numbered from 1 (Item1, Item2, ...), which is the numbering the
                ' ParseXML loops look for.
                content &= "<" & "Item" & (i + 1).ToString & ">" & Me._ExplicitValues(i) & "</" & "Item" & (i + 1).ToString & ">" & Environment.NewLine
            Next
            content &= "</" & _Tag & ">" & Environment.NewLine

            _Tag = "ColumnValues"
            content &= "<" & _Tag & ">" & Environment.NewLine
            For i As Integer = 0 To Me._ColumnValues.Count - 1
                content &= "<" & "Item" & (i + 1).ToString & ">" & Me._ColumnValues(i).ToString & "</" & "Item" & (i + 1).ToString & ">" & Environment.NewLine
            Next
            content &= "</" & _Tag & ">" & Environment.NewLine

            _Tag = "ASCIIColumnSplitter"
            content &= "<" & _Tag & ">" & Me._ASCIIColumnSplitter.ToString & "</" & _Tag & ">" & Environment.NewLine

            ' The nested XYZ markup is placed between line breaks inside its element and is read
            ' back with XYZ.ParseXML.
            _Value = Me._Transladation.ToXML(ivDecimalResolution)
            _Tag = "Transladation"
            content &= "<" & _Tag & ">" & Environment.NewLine & _Value & Environment.NewLine & "</" & _Tag & ">" & Environment.NewLine

            _Value = Me._Rotation3D.ToXML(ivDecimalResolution)
            _Tag = "Rotation3D"
            content &= "<" & _Tag & ">" & Environment.NewLine & _Value & Environment.NewLine & "</" & _Tag & ">" & Environment.NewLine

            _Tag = "Tolerance"
            ' Doubles are written with ivDecimalResolution digits after the point, so a value with
            ' more digits is rounded in the XML.
            content &= "<" & _Tag & ">" & FormatNumber(Me._Tolerance, ivDecimalResolution) & "</" & _Tag & ">" & Environment.NewLine

            _Tag = "LayerNormals"
            content &= "<" & _Tag & ">" & Me._LayerNormals & "</" & _Tag & ">" & Environment.NewLine

            _Tag = "LayerThickness"
            content &= "<" & _Tag & ">" & Me._LayerThickness & "</" & _Tag & ">" & Environment.NewLine

            'EXPORT

            _Tag = "OutputObject"
            content &= "<" & _Tag & ">" & Me._OutputObject.ToString & "</" & _Tag & ">" & Environment.NewLine

            _Tag = "HairSize"
            content &= "<" & _Tag & ">" & FormatNumber(Me._HairSize, ivDecimalResolution) & "</" & _Tag & ">" & Environment.NewLine

            _Tag = "CoordinatesMethod"
            content &= "<" & _Tag & ">" & Me._CoordinatesMethod.ToString & "</" & _Tag & ">" & Environment.NewLine

            _Tag = "DistanceBetweenCoordinates"
            content &= "<" & _Tag & ">" & FormatNumber(Me._DistanceBetweenCoordinates, ivDecimalResolution) & "</" & _Tag & ">" & Environment.NewLine

            _Tag = "LayerMagnet"
            content &= "<" & _Tag & ">" & Me._LayerMagnet & "</" & _Tag & ">" & Environment.NewLine

            content &= "</" & _Name & ">"

            Return content

        Catch ex As Exception

        End Try
        ' Nothing signals that an exception stopped the building of the text.
        Return Nothing
    End Function


    ' Shared Functions

    Public Shared Function DefaultProperties() As cp_IOPoints
        ' The constructor taking Nothing is used because the parameterless one calls InitializeMe,
        ' which calls this function again, so using it here would recurse without end.
        Dim _Item As cp_IOPoints = New cp_IOPoints(Nothing)

        'IMPORT

        _Item.File = Nothing
        _Item.Objects = New List(Of RhinoObject)

        _Item.CoordinateObjs = New List(Of GeometryBase)
        _Item.NormalObjs = New List(Of RhinoObject)
        _Item.ThicknessObjs = New List(Of RhinoObject)

        _Item.MagnetObjs = New List(Of Brep)

        Dim _Value As Object

        Dim _StringValue As String

        ' DefaultValue is the value declared for the setting, not the value the user saved. This
        ' function therefore always returns the same declared defaults.
        _Value = My.Settings.Properties("cp_IOPoints_Format").DefaultValue
        _StringValue = CStr(_Value)
        Dim _ivFormat As eDataFormat
        ' The return value is ignored. If the text does not parse, _ivFormat keeps a value that
        ' TryParse decides, and that value is stored.
        eDataFormat.TryParse(_StringValue, _ivFormat)
        _Item.Format = _ivFormat

        _Value = My.Settings.Properties("cp_IOPoints_HeaderEnd").DefaultValue
        _StringValue = CStr(_Value)
        _Item.HeaderEnd = _StringValue

        _Value = My.Settings.Properties("cp_IOPoints_GeometryBreak").DefaultValue
        _StringValue = CStr(_Value)
        _Item.GeometryBreak = _StringValue


        ' Lines to ignore are not read from the defaults; the default is always an empty
        ' collection.
        _Item.LinesToIgnore = New StringCollection

        _Value = My.Settings.Properties("cp_IOPoints_DelimiterStart").DefaultValue
        _StringValue = CStr(_Value)
        _Item.StartDelimiter = _StringValue

        _Value = My.Settings.Properties("cp_IOPoints_DelimiterEnd").DefaultValue
        _StringValue = CStr(_Value)
        _Item.EndDelimiter = _StringValue

        _Value = My.Settings.Properties("cp_IOPoints_Content").DefaultValue
        Dim _StringValueCollection As StringCollection = ToStringCollection(_Value)
        ' The Content property is passed ByRef. VB reads the property, passes a temporary, and
        ' writes the result back through the setter when the call returns.
        obj_ContentList.TryParse(_StringValueCollection, _Item.Content)


        _Value = My.Settings.Properties("cp_IOPoints_UnitsCoordinates").DefaultValue
        _StringValue = CStr(_Value)
        ' Enum values are parsed by name, matching the ToString text that SaveSettings and ToXML
        ' write.
        UnitSystem.TryParse(_StringValue, _Item.UnitsCoordinates)

        _Value = My.Settings.Properties("cp_IOPoints_DecimalSeparator").DefaultValue
        _StringValue = CStr(_Value)
        _Item.DecimalSeparator = _StringValue

        _Value = My.Settings.Properties("cp_IOPoints_UnitsDirection").DefaultValue
        _StringValue = CStr(_Value)
        eUnitsDirection.TryParse(_StringValue, _Item.UnitsDirection)

        _Value = My.Settings.Properties("cp_IOPoints_AngleType").DefaultValue
        _StringValue = CStr(_Value)
        eAngleType.TryParse(_StringValue, _Item.AngleType)

        ' CInt throws if the declared default cannot be converted; nothing in this function
        ' catches that.
        _Value = My.Settings.Properties("cp_IOPoints_DecimalResolution").DefaultValue
        Dim _Integer As Integer = CInt(_Value)
        _Item.DecimalResolution = _Integer


        _Value = My.Settings.Properties("cp_IOPoints_ExplicitValues").DefaultValue
        _StringValue = CStr(_Value)
        ' ExplicitValues and ColumnValues defaults are single strings turned into a collection by
        ' ToStringCollection before each entry is read.
        _StringValueCollection = ToStringCollection(_StringValue)
        _Item.ExplicitValues = ToStringList(_StringValueCollection)

        _Value = My.Settings.Properties("cp_IOPoints_ColumnValues").DefaultValue
        _StringValue = CStr(_Value)
        _StringValueCollection = ToStringCollection(_StringValue)
        _Item.ColumnValues = New List(Of Integer)
        ' _Integer is reused, and the result of IntegerTryParse is not checked, so an entry that
        ' does not parse still adds whatever value _Integer holds.
        For i As Integer = 0 To _StringValueCollection.Count - 1
            IntegerTryParse(_StringValueCollection(i), _Integer)
            _Item.ColumnValues.Add(_Integer)
        Next

        _Value = My.Settings.Properties("cp_IOPoints_ASCIIColumnSplitter").DefaultValue
        ' CByte throws for a default outside 0 to 255.
        Dim _Byte As Byte = CByte(_Value)
        _Item.ASCIIColumnSplitter = _Byte

        _Value = My.Settings.Properties("cp_IOPoints_Transladation").DefaultValue
        _StringValue = CStr(_Value)
        XYZ.TryParse(_StringValue, _Item.Transladation)

        _Value = My.Settings.Properties("cp_IOPoints_Rotation3D").DefaultValue
        _StringValue = CStr(_Value)
        XYZ.TryParse(_StringValue, _Item.Rotation3D)


        _Value = My.Settings.Properties("cp_IOPoints_Tolerance").DefaultValue
        _StringValue = CStr(_Value)
        DoubleTryParse(_StringValue, _Item.Tolerance)
        ' A declared tolerance below Epsilon, including one that failed to parse, is replaced by
        ' MyPlugin.Tolerance. HairSize and DistanceBetweenCoordinates get the same fallback below.
        If _Item.Tolerance < RhinoMath.Epsilon Then
            _Item.Tolerance = MyPlugin.Tolerance
        End If

        _Value = My.Settings.Properties("cp_IOPoints_LayerNormals").DefaultValue
        _StringValue = CStr(_Value)
        _Item.LayerNormals = _StringValue

        _Value = My.Settings.Properties("cp_IOPoints_LayerThickness").DefaultValue
        _StringValue = CStr(_Value)
        _Item.LayerThickness = _StringValue


        'EXPORT

        _Value = My.Settings.Properties("cp_IOPoints_OutputObject").DefaultValue
        _StringValue = CStr(_Value)
        eOutputObject.TryParse(_StringValue, _Item.OutputObject)

        _Value = My.Settings.Properties("cp_IOPoints_HairSize").DefaultValue
        _StringValue = CStr(_Value)
        DoubleTryParse(_StringValue, _Item.HairSize)
        If _Item.HairSize < RhinoMath.Epsilon Then
            _Item.HairSize = MyPlugin.Tolerance
        End If

        _Value = My.Settings.Properties("cp_IOPoints_CoordinatesMethod").DefaultValue
        _StringValue = CStr(_Value)
        eCoordinatesMethod.TryParse(_StringValue, _Item.CoordinatesMethod)

        _Value = My.Settings.Properties("cp_IOPoints_DistanceBetweenCoordinates").DefaultValue
        _StringValue = CStr(_Value)
        DoubleTryParse(_StringValue, _Item.DistanceBetweenCoordinates)
        If _Item.DistanceBetweenCoordinates < RhinoMath.Epsilon Then
            _Item.DistanceBetweenCoordinates = MyPlugin.Tolerance
        End If


        _Value = My.Settings.Properties("cp_IOPoints_LayerMagnet").DefaultValue
        _StringValue = CStr(_Value)
        _Item.LayerMagnet = _StringValue

        ' No *_Values lists are missing: the constructor call above already ran CommandOptions for
        ' this instance.
        Return _Item
    End Function

    Public Shared Function ParseXML(ivXMLContent As String, ByRef item As cp_IOPoints) As Boolean
        Try

            ' The defaults are built first so that every tag that is missing or rejected can fall
            ' back to them.
            Dim _DefaultItem As cp_IOPoints = DefaultProperties()
            ' The parameterless constructor first loads the saved user settings. Any tag handled
            ' below without a fallback, such as HeaderEnd, overwrites that setting with whatever
            ' GetElement returns.
            item = New cp_IOPoints


            Dim _Content As String
            Dim _Value As String


            Dim _Tag As String
            Dim _Integer As Integer
            Dim _Index As Integer

            Dim _Version As System.Version


            Dim _Position As Integer = 0
            ' The Version element is searched for first; its value decides whether the rest of the
            ' text is read at all.
            _Value = GetElement(_Position, "<Version>", ivXMLContent)
            _Version = Nothing

            If System.Version.TryParse(_Value, _Version) Then

                ' Only major version 1 is understood. Any other version, or a version that does
                ' not parse, falls through to the failure path.
                If _Version.Major = 1 Then

                    ' _Position is set back to 0 before every lookup below, so each tag is
                    ' searched with the same starting position.
                    _Position = 0

                    'Import

                    _Tag = "Format"
                    _Value = GetElement(_Position, _Tag, ivXMLContent)
                    ' Two steps handle two cases: a value that does not parse, and one that parses
                    ' to Unset. Both end with the default. The same pattern repeats for the other
                    ' enums.
                    If Not eDataFormat.TryParse(_Value, item.Format) Then
                        item.Format = _DefaultItem.Format
                    End If
                    If item.Format = eDataFormat.Unset Then
                        item.Format = _DefaultItem.Format
                    End If


                    _Position = 0
                    _Tag = "HeaderEnd"
                    _Value = GetElement(_Position, _Tag, ivXMLContent)
                    item.HeaderEnd = _Value

                    _Position = 0
                    _Tag = "GeometryBreak"
                    _Value = GetElement(_Position, _Tag, ivXMLContent)
                    item.GeometryBreak = _Value

                    _Position = 0
                    _Tag = "LinesToIgnore"
                    _Value = GetElement(_Position, _Tag, ivXMLContent)
                    ' The element text is split into lines. If no lines come back, the collection
                    ' stays empty rather than Nothing.
                    Dim _Lines As List(Of String) = ToStringList(_Value)
                    item.LinesToIgnore = New StringCollection
                    If _Lines IsNot Nothing AndAlso _Lines.Count > 0 Then
                        item.LinesToIgnore = ToStringCollection(_Lines)
                    End If

                    _Position = 0
                    _Tag = "StartDelimiter"
                    _Value = GetElement(_Position, _Tag, ivXMLContent)
                    item.StartDelimiter = _Value

                    _Position = 0
                    _Tag = "EndDelimiter"
                    _Value = GetElement(_Position, _Tag, ivXMLContent)
                    item.EndDelimiter = _Value

                    _Position = 0
                    _Tag = "Content"
                    _Value = GetElement(_Position, _Tag, ivXMLContent)
                    _Content = _Value
                    ' When the nested markup does not parse, the default Content is used.
                    If Not obj_ContentList.ParseXML(_Content, item.Content) Then
                        item.Content = _DefaultItem.Content
                    End If

                    _Position = 0
                    _Tag = "UnitsCoordinates"
                    _Value = GetElement(_Position, _Tag, ivXMLContent)
                    If Not UnitSystem.TryParse(_Value, item.UnitsCoordinates) Then
                        item.UnitsCoordinates = _DefaultItem.UnitsCoordinates
                    End If
                    ' None and Unset are replaced here too, so a parsed instance never holds a
                    ' unit that IsValid would refuse.
                    If item.UnitsCoordinates = UnitSystem.None OrElse item.UnitsCoordinates = UnitSystem.Unset Then
                        item.UnitsCoordinates = _DefaultItem.UnitsCoordinates
                    End If


                    _Position = 0
                    _Tag = "DecimalSeparator"
                    _Value = GetElement(_Position, _Tag, ivXMLContent)
                    item.DecimalSeparator = _Value
                    ' For example, a saved separator of ". " (two characters) is replaced with the
                    ' default separator.
                    If String.IsNullOrWhiteSpace(item.DecimalSeparator) OrElse item.DecimalSeparator.Length <> 1 Then
                        item.DecimalSeparator = _DefaultItem.DecimalSeparator
                    End If

                    _Position = 0
                    _Tag = "UnitsDirection"
                    _Value = GetElement(_Position, _Tag, ivXMLContent)
                    If Not eUnitsDirection.TryParse(_Value, item.UnitsDirection) Then
                        item.UnitsDirection = _DefaultItem.UnitsDirection
                    End If
                    If item.UnitsDirection = eUnitsDirection.Unset Then
                        item.UnitsDirection = _DefaultItem.UnitsDirection
                    End If

                    _Position = 0
                    _Tag = "AngleType"
                    _Value = GetElement(_Position, _Tag, ivXMLContent)
                    If Not eAngleType.TryParse(_Value, item.AngleType) Then
                        item.AngleType = _DefaultItem.AngleType
                    End If
                    ' With IJK an Unset angle type is kept, matching IsValid, which does not
                    ' require one in that case.
                    If item.UnitsDirection <> eUnitsDirection.IJK Then
                        If item.AngleType = eAngleType.Unset Then
                            item.AngleType = _DefaultItem.AngleType
                        End If
                    End If

                    _Position = 0
                    _Tag = "DecimalResolution"
                    _Value = GetElement(_Position, _Tag, ivXMLContent)
                    ' A value that does not parse leaves the resolution loaded from user settings.
                    ' Only a negative result is replaced by the default.
                    If Integer.TryParse(_Value, _Integer) Then
                        item.DecimalResolution = _Integer
                    End If
                    If item.DecimalResolution < 0 Then
                        item.DecimalResolution = _DefaultItem.DecimalResolution
                    End If

                    item.ExplicitValues = New List(Of String)
                    _Position = 0
                    _Tag = "ExplicitValues"
                    _Value = GetElement(_Position, _Tag, ivXMLContent)
                    _Index = 1
                    ' Reads Item1, Item2, ... until a tag is missing (GetElement returns Nothing)
                    ' or seven values are collected. For example, if only Item1 to Item5 exist,
                    ' the loop stops at Item6 and the padding below adds two empty strings.
                    Do
                        _Position = 0
                        _Content = GetElement(_Position, "Item" & _Index.ToString, _Value)
                        If _Content Is Nothing Then Exit Do
                        _Index += 1
                        item.ExplicitValues.Add(_Content)
                    Loop Until item.ExplicitValues.Count >= 7
                    ' Padding keeps the list at seven entries, the count IsValid requires in
                    ' Explicit format.
                    If item.ExplicitValues.Count < 7 Then
                        For i As Integer = item.ExplicitValues.Count + 1 To 7
                            item.ExplicitValues.Add("")
                        Next
                    End If

                    item.ColumnValues = New List(Of Integer)
                    _Position = 0
                    _Tag = "ColumnValues"
                    _Value = GetElement(_Position, _Tag, ivXMLContent)
                    _Index = 1
                    ' Same scan as above, but the index moves on even when an item does not parse.
                    ' For example, if Item2 is "x", Item3's value becomes the second entry and the
                    ' list is later padded with 0.
                    Do
                        _Position = 0
                        _Content = GetElement(_Position, "Item" & _Index.ToString, _Value)
                        If _Content Is Nothing Then Exit Do
                        _Index += 1
                        If Integer.TryParse(_Content, _Integer) Then
                            item.ColumnValues.Add(_Integer)
                        End If
                    Loop Until item.ColumnValues.Count >= 7
                    If item.ColumnValues.Count < 7 Then
                        For i As Integer = item.ColumnValues.Count + 1 To 7
                            item.ColumnValues.Add(0)
                        Next
                    End If


                    _Position = 0
                    _Tag = "ASCIIColumnSplitter"
                    _Value = GetElement(_Position, _Tag, ivXMLContent)
                    ' Byte.TryParse fails for text outside 0 to 255, and both that case and 0 fall
                    ' back to the default splitter.
                    If Not Byte.TryParse(_Value, item.ASCIIColumnSplitter) Then
                        item.ASCIIColumnSplitter = _DefaultItem.ASCIIColumnSplitter
                    End If
                    If item.ASCIIColumnSplitter = 0 Then
                        item.ASCIIColumnSplitter = _DefaultItem.ASCIIColumnSplitter
                    End If


                    _Position = 0
                    _Tag = "Transladation"
                    _Value = GetElement(_Position, _Tag, ivXMLContent)
                    ' The XYZ is accepted only when it parses and its own IsValid passes;
                    ' otherwise the default XYZ is used.
                    If Not XYZ.ParseXML(_Value, item.Transladation) Then
                        item.Transladation = _DefaultItem.Transladation
                    End If
                    If (item.Transladation) Is Nothing OrElse Not item.Transladation.IsValid Then
                        item.Transladation = _DefaultItem.Transladation
                    End If

                    _Position = 0
                    _Tag = "Rotation3D"
                    _Value = GetElement(_Position, _Tag, ivXMLContent)
                    If Not XYZ.ParseXML(_Value, item.Rotation3D) Then
                        item.Rotation3D = _DefaultItem.Rotation3D
                    End If
                    If (item.Rotation3D) Is Nothing OrElse Not item.Rotation3D.IsValid Then
                        item.Rotation3D = _DefaultItem.Rotation3D
                    End If

                    _Position = 0
                    _Tag = "Tolerance"
                    _Value = GetElement(_Position, _Tag, ivXMLContent)
                    ' An unparsable value goes to the default, and so does zero or a negative
                    ' value. The HairSize and distance checks below use Epsilon as the bound
                    ' instead.
                    If Not DoubleTryParse(_Value, item.Tolerance) Then
                        item.Tolerance = _DefaultItem.Tolerance
                    End If
                    If item.Tolerance <= 0.0 Then item.Tolerance = _DefaultItem.Tolerance

                    _Position = 0
                    _Tag = "LayerNormals"
                    _Value = GetElement(_Position, _Tag, ivXMLContent)
                    item.LayerNormals = _Value
                    ' An empty or missing layer name is kept as it is; only a non-empty name that
                    ' Layer.IsValidName rejects is replaced.
                    If item.LayerNormals IsNot Nothing AndAlso item.LayerNormals.Length > 0 Then
                        If Not Layer.IsValidName(item.LayerNormals) Then
                            item.LayerNormals = _DefaultItem.LayerNormals
                        End If
                    End If

                    _Position = 0
                    _Tag = "LayerThickness"
                    _Value = GetElement(_Position, _Tag, ivXMLContent)
                    item.LayerThickness = _Value
                    If item.LayerThickness IsNot Nothing AndAlso item.LayerThickness.Length > 0 Then
                        If Not Layer.IsValidName(item.LayerThickness) Then
                            item.LayerThickness = _DefaultItem.LayerThickness
                        End If
                    End If


                    'EXPORT

                    _Position = 0
                    _Tag = "OutputObject"
                    _Value = GetElement(_Position, _Tag, ivXMLContent)
                    If Not eOutputObject.TryParse(_Value, item.OutputObject) Then
                        item.OutputObject = _DefaultItem.OutputObject
                    End If
                    ' Output and spacing settings use the same parse-then-Unset-check fallback as
                    ' the import enums.
                    If item.OutputObject = eOutputObject.Unset Then
                        item.OutputObject = _DefaultItem.OutputObject
                    End If

                    _Position = 0
                    _Tag = "HairSize"
                    _Value = GetElement(_Position, _Tag, ivXMLContent)
                    If Not DoubleTryParse(_Value, item.HairSize) Then
                        item.HairSize = _DefaultItem.HairSize
                    End If
                    If item.HairSize < RhinoMath.Epsilon Then
                        item.HairSize = _DefaultItem.HairSize
                    End If

                    _Position = 0
                    _Tag = "CoordinatesMethod"
                    _Value = GetElement(_Position, _Tag, ivXMLContent)
                    If Not eCoordinatesMethod.TryParse(_Value, item.CoordinatesMethod) Then
                        item.CoordinatesMethod = _DefaultItem.CoordinatesMethod
                    End If
                    If item.CoordinatesMethod = eCoordinatesMethod.Unset Then
                        item.CoordinatesMethod = _DefaultItem.CoordinatesMethod
                    End If

                    _Position = 0
                    _Tag = "DistanceBetweenCoordinates"
                    _Value = GetElement(_Position, _Tag, ivXMLContent)
                    If Not DoubleTryParse(_Value, item.DistanceBetweenCoordinates) Then
                        item.DistanceBetweenCoordinates = _DefaultItem.DistanceBetweenCoordinates
                    End If
                    If item.DistanceBetweenCoordinates < RhinoMath.Epsilon Then
                        item.DistanceBetweenCoordinates = _DefaultItem.DistanceBetweenCoordinates
                    End If


                    _Position = 0
                    _Tag = "LayerMagnet"
                    _Value = GetElement(_Position, _Tag, ivXMLContent)
                    item.LayerMagnet = _Value

                    If item.LayerMagnet IsNot Nothing AndAlso item.LayerMagnet.Length > 0 Then
                        If Not Layer.IsValidName(item.LayerMagnet) Then
                            item.LayerMagnet = _DefaultItem.LayerMagnet
                        End If
                    End If

                    ' True means every field was assigned, whether parsed from the text or taken
                    ' from the defaults.
                    Return True
                End If
            End If

        Catch ex As Exception
        End Try

        ' On failure the caller's reference is cleared, so it cannot keep a partly filled
        ' instance.
        item = Nothing
        Return False
    End Function

    ''' <summary>
    ''' Returns 42 tokens in a fixed order: [I], [J], [K]; then α, β, γ bare and with the R and D
    ''' suffixes; then ψ, θ, φ in the same way; then these 21 in their "[!name]" form.
    ''' </summary>
    Public Shared Function FlagsNormals() As List(Of String)
        Dim returnValue As List(Of String) = New List(Of String)

        returnValue.Add("[I]")
        returnValue.Add("[J]")
        returnValue.Add("[K]")

        returnValue.Add("[α]")
        returnValue.Add("[β]")
        returnValue.Add("[γ]")

        returnValue.Add("[αR]")
        returnValue.Add("[βR]")
        returnValue.Add("[γR]")

        returnValue.Add("[αD]")
        returnValue.Add("[βD]")
        returnValue.Add("[γD]")


        returnValue.Add("[ψ]")
        returnValue.Add("[θ]")
        returnValue.Add("[φ]")

        returnValue.Add("[ψR]")
        returnValue.Add("[θR]")
        returnValue.Add("[φR]")

        returnValue.Add("[ψD]")
        returnValue.Add("[θD]")
        returnValue.Add("[φD]")

        ' A snapshot array is enumerated because adding to a List while For Each walks it throws
        ' InvalidOperationException.
        For Each lvFlag As String In returnValue.ToArray()
            ' For example, "[αR]" becomes "[!αR]". The 21 prefixed tokens follow the 21 plain ones
            ' in the same order.
            returnValue.Add(lvFlag.Replace("[", "[!"))
        Next

        Return returnValue
    End Function

    ''' <summary>
    ''' Returns three tokens, [D], [T] and [!D].
    ''' </summary>
    Public Shared Function FlagsThickness() As List(Of String)
        Dim returnValue As List(Of String) = New List(Of String)

        returnValue.Add("[D]")
        returnValue.Add("[T]")
        returnValue.Add("[!D]")

        Return returnValue
    End Function

    ' Private Functions

    Private Sub InitializeMe()
        ' Each statement that throws is skipped and loading goes on with the next setting, so a
        ' bad saved value does not stop the others from loading.
        On Error Resume Next

        ' Builds the defaults once; every fallback below reads from this one object.
        _default = DefaultProperties()


        'ImportItems

        _File = _default.File
        ' File and the geometry lists come only from the defaults, so saved settings never bring
        ' back file or object selections.
        _Objects = _default.Objects

        _CoordinateObjs = _default.CoordinateObjs
        _NormalObjs = _default.NormalObjs
        _ThicknessObjs = _default.ThicknessObjs
        _MagnetObjs = _default.MagnetObjs


        Dim _StringValue As String

        _StringValue = My.Settings.cp_IOPoints_Format

        ' [Enum].TryParse infers the enum type from the field passed ByRef and matches the saved
        ' name, for example "Columns".
        If Not [Enum].TryParse(_StringValue, _Format) Then
            _Format = _default.Format
        End If
        If _Format = eDataFormat.Unset Then
            _Format = _default.Format
        End If

        _HeaderEnd = My.Settings.cp_IOPoints_HeaderEnd
        _GeometryBreak = My.Settings.cp_IOPoints_GeometryBreak

        _LinesToIgnore = New StringCollection
        ' A missing saved collection falls back to the default. An empty saved collection is kept,
        ' because only Nothing is checked.
        If My.Settings.cp_IOPoints_LinesToIgnore Is Nothing Then
            _LinesToIgnore = _default.LinesToIgnore
        Else
            _LinesToIgnore = My.Settings.cp_IOPoints_LinesToIgnore
        End If

        _StartDelimiter = My.Settings.cp_IOPoints_DelimiterStart
        _EndDelimiter = My.Settings.cp_IOPoints_DelimiterEnd

        Dim _StringValueCollection As StringCollection

        ' The content list is replaced by a copy built from the defaults when it is missing, fails
        ' its own check, or is empty.
        obj_ContentList.TryParse(My.Settings.cp_IOPoints_Content, _Content)
        If _Content Is Nothing OrElse Not _Content.IsValid OrElse _Content.Count = 0 Then
            _Content = New obj_ContentList(_default.Content)
        End If

        _StringValue = My.Settings.cp_IOPoints_UnitsCoordinates
        If Not [Enum].TryParse(_StringValue, _UnitsCoordinates) Then
            _UnitsCoordinates = _default.UnitsCoordinates
        End If
        If _UnitsCoordinates = UnitSystem.None OrElse _UnitsCoordinates = UnitSystem.Unset Then
            _UnitsCoordinates = _default.UnitsCoordinates
        End If

        _DecimalSeparator = My.Settings.cp_IOPoints_DecimalSeparator
        If String.IsNullOrWhiteSpace(_DecimalSeparator) OrElse _DecimalSeparator.Length <> 1 Then
            _DecimalSeparator = _default.DecimalSeparator
        End If

        _StringValue = My.Settings.cp_IOPoints_UnitsDirection
        If Not [Enum].TryParse(_StringValue, _UnitsDirection) Then
            _UnitsDirection = _default.UnitsDirection
        End If
        If _UnitsDirection = eUnitsDirection.Unset Then
            _UnitsDirection = _default.UnitsDirection
        End If

        _StringValue = My.Settings.cp_IOPoints_AngleType
        If Not [Enum].TryParse(_StringValue, _AngleType) Then
            _AngleType = _default.AngleType
        End If
        ' Same IJK rule as in IsValid: an Unset angle type is replaced only when angles are in
        ' use.
        If _UnitsDirection <> eUnitsDirection.IJK Then
            If _AngleType = eAngleType.Unset Then
                _AngleType = _default.AngleType
            End If
        End If

        _DecimalResolution = My.Settings.cp_IOPoints_DecimalResolution
        If _DecimalResolution < 0 Then
            _DecimalResolution = _default.DecimalResolution
        End If

        _ExplicitValues = New List(Of String)
        _StringValueCollection = My.Settings.cp_IOPoints_ExplicitValues
        For i As Integer = 0 To _StringValueCollection.Count - 1
            _ExplicitValues.Add(_StringValueCollection(i))
        Next
        ' Saved lists with any count other than seven are discarded whole, not padded as ParseXML
        ' does.
        If _ExplicitValues.Count <> 7 Then
            _ExplicitValues = _default.ExplicitValues
        End If

        _ColumnValues = New List(Of Integer)
        _StringValueCollection = My.Settings.cp_IOPoints_ColumnValues
        Dim _integer As Integer
        For i As Integer = 0 To _StringValueCollection.Count - 1
            If IntegerTryParse(_StringValueCollection(i), _integer) Then
                _ColumnValues.Add(_integer)
            End If
        Next
        ' Entries that fail to parse are dropped first, so one bad entry among seven brings the
        ' count to six and the default list is used.
        If _ColumnValues.Count <> 7 Then
            _ColumnValues = _default.ColumnValues
        End If

        _ASCIIColumnSplitter = My.Settings.cp_IOPoints_ASCIIColumnSplitter
        ' A zero byte falls back to the fixed value 44 instead of the default object's splitter.
        If _ASCIIColumnSplitter <= 0 Or _ASCIIColumnSplitter > 255 Then
            _ASCIIColumnSplitter = 44
        End If

        _StringValue = My.Settings.cp_IOPoints_Transladation
        If Not XYZ.TryParse(_StringValue, _Transladation) Then
            _Transladation = New XYZ(_default.Transladation)
        End If
        If (_Transladation) Is Nothing OrElse Not _Transladation.IsValid Then
            _Transladation = New XYZ(_default.Transladation)
        End If

        _StringValue = My.Settings.cp_IOPoints_Rotation3D
        If Not XYZ.TryParse(_StringValue, _Rotation3D) Then
            _Rotation3D = New XYZ(_default.Rotation3D)
        End If
        If (_Rotation3D) Is Nothing OrElse Not _Rotation3D.IsValid Then
            _Rotation3D = New XYZ(_default.Rotation3D)
        End If


        ' The return value is not used. NaN and values below Epsilon, including what is left after
        ' a failed parse, are both replaced by the default tolerance.
        DoubleTryParse(My.Settings.cp_IOPoints_Tolerance, _Tolerance)
        If Double.IsNaN(_Tolerance) OrElse _Tolerance < RhinoMath.Epsilon Then
            _Tolerance = _default.Tolerance
        End If

        _LayerNormals = My.Settings.cp_IOPoints_LayerNormals
        ' Same layer rule as ParseXML: an empty name is kept, and a non-empty name must pass
        ' Layer.IsValidName.
        If _LayerNormals IsNot Nothing AndAlso _LayerNormals.Length > 0 Then
            If Not Layer.IsValidName(_LayerNormals) Then
                _LayerNormals = _default.LayerNormals
            End If
        End If

        _LayerThickness = My.Settings.cp_IOPoints_LayerThickness
        If _LayerThickness IsNot Nothing AndAlso _LayerThickness.Length > 0 Then
            If Not Layer.IsValidName(_LayerThickness) Then
                _LayerThickness = _default.LayerThickness
            End If
        End If


        'EXPORT

        _StringValue = My.Settings.cp_IOPoints_OutputObject
        If Not [Enum].TryParse(_StringValue, _OutputObject) Then
            _OutputObject = _default.OutputObject
        End If
        If _OutputObject = eOutputObject.Unset Then
            _OutputObject = _default.OutputObject
        End If

        _StringValue = My.Settings.cp_IOPoints_HairSize
        If Not DoubleTryParse(_StringValue, _HairSize) Then
            _HairSize = _default.HairSize
        End If
        If _HairSize < RhinoMath.Epsilon Then
            _HairSize = _default.HairSize
        End If

        If Not [Enum].TryParse(My.Settings.cp_IOPoints_CoordinatesMethod, _CoordinatesMethod) Then
            _CoordinatesMethod = _default.CoordinatesMethod
        End If
        If _CoordinatesMethod = eCoordinatesMethod.Unset Then
            _CoordinatesMethod = _default.CoordinatesMethod
        End If

        DoubleTryParse(My.Settings.cp_IOPoints_DistanceBetweenCoordinates, _DistanceBetweenCoordinates)
        If _DistanceBetweenCoordinates < RhinoMath.Epsilon Then
            _DistanceBetweenCoordinates = _default.DistanceBetweenCoordinates
        End If


        _LayerMagnet = My.Settings.cp_IOPoints_LayerMagnet
        If _LayerMagnet IsNot Nothing AndAlso _LayerMagnet.Length > 0 Then
            If Not Layer.IsValidName(_LayerMagnet) Then
                _LayerMagnet = _default.LayerMagnet
            End If
        End If


        ' Runs after all fields are set, so the choice lists are ready once the constructor
        ' returns.
        Call CommandOptions()

    End Sub

    Private Sub CommandOptions()
        ' A failure while building one list skips that statement and the rest go on; this can
        ' leave an array entry as Nothing.
        On Error Resume Next
        Dim _Names() As String

        ' [Enum].GetNames returns names in the order of their values, so index 0 is Unset (value
        ' 0), and the loop starts at 1 to leave it out.
        _Names = [Enum].GetNames(GetType(eDataFormat))
        ' ReDim takes the upper bound, so Length - 2 gives one fewer entry than the enum has. For
        ' eDataFormat, three names (Unset, Explicit, Columns) give an upper bound of 1, which
        ' holds Explicit and Columns.
        ReDim _Format_Values(_Names.Length - 2)
        For i As Integer = 1 To _Names.Length - 1
            ' Each entry pairs the enum name with the text returned for that name by
            ' MyPlugin.d.[Get]. The name is what the option parsing matches against.
            _Format_Values(i - 1) = New LocalizeStringPair(_Names(i), MyPlugin.d.[Get](_Names(i)))
        Next

        ' For UnitSystem both ends are dropped: the name with the lowest value and the name with
        ' the highest, in GetNames order. This leaves Length - 2 entries.
        _Names = [Enum].GetNames(GetType(UnitSystem))
        ReDim _UnitsCoordinates_Values(_Names.Length - 3)
        ' The loop stops at Length - 2, so the highest-valued name is not offered. Together with
        ' skipping index 0, the array holds Length - 2 entries, matching the ReDim above.
        For i As Integer = 1 To _Names.Length - 2
            _UnitsCoordinates_Values(i - 1) = New LocalizeStringPair(_Names(i), MyPlugin.d.[Get](_Names(i)))
        Next

        _Names = [Enum].GetNames(GetType(eUnitsDirection))
        ReDim _UnitsDirection_Values(_Names.Length - 2)
        For i As Integer = 1 To _Names.Length - 1
            _UnitsDirection_Values(i - 1) = New LocalizeStringPair(_Names(i), MyPlugin.d.[Get](_Names(i)))
        Next

        _Names = [Enum].GetNames(GetType(eAngleType))
        ReDim _AngleType_Values(_Names.Length - 2)
        For i As Integer = 1 To _Names.Length - 1
            _AngleType_Values(i - 1) = New LocalizeStringPair(_Names(i), MyPlugin.d.[Get](_Names(i)))
        Next

        _Names = [Enum].GetNames(GetType(eOutputObject))
        ReDim _OutputObject_Values(_Names.Length - 2)
        For i As Integer = 1 To _Names.Length - 1
            _OutputObject_Values(i - 1) = New LocalizeStringPair(_Names(i), MyPlugin.d.[Get](_Names(i)))
        Next

        _Names = [Enum].GetNames(GetType(eCoordinatesMethod))
        ReDim _CoordinatesMethod_Values(_Names.Length - 2)
        For i As Integer = 1 To _Names.Length - 1
            _CoordinatesMethod_Values(i - 1) = New LocalizeStringPair(_Names(i), MyPlugin.d.[Get](_Names(i)))
        Next


    End Sub


End Class
