' Keeps an ordered collection of grading standard items with index access, case-insensitive lookup
' by Id or name, and generation of an unused default name. ToStringCollection turns each item into
' its "~" line, and TryParse rebuilds a list from such lines, so the two round-trip through a
' StringCollection. Each constructor creates the inner list through InitializeMe; if it stays
' Nothing, Add, Count and Item throw and IsValid returns False.
Imports System.Collections.Specialized

Public NotInheritable Class obj_GradingStandardList : Implements IDisposable

#Region "Private Fields"
    Private _disposed As Boolean = False
    Private _handle As Microsoft.Win32.SafeHandles.SafeFileHandle = New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True)
    Private _objlist As List(Of obj_GradingStandardItem)
#End Region

#Region "Constructors"
    Sub New() '#1
        Try
            InitializeMe()
            Exit Sub
        Catch ex As Exception
        End Try
        _objlist = Nothing
    End Sub
    ''' <summary>
    ''' Deep copy: each item is cloned through the item copy constructor, so edits to the copy do
    ''' not reach the source's items.
    ''' </summary>
    Sub New(item As obj_GradingStandardList) '#2
        Try
            InitializeMe()
            If item IsNot Nothing Then
                For I As Integer = 0 To item.Count - 1
                    Dim new_Item As New obj_GradingStandardItem(item.Item(I))
                    Me.Add(new_Item)
                Next
            End If
            Exit Sub
        Catch ex As Exception
        End Try
        ' Reached after an exception; the Nothing list makes IsValid return False.
        _objlist = Nothing
    End Sub
#End Region

#Region "Destructor"
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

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

    ''' <summary>
    ''' True only when the list exists and every item is valid; an empty list counts as valid.
    ''' </summary>
    Function IsValid() As Boolean
        Try
            If _objlist Is Nothing Then Return False
            For I As Integer = 0 To _objlist.Count - 1
                If Not _objlist.Item(I).IsValid Then Return False
            Next
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' An index outside 0 to Count-1 throws from the inner List.
    ''' </summary>
    Default Property Item(ByVal index As Integer) As obj_GradingStandardItem
        Get
            Return _objlist.Item(index)
        End Get
        Set(ByVal Value As obj_GradingStandardItem)
            _objlist(index) = Value
        End Set
    End Property

    Sub Add(item_to_add As obj_GradingStandardItem)
        _objlist.Add(item_to_add)
    End Sub

    Function Count() As Integer
        Return _objlist.Count
    End Function

    Sub Clear()
        _objlist.Clear()
    End Sub

    ''' <summary>
    ''' Returns the position of the first item whose Id matches ivId ignoring case, or -1 when none
    ''' matches or ivId is Nothing.
    ''' </summary>
    Function IndexOf(ivId As String) As Integer
        Try
            For I As Integer = 0 To Count() - 1
                ' Visual Basic treats a Nothing string as equal to an empty one here, so items
                ' with a Nothing or empty Id are skipped.
                If ivId IsNot Nothing AndAlso Item(I).Id <> Nothing Then
                    If Item(I).Id.ToString.ToLower = ivId.ToLower Then Return I
                End If
            Next
        Catch ex As Exception
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Matches ivId against both Ids and UserNames ignoring case, so NewItem also avoids names
    ''' equal to an existing Id. A Nothing ivId ends in the Catch and gives False.
    ''' </summary>
    Function Exists(ivId As String) As Boolean
        Try
            For I As Integer = 0 To Count() - 1
                If Item(I).Id.ToString.ToLower = ivId.ToLower Then Return True
                If Item(I).UserName.ToLower = ivId.ToLower Then Return True
            Next
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Appends 1, 2, 3 and so on to ivDefaultName until Exists finds no match: with "Std1" present,
    ''' "Std" gives "Std2". The new editable item is returned but not added to the list.
    ''' </summary>
    Function NewItem(ivDefaultName As String) As obj_GradingStandardItem
        Try
            Dim iDefNameProgr As Integer = 0
            Dim iDefName As String
            Do
                iDefNameProgr += 1
                iDefName = ivDefaultName + iDefNameProgr.ToString
            Loop While Me.Exists(iDefName)
            Dim iInc As New obj_LastIncrements
            Return New obj_GradingStandardItem(True, Guid.NewGuid.ToString, iDefName, iInc, False, 1.0, 50.0)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' One line per item in list order, each with increments at ivDecimalResolution decimals;
    ''' Nothing if the loop throws.
    ''' </summary>
    Function ToStringCollection(ivDecimalResolution As Integer) As StringCollection
        Try
            Dim iStC As New StringCollection
            For I As Integer = 0 To Count() - 1
                iStC.Add(Item(I).ToString(ivDecimalResolution))
            Next
            Return iStC
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

#End Region

#Region "Shared Public methods"

    ''' <summary>
    ''' Nothing input gives False. Otherwise it returns True with every line that parses and drops
    ''' the rest without notice, so an empty collection gives an empty list.
    ''' </summary>
    Public Shared Function TryParse(ivStringCollection As StringCollection, ByRef item As obj_GradingStandardList) As Boolean
        Try
            If ivStringCollection Is Nothing Then GoTo QuitError
            item = New obj_GradingStandardList
            If ivStringCollection.Count > 0 Then
                For I As Integer = 0 To ivStringCollection.Count - 1
                    Dim iNewItem As obj_GradingStandardItem = Nothing
                    If obj_GradingStandardItem.TryParse(ivStringCollection.Item(I), iNewItem) Then
                        item.Add(iNewItem)
                    End If
                Next
            End If
            Return True
        Catch ex As Exception
        End Try
QuitError:
        item = Nothing
        Return False
    End Function

#End Region

#Region "Private methods"

    Private Sub InitializeMe()
        On Error Resume Next
        _objlist = New List(Of obj_GradingStandardItem)
    End Sub

#End Region

End Class
