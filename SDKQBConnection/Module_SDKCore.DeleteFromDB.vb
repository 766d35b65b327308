' Deletes rows from the configured database and reads status attributes and deleted-item lists out
' of the XML response held in gResponse. Each public delete method switches on
' gDatabaseSchema.DbType and hands the work to a private twin for Access (OleDb), SQL Server or
' Azure (SqlClient), MySQL or Oracle. The twin builds a DELETE statement, binds the key as a
' parameter, runs it on that provider's open connection and disposes the shared command object.
' Every delete catches its own errors, logs them through glog and records them with NewError
' without rethrowing, so a caller learns of a failure only through side effects such as
' _RecordDeleted staying False. The XML helpers read gResponse: the GetAttributes family fills
' gStatusCode, gStatusSeverity and gStatusMessage, and WalkListDeletedRetQueryRs reads that status
' before it rebuilds gListDeletedRetList.
Imports SDKQBConnection.Enumerations

Partial Public Module Module_SDKCore

#Region "Delete Records"

    ''' <summary>
    ''' Removes every row of the given table whose DataExtID matches, and only through the SQL
    ''' Server connection; no database-type dispatch leads here, and no row count is returned.
    ''' </summary>
    Private Sub DeleteDataExtDefRecordFromDBSql(_tableNameDB As String, _DataExtID As String)
        Try
            Dim sqlString As String
            ' The table name is concatenated into the statement text, so it must already be a
            ' usable identifier; only the key value travels as a parameter.
            sqlString = "DELETE FROM " & _tableNameDB & " WHERE DataExtID=@DataExtID"

            ' commandSQL is not declared in this method, so it is a field shared with the other
            ' SqlClient methods here; the constructor already sets the text and connection, and
            ' the With block assigns the same values again.
            commandSQL = New System.Data.SqlClient.SqlCommand(sqlString, oConnSQL)


            With commandSQL
                .Connection = oConnSQL
                .CommandType = System.Data.CommandType.Text
                .CommandText = sqlString
                .Parameters.Clear()
                .Parameters.AddWithValue("@DataExtID", _DataExtID)
            End With

            ' The affected-row count is discarded, so a key that matches nothing finishes the same
            ' way as a successful delete.
            commandSQL.ExecuteNonQuery()

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: DeleteDataExtDefRecordFromDBSql", gMyName, False)
            NewError("ModuleDLL", "DeleteDataExtDefRecordFromDBSql", ex.Message, "", Nothing)
        Finally
            ' Disposing in Finally releases the command whether or not execution threw, while the
            ' connection itself is left open for later calls.
            If commandSQL IsNot Nothing Then commandSQL.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' To delete a record from the  DB.
    ''' </summary>
    ''' <param name="_tableNameDB">Name of the table to delete from</param>
    ''' <param name="_ListID">_ListID of the Item for customer table.</param>
    ''' <remarks></remarks>
    Public Sub DeleteListRecordFromDB(_tableNameDB As String, _ListID As String, Optional ByRef _RecordDeleted As Boolean = False)
        Try
            ' Dispatches on the configured database type; a DbType not listed falls through the
            ' Select, so nothing is deleted and _RecordDeleted keeps the value the caller passed
            ' in.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    DeleteListRecordFromDBAccess(_tableNameDB, _ListID, _RecordDeleted)
                ' SQL Server and Azure share the SqlClient implementation.
                Case Enumerations.DatabaseType.SQLServer
                    DeleteListRecordFromDBSql(_tableNameDB, _ListID, _RecordDeleted)
                Case Enumerations.DatabaseType.Azure
                    DeleteListRecordFromDBSql(_tableNameDB, _ListID, _RecordDeleted)
                Case Enumerations.DatabaseType.MySql
                    DeleteListRecordFromDBMySql(_tableNameDB, _ListID, _RecordDeleted)
                Case Enumerations.DatabaseType.Oracle
                    DeleteListRecordFromDBOracle(_tableNameDB, _ListID, _RecordDeleted)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: DeleteListRecordFromDB", gMyName, False)
            NewError("ModuleDLL", "DeleteListRecordFromDB", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Access twin of the list delete; it deletes every row whose ListID matches and reports
    ''' through the ByRef flag whether at least one row went.
    ''' </summary>
    Private Sub DeleteListRecordFromDBAccess(_tableNameDB As String, _ListID As String, Optional ByRef _RecordDeleted As Boolean = False)
        Try

            Dim sqlString As String

            ' OleDb binds parameters by position, not by name, so @ListID is only a label here;
            ' this works because there is exactly one placeholder and one parameter.
            sqlString = "DELETE FROM " & _tableNameDB & " WHERE ListID=@ListID"

            commandAccess = New System.Data.OleDb.OleDbCommand(sqlString, oConnAccess)


            With commandAccess
                .Connection = oConnAccess
                .CommandType = System.Data.CommandType.Text
                .CommandText = sqlString
                .Parameters.Clear()
                .Parameters.AddWithValue("@ListID", _ListID)
            End With
            ' ExecuteNonQuery returns the number of rows deleted: 1 gives True and 0 gives False.
            ' If anything throws before this line, the flag keeps its incoming value.
            _RecordDeleted = (commandAccess.ExecuteNonQuery) <> 0

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: DeleteListRecordFromDBAccess", gMyName, False)
            NewError("ModuleDLL", "DeleteListRecordFromDBAccess", ex.Message, "", Nothing)
        Finally
            If commandAccess IsNot Nothing Then commandAccess.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' MySQL twin of the list delete, with the same statement shape and the same way of setting the
    ''' ByRef flag.
    ''' </summary>
    Private Sub DeleteListRecordFromDBMySql(_tableNameDB As String, _ListID As String, Optional ByRef _RecordDeleted As Boolean = False)
        Try

            Dim sqlString As String

            sqlString = "DELETE FROM " & _tableNameDB & " WHERE ListID=@ListID"

            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sqlString, oConnMySQL)


            With commandMySQL
                .Connection = oConnMySQL
                .CommandType = System.Data.CommandType.Text
                .CommandText = sqlString
                .Parameters.Clear()
                .Parameters.AddWithValue("@ListID", _ListID)
            End With

            ' A nonzero count sets the flag; for example, two rows sharing a ListID give 2 and so
            ' True, with no warning that the key was not unique.
            _RecordDeleted = (commandMySQL.ExecuteNonQuery) <> 0

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: DeleteListRecordFromDBMySql", gMyName, False)
            NewError("ModuleDLL", "DeleteListRecordFromDBMySql", ex.Message, "", Nothing)
        Finally
            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Oracle twin of the list delete, using the Oracle provider's own command and parameter types.
    ''' </summary>
    Private Sub DeleteListRecordFromDBOracle(_tableNameDB As String, _ListID As String, Optional ByRef _RecordDeleted As Boolean = False)
        Try

            Dim sqlString As String

            ' Oracle marks bind variables with a colon rather than @, so this text differs from
            ' the other providers' text.
            sqlString = "DELETE FROM " & _tableNameDB & " WHERE ListID=:ListID"

            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(sqlString, oConnOracle)


            With commandOracle
                .Connection = oConnOracle
                .CommandType = System.Data.CommandType.Text
                .CommandText = sqlString
                .Parameters.Clear()
                ' The parameter name is given without the colon; with a single bind variable,
                ' binding by position and binding by name line up.
                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", _ListID))
            End With

            _RecordDeleted = (commandOracle.ExecuteNonQuery) <> 0
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: DeleteListRecordFromDBOracle", gMyName, False)
            NewError("ModuleDLL", "DeleteListRecordFromDBOracle", ex.Message, "", Nothing)
        Finally
            If commandOracle IsNot Nothing Then commandOracle.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' SqlClient twin of the list delete, reached for both the SQLServer and the Azure database
    ''' types.
    ''' </summary>
    Private Sub DeleteListRecordFromDBSql(_tableNameDB As String, _ListID As String, Optional ByRef _RecordDeleted As Boolean = False)
        Try

            Dim sqlString As String

            sqlString = "DELETE FROM " & _tableNameDB & " WHERE ListID=@ListID"

            commandSQL = New System.Data.SqlClient.SqlCommand(sqlString, oConnSQL)


            With commandSQL
                .Connection = oConnSQL
                .CommandType = System.Data.CommandType.Text
                .CommandText = sqlString
                .Parameters.Clear()
                .Parameters.AddWithValue("@ListID", _ListID)
            End With

            ' Same row-count test as the other twins: any deleted row sets _RecordDeleted to True.
            _RecordDeleted = (commandSQL.ExecuteNonQuery) <> 0

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: DeleteListRecordFromDBSql", gMyName, False)
            NewError("ModuleDLL", "DeleteListRecordFromDBSql", ex.Message, "", Nothing)
        Finally
            If commandSQL IsNot Nothing Then commandSQL.Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' Removes every row in a child table that carries the given parent key; it returns no row
    ''' count, and its twins pass that key to NewError so a failure can be traced to its parent.
    ''' </summary>
    Public Sub DeleteChildRecordFromDB(_tableNameDB As String, _PARENT_IDKEY As String)
        Try
            ' Same dispatch as the list delete: an unlisted database type falls through the Select
            ' and deletes nothing.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    DeleteChildRecordFromDBAccess(_tableNameDB, _PARENT_IDKEY)
                Case Enumerations.DatabaseType.SQLServer
                    DeleteChildRecordFromDBSql(_tableNameDB, _PARENT_IDKEY)
                Case Enumerations.DatabaseType.Azure
                    DeleteChildRecordFromDBSql(_tableNameDB, _PARENT_IDKEY)
                Case Enumerations.DatabaseType.MySql
                    DeleteChildRecordFromDBMySql(_tableNameDB, _PARENT_IDKEY)
                Case Enumerations.DatabaseType.Oracle
                    DeleteChildRecordFromDBOracle(_tableNameDB, _PARENT_IDKEY)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: DeleteChildRecordFromDB", gMyName, False)
            NewError("ModuleDLL", "DeleteChildRecordFromDB", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Runs a transaction statement (begin, commit or rollback) on the open SQL Server or MySQL
    ''' connection, so a child pass's delete and inserts, DeleteChildRecordFromDB included, commit or
    ''' roll back together.
    ''' </summary>
    Public Sub ExecSQLServerTxnText(ByVal text As String)
        ' Sends the text unchanged on oConnSQL with no Try, so an error reaches the caller, unlike
        ' the delete methods; Using disposes the command even when execution throws.
        Using cmd As New System.Data.SqlClient.SqlCommand(text, oConnSQL)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' MySQL counterpart, with the same unguarded execution and disposal through Using.
    ''' </summary>
    Public Sub ExecMySQLTxnText(ByVal text As String)
        Using cmd As New MySql.Data.MySqlClient.MySqlCommand(text, oConnMySQL)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Rolls back a child pass's transaction after a failure. A rollback that fails itself is
    ''' ignored: the failure that caused it is logged by the caller.
    ''' </summary>
    Public Sub RollbackSQLServerTxn()
        Try
            ' The @@TRANCOUNT guard turns the rollback into a no-op when no transaction is open,
            ' for example when the BEGIN itself failed.
            ExecSQLServerTxnText("IF @@TRANCOUNT > 0 ROLLBACK TRANSACTION")
        Catch
        End Try
    End Sub

    Public Sub RollbackMySQLTxn()
        Try
            ' Unlike the SQL Server rollback there is no open-transaction check; any error from
            ' the statement is swallowed by the empty Catch.
            ExecMySQLTxnText("ROLLBACK")
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Access twin of the child delete; the single positional parameter matches the single
    ''' placeholder.
    ''' </summary>
    Private Sub DeleteChildRecordFromDBAccess(_tableNameDB As String, _PARENT_IDKEY As String)
        Try

            Dim sqlString As String

            sqlString = "DELETE FROM " & _tableNameDB & " WHERE PARENT_IDKEY=@PARENT_IDKEY"

            commandAccess = New System.Data.OleDb.OleDbCommand(sqlString, oConnAccess)


            With commandAccess
                .Connection = oConnAccess
                .CommandType = System.Data.CommandType.Text
                .CommandText = sqlString
                .Parameters.Clear()
                .Parameters.AddWithValue("@PARENT_IDKEY", _PARENT_IDKEY)
            End With

            commandAccess.ExecuteNonQuery()

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: DeleteChildRecordFromDBAccess", gMyName, False)
            ' Unlike the list and whole-table deletes, the child twins pass the parent key as the
            ' fourth NewError argument.
            NewError("ModuleDLL", "DeleteChildRecordFromDBAccess", ex.Message, _PARENT_IDKEY, Nothing)
        Finally
            If commandAccess IsNot Nothing Then commandAccess.Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' MySQL twin of the child delete, run on oConnMySQL through the shared commandMySQL field.
    ''' </summary>
    Private Sub DeleteChildRecordFromDBMySql(_tableNameDB As String, _PARENT_IDKEY As String)
        Try

            Dim sqlString As String

            sqlString = "DELETE FROM " & _tableNameDB & " WHERE PARENT_IDKEY=@PARENT_IDKEY"

            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sqlString, oConnMySQL)


            With commandMySQL
                .Connection = oConnMySQL
                .CommandType = System.Data.CommandType.Text
                .CommandText = sqlString
                .Parameters.Clear()
                .Parameters.AddWithValue("@PARENT_IDKEY", _PARENT_IDKEY)
            End With

            commandMySQL.ExecuteNonQuery()

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: DeleteChildRecordFromDBMySql", gMyName, False)
            NewError("ModuleDLL", "DeleteChildRecordFromDBMySql", ex.Message, _PARENT_IDKEY, Nothing)
        Finally
            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Oracle twin of the child delete; the colon-prefixed bind variable is paired with a parameter
    ''' named without the colon.
    ''' </summary>
    Private Sub DeleteChildRecordFromDBOracle(_tableNameDB As String, _PARENT_IDKEY As String)
        Try

            Dim sqlString As String

            sqlString = "DELETE FROM " & _tableNameDB & " WHERE PARENT_IDKEY=:PARENT_IDKEY"

            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(sqlString, oConnOracle)


            With commandOracle
                .Connection = oConnOracle
                .CommandType = System.Data.CommandType.Text
                .CommandText = sqlString
                .Parameters.Clear()
                .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", _PARENT_IDKEY))
            End With

            commandOracle.ExecuteNonQuery()

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: DeleteChildRecordFromDBOracle", gMyName, False)
            NewError("ModuleDLL", "DeleteChildRecordFromDBOracle", ex.Message, _PARENT_IDKEY, Nothing)
        Finally
            If commandOracle IsNot Nothing Then commandOracle.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' SqlClient twin of the child delete, reached for both SQLServer and Azure.
    ''' </summary>
    Private Sub DeleteChildRecordFromDBSql(_tableNameDB As String, _PARENT_IDKEY As String)
        Try

            Dim sqlString As String

            sqlString = "DELETE FROM " & _tableNameDB & " WHERE PARENT_IDKEY=@PARENT_IDKEY"

            commandSQL = New System.Data.SqlClient.SqlCommand(sqlString, oConnSQL)


            With commandSQL
                .Connection = oConnSQL
                .CommandType = System.Data.CommandType.Text
                .CommandText = sqlString
                .Parameters.Clear()
                .Parameters.AddWithValue("@PARENT_IDKEY", _PARENT_IDKEY)
            End With

            commandSQL.ExecuteNonQuery()

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: DeleteChildRecordFromDBSql", gMyName, False)
            NewError("ModuleDLL", "DeleteChildRecordFromDBSql", ex.Message, _PARENT_IDKEY, Nothing)
        Finally
            If commandSQL IsNot Nothing Then commandSQL.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Empties the whole table, since its twins add no WHERE clause; when _LogError is False, a
    ''' failed delete inside a twin is neither logged nor recorded.
    ''' </summary>
    Public Sub DeleteRecordFromDB(_tableNameDB As String, Optional _LogError As Boolean = True)
        ' _LogError reaches only the twins; an exception caught here in the dispatcher is logged
        ' whatever its value.
        Try
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    DeleteRecordFromDBAccess(_tableNameDB, _LogError)
                Case Enumerations.DatabaseType.SQLServer
                    DeleteRecordFromDBSql(_tableNameDB, _LogError)
                Case Enumerations.DatabaseType.Azure
                    DeleteRecordFromDBSql(_tableNameDB, _LogError)
                Case Enumerations.DatabaseType.MySql
                    DeleteRecordFromDBMySql(_tableNameDB, _LogError)
                Case Enumerations.DatabaseType.Oracle
                    DeleteRecordFromDBOracle(_tableNameDB, _LogError)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: DeleteRecordFromDB", gMyName, False)
            NewError("ModuleDLL", "DeleteRecordFromDB", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Access twin of the whole-table delete; the table name is used as given, with no
    ''' reserved-word handling.
    ''' </summary>
    Private Sub DeleteRecordFromDBAccess(_tableNameDB As String, Optional _LogError As Boolean = True)
        Try

            Dim sqlString As String

            sqlString = "DELETE FROM " & _tableNameDB

            commandAccess = New System.Data.OleDb.OleDbCommand(sqlString, oConnAccess)


            With commandAccess
                .Connection = oConnAccess
                .CommandType = System.Data.CommandType.Text
                .CommandText = sqlString
                ' No parameters are added because the statement has no placeholder; clearing keeps
                ' the command empty of parameters.
                .Parameters.Clear()
            End With

            commandAccess.ExecuteNonQuery()

        Catch ex As Exception
            If _LogError Then
                glog.LogEntry(gError, ex.Message & ". Method: DeleteRecordFromDBAccess", gMyName, False)
                NewError("ModuleDLL", "DeleteRecordFromDBAccess", ex.Message, "", Nothing)
            End If
        Finally
            If commandAccess IsNot Nothing Then commandAccess.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' MySQL twin of the whole-table delete.
    ''' </summary>
    Private Sub DeleteRecordFromDBMySql(_tableNameDB As String, Optional _LogError As Boolean = True)
        Try

            Dim sqlString As String

            ' CHECK is a reserved word in MySQL, so a table named exactly "check" is wrapped in
            ' backticks before it goes into the statement.
            If _tableNameDB = "check" Then _tableNameDB = "`check`"
            sqlString = "DELETE FROM " & _tableNameDB

            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sqlString, oConnMySQL)


            With commandMySQL
                .Connection = oConnMySQL
                .CommandType = System.Data.CommandType.Text
                .CommandText = sqlString
                .Parameters.Clear()
            End With

            commandMySQL.ExecuteNonQuery()

        Catch ex As Exception
            If _LogError Then
                glog.LogEntry(gError, ex.Message & ". Method: DeleteRecordFromDBMySql", gMyName, False)
                NewError("ModuleDLL", "DeleteRecordFromDBMySql", ex.Message, "", Nothing)
            End If
        Finally
            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Oracle twin of the whole-table delete.
    ''' </summary>
    Private Sub DeleteRecordFromDBOracle(_tableNameDB As String, Optional _LogError As Boolean = True)
        Try

            Dim sqlString As String

            ' For Oracle a table named "check" is renamed to "checks" rather than quoted, so the
            ' statement targets a table with that name.
            If _tableNameDB = "check" Then _tableNameDB = "checks"
            sqlString = "DELETE FROM " & _tableNameDB

            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(sqlString, oConnOracle)


            With commandOracle
                .Connection = oConnOracle
                .CommandType = System.Data.CommandType.Text
                .CommandText = sqlString
                .Parameters.Clear()
            End With

            commandOracle.ExecuteNonQuery()

        Catch ex As Exception
            If _LogError Then
                glog.LogEntry(gError, ex.Message & ". Method: DeleteRecordFromDBOracle", gMyName, False)
                NewError("ModuleDLL", "DeleteRecordFromDBOracle", ex.Message, "", Nothing)
            End If
        Finally
            If commandOracle IsNot Nothing Then commandOracle.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' SqlClient twin of the whole-table delete, used for both SQLServer and Azure.
    ''' </summary>
    Private Sub DeleteRecordFromDBSql(_tableNameDB As String, Optional _LogError As Boolean = True)
        Try

            Dim sqlString As String

            ' CHECK and TRANSACTION are reserved words in SQL Server, so those two exact names are
            ' wrapped in square brackets; any other name passes through unchanged.
            If _tableNameDB = "check" Then _tableNameDB = "[check]"
            If _tableNameDB = "transaction" Then _tableNameDB = "[transaction]"
            sqlString = "DELETE FROM " & _tableNameDB

            commandSQL = New System.Data.SqlClient.SqlCommand(sqlString, oConnSQL)


            With commandSQL
                .Connection = oConnSQL
                .CommandType = System.Data.CommandType.Text
                .CommandText = sqlString
                .Parameters.Clear()
            End With

            commandSQL.ExecuteNonQuery()

        Catch ex As Exception
            If _LogError Then
                glog.LogEntry(gError, ex.Message & ". Method: DeleteRecordFromDBSql", gMyName, False)
                NewError("ModuleDLL", "DeleteRecordFromDBSql", ex.Message, "", Nothing)
            End If
        Finally
            If commandSQL IsNot Nothing Then commandSQL.Dispose()
        End Try
    End Sub

#End Region

#Region "Tool function"

    ''' <summary>
    ''' Parses gResponse and looks for the element named after the table plus "QueryRs"; for
    ''' example, "Customer" gives "CustomerQueryRs".
    ''' </summary>
    Public Sub GetAttributes(_tableNameQB As String)
        Try
            Dim oDoc As New Xml.XmlDocument
            oDoc.LoadXml(gResponse)
            Dim resList As Xml.XmlNodeList
            If oDoc.GetElementsByTagName(_tableNameQB & "QueryRs") IsNot Nothing Then
                resList = oDoc.GetElementsByTagName(_tableNameQB & "QueryRs")
            Else
                gStatusCode = -1
                Exit Sub
            End If

            ' Only exactly one matching element updates the status globals and gResponseNode; zero
            ' or several leave them holding the values from the previous call.
            If resList.Count = 1 Then
                gResponseNode = resList.Item(0)
                Dim rsAttributes As Xml.XmlAttributeCollection
                rsAttributes = gResponseNode.Attributes
                ' If an attribute is missing, GetNamedItem returns Nothing and .Value throws; the
                ' Catch then sets gStatusCode to -1 and leaves the severity and message as they
                ' were.
                gStatusCode = rsAttributes.GetNamedItem("statusCode").Value
                gStatusSeverity = rsAttributes.GetNamedItem("statusSeverity").Value
                gStatusMessage = rsAttributes.GetNamedItem("statusMessage").Value
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing " & _tableNameQB & " attributes. " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetAttributes", ex.Message, "", Nothing)
            ' -1 is the failure signal that callers read from gStatusCode, set here whenever
            ' parsing or attribute reading throws.
            gStatusCode = -1
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as GetAttributes, but with the fixed element name ListDeletedQueryRs.
    ''' </summary>
    Public Sub GetAttributesListDeleted()
        Try
            Dim oDoc As New Xml.XmlDocument
            oDoc.LoadXml(gResponse)
            Dim resList As Xml.XmlNodeList
            If oDoc.GetElementsByTagName("ListDeletedQueryRs") IsNot Nothing Then
                resList = oDoc.GetElementsByTagName("ListDeletedQueryRs")
            Else
                gStatusCode = -1
                Exit Sub
            End If

            If resList.Count = 1 Then
                gResponseNode = resList.Item(0)
                Dim rsAttributes As Xml.XmlAttributeCollection
                rsAttributes = gResponseNode.Attributes
                gStatusCode = rsAttributes.GetNamedItem("statusCode").Value
                gStatusSeverity = rsAttributes.GetNamedItem("statusSeverity").Value
                gStatusMessage = rsAttributes.GetNamedItem("statusMessage").Value
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing attributes ListDeletedQueryRs. " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetAttributesListDeleted", ex.Message, "", Nothing)
            ' Any parse failure, including malformed XML in gResponse, ends with gStatusCode set
            ' to -1.
            gStatusCode = -1
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as GetAttributes, but with the fixed element name TxnDeletedQueryRs.
    ''' </summary>
    Public Sub GetAttributesTxnDeleted()
        Try
            Dim oDoc As New Xml.XmlDocument
            oDoc.LoadXml(gResponse)
            Dim resList As Xml.XmlNodeList
            If oDoc.GetElementsByTagName("TxnDeletedQueryRs") IsNot Nothing Then
                resList = oDoc.GetElementsByTagName("TxnDeletedQueryRs")
            Else
                gStatusCode = -1
                Exit Sub
            End If

            If resList.Count = 1 Then
                gResponseNode = resList.Item(0)
                Dim rsAttributes As Xml.XmlAttributeCollection
                rsAttributes = gResponseNode.Attributes
                gStatusCode = rsAttributes.GetNamedItem("statusCode").Value
                gStatusSeverity = rsAttributes.GetNamedItem("statusSeverity").Value
                gStatusMessage = rsAttributes.GetNamedItem("statusMessage").Value
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing attributes TxnDeletedQueryRs. " & ex.Message, gMyName, False)
            NewError("ModuleDLL", "GetAttributesTxnDeleted", ex.Message, "", Nothing)
            gStatusCode = -1
        End Try
    End Sub


    ''' <summary>
    ''' Collects every deleted-list entry in gResponse into gListDeletedRetList; it reads
    ''' gStatusCode as left by an earlier status parse, such as GetAttributesListDeleted, so that
    ''' parse must run first.
    ''' </summary>
    Public Sub WalkListDeletedRetQueryRs()
        Try
            ' The list is replaced before parsing, so after a failure it holds nothing or only the
            ' entries added before the error.
            gListDeletedRetList = New List(Of ListDeletedRet)

            Dim oDoc As New Xml.XmlDocument
            oDoc.LoadXml(gResponse)

            Dim resList As Xml.XmlNodeList = oDoc.GetElementsByTagName("ListDeletedQueryRs")

            If resList.Count > 0 Then
                gResponseNode = resList.Item(0)
                ' A negative status, such as the -1 from a failed parse, skips the walk and leaves
                ' the list empty; a status that is not a whole number makes Integer.Parse throw,
                ' which the Catch handles.
                If Integer.Parse(gStatusCode) >= 0 Then
                    ' The leading // makes this XPath search the whole document from its root, so
                    ' it returns every ListDeletedRet in gResponse, not only those under
                    ' gResponseNode.
                    Dim xList As Xml.XmlNodeList = gResponseNode.SelectNodes("//ListDeletedRet")

                    Dim xCnt As Integer
                    For xCnt = 0 To xList.Count - 1
                        Dim xNode As Xml.XmlNode = xList.Item(xCnt)
                        ' WalkListDeletedRet catches its own errors, so one bad entry is logged
                        ' and skipped while the loop goes on with the next.
                        Call WalkListDeletedRet(xNode, gListDeletedRetList)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing ListDeletedRet Table." & ex.Message, gMyName, False)
            NewError("ListDeletedRet", "WalkListDeletedRetQueryRs", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one ListDeletedRet from the child elements of a single response node and appends it
    ''' to the given list; a missing child leaves that property at its default value.
    ''' </summary>
    Private Sub WalkListDeletedRet(_ListDeletedRet As Xml.XmlNode, ByRef _ListDeletedRetList As List(Of ListDeletedRet))
        Try
            If _ListDeletedRet Is Nothing Then
                Exit Sub
            End If

            Dim listDeletedRet As New ListDeletedRet

            With listDeletedRet
                ' The ./ paths match only direct children of this node, so a ListID nested deeper
                ' is not picked up.
                If _ListDeletedRet.SelectSingleNode("./ListDelType") IsNot Nothing Then
                    .ListDelType = _ListDeletedRet.SelectSingleNode("./ListDelType").InnerText
                End If
                If _ListDeletedRet.SelectSingleNode("./ListID") IsNot Nothing Then
                    .ListID = _ListDeletedRet.SelectSingleNode("./ListID").InnerText
                End If
                If _ListDeletedRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then
                    .TimeCreated = _ListDeletedRet.SelectSingleNode("./TimeCreated").InnerText
                End If
                If _ListDeletedRet.SelectSingleNode("./TimeDeleted") IsNot Nothing Then
                    .TimeDeleted = _ListDeletedRet.SelectSingleNode("./TimeDeleted").InnerText
                End If
                If _ListDeletedRet.SelectSingleNode("./TimeDeleted") IsNot Nothing Then
                    .TimeDeleted = _ListDeletedRet.SelectSingleNode("./TimeDeleted").InnerText
                End If
                If _ListDeletedRet.SelectSingleNode("./FullName") IsNot Nothing Then
                    .FullName = _ListDeletedRet.SelectSingleNode("./FullName").InnerText
                End If
            End With

            ' The entry is appended even when none of the expected children were present, so the
            ' list can contain entries whose fields are all defaults.
            _ListDeletedRetList.Add(listDeletedRet)

        Catch ex As Exception
            ' Logged under gAppName rather than gMyName, which the other handlers in this module
            ' use.
            glog.LogEntry(gError, ex.Message, gAppName, False)
            NewError("ListDeletedRet", "WalkListDeletedRet", ex.Message, "", Nothing)
        End Try
    End Sub


#End Region
End Module
