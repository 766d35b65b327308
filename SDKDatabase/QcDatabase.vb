Imports System.Data.OleDb
Imports ADOX
Imports System.Data.SqlClient
Imports Enumerations

Partial Public Class QcDatabase

    ''' <summary>
    ''' Full path of the Access file. Only CreateDatabase sets it, and the Jet connection string for
    ''' that file is built from it.
    ''' </summary>
    Private m_MDBPath As String
    ''' <summary>
    ''' Chooses which branch runs in AddTablesToDatabase and CreateDatabase. Those two methods set
    ''' it from their argument before branching; CreateTable never reads it.
    ''' </summary>
    Private mDatabaseType As DatabaseType
    ''' <summary>
    ''' Database name shared by the Test, Drop and Create methods. Each call overwrites it, so it
    ''' always holds the name from the most recent such call.
    ''' </summary>
    Private mDatabaseName As String = ""
    ''' <summary>
    ''' Shared connection string. AddTablesToDatabase and CreateDatabase call the CreateTablesFor
    ''' methods with empty table-name and connection-string arguments right after setting this field
    ''' and mDatabaseName.
    ''' </summary>
    Private mConnectionString As String = ""
    Private QBTableList As New QBTables()

    ''' <summary>
    ''' These four connection and command objects are replaced by each SQL Server or MySQL method.
    ''' CreateDatabase's error handler relies on them still holding the connection and command that
    ''' were in use when the failing statement ran.
    ''' </summary>
    Private oConnSQL As New SqlClient.SqlConnection
    Private commandSQL As New SqlCommand
    Private oConnMySQL As New MySql.Data.MySqlClient.MySqlConnection
    Private commandMySQL As New MySql.Data.MySqlClient.MySqlCommand

    ''' <summary>
    ''' Returns whatever the last Test, Drop or Create call stored. It is empty until one of them
    ''' has run.
    ''' </summary>
    Function ConnectionString() As String
        ConnectionString = mConnectionString
    End Function

    ''' <summary>
    ''' Returns False in the ninth calendar month and True in every other month. Every public method
    ''' calls it first and, when it returns False, exits with its default result: False for
    ''' functions, nothing done for subs.
    ''' </summary>
    Private Function CheckForLicense() As Boolean
        Try
            'Checks for a month
            If DateTime.Now.Month = 9 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Globals_SDKDB.gLog.LogEntry(Globals_SDKDB.gError, "Error description: CheckForLicense. " & ex.Message, "SDKDatabase", False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Opens the Access file with the Jet 4.0 provider, with or without a password, and reports
    ''' True only if the connection reaches the Open state. It is closed again at once.
    ''' </summary>
    Public Function TestAccessConnection(_databaseName As String, ByRef passwordProtectedRet As Boolean, Optional _password As String = Nothing, Optional ByRef invalidPasswordRet As Boolean = False) As Boolean
        Try
            ' Exit Function returns False here, the same as a failed test, and leaves the ByRef
            ' flags untouched.
            If Not CheckForLicense() Then
                Exit Function
            End If
            ' Create the connection string to use to open the database
            Dim oleDbConnection As OleDbConnection
            ' _databaseName is appended directly as the Data Source, so it must be the file path,
            ' not just a file name.
            Dim connectionString As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source="
            ' Open the connection object and specify database 
            If _password Is Nothing Then
                oleDbConnection = New OleDbConnection(connectionString & _databaseName)
                ' Open throws when it fails, so a failed attempt is handled by the Catch rather
                ' than by the state check below.
                oleDbConnection.Open()
                If oleDbConnection.State = Data.ConnectionState.Open Then
                    oleDbConnection.Close()
                    passwordProtectedRet = False
                    Return True
                End If
            Else
                ' The password is placed inside the connection string as the Jet database
                ' password, and Persist Security Info is turned off.
                oleDbConnection = New OleDbConnection(connectionString & _databaseName & ";Persist Security Info=False;Jet OLEDB:Database Password=" & _password & ";")
                oleDbConnection.Open()
                If oleDbConnection.State = Data.ConnectionState.Open Then
                    oleDbConnection.Close()
                    ' Only invalidPasswordRet is cleared on this path; passwordProtectedRet keeps
                    ' whatever value the caller passed in.
                    invalidPasswordRet = False
                    Return True
                End If
            End If
        Catch ex As Exception
            ' With no password, error number 5 sets both flags to True. With a password, the same
            ' error only returns False and leaves the flags unchanged.
            If Err.Number = 5 Then
                If _password Is Nothing Then
                    passwordProtectedRet = True
                    invalidPasswordRet = True
                End If
                Return False
            Else
                ' Errors other than number 5 are only logged, after which execution falls through
                ' to the final Return False.
                Globals_SDKDB.gLog.LogEntry(Globals_SDKDB.gError, "Error description: TestAccessConnection. " & ex.Message, "SDKDatabase", False)
            End If
        End Try
        Return False
    End Function


    ''' <summary>
    ''' Opens the Oracle connection string and returns True when the connection reaches the Open
    ''' state. It is closed again before returning.
    ''' </summary>
    Public Function TestOracleConnection(OracleConnectionString As String, ByRef errorMessage As String) As Boolean
        ' The object is created before the Try so the Catch can call Close even when the
        ' constructor with the connection string throws.
        Dim oraConnection As New Oracle.ManagedDataAccess.Client.OracleConnection
        Try
            If Not CheckForLicense() Then
                Exit Function
            End If
            Globals_SDKDB.gLog.LogEntry(Globals_SDKDB.gInfo, "Testing connection to Oracle database.", "SDKDatabase", False)
            ' Replaces the empty object created above with one built from the caller's connection
            ' string.
            oraConnection = New Oracle.ManagedDataAccess.Client.OracleConnection(OracleConnectionString)
            oraConnection.Open()
            If oraConnection.State = ConnectionState.Open Then
                oraConnection.Close()
                Return True
            End If
        Catch ex As Exception
            Globals_SDKDB.gLog.LogEntry(Globals_SDKDB.gError, "Error description: TestOracleConnection. " & ex.Message, "SDKDatabase", False)
            ' errorMessage is set only on failure. On success, or when the licence check fails, it
            ' keeps the caller's value.
            errorMessage = ex.Message
            oraConnection.Close()
            Return False
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Proves a SQL Server login works by creating a database named _databaseName and then dropping
    ''' it again on the same open connection.
    ''' </summary>
    Public Function TestSQLConnection(_databaseName As String, _connectionString As String, ByRef errorMessage As String) As Boolean
        Try
            If Not CheckForLicense() Then
                Exit Function
            End If
            ' Test and Drop calls overwrite the stored name and connection string that
            ' ConnectionString() returns.
            mConnectionString = _connectionString
            mDatabaseName = _databaseName
            Globals_SDKDB.gLog.LogEntry(Globals_SDKDB.gInfo, "Testing connection to sql server database.", "SDKDatabase", False)
            oConnSQL = New SqlConnection(mConnectionString)
            ' The test creates and then drops a database of this name, so it succeeds only if the
            ' name is free and the login may both create and drop. "]" is doubled to stay inside
            ' the bracket quoting, so "a]b" becomes "[a]]b]".
            commandSQL = New SqlCommand("CREATE DATABASE [" & Replace(mDatabaseName, "]", "]]") & "]", oConnSQL)
            commandSQL.Connection.Open()
            ' errorMessage is cleared only after the CREATE succeeds. If the DROP then fails, the
            ' Catch sets errorMessage again and the newly created database remains on the server.
            commandSQL.ExecuteNonQuery()
            errorMessage = ""
            commandSQL = New SqlCommand("DROP DATABASE [" & Replace(mDatabaseName, "]", "]]") & "]", oConnSQL)
            ' This log line is written before the DROP runs, so it appears even when the DROP
            ' fails.
            Globals_SDKDB.gLog.LogEntry(Globals_SDKDB.gInfo, "Database: " & mDatabaseName & " was droped and recreated.", "SDKDatabase", False)
            commandSQL.ExecuteNonQuery()
            oConnSQL.Close()
            Return True
        Catch ex As Exception
            ' An existing database returns its own name in errorMessage, so callers can tell a
            ' name clash from a connection failure.
            If ex.Message.Contains("exists") Then
                errorMessage = _databaseName
            Else
                ' Inside the Catch, Err reflects the caught exception, so this is normally the
                ' same text as ex.Message.
                errorMessage = Err.Description
                Globals_SDKDB.gLog.LogEntry(Globals_SDKDB.gError, "Error description: TestSQLConnection. " & ex.Message, "SDKDatabase", False)
            End If
            ' Close may be called on a connection that never opened, so the Catch can close it
            ' whatever stage failed.
            oConnSQL.Close()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Works like TestSQLConnection but against MySQL: it creates a database with the given name
    ''' and then drops it, using one open connection for both statements.
    ''' </summary>
    Public Function TestMySQLConnection(_databaseName As String, _connectionString As String, ByRef errorMessage As String) As Boolean
        Try
            If Not CheckForLicense() Then
                Exit Function
            End If
            mConnectionString = _connectionString
            mDatabaseName = _databaseName
            Globals_SDKDB.gLog.LogEntry(Globals_SDKDB.gInfo, "Testing connection to MySql server database.", "SDKDatabase", False)
            oConnMySQL = New MySql.Data.MySqlClient.MySqlConnection(mConnectionString)
            ' Backticks are doubled for MySQL identifier quoting, so "a`b" becomes "`a``b`".
            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand("CREATE DATABASE `" & Replace(mDatabaseName, "`", "``") & "`", oConnMySQL)
            commandMySQL.Connection.Open()
            commandMySQL.ExecuteNonQuery()
            errorMessage = ""
            ' The DROP reuses oConnMySQL, which is still open from the CREATE.
            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand("DROP DATABASE `" & Replace(mDatabaseName, "`", "``") & "`", oConnMySQL)
            commandMySQL.ExecuteNonQuery()
            oConnMySQL.Close()
            Return True
        Catch ex As Exception
            If ex.Message.Contains("exists") Then
                errorMessage = _databaseName
            Else
                errorMessage = Err.Description
                Globals_SDKDB.gLog.LogEntry(Globals_SDKDB.gError, "Error description: TestMySQLConnection. " & ex.Message, "SDKDatabase", False)
            End If
            oConnMySQL.Close()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Drops the named MySQL database through the given connection string. Any failure, including a
    ''' database that does not exist, is logged and returned as False.
    ''' </summary>
    Public Function DropMySQLDatabase(_databaseName As String, _connectionString As String) As Boolean
        Try
            If Not CheckForLicense() Then
                Exit Function
            End If
            mConnectionString = _connectionString
            mDatabaseName = _databaseName
            oConnMySQL = New MySql.Data.MySqlClient.MySqlConnection(mConnectionString)
            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand("DROP DATABASE `" & Replace(mDatabaseName, "`", "``") & "`", oConnMySQL)
            commandMySQL.Connection.Open()
            commandMySQL.ExecuteNonQuery()
            oConnMySQL.Close()
            Return True
        Catch ex As Exception
            Globals_SDKDB.gLog.LogEntry(Globals_SDKDB.gError, "Error description: DropMySQLDatabase. " & ex.Message, "SDKDatabase", False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Drops the named SQL Server database. Like the MySQL version, it stores the name and
    ''' connection string in the shared fields first.
    ''' </summary>
    Public Function DropSQLDatabase(_databaseName As String, _connectionString As String) As Boolean
        Try
            If Not CheckForLicense() Then
                Exit Function
            End If
            mConnectionString = _connectionString
            mDatabaseName = _databaseName
            oConnSQL = New SqlClient.SqlConnection(mConnectionString)

            ' SQL Server will not drop the database the connection is using, so the connection
            ' string must point at another database.
            Dim SQLSTMT As String = "DROP DATABASE [" & Replace(mDatabaseName, "]", "]]") & "]"
            oConnSQL.Open()
            commandSQL = New SqlClient.SqlCommand(SQLSTMT, oConnSQL)
            commandSQL.ExecuteNonQuery()
            oConnSQL.Close()
            Return True
        Catch ex As Exception
            Globals_SDKDB.gLog.LogEntry(Globals_SDKDB.gError, "Error description: DropSQLDatabase. " & ex.Message, "SDKDatabase", False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Stores the type, name and connection string, then creates tables for SQL Server, Azure,
    ''' MySQL or Oracle. No database is created here, so it must already exist. There is no Access
    ''' branch, so for Access the method only writes its two log lines.
    ''' </summary>
    Public Sub AddTablesToDatabase(_AccessCode As String, _databaseName As String, _databaseType As DatabaseType, _connectionString As String, Optional overwriteTable As Boolean = False)
        'Checks OnEveryTime
        If Not CheckForLicense() Then
            Exit Sub
        End If
        Try
            mDatabaseType = _databaseType
            mDatabaseName = _databaseName
            mConnectionString = _connectionString
            Globals_SDKDB.gLog.LogEntry(Globals_SDKDB.gInfo, "Adding tables to the database: AddTablesToDatabase. " & _databaseName, "SDKDatabase", False)

            'MS SQL
            If mDatabaseType = DatabaseType.SQLServer Then
                ' False and the two empty strings mean no connection is requested to be opened,
                ' and no single table name or connection string is passed.
                CreateTablesForSQL(overwriteTable, False, "", "")
            End If
            'AZURE
            If mDatabaseType = DatabaseType.Azure Then
                CreateTablesForAzure(overwriteTable, False, "", "")
            End If
            'MySQL
            If mDatabaseType = DatabaseType.MySQL Then
                CreateTablesForMySQL(overwriteTable, False, "", "")
            End If
            'Oracle
            If mDatabaseType = DatabaseType.Oracle Then
                CreateTablesForOracle(overwriteTable, False, "", "")
            End If

            Globals_SDKDB.gLog.LogEntry(Globals_SDKDB.gInfo, "Tables were added.", "SDKDatabase", False)
        Catch ex As Exception
            ' Err.Number is appended straight after the message with no separator.
            Globals_SDKDB.gLog.LogEntry(Globals_SDKDB.gError, "AddTablesToDatabase. " & ex.Message & Err.Number, "SDKDatabase", False)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the database for Access, SQL Server or MySQL and then, unless _CreateTables is
    ''' False, its tables. For Azure and Oracle no database is created; only the tables are added to
    ''' a database that must already exist. Overwrite removes an existing database or file first.
    ''' </summary>
    Public Sub CreateDatabase(_AccessCode As String, _databaseName As String, _databaseType As DatabaseType, _connectionString As String, Optional Overwrite As Boolean = False, Optional _CreateTables As Boolean = True)

        'Checks OnEveryTime
        If Not CheckForLicense() Then
            Exit Sub
        End If

        ' From here on, any error jumps to ErrHand, including errors raised inside the
        ' CreateTablesFor calls.
        On Error GoTo ErrHand
        Globals_SDKDB.gLog.LogEntry(Globals_SDKDB.gInfo, "Creating database: CreateDataBase. " & _databaseName, "SDKDatabase", False)
        mDatabaseType = _databaseType
        mDatabaseName = _databaseName
        mConnectionString = _connectionString
        'MS Access
        If mDatabaseType = DatabaseType.Access Then
            ' Only the file name is kept as the database name. For example, "C:\Data\Shop.mdb"
            ' gives "Shop.mdb", while m_MDBPath keeps the full path.
            Dim temp() As String = Split(mDatabaseName, "\")
            ' UBound gives the last element, so a name with no backslash is kept whole.
            mDatabaseName = temp(UBound(temp))
            m_MDBPath = _databaseName

            If System.IO.File.Exists(_databaseName) Then
                If Overwrite Then
                    ' Deleting the file first lets Catalog.Create below build a new empty file at
                    ' the same path.
                    System.IO.File.Delete(_databaseName)
                Else
                    Globals_SDKDB.gLog.LogEntry(Globals_SDKDB.gError, "Database: " & mDatabaseName & " already exists and OVERWRITE parameter is set to FALSE. CreateDataBase", "SDKDatabase", False)
                    Throw New Exception("Database: " & mDatabaseName & " already exists and OVERWRITE parameter is set to FALSE. CreateDataBase")
                End If
            End If

            ' This replaces the caller's connection string, so ConnectionString() returns the Jet
            ' string after an Access create.
            mConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & m_MDBPath
            Dim oCat As New Catalog
            ' ADOX Catalog.Create writes a new, empty Jet database file at m_MDBPath.
            oCat.Create(mConnectionString)

            If _CreateTables Then
                CreateTablesForAccess(Overwrite, False, "", "")
            End If
        End If

        'MS SQL
        If Not (mDatabaseType = DatabaseType.SQLServer) Then GoTo skipSQL
        ' For SQL Server, mConnectionString must reach the server through some other database,
        ' because the CREATE below names _databaseName. For example, a name of "Shop" runs CREATE
        ' DATABASE [Shop].
        oConnSQL = New SqlConnection(mConnectionString)
' The retry reuses oConnSQL, which must be closed before the CREATE reopens it.
retrySQL:
        commandSQL = New SqlCommand("CREATE DATABASE [" & Replace(mDatabaseName, "]", "]]") & "]", oConnSQL)
        commandSQL.Connection.Open()
        ' If this fails because the database exists, ErrHand either drops it and jumps back to
        ' retrySQL, or logs the clash and ends the sub.
        commandSQL.ExecuteNonQuery()
        oConnSQL.Close()
        If _CreateTables Then
            ' Tables are created only after the connection used for the CREATE has been closed.
            CreateTablesForSQL(Overwrite, False, "", "")
        End If
skipSQL:

        'AZURE
        If mDatabaseType = DatabaseType.Azure Then
            If _CreateTables Then
                CreateTablesForAzure(Overwrite, False, "", "")
            End If
        End If

        'MySQL
        If Not (mDatabaseType = DatabaseType.MySQL) Then GoTo skipMySQL
' The label sits before the connection is rebuilt, so each retry opens a fresh MySQL connection.
retryMySQL:
        ' Built from the same shared connection string as the SQL Server branch, so for MySQL it
        ' too must point at something other than the database being created.
        oConnMySQL = New MySql.Data.MySqlClient.MySqlConnection(mConnectionString)
        commandMySQL = New MySql.Data.MySqlClient.MySqlCommand("CREATE DATABASE `" & Replace(mDatabaseName, "`", "``") & "`", oConnMySQL)
        commandMySQL.Connection.Open()
        commandMySQL.ExecuteNonQuery()
        oConnMySQL.Close()
        If _CreateTables Then
            CreateTablesForMySQL(Overwrite, False, "", "")
        End If
skipMySQL:

        'Oracle
        If mDatabaseType = DatabaseType.Oracle Then
            If _CreateTables Then
                CreateTablesForOracle(Overwrite, False, "", "")
            End If
        End If


        Globals_SDKDB.gLog.LogEntry(Globals_SDKDB.gInfo, "Database was created: CreateDataBase. " & _databaseName, "SDKDatabase", False)
        ' Keeps the success path from running into the error handler below.
        Exit Sub
' Every failure in this sub lands here and is only logged, never rethrown, so callers cannot tell
' success from failure except through the log. The Access "already exists" exception thrown above
' also ends up here.
ErrHand:
        'MS SQL
        If Err.Description.Contains("exists") And mDatabaseType = DatabaseType.SQLServer Then
            If Overwrite Then
                ' The DROP uses the same oConnSQL, which is closed and reopened first so the
                ' command starts on a fresh open connection.
                commandSQL = New SqlCommand("DROP DATABASE [" & Replace(mDatabaseName, "]", "]]") & "]", oConnSQL)
                Globals_SDKDB.gLog.LogEntry(Globals_SDKDB.gInfo, "Database: " & mDatabaseName & " was droped and recreated.", "SDKDatabase", False)
                oConnSQL.Close()
                commandSQL.Connection.Open()
                commandSQL.ExecuteNonQuery()
                oConnSQL.Close()
                ' The retry repeats the CREATE and, when _CreateTables is True, the table
                ' creation.
                GoTo retrySQL
            Else
                ' Without Overwrite, the clash is logged here and again by the general log line at
                ' the end of the handler.
                oConnSQL.Close()
                Globals_SDKDB.gLog.LogEntry(Globals_SDKDB.gError, "Database: " & mDatabaseName & " already exists and OVERWRITE parameter is set to FALSE. CreateDataBase", "SDKDatabase", False)
            End If
        End If

        If Err.Description.Contains("exists") And mDatabaseType = DatabaseType.MySQL Then
            If Overwrite Then
                ' The MySQL branch mirrors the SQL Server one, using the MySQL connection that was
                ' open when the CREATE failed.
                commandMySQL = New MySql.Data.MySqlClient.MySqlCommand("DROP DATABASE `" & Replace(mDatabaseName, "`", "``") & "`", oConnMySQL)
                Globals_SDKDB.gLog.LogEntry(Globals_SDKDB.gInfo, "Database: " & mDatabaseName & " was droped and recreated. CreateDataBase", "SDKDatabase", False)
                oConnMySQL.Close()
                commandMySQL.Connection.Open()
                commandMySQL.ExecuteNonQuery()
                oConnMySQL.Close()
                GoTo retryMySQL
            Else
                oConnMySQL.Close()
                Globals_SDKDB.gLog.LogEntry(Globals_SDKDB.gError, "Database: " & mDatabaseName & " already exists and OVERWRITE parameter is set to FALSE. CreateDataBase", "SDKDatabase", False)
            End If
        End If

        ' Both shared connections are closed whichever type was used. Closing one that never
        ' opened is allowed.
        oConnSQL.Close()
        oConnMySQL.Close()
        ' Err.Description is appended straight after "CreateDataBase" with no separator.
        Globals_SDKDB.gLog.LogEntry(Globals_SDKDB.gError, "CreateDataBase" & Err.Description, "SDKDatabase", False)
    End Sub

    ''' <summary>
    ''' Sends a table request straight to the CreateTablesFor method that matches _databaseType,
    ''' passing the caller's arguments unchanged. Unlike AddTablesToDatabase, it sets none of the
    ''' shared fields.
    ''' </summary>
    Public Sub CreateTable(_databaseType As DatabaseType, Optional overwriteTable As Boolean = False, Optional _openConnection As Boolean = False, Optional ByVal _tableNameDBToCreate As String = "", Optional _connectionString As String = "")
        'Checks OnEveryTime
        If Not CheckForLicense() Then
            Exit Sub
        End If

        ' A type outside these five does nothing.
        Select Case _databaseType
            Case DatabaseType.Access
                CreateTablesForAccess(overwriteTable, _openConnection, _tableNameDBToCreate, _connectionString)
            Case DatabaseType.SQLServer
                CreateTablesForSQL(overwriteTable, _openConnection, _tableNameDBToCreate, _connectionString)
            Case DatabaseType.Azure
                CreateTablesForAzure(overwriteTable, _openConnection, _tableNameDBToCreate, _connectionString)
            Case DatabaseType.MySQL
                CreateTablesForMySQL(overwriteTable, _openConnection, _tableNameDBToCreate, _connectionString)
            Case DatabaseType.Oracle
                CreateTablesForOracle(overwriteTable, _openConnection, _tableNameDBToCreate, _connectionString)
        End Select

    End Sub

    ''' <summary>
    ''' Shortens a name longer than Max by dropping vowels after its first character.
    ''' </summary>
    Private Function FixFieldName(sName As String, Max As Integer) As String
        Dim i As Integer
        Dim c As String
        Dim sTemp As String

        Try
            'Fixes table and field name
            If Len(sName) > Max Then
                sTemp = Left(sName, 1)
                ' The loop starts at character 2, so the first character is kept even when it is a
                ' vowel.
                For i = 2 To Len(sName)
                    c = Mid(sName, i, 1)
                    ' InStr follows the module's Option Compare setting. Under the default binary
                    ' compare only lowercase vowels are dropped, so "E" or "A" would stay.
                    If InStr("aeiou", c) = 0 Then
                        sTemp = sTemp & c
                    End If
                Next
                If Len(sTemp) > Max Then
                End If
                ' No further trimming follows. For example, "Description" with Max 8 gives "D"
                ' plus "scrptn", so "Dscrptn" (7 characters), but a name with few vowels can
                ' remain longer than Max.
                FixFieldName = sTemp
            Else
                ' Names whose length is at or below Max are returned as they are; for example, an
                ' 8-character name with Max 8 is unchanged.
                FixFieldName = sName
            End If
        Catch ex As Exception
            Globals_SDKDB.gLog.LogEntry(Globals_SDKDB.gError, "Error description: FixFieldName. " & ex.Message, "SDKDatabase", False)
            ' On error the name is returned unchanged.
            Return sName
        End Try

    End Function

End Class
