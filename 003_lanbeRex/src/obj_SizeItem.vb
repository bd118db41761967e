' Holds one size entry: an Id, an enabled flag, a numeric size and two LWH triples for dimensions
' and factors. It provides constructors, tolerance-based equality, a validity check and an XML
' round trip. Every constructor first calls InitializeMe for defaults and then overlays the
' supplied values; if anything throws, Dimensions falls back to Unset. ToXML writes a
' Version-tagged element that ParseXML reads back. ParseXML takes its values from a default
' instance for any element that is missing or does not parse.
Imports System.Runtime.InteropServices
Imports Rhino.Geometry
Imports torleRex
Imports torleRex.lib_Convert
Imports torleRex.lib_DateAndTime
Imports torleRex.lib_Math
Imports torleRex.lib_XML
Partial Public Class obj_SizeItem
    Implements IDisposable

    ''' <summary>
    ''' Set once Dispose(True) or Dispose(False) has run, so repeated Dispose calls do nothing.
    ''' </summary>
    Private _disposed As Boolean = False
    ''' <summary>
    ''' Owned by this item and released only in the managed branch of Dispose(disposing).
    ''' </summary>
    Private _handle As New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True)

    ' Methods

    Public Sub New()
        MyBase.New()
        ' Exceptions are swallowed, and the item keeps whatever InitializeMe had assigned before
        ' the failure.
        Try
            InitializeMe()
            Exit Sub
        Catch ex As Exception
        End Try

        _Dimensions = LWH.Unset
    End Sub

    Public Sub New(item As obj_SizeItem)
        MyBase.New()
        Try
            InitializeMe()

            If (item IsNot Nothing) Then
                ' The Id is rebuilt from its string form, so the copy carries the same Id as the
                ' source.
                _Id = New Guid(item.Id.ToString)
                _Enabled = item.Enabled
                _Size = item.Size

                ' Invalid or missing dimensions and factors are not copied, so the copy keeps the
                ' Unset values from InitializeMe.
                If (item.Dimensions IsNot Nothing) Then
                    If (item.Dimensions.IsValid) Then
                        _Dimensions = New LWH(item.Dimensions)
                    End If
                End If

                If (item.Factors IsNot Nothing) Then
                    If (item.Factors.IsValid) Then
                        _Factors = New LWH(item.Factors)
                    End If
                End If
            End If
            Exit Sub
        Catch ex As Exception
        End Try

        _Dimensions = LWH.Unset
    End Sub

    ''' <summary>
    ''' Any text that DoubleTryParse rejects jumps to _Error, leaving Dimensions Unset while Enabled
    ''' and any earlier parsed fields keep their assigned values.
    ''' </summary>
    Public Sub New(ivEnabled As Boolean, ivSize As String, ivDimensionX As String, ivDimensionY As String, ivDimensionZ As String)
        MyBase.New()
        Try
            InitializeMe()

            _Enabled = ivEnabled

            If Not (DoubleTryParse(ivSize, _Size)) Then
                GoTo _Error
            End If

            Dim dX As Double
            If Not (DoubleTryParse(ivDimensionX, dX)) Then
                GoTo _Error
            End If

            Dim dY As Double
            If Not (DoubleTryParse(ivDimensionY, dY)) Then
                GoTo _Error
            End If

            Dim dZ As Double
            If Not (DoubleTryParse(ivDimensionZ, dZ)) Then
                GoTo _Error
            End If

            ' Dimensions are only built after all three texts parse; the fields are not checked
            ' for being valid here.
            _Dimensions = New LWH(dX, dY, dZ)
            Exit Sub
        Catch ex As Exception
        End Try

_Error:
        _Dimensions = LWH.Unset
    End Sub

    ''' <summary>
    ''' The dimensions are copied into a new LWH, so later changes to the caller's object do not
    ''' reach this item.
    ''' </summary>
    Public Sub New(ivEnabled As Boolean, ivSize As Double, ivDimensions As LWH)
        MyBase.New()
        Try
            InitializeMe()

            _Enabled = ivEnabled
            _Size = ivSize

            If (ivDimensions IsNot Nothing) Then
                If (ivDimensions.IsValid) Then
                    _Dimensions = New LWH(ivDimensions)
                End If
            End If
            Exit Sub
        Catch ex As Exception
        End Try

        _Dimensions = LWH.Unset
    End Sub

    Public Overrides Function Equals(obj As Object) As Boolean
        ' Uses cDefaultTolerance for the size, dimensions and factors comparison.
        Return Me.Equals(obj, cDefaultTolerance)
    End Function

    ''' <summary>
    ''' True when obj is an obj_SizeItem with the same state and its size, dimensions and factors within ivTolerance; the Id is not compared, and Factors Unset on both sides count as equal.
    ''' </summary>
    Public Overloads Function Equals(obj As Object, ivTolerance As Double) As Boolean
        ' Any object that is not an obj_SizeItem, including Nothing, compares unequal.
        Dim item As obj_SizeItem = TryCast(obj, obj_SizeItem)
        If item Is Nothing Then Return False
        Return _Enabled = item.Enabled AndAlso torleRex.lib_Math.IsOnTolerance(_Size, item.Size, ivTolerance) = torleRex.lib_Math.eToleranceResult.OnTolerance AndAlso
               _Dimensions.Equals(item.Dimensions, ivTolerance) AndAlso (Not _Factors.IsValid AndAlso Not item.Factors.IsValid OrElse _Factors.Equals(item.Factors, ivTolerance))
    End Function

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The _disposed check stops a second call from disposing the handle twice; a call with
    ''' disposing False only sets the flag.
    ''' </summary>
    Protected Overloads Sub Dispose(disposing As Boolean)
        If _disposed Then
            Exit Sub
        End If

        If disposing Then
            ' Dispose managed resources.
            _handle.Dispose()
        End If

        _disposed = True
    End Sub

    ''' <summary>
    ''' A freshly constructed default item is not valid, because its Dimensions start Unset. Only
    ''' Length and Width are tested for being positive, and any exception also yields False.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            If (_Size <= 0) Then
                GoTo _Error
            End If

            If Not (_Dimensions.IsValid) Then
                GoTo _Error
            End If

            If (_Dimensions.Length <= 0) Or (_Dimensions.Width <= 0) Then
                GoTo _Error
            End If

            Return True
        Catch
        End Try

_Error:
        Return False
    End Function

    ''' <summary>
    ''' Returns Nothing if any step throws. Factors are written even when they are Unset, so
    ''' ParseXML always finds both nested elements.
    ''' </summary>
    Public Overridable Function ToXML(ivDecimalResolution As Integer) As String
        Try
            Dim lcTypeName As String = Me.GetType().Name
            Dim lcElementName As String

            Dim strXML As String = "<" & lcTypeName & ">" & System.Environment.NewLine

            'VERSION
            lcElementName = "Version"
            ' The assembly's own version is written here, and ParseXML accepts only major version
            ' 7. Output from an assembly with any other major version therefore cannot be read
            ' back.
            strXML = strXML & "<" & lcElementName & ">" & My.Application.Info.Version.ToString & "</" & lcElementName & ">" & System.Environment.NewLine


            lcElementName = "Id"
            strXML = strXML & "<" & lcElementName & ">" & _Id.ToString & "</" & lcElementName & ">" & System.Environment.NewLine

            lcElementName = "Enabled"
            strXML = strXML & "<" & lcElementName & ">" & _Enabled.ToString & "</" & lcElementName & ">" & System.Environment.NewLine

            lcElementName = "Size"
            strXML = strXML & "<" & lcElementName & ">" & lib_Math.FormatNumber(_Size, ivDecimalResolution) & "</" & lcElementName & ">" & System.Environment.NewLine

            Dim lcDimensions As String = _Dimensions.ToXML(ivDecimalResolution)
            lcElementName = "Dimensions"
            strXML = strXML & "<" & lcElementName & ">" & System.Environment.NewLine & lcDimensions & System.Environment.NewLine & "</" & lcElementName & ">" & System.Environment.NewLine

            Dim lcFactors As String = _Factors.ToXML(ivDecimalResolution)
            lcElementName = "Factors"
            strXML = strXML & "<" & lcElementName & ">" & System.Environment.NewLine & lcFactors & System.Environment.NewLine & "</" & lcElementName & ">" & System.Environment.NewLine


            strXML = strXML & "</" & lcTypeName & ">"


            Return strXML
        Catch ex As Exception
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' On success item is a new instance. On version mismatch or an exception, item is set to
    ''' Nothing and False is returned.
    ''' </summary>
    Public Shared Function ParseXML(ivXMLContent As String, ByRef item As obj_SizeItem) As Boolean
        Try
            ' oDefault supplies the fallbacks. For example, a missing Size element gives 37, and a
            ' missing Id gives oDefault's freshly generated Guid.
            Dim oDefault As obj_SizeItem = New obj_SizeItem
            item = New obj_SizeItem

            Dim lcPosition As Integer = 0
            Dim lcVersionStr As String = lib_XML.GetElement(lcPosition, "Version", ivXMLContent)
            Dim lcVersion As System.Version = Nothing
            If System.Version.TryParse(lcVersionStr, lcVersion) Then
                If (lcVersion.Major = 7) Then    'Actual Version
                    ' lcPosition is reset to 0 before each lookup, so every element is searched
                    ' from the start of the content and their order in the XML does not matter.
                    lcPosition = 0
                    Dim lcStr As String = lib_XML.GetElement(lcPosition, "Id", ivXMLContent)
                    ' Passing a property ByRef makes VB write the parsed value back through the
                    ' setter after the call; the fallback assignment then overwrites it on
                    ' failure.
                    If Not (System.Guid.TryParse(lcStr, item.Id)) Then
                        item.Id = oDefault.Id
                    End If

                    lcPosition = 0
                    lcStr = lib_XML.GetElement(lcPosition, "Enabled", ivXMLContent)
                    If Not (Boolean.TryParse(lcStr, item.Enabled)) Then
                        item.Enabled = oDefault.Enabled
                    End If

                    lcPosition = 0
                    lcStr = lib_XML.GetElement(lcPosition, "Size", ivXMLContent)
                    If Not (lib_Math.DoubleTryParse(lcStr, item.Size)) Then
                        item.Size = oDefault.Size
                    End If

                    lcPosition = 0
                    lcStr = lib_XML.GetElement(lcPosition, "Dimensions", ivXMLContent)
                    ' The inner text of the Dimensions element, as written by LWH.ToXML, is parsed
                    ' into a new LWH.
                    If Not (LWH.ParseXML(lcStr, item.Dimensions)) Then
                        item.Dimensions = oDefault.Dimensions
                    End If

                    lcPosition = 0
                    lcStr = lib_XML.GetElement(lcPosition, "Factors", ivXMLContent)
                    If Not (LWH.ParseXML(lcStr, item.Factors)) Then
                        item.Factors = oDefault.Factors
                    End If

                    Return True
                End If
            End If
        Catch ex As Exception
        End Try

        item = Nothing
        Return False
    End Function

    Private Sub InitializeMe()
        ' On Error Resume Next lets the remaining defaults still be assigned if one assignment
        ' throws.
        On Error Resume Next

        _Id = Guid.NewGuid
        _Enabled = True
        ' This is the default size used by every constructor and by ParseXML for a missing or
        ' unparsable Size.
        _Size = 37
        _Dimensions = LWH.Unset
        _Factors = LWH.Unset
    End Sub
    ' Properties

    Public Property Id As Guid
        Get
            Return _Id
        End Get
        Set(value As Guid)
            _Id = value
        End Set
    End Property
    Private _Id As Guid

    Public Property Enabled As Boolean
        Get
            Return _Enabled
        End Get
        Set(value As Boolean)
            _Enabled = value
        End Set
    End Property
    Private _Enabled As Boolean

    Public Property Size As Double
        Get
            Return _Size
        End Get
        Set(value As Double)
            _Size = value
        End Set
    End Property
    Private _Size As Double

    ''' <summary>
    ''' Unlike the constructors, the setter stores the given reference without copying or validating
    ''' it.
    ''' </summary>
    Public Property Dimensions As LWH
        Get
            Return _Dimensions
        End Get
        Set(value As LWH)
            _Dimensions = value
        End Set
    End Property
    Private _Dimensions As LWH

    Public Property Factors As LWH
        Get
            Return _Factors
        End Get
        Set(value As LWH)
            _Factors = value
        End Set
    End Property
    Private _Factors As LWH
End Class
