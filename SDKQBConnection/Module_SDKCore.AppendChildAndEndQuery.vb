' Provides the tag-and-sweep steps for the module's database sync: the start routines stamp rows
' with the current value of gAppendData in their LSData column, and AppendEndQuery later deletes
' every row of a table that still carries that value. Each public Sub is a dispatcher that reads
' gDatabaseSchema.DbType and forwards to one private worker per provider (OleDb for Access,
' SqlClient for SQL Server and Azure, MySqlClient, Oracle managed client). Workers share the
' module-level connections (oConnSQL, oConnMySQL, oConnOracle, oConnAccess) and command fields,
' which must already be open. Workers and dispatchers catch their own exceptions, log them and
' report them through NewError, so failures never reach the caller.
Imports System.Data.OleDb
Imports Enumerations
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Partial Public Module Module_SDKCore

    ''' <summary>
    ''' AppendStartQueryChild marks the child records of a parent with the append data
    ''' </summary>
    Sub AppendStartQueryChild(_tableName As String, _PARENT_IDKEY As String)
        ' Tags every child row whose PARENT_IDKEY equals the given key; a DbType matching none of
        ' the five cases falls through the Select and nothing is written.
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AppendStartQueryAccessChild(_tableName, _PARENT_IDKEY)
                Case DatabaseType.Azure
                    ' Azure goes through the same SqlClient routine as SQL Server and
                    ' uses oConnSQL.
                    AppendStartQuerySqlChild(_tableName, _PARENT_IDKEY)
                Case DatabaseType.SqlServer
                    AppendStartQuerySqlChild(_tableName, _PARENT_IDKEY)
                Case DatabaseType.MySql
                    AppendStartQueryMySqlChild(_tableName, _PARENT_IDKEY)
                Case DatabaseType.Oracle
                    AppendStartQueryOracleChild(_tableName, _PARENT_IDKEY)
            End Select
        Catch ex As Exception
            ' The exception is logged and reported but not rethrown, so the caller continues as if
            ' the tagging had run.
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "AppendStartQueryChild", ex.Message, "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' AppendStartQuerySqlChild Appends Data to the table data
    ''' </summary>
    Private Sub AppendStartQuerySqlChild(_tableName As String, _PARENT_IDKEY As String)
        Try
            ' With no tag value there is nothing to stamp, so the worker returns before touching
            ' the connection; the other workers here use the same guard.
            If gAppendData = "" Then Exit Sub
            Dim rowsAffected As Integer = 0
            ' Only the values are bound as parameters; the table name is concatenated verbatim.
            ' For example, table "lines" with gAppendData "T1" and key "P7" gives UPDATE lines Set
            ' LSData=@LSData WHERE PARENT_IDKEY=@PARENT_IDKEY, and every row with PARENT_IDKEY P7
            ' gets LSData T1.
            Dim _executeString As String = "UPDATE " & _tableName & " Set LSData=@LSData WHERE PARENT_IDKEY=@PARENT_IDKEY"
            ' commandSQL is a module field, so each call replaces whatever command it held before;
            ' it must be assigned before the With block uses it.
            commandSQL = New SqlCommand(_executeString, oConnSQL)
            With commandSQL
                .Connection = oConnSQL
                .CommandType = CommandType.Text
                .CommandText = _executeString
                .Parameters.Clear()
                ' AddWithValue infers the parameter type from the .NET String, so both values are
                ' sent as Unicode text.
                .Parameters.AddWithValue("@LSData", gAppendData)
                .Parameters.AddWithValue("@PARENT_IDKEY", _PARENT_IDKEY)
            End With
            ' Updates all matching rows at once; if no row has that parent key, the statement
            ' affects zero rows and no error is raised.
            commandSQL.ExecuteNonQuery()
            ' Disposing the command leaves oConnSQL open for the next routine that uses it.
            commandSQL.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "AppendStartQuerySqlChild", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' AppendStartQueryOracleChild Appends Data to the table data
    ''' </summary>
    Private Sub AppendStartQueryOracleChild(_tableName As String, _PARENT_IDKEY As String)
        Try
            If gAppendData = "" Then Exit Sub
            Dim rowsAffected As Integer = 0
            ' Oracle marks bind variables with a colon rather than @, so this text differs from
            ' the other providers' versions.
            Dim _executeString As String = "UPDATE " & _tableName & " Set LSData=:LSData WHERE PARENT_IDKEY=:PARENT_IDKEY"
            commandOracle = New OracleCommand(_executeString, oConnOracle)
            With commandOracle
                .Connection = oConnOracle
                .CommandType = CommandType.Text
                .CommandText = _executeString
                .Parameters.Clear()
                ' OracleParameter names are given without the leading colon that appears in the
                ' SQL text.
                .Parameters.Add(New OracleParameter("LSData", gAppendData))
                .Parameters.Add(New OracleParameter("PARENT_IDKEY", _PARENT_IDKEY))
            End With
            rowsAffected = commandOracle.ExecuteNonQuery()
            commandOracle.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "AppendStartQueryOracleChild", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' AppendStartQueryMySqlChild Appends Data to the table data
    ''' </summary>
    Private Sub AppendStartQueryMySqlChild(_tableName As String, _PARENT_IDKEY As String)
        Try
            If gAppendData = "" Then Exit Sub
            Dim rowsAffected As Integer = 0
            ' MySqlClient accepts the same @-prefixed placeholders as SqlClient, so the statement
            ' text matches the SQL Server version.
            Dim _executeString As String = "UPDATE " & _tableName & " Set LSData=@LSData WHERE PARENT_IDKEY=@PARENT_IDKEY"
            commandMySQL = New MySqlCommand(_executeString, oConnMySQL)
            With commandMySQL
                .Connection = oConnMySQL
                .CommandType = CommandType.Text
                .CommandText = _executeString
                .Parameters.Clear()
                .Parameters.AddWithValue("@LSData", gAppendData)
                .Parameters.AddWithValue("@PARENT_IDKEY", _PARENT_IDKEY)
            End With
            rowsAffected = commandMySQL.ExecuteNonQuery()
            commandMySQL.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "AppendStartQueryMySqlChild", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' AppendStartQueryAccessChild Appends Data to the table data
    ''' </summary>
    Private Sub AppendStartQueryAccessChild(_tableName As String, _PARENT_IDKEY As String)
        Try
            If gAppendData = "" Then Exit Sub
            Dim rowsAffected As Integer = 0
            ' The OLE DB provider binds parameters by position, not by name, so the order of the
            ' Add calls below must follow the order of the placeholders in this text.
            Dim _executeString As String = "UPDATE " & _tableName & " Set LSData=@LSData WHERE PARENT_IDKEY=@PARENT_IDKEY"
            commandAccess = New OleDbCommand(_executeString, oConnAccess)
            With commandAccess
                .Connection = oConnAccess
                .CommandType = CommandType.Text
                .CommandText = _executeString
                .Parameters.Clear()
                ' Added first because LSData is the first placeholder in the statement; swapping
                ' these two lines would bind the key into LSData.
                .Parameters.AddWithValue("@LSData", gAppendData)
                .Parameters.AddWithValue("@PARENT_IDKEY", _PARENT_IDKEY)
            End With
            rowsAffected = commandAccess.ExecuteNonQuery()
            commandAccess.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "AppendStartQueryAccessChild", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' AppendStartQueryChildGroup marks the child records of a group parent with the append data
    ''' </summary>
    Sub AppendStartQueryChildGroup(_tableName As String, _GroupPARENT_IDKEY As String)
        ' Same dispatch as AppendStartQueryChild, but the workers match rows on GroupPARENT_IDKEY,
        ' so all rows under one group parent are tagged together.
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AppendStartQueryAccessChildGroup(_tableName, _GroupPARENT_IDKEY)
                Case DatabaseType.Azure
                    AppendStartQuerySqlChildGroup(_tableName, _GroupPARENT_IDKEY)
                Case DatabaseType.SqlServer
                    AppendStartQuerySqlChildGroup(_tableName, _GroupPARENT_IDKEY)
                Case DatabaseType.MySql
                    AppendStartQueryMySqlChildGroup(_tableName, _GroupPARENT_IDKEY)
                Case DatabaseType.Oracle
                    AppendStartQueryOracleChildGroup(_tableName, _GroupPARENT_IDKEY)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "AppendStartQueryChildGroup", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' AppendStartQuerySqlChildGroup Appends Data to the table data
    ''' </summary>
    Private Sub AppendStartQuerySqlChildGroup(_tableName As String, _GroupPARENT_IDKEY As String)
        Try
            If gAppendData = "" Then Exit Sub
            Dim rowsAffected As Integer = 0
            ' For example, group key "G3" stamps gAppendData into LSData on every row of the table
            ' whose GroupPARENT_IDKEY is G3.
            Dim _executeString As String = "UPDATE " & _tableName & " Set LSData=@LSData WHERE GroupPARENT_IDKEY=@GroupPARENT_IDKEY"
            commandSQL = New SqlCommand(_executeString, oConnSQL)
            With commandSQL
                .Connection = oConnSQL
                .CommandType = CommandType.Text
                .CommandText = _executeString
                .Parameters.Clear()
                .Parameters.AddWithValue("@LSData", gAppendData)
                .Parameters.AddWithValue("@GroupPARENT_IDKEY", _GroupPARENT_IDKEY)
            End With
            commandSQL.ExecuteNonQuery()
            commandSQL.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "AppendStartQuerySqlChildGroup", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' AppendStartQueryOracleChildGroup Appends Data to the table data
    ''' </summary>
    Private Sub AppendStartQueryOracleChildGroup(_tableName As String, _GroupPARENT_IDKEY As String)
        Try
            If gAppendData = "" Then Exit Sub
            Dim rowsAffected As Integer = 0
            ' Colon placeholders again; the LSData value is added first, matching its place in the
            ' statement.
            Dim _executeString As String = "UPDATE " & _tableName & " Set LSData=:LSData WHERE GroupPARENT_IDKEY=:GroupPARENT_IDKEY"
            commandOracle = New OracleCommand(_executeString, oConnOracle)
            With commandOracle
                .Connection = oConnOracle
                .CommandType = CommandType.Text
                .CommandText = _executeString
                .Parameters.Clear()
                .Parameters.Add(New OracleParameter("LSData", gAppendData))
                .Parameters.Add(New OracleParameter("PARENT_IDKEY", _GroupPARENT_IDKEY))
            End With
            rowsAffected = commandOracle.ExecuteNonQuery()
            commandOracle.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "AppendStartQueryOracleChildGroup", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' AppendStartQueryMySqlChildGroup Appends Data to the table data
    ''' </summary>
    Private Sub AppendStartQueryMySqlChildGroup(_tableName As String, _GroupPARENT_IDKEY As String)
        Try
            If gAppendData = "" Then Exit Sub
            Dim rowsAffected As Integer = 0
            ' The trailing spaces inside the statement text are ignored by MySQL.
            Dim _executeString As String = "UPDATE " & _tableName & " Set LSData=@LSData WHERE GroupPARENT_IDKEY =@GroupPARENT_IDKEY "
            commandMySQL = New MySqlCommand(_executeString, oConnMySQL)
            With commandMySQL
                .Connection = oConnMySQL
                .CommandType = CommandType.Text
                .CommandText = _executeString
                .Parameters.Clear()
                .Parameters.AddWithValue("@LSData", gAppendData)
                .Parameters.AddWithValue("@GroupPARENT_IDKEY", _GroupPARENT_IDKEY)
            End With
            rowsAffected = commandMySQL.ExecuteNonQuery()
            commandMySQL.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "AppendStartQueryMySqlChildGroup", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' AppendStartQueryAccessChildGroup Appends Data to the table data
    ''' </summary>
    Private Sub AppendStartQueryAccessChildGroup(_tableName As String, _GroupPARENT_IDKEY As String)
        Try
            If gAppendData = "" Then Exit Sub
            Dim rowsAffected As Integer = 0
            ' Positional OLE DB binding applies here as well: the tag value must be added before
            ' the group key.
            Dim _executeString As String = "UPDATE " & _tableName & " Set LSData=@LSData WHERE GroupPARENT_IDKEY=@GroupPARENT_IDKEY"
            commandAccess = New OleDbCommand(_executeString, oConnAccess)
            With commandAccess
                .Connection = oConnAccess
                .CommandType = CommandType.Text
                .CommandText = _executeString
                .Parameters.Clear()
                .Parameters.AddWithValue("@LSData", gAppendData)
                .Parameters.AddWithValue("@GroupPARENT_IDKEY", _GroupPARENT_IDKEY)
            End With
            rowsAffected = commandAccess.ExecuteNonQuery()
            commandAccess.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "AppendStartQueryAccessChildGroup", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' AppendStartQuerySubTableListID marks the records of a SubTable by ListID with the append data
    ''' </summary>
    Sub AppendStartQuerySubTableListID(_tableName As String, _ListID As String)
        ' Tags the rows of a sub-table that belong to one ListID rather than to a parent key.
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AppendStartQueryAccessSubTableListID(_tableName, _ListID)
                Case DatabaseType.Azure
                    AppendStartQuerySqlSubTableListID(_tableName, _ListID)
                Case DatabaseType.SqlServer
                    AppendStartQuerySqlSubTableListID(_tableName, _ListID)
                Case DatabaseType.MySql
                    AppendStartQueryMySqlSubTableListID(_tableName, _ListID)
                Case DatabaseType.Oracle
                    AppendStartQueryOracleSubTableListID(_tableName, _ListID)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "AppendStartQuerySubTableListID", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' AppendStartQuerySqlSubTableListID Appends Data to the SubTable data by ListID
    ''' </summary>
    Private Sub AppendStartQuerySqlSubTableListID(_tableName As String, _ListID As String)
        Try
            If gAppendData = "" Then Exit Sub
            Dim rowsAffected As Integer = 0
            ' For example, ListID "L9" stamps gAppendData into LSData on every row of the table
            ' with ListID L9.
            Dim _executeString As String = "UPDATE " & _tableName & " Set LSData=@LSData WHERE ListID=@ListID"
            commandSQL = New SqlCommand(_executeString, oConnSQL)
            With commandSQL
                .Connection = oConnSQL
                .CommandType = CommandType.Text
                .CommandText = _executeString
                .Parameters.Clear()
                .Parameters.AddWithValue("@LSData", gAppendData)
                .Parameters.AddWithValue("@ListID", _ListID)
            End With
            commandSQL.ExecuteNonQuery()
            commandSQL.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "AppendStartQuerySqlSubTableListID", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' AppendStartQueryOracleSubTableListID Appends Data to the SubTable data by ListID
    ''' </summary>
    Private Sub AppendStartQueryOracleSubTableListID(_tableName As String, _ListID As String)
        Try
            If gAppendData = "" Then Exit Sub
            Dim rowsAffected As Integer = 0
            ' The statement filters on ListID; the value is added second, after the LSData value.
            Dim _executeString As String = "UPDATE " & _tableName & " Set LSData=:LSData WHERE ListID=:ListID"
            commandOracle = New OracleCommand(_executeString, oConnOracle)
            With commandOracle
                .Connection = oConnOracle
                .CommandType = CommandType.Text
                .CommandText = _executeString
                .Parameters.Clear()
                .Parameters.Add(New OracleParameter("LSData", gAppendData))
                .Parameters.Add(New OracleParameter("PARENT_IDKEY", _ListID))
            End With
            rowsAffected = commandOracle.ExecuteNonQuery()
            commandOracle.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "AppendStartQueryOracleSubTableListID", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' AppendStartQueryMySqlSubTableListID Appends Data to the SubTable data by ListID
    ''' </summary>
    Private Sub AppendStartQueryMySqlSubTableListID(_tableName As String, _ListID As String)
        Try
            If gAppendData = "" Then Exit Sub
            Dim rowsAffected As Integer = 0
            Dim _executeString As String = "UPDATE " & _tableName & " Set LSData=@LSData WHERE ListID=@ListID"
            commandMySQL = New MySqlCommand(_executeString, oConnMySQL)
            With commandMySQL
                .Connection = oConnMySQL
                .CommandType = CommandType.Text
                .CommandText = _executeString
                .Parameters.Clear()
                .Parameters.AddWithValue("@LSData", gAppendData)
                .Parameters.AddWithValue("@ListID", _ListID)
            End With
            rowsAffected = commandMySQL.ExecuteNonQuery()
            commandMySQL.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "AppendStartQueryMySqlSubTableListID", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' AppendStartQueryAccessSubTableListID Appends Data to the SubTable data by ListID
    ''' </summary>
    Private Sub AppendStartQueryAccessSubTableListID(_tableName As String, _ListID As String)
        Try
            If gAppendData = "" Then Exit Sub
            Dim rowsAffected As Integer = 0
            ' Because OLE DB binds by position, the value added second fills the ListID
            ' placeholder regardless of the name given to it below.
            Dim _executeString As String = "UPDATE " & _tableName & " Set LSData=@LSData WHERE ListID=@ListID"
            commandAccess = New OleDbCommand(_executeString, oConnAccess)
            With commandAccess
                .Connection = oConnAccess
                .CommandType = CommandType.Text
                .CommandText = _executeString
                .Parameters.Clear()
                .Parameters.AddWithValue("@LSData", gAppendData)
                .Parameters.AddWithValue("@PARENT_IDKEY", _ListID)
            End With
            rowsAffected = commandAccess.ExecuteNonQuery()
            commandAccess.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "AppendStartQueryAccessSubTableListID", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' AppendEndQuery deletes the records marked with the append data
    ''' </summary>
    Sub AppendEndQuery(_tableName As String)
        ' The sweep that pairs with the start routines: any row still holding the tag in LSData is
        ' removed from the table.
        Try
            ' When gAppendData is "del" the dispatcher returns before any provider routine runs,
            ' so nothing is deleted for this table.
            If gAppendData = "del" Then Exit Sub
            ' Azure shares the SqlClient routine here too.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AppendEndQueryAccess(_tableName)
                Case DatabaseType.Azure
                    AppendEndQuerySql(_tableName)
                Case DatabaseType.SqlServer
                    AppendEndQuerySql(_tableName)
                Case DatabaseType.MySql
                    AppendEndQueryMySQL(_tableName)
                Case DatabaseType.Oracle
                    AppendEndQueryOracle(_tableName)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "AppendEndQuery", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' AppendEndQuerySql deletes the records marked with the append data
    ''' </summary>
    Private Sub AppendEndQuerySql(_tableName As String)
        ' Runs for both SQL Server and Azure, using oConnSQL.
        Try
            ' Without a tag value this routine deletes nothing.
            If gAppendData = "" Then Exit Sub
            ' CHECK and TRANSACTION are reserved words in T-SQL, so these two table names are
            ' wrapped in square brackets before being concatenated into the statement; the
            ' comparison is exact, so "Check" would not be matched.
            If _tableName = "check" Then _tableName = "[check]"
            If _tableName = "transaction" Then _tableName = "[transaction]"
            ' For example, table "transaction" with tag "T1" yields DELETE FROM [transaction]
            ' WHERE LSData=@LSData, removing every row still tagged T1.
            Dim _executeString As String = "DELETE FROM " & _tableName & " WHERE LSData=@LSData"
            commandSQL = New SqlCommand(_executeString, oConnSQL)
            With commandSQL
                .Connection = oConnSQL
                .CommandType = CommandType.Text
                .CommandText = _executeString
                .Parameters.Clear()
                .Parameters.AddWithValue("@LSData", gAppendData)
            End With
            ' Deletes all rows that match in one statement; zero matches is not an error.
            commandSQL.ExecuteNonQuery()
            commandSQL.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "AppendEndQuerySql", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' AppendEndQueryOracle deletes the records marked with the append data
    ''' </summary>
    Private Sub AppendEndQueryOracle(_tableName As String)
        Try
            ' The same empty-tag guard as the other sweep workers.
            If gAppendData = "" Then Exit Sub
            ' On Oracle the table named "check" is addressed as "checks", so the name is replaced
            ' instead of quoted.
            If _tableName = "check" Then _tableName = "checks"
            ' The tag value is bound through the :LSData placeholder; only the table name is
            ' concatenated.
            Dim _executeString As String = "DELETE FROM " & _tableName & " WHERE LSData=:LSData"
            commandOracle = New OracleCommand(_executeString, oConnOracle)
            With commandOracle
                .Connection = oConnOracle
                .CommandType = CommandType.Text
                .CommandText = _executeString
                .Parameters.Clear()
                ' The one parameter matches the one bind variable, so binding by name or by
                ' position gives the same result here.
                .Parameters.Add(New OracleParameter("LSData", gAppendData))
            End With
            commandOracle.ExecuteNonQuery()
            commandOracle.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "AppendEndQueryOracle", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' AppendEndQueryMySQL deletes the records marked with the append data
    ''' </summary>
    Private Sub AppendEndQueryMySQL(_tableName As String)
        Try
            ' Without a tag value this routine deletes nothing.
            If gAppendData = "" Then Exit Sub
            ' CHECK is a reserved word in MySQL, so that table name is quoted with backticks.
            If _tableName = "check" Then _tableName = "`check`"
            ' For example, table "check" with tag "T1" gives DELETE FROM `check` WHERE
            ' LSData=@LSData.
            Dim _executeString As String = "DELETE FROM " & _tableName & " WHERE LSData=@LSData"
            commandMySQL = New MySqlCommand(_executeString, oConnMySQL)
            With commandMySQL
                .Connection = oConnMySQL
                .CommandType = CommandType.Text
                .CommandText = _executeString
                .Parameters.Clear()
                .Parameters.AddWithValue("@LSData", gAppendData)
            End With
            commandMySQL.ExecuteNonQuery()
            commandMySQL.Dispose()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "AppendEndQueryMySQL", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' AppendEndQueryAccess deletes the records marked with the append data
    ''' </summary>
    Private Sub AppendEndQueryAccess(_tableName As String)
        Try
            ' Without a tag value this routine deletes nothing.
            If gAppendData = "" Then Exit Sub
            ' No reserved-word quoting is applied for Access; the table name goes into the
            ' statement unchanged.
            Dim _executeString As String = "DELETE FROM " & _tableName & " WHERE LSData=@LSData"
            commandAccess = New OleDbCommand(_executeString, oConnAccess)
            With commandAccess
                .Connection = oConnAccess
                .CommandType = CommandType.Text
                .CommandText = _executeString
                .Parameters.Clear()
                ' The single parameter fills the single positional placeholder.
                .Parameters.AddWithValue("@LSData", gAppendData)

            End With
            ' Every row still tagged with gAppendData is deleted; if none remain, no rows are
            ' affected.
            commandAccess.ExecuteNonQuery()
            ' The command is released, but oConnAccess stays open for later calls.
            commandAccess.Dispose()

        Catch ex As Exception
            ' As in every routine here, the error is logged and reported through NewError and then
            ' swallowed.
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "AppendEndQueryAccess", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' SetOperationFieldListID Sets the status of the Field to NULL or Result depending on the Config settings
    ''' </summary>
    Sub SetOperationFieldListID(_tableName As String, _ListID As String)
        ' Acts on the rows of one ListID in the given table, using the provider routine that
        ' matches the current database type.
        Try
            ' Nothing happens unless at least one of the two configuration flags is enabled, so
            ' when both are off no provider routine is called.
            If gConfig.SetOperationFieldToNULL = False And gConfig.SetOperationFieldToResult = False Then Exit Sub
            ' Uses the same dispatch rule as the tagging routines. Azure shares the
            ' SqlClient routine, and any other type does nothing.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    SetOperationFieldListIDAccess(_tableName, _ListID)
                Case DatabaseType.Azure
                    SetOperationFieldListIDSql(_tableName, _ListID)
                Case DatabaseType.SqlServer
                    SetOperationFieldListIDSql(_tableName, _ListID)
                Case DatabaseType.MySql
                    SetOperationFieldListIDMySql(_tableName, _ListID)
                Case DatabaseType.Oracle
                    SetOperationFieldListIDOracle(_tableName, _ListID)
            End Select
        Catch ex As Exception
            ' Failures are logged and reported but not rethrown, so the caller continues as if the
            ' update had succeeded.
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError("ModuleDLL", "SetOperationFieldListID", ex.Message, "", Nothing)
        End Try
    End Sub

End Module
