' Keeps an ordered list of obj_SizeItem values, with indexed access, lookup by Id text or by size,
' and XML read and write. ToXML writes a Version element followed by each item's own XML. ParseXML
' requires major version 7 and then reads obj_SizeItem elements one after another until one fails
' to parse. The copy constructor builds a new obj_SizeItem for each source entry.
Imports torleRex


Public NotInheritable Class obj_SizeList
    Implements IDisposable


    Private _disposed As Boolean = False
    Private _handle As New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True)
    ''' <summary>
    ''' Created by InitializeMe; every member except IsValid uses it without a Nothing check.
    ''' </summary>
    Private _objlist As List(Of obj_SizeItem)

    Public Sub New()
        Try
            InitializeMe()
            Exit Sub
        Catch ex As Exception

        End Try
        _objlist = Nothing
    End Sub
    ''' <summary>
    ''' Each entry is rebuilt through obj_SizeItem's copy constructor. If that throws partway, the
    ''' whole list is set to Nothing.
    ''' </summary>
    Public Sub New(ByVal item As obj_SizeList)
        Try
            InitializeMe()
            If item IsNot Nothing Then
                For i As Integer = 0 To item.Count - 1
                    Dim out As New obj_SizeItem(item(i))
                    _objlist.Add(out)
                Next
            End If
            Exit Sub
        Catch ex As Exception

        End Try
        _objlist = Nothing
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Protected Sub Dispose(ByVal disposing As Boolean)
        If _disposed Then Return
        If disposing Then
            _handle.Dispose()
        End If
        _disposed = True
    End Sub
    ''' <summary>
    ''' Reading an index outside 0 to Count - 1 returns Nothing. Writing goes straight to List(Of
    ''' T), which throws for such an index.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As obj_SizeItem
        Get
            If index < 0 Or index > _objlist.Count - 1 Then Return Nothing
            Return _objlist.Item(index)
        End Get
        Set(value As obj_SizeItem)
            _objlist.Item(index) = value
        End Set
    End Property
    Public ReadOnly Property Count() As Integer
        Get
            Return _objlist.Count
        End Get
    End Property
    ''' <summary>
    ''' An empty list counts as valid; a Nothing list or any single invalid item makes it invalid.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            If _objlist Is Nothing Then Exit Try
            For i As Integer = 0 To _objlist.Count - 1
                If Not _objlist(i).IsValid Then Exit Try
            Next
            Return True
        Catch ex As Exception

        End Try
        Return False
    End Function
    ''' <summary>
    ''' Items are written in list order, each followed by a newline, inside one element named after
    ''' the class.
    ''' </summary>
    Public Function ToXML(ByVal ivDecimalResolution As Integer) As String
        Try
            Dim ClassName As String = Me.GetType.Name
            Dim out As String = "<" & ClassName & ">" & Environment.NewLine
            Dim Element As String = "Version"
            out &= "<" & Element & ">" & My.Application.Info.Version.ToString & "</" & Element & ">" & Environment.NewLine
            For i As Integer = 0 To _objlist.Count - 1
                out &= _objlist(i).ToXML(ivDecimalResolution) & Environment.NewLine
            Next
            out &= "</" & ClassName & ">" & Environment.NewLine
            Return out
        Catch ex As Exception

        End Try
        Return Nothing
    End Function
    Public Sub Add(ByVal item As obj_SizeItem)
        _objlist.Add(item)
    End Sub
    Public Sub AddRange(ByVal itens As List(Of obj_SizeItem))
        For i As Integer = 0 To itens.Count - 1
            _objlist.Add(itens(i))
        Next
    End Sub
    Public Sub AddRange(ByVal itens As obj_SizeList)
        For i As Integer = 0 To itens.Count - 1
            _objlist.Add(itens(i))
        Next
    End Sub
    Public Sub Clear()
        _objlist.Clear()
    End Sub
    Public Sub Remove(ByVal item As obj_SizeItem)
        _objlist.Remove(item)
    End Sub
    ''' <summary>
    ''' Compares each item's Id text with ivID exactly and returns the first match, or -1 if none
    ''' match.
    ''' </summary>
    Public Function IndexOf(ByVal ivID As String) As Integer
        For i As Integer = 0 To _objlist.Count - 1
            If _objlist.Item(i).Id.ToString = ivID Then Return i
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Uses exact Double equality, so a size that differs only by rounding, such as 10.0000001
    ''' against 10, is not found.
    ''' </summary>
    Public Function IndexOf(ByVal ivSize As Double) As Integer
        For i As Integer = 0 To _objlist.Count - 1
            If _objlist.Item(i).Size = ivSize Then Return i
        Next
        Return -1
    End Function
    ''' <summary>
    ''' A Version major other than 7 returns False with item Nothing. With major 7, any number of
    ''' items, including none, gives True.
    ''' </summary>
    Public Shared Function ParseXML(ByVal ivXMLContent As String, ByRef item As obj_SizeList) As Boolean
        Try
            Dim List As New obj_SizeList
            item = New obj_SizeList
            Dim Index As Integer = 0
            Dim Element As String = "Version"
            Dim ValueXML As String
            Dim Version As Version
            ValueXML = lib_XML.GetElement(Index, Element, ivXMLContent)
            Version = Nothing
            If Not Version.TryParse(ValueXML, Version) Then Exit Try
            If Version.Major = 7 Then
                ' Index carries over between iterations instead of being reset. The first
                ' obj_SizeItem block that fails to parse ends the loop, and items read before it
                ' are kept.
                While True
                    Dim ValueXML2 As String = lib_XML.GetElement(Index, "obj_SizeItem", ivXMLContent)
                    Dim out As obj_SizeItem = Nothing
                    If obj_SizeItem.ParseXML(ValueXML2, out) Then
                        item.Add(out)
                        Continue While
                    End If
                    Exit While
                End While
                Return True
            End If
        Catch ex As Exception

        End Try
        item = Nothing
        Return False
    End Function

    Private Sub InitializeMe()
        On Error Resume Next
        _objlist = New List(Of obj_SizeItem)
    End Sub

End Class
