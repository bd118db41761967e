' Describes one section of an output template: a name, a Head or Body type, and three lists of
' text lines for an object's start, each coordinate and an object's end. An instance is created
' from defaults, copied from another item, or rebuilt by ParseXML from the tag text that ToXML
' writes; both directions rely on helpers from lib_XML and lib_Convert. IsValid decides whether a
' section is usable. Both constructors end by calling CommandOptions, which fills Type_Values with
' the selectable types.
Option Explicit On
Option Strict On

Imports System.Collections.Specialized
Imports Rhino.UI
Imports torleRex.lib_XML
Imports torleRex.lib_Convert
Public Class obj_ContentItem
    Implements IDisposable

    ' ----------------------------------------------------------
#Region " IDisposable Members "

    ' To detect redundant calls 
    Private _disposed As Boolean = False

    ' Instantiate a SafeHandle instance.
    Private _handle As Microsoft.Win32.SafeHandles.SafeFileHandle = _
        New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True)

    ' Public implementation of Dispose pattern callable by consumers. 
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ' Protected implementation of Dispose pattern. 
    Protected Sub Dispose(ByVal disposing As Boolean)
        ' The _disposed flag makes repeated calls do nothing; the wrapped handle holds IntPtr.Zero
        ' and is released only when disposing is True.
        If _disposed Then Return
        If disposing Then
            _handle.Dispose()
        End If
        _disposed = True
    End Sub

#End Region

    ''' <summary>
    ''' Pairs for the selectable section types, built by CommandOptions without the Unset member.
    ''' </summary>
    Private _Type_Values() As LocalizeStringPair

    Private _Name As String
    Private _Type As eSectionType

    ''' <summary>
    ''' IsValid and the list's ExistsFlags consider OnObjectStart and OnObjectEnd only for Body
    ''' items, while OnCoordinate is used for both types.
    ''' </summary>
    Private _OnObjectStart As StringCollection
    Private _OnCoordinate As StringCollection
    Private _OnObjectEnd As StringCollection

    Enum eSectionType
        Unset = 0
        Head = 1
        Body = 2
    End Enum

    ''' <summary>
    ''' A fresh default instance from DefaultProperties; InitializeMe takes its collections
    ''' directly, so this item owns them and shares them with no other item.
    ''' </summary>
    Private _default As obj_ContentItem

#Region "Initialization"

    ''' <summary>
    ''' Fills every field from DefaultProperties; if that throws, the type becomes Unset so IsValid
    ''' reports the item as unusable.
    ''' </summary>
    Public Sub New()

        Try
            InitializeMe()

        Catch ex As Exception
            _Type = eSectionType.Unset
        End Try

    End Sub

    ''' <summary>
    ''' Copies item's lines into new StringCollection objects, so editing the copy's lists never
    ''' touches the source. A Nothing item leaves all fields unset, which DefaultProperties relies
    ''' on.
    ''' </summary>
    Public Sub New(ByVal item As obj_ContentItem)

        Try

            If item IsNot Nothing Then
                _Name = item.Name
                _Type = item.Type

                _OnObjectStart = New StringCollection
                If item.OnObjectStart IsNot Nothing AndAlso item.OnObjectStart.Count > 0 Then
                    Dim lvList As List(Of String) = ToStringList(item.OnObjectStart)
                    _OnObjectStart.AddRange(lvList.ToArray)
                End If
                _OnCoordinate = New StringCollection
                If item.OnCoordinate IsNot Nothing AndAlso item.OnCoordinate.Count > 0 Then
                    Dim lvList As List(Of String) = ToStringList(item.OnCoordinate)
                    _OnCoordinate.AddRange(lvList.ToArray)
                End If
                _OnObjectEnd = New StringCollection
                If item.OnObjectEnd IsNot Nothing AndAlso item.OnObjectEnd.Count > 0 Then
                    Dim lvList As List(Of String) = ToStringList(item.OnObjectEnd)
                    _OnObjectEnd.AddRange(lvList.ToArray)
                End If

            End If

            CommandOptions()

        Catch ex As Exception
            _Type = eSectionType.Unset
        End Try

    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property Type_Values() As LocalizeStringPair()
        Get
            Return Me._Type_Values
        End Get
    End Property

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Property Type() As eSectionType
        Get
            Return _Type
        End Get
        Set(ByVal value As eSectionType)
            _Type = value
        End Set
    End Property

    Public Property OnObjectStart() As StringCollection
        Get
            Return _OnObjectStart
        End Get
        Set(ByVal value As StringCollection)
            _OnObjectStart = value
        End Set
    End Property

    Public Property OnCoordinate() As StringCollection
        Get
            Return _OnCoordinate
        End Get
        Set(ByVal value As StringCollection)
            _OnCoordinate = value
        End Set
    End Property

    Public Property OnObjectEnd() As StringCollection
        Get
            Return _OnObjectEnd
        End Get
        Set(ByVal value As StringCollection)
            _OnObjectEnd = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True when the name has non-blank text, the type is set and at least one line is
    ''' non-blank. A non-blank OnCoordinate line counts for both types; for Body items an
    ''' OnObjectStart or OnObjectEnd line also counts. For example, a Head with OnObjectStart {"x"}
    ''' and an empty OnCoordinate gives False. A Nothing collection throws and is reported as False.
    ''' </summary>
    Public Function IsValid() As Boolean

        Try

            If String.IsNullOrWhiteSpace(_Name) Then Exit Try
            If _Type = eSectionType.Unset Then Exit Try

            For i As Integer = 0 To _OnCoordinate.Count - 1
                If Not String.IsNullOrWhiteSpace(_OnCoordinate(i)) Then Return True
            Next

            If _Type = eSectionType.Body Then
                For i As Integer = 0 To _OnObjectStart.Count - 1
                    If Not String.IsNullOrWhiteSpace(_OnObjectStart(i)) Then Return True
                Next
                For i As Integer = 0 To _OnCoordinate.Count - 1
                    If Not String.IsNullOrWhiteSpace(_OnCoordinate(i)) Then Return True
                Next
                For i As Integer = 0 To _OnObjectEnd.Count - 1
                    If Not String.IsNullOrWhiteSpace(_OnObjectEnd(i)) Then Return True
                Next
            End If

        Catch ex As Exception
            'Continue on error
        End Try

        Return False

    End Function

#End Region

#Region "XML Serialization > XML Conversion"

    ''' <summary>
    ''' Writes Version, Name, Type and the three line lists as sibling tags with no root element.
    ''' Each list's lines are joined with newlines inside its tag, and trailing LineChars are
    ''' trimmed before the closing tag. Type is written as the enum name, such as Body, which
    ''' ParseXML reads back with Enum.TryParse. Returns Nothing if anything throws.
    ''' </summary>
    Public Function ToXML() As String

        Try
            Dim lvXML As String = "<Version>" & My.Application.Info.Version.ToString & "</Version>" & Environment.NewLine

            Dim lvField As String = "Name"
            lvXML &= "<" & lvField & ">" & _Name & "</" & lvField & ">" & Environment.NewLine

            lvField = "Type"
            lvXML &= "<" & lvField & ">" & _Type.ToString & "</" & lvField & ">" & Environment.NewLine

            lvField = "OnObjectStart"
            lvXML &= "<" & lvField & ">"
            For i As Integer = 0 To _OnObjectStart.Count - 1
                lvXML &= _OnObjectStart(i) & Environment.NewLine
            Next
            lvXML = lvXML.TrimEnd(LineChars)
            lvXML &= "</" & lvField & ">" & Environment.NewLine

            lvField = "OnCoordinate"
            lvXML &= "<" & lvField & ">"
            For i As Integer = 0 To _OnCoordinate.Count - 1
                lvXML &= _OnCoordinate(i) & Environment.NewLine
            Next
            lvXML = lvXML.TrimEnd(LineChars)
            lvXML &= "</" & lvField & ">" & Environment.NewLine

            lvField = "OnObjectEnd"
            lvXML &= "<" & lvField & ">"
            For i As Integer = 0 To _OnObjectEnd.Count - 1
                lvXML &= _OnObjectEnd(i) & Environment.NewLine
            Next
            lvXML = lvXML.TrimEnd(LineChars)
            lvXML &= "</" & lvField & ">" & Environment.NewLine

            Return lvXML

        Catch ex As Exception
            'Continue on error
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Uses the constructor that takes Nothing because the parameterless constructor calls
    ''' InitializeMe, which calls back into this method and would recurse without end. The result is
    ''' an unnamed Head section with three empty lists.
    ''' </summary>
    Public Shared Function DefaultProperties() As obj_ContentItem

        Return New obj_ContentItem(Nothing) With {.Name = "",
                                                  .Type = eSectionType.Head,
                                                  .OnObjectStart = New StringCollection,
                                                  .OnCoordinate = New StringCollection,
                                                  .OnObjectEnd = New StringCollection
                                                  }

    End Function

    ''' <summary>
    ''' Rebuilds item from text written by ToXML. It returns False and sets item to Nothing when the
    ''' Version is missing or unparsable, when its major number is not 1, or when anything throws. A
    ''' Type that fails to parse or reads Unset falls back to the default Head, and a missing list
    ''' falls back to an empty collection.
    ''' </summary>
    Public Shared Function ParseXML(ByVal ivXMLContent As String, ByRef item As obj_ContentItem) As Boolean

        Try
            Dim lvDefault As obj_ContentItem = DefaultProperties()
            item = New obj_ContentItem

            Dim lvRead As Integer = 0
            Dim lvStrVersion As String = GetElement(lvRead, "<Version>", ivXMLContent)
            Dim lvVersion As Version = Nothing
            If Not Version.TryParse(lvStrVersion, lvVersion) Then Exit Try

            If lvVersion.Major = 1 Then

                ' lvRead is set back to 0 before each lookup, so a position left in it by the
                ' previous GetElement call does not carry into the next field.
                lvRead = 0
                Dim lvStr As String = GetElement(lvRead, "Name", ivXMLContent)
                item.Name = lvStr

                lvRead = 0
                lvStr = GetElement(lvRead, "Type", ivXMLContent)
                If Not [Enum].TryParse(lvStr, item.Type) Then
                    item.Type = lvDefault.Type
                End If
                If item.Type = eSectionType.Unset Then
                    item.Type = lvDefault.Type
                End If

                'OnObjectStart
                lvRead = 0
                lvStr = GetElement(lvRead, "OnObjectStart", ivXMLContent)
                Dim lvList As List(Of String) = ToStringList(lvStr)
                item.OnObjectStart = New StringCollection
                ' When ToStringList gives Nothing or an empty list, the empty collection assigned
                ' just above is kept.
                If lvList IsNot Nothing AndAlso lvList.Count > 0 Then
                    item.OnObjectStart = ToStringCollection(lvList)
                End If
                'OnCoordinate
                lvRead = 0
                lvStr = GetElement(lvRead, "OnCoordinate", ivXMLContent)
                lvList = ToStringList(lvStr)
                item.OnCoordinate = New StringCollection
                If lvList IsNot Nothing AndAlso lvList.Count > 0 Then
                    item.OnCoordinate = ToStringCollection(lvList)
                End If
                'OnObjectEnd
                lvRead = 0
                lvStr = GetElement(lvRead, "OnObjectEnd", ivXMLContent)
                lvList = ToStringList(lvStr)
                item.OnObjectEnd = New StringCollection
                If lvList IsNot Nothing AndAlso lvList.Count > 0 Then
                    item.OnObjectEnd = ToStringCollection(lvList)
                End If

                Return True

            End If

        Catch ex As Exception
            'Continue on error
        End Try

        item = Nothing
        Return False

    End Function

#End Region

#Region "Private"

    ''' <summary>
    ''' On Error Resume Next skips any failing statement and carries on, so a fault leaves the later
    ''' fields at whatever they already held.
    ''' </summary>
    Private Sub InitializeMe()

        On Error Resume Next

        _default = obj_ContentItem.DefaultProperties
        _Name = _default.Name
        _Type = _default.Type
        _OnObjectStart = _default.OnObjectStart
        _OnCoordinate = _default.OnCoordinate
        _OnObjectEnd = _default.OnObjectEnd

        CommandOptions()

    End Sub

    ''' <summary>
    ''' Enum.GetNames lists names in value order (Unset, Head, Body), so the array is sized to
    ''' Length minus 2 and index 0 is skipped. Head lands in slot 0 and Body in slot 1, each paired
    ''' with the text that the Get call returns for its name.
    ''' </summary>
    Private Sub CommandOptions()

        On Error Resume Next

        Dim lvNames() As String = [Enum].GetNames(GetType(eSectionType))
        ReDim _Type_Values(0 To lvNames.Length - 2)
        For i As Integer = 1 To lvNames.Length - 1
            _Type_Values(i - 1) = New LocalizeStringPair(lvNames(i), _Declares.MyPlugin.d.Get(lvNames(i)))
        Next

    End Sub


#End Region

End Class
