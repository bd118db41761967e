' Checks the database settings class without reaching a server. It covers the XML round trip and
' version check of the settings, the connection string built for each connection and
' authentication kind, the SQL type names given to columns, and the error text that queries return
' when connecting fails. The shared helper turns the built connection string, or the error, into
' one plain string to compare.
Imports torleRex

''' <summary>
''' SQL Server can't be had here: the connection settings, their XML and the connection strings.
''' </summary>
Public Class DatabaseTests

    ''' <summary>
    ''' Calls ConnectionString only for its side effect of building the string. It then returns the
    ''' error text if one was set, else the private _ConString field read by reflection, so renaming
    ''' that field breaks every test that uses this helper.
    ''' </summary>
    Private Shared Function ConnectionString(ByVal ivDatabase As obj_Database) As String
        Dim lvError As String = Nothing
        ivDatabase.ConnectionString(lvError)
        Return If(lvError, CStr(GetType(obj_Database).GetField("_ConString", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(ivDatabase)))
    End Function

    <Fact>
    Public Sub SettingsRoundTripWithTheCredentialsEncrypted()
        Dim lvDatabase As New obj_Database("db.example", "sa", "secret") With {.Database = "Lasts", .Table = "Sizes"}
        Assert.True(lvDatabase.IsValid())
        Dim lvXML As String = lvDatabase.ToXML()
        ' The password must not appear in plain text in the XML, though parsing restores it below.
        Assert.DoesNotContain("secret", lvXML)

        Dim lvRead As obj_Database = Nothing
        Assert.True(obj_Database.ParseXML(lvXML, lvRead))
        Assert.Equal("db.example", lvRead.DatabaseServer)
        Assert.Equal("Sizes", lvRead.Table)
        Assert.Equal("secret", lvRead.Password)
        ' With a user and password the string uses SQL Server authentication instead of Integrated
        ' Security.
        Assert.Equal("Server=db.example;Database=Lasts;User Id=sa;Password=secret;Connect Timeout=30", ConnectionString(lvRead))
        ' Lowering the stored major version to 6 makes parsing fail.
        Assert.False(obj_Database.ParseXML(lvXML.Replace("<Version>7.", "<Version>6."), lvRead))
    End Sub

    <Fact>
    Public Sub ConnectionStringsFollowTheConnectionAndAuthentication()
        Dim lvFile As New FileInfo(Path.GetTempFileName())
        Dim lvDatabase As New obj_Database(lvFile)
        ' A file-based connection attaches the file through LocalDB, with the full path quoted.
        Assert.Equal("Data Source=(LocalDB)\MSSQLLocalDB;AttachDbFilename='" & lvFile.FullName & "';Integrated Security=True;Connect Timeout=30", ConnectionString(lvDatabase))
        lvDatabase = New obj_Database("db.example") With {.Database = "Lasts"}
        ' A server without a user falls back to Integrated Security; the spaces around the first
        ' equals sign belong to the expected text.
        Assert.Equal("Server = db.example; Database=Lasts;Integrated Security=True;Connect Timeout=30", ConnectionString(lvDatabase))
        Assert.True(lvDatabase.IsValid())
        Assert.Equal("Server = db.example; Database=Lasts;Integrated Security=True;Connect Timeout=30", ConnectionString(New obj_Database(lvDatabase)))
        lvDatabase.ConnectionType = obj_Database.eDBConnectionType.Unset
        ' With the type Unset no string is built, and the error text names the type.
        Assert.Equal("ConnectionType=Unset", ConnectionString(lvDatabase))
    End Sub

    <Fact>
    Public Sub ColumnTypesWithoutALengthGiveTypesTheServerTakes()
        Dim lvTable As New DataTable()
        Assert.Equal("tinyint", obj_Database.SqlTypesToString(lvTable.Columns.Add("Width", GetType(Byte))))
        Assert.Equal("varchar(MAX)", obj_Database.SqlTypesToString(lvTable.Columns.Add("Side", GetType(Char))))
        Assert.Equal("varbinary(MAX)", obj_Database.SqlTypesToString(lvTable.Columns.Add("Scan", GetType(SqlTypes.SqlBinary))))
    End Sub

    <Fact>
    Public Sub XQueriesBuildTheConnectionStringBeforeConnecting()
        ' A file connection goes through LocalDB, which Mono refuses at once, so the connection
        ' string's Connect Timeout of 30 s is never waited out.
        Dim lvFile As New FileInfo(Path.GetTempFileName())
        Dim lvText As String = Nothing
        ' Each of the four calls returns the connection error as its answer, which shows that the
        ' connection string was built and a connection tried first.
        Assert.All({New obj_Database(lvFile).XQuerySerial("P", "8", "L", "F", lvText),
                    New obj_Database(lvFile).XQueryProgram("P", "8", "L", "F", lvText),
                    New obj_Database(lvFile).XAddEntry("S", "P", "8", "L", "F", "G", "1"),
                    New obj_Database(lvFile).XUpdateEntry("S", "P", "8", "L", "F", "G", "1")},
                   Sub(lvAnswer) Assert.Equal("LocalDB is not supported on this platform.", lvAnswer))
    End Sub

End Class
