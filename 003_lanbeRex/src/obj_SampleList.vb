''' <summary>
''' Keeps an ordered list of obj_Sample points and writes or reads it as one XML document: a root
''' element holds a Version element followed by each sample's own ToXML block. Each constructor
''' creates the list through InitializeMe; if construction throws, the list is left as Nothing and
''' IsValid reports False. The copy constructor clones every sample, while Add and AddRange store
''' the given references. Remove and IndexOf rely on obj_Sample.Equals, so they match points within
''' the default tolerance rather than by identity.
''' </summary>
Public NotInheritable Class obj_SampleList
    Implements IDisposable

#Region " Contructors & Destructors"

    Public Sub New()
        Try
            InitializeMe()
            Exit Sub
        Catch ex As Exception
        End Try
        _objlist = Nothing
    End Sub
    Public Sub New(ByVal item As obj_SampleList)
        Try
            InitializeMe()
            If item IsNot Nothing Then
                For ix As Integer = 0 To item.Count - 1
                    ' Each sample is copied through the obj_Sample copy constructor, so editing
                    ' the new list's points leaves the source list untouched.
                    Dim lSample As New obj_Sample(item(ix))
                    _objlist.Add(lSample)
                Next
            End If
            Exit Sub
        Catch ex As Exception
        End Try
        _objlist = Nothing
    End Sub

    '  ------------ Scipt from Tutorial

    Private _disposed As Boolean = False
    Private _handle As New Microsoft.Win32.SafeHandles.SafeFileHandle(System.IntPtr.Zero, True)

    ' Public implementation of Dispose pattern callable by consumers.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ' Protected implementation of Dispose pattern.
    Protected Sub Dispose(disposing As Boolean)
        If _disposed Then Return

        If disposing Then
            ' Dispose managed state (managed objects).
            _handle.Dispose()
        End If

        _disposed = True
    End Sub

#End Region

#Region " Properties"

    '' Data 
    Private _objlist As System.Collections.Generic.List(Of obj_Sample)
    Default Public Property [Objects](ByVal index As Integer) As obj_Sample
        Get
            ' A read outside the range, such as index 3 on a three-item list, returns Nothing
            ' instead of throwing.
            If index < 0 Or index > _objlist.Count - 1 Then
                Return Nothing
            Else
                Return _objlist(index)
            End If
        End Get
        Set(ByVal value As obj_Sample)
            ' Writes have no range check of their own, so the List's check applies and any index
            ' outside 0 to Count-1 throws; this setter cannot append.
            _objlist(index) = value
        End Set
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Count = _objlist.Count
        End Get
    End Property

#End Region

#Region " Methods"

    Public Function IsValid() As Boolean
        Try
            If _objlist Is Nothing Then Exit Function
            For ix As Integer = 0 To _objlist.Count - 1
                ' An empty list counts as valid; a Nothing element throws inside the loop, is
                ' caught, and yields False.
                If Not _objlist(ix).IsValid Then Exit Function
            Next
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function

    '' XML DOCs --------------------------------------------

    Public Function ToXML(ivDecimalResolution As Integer) As String

        Try

            Dim lPrm As String = Me.GetType.Name
            Dim lXML As String = "<" & lPrm & ">" & System.Environment.NewLine

            lPrm = "Version"
            ' Written before any sample, so it is the first Version element ParseXML finds when it
            ' searches from position 0.
            lXML &= "<" & lPrm & ">" & My.Application.Info.Version.ToString & "</" & lPrm & ">" & System.Environment.NewLine

            ' .Data
            For ix As Integer = 0 To _objlist.Count - 1
                ' Each sample's block carries its own Version element; if a sample throws, the
                ' whole method returns Nothing.
                lXML &= _objlist(ix).ToXML(ivDecimalResolution) & System.Environment.NewLine
            Next

            lXML &= "</" & Me.GetType.Name & ">"

            Return lXML

        Catch
            Return Nothing
        End Try

    End Function

    '' NEW ----------------------------------------------------

    Public Sub Add(ByVal item As obj_Sample)
        ' No Nothing check is made; a Nothing element later makes IsValid return False and ToXML
        ' return Nothing.
        _objlist.Add(item)
    End Sub
    Public Sub AddRange(ByVal itens As System.Collections.Generic.List(Of obj_Sample))
        For ix As Integer = 0 To itens.Count - 1
            _objlist.Add(itens(ix))
        Next
    End Sub
    ''' <summary>
    ''' Adds the same sample objects, not copies, so both lists then share and see changes to them.
    ''' </summary>
    Public Sub AddRange(ByVal itens As obj_SampleList)
        For ix As Integer = 0 To itens.Count - 1
            _objlist.Add(itens(ix))
        Next
    End Sub
    Public Sub Clear()
        _objlist.Clear()
    End Sub
    Public Sub Remove(ByVal item As obj_Sample)
        ' Removes only the first sample equal within tolerance, which may be a different instance
        ' than item; nothing happens when none matches.
        _objlist.Remove(item)
    End Sub

    ''' <summary>
    ''' Matches with Equals, as Remove does, and returns the first hit.
    ''' </summary>
    Public Function IndexOf(ByVal item As obj_Sample) As Integer
        For ix As Integer = 0 To _objlist.Count - 1
            ' A Nothing item never matches, since Equals returns False for it, so the result is
            ' then -1.
            If _objlist(ix).Equals(item) Then Return ix
        Next
        Return -1
    End Function

    Public Shared Function ParseXML(ivXMLContent As String, ByRef item As obj_SampleList) As Boolean
        Try

            Dim lDummy As New obj_SampleList
            item = New obj_SampleList

            ' Object VERSION 
            Const cSupportedVersion As Integer = 7

            Dim lTMP As String
            Dim lPos As Integer

            '[0] check the Version
            lPos = 0
            lTMP = torleRex.lib_XML.GetElement(lPos, "Version", ivXMLContent)
            Dim lVersion As Version = Nothing
            If Version.TryParse(lTMP, lVersion) Then

                ' Any other major version fails the whole parse, leaving item as Nothing.
                If lVersion.Major = cSupportedVersion Then

                    lPos = 0
                    Do
                        ' Reads the obj_Sample elements ToXML writes, in order; GetElement moves
                        ' lPos past each one.
                        lTMP = torleRex.lib_XML.GetElement(lPos, "obj_Sample", ivXMLContent)
                        ' GetElement returns Nothing once no further obj_Sample element follows
                        ' lPos, which ends the loop.
                        If lTMP Is Nothing Then Exit Do

                        Dim lObject As obj_Sample = Nothing
                        ' A sample that fails to parse is skipped silently, so the result may hold
                        ' fewer items than were written.
                        If obj_Sample.ParseXML(lTMP, lObject) Then
                            item.Add(lObject)
                        End If
                    Loop

                    ' Returns True even when no sample elements were found, giving an empty list.
                    Return True
                End If

            End If

        Catch
        End Try

        item = Nothing
        Return False

    End Function

    Private Sub InitializeMe()
        On Error Resume Next
        ' Replaces any existing list with a new empty one.
        _objlist = New System.Collections.Generic.List(Of obj_Sample)
    End Sub

#End Region

End Class
