' Reads rows from the configured database (Access through OleDb, SQL Server or Azure through
' SqlClient, MySQL, or Oracle) and returns them as open data readers. Public dispatchers switch on
' gDatabaseSchema.DbType and pass the call to one engine-specific function. Each engine function
' clears the module's shared reader field for its engine, builds a SELECT against a
' caller-supplied table, runs it on that engine's shared connection, and both stores and returns
' the reader. Lookups filter on FullName, TxnID, PARENT_IDKEY or GroupPARENT_IDKEY, while the
' by-table-name readers return every row. Errors are logged through glog and NewError instead of
' being thrown, so callers receive Nothing on failure and must close each reader before asking for
' another one on the same connection.
Imports Enumerations
Imports System.Data.OleDb
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports QBFC13Lib
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Partial Public Module Module_SDKCore
#Region "variables"

#Region "SQL SERVER OLD"
#End Region

#Region "ACCESS"
#End Region

#Region "MYSQL"
#End Region

#Region "ORACLE"
#End Region

#End Region

#Region "item"
    ''' <summary>
    ''' Looks up Access rows whose FullName equals the given value and returns the open
    ''' OleDbDataReader, which is also kept in dataReaderAccess. No return type is declared, so
    ''' callers receive an Object and must cast it. On any failure the result is Nothing, because
    ''' the field was cleared before every step that can throw.
    ''' </summary>
    Private Function GetTableRecordFromDatabaseByFullNameAccess(ByVal _tableNameDB As String, ByVal _FullName As String)
        Try
            ' Clearing the field first makes the catch block return Nothing rather than a reader
            ' left over from an earlier call.
            dataReaderAccess = Nothing

            ' Only the value is parameterised and the table name is concatenated verbatim, so the
            ' caller must pass an identifier the engine accepts as written. An equality test never
            ' matches rows whose FullName is NULL.
            Dim QueryString As String = "SELECT * FROM " & _tableNameDB & " WHERE FullName=@FullName"
            commandAccess = New OleDbCommand(QueryString, oConnAccess)
            ' OleDb binds parameters by position, not by name, so @FullName only marks the slot.
            ' With one parameter the order cannot go wrong, but any added parameter must be added
            ' in the order it appears in the query text.
            commandAccess.Parameters.AddWithValue("@FullName", _FullName)
            ' The reader stays open on the shared connection, and the caller owns it and must
            ' close it.
            dataReaderAccess = commandAccess.ExecuteReader(CommandBehavior.Default)

            Return dataReaderAccess
        Catch ex As Exception
            ' The table name and message are logged and the error is recorded under this
            ' function's name. The exception is not rethrown.
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            NewError(_tableNameDB, "GetTableRecordFromDatabaseByFullNameAccess", ex.Message, "")
            Return dataReaderAccess
        End Try

    End Function
    ''' <summary>
    ''' The same FullName lookup on the SqlClient connection, which serves both SQL Server and
    ''' Azure. AddWithValue infers the parameter type from the .NET String.
    ''' </summary>
    Private Function GetTableRecordFromDatabaseByFullNameSql(ByVal _tableNameDB As String, ByVal _FullName As String)
        Try

            dataReaderSql = Nothing

            Dim QueryString As String = "SELECT * FROM " & _tableNameDB & " WHERE FullName=@FullName"
            commandSQL = New SqlCommand(QueryString, oConnSQL)
            commandSQL.Parameters.AddWithValue("@FullName", _FullName)
            ' A SqlClient connection normally allows one open reader at a time unless multiple
            ' active result sets are enabled. If an earlier reader on oConnSQL is still open, this
            ' call throws and the function returns Nothing.
            dataReaderSql = commandSQL.ExecuteReader(CommandBehavior.Default)

            Return dataReaderSql
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            NewError(_tableNameDB, "GetTableRecordFromDatabaseByFullNameSql", ex.Message, "")
            Return dataReaderSql
        End Try
    End Function
    ''' <summary>
    ''' MySQL variant. MySqlCommand accepts @-prefixed named parameters, so the query text is
    ''' identical to the SqlClient version.
    ''' </summary>
    Private Function GetTableRecordFromDatabaseByFullNameMySql(ByVal _tableNameDB As String, ByVal _FullName As String)
        Try

            dataReaderMySql = Nothing

            Dim QueryString As String = "SELECT * FROM " & _tableNameDB & " WHERE FullName=@FullName"
            commandMySQL = New MySqlCommand(QueryString, oConnMySQL)
            commandMySQL.Parameters.AddWithValue("@FullName", _FullName)
            ' The connector also allows only one open reader per connection, so the previous
            ' dataReaderMySql must be closed before this runs.
            dataReaderMySql = commandMySQL.ExecuteReader(CommandBehavior.Default)

            Return dataReaderMySql
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            NewError(_tableNameDB, "GetTableRecordFromDatabaseByFullNameMySql", ex.Message, "")
            Return dataReaderMySql
        End Try
    End Function
    ''' <summary>
    ''' Oracle variant with the same clearing, logging and return-Nothing-on-failure behaviour as
    ''' the other engines.
    ''' </summary>
    Private Function GetTableRecordFromDatabaseByFullNameOracle(ByVal _tableNameDB As String, ByVal _FullName As String)
        Try

            dataReaderOracle = Nothing

            ' Oracle marks bind variables with a colon, and the OracleParameter name is given
            ' without it.
            Dim QueryString As String = "SELECT * FROM " & _tableNameDB & " WHERE FullName=:FullName"
            commandOracle = New OracleCommand(QueryString, oConnOracle)
            ' By default ODP.NET binds parameters by position. That is harmless with this single
            ' parameter but matters if more are added.
            commandOracle.Parameters.Add(New OracleParameter("FullName", _FullName))
            dataReaderOracle = commandOracle.ExecuteReader(CommandBehavior.Default)

            Return dataReaderOracle
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            NewError(_tableNameDB, "GetTableRecordFromDatabaseByFullNameOracle", ex.Message, "")
            Return dataReaderOracle
        End Try
    End Function
    Public Function GetTableRecordFromDatabaseByTxnID(ByVal _tableNameDB As String, ByVal _TxnID As String)
        Try

            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    Return GetTableRecordFromDatabaseByTxnIDAccess(_tableNameDB, _TxnID)
                Case DatabaseType.SQLSERVER
                    Return GetTableRecordFromDatabaseByTxnIDSql(_tableNameDB, _TxnID)
                ' Azure goes through the same SqlClient function as SQL Server.
                Case DatabaseType.Azure
                    Return GetTableRecordFromDatabaseByTxnIDSql(_tableNameDB, _TxnID)
                Case DatabaseType.MYSQL
                    Return GetTableRecordFromDatabaseByTxnIDMySql(_tableNameDB, _TxnID)
                Case DatabaseType.ORACLE
                    Return GetTableRecordFromDatabaseByTxnIDOracle(_tableNameDB, _TxnID)



                ' Any other engine value matches no case and falls through to Return Nothing
                ' without logging anything.
                Case Else


            End Select
            Return Nothing

        Catch ex As Exception
            ' Only exceptions raised in this method itself, such as while reading gDatabaseSchema,
            ' reach this handler. The engine functions catch their own errors and return Nothing.
            glog.LogEntry(gError, ex.Message & ". Method: GetTableRecordFromDatabaseByTxnID", gMyName, False)
            NewError("ModuleDLL", "GetTableRecordFromDatabaseByTxnID", ex.Message, "")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' TxnID counterpart of the Access FullName lookup, with the same clearing, positional binding
    ''' and error handling.
    ''' </summary>
    Private Function GetTableRecordFromDatabaseByTxnIDAccess(ByVal _tableNameDB As String, ByVal _TxnID As String)
        Try
            dataReaderAccess = Nothing

            Dim QueryString As String = "SELECT * FROM " & _tableNameDB & " WHERE TxnID=@TxnID"
            commandAccess = New OleDbCommand(QueryString, oConnAccess)
            commandAccess.Parameters.AddWithValue("@TxnID", _TxnID)
            dataReaderAccess = commandAccess.ExecuteReader(CommandBehavior.Default)

            Return dataReaderAccess
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            NewError(_tableNameDB, "GetTableRecordFromDatabaseByTxnIDAccess", ex.Message, "")
            Return dataReaderAccess
        End Try

    End Function
    ''' <summary>
    ''' TxnID lookup over SqlClient, used for both SQL Server and Azure.
    ''' </summary>
    Private Function GetTableRecordFromDatabaseByTxnIDSql(ByVal _tableNameDB As String, ByVal _TxnID As String)
        Try

            dataReaderSql = Nothing
            Dim QueryString As String = "SELECT * FROM " & _tableNameDB & " WHERE TxnID=@TxnID"
            commandSQL = New SqlCommand(QueryString, oConnSQL)
            commandSQL.Parameters.AddWithValue("@TxnID", _TxnID)
            ' Throws, and so yields Nothing, if oConnSQL is not open or still has an open reader.
            dataReaderSql = commandSQL.ExecuteReader(CommandBehavior.Default)

            Return dataReaderSql
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            NewError(_tableNameDB, "GetTableRecordFromDatabaseByTxnIDSql", ex.Message, "")
            Return dataReaderSql
        End Try
    End Function
    ''' <summary>
    ''' TxnID lookup over the MySQL connection, mirroring the SqlClient query text.
    ''' </summary>
    Private Function GetTableRecordFromDatabaseByTxnIDMySql(ByVal _tableNameDB As String, ByVal _TxnID As String)
        Try

            dataReaderMySql = Nothing

            Dim QueryString As String = "SELECT * FROM " & _tableNameDB & " WHERE TxnID=@TxnID"
            commandMySQL = New MySqlCommand(QueryString, oConnMySQL)
            commandMySQL.Parameters.AddWithValue("@TxnID", _TxnID)
            dataReaderMySql = commandMySQL.ExecuteReader(CommandBehavior.Default)

            Return dataReaderMySql
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            NewError(_tableNameDB, "GetTableRecordFromDatabaseByTxnIDMySql", ex.Message, "")
            Return dataReaderMySql
        End Try
    End Function
    ''' <summary>
    ''' TxnID lookup for Oracle using a colon-prefixed bind variable.
    ''' </summary>
    Private Function GetTableRecordFromDatabaseByTxnIDOracle(ByVal _tableNameDB As String, ByVal _TxnID As String)
        Try

            dataReaderOracle = Nothing

            Dim QueryString As String = "SELECT * FROM " & _tableNameDB & " WHERE TxnID=:TxnID"
            commandOracle = New OracleCommand(QueryString, oConnOracle)
            commandOracle.Parameters.Add(New OracleParameter("TxnID", _TxnID))
            dataReaderOracle = commandOracle.ExecuteReader(CommandBehavior.Default)

            Return dataReaderOracle
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            NewError(_tableNameDB, "GetTableRecordFromDatabaseByTxnIDOracle", ex.Message, "")
            Return dataReaderOracle
        End Try
    End Function

    ''' <summary>
    ''' Returns a reader over every row of the named table for the configured engine. There is no
    ''' filter and no ORDER BY, so row order is whatever the engine produces.
    ''' </summary>
    Public Function GetDataRecordsByTableName(ByVal _tableNameDB As String)
        Try

            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    Return GetDataRecordsByTableNameAccess(_tableNameDB)
                Case DatabaseType.SQLSERVER
                    Return GetDataRecordsByTableNameSql(_tableNameDB)
                Case DatabaseType.Azure
                    Return GetDataRecordsByTableNameSql(_tableNameDB)
                Case DatabaseType.MYSQL
                    Return GetDataRecordsByTableNameMySql(_tableNameDB)
                Case DatabaseType.ORACLE
                    Return GetDataRecordsByTableNameOracle(_tableNameDB)
                Case Else
            End Select
            Return Nothing
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: GetDataRecordsByTableName", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableName", ex.Message, "")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Unlike the lookups, this declares SqlDataReader as its return type, but the dispatcher still
    ''' passes it on as an Object.
    ''' </summary>
    Private Function GetDataRecordsByTableNameSql(ByVal _tableNameDB As String) As SqlDataReader
        Try
            Dim _table As String = ""

            dataReaderSql = Nothing
            ' These three names are wrapped in square brackets so they are read as identifiers
            ' rather than keywords. For example, "check" becomes SELECT * FROM [check], while any
            ' other name, such as "customer", goes in unbracketed.
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                _table = "[" + _tableNameDB + "]"
            Else
                _table = _tableNameDB
            End If

            Dim QueryString As String = "SELECT * FROM " & _table
            commandSQL = New SqlCommand(QueryString, oConnSQL)
            ' The parameterless ExecuteReader behaves the same as the CommandBehavior.Default used
            ' by the lookups.
            dataReaderSql = commandSQL.ExecuteReader
            Return dataReaderSql
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & ex.Message, gMyName, False)
            ' Unlike the lookups, the error is recorded under "ModuleDLL", while the log line
            ' still carries the table name.
            NewError("ModuleDLL", "GetDataRecordsByTableNameSql", ex.Message, "")
            Return dataReaderSql
        End Try
    End Function
    ''' <summary>
    ''' Access whole-table reader. Access also accepts square brackets around identifiers, so it
    ''' applies the same quoting rule as SQL Server.
    ''' </summary>
    Private Function GetDataRecordsByTableNameAccess(ByVal _tableNameDB As String) As OleDbDataReader
        Try
            Dim _table As String = ""

            dataReaderAccess = Nothing
            ' Same three-name bracket rule, for example "transaction" becomes SELECT * FROM
            ' [transaction].
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                _table = "[" + _tableNameDB + "]"
            Else
                _table = _tableNameDB
            End If

            Dim QueryString As String = "SELECT * FROM " & _table
            commandAccess = New OleDbCommand(QueryString, oConnAccess)
            dataReaderAccess = commandAccess.ExecuteReader
            Return dataReaderAccess
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableNameAccess", ex.Message, "")
            Return dataReaderAccess
        End Try
    End Function
    ''' <summary>
    ''' Oracle whole-table reader. It uses no identifier quoting and instead renames one table.
    ''' </summary>
    Private Function GetDataRecordsByTableNameOracle(ByVal _tableNameDB As String) As OracleDataReader
        Try
            Dim _table As String = ""

            dataReaderOracle = Nothing
            ' Only "check" is changed, mapped to the table checks, giving SELECT * FROM checks.
            ' "transaction" and "currency" pass through unchanged, so the Oracle schema must
            ' accept those names as written.
            If _tableNameDB = "check" Then
                _table = "checks"
            Else
                _table = _tableNameDB
            End If

            Dim QueryString As String = "SELECT * FROM " & _table
            commandOracle = New OracleCommand(QueryString, oConnOracle)
            dataReaderOracle = commandOracle.ExecuteReader
            Return dataReaderOracle
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableNameOracle", ex.Message, "")
            Return dataReaderOracle
        End Try
    End Function
    ''' <summary>
    ''' MySQL whole-table reader, which quotes with backticks instead of brackets.
    ''' </summary>
    Private Function GetDataRecordsByTableNameMySql(ByVal _tableNameDB As String) As MySqlDataReader
        Try
            Dim _table As String = ""

            dataReaderMySql = Nothing
            ' For example, "currency" becomes SELECT * FROM `currency`. Names outside these three
            ' are not quoted.
            If _tableNameDB = "check" Or _tableNameDB = "transaction" Or _tableNameDB = "currency" Then
                _table = "`" + _tableNameDB + "`"
            Else
                _table = _tableNameDB
            End If

            Dim QueryString As String = "SELECT * FROM " & _table
            commandMySQL = New MySqlCommand(QueryString, oConnMySQL)
            dataReaderMySql = commandMySQL.ExecuteReader
            Return dataReaderMySql
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ". Error: " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableNameMySql", ex.Message, "")
            Return dataReaderMySql
        End Try
    End Function
    ''' <summary>
    ''' Returns the child rows whose PARENT_IDKEY equals the given key, using the same engine
    ''' dispatch as the other public readers. Unknown engines give Nothing.
    ''' </summary>
    Public Function GetDataRecordsByTableChildName(ByVal _tableNameDB As String, ByVal _PARENT_IDKEY As String)
        Try

            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    Return GetDataRecordsByTableChildNameAccess(_tableNameDB, _PARENT_IDKEY)
                Case DatabaseType.SQLSERVER
                    Return GetDataRecordsByTableChildNameSql(_tableNameDB, _PARENT_IDKEY)
                Case DatabaseType.Azure
                    Return GetDataRecordsByTableChildNameSql(_tableNameDB, _PARENT_IDKEY)
                Case DatabaseType.MYSQL
                    Return GetDataRecordsByTableChildNameMySql(_tableNameDB, _PARENT_IDKEY)
                Case DatabaseType.ORACLE
                    Return GetDataRecordsByTableChildNameOracle(_tableNameDB, _PARENT_IDKEY)
                Case Else


            End Select
            Return Nothing

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: GetDataRecordsByTableChildName", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableChildName", ex.Message, "")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' SqlClient child reader for SQL Server and Azure.
    ''' </summary>
    Private Function GetDataRecordsByTableChildNameSql(ByVal _tableNameDB As String, ByVal _PARENT_IDKEY As String) As SqlDataReader
        Try

            dataReaderSql = Nothing
            ' No quoting is applied to the table name here, unlike the whole-table readers, so
            ' _tableNameDB must already be usable exactly as written.
            Dim QueryString As String = "SELECT * FROM " & _tableNameDB & " WHERE PARENT_IDKEY=@PARENT_IDKEY"
            commandSQL = New SqlCommand(QueryString, oConnSQL)
            commandSQL.Parameters.AddWithValue("@PARENT_IDKEY", _PARENT_IDKEY)
            dataReaderSql = commandSQL.ExecuteReader

            Return dataReaderSql

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableChildNameSql", ex.Message, "")
            Return dataReaderSql
        End Try
    End Function
    ''' <summary>
    ''' MySQL child reader with the same @-named parameter as the SqlClient one.
    ''' </summary>
    Private Function GetDataRecordsByTableChildNameMySql(ByVal _tableNameDB As String, ByVal _PARENT_IDKEY As String) As MySqlDataReader
        Try

            dataReaderMySql = Nothing
            Dim QueryString As String = "SELECT * FROM " & _tableNameDB & " WHERE PARENT_IDKEY=@PARENT_IDKEY"
            commandMySQL = New MySqlCommand(QueryString, oConnMySQL)
            commandMySQL.Parameters.AddWithValue("@PARENT_IDKEY", _PARENT_IDKEY)
            dataReaderMySql = commandMySQL.ExecuteReader()

            Return dataReaderMySql
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableChildNameMySql", ex.Message, "")
            Return dataReaderMySql
        End Try
    End Function
    ''' <summary>
    ''' Access child reader.
    ''' </summary>
    Private Function GetDataRecordsByTableChildNameAccess(ByVal _tableNameDB As String, ByVal _PARENT_IDKEY As String) As OleDbDataReader
        Try

            dataReaderAccess = Nothing
            Dim QueryString As String = "SELECT * FROM " & _tableNameDB & " WHERE PARENT_IDKEY=@PARENT_IDKEY"
            commandAccess = New OleDbCommand(QueryString, oConnAccess)
            ' Bound by position, since OleDb ignores the parameter name.
            commandAccess.Parameters.AddWithValue("@PARENT_IDKEY", _PARENT_IDKEY)
            dataReaderAccess = commandAccess.ExecuteReader


            Return dataReaderAccess

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableChildNameAccess", ex.Message, "")
            Return dataReaderAccess
        End Try
    End Function

    ''' <summary>
    ''' Oracle child reader using the :PARENT_IDKEY bind variable.
    ''' </summary>
    Private Function GetDataRecordsByTableChildNameOracle(ByVal _tableNameDB As String, ByVal _PARENT_IDKEY As String) As OracleDataReader
        Try

            dataReaderOracle = Nothing
            Dim QueryString As String = "SELECT * FROM " & _tableNameDB & " WHERE PARENT_IDKEY=:PARENT_IDKEY"
            commandOracle = New OracleCommand(QueryString, oConnOracle)
            ' The parameter name omits the colon that appears in the query text.
            commandOracle.Parameters.Add(New OracleParameter("PARENT_IDKEY", _PARENT_IDKEY))
            dataReaderOracle = commandOracle.ExecuteReader

            Return dataReaderOracle

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableChildNameOracle", ex.Message, "")
            Return dataReaderOracle
        End Try
    End Function
#End Region

#Region "group"
    ''' <summary>
    ''' Returns rows whose GroupPARENT_IDKEY equals the given key, choosing the engine function from
    ''' gDatabaseSchema.DbType. Azure shares the SqlClient path, and any other engine value returns
    ''' Nothing.
    ''' </summary>
    Public Function GetDataRecordsByTableChildNameGroupPARENT(ByVal _tableNameDB As String, ByVal _GroupPARENT_IDKEY As String)
        Try

            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    Return GetDataRecordsByTableChildNameGroupPARENTAccess(_tableNameDB, _GroupPARENT_IDKEY)
                Case DatabaseType.SQLSERVER
                    Return GetDataRecordsByTableChildNameGroupPARENTSql(_tableNameDB, _GroupPARENT_IDKEY)
                Case DatabaseType.Azure
                    Return GetDataRecordsByTableChildNameGroupPARENTSql(_tableNameDB, _GroupPARENT_IDKEY)
                Case DatabaseType.MYSQL
                    Return GetDataRecordsByTableChildNameGroupPARENTMySql(_tableNameDB, _GroupPARENT_IDKEY)
                Case DatabaseType.ORACLE
                    Return GetDataRecordsByTableChildNameGroupPARENTOracle(_tableNameDB, _GroupPARENT_IDKEY)
                Case Else


            End Select
            Return Nothing

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: GetDataRecordsByTableChildNameGroupPARENT", gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableChildNameGroupPARENT", ex.Message, "")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' SqlClient group reader. It shares dataReaderSql and commandSQL with every other SqlClient
    ''' function, so calling it replaces the stored reference from the previous call.
    ''' </summary>
    Private Function GetDataRecordsByTableChildNameGroupPARENTSql(ByVal _tableNameDB As String, ByVal _GroupPARENT_IDKEY As String) As SqlDataReader
        Try

            dataReaderSql = Nothing
            ' The filter column is GroupPARENT_IDKEY rather than PARENT_IDKEY, so it selects rows
            ' tied to a group parent instead of a direct parent.
            Dim QueryString As String = "SELECT * FROM " & _tableNameDB & " WHERE GroupPARENT_IDKEY=@GroupPARENT_IDKEY"
            commandSQL = New SqlCommand(QueryString, oConnSQL)
            commandSQL.Parameters.AddWithValue("@GroupPARENT_IDKEY", _GroupPARENT_IDKEY)
            dataReaderSql = commandSQL.ExecuteReader(CommandBehavior.Default)

            Return dataReaderSql

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableChildNameGroupPARENTSql", ex.Message, "")
            Return dataReaderSql
        End Try
    End Function
    ''' <summary>
    ''' MySQL group reader, which mirrors the SqlClient query and parameter name.
    ''' </summary>
    Private Function GetDataRecordsByTableChildNameGroupPARENTMySql(ByVal _tableNameDB As String, ByVal _GroupPARENT_IDKEY As String) As MySqlDataReader
        Try

            dataReaderMySql = Nothing
            Dim QueryString As String = "SELECT * FROM " & _tableNameDB & " WHERE GroupPARENT_IDKEY=@GroupPARENT_IDKEY"
            commandMySQL = New MySqlCommand(QueryString, oConnMySQL)
            commandMySQL.Parameters.AddWithValue("@GroupPARENT_IDKEY", _GroupPARENT_IDKEY)
            ' Failure here, for example from an unclosed earlier reader on oConnMySQL, is logged
            ' and yields Nothing.
            dataReaderMySql = commandMySQL.ExecuteReader(CommandBehavior.Default)

            Return dataReaderMySql
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetDataRecordsByTableChildNameGroupPARENTMySql", ex.Message, "")
            Return dataReaderMySql
        End Try
    End Function
#End Region

End Module
