' Describes one SQL Server target, either a database file attached through LocalDB or a named
' server, with Windows or user/password login, and runs schema and row operations against it
' through SqlClient. Every operation first calls ConnectionString to rebuild the shared _ConString
' from the current fields, then opens its own connection and, for table work, switches to
' Database. Failures come back as a ByRef error text or a returned message, not as exceptions.
' Table and column names are bracket-quoted by QuoteName and values travel as @p parameters. ToXML
' and ParseXML save and restore the settings with the login encrypted, while IsValid and Equals
' check and compare only the fields the chosen connection and authentication types use.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

''' <summary>
''' Holds settings only; the table and row methods open and close a connection per call rather than
''' keeping one open on the instance.
''' </summary>
Public Class obj_Database : Implements IDisposable

	''' <summary>
	''' Unset is 0, so a field of this type that was never assigned reads as Unset, which
	''' ConnectionString rejects and, for an enabled object, IsValid too.
	''' </summary>
	Public Enum eDBConnectionType
		Unset = 0
		File = 1
		Server = 2
	End Enum

	''' <summary>
	''' Unset (0) is rejected by ConnectionString; Windows builds Integrated Security strings,
	''' Server adds User Id and Password instead.
	''' </summary>
	Public Enum eDBAuthenticationType
		Unset = 0
		Windows = 1
		Server = 2
	End Enum

	''' <summary>
	''' Set by Dispose(Boolean) so that a second Dispose call releases nothing again.
	''' </summary>
	Private _disposed As Boolean = False
	''' <summary>
	''' Wraps a zero pointer with ownership; it is the only object Dispose releases.
	''' </summary>
	Private _handle As New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True)

	''' <summary>
	''' Gives the InitializeMe defaults: enabled, Server type on localhost, Server authentication
	''' with no user, so IsValid reports False until User and Password are set.
	''' </summary>
	Public Sub New()

		Try
			'Initialize
			Call InitializeMe()
		Catch ex As Exception
			GoTo SetAsInvalid
		End Try

		Exit Sub

' Failure exit shared by every constructor: Enabled stays True while ConnectionType becomes Unset,
' so IsValid returns False and ConnectionString fails with 'ConnectionType=Unset'.
SetAsInvalid:

		'Unset values
		_Enabled = True
		_ConnectionType = eDBConnectionType.Unset

	End Sub

	''' <summary>
	''' Copies only the location fields of the source's connection type, the authentication type, and
	''' User and Password only for Server authentication.
	''' </summary>
	Public Sub New(ByVal item As obj_Database)

		Try

			'Check
			If item Is Nothing Then GoTo SetAsInvalid
			' A Nothing or invalid source jumps out before InitializeMe, so every other field
			' keeps its type default, Nothing or Unset.
			If Not item.IsValid Then GoTo SetAsInvalid

			'Initialize
			Call InitializeMe()

			'Define
			_Enabled = item.Enabled
			_ConnectionType = item.ConnectionType
			' A File copy keeps DatabaseServer 'localhost' and Database Nothing from InitializeMe;
			' a Server copy keeps DatabaseFile Nothing.
			If _ConnectionType = eDBConnectionType.File Then
				_DatabaseFile = item.DatabaseFile
			Else
				_DatabaseServer = item.DatabaseServer
				_Database = item.Database
			End If
			_Table = item.Table
			_AuthenticationType = item.AuthenticationType
			' With Windows authentication User and Password stay Nothing, as InitializeMe left
			' them.
			If item.AuthenticationType = eDBAuthenticationType.Server Then
				_User = item.User
				_Password = item.Password
			End If

		Catch ex As Exception
			GoTo SetAsInvalid
		End Try

		Exit Sub

SetAsInvalid:

		'Unset values
		_Enabled = True
		_ConnectionType = eDBConnectionType.Unset

	End Sub

	''' <summary>
	''' A Nothing or missing file fails the checks before InitializeMe and leaves the object
	''' invalid; the file itself is never opened here.
	''' </summary>
	Public Sub New(ByVal ivDatabaseFile As FileInfo)

		Try

			'Check
			If ivDatabaseFile Is Nothing Then GoTo SetAsInvalid
			If Not ivDatabaseFile.Exists Then GoTo SetAsInvalid

			'Initialize
			Call InitializeMe()

			'Define values
			_Enabled = True
			_ConnectionType = eDBConnectionType.File
			' A new FileInfo built from the full path, so this object does not share the caller's
			' FileInfo instance.
			_DatabaseFile = New FileInfo(ivDatabaseFile.FullName)
			_AuthenticationType = eDBAuthenticationType.Windows

		Catch ex As Exception
			GoTo SetAsInvalid
		End Try

		Exit Sub

SetAsInvalid:

		'Unset values
		_Enabled = True
		_ConnectionType = eDBConnectionType.Unset

	End Sub

	''' <summary>
	''' Same as the file constructor but with Server authentication; User and Password are stored as
	''' given, without any check.
	''' </summary>
	Public Sub New(ByVal ivDatabaseFile As FileInfo, ByVal ivUser As String, ByVal ivPassword As String)

		Try

			'Check
			If ivDatabaseFile Is Nothing Then GoTo SetAsInvalid
			If Not ivDatabaseFile.Exists Then GoTo SetAsInvalid

			'Initialize
			Call InitializeMe()

			'Define values
			_Enabled = True
			_ConnectionType = eDBConnectionType.File
			_DatabaseFile = New FileInfo(ivDatabaseFile.FullName)
			_AuthenticationType = eDBAuthenticationType.Server
			_User = ivUser
			_Password = ivPassword

		Catch ex As Exception
			GoTo SetAsInvalid
		End Try

		Exit Sub

SetAsInvalid:

		'Unset values
		_Enabled = True
		_ConnectionType = eDBConnectionType.Unset

	End Sub

	''' <summary>
	''' The server name is stored as given; Database starts as Nothing and must be set before the
	''' table and row methods, which otherwise fail with 'Database=Nothing'.
	''' </summary>
	Public Sub New(ByVal ivDatabaseServer As String)

		Try

			'Check
			If String.IsNullOrWhiteSpace(ivDatabaseServer) Then GoTo SetAsInvalid

			'Initialize
			Call InitializeMe()

			'Define values
			_Enabled = True
			_ConnectionType = eDBConnectionType.Server
			_DatabaseServer = ivDatabaseServer
			_AuthenticationType = eDBAuthenticationType.Windows

		Catch ex As Exception
			GoTo SetAsInvalid
		End Try

		Exit Sub

SetAsInvalid:

		'Unset values
		_Enabled = True
		_ConnectionType = eDBConnectionType.Unset

	End Sub

	''' <summary>
	''' User and Password are not checked here; IsValid rejects blank values, or ones holding '&lt;'
	''' or '&gt;', for this type.
	''' </summary>
	Public Sub New(ByVal ivDatabaseServer As String, ByVal ivUser As String, ByVal ivPassword As String)

		Try

			'Check
			If String.IsNullOrWhiteSpace(ivDatabaseServer) Then GoTo SetAsInvalid

			'Initialize
			Call InitializeMe()

			'Define values
			_Enabled = True
			_ConnectionType = eDBConnectionType.Server
			_DatabaseServer = ivDatabaseServer
			_AuthenticationType = eDBAuthenticationType.Server
			_User = ivUser
			_Password = ivPassword

		Catch ex As Exception
			GoTo SetAsInvalid
		End Try

		Exit Sub

SetAsInvalid:

		'Unset values
		_Enabled = True
		_ConnectionType = eDBConnectionType.Unset

	End Sub

	''' <summary>
	''' Two disabled objects are equal whatever their other fields hold; enabled objects compare
	''' only the fields their connection and authentication types use, so a leftover DatabaseServer
	''' on a File object is ignored.
	''' </summary>
	Public Overrides Function Equals(ByVal obj As Object) As Boolean

		Try

			'Check
			If obj Is Nothing Then GoTo IsDifferent
			If Not TypeOf obj Is obj_Database Then GoTo IsDifferent
			Dim item As obj_Database = CType(obj, obj_Database)

			'Precheck
			If _Enabled <> item.Enabled Then GoTo IsDifferent
			If _Enabled Then

				'Check
				If _ConnectionType <> item.ConnectionType Then GoTo IsDifferent
				If _ConnectionType = eDBConnectionType.File Then
					' The path compares without regard to case; a Nothing DatabaseFile on either
					' side throws, and the empty Catch falls through to IsDifferent, giving False.
					If _DatabaseFile.FullName.ToLower <> item.DatabaseFile.FullName.ToLower Then GoTo IsDifferent
				ElseIf _ConnectionType = eDBConnectionType.Server Then
					' VB string comparison treats Nothing and an empty string as equal, so a
					' Database of Nothing matches ''.
					If _DatabaseServer <> item.DatabaseServer Then GoTo IsDifferent
					If _Database <> item.Database Then GoTo IsDifferent
				End If
				' Table is compared for every connection type.
				If _Table <> item.Table Then GoTo IsDifferent
				If _AuthenticationType <> item.AuthenticationType Then GoTo IsDifferent
				If _AuthenticationType = eDBAuthenticationType.Server Then
					If _User <> item.User Then GoTo IsDifferent
					If _Password <> item.Password Then GoTo IsDifferent
				End If

			End If

			'Return
			Return True

		Catch ex As Exception
		End Try

' Reached both by GoTo and by falling out of the empty Catch.
IsDifferent:

		'Return
		Return False

	End Function
	''' <summary>
	''' Releases _handle once through Dispose(True) and tells the GC not to run a finalizer for this
	''' object.
	''' </summary>
	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
	''' <summary>
	''' The public Dispose passes True; with False the flag would still be set but _handle left
	''' alone.
	''' </summary>
	Protected Sub Dispose(ByVal disposing As Boolean)

		If Not _disposed Then
			If disposing Then
				_handle.Dispose()
			End If

			_disposed = True
		End If

	End Sub

#Region "Variables"

	''' <summary>
	''' When False, IsValid returns True without checking anything, Equals ignores the other fields
	''' and ToXML writes only this node.
	''' </summary>
	Private _Enabled As Boolean
	Public Property Enabled() As Boolean
		Get
			Return _Enabled
		End Get
		Set(ByVal value As Boolean)
			_Enabled = value
		End Set
	End Property
	Private _ConnectionType As eDBConnectionType
	Public Property ConnectionType() As eDBConnectionType
		Get
			Return _ConnectionType
		End Get
		Set(ByVal value As eDBConnectionType)
			_ConnectionType = value
		End Set
	End Property
	''' <summary>
	''' Read only when ConnectionType is File; ConnectionString reads its FullName, so it must not
	''' be Nothing then.
	''' </summary>
	Private _DatabaseFile As FileInfo
	Public Property DatabaseFile() As FileInfo
		Get
			Return _DatabaseFile
		End Get
		Set(ByVal value As FileInfo)
			_DatabaseFile = value
		End Set
	End Property
	''' <summary>
	''' Read only for the Server type and placed after 'Server=' in the connection string as is.
	''' </summary>
	Private _DatabaseServer As String
	Public Property DatabaseServer() As String
		Get
			Return _DatabaseServer
		End Get
		Set(ByVal value As String)
			_DatabaseServer = value
		End Set
	End Property
	Private _AuthenticationType As eDBAuthenticationType
	Public Property AuthenticationType() As eDBAuthenticationType
		Get
			Return _AuthenticationType
		End Get
		Set(ByVal value As eDBAuthenticationType)
			_AuthenticationType = value
		End Set
	End Property
	''' <summary>
	''' User and Password enter the connection string only for Server authentication and are written
	''' encrypted by ToXML.
	''' </summary>
	Private _User As String
	Public Property User() As String
		Get
			Return _User
		End Get
		Set(ByVal value As String)
			_User = value
		End Set
	End Property
	Private _Password As String
	Public Property Password() As String
		Get
			Return _Password
		End Get
		Set(ByVal value As String)
			_Password = value
		End Set
	End Property
	''' <summary>
	''' For the Server type it goes into the connection string; the table, column and row methods
	''' also switch to it with ChangeDatabase and require it non-blank for every type.
	''' </summary>
	Private _Database As String
	Public Property Database() As String
		Get
			Return _Database
		End Get
		Set(ByVal value As String)
			_Database = value
		End Set
	End Property
	''' <summary>
	''' Target of ColumnAdd, ColumnsQuery, RowAddOrUpdate, RowsQuery and RowsCounterQuery;
	''' InitializeMe does not reset it.
	''' </summary>
	Private _Table As String
	Public Property Table() As String
		Get
			Return _Table
		End Get
		Set(ByVal value As String)
			_Table = value
		End Set
	End Property

#End Region

#Region "Functions"

	''' <summary>
	''' Rebuilt by ConnectionString at the start of every operation; it keeps its previous value
	''' when ConnectionString fails.
	''' </summary>
	Private _ConString As String = Nothing
	''' <summary>
	''' Used only by the X methods, each of which replaces it with a new connection.
	''' </summary>
	Private _ConObj As SqlConnection

	''' <summary>
	''' Reports failure by setting the ByRef text instead of throwing; callers treat any non-Nothing
	''' text as an error. Enabled is not consulted.
	''' </summary>
	Public Sub ConnectionString(ByRef iovErrDescription As String)

		iovErrDescription = Nothing
		Try

			'Check connection type
			If _ConnectionType = eDBConnectionType.Unset Then Throw New Exception("ConnectionType=" & _ConnectionType.ToString)
			If _AuthenticationType = eDBAuthenticationType.Unset Then Throw New Exception("AuthenticationType=" & _AuthenticationType.ToString)

			'Calculate
			If _ConnectionType = eDBConnectionType.File Then

				If _AuthenticationType = eDBAuthenticationType.Windows Then 'Windows
					' Example: a file C:\d\a.mdf with Windows login gives Data
					' Source=(LocalDB)\MSSQLLocalDB;AttachDbFilename='C:\d\a.mdf';Integrated
					' Security=True;Connect Timeout=30.
					_ConString = "Data Source=(LocalDB)\MSSQLLocalDB;AttachDbFilename='" & _DatabaseFile.FullName & "';Integrated Security=True;Connect Timeout=30"
				Else 'Server
					_ConString = "Data Source=(LocalDB)\MSSQLLocalDB;AttachDbFilename='" & _DatabaseFile.FullName & "';User Id=" & _User & ";Password=" & _Password & ";Connect Timeout=30"
				End If

			ElseIf _ConnectionType = eDBConnectionType.Server Then

				If _AuthenticationType = eDBAuthenticationType.Windows Then 'Windows
					' Example: server 'localhost' and database 'Db1' give 'Server = localhost;
					' Database=Db1;Integrated Security=True;Connect Timeout=30'.
					_ConString = "Server = " & _DatabaseServer & "; " & "Database=" & _Database & ";Integrated Security=True;Connect Timeout=30"
				Else 'Server
					' Same layout without spaces around '=', with User Id and Password in place of
					' Integrated Security.
					_ConString = "Server=" & _DatabaseServer & ";Database=" & _Database & ";User Id=" & _User & ";Password=" & _Password & ";Connect Timeout=30"
				End If

			End If

			'Return
			Exit Sub

		Catch ex As Exception
			iovErrDescription = ex.Message
			Exit Sub
		End Try

	End Sub
	''' <summary>
	''' Lists database names from the first column of the sp_databases result; no ChangeDatabase is
	''' done, so Database may be blank. Returns Nothing on failure and an empty list when no rows
	''' come back.
	''' </summary>
	Public Function DatabaseQuery(ByRef iovErrDescription As String) As List(Of String)

		Dim oneConObj As SqlConnection = Nothing
		Dim oneConCmd As SqlCommand = Nothing
		Dim Result As List(Of String) = Nothing

		iovErrDescription = Nothing
		Try

			'Calculate connection string
			ConnectionString(iovErrDescription)
			If iovErrDescription IsNot Nothing Then Throw New Exception(iovErrDescription)

			'Connect and get tables
			oneConObj = New SqlConnection(_ConString)
			oneConObj.Open()

			oneConCmd = New SqlCommand With {
				.Connection = oneConObj,
				.CommandType = CommandType.StoredProcedure,
				.CommandText = "sp_databases"}

			Result = New List(Of String)
			Using reader As SqlDataReader = oneConCmd.ExecuteReader()
				While reader.Read
					Result.Add(reader.GetString(0))
				End While
			End Using

		Catch ex As Exception
			iovErrDescription = ex.Message
			Result = Nothing
		End Try

		'Exit
		If oneConCmd IsNot Nothing Then oneConCmd.Dispose()
		' The Catch swallows every exception, so this cleanup always runs; the command is disposed
		' before its connection is closed.
		If oneConObj IsNot Nothing Then
			oneConObj.Close()
			oneConObj.Dispose()
		End If

		'Return
		Return Result

	End Function
	'Table
	Public Sub TableAdd(ByRef iovErrDescription As String, ByVal ivTable As DataTable)

		' Creates a table named ivTable.TableName, not Table, with one column per DataColumn typed
		' by SqlTypesToString. Example: T with Id Int32, AllowDBNull False and in PrimaryKey, plus
		' Name String of MaxLength 50, gives CREATE TABLE [T] ([Id] int NOT NULL PRIMARY KEY,
		' [Name] nvarchar(50)).
		Dim oneConObj As SqlConnection = Nothing
		Dim oneConCmd As SqlCommand = Nothing

		iovErrDescription = Nothing
		Try

			'Check
			If ivTable Is Nothing Then Throw New Exception("DataTable=Nothing")
			' A table without columns would give 'CREATE TABLE [T] ()', so it is rejected before
			' connecting.
			If ivTable.Columns Is Nothing OrElse ivTable.Columns.Count = 0 Then Throw New Exception("Columns=Nothing")

			'Calculate connection string
			ConnectionString(iovErrDescription)
			If iovErrDescription IsNot Nothing Then Throw New Exception(iovErrDescription)
			If String.IsNullOrWhiteSpace(_Database) Then Throw New Exception("Database=Nothing")

			'Connect
			oneConObj = New SqlConnection(_ConString)
			oneConObj.Open()
			' The database is chosen after opening, so Database must name a database this
			' connection can reach, for File connections as well.
			oneConObj.ChangeDatabase(_Database)

			'Define command
			Dim oneCommandText As String = "CREATE TABLE " & QuoteName(ivTable.TableName) & " ("
			For i As Integer = 0 To ivTable.Columns.Count - 1

				Dim oneColumnText As String = Nothing
				' The separator goes before every column but the first, so no trailing comma has
				' to be removed.
				If i > 0 Then oneColumnText &= ", "
				oneColumnText &= QuoteName(ivTable.Columns(i).ColumnName) & " "
				oneColumnText &= torleRex.obj_Database.SqlTypesToString(ivTable.Columns(i)) & " "

				Dim onePrimaryKey As Boolean = False
				' Each column is matched by name against every PrimaryKey column; a match appends
				' PRIMARY KEY to that column's own definition.
				If ivTable.PrimaryKey IsNot Nothing AndAlso ivTable.PrimaryKey.Length > 0 Then
					For j As Integer = 0 To ivTable.PrimaryKey.Length - 1
						If ivTable.Columns(i).ColumnName = ivTable.PrimaryKey(j).ColumnName Then
							onePrimaryKey = True
							Exit For
						End If
					Next
				End If
				If onePrimaryKey Then oneColumnText &= "PRIMARY KEY "
				' Drops the space left after the last part, e.g. ', [Name] nvarchar(50) ' becomes
				' ', [Name] nvarchar(50)'.
				oneColumnText = oneColumnText.Trim

				oneCommandText &= oneColumnText

			Next
			oneCommandText &= ")"

			'Exec command
			oneConCmd = New SqlCommand(oneCommandText, oneConObj)
			oneConCmd.ExecuteNonQuery()

		Catch ex As Exception
			iovErrDescription = ex.Message
		End Try

		'Exit
		If oneConCmd IsNot Nothing Then oneConCmd.Dispose()
		If oneConObj IsNot Nothing Then
			oneConObj.Close()
			oneConObj.Dispose()
		End If

	End Sub
	''' <summary>
	''' Returns the names of the tables in Database as listed by sys.Tables; Nothing on failure.
	''' </summary>
	Public Function TablesQuery(ByRef iovErrDescription As String) As List(Of String)

		Dim oneConObj As SqlConnection = Nothing
		Dim oneConCmd As SqlCommand = Nothing
		Dim Result As List(Of String) = Nothing

		iovErrDescription = Nothing
		Try

			'Calculate connection string
			ConnectionString(iovErrDescription)
			If iovErrDescription IsNot Nothing Then Throw New Exception(iovErrDescription)
			If String.IsNullOrWhiteSpace(_Database) Then Throw New Exception("Database=Nothing")

			'Connect
			oneConObj = New SqlConnection(_ConString)
			oneConObj.Open()
			oneConObj.ChangeDatabase(_Database)

			'Define command
			oneConCmd = New SqlCommand With {
				.Connection = oneConObj,
				.CommandType = CommandType.Text,
				.CommandText = "Select DISTINCT(name) FROM sys.Tables"}

			'Exec command
			Result = New List(Of String)
			Using reader As SqlDataReader = oneConCmd.ExecuteReader()
				While reader.Read
					Result.Add(reader.GetString(0))
				End While
			End Using

		Catch ex As Exception
			iovErrDescription = ex.Message
			Result = Nothing
		End Try

		'Exit
		If oneConCmd IsNot Nothing Then oneConCmd.Dispose()
		If oneConObj IsNot Nothing Then
			oneConObj.Close()
			oneConObj.Dispose()
		End If

		'Return
		Return Result

	End Function
	''' <summary>
	''' Drops the table named by ivTable, not the Table property; the name is bracket-quoted.
	''' </summary>
	Public Sub TableDelete(ByRef iovErrDescription As String, ByVal ivTable As String)

		Dim oneConObj As SqlConnection = Nothing
		Dim oneConCmd As SqlCommand = Nothing

		iovErrDescription = Nothing
		Try

			'Calculate connection string
			ConnectionString(iovErrDescription)
			If iovErrDescription IsNot Nothing Then Throw New Exception(iovErrDescription)
			If String.IsNullOrWhiteSpace(_Database) Then Throw New Exception("Database=Nothing")

			'Connect
			oneConObj = New SqlConnection(_ConString)
			oneConObj.Open()
			oneConObj.ChangeDatabase(_Database)

			'Define command and exec
			oneConCmd = New SqlCommand("DROP TABLE " & QuoteName(ivTable), oneConObj)
			oneConCmd.ExecuteNonQuery()

		Catch ex As Exception
			iovErrDescription = ex.Message
		End Try

		'Exit
		If oneConCmd IsNot Nothing Then oneConCmd.Dispose()
		If oneConObj IsNot Nothing Then
			oneConObj.Close()
			oneConObj.Dispose()
		End If

	End Sub
	'Column
	Public Sub ColumnAdd(ByRef iovErrDescription As String, ByVal ivColumn As DataColumn)

		' Adds ivColumn to the Table property's table; e.g. an Int32 column 'Qty' with AllowDBNull
		' False gives ALTER TABLE [T] ADD [Qty] int NOT NULL.
		Dim oneConObj As SqlConnection = Nothing
		Dim oneConCmd As SqlCommand = Nothing

		iovErrDescription = Nothing
		Try

			'Check
			If ivColumn Is Nothing Then Throw New Exception("DataColumn=Nothing")

			'Calculate connection string
			ConnectionString(iovErrDescription)
			If iovErrDescription IsNot Nothing Then Throw New Exception(iovErrDescription)
			If String.IsNullOrWhiteSpace(_Database) Then Throw New Exception("Database=Nothing")
			If String.IsNullOrWhiteSpace(_Table) Then Throw New Exception("Table=Nothing")

			'Connect
			oneConObj = New SqlConnection(_ConString)
			oneConObj.Open()
			oneConObj.ChangeDatabase(_Database)

			'Define command
			Dim oneCommandText As String = "ALTER TABLE " & QuoteName(_Table) & " ADD " & QuoteName(ivColumn.ColumnName) & " "
			oneCommandText &= torleRex.obj_Database.SqlTypesToString(ivColumn)

			'Exec command
			oneConCmd = New SqlCommand(oneCommandText, oneConObj)
			oneConCmd.ExecuteNonQuery()

		Catch ex As Exception
			iovErrDescription = ex.Message
		End Try

		'Exit
		If oneConCmd IsNot Nothing Then oneConCmd.Dispose()
		If oneConObj IsNot Nothing Then
			oneConObj.Close()
			oneConObj.Dispose()
		End If

	End Sub
	''' <summary>
	''' Reads the columns of Table by filling a DataSet from SELECT * on it, so every row is fetched
	''' as well; the DataColumn objects of that result are returned.
	''' </summary>
	Public Function ColumnsQuery(ByRef iovErrDescription As String) As List(Of DataColumn)

		Dim oneConObj As SqlConnection = Nothing
		Dim oneConCmd As SqlCommand = Nothing
		Dim Result As List(Of DataColumn) = Nothing
		Dim oneDataAdapter As SqlDataAdapter
		Dim oneDataSet As DataSet

		iovErrDescription = Nothing
		Try

			'Calculate connection string
			ConnectionString(iovErrDescription)
			If iovErrDescription IsNot Nothing Then Throw New Exception(iovErrDescription)
			If String.IsNullOrWhiteSpace(_Database) Then Throw New Exception("Database=Nothing")
			If String.IsNullOrWhiteSpace(_Table) Then Throw New Exception("Table=Nothing")

			'Connect
			oneConObj = New SqlConnection(_ConString)
			oneConObj.Open()
			oneConObj.ChangeDatabase(_Database)

			'Define command
			oneConCmd = New SqlCommand("SELECT * FROM " & QuoteName(_Table), oneConObj)

			'Exec command
			oneDataAdapter = New SqlDataAdapter With {
				.SelectCommand = oneConCmd}
			oneDataSet = New DataSet()
			' Fill names its table after Table; Tables(0) is that table because the DataSet starts
			' empty.
			oneDataAdapter.Fill(oneDataSet, _Table)

			'Get columns
			Result = New List(Of DataColumn)
			For Each oneColumn As DataColumn In oneDataSet.Tables(0).Columns
				Result.Add(oneColumn)
			Next

			'Exit
			oneDataAdapter.Dispose()
			oneDataSet.Dispose()

		Catch ex As Exception
			iovErrDescription = ex.Message
		End Try

		'Exit
		If oneConCmd IsNot Nothing Then oneConCmd.Dispose()
		If oneConObj IsNot Nothing Then
			oneConObj.Close()
			oneConObj.Dispose()
		End If

		'Return
		Return Result

	End Function
	'Row
	Public Sub RowAddOrUpdate(ByRef iovErrDescription As String, ByVal ivData As List(Of obj_DatabaseQuery))

		' Inserts or updates one row of Table. The first item of ivData is the key: its column and
		' value decide whether a row exists. Nothing values are sent as ''.
		Dim oneConObj As SqlConnection = Nothing
		Dim oneConCmd As SqlCommand = Nothing

		iovErrDescription = Nothing
		Try

			'Check
			If ivData Is Nothing OrElse ivData.Count = 0 Then Throw New Exception("obj_DatabaseQuery=Nothing")

			'Calculate connection string
			ConnectionString(iovErrDescription)
			If iovErrDescription IsNot Nothing Then Throw New Exception(iovErrDescription)
			If String.IsNullOrWhiteSpace(_Database) Then Throw New Exception("Database=Nothing")
			If String.IsNullOrWhiteSpace(_Table) Then Throw New Exception("Table=Nothing")

			'Connect
			oneConObj = New SqlConnection(_ConString)
			oneConObj.Open()
			oneConObj.ChangeDatabase(_Database)

			'Check if already present
			Dim onePresent As Boolean = False
			' Any row matching the key counts as present; if several rows share the key, the later
			' UPDATE touches them all.
			oneConCmd = New SqlCommand With {
				.Connection = oneConObj,
				.CommandText = "SELECT * FROM " & QuoteName(_Table) &
					" WHERE " & QuoteName(ivData(0).Column) & "=@p0"}
			oneConCmd.Parameters.AddWithValue("@p0", If(ivData(0).Value, ""))
			Using reader As SqlDataReader = oneConCmd.ExecuteReader()
				While reader.Read
					onePresent = True
				End While
			End Using
			oneConCmd.Dispose()

			'Close
			oneConObj.Close()
			oneConObj = New SqlConnection(_ConString)
			oneConObj.Open()
			oneConObj.ChangeDatabase(_Database)

			'Define command
			Dim oneCommandText As String = Nothing
			' Example for ivData [(Id, 5), (Name, 'x')] found present: UPDATE [T] SET [Id]=@p0,
			' [Name]=@p1 WHERE [Id]=@p0, so the key is set to its own value.
			If onePresent Then 'Update
				oneCommandText = "UPDATE " & QuoteName(_Table) & " SET "
				For i As Integer = 0 To ivData.Count - 1
					oneCommandText &= QuoteName(ivData(i).Column) & "=@p" & i.ToString & ", "
				Next
				' Substring removes the trailing ', ' the loop leaves behind.
				oneCommandText = oneCommandText.Substring(0, oneCommandText.Length - 2) &
					" WHERE " & QuoteName(ivData(0).Column) & "=@p0"
			Else 'New
				' Example for the same data not present: INSERT INTO [T] ([Id], [Name]) VALUES
				' (@p0, @p1).
				oneCommandText = "INSERT INTO " & QuoteName(_Table) & " ("
				For i As Integer = 0 To ivData.Count - 1
					oneCommandText &= QuoteName(ivData(i).Column) & ", "
				Next
				oneCommandText = oneCommandText.Substring(0, oneCommandText.Length - 2) & ") "
				oneCommandText &= "VALUES ("
				For i As Integer = 0 To ivData.Count - 1
					oneCommandText &= "@p" & i.ToString & ", "
				Next
				oneCommandText = oneCommandText.Substring(0, oneCommandText.Length - 2) & ")"
			End If

			'Exec command
			oneConCmd = New SqlCommand With {
				.Connection = oneConObj,
				.CommandText = oneCommandText}
			' Parameters are numbered by list position to match the @p names written above; in an
			' update @p0 serves both SET and WHERE.
			For i As Integer = 0 To ivData.Count - 1
				oneConCmd.Parameters.AddWithValue("@p" & i.ToString, If(ivData(i).Value, ""))
			Next
			Dim counterRowAffected As Integer = oneConCmd.ExecuteNonQuery()

			'Check
			If counterRowAffected <> 1 Then
				' Anything but exactly one affected row is reported as text without an exception,
				' e.g. two rows sharing the key give 'NonQuery:2'.
				iovErrDescription = "NonQuery:" & counterRowAffected.ToString
			End If

		Catch ex As Exception
			iovErrDescription = ex.Message
		End Try

		'Exit
		If oneConCmd IsNot Nothing Then oneConCmd.Dispose()
		If oneConObj IsNot Nothing Then
			oneConObj.Close()
			oneConObj.Dispose()
		End If

	End Sub
	''' <summary>
	''' Returns every row of Table, or those matching all criteria joined with AND; each row is a
	''' list of values in SELECT * column order, with SQL NULL as DBNull.Value. Nothing on failure.
	''' </summary>
	Public Function RowsQuery(ByRef iovErrDescription As String, ByVal ivCriteria As List(Of obj_DatabaseQuery)) As List(Of List(Of Object))

		Dim oneConObj As SqlConnection = Nothing
		Dim oneConCmd As SqlCommand = Nothing
		Dim Result As List(Of List(Of Object)) = Nothing

		iovErrDescription = Nothing
		Try

			'Calculate connection string
			ConnectionString(iovErrDescription)
			If iovErrDescription IsNot Nothing Then Throw New Exception(iovErrDescription)
			If String.IsNullOrWhiteSpace(_Database) Then Throw New Exception("Database=Nothing")
			If String.IsNullOrWhiteSpace(_Table) Then Throw New Exception("Table=Nothing")

			'Connect
			oneConObj = New SqlConnection(_ConString)
			oneConObj.Open()
			oneConObj.ChangeDatabase(_Database)

			'Define command
			Dim oneCommandText As String
			If ivCriteria Is Nothing OrElse ivCriteria.Count = 0 Then 'Query everything
				oneCommandText = "SELECT * FROM " & QuoteName(_Table)
			Else

				oneCommandText = "SELECT * FROM " & QuoteName(_Table) & " WHERE "
				For i As Integer = 0 To ivCriteria.Count - 1
					oneCommandText &= QuoteName(ivCriteria(i).Column) & "=@p" & i.ToString & " AND "
				Next
				' Length - 5 strips the trailing ' AND '. Example: criteria [(A, 1), (B, 'x')]
				' give SELECT * FROM [T] WHERE [A]=@p0 AND [B]=@p1.
				oneCommandText = oneCommandText.Substring(0, oneCommandText.Length - 5)

			End If

			'Exec command
			oneConCmd = New SqlCommand With {
				  .Connection = oneConObj,
				  .CommandType = CommandType.Text,
				  .CommandText = oneCommandText}
			' An empty criteria list adds no parameters, matching the unfiltered query.
			If ivCriteria IsNot Nothing Then
				For i As Integer = 0 To ivCriteria.Count - 1
					oneConCmd.Parameters.AddWithValue("@p" & i.ToString, If(ivCriteria(i).Value, ""))
				Next
			End If

			'Get columns
			Result = New List(Of List(Of Object))
			Using reader As SqlDataReader = oneConCmd.ExecuteReader()
				While reader.Read

					Dim oneColumns As New List(Of Object)

					For i As Integer = 0 To reader.FieldCount - 1

						Dim oneObj As Object = reader.GetValue(i)
						oneColumns.Add(oneObj)

					Next

					Result.Add(oneColumns)

				End While
			End Using

		Catch ex As Exception
			iovErrDescription = ex.Message
			Result = Nothing
		End Try

		'Exit
		If oneConCmd IsNot Nothing Then oneConCmd.Dispose()
		If oneConObj IsNot Nothing Then
			oneConObj.Close()
			oneConObj.Dispose()
		End If

		'Return
		Return Result

	End Function
	''' <summary>
	''' Counts the rows of Table; -1 marks failure, so it stays apart from a real count of 0.
	''' </summary>
	Public Function RowsCounterQuery(ByRef iovErrDescription As String) As Integer

		Dim oneConObj As SqlConnection = Nothing
		Dim oneConCmd As SqlCommand = Nothing
		Dim Result As Integer = -1

		iovErrDescription = Nothing
		Try

			'Calculate connection string
			ConnectionString(iovErrDescription)
			If iovErrDescription IsNot Nothing Then Throw New Exception(iovErrDescription)
			If String.IsNullOrWhiteSpace(_Database) Then Throw New Exception("Database=Nothing")
			If String.IsNullOrWhiteSpace(_Table) Then Throw New Exception("Table=Nothing")

			'Connect
			oneConObj = New SqlConnection(_ConString)
			oneConObj.Open()
			oneConObj.ChangeDatabase(_Database)

			'Define command
			oneConCmd = New SqlCommand With {
				.Connection = oneConObj,
				.CommandText = "Select COUNT(*) FROM " & QuoteName(_Table)}

			'Exec command
			Result = CInt(oneConCmd.ExecuteScalar)

		Catch ex As Exception
			iovErrDescription = ex.Message
			Result = -1
		End Try

		'Exit
		If oneConCmd IsNot Nothing Then oneConCmd.Dispose()
		If oneConObj IsNot Nothing Then
			oneConObj.Close()
			oneConObj.Dispose()
		End If

		'Return
		Return Result

	End Function

	''' <summary>
	''' Builds _ConString through ConnectionString before connecting. The values are
	''' inserted by position, so the PROJECTS columns must be in the order SERIAL, PROJECT, SIZE,
	''' FOOT, FRAME, PROGRAM, VERSION.
	''' </summary>
	Public Function XAddEntry(ByVal ivSerial As String, ByVal ivProject As String, ByVal ivSize As String, ByVal ivFoot As String, ByVal ivFrame As String, ByVal ivProgram As String, ByVal ivVersion As String) As String

		Try

			'Calculate connection string
			Dim oneErrDescription As String = Nothing
			' The X methods return the error text as their result, Nothing on success, and never
			' call ChangeDatabase, so the database is whatever the connection string selects.
			ConnectionString(oneErrDescription)
			If oneErrDescription IsNot Nothing Then Throw New Exception(oneErrDescription)
			'Si connette
			_ConObj = New SqlConnection(_ConString)
			_ConObj.Open() 'Apro la connessione

			Dim oneConCmd As New SqlCommand With {
				.Connection = _ConObj}

			'Lo posso mettere nella query ma è più pulito farlo in questo modo
			oneConCmd.Parameters.Clear()
			' Values are passed exactly as given, with no '' in place of Nothing as the lookups
			' below use.
			oneConCmd.Parameters.AddWithValue("@SERIAL", ivSerial)
			oneConCmd.Parameters.AddWithValue("@PROJECT", ivProject)
			oneConCmd.Parameters.AddWithValue("@SIZE", ivSize)
			oneConCmd.Parameters.AddWithValue("@FOOT", ivFoot)
			oneConCmd.Parameters.AddWithValue("@FRAME", ivFrame)
			oneConCmd.Parameters.AddWithValue("@PROGRAM", ivProgram)
			oneConCmd.Parameters.AddWithValue("@VERSION", ivVersion)

			'Costruzione del comando
			oneConCmd.CommandText = "INSERT INTO [PROJECTS] VALUES(@SERIAL, @PROJECT, @SIZE, @FOOT, @FRAME, @PROGRAM, @VERSION)"
			oneConCmd.ExecuteNonQuery()
			oneConCmd.Dispose()
			_ConObj.Close()

			'Exit
			Return Nothing

		Catch ex As Exception
			Return ex.Message
		End Try

	End Function
	''' <summary>
	''' Looks up SERIAL for the given project, size, foot and frame; iovSerial is '' when no row
	''' matches and holds the last row's value when several do.
	''' </summary>
	Public Function XQuerySerial(ByVal ivProject As String, ByVal ivSize As String, ByVal ivFoot As String, ByVal ivFrame As String, ByRef iovSerial As String) As String

		Dim oneSqlReader As SqlDataReader

		Try

			iovSerial = ""

			'Calculate connection string
			Dim oneErrDescription As String = Nothing
			ConnectionString(oneErrDescription)
			If oneErrDescription IsNot Nothing Then Throw New Exception(oneErrDescription)
			_ConObj = New SqlConnection(_ConString)
			_ConObj.Open()

			Dim oneConCmd As New SqlCommand With {
				.Connection = _ConObj}
			oneConCmd.Parameters.Clear()
			oneConCmd.Parameters.AddWithValue("@PROJECT", If(ivProject, ""))
			oneConCmd.Parameters.AddWithValue("@SIZE", If(ivSize, ""))
			oneConCmd.Parameters.AddWithValue("@FOOT", If(ivFoot, ""))
			oneConCmd.Parameters.AddWithValue("@FRAME", If(ivFrame, ""))
			oneConCmd.CommandText =
				"Select SERIAL FROM [PROJECTS] " &
				"WHERE PROJECT=@PROJECT " &
				"AND SIZE=@SIZE " &
				"AND FOOT=@FOOT " &
				"AND FRAME=@FRAME"

			'Esecuzione della query e controllo
			oneSqlReader = oneConCmd.ExecuteReader
			While oneSqlReader.Read
				' ToString turns a NULL column, read as DBNull, into ''.
				iovSerial = oneSqlReader.GetValue(0).ToString
			End While
			oneSqlReader.Close() 'Chiudo il lettore nel caso ci siano tanti risultati
			oneConCmd.Dispose() 'Rilascio le risorse utilizzate dal comando

			_ConObj.Close() 'Chiudo la connessione

			'Exit
			Return Nothing

		Catch ex As Exception
			Return ex.Message
		End Try

	End Function
	''' <summary>
	''' Same lookup as XQuerySerial, returning the PROGRAM column in iovProgram.
	''' </summary>
	Public Function XQueryProgram(ByVal ivProject As String, ByVal ivSize As String, ByVal ivFoot As String, ByVal ivFrame As String, ByRef iovProgram As String) As String

		Dim oneSqlReader As SqlDataReader

		Try

			iovProgram = ""

			'Calculate connection string
			Dim oneErrDescription As String = Nothing
			ConnectionString(oneErrDescription)
			If oneErrDescription IsNot Nothing Then Throw New Exception(oneErrDescription)
			_ConObj = New SqlConnection(_ConString)
			_ConObj.Open()

			Dim oneConCmd As New SqlCommand With {
				.Connection = _ConObj}
			oneConCmd.Parameters.Clear()
			oneConCmd.Parameters.AddWithValue("@PROJECT", If(ivProject, ""))
			oneConCmd.Parameters.AddWithValue("@SIZE", If(ivSize, ""))
			oneConCmd.Parameters.AddWithValue("@FOOT", If(ivFoot, ""))
			oneConCmd.Parameters.AddWithValue("@FRAME", If(ivFrame, ""))
			oneConCmd.CommandText =
				"SELECT PROGRAM FROM [PROJECTS] " &
				"WHERE PROJECT=@PROJECT " &
				"AND SIZE=@SIZE " &
				"AND FOOT=@FOOT " &
				"AND FRAME=@FRAME"

			'Esecuzione della query e controllo
			oneSqlReader = oneConCmd.ExecuteReader
			While oneSqlReader.Read
				iovProgram = oneSqlReader.GetValue(0).ToString
			End While
			oneSqlReader.Close() 'Chiudo il lettore nel caso ci siano tanti risultati
			oneConCmd.Dispose() 'Rilascio le risorse utilizzate dal comando

			_ConObj.Close() 'Chiudo la connessione

			Return Nothing

		Catch ex As Exception
			Return ex.Message
		End Try

	End Function
	''' <summary>
	''' Overwrites every column but SERIAL on the rows whose SERIAL matches; the affected count is
	''' not checked, so no match still returns Nothing.
	''' </summary>
	Public Function XUpdateEntry(ByVal ivSerial As String, ByVal ivProject As String, ByVal ivSize As String, ByVal ivFoot As String, ByVal ivFrame As String, ByVal ivProgram As String, ByVal ivVersion As String) As String

		Try

			'Calculate connection string
			Dim oneErrDescription As String = Nothing
			ConnectionString(oneErrDescription)
			If oneErrDescription IsNot Nothing Then Throw New Exception(oneErrDescription)
			'Si connette
			_ConObj = New SqlConnection(_ConString)
			_ConObj.Open() 'Apro la connessione

			Dim oneConCmd As New SqlCommand With {
				.Connection = _ConObj}

			'Lo posso mettere nella query ma è più pulito farlo in questo modo
			oneConCmd.Parameters.Clear()
			oneConCmd.Parameters.AddWithValue("@PROJECT", ivProject)
			oneConCmd.Parameters.AddWithValue("@SIZE", ivSize)
			oneConCmd.Parameters.AddWithValue("@FOOT", ivFoot)
			oneConCmd.Parameters.AddWithValue("@FRAME", ivFrame)
			oneConCmd.Parameters.AddWithValue("@PROGRAM", ivProgram)
			oneConCmd.Parameters.AddWithValue("@VERSION", ivVersion)
			' Only the key falls back to ''; the other values are sent as given.
			oneConCmd.Parameters.AddWithValue("@SERIAL", If(ivSerial, ""))

			'Costruzione del comando
			oneConCmd.CommandText =
				"UPDATE [PROJECTS] " &
				"SET PROJECT=@PROJECT, " &
				"SIZE=@SIZE, " &
				"FOOT=@FOOT, " &
				"FRAME=@FRAME, " &
				"PROGRAM=@PROGRAM, " &
				"VERSION=@VERSION " &
				"WHERE SERIAL=@SERIAL"

			oneConCmd.ExecuteNonQuery()
			oneConCmd.Dispose()
			_ConObj.Close()

			'Exit
			Return Nothing

		Catch ex As Exception
			Return ex.Message
		End Try

	End Function

#End Region

#Region "Basic Functions"

	''' <summary>
	''' A disabled object is always valid. Database and Table are never checked here, so a valid
	''' object can still fail the table methods with 'Database=Nothing'.
	''' </summary>
	Public Function IsValid() As Boolean

		Try

			If _Enabled Then

				If _ConnectionType = eDBConnectionType.Unset Then
					GoTo IsNotValid
				End If

				' A file connection only needs an existing file; User and Password are not checked
				' for it, whatever AuthenticationType holds.
				If _ConnectionType = eDBConnectionType.File Then

					If _DatabaseFile Is Nothing Then GoTo IsNotValid
					If Not _DatabaseFile.Exists Then GoTo IsNotValid

				ElseIf _ConnectionType = eDBConnectionType.Server Then

					If String.IsNullOrWhiteSpace(_DatabaseServer) Then GoTo IsNotValid
					' ToXML writes DatabaseServer between tags as is; names holding '<' or '>' are
					' refused here.
					If _DatabaseServer.IndexOf("<") >= 0 OrElse _DatabaseServer.IndexOf(">") >= 0 Then GoTo IsNotValid
					' Any type other than Windows, Unset included, requires a non-blank User and
					' Password.
					If _AuthenticationType <> eDBAuthenticationType.Windows Then
						If String.IsNullOrWhiteSpace(_User) Then GoTo IsNotValid
						If _User.IndexOf("<") >= 0 OrElse _User.IndexOf(">") >= 0 Then GoTo IsNotValid
						If String.IsNullOrWhiteSpace(_Password) Then GoTo IsNotValid
						If _Password.IndexOf("<") >= 0 OrElse _Password.IndexOf(">") >= 0 Then GoTo IsNotValid
					End If

				End If

			End If

			'Return
			Return True

		Catch ex As Exception
		End Try

IsNotValid:

		'Return
		Return False

	End Function
	''' <summary>
	''' Resets the connection settings to the Server-on-localhost defaults every constructor starts
	''' from; Table is left untouched, and On Error Resume Next lets every line run even if one
	''' fails.
	''' </summary>
	Private Sub InitializeMe()

		On Error Resume Next

		_Enabled = True
		_ConnectionType = eDBConnectionType.Server
		_DatabaseFile = Nothing
		_DatabaseServer = "localhost"
		_AuthenticationType = eDBAuthenticationType.Server
		_User = Nothing
		_Password = Nothing
		_Database = Nothing

	End Sub
	''' <summary>
	''' Writes one element per setting under a root named after the runtime type, e.g.
	''' &lt;obj_Database&gt;, followed by the application version, whose major ParseXML requires to
	''' be 7. Values are written without escaping. Returns Nothing if any step throws, such as a
	''' File object whose DatabaseFile is Nothing.
	''' </summary>
	Public Function ToXML() As String

		Try

			'Define name
			Dim oneObjName As String = Me.GetType.Name

			'Header
			Dim oneXmlContent As String = "<" & oneObjName & ">" & vbNewLine

			'Version
			Dim oneVersion As String = My.Application.Info.Version.ToString
			oneXmlContent &= "<Version>" & oneVersion & "</Version>" & vbNewLine

			'Define
			Dim oneNode As String
			' Example for a Server object with Windows login: Enabled True, ConnectionType Server,
			' DatabaseServer, Database, Table, AuthenticationType Windows, each on its own line
			' ended by vbNewLine.
			oneNode = "Enabled"
			oneXmlContent &= "<" & oneNode & ">" & _Enabled.ToString & "</" & oneNode & ">" & vbNewLine

			' Disabled objects write only Version and Enabled, which is all ParseXML reads back
			' for them.
			If _Enabled Then

				'ConnectionType
				oneNode = "ConnectionType"
				oneXmlContent &= "<" & oneNode & ">" & _ConnectionType.ToString & "</" & oneNode & ">" & vbNewLine

				'Define
				If _ConnectionType = eDBConnectionType.File Then

					oneNode = "DatabaseFile"
					oneXmlContent &= "<" & oneNode & ">" & _DatabaseFile.FullName & "</" & oneNode & ">" & vbNewLine

				ElseIf _ConnectionType = eDBConnectionType.Server Then

					oneNode = "DatabaseServer"
					oneXmlContent &= "<" & oneNode & ">" & _DatabaseServer & "</" & oneNode & ">" & vbNewLine

					oneNode = "Database"
					oneXmlContent &= "<" & oneNode & ">" & _Database & "</" & oneNode & ">" & vbNewLine

				End If

				oneNode = "Table"
				oneXmlContent &= "<" & oneNode & ">" & _Table & "</" & oneNode & ">" & vbNewLine

				'Define punto 319
				oneNode = "AuthenticationType"
				oneXmlContent &= "<" & oneNode & ">" & _AuthenticationType.ToString & "</" & oneNode & ">" & vbNewLine

				'Define punto 319
				If _AuthenticationType = eDBAuthenticationType.Server Then

					' User and Password are stored encrypted by obj_CryptoService built from the
					' application's company name; ParseXML builds it the same way to decrypt them.
					Dim oneClass As New obj_CryptoService(My.Application.Info.CompanyName)
					Dim oneCryptedData As String

					oneCryptedData = oneClass.EncryptData(_User)
					oneNode = "User"
					oneXmlContent &= "<" & oneNode & ">" & oneCryptedData & "</" & oneNode & ">" & vbNewLine

					oneCryptedData = oneClass.EncryptData(_Password)
					oneNode = "Password"
					oneXmlContent &= "<" & oneNode & ">" & oneCryptedData & "</" & oneNode & ">" & vbNewLine

					oneClass.Dispose()

				End If

			End If

			'Footer
			oneXmlContent &= "</" & oneObjName & ">"

			Return oneXmlContent

		Catch ex As Exception
		End Try

		Return Nothing

	End Function
	''' <summary>
	''' Rebuilds item from ToXML text. item is first replaced by a fresh default object, so fields
	''' the text does not set keep the InitializeMe values. Returns False with item Nothing when the
	''' version cannot be parsed, its major is not 7, or any step throws.
	''' </summary>
	Public Shared Function ParseXML(ByVal ivXMLContent As String, ByRef item As obj_Database) As Boolean

		Try

			'Check
			Dim oneDefault As New obj_Database
			item = New obj_Database

			'Get
			Dim oneVersion As System.Version
			Dim counter As Integer = 0
			' Version.TryParse needs at least major and minor, so a version of just '7' fails and
			' leads to SetAsDefault.
			If Version.TryParse(lib_XML.GetElement(counter, "<Version>", ivXMLContent), oneVersion) = False Then GoTo SetAsDefault

			If oneVersion.Major = 7 Then

				'Get
				Dim oneNode As String
				oneNode = "Enabled"
				counter = 0
				' A value that is not True or False, in any letter case, makes the object
				' disabled.
				If Boolean.TryParse(lib_XML.GetElement(counter, oneNode, ivXMLContent), item.Enabled) = False Then
					item.Enabled = False
				End If

				If item.Enabled Then

					oneNode = "ConnectionType"
					counter = 0
					' Numeric text also parses, e.g. '1' gives File; anything unparsable falls
					' back to the default object's Server.
					If System.Enum.TryParse(lib_XML.GetElement(counter, oneNode, ivXMLContent), item.ConnectionType) = False Then
						item.ConnectionType = oneDefault.ConnectionType
					End If

					If item.ConnectionType = eDBConnectionType.File Then

						oneNode = "DatabaseFile"
						counter = 0
						' An empty or Nothing path text makes the FileInfo constructor throw, so
						' ParseXML returns False; a path that no longer exists is kept, and only
						' IsValid reports it.
						item.DatabaseFile = New FileInfo(lib_XML.GetElement(counter, oneNode, ivXMLContent))

					ElseIf item.ConnectionType = eDBConnectionType.Server Then

						oneNode = "DatabaseServer"
						counter = 0
						item.DatabaseServer = lib_XML.GetElement(counter, oneNode, ivXMLContent)

						oneNode = "Database"
						counter = 0
						item.Database = lib_XML.GetElement(counter, oneNode, ivXMLContent)

					End If

					oneNode = "Table"
					counter = 0
					item.Table = lib_XML.GetElement(counter, oneNode, ivXMLContent)

					oneNode = "AuthenticationType"
					counter = 0
					' Falls back to the default object's Server authentication when the text does
					' not parse.
					If System.Enum.TryParse(lib_XML.GetElement(counter, oneNode, ivXMLContent), item.AuthenticationType) = False Then
						item.AuthenticationType = oneDefault.AuthenticationType
					End If

					If item.AuthenticationType = eDBAuthenticationType.Server Then

						Dim oneClass As New obj_CryptoService(My.Application.Info.CompanyName)
						Dim onedecrypteddata As String

						oneNode = "User"
						counter = 0
						onedecrypteddata = oneClass.DecryptData(lib_XML.GetElement(counter, oneNode, ivXMLContent))
						item.User = onedecrypteddata

						oneNode = "Password"
						counter = 0
						onedecrypteddata = oneClass.DecryptData(lib_XML.GetElement(counter, oneNode, ivXMLContent))
						item.Password = onedecrypteddata

						oneClass.Dispose()

					End If

				End If

				'Return
				Return True

			End If

		Catch ex As Exception
		End Try


' Reached when the version is missing or its major is not 7, and after any exception.
SetAsDefault:

		item = Nothing

		'Return
		Return False

	End Function
	''' <summary>
	''' Maps a DataColumn's .NET or SqlTypes type name to a SQL Server column type, appending NOT
	''' NULL when AllowDBNull is False. Names with no mapping return Nothing, without NOT NULL.
	''' </summary>
	Public Shared Function SqlTypesToString(ByVal ivColumn As DataColumn) As String

		Dim Result As String = ""

		If ivColumn.DataType.Name = "SqlBinary" Or ivColumn.DataType.Name = "SqlBytes" Then
			Result = "binary"
			' A length from 1 to 8000 is kept; the default MaxLength of -1 or anything larger
			' gives varbinary(MAX), as binary takes no MAX.
			If ivColumn.MaxLength > 0 And ivColumn.MaxLength <= 8000 Then
				Result &= "(" & ivColumn.MaxLength.ToString & ")"
			Else
				Result = "varbinary(MAX)"
			End If
		ElseIf ivColumn.DataType.Name = "SqlBoolean" Or ivColumn.DataType.Name = "Boolean" Then
			Result = "bit"
		ElseIf ivColumn.DataType.Name = "SqlByte" Or ivColumn.DataType.Name = "Byte" Then
			Result = "tinyint"
		ElseIf ivColumn.DataType.Name = "SqlChars" Or ivColumn.DataType.Name = "Char" Then
			Result = "char"
			' Example: a Char column with MaxLength 10 gives char(10); the DataColumn default of
			' -1 gives varchar(MAX).
			If ivColumn.MaxLength > 0 And ivColumn.MaxLength <= 8000 Then
				Result &= "(" & ivColumn.MaxLength.ToString & ")"
			Else
				Result = "varchar(MAX)"
			End If
		ElseIf ivColumn.DataType.Name = "SqlDateTime" Or ivColumn.DataType.Name = "DateTime" Then
			Result = "datetime"
		ElseIf ivColumn.DataType.Name = "SqlDecimal" Or ivColumn.DataType.Name = "Decimal" Then
			' No precision or scale is written, so the server's defaults for numeric apply.
			Result = "numeric"
		ElseIf ivColumn.DataType.Name = "SqlDouble" Or ivColumn.DataType.Name = "Double" Then
			Result = "float"
		ElseIf ivColumn.DataType.Name = "SqlFileStream" Then
			Result = "varbinary"
			If ivColumn.MaxLength > 0 And ivColumn.MaxLength <= 8000 Then
				Result &= "(" & ivColumn.MaxLength.ToString & ")"
			Else
				Result &= "(MAX)"
			End If
		ElseIf ivColumn.DataType.Name = "SqlGuid" Or ivColumn.DataType.Name = "Guid" Then
			Result = "uniqueidentifier"
		ElseIf ivColumn.DataType.Name = "SqlInt16" Or ivColumn.DataType.Name = "Int16" Then
			Result = "smallint"
		ElseIf ivColumn.DataType.Name = "SqlInt32" Or ivColumn.DataType.Name = "Int32" Then
			Result = "int"
		ElseIf ivColumn.DataType.Name = "SqlInt64" Or ivColumn.DataType.Name = "Int64" Then
			Result = "bigint"
		ElseIf ivColumn.DataType.Name = "SqlMoney" Then
			Result = "money"
		ElseIf ivColumn.DataType.Name = "SqlSingle" Or ivColumn.DataType.Name = "Single" Then
			Result = "real"
		ElseIf ivColumn.DataType.Name = "SqlString" Or ivColumn.DataType.Name = "String" Then
			Result = "nvarchar"
			' nvarchar holds at most 4000 characters against the 8000 of the byte-sized types
			' above, so a MaxLength of 5000 gives nvarchar(MAX).
			If ivColumn.MaxLength > 0 And ivColumn.MaxLength <= 4000 Then
				Result &= "(" & ivColumn.MaxLength.ToString & ")"
			Else
				Result &= "(MAX)"
			End If
		ElseIf ivColumn.DataType.Name = "SqlXml" Then
			Result = "xml"
		Else
			Result = Nothing
		End If

		' e.g. an Int32 column with AllowDBNull False gives 'int NOT NULL'.
		If Result IsNot Nothing Then
			If ivColumn.AllowDBNull = False Then
				Result &= " NOT NULL"
			End If
		End If

		Return Result

	End Function
	''' <summary>
	''' True when the trimmed name has one or more ASCII letters or digits and nothing else: ' Col1
	''' ' passes, while 'Col 1', 'Col_1' and '' fail; Nothing throws and yields False.
	''' </summary>
	Public Shared Function IsNameValid(ivColumnName As String) As Boolean

		Try

			Return Regex.IsMatch(ivColumnName.Trim, "^[a-zA-Z0-9]+$")

		Catch ex As Exception
		End Try

		Return False

	End Function
	''' <summary>
	''' Bracket-quotes a name for SQL Server and doubles any ']' inside, e.g. 'a]b' becomes
	''' '[a]]b]'. A Nothing name throws, which the callers' Catch turns into error text.
	''' </summary>
	Private Shared Function QuoteName(ByVal ivName As String) As String

		Return "[" & ivName.Replace("]", "]]") & "]"

	End Function

#End Region

End Class
