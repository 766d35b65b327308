Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports Enumerations

Partial Public Class QcDatabase

    ''' <summary>
    ''' Each of the five per-engine wrappers only fixes the DatabaseType and passes its other
    ''' arguments through unchanged; Azure uses the same SqlClient path as SQL Server.
    ''' </summary>
    Private Sub CreateTablesForSQL(overwriteTable As Boolean, _openConnection As Boolean, _tableNameDBToCreate As String, _connectionString As String)
        CreateTablesFor(DatabaseType.SQLServer, overwriteTable, _openConnection, _tableNameDBToCreate, _connectionString)
    End Sub

    Private Sub CreateTablesForAzure(overwriteTable As Boolean, _openConnection As Boolean, _tableNameDBToCreate As String, _connectionString As String)
        CreateTablesFor(DatabaseType.Azure, overwriteTable, _openConnection, _tableNameDBToCreate, _connectionString)
    End Sub

    Private Sub CreateTablesForMySQL(overwriteTable As Boolean, _openConnection As Boolean, _tableNameDBToCreate As String, _connectionString As String)
        CreateTablesFor(DatabaseType.MySQL, overwriteTable, _openConnection, _tableNameDBToCreate, _connectionString)
    End Sub

    Private Sub CreateTablesForOracle(overwriteTable As Boolean, _openConnection As Boolean, _tableNameDBToCreate As String, _connectionString As String)
        CreateTablesFor(DatabaseType.Oracle, overwriteTable, _openConnection, _tableNameDBToCreate, _connectionString)
    End Sub

    Private Sub CreateTablesForAccess(overwriteTable As Boolean, _openConnection As Boolean, _tableNameDBToCreate As String, _connectionString As String)
        CreateTablesFor(DatabaseType.Access, overwriteTable, _openConnection, _tableNameDBToCreate, _connectionString)
    End Sub

    ''' <summary>
    ''' Creates every table of the catalogue, or only the one named, dropping it first when
    ''' overwriteTable is set (otherwise a table that exists is kept with its rows). With
    ''' _openConnection the connection is opened from _connectionString; without it, from the
    ''' connection string and database name stored by CreateDatabase or AddTablesToDatabase.
    ''' Failures are logged, not thrown.
    ''' </summary>
    Private Sub CreateTablesFor(_databaseType As DatabaseType, overwriteTable As Boolean, _openConnection As Boolean, _tableNameDBToCreate As String, _connectionString As String)
        ' Typed Object so one variable can hold any provider's connection, and Open and Close bind
        ' at run time. It is declared outside the Try so the Finally can close it whichever step
        ' failed.
        Dim connection As Object = Nothing
        Try
            Dim tables As New List(Of QBTable)
            ' An empty name selects the whole catalogue. A name missing from the list is logged
            ' and the method returns before any connection is made, so the Finally finds
            ' connection still Nothing and closes nothing.
            If _tableNameDBToCreate = "" Then
                tables.AddRange(QBTableList.GetTableList)
            ElseIf QBTableList.GetTableByTableNameDB(_tableNameDBToCreate) IsNot Nothing Then
                tables.Add(QBTableList.GetTableByTableNameDB(_tableNameDBToCreate))
            Else
                Globals_SDKDB.gLog.LogEntry(Globals_SDKDB.gError, "CreateTable: the table " & _tableNameDBToCreate & " is not in the table list.", "SDKDatabase", False)
                Exit Sub
            End If

            ' With _openConnection the caller's string is used exactly as given. Otherwise the
            ' stored string is used, and for SQL Server, Azure and MySQL its database is replaced
            ' by mDatabaseName when one is stored. Oracle and Access always take the string
            ' unchanged.
            Dim connectionString As String = If(_openConnection, _connectionString, mConnectionString)
            Select Case _databaseType
                Case DatabaseType.SQLServer, DatabaseType.Azure
                    If Not _openConnection And mDatabaseName <> "" Then
                        ' The builder parses and rebuilds the string. For example,
                        ' "Server=s;Initial Catalog=master" with mDatabaseName "qb" becomes a
                        ' string with Initial Catalog=qb. A string the builder cannot parse throws
                        ' here, and the outer Catch logs it.
                        connectionString = New SqlConnectionStringBuilder(connectionString) With {.InitialCatalog = mDatabaseName}.ConnectionString
                    End If
                    connection = New SqlConnection(connectionString)
                Case DatabaseType.MySQL
                    If Not _openConnection And mDatabaseName <> "" Then
                        connectionString = New MySqlConnectionStringBuilder(connectionString) With {.Database = mDatabaseName}.ConnectionString
                    End If
                    connection = New MySqlConnection(connectionString)
                Case DatabaseType.Oracle
                    connection = New OracleConnection(connectionString)
                Case DatabaseType.Access
                    connection = New OleDbConnection(connectionString)
            End Select
            ' If _databaseType matched no Case above, connection is still Nothing and this call
            ' throws; the outer Catch logs it under the engine's name.
            connection.Open()

            For Each table As QBTable In tables
                ' Each table has its own Try, so a failure on one table is logged and the loop
                ' goes on to the next.
                Try
                    Dim tableName As String = QuoteName(_databaseType, TableNameFor(_databaseType, table.TableNameDB))
                    Dim exists As Boolean = True
                    Try
                        ' The probe asks for no rows, so it succeeds only when the table can be
                        ' read. Any error at all, not only a missing table, counts as absent; if
                        ' the table does exist, the CREATE below then fails and is logged by the
                        ' inner Catch.
                        RunSQL(_databaseType, connection, "SELECT * FROM " & tableName & " WHERE 1=0")
                    Catch
                        exists = False
                    End Try
                    If exists And overwriteTable Then
                        ' Dropping clears exists, so the create branch below rebuilds the table
                        ' empty.
                        RunSQL(_databaseType, connection, "DROP TABLE " & tableName)
                        exists = False
                    End If
                    If Not exists Then
                        Dim columns As New List(Of String)
                        For Each column In table.Columns
                            ' Each column becomes a quoted engine name plus an engine type. For
                            ' example, on MySQL a column "Desc" whose type falls to the
                            ' long-string kind becomes `Description` TEXT.
                            columns.Add(QuoteName(_databaseType, ColumnNameFor(_databaseType, column.Name)) & " " & ColumnType(_databaseType, column.DataType))
                        Next
                        RunSQL(_databaseType, connection, "CREATE TABLE " & tableName & " (" & String.Join(", ", columns) & ")")
                    End If
                Catch ex As Exception
                    Globals_SDKDB.gLog.LogEntry(Globals_SDKDB.gError, "Error description: CreateTable " & table.TableNameDB & ". " & ex.Message, "SDKDatabase", False)
                End Try
            Next
            ' Logged once the loop ends, even when some tables failed, because per-table failures
            ' are only logged.
            Globals_SDKDB.gLog.LogEntry(Globals_SDKDB.gInfo, "Tables were created: " & If(_tableNameDBToCreate = "", "all", _tableNameDBToCreate), "SDKDatabase", False)
        Catch ex As Exception
            Globals_SDKDB.gLog.LogEntry(Globals_SDKDB.gError, "Error description: CreateTablesFor " & _databaseType.ToString() & ". " & ex.Message, "SDKDatabase", False)
        Finally
            ' Runs on success and after any caught failure, as long as a connection object was
            ' created.
            If connection IsNot Nothing Then connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Case Else covers SQL Server and Azure. An exception from ExecuteNonQuery propagates to the
    ''' caller before Dispose runs; the existence probe in CreateTablesFor relies on that exception
    ''' to mean the table is absent.
    ''' </summary>
    Private Sub RunSQL(_databaseType As DatabaseType, connection As Object, sql As String)
        Dim command As Object
        Select Case _databaseType
            Case DatabaseType.MySQL
                command = New MySqlCommand(sql, connection)
            Case DatabaseType.Oracle
                command = New OracleCommand(sql, connection)
            Case DatabaseType.Access
                command = New OleDbCommand(sql, connection)
            Case Else
                command = New SqlCommand(sql, connection)
        End Select
        command.ExecuteNonQuery()
        command.Dispose()
    End Sub

    ' Oracle names the check table "checks", as the Oracle code of SDKQBConnection does.
    Private Function TableNameFor(_databaseType As DatabaseType, _tableNameDB As String) As String
        ' For example, on Oracle "check" becomes "checks"; every other name, and "check" on the
        ' other engines, is returned as given.
        If _databaseType = DatabaseType.Oracle And _tableNameDB = "check" Then Return "checks"
        Return _tableNameDB
    End Function

    ' The column lists hold the names that Access and SQL Server write; MySQL and Oracle write
    ' Desc as Description, and Oracle writes Initial as Initials.
    Private Function ColumnNameFor(_databaseType As DatabaseType, _columnName As String) As String
        ' For example, "Desc" becomes "Description" on MySQL and Oracle but stays "Desc" on Access
        ' and SQL Server, where QuoteName's brackets let it be used as written.
        If (_databaseType = DatabaseType.MySQL Or _databaseType = DatabaseType.Oracle) And _columnName = "Desc" Then Return "Description"
        If _databaseType = DatabaseType.Oracle And _columnName = "Initial" Then Return "Initials"
        Return _columnName
    End Function

    ''' <summary>
    ''' MySQL takes backticks, and SQL Server, Azure and Access take square brackets. Oracle names
    ''' are left unquoted, so Oracle folds them to upper case; this is why the renames above are
    ''' needed there.
    ''' </summary>
    Private Function QuoteName(_databaseType As DatabaseType, _name As String) As String
        Select Case _databaseType
            Case DatabaseType.MySQL
                Return "`" & _name & "`"
            Case DatabaseType.Oracle
                Return _name
            Case Else
                Return "[" & _name & "]"
        End Select
    End Function

    ''' <summary>
    ''' The one type map (as GetDatabaseDataTypeByQBDataType in SDKQBConnection: amounts decimal(15,5),
    ''' booleans bit, dates datetime, integers int, strings varchar(255)) in each engine's words.
    ''' MySQL keeps booleans as TINYINT(1), which reads back as Boolean, and holds the long strings as
    ''' TEXT, so the wide tables stay under the row-size limit; ids stay VARCHAR(255).
    ''' </summary>
    Private Function ColumnType(_databaseType As DatabaseType, _qbDataType As qbColumnsDataType) As String
        ' Maps the type to an index into each engine's six-entry array: 0 numeric, 1 boolean, 2
        ' date, 3 integer, 4 id, 5 long string. Any type not listed falls to 5. For example,
        ' Boolean gives 1, which is TINYINT(1) on MySQL and NUMBER(1) on Oracle.
        Dim kind As Integer
        Select Case _qbDataType
            Case qbColumnsDataType.Amount, qbColumnsDataType.LONGTYPE, qbColumnsDataType.FLOATTYPE, qbColumnsDataType.PERCENTTYPE
                kind = 0
            Case qbColumnsDataType.Boolean
                kind = 1
            Case qbColumnsDataType.DATETYPE, qbColumnsDataType.DateTimeType
                kind = 2
            Case qbColumnsDataType.INTTYPE
                kind = 3
            Case qbColumnsDataType.IDTYPE, qbColumnsDataType.Identifier, qbColumnsDataType.GuidType
                kind = 4
            Case Else
                kind = 5
        End Select
        Select Case _databaseType
            Case DatabaseType.MySQL
                Return {"DECIMAL(15,5)", "TINYINT(1)", "DATETIME", "INT", "VARCHAR(255)", "TEXT"}(kind)
            Case DatabaseType.Oracle
                ' Oracle and Access give ids and long strings the same 255-character type; only
                ' MySQL separates them, using TEXT.
                Return {"NUMBER(15,5)", "NUMBER(1)", "DATE", "NUMBER(10)", "VARCHAR2(255)", "VARCHAR2(255)"}(kind)
            Case DatabaseType.Access
                Return {"DECIMAL(15,5)", "BIT", "DATETIME", "INTEGER", "TEXT(255)", "TEXT(255)"}(kind)
            Case Else
                Return {"decimal(15,5)", "bit", "datetime", "int", "varchar(255)", "varchar(255)"}(kind)
        End Select
    End Function

End Class
