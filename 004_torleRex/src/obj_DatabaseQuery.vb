' Holds a single column/value pair for a database query, with value equality and a validity check.
' Both constructors clear the fields and then copy in the given values. If copying fails, the
' column is left Nothing so IsValid reports False. IsValid relies on obj_Database.IsNameValid for
' the column name.
Imports Microsoft.Win32.SafeHandles

Public Class obj_DatabaseQuery
    Implements IDisposable

#Region "Standard functions"

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Try
            If obj Is Nothing Then Return False
            If TypeOf obj Is obj_DatabaseQuery Then
                Dim newString As obj_DatabaseQuery = obj

                ' VB string comparison treats Nothing and an empty string as equal, so a query
                ' with Value Nothing equals one whose Value is empty.
                If _Column <> newString.Column Then Return False
                If _Value <> newString.Value Then Return False

                Return True
            End If
        Catch ex As Exception
        End Try

        Return False
    End Function

#End Region

#Region "IDisposable Support"
    Private _disposed As Boolean = False
    Private _handle As SafeFileHandle = New SafeFileHandle(IntPtr.Zero, True)

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Sub Dispose(disposing As Boolean)
        If Not Me._disposed Then
            If disposing Then
                Me._handle.Dispose()
            End If

            Me._disposed = True
        End If
    End Sub
#End Region

    Public Sub New(ByVal item As obj_DatabaseQuery)
        Try
            InitializeMe()

            ' A Nothing item throws here, and the catch leaves _Column Nothing, which IsValid
            ' rejects.
            _Column = item.Column
            _Value = item.Value
        Catch ex As Exception
GoES:
            _Column = Nothing
        End Try
    End Sub


    Public Sub New(ByVal ivColumn As String, ByVal ivValue As String)
        Try
            InitializeMe()

            _Column = ivColumn
            _Value = ivValue
        Catch ex As Exception
GoES:
            _Column = Nothing
        End Try
    End Sub


    Public Function IsValid() As Boolean
        Try
            ' Both parts must be non-blank and the column must pass IsNameValid. For example,
            ' column Name with value " " fails because the value is only whitespace.
            If String.IsNullOrWhiteSpace(_Column) Then GoTo GoES
            If Not obj_Database.IsNameValid(_Column) Then Return False

            If String.IsNullOrWhiteSpace(_Value) Then GoTo GoES

            Return True
        Catch ex As Exception
        End Try
GoES:
        Return False
    End Function

#Region "Properties"
    Private _Column As String
    Public Property Column As String
        Get
            Return _Column
        End Get
        Set(ByVal value As String)
            _Column = value
        End Set
    End Property

    Private _Value As String
    Public Property Value As String
        Get
            Return _Value
        End Get
        Set(ByVal value As String)
            _Value = value
        End Set
    End Property

#End Region

#Region "Initialize defaults"
    Private Sub InitializeMe()
        On Error Resume Next

        _Column = Nothing
        _Value = Nothing
    End Sub
#End Region


End Class
