' Keeps an ordered list of obj_GradingSystemItem entries and converts it to and from two text
' forms. One is a StringCollection with one string per entry; the other is XML with a Version
' element followed by each entry's XML. The entries produce and parse their own text, and this
' class loops over them, dropping any entry that fails to parse. A constructor that throws sets
' the list to Nothing, after which IsValid returns False and the list members raise.
Imports SysMath = System.Math
Imports Rhino.Geometry
Imports System.Collections.Specialized
Imports torleRex

Public NotInheritable Class obj_GradingSystems
    Implements IDisposable

#Region "Methods - New, dispose, etc"

    ''' <summary>
    ''' Common initialization
    ''' </summary>
    Public Sub New()
        Try
            InitializeMe()
            Return
        Catch ex As Exception
        End Try
        _objlist = Nothing
    End Sub

    ''' <summary>
    ''' Creates a new entry from each source entry through the item copy constructor, keeping the
    ''' source order.
    ''' </summary>
    Public Sub New(ByVal item As obj_GradingSystems)
        Try
            ' initialize variables
            InitializeMe()

            If item Is Nothing = False Then
                For i As Integer = 0 To item.Count - 1
                    Dim newItem As obj_GradingSystemItem = New obj_GradingSystemItem(item.Item(i))
                    Add(newItem)
                Next
            End If
            Return
        Catch ex As Exception
        End Try
        _objlist = Nothing
    End Sub

#End Region

#Region "Interface IDisposable Implementation"

#Region "Fields, enums and property storage"

    ' IDisposable: Dependent resources
    Dim _disposed As Boolean = False
    ''' <summary>
    ''' Handle wrapping a zero pointer; Dispose releases it once, guarded by _disposed.
    ''' </summary>
    Dim _handle As Microsoft.Win32.SafeHandles.SafeFileHandle = New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True)

#End Region

#Region "Interface IDisposable Implementation"

    ''' <remarks>By convention, all public classes implementing 
    ''' IDisposable should call this method with the default value of True.</remarks>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <remarks>By convention, code in this method never throws exceptions by convention. 
    ''' This method performs all potentially throwing operations BEFORE setting the _disposed variable to True 
    ''' this avoids the possibility of double deletion.</remarks>
    Protected Sub Dispose(ByVal disposing As Boolean)
        If Me._disposed Then Exit Sub

        ' Operations that can never throw exceptions:

        If disposing Then
            ' Operations that can never throw exceptions and only apply to calls from Dispose:
            ' (e.g. Managed Object disposal) here...
            Me._handle.Dispose()
        End If

        '  Operations that can never thrown exceptions and apply to calls from Dispose and the Finalizer:
        '  (e.g. Unmanaged Object disposal) here...
        Me._disposed = True
    End Sub

#End Region

#End Region

    Private _objlist As List(Of obj_GradingSystemItem)

    ''' <summary>
    ''' Indexes straight into the list; an index outside 0 to Count - 1 raises the List's
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As obj_GradingSystemItem
        Get
            Return _objlist.Item(index)
        End Get
        Set(ByVal value As obj_GradingSystemItem)
            _objlist.Item(index) = value
        End Set
    End Property

    ''' <summary>
    ''' An empty list is valid; the result is False if the list is Nothing or any entry fails its
    ''' own check.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            If _objlist Is Nothing = True Then Return False
            For i As Integer = 0 To _objlist.Count - 1
                If _objlist.Item(i).IsValid = False Then Return False
            Next
            Return True

        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Export
    ''' </summary>
    Public Function ToXML(ByVal ivDecimalResolution As Integer) As String
        ' The root element uses the runtime class name, and the Version element holds the running
        ' assembly version. ParseXML accepts only major version 7, so output written by an
        ' assembly with another major number does not parse back.
        Try
            Dim sName As String = MyBase.GetType.Name
            Dim _ToXML As String = "<" & sName & ">" & Environment.NewLine
            Dim sSubName As String = "Version"
            _ToXML &= "<" & sSubName & ">" & My.Application.Info.Version.ToString & "</" & sSubName & ">" & Environment.NewLine
            For i As Integer = 0 To _objlist.Count - 1
                _ToXML &= _objlist.Item(i).ToXML(ivDecimalResolution) & Environment.NewLine
            Next
            _ToXML &= "</" & sName & ">"
            Return _ToXML

        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Add an item
    ''' </summary>
    Public Sub Add(ByVal item As obj_GradingSystemItem)
        _objlist.Add(item)
    End Sub

    Public Function Count() As Integer
        Return _objlist.Count
    End Function

    Public Sub Clear()
        _objlist.Clear()
    End Sub

    ''' <summary>
    ''' Returns the first name no entry uses, compared case-insensitively: the name itself, then
    ''' "name (2)", "name (3)" and so on. With entries "Shoe" and "shoe (2)", input "Shoe" returns
    ''' "Shoe (3)".
    ''' </summary>
    Public Function GetUnusedName(ByVal ivString As String) As String
        Try
            Dim sNewString As String
            Dim iCount As Integer = 0
            Do
                iCount += 1
                If iCount = 1 Then
                    sNewString = ivString
                Else
                    sNewString = ivString & " (" & iCount.ToString & ")"
                End If
                For i As Integer = 0 To Count() - 1
                    If Me.Item(i).UserName.ToUpper = sNewString.ToUpper Then
                        ' Continue Do skips the Exit Do below and retries with the next counter.
                        Continue Do
                    End If
                Next
                Exit Do
            Loop
            Return sNewString

        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' One string per entry in list order; TryParse reads this same form back.
    ''' </summary>
    Public Function ToStringCollection(ByVal ivDecimalResolution As Integer) As StringCollection
        Try
            Dim iStringCollection As New StringCollection
            For i As Integer = 0 To Count() - 1
                iStringCollection.Add(Me.Item(i).ToString(ivDecimalResolution))
            Next
            Return iStringCollection

        Catch ex As Exception
        End Try
        Return Nothing
    End Function

#Region "Parse Functions"

    ''' <summary>
    ''' Parse from rhino settings
    ''' </summary>
    Public Shared Function TryParse(ByVal ivStringCollection As StringCollection,
                                    ByRef item As obj_GradingSystems) As Boolean

        ' A Nothing collection returns False without touching item. Otherwise item is replaced,
        ' strings that fail to parse are dropped, and the result is True even when none parsed.
        Try
            If ivStringCollection Is Nothing = True Then Return False
            item = New obj_GradingSystems
            item.Clear()
            If ivStringCollection.Count > 0 Then
                For i As Integer = 0 To ivStringCollection.Count - 1
                    Dim newItem As obj_GradingSystemItem = Nothing
                    If obj_GradingSystemItem.TryParse(ivStringCollection.Item(i), newItem) = True Then
                        item.Add(newItem)
                    End If
                Next
            End If
            Return True
        Catch ex As Exception
        End Try
        item = Nothing
        Return False
    End Function

    ''' <summary>
    ''' Parse XML file
    ''' </summary>
    Public Shared Function ParseXML(ByVal ivXMLContent As String,
                                    ByRef item As obj_GradingSystems) As Boolean
        ' Reads the Version element first. A version that does not parse, or whose major number is
        ' not 7, sets item to Nothing and returns False.
        Try
            Dim txItem As obj_GradingSystems = New obj_GradingSystems
            item = New obj_GradingSystems
            Dim sVersion As String
            Dim gVersion As Version
            Dim iPos As Integer = 0
            sVersion = lib_XML.GetElement(iPos, "Version", ivXMLContent)
            gVersion = Nothing
            If Version.TryParse(sVersion, gVersion) = False Then GoTo L3
            If gVersion.Major = 7 Then
                Dim i = 1
                ' Reset so the entry scan starts at the beginning of the content, whatever the
                ' Version lookup did to iPos.
                iPos = 0
                Do
                    ' The loop ends when no further element is found; entries whose ParseXML fails
                    ' are skipped rather than aborting the whole parse.
                    Dim sElement As String = lib_XML.GetElement(iPos, "obj_GradingSystemItem", ivXMLContent)
                    If sElement Is Nothing Then Exit Do
                    i += 1
                    Dim newItem As obj_GradingSystemItem = Nothing
                    If obj_GradingSystemItem.ParseXML(sElement, newItem) = True Then
                        item.Add(newItem)
                    End If
                Loop
                Return True

            Else
                GoTo L3

            End If
        Catch ex As Exception
        End Try
L3:     item = Nothing
        Return False
    End Function

#End Region

    ''' <summary>
    ''' The only place the list is created; Add, Count, Clear, Item and ToXML use it without
    ''' checking for Nothing.
    ''' </summary>
    Private Sub InitializeMe()
        ' set resource variables
        On Error Resume Next

        ' collection of grading systems
        _objlist = New List(Of obj_GradingSystemItem)

    End Sub

End Class
