' Returns open data readers over rows of a named table, chosen either by the value of its
' Operation column ('update', 'add' or 'delete') or by a ListID or full-name match. Public
' dispatchers read gDatabaseSchema.DbType and forward to a private function for that provider:
' Access through OleDb, SQL Server or Azure through SqlClient, MySQL, or Oracle. Each provider
' function uses the module's open connection for that provider and its shared command and reader
' fields, clears the reader field, runs the query and returns the live reader. Errors are logged
' through glog and NewError instead of being thrown, so a failed call hands back Nothing.
Imports Enumerations
Imports SDKDatabase
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Partial Module Module_SDKCore

#Region "Base Methods"

    ''' <summary>
    ''' Builds "SELECT * FROM &lt;table&gt; WHERE Operation = 'update'" for SQL Server and returns
    ''' the open SqlDataReader; for example "check" gives "SELECT * FROM [check] WHERE Operation =
    ''' 'update'". The reader stays open on oConnSQL, and without MARS SqlClient allows only one
    ''' open reader per connection, so the caller must close it before the connection runs another
    ''' query.
    ''' </summary>
    Private Function GetDataRecordsToUpdateByTableNameSql(_tableNameDB As String) As SqlClient.SqlDataReader
        Try
            Dim tableName = ""
            ' Clearing the shared field first means the Catch block returns Nothing whenever
            ' ExecuteReader fails. It does not close a reader that an earlier call left open.
            dataReaderSql = Nothing
            ' These three names are wrapped in square brackets so they are read as identifiers
            ' even where they clash with SQL keywords; every other name is inserted exactly as
            ' passed.
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tableName = "[" & _tableNameDB & "]"
            Else
                tableName = _tableNameDB
            End If
            ' The table name is concatenated into the SQL text because identifiers cannot be sent
            ' as parameters, so _tableNameDB must be a known table name.
            Dim fetchString As String = "SELECT * FROM " & tableName & " WHERE Operation = 'update'"
            commandSQL = New SqlClient.SqlCommand(fetchString, oConnSQL)
            ' commandSQL is a module-level field, so each call replaces the command from the
            ' previous call.
            dataReaderSql = commandSQL.ExecuteReader()
            Return dataReaderSql
        Catch ex As Exception
            ' Failures are logged with the table name and recorded through NewError under
            ' "ModuleDLL", then swallowed; the caller sees only the Nothing return value.
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToUpdateByTableNameSql", ex.Message, "", Nothing)
            ' dataReaderSql was set to Nothing before anything that can throw, so this always
            ' returns Nothing.
            Return dataReaderSql
        End Try
    End Function

    ''' <summary>
    ''' Access counterpart of the SQL Server update query: it quotes the same three names with
    ''' square brackets and runs on oConnAccess.
    ''' </summary>
    Private Function GetDataRecordsToUpdateByTableNameAccess(_tableNameDB As String) As OleDb.OleDbDataReader
        Try
            Dim tableName = ""
            dataReaderAccess = Nothing
            Dim strOperation = "update"
            ' Access uses the same square-bracket quoting as SQL Server, so "currency" becomes
            ' "[currency]".
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tableName = "[" & _tableNameDB & "]"
            Else
                tableName = _tableNameDB
            End If
            ' strOperation is a fixed literal, so the filter value never comes from outside the
            ' function.
            Dim fetchString As String = "SELECT * FROM " & tableName & " WHERE Operation = '" & strOperation & "'"
            commandAccess = New OleDb.OleDbCommand(fetchString, oConnAccess)
            dataReaderAccess = commandAccess.ExecuteReader()
            Return dataReaderAccess
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToUpdateByTableNameAccess", ex.Message, "", Nothing)
            Return dataReaderAccess
        End Try
    End Function

    ''' <summary>
    ''' Oracle variant of the update query, run on oConnOracle.
    ''' </summary>
    Private Function GetDataRecordsToUpdateByTableNameOracle(_tableNameDB As String) As OracleDataReader
        Try
            Dim tableName = ""
            dataReaderOracle = Nothing
            Dim strOperation = "update"
            ' Oracle does not bracket names; only "check" is mapped, to the table "checks", giving
            ' "SELECT * FROM checks WHERE Operation = 'update'". "transaction" and "currency" pass
            ' through unquoted.
            If _tableNameDB = "check" Then
                tableName = "checks"
            Else
                tableName = _tableNameDB
            End If
            Dim fetchString As String = "SELECT * FROM " & tableName & " WHERE Operation = '" & strOperation & "'"
            commandOracle = New OracleCommand(fetchString, oConnOracle)
            dataReaderOracle = commandOracle.ExecuteReader()
            Return dataReaderOracle
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToUpdateByTableNameOracle", ex.Message, "", Nothing)
            Return dataReaderOracle
        End Try
    End Function

    ''' <summary>
    ''' MySQL variant of the update query. MySQL Connector allows a single open reader per
    ''' connection, so the returned reader must be closed before oConnMySQL is used again.
    ''' </summary>
    Private Function GetDataRecordsToUpdateByTableNameMySql(_tableNameDB As String) As MySqlDataReader
        Try
            Dim tableName = ""
            dataReaderMySql = Nothing
            Dim strOperation = "update"
            ' MySQL quotes identifiers with backticks, so "transaction" becomes `transaction`.
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tableName = "`" & _tableNameDB & "`"
            Else
                tableName = _tableNameDB
            End If

            Dim fetchString As String = "SELECT * FROM " & tableName & " WHERE Operation = '" & strOperation & "'"
            commandMySQL = New MySqlCommand(fetchString, oConnMySQL)
            ' ExecuteReader is called without parentheses, which Visual Basic allows for a call
            ' with no arguments.
            dataReaderMySql = commandMySQL.ExecuteReader

            Return dataReaderMySql

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToUpdateByTableNameMySql", ex.Message, "", Nothing)
            Return dataReaderMySql
        End Try
    End Function

#End Region

#Region "Add Data"


    ''' <summary>
    ''' Returns the rows whose Operation is 'add' for the current database type. The result is typed
    ''' as Object and is an OleDbDataReader, SqlDataReader, MySqlDataReader or OracleDataReader, so
    ''' the caller must cast it to the reader type that matches gDatabaseSchema.DbType.
    ''' </summary>
    Public Function GetDataRecordsToAddByTableName(_tableNameDB As String) As Object
        Try

            ' SQL Server and Azure share the SqlClient path because both take the same bracket
            ' quoting and connection type.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    Return GetDataRecordsToAddByTableNameAccess(_tableNameDB)
                Case DatabaseType.SQLServer, DatabaseType.Azure
                    Return GetDataRecordsToAddByTableNameSql(_tableNameDB)
                Case DatabaseType.MYSQL
                    Return GetDataRecordsToAddByTableNameMySql(_tableNameDB)
                Case DatabaseType.ORACLE
                    Return GetDataRecordsToAddByTableNameOracle(_tableNameDB)
                ' An unrecognised database type runs no query and yields Nothing, the same value a
                ' failed query gives.
                Case Else
                    Return Nothing
            End Select


        Catch ex As Exception
            ' The provider functions catch their own exceptions, so this handler is reached mainly
            ' when reading gDatabaseSchema.DbType itself fails.
            glog.LogEntry(gError, ex.Message & ". Method: GetDataRecordsByTableName", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToAddByTableName", ex.Message, "", Nothing)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same query shape as the update variant, with the Operation filter fixed to 'add'; for
    ''' example "transaction" gives "SELECT * FROM [transaction] WHERE Operation = 'add'".
    ''' </summary>
    Private Function GetDataRecordsToAddByTableNameSql(_tableNameDB As String) As SqlClient.SqlDataReader
        Try
            Dim tableName = ""
            dataReaderSql = Nothing
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tableName = "[" & _tableNameDB & "]"
            Else
                tableName = _tableNameDB
            End If
            ' The filter value is a literal inside the SQL text, so no parameters are needed.
            Dim fetchString As String = "SELECT * FROM " & tableName & " WHERE Operation = 'add'"
            ' Execute the fetch query to get recordset based on table name 
            commandSQL = New SqlClient.SqlCommand(fetchString, oConnSQL)
            dataReaderSql = commandSQL.ExecuteReader()
            Return dataReaderSql
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToAddByTableNameSql", ex.Message, "", Nothing)
            Return dataReaderSql
        End Try
    End Function

    ''' <summary>
    ''' Access version of the 'add' fetch. It quotes with square brackets like SQL Server and
    ''' returns Nothing on failure.
    ''' </summary>
    Private Function GetDataRecordsToAddByTableNameAccess(_tableNameDB As String) As OleDb.OleDbDataReader
        Try
            Dim tableName = ""
            dataReaderAccess = Nothing
            Dim strOperation = "add"

            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tableName = "[" & _tableNameDB & "]"
            Else
                tableName = _tableNameDB
            End If
            Dim fetchString As String = "SELECT * FROM " & tableName & " WHERE Operation = '" & strOperation & "'"
            commandAccess = New OleDb.OleDbCommand(fetchString, oConnAccess)
            dataReaderAccess = commandAccess.ExecuteReader()
            Return dataReaderAccess
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToAddByTableNameAccess", ex.Message, "", Nothing)
            Return dataReaderAccess
        End Try
    End Function

    ''' <summary>
    ''' Oracle version of the 'add' fetch, with the same renaming of "check" to "checks".
    ''' </summary>
    Private Function GetDataRecordsToAddByTableNameOracle(_tableNameDB As String) As OracleDataReader
        Try
            Dim tableName = ""
            dataReaderOracle = Nothing
            Dim strOperation = "add"
            ' Only "check" needs handling here; for example "currency" stays "SELECT * FROM
            ' currency WHERE Operation = 'add'".
            If _tableNameDB = "check" Then
                tableName = "checks"
            Else
                tableName = _tableNameDB
            End If
            Dim fetchString As String = "SELECT * FROM " & tableName & " WHERE Operation = '" & strOperation & "'"
            ' Get Data
            commandOracle = New OracleCommand(fetchString, oConnOracle)
            ' Now it's time to read the data
            dataReaderOracle = commandOracle.ExecuteReader()
            Return dataReaderOracle
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToAddByTableNameOracle", ex.Message, "", Nothing)
            Return dataReaderOracle
        End Try
    End Function

    ''' <summary>
    ''' MySQL version of the 'add' fetch, using backtick quoting and the shared commandMySQL and
    ''' dataReaderMySql fields.
    ''' </summary>
    Private Function GetDataRecordsToAddByTableNameMySql(_tableNameDB As String) As MySqlDataReader
        Try
            Dim tableName = ""
            dataReaderMySql = Nothing
            Dim strOperation = "add"
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tableName = "`" & _tableNameDB & "`"
            Else
                tableName = _tableNameDB
            End If

            ' For example "check" gives "SELECT * FROM `check` WHERE Operation = 'add'".
            Dim fetchString As String = "SELECT * FROM " & tableName & " WHERE Operation = '" & strOperation & "'"
            ' Get Data
            commandMySQL = New MySqlCommand(fetchString, oConnMySQL)
            ' Now it's time to read the data
            dataReaderMySql = commandMySQL.ExecuteReader

            Return dataReaderMySql

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToAddByTableNameMySql", ex.Message, "", Nothing)
            Return dataReaderMySql
        End Try
    End Function

#End Region

#Region "Delete Data"

    ''' <summary>
    ''' Returns the rows whose Operation is 'delete', dispatched by database type in the same way as
    ''' the 'add' fetch. It returns Nothing for an unknown type or on any error.
    ''' </summary>
    Public Function GetDataRecordsToDeleteByTableName(_tableNameDB As String) As Object
        Try

            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    Return GetDataRecordsToDeleteByTableNameAccess(_tableNameDB)
                Case DatabaseType.SQLServer, DatabaseType.Azure
                    Return GetDataRecordsToDeleteByTableNameSql(_tableNameDB)
                Case DatabaseType.MYSQL
                    Return GetDataRecordsToDeleteByTableNameMySql(_tableNameDB)
                Case DatabaseType.ORACLE
                    Return GetDataRecordsToDeleteByTableNameOracle(_tableNameDB)
                Case Else
                    Return Nothing
            End Select


        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: GetDataRecordsByTableName", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToDeleteByTableName", ex.Message, "", Nothing)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' SQL Server and Azure query for 'delete' rows. The quoting rules match the update and add
    ''' variants, so all three operations read the same physical table for a given name.
    ''' </summary>
    Private Function GetDataRecordsToDeleteByTableNameSql(_tableNameDB As String) As SqlClient.SqlDataReader
        Try
            Dim tableName = ""
            dataReaderSql = Nothing
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tableName = "[" & _tableNameDB & "]"
            Else
                tableName = _tableNameDB
            End If
            Dim fetchString As String = "SELECT * FROM " & tableName & " WHERE Operation = 'delete'"
            ' Execute the fetch query to get recordset based on table name 
            commandSQL = New SqlClient.SqlCommand(fetchString, oConnSQL)
            dataReaderSql = commandSQL.ExecuteReader()
            Return dataReaderSql
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToDeleteByTableNameSql", ex.Message, "", Nothing)
            Return dataReaderSql
        End Try
    End Function

    ''' <summary>
    ''' Access query for 'delete' rows, with square-bracket quoting of the three special names.
    ''' </summary>
    Private Function GetDataRecordsToDeleteByTableNameAccess(_tableNameDB As String) As OleDb.OleDbDataReader
        Try
            Dim tableName = ""
            dataReaderAccess = Nothing
            Dim strOperation = "delete"

            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tableName = "[" & _tableNameDB & "]"
            Else
                tableName = _tableNameDB
            End If
            Dim fetchString As String = "SELECT * FROM " & tableName & " WHERE Operation = '" & strOperation & "'"
            commandAccess = New OleDb.OleDbCommand(fetchString, oConnAccess)
            dataReaderAccess = commandAccess.ExecuteReader()
            Return dataReaderAccess
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToDeleteByTableNameAccess", ex.Message, "", Nothing)
            Return dataReaderAccess
        End Try
    End Function

    ''' <summary>
    ''' Oracle query for 'delete' rows; "check" reads from "checks" here too, so add, update and
    ''' delete agree on the table.
    ''' </summary>
    Private Function GetDataRecordsToDeleteByTableNameOracle(_tableNameDB As String) As OracleDataReader
        Try
            Dim tableName = ""
            dataReaderOracle = Nothing
            Dim strOperation = "delete"
            If _tableNameDB = "check" Then
                tableName = "checks"
            Else
                tableName = _tableNameDB
            End If
            Dim fetchString As String = "SELECT * FROM " & tableName & " WHERE Operation = '" & strOperation & "'"
            ' Get Data
            commandOracle = New OracleCommand(fetchString, oConnOracle)
            ' Now it's time to read the data
            dataReaderOracle = commandOracle.ExecuteReader()
            Return dataReaderOracle
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToDeleteByTableNameOracle", ex.Message, "", Nothing)
            Return dataReaderOracle
        End Try
    End Function

    ''' <summary>
    ''' MySQL query for 'delete' rows, using backtick quoting. As with the other MySQL readers, the
    ''' result must be closed before the connection is used again.
    ''' </summary>
    Private Function GetDataRecordsToDeleteByTableNameMySql(_tableNameDB As String) As MySqlDataReader
        Try
            Dim tableName = ""
            dataReaderMySql = Nothing
            Dim strOperation = "delete"
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                tableName = "`" & _tableNameDB & "`"
            Else
                tableName = _tableNameDB
            End If

            Dim fetchString As String = "SELECT * FROM " & tableName & " WHERE Operation = '" & strOperation & "'"
            ' Get Data
            commandMySQL = New MySqlCommand(fetchString, oConnMySQL)
            ' Now it's time to read the data
            dataReaderMySql = commandMySQL.ExecuteReader

            Return dataReaderMySql

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsToDeleteByTableNameMySql", ex.Message, "", Nothing)
            Return dataReaderMySql
        End Try
    End Function

#End Region

#Region "Get Data By ListID"

    ''' <summary>
    ''' Looks up the rows of a table whose ListID equals _ListID and returns an open reader typed as
    ''' Object. The provider is chosen from gDatabaseSchema.DbType, as in the operation-based
    ''' fetches, and the result is Nothing for an unknown type or a failure.
    ''' </summary>
    Public Function GetTableRecordFromDatabaseByListID(_tableNameDB As String, _ListID As String) As Object
        Try

            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    Return GetTableRecordFromDatabaseByListIDAccess(_tableNameDB, _ListID)
                Case DatabaseType.SQLServer, DatabaseType.Azure
                    Return GetTableRecordFromDatabaseByListIDSql(_tableNameDB, _ListID)
                Case DatabaseType.MYSQL
                    Return GetTableRecordFromDatabaseByListIDMySql(_tableNameDB, _ListID)
                Case DatabaseType.ORACLE
                    Return GetTableRecordFromDatabaseByListIDOracle(_tableNameDB, _ListID)
                Case Else
                    Return Nothing
            End Select


        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: GetTableRecordFromDatabaseByListID", gMyName, False)
            NewError("ModuleDLL", "GetTableRecordFromDatabaseByListID", ex.Message, "", Nothing)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike the operation queries, this one uses the table name exactly as passed, with no
    ''' bracket quoting and no renaming. The ListID value is sent as a parameter, not inserted into
    ''' the SQL text.
    ''' </summary>
    Private Function GetTableRecordFromDatabaseByListIDAccess(_tableNameDB As String, _ListID As String) As Object
        Try
            dataReaderAccess = Nothing
            ' OleDb binds parameters by position, not by name, so "@ListID" works only because it
            ' is the single placeholder and the single added parameter.
            Dim fetchString As String = "SELECT * FROM " & _tableNameDB & " WHERE ListID=@ListID"
            commandAccess = New OleDb.OleDbCommand(fetchString, oConnAccess)
            commandAccess.Parameters.AddWithValue("@ListID", _ListID)
            ' CommandBehavior.Default leaves the connection open when the reader is closed, so the
            ' caller closes only the reader.
            dataReaderAccess = commandAccess.ExecuteReader(CommandBehavior.Default)
            Return dataReaderAccess
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            ' These lookups pass the table name as the first NewError argument, where the
            ' operation fetches pass "ModuleDLL".
            NewError(_tableNameDB, "GetTableRecordFromDatabaseByListIDAccess", ex.Message, "", Nothing)
            Return dataReaderAccess
        End Try
    End Function


    Private Function GetTableRecordFromDatabaseByListIDSql(_tableNameDB As String, _ListID As String) As Object
        Try
            dataReaderSql = Nothing
            Dim fetchString As String = "SELECT * FROM " & _tableNameDB & " WHERE ListID=@ListID"
            commandSQL = New SqlClient.SqlCommand(fetchString, oConnSQL)
            ' AddWithValue infers the parameter type from the .NET String, so the value is sent as
            ' text whatever the column's declared type.
            commandSQL.Parameters.AddWithValue("@ListID", _ListID)
            dataReaderSql = commandSQL.ExecuteReader(CommandBehavior.Default)
            Return dataReaderSql
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            NewError(_tableNameDB, "GetTableRecordFromDatabaseByListIDSql", ex.Message, "", Nothing)
            Return dataReaderSql
        End Try
    End Function

    Private Function GetTableRecordFromDatabaseByListIDMySql(_tableNameDB As String, _ListID As String) As Object
        Try
            dataReaderMySql = Nothing
            Dim fetchString As String = "SELECT * FROM " & _tableNameDB & " WHERE ListID=@ListID"
            commandMySQL = New MySqlCommand(fetchString, oConnMySQL)
            commandMySQL.Parameters.AddWithValue("@ListID", _ListID)
            dataReaderMySql = commandMySQL.ExecuteReader(CommandBehavior.Default)
            Return dataReaderMySql
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            NewError(_tableNameDB, "GetTableRecordFromDatabaseByListIDMySql", ex.Message, "", Nothing)
            Return dataReaderMySql
        End Try
    End Function

    Private Function GetTableRecordFromDatabaseByListIDOracle(_tableNameDB As String, _ListID As String) As Object
        Try
            dataReaderOracle = Nothing
            ' The table name is not renamed here, so a caller passing "check" queries a table
            ' literally named check, not "checks".
            Dim fetchString As String = "SELECT * FROM " & _tableNameDB & " WHERE ListID=:ListID"
            commandOracle = New OracleCommand(fetchString, oConnOracle)
            ' The parameter is named "ListID" without the colon, which ODP.NET matches to
            ' ":ListID". CObj makes the call resolve to the constructor that takes the value as
            ' Object.
            commandOracle.Parameters.Add(New OracleParameter("ListID", CObj(_ListID)))
            dataReaderOracle = commandOracle.ExecuteReader(CommandBehavior.Default)
            Return dataReaderOracle
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            NewError(_tableNameDB, "GetTableRecordFromDatabaseByListIDOracle", ex.Message, "", Nothing)
            Return dataReaderOracle
        End Try
    End Function

#End Region

#Region "Get Data By FullName"

    ''' <summary>
    ''' Looks up a table row by full name instead of ListID, dispatching on gDatabaseSchema.DbType
    ''' to the provider-specific lookups. Its return and error conventions match
    ''' GetTableRecordFromDatabaseByListID.
    ''' </summary>
    Public Function GetTableRecordFromDatabaseByFullName(_tableNameDB As String, _FullName As String) As Object
        Try

            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    Return GetTableRecordFromDatabaseByFullNameAccess(_tableNameDB, _FullName)
                Case DatabaseType.SQLServer, DatabaseType.Azure
                    Return GetTableRecordFromDatabaseByFullNameSql(_tableNameDB, _FullName)
                Case DatabaseType.MYSQL
                    Return GetTableRecordFromDatabaseByFullNameMySql(_tableNameDB, _FullName)
                Case DatabaseType.ORACLE
                    Return GetTableRecordFromDatabaseByFullNameOracle(_tableNameDB, _FullName)
                Case Else
                    ' As in the other dispatchers, an unknown database type returns Nothing
                    ' without logging anything, so a caller cannot tell it apart from a failed
                    ' query.
                    Return Nothing
            End Select


        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: GetTableRecordFromDatabaseByFullName", gMyName, False)
            NewError("ModuleDLL", "GetTableRecordFromDatabaseByFullName", ex.Message, "", Nothing)
            Return Nothing
        End Try
    End Function

#End Region

End Module
