' Holds an ordered list of template sections and converts it to and from text. ToXML nests each
' item's own tag text in numbered item1, item2 elements under a root named after the class, and
' ParseXML walks those numbers until one is missing. ToStringCollection and TryParse do the same
' with one string per item, the form DefaultProperties reads from the cp_IOPoints_Content setting.
' IsValid checks the whole list, ExistsFlags searches its lines for tokens, and FlagsNormals and
' FlagsThickness supply two token sets.
Option Explicit On
Option Strict On

Imports torleRex.lib_XML
Imports torleRex.lib_Convert
Public Class obj_ContentList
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
        ' Guards against repeated calls; the handle wraps IntPtr.Zero and is disposed only on the
        ' explicit Dispose path.
        If _disposed Then Return
        If disposing Then
            _handle.Dispose()
        End If
        _disposed = True
    End Sub

#End Region

    ''' <summary>
    ''' Backing list; a constructor sets it to Nothing when it throws, and IsValid then reports
    ''' False.
    ''' </summary>
    Private _objlist As List(Of obj_ContentItem)

#Region "Initialization"

    Public Sub New()
        Try
            InitializeMe()
        Catch ex As Exception
            _objlist = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Copies each item through the obj_ContentItem copy constructor, so the new list owns separate
    ''' items and line collections; a Nothing item gives an empty list.
    ''' </summary>
    Public Sub New(ByVal item As obj_ContentList)
        Try
            InitializeMe()
            If item IsNot Nothing Then
                For i As Integer = 0 To item.Count - 1
                    Dim lvItemCopy As New obj_ContentItem(item(i))
                    _objlist.Add(lvItemCopy)
                Next
            End If
        Catch ex As Exception
            _objlist = Nothing
        End Try
    End Sub

#End Region

#Region ""

    ''' <summary>
    ''' The getter returns Nothing for an index outside 0 to Count - 1, for example -1 or Count. The
    ''' setter makes no such check, so List raises ArgumentOutOfRangeException.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As obj_ContentItem

        Get
            If index < 0 Or index > _objlist.Count - 1 Then Return Nothing
            Return _objlist(index)
        End Get

        Set(ByVal value As obj_ContentItem)
            _objlist(index) = value
        End Set

    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return _objlist.Count
        End Get
    End Property

    ''' <summary>
    ''' True only when the list exists, every item passes its own IsValid and at least one item is a
    ''' Body. An empty list therefore fails, as does a list of Head items only.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try

            If _objlist Is Nothing Then Exit Try

            Dim lvOK As Boolean = False

            For i As Integer = 0 To _objlist.Count - 1
                If Not _objlist(i).IsValid Then Exit Try
                If _objlist(i).Type = obj_ContentItem.eSectionType.Body Then lvOK = True
            Next
            If Not lvOK Then Exit Try

            Return True

        Catch ex As Exception
            'Continue on error
        End Try

        Return False

    End Function

    ''' <summary>
    ''' For two items this gives &lt;obj_ContentList&gt;, a Version line, &lt;item1&gt;first item's
    ''' tags&lt;/item1&gt;, &lt;item2&gt;second item's tags&lt;/item2&gt;, then
    ''' &lt;/obj_ContentList&gt;, with trailing LineChars trimmed before the closing root tag.
    ''' Numbering starts at 1 because ParseXML begins its search at item1. Returns Nothing if
    ''' anything throws.
    ''' </summary>
    Public Function ToXML() As String

        Try
            Dim lvNmClass As String = Me.GetType().Name
            Dim lvStrings As String = "<" & lvNmClass & ">" & vbNewLine
            Dim lvVersion As String = My.Application.Info.Version.ToString()
            lvStrings &= "<Version>" & lvVersion & "</Version>" & vbNewLine
            For i As Integer = 0 To _objlist.Count - 1
                lvStrings &= String.Format("<item{0}>", (i + 1).ToString) & _objlist(i).ToXML &
                     String.Format("</item{0}>", (i + 1).ToString) & vbNewLine
            Next
            lvStrings = lvStrings.TrimEnd(LineChars)
            lvStrings &= "</" & lvNmClass & ">"

            Return lvStrings

        Catch ex As Exception
            'Continue on error
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns True as soon as any line contains any of ivFlags as a substring. Head items are
    ''' searched in OnCoordinate only, Body items in all three lists, and Unset items are skipped.
    ''' For example, the FlagsThickness tokens with a Body line "X[D]" give True. Nothing or an
    ''' empty ivFlags gives False, as does an exception such as one from a Nothing line.
    ''' </summary>
    Public Function ExistsFlags(ByVal ivFlags As List(Of String)) As Boolean
        Try
            If ivFlags Is Nothing OrElse ivFlags.Count = 0 Then Exit Try

            For i As Integer = 0 To _objlist.Count - 1

                If _objlist(i).Type = obj_ContentItem.eSectionType.Head Then

                    If _objlist(i).OnCoordinate IsNot Nothing AndAlso _objlist(i).OnCoordinate.Count > 0 Then
                        For k As Integer = 0 To _objlist(i).OnCoordinate.Count - 1
                            For h As Integer = 0 To ivFlags.Count - 1
                                If _objlist(i).OnCoordinate(k).IndexOf(ivFlags(h)) >= 0 Then
                                    Return True
                                End If
                            Next
                        Next
                    End If

                ElseIf _objlist(i).Type = obj_ContentItem.eSectionType.Body Then

                    If _objlist(i).OnObjectStart IsNot Nothing AndAlso _objlist(i).OnObjectStart.Count > 0 Then
                        For k As Integer = 0 To _objlist(i).OnObjectStart.Count - 1
                            For h As Integer = 0 To ivFlags.Count - 1
                                If _objlist(i).OnObjectStart(k).IndexOf(ivFlags(h)) >= 0 Then
                                    Return True
                                End If
                            Next
                        Next
                    End If

                    If _objlist(i).OnCoordinate IsNot Nothing AndAlso _objlist(i).OnCoordinate.Count > 0 Then
                        For k As Integer = 0 To _objlist(i).OnCoordinate.Count - 1
                            For h As Integer = 0 To ivFlags.Count - 1
                                If _objlist(i).OnCoordinate(k).IndexOf(ivFlags(h)) >= 0 Then
                                    Return True
                                End If
                            Next
                        Next
                    End If

                    If _objlist(i).OnObjectEnd IsNot Nothing AndAlso _objlist(i).OnObjectEnd.Count > 0 Then
                        For k As Integer = 0 To _objlist(i).OnObjectEnd.Count - 1
                            For h As Integer = 0 To ivFlags.Count - 1
                                If _objlist(i).OnObjectEnd(k).IndexOf(ivFlags(h)) >= 0 Then
                                    Return True
                                End If
                            Next
                        Next
                    End If

                End If

            Next

        Catch ex As Exception
            'COntinue on error
        End Try

        Return False

    End Function

#End Region

#Region "Manage List"

    Public Sub Add(ByVal item As obj_ContentItem)
        _objlist.Add(item)
    End Sub

    ''' <summary>
    ''' Adds the given instances themselves rather than copies, so edits made through either list
    ''' affect the same items.
    ''' </summary>
    Public Sub AddRange(ByVal itens As List(Of obj_ContentItem))

        For i As Integer = 0 To itens.Count - 1
            _objlist.Add(itens(i))
        Next

    End Sub

    Public Sub AddRange(ByVal itens As obj_ContentList)

        For i As Integer = 0 To itens.Count - 1
            _objlist.Add(itens(i))
        Next

    End Sub

    Public Sub Clear()
        _objlist.Clear()
    End Sub

    ''' <summary>
    ''' obj_ContentItem does not override Equals, so this removes the first entry that is the same
    ''' instance as item.
    ''' </summary>
    Public Sub Remove(ByVal item As obj_ContentItem)
        _objlist.Remove(item)
    End Sub

    ''' <summary>
    ''' One string per item, each holding that item's ToXML text, in list order; this is the input
    ''' TryParse expects. Any exception yields an empty collection instead of a partial one.
    ''' </summary>
    Public Function ToStringCollection() As Specialized.StringCollection

        Try

            Dim lvStrings As New Specialized.StringCollection
            For i As Integer = 0 To Me.Count - 1
                lvStrings.Add(Me.Item(i).ToXML)
            Next

            Return lvStrings

        Catch ex As Exception
            'Continue o error
        End Try

        Return New Specialized.StringCollection

    End Function

#End Region

#Region "XML Serialization > XML Conversion"

    ''' <summary>
    ''' Converts the declared default of the cp_IOPoints_Content setting into entries and parses
    ''' each entry as one item. Entries that ParseXML rejects are dropped silently, so the result
    ''' may hold fewer items than the setting has entries.
    ''' </summary>
    Public Shared Function DefaultProperties() As obj_ContentList

        Dim lvRet As New obj_ContentList(Nothing)
        Dim lvContentList As Specialized.StringCollection = _
                                    torleRex.lib_Convert.ToStringCollection(CStr(My.Settings.Properties.Item("cp_IOPoints_Content").DefaultValue))
        For i As Integer = 0 To lvContentList.Count - 1
            Dim lvItem As obj_ContentItem = Nothing
            If obj_ContentItem.ParseXML(lvContentList(i), lvItem) Then
                lvRet.Add(lvItem)
            End If
        Next
        Return lvRet

    End Function

    ''' <summary>
    ''' Returns False and sets item to Nothing only for a Nothing collection or an exception.
    ''' Entries that fail to parse are skipped, so an empty collection, or one with no parsable
    ''' entries, still gives True with an empty list.
    ''' </summary>
    Public Shared Function TryParse(ByVal ivStringCollection As Specialized.StringCollection, ByRef item As obj_ContentList) As Boolean

        Try

            If ivStringCollection Is Nothing Then Exit Try

            item = New obj_ContentList

            If ivStringCollection.Count > 0 Then
                For i As Integer = 0 To ivStringCollection.Count - 1
                    Dim lvItem As obj_ContentItem = Nothing
                    If obj_ContentItem.ParseXML(ivStringCollection(i), lvItem) Then
                        item.Add(lvItem)
                    End If
                Next
            End If

            Return True

        Catch ex As Exception
            'Continue on error
        End Try

        item = Nothing
        Return False

    End Function

    ''' <summary>
    ''' Accepts only text whose Version has major number 1; any other version, an unreadable Version
    ''' or an exception gives False with item set to Nothing.
    ''' </summary>
    Public Shared Function ParseXML(ByVal ivXMLContent As String, ByRef item As obj_ContentList) As Boolean

        Try
            Dim lvDefault As New obj_ContentList
            item = New obj_ContentList

            Dim lvRead As Integer = 0
            Dim lvStrVersion As String = GetElement(lvRead, "<Version>", ivXMLContent)
            Dim lvVersion As Version = Nothing
            If Not Version.TryParse(lvStrVersion, lvVersion) Then Exit Try

            If lvVersion.Major = 1 Then
                Dim i As Integer = 1
                lvRead = 0
                ' lvRead is set to 0 once, before the loop, so any position GetElement stores in
                ' it carries from one item to the next. The loop stops at the first missing
                ' number: with item1 and item3 present but no item2, only item1 is read. Items
                ' that fail their own ParseXML are skipped without ending the loop.
                While True
                    Dim lvInner As String = GetElement(lvRead, "item" & i.ToString, ivXMLContent)
                    If lvInner Is Nothing Then Exit While
                    i += 1

                    Dim lvItem As obj_ContentItem = Nothing
                    If obj_ContentItem.ParseXML(lvInner, lvItem) Then
                        item.Add(lvItem)
                    End If

                End While

                Return True

            End If

        Catch ex As Exception
            'Continue on error
        End Try

        item = Nothing
        Return False

    End Function

#End Region

    ''' <summary>
    ''' One set of tokens for ExistsFlags; the list is built anew on each call, so a caller may
    ''' change the returned list without affecting later calls.
    ''' </summary>
    Public Shared Function FlagsNormals() As List(Of String)

        Dim lvNorm As New List(Of String)
        lvNorm.Add("[I]")
        lvNorm.Add("[J]")
        lvNorm.Add("[K]")
        lvNorm.Add("[α]")
        lvNorm.Add("[β]")
        lvNorm.Add("[γ]")
        lvNorm.Add("[αR]")
        lvNorm.Add("[βR]")
        lvNorm.Add("[γR]")
        lvNorm.Add("[αD]")
        lvNorm.Add("[βD]")
        lvNorm.Add("[γD]")
        lvNorm.Add("[ψ]")
        lvNorm.Add("[θ]")
        lvNorm.Add("[φ]")
        lvNorm.Add("[ψR]")
        lvNorm.Add("[θR]")
        lvNorm.Add("[φR]")
        lvNorm.Add("[ψD]")
        lvNorm.Add("[θD]")
        lvNorm.Add("[φD]")

        Return lvNorm

    End Function

    ''' <summary>
    ''' A second token set, [D] and [T], in the same bracketed form for ExistsFlags.
    ''' </summary>
    Public Shared Function FlagsThickness() As List(Of String)

        Dim lvNorm As New List(Of String)
        lvNorm.Add("[D]")
        lvNorm.Add("[T]")

        Return lvNorm

    End Function

#Region "Private"

    ''' <summary>
    ''' Creates the empty backing list; both constructors start here.
    ''' </summary>
    Private Sub InitializeMe()

        On Error Resume Next

        _objlist = New List(Of obj_ContentItem)

    End Sub

#End Region

End Class
