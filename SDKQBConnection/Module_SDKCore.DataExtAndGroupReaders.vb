' Reads and rewrites QuickBooks data-extension rows and group-linked rows in the connection
' database, whichever of Access, SQL Server, Azure, MySQL or Oracle the schema names. Each public
' entry point switches on gDatabaseSchema.DbType and hands off to a provider-specific private
' routine, with SQL Server and Azure sharing the SqlClient routine. The readers run SELECT *
' filtered on a parent key and hand back an open data reader typed as Object, which the caller
' must cast to the matching provider type and later close. All routines share module-level
' connections, commands and reader fields, so one call can replace what the previous call left in
' them. DataExtDefPopulate replaces a parent's extension rows inside one transaction, and every
' failure is logged and passed to NewError instead of being rethrown.
Imports System.Data.OleDb
Imports Enumerations

Partial Public Module Module_SDKCore

    ' Log and error

#Region "db data reader for DataExtRet"
    ' Functions to read QB data in the database
    ' These functions are for reading data in the QB Connection database (different to accounting software database)
    ' The data is inherent to QuickBooks like Invoice, Customer, Vendor, etc (Not ITEMS because items can come from external accounting software)
    Private Function GetDataRecordsDataExtRetTableAccess(_tableNameDB As String, _PARENT_IDKEY As String) As OleDb.OleDbDataReader
        Try
            ' Closes the reader left by the previous call before a new command runs on the same
            ' shared connection. SqlClient without MARS and MySQL refuse a new command while a
            ' reader is still open on the connection.
            If dataReaderDataExtRetAccess IsNot Nothing Then
                dataReaderDataExtRetAccess.Close()
            End If
            ' The table name is spliced into the text because identifiers cannot be bound as
            ' parameters, so it must be an exact table name that has a PARENT_IDKEY column; only
            ' the key value is bound.
            Dim selectSQL As String = "SELECT * FROM " & _tableNameDB & " WHERE PARENT_IDKEY=@PARENT_IDKEY"

            commandAccess = New OleDbCommand(selectSQL, oConnAccess)
            ' OleDb binds parameters by position, not by name, so with one placeholder the
            ' @PARENT_IDKEY name only labels it.
            commandAccess.Parameters.AddWithValue("@PARENT_IDKEY", _PARENT_IDKEY)
            ' The reader is left open and kept in the shared field. It stays usable until the
            ' caller closes it or the next call to this routine closes it at the top.
            dataReaderDataExtRetAccess = commandAccess.ExecuteReader(CommandBehavior.Default)
            Return dataReaderDataExtRetAccess
        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            Call NewError("ModuleDLL", "GetDataRecordsDataExtRetTableAccess", ex.Message, "", Nothing)
            ' On failure the field is returned as it stands. That is Nothing on a first call,
            ' otherwise the reader closed above, so a caller has to test for both Nothing and
            ' IsClosed.
            Return dataReaderDataExtRetAccess
        End Try
    End Function
    Private Function GetDataRecordsDataExtRetTableSql(_tableNameDB As String, _PARENT_IDKEY As String) As SqlClient.SqlDataReader
        Try
            If dataReaderDataExtRetSql IsNot Nothing Then
                dataReaderDataExtRetSql.Close()
            End If
            Dim selectSQL As String = "SELECT * FROM " & _tableNameDB & " WHERE PARENT_IDKEY=@PARENT_IDKEY"

            commandSQL = New SqlClient.SqlCommand(selectSQL, oConnSQL)
            commandSQL.Parameters.AddWithValue("@PARENT_IDKEY", _PARENT_IDKEY)
            dataReaderDataExtRetSql = commandSQL.ExecuteReader(CommandBehavior.Default)
            ' Disposing the SqlCommand does not close the reader it produced, so the returned
            ' reader can still be read and is still the caller's to close.
            commandSQL.Dispose()
            Return dataReaderDataExtRetSql

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            Call NewError("ModuleDLL", "GetDataRecordsDataExtRetTableSql", ex.Message, "", Nothing)
            Return dataReaderDataExtRetSql
        End Try
    End Function
    Private Function GetDataRecordsDataExtRetTableMySql(_tableNameDB As String, _PARENT_IDKEY As String) As MySql.Data.MySqlClient.MySqlDataReader
        Try
            ' Closing the earlier reader matters on MySQL, where a connection allows only one open
            ' reader at a time.
            If dataReaderDataExtRetMySql IsNot Nothing Then
                dataReaderDataExtRetMySql.Close()
            End If
            Dim selectSQL As String = "SELECT * FROM " & _tableNameDB & " WHERE PARENT_IDKEY=@PARENT_IDKEY"

            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(selectSQL, oConnMySQL)
            commandMySQL.Parameters.AddWithValue("@PARENT_IDKEY", _PARENT_IDKEY)
            dataReaderDataExtRetMySql = commandMySQL.ExecuteReader(CommandBehavior.Default)
            Return dataReaderDataExtRetMySql

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            Call NewError("ModuleDLL", "GetDataRecordsDataExtRetTableMySql", ex.Message, "", Nothing)
            Return dataReaderDataExtRetMySql
        End Try
    End Function
    Private Function GetDataRecordsDataExtRetTableOracle(_tableNameDB As String, _PARENT_IDKEY As String) As Oracle.ManagedDataAccess.Client.OracleDataReader
        Try
            If dataReaderDataExtRetOracle IsNot Nothing Then
                dataReaderDataExtRetOracle.Close()
            End If
            ' Oracle marks bind variables with a colon, and the OracleParameter below carries the
            ' same name without it. With a single placeholder, positional or named binding gives
            ' the same result.
            Dim selectSQL As String = "SELECT * FROM " & _tableNameDB & " WHERE PARENT_IDKEY=:PARENT_IDKEY"

            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(selectSQL, oConnOracle)
            commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", _PARENT_IDKEY))
            dataReaderDataExtRetOracle = commandOracle.ExecuteReader(CommandBehavior.Default)
            Return dataReaderDataExtRetOracle

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            Call NewError("ModuleDLL", "GetDataRecordsDataExtRetTableOracle", ex.Message, "", Nothing)
            Return dataReaderDataExtRetOracle
        End Try
    End Function


    ''' <summary>
    ''' Returns the provider's own reader type boxed as Object, so callers must know
    ''' gDatabaseSchema.DbType to cast it, for example to an OleDbDataReader for Access. SQL Server
    ''' and Azure both land in the SqlClient routine because they share a connection type.
    ''' </summary>
    Public Function GetDataRecordsDataExtRetTable(_tableNameDB As String, _PARENT_IDKEY As String) As Object
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    Return GetDataRecordsDataExtRetTableAccess(_tableNameDB, _PARENT_IDKEY)
                ' SQL Server and Azure take the same SqlClient path.
                Case DatabaseType.SQLServer
                    Return GetDataRecordsDataExtRetTableSql(_tableNameDB, _PARENT_IDKEY)
                Case DatabaseType.Azure
                    Return GetDataRecordsDataExtRetTableSql(_tableNameDB, _PARENT_IDKEY)
                Case DatabaseType.MySQL
                    Return GetDataRecordsDataExtRetTableMySql(_tableNameDB, _PARENT_IDKEY)
                Case DatabaseType.Oracle
                    Return GetDataRecordsDataExtRetTableOracle(_tableNameDB, _PARENT_IDKEY)
            End Select
            ' Reached only when DbType matches none of the five cases. The caller then gets
            ' Nothing, and nothing is logged.
            Return Nothing
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: GetDataRecordsDataExtRetTable", gMyName, False)
            Call NewError("ModuleDLL", "GetDataRecordsDataExtRetTable", ex.Message, "", Nothing)
            Return Nothing
        End Try
    End Function
#End Region

#Region "Records by Group"
#Region "db data reader for Item table by ChildName and GroupParent"
    ''' <summary>
    ''' Runs the same query as the Access GroupPARENTName routine further down: every row whose
    ''' GroupPARENT_IDKEY equals the given key, returned as an open reader that the caller must
    ''' close.
    ''' </summary>
    Private Function GetDataRecordsByTableChildNameGroupPARENTAccess(_tableNameDB As String, _GroupPARENT_IDKEY As String) As OleDb.OleDbDataReader
        Try
            ' Clearing the shared field first means that if ExecuteReader throws, the catch
            ' returns Nothing rather than an older reader. The previous reader is not closed here,
            ' so the caller must have closed it before calling again.
            dataReaderAccess = Nothing
            Dim selectSQL As String = "SELECT * FROM " & _tableNameDB & " WHERE GroupPARENT_IDKEY=@GroupPARENT_IDKEY"
            commandAccess = New OleDbCommand(selectSQL, oConnAccess)
            commandAccess.Parameters.AddWithValue("@GroupPARENT_IDKEY", _GroupPARENT_IDKEY)
            dataReaderAccess = commandAccess.ExecuteReader(CommandBehavior.Default)
            Return dataReaderAccess

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            Call NewError("ModuleDLL", "GetDataRecordsByTableChildNameGroupPARENTAccess", ex.Message, "", Nothing)
            Return dataReaderAccess
        End Try
    End Function
    Private Function GetDataRecordsByTableChildNameGroupPARENTOracle(_tableNameDB As String, _GroupPARENT_IDKEY As String) As Oracle.ManagedDataAccess.Client.OracleDataReader
        Try
            dataReaderOracle = Nothing
            ' Uses the colon bind syntax Oracle requires. The table name is concatenated like in
            ' the readers above.
            Dim selectSQL As String = "SELECT * FROM " & _tableNameDB & " WHERE GroupPARENT_IDKEY=:GroupPARENT_IDKEY"

            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(selectSQL, oConnOracle)
            commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("GroupPARENT_IDKEY", _GroupPARENT_IDKEY))
            dataReaderOracle = commandOracle.ExecuteReader(CommandBehavior.Default)
            Return dataReaderOracle

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            Call NewError("ModuleDLL", "GetDataRecordsByTableChildNameGroupPARENTOracle", ex.Message, "", Nothing)
            Return dataReaderOracle
        End Try
    End Function
#End Region

#Region "db data reader for Item table by GroupName"
    ''' <summary>
    ''' The dispatcher below routes both SQL Server and Azure here.
    ''' </summary>
    Private Function GetDataRecordsByTableGroupPARENTNameSql(_tableNameDB As String, _GroupPARENT_IDKEY As String) As SqlClient.SqlDataReader
        Try
            dataReaderSql = Nothing
            Dim selectSQL As String = "SELECT * FROM " & _tableNameDB & " WHERE GroupPARENT_IDKEY=@GroupPARENT_IDKEY"
            commandSQL = New SqlClient.SqlCommand(selectSQL, oConnSQL)
            commandSQL.Parameters.AddWithValue("@GroupPARENT_IDKEY", _GroupPARENT_IDKEY)
            ' The returned reader holds the shared SqlClient connection. Unless MARS is enabled,
            ' no other command can run on oConnSQL until this reader is closed.
            dataReaderSql = commandSQL.ExecuteReader(CommandBehavior.Default)
            Return dataReaderSql

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            Call NewError("ModuleDLL", "GetDataRecordsByTableGroupPARENTNameSql", ex.Message, "", Nothing)
            Return dataReaderSql
        End Try
    End Function
    Private Function GetDataRecordsByTableGroupPARENTNameMySql(_tableNameDB As String, _GroupPARENT_IDKEY As String) As MySql.Data.MySqlClient.MySqlDataReader
        Try
            dataReaderMySql = Nothing
            Dim selectSQL As String = "SELECT * FROM " & _tableNameDB & " WHERE GroupPARENT_IDKEY=@GroupPARENT_IDKEY"
            ' Uses the same @ placeholder syntax as SqlClient. The MySQL provider accepts @ names,
            ' so the query text matches the SQL Server one.
            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(selectSQL, oConnMySQL)
            commandMySQL.Parameters.AddWithValue("@GroupPARENT_IDKEY", _GroupPARENT_IDKEY)
            dataReaderMySql = commandMySQL.ExecuteReader(CommandBehavior.Default)
            Return dataReaderMySql

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            Call NewError("ModuleDLL", "GetDataRecordsByTableGroupPARENTNameMySql", ex.Message, "", Nothing)
            Return dataReaderMySql
        End Try
    End Function
    Private Function GetDataRecordsByTableGroupPARENTNameAccess(_tableNameDB As String, _GroupPARENT_IDKEY As String) As OleDb.OleDbDataReader
        Try
            dataReaderAccess = Nothing
            Dim selectSQL As String = "SELECT * FROM " & _tableNameDB & " WHERE GroupPARENT_IDKEY=@GroupPARENT_IDKEY"
            commandAccess = New OleDbCommand(selectSQL, oConnAccess)
            commandAccess.Parameters.AddWithValue("@GroupPARENT_IDKEY", _GroupPARENT_IDKEY)
            ' If this throws, dataReaderAccess is still Nothing from the line above, so the catch
            ' returns Nothing.
            dataReaderAccess = commandAccess.ExecuteReader(CommandBehavior.Default)
            Return dataReaderAccess

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            Call NewError("ModuleDLL", "GetDataRecordsByTableGroupPARENTNameAccess", ex.Message, "", Nothing)
            Return dataReaderAccess
        End Try
    End Function
    Private Function GetDataRecordsByTableGroupPARENTNameOracle(_tableNameDB As String, _GroupPARENT_IDKEY As String) As Oracle.ManagedDataAccess.Client.OracleDataReader
        Try
            dataReaderOracle = Nothing
            Dim selectSQL As String = "SELECT * FROM " & _tableNameDB & " WHERE GroupPARENT_IDKEY=:GroupPARENT_IDKEY"

            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(selectSQL, oConnOracle)
            commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("GroupPARENT_IDKEY", _GroupPARENT_IDKEY))
            ' The reader comes back open on oConnOracle. It is cleared, not closed, on the next
            ' call, so closing it is the caller's job.
            dataReaderOracle = commandOracle.ExecuteReader(CommandBehavior.Default)
            Return dataReaderOracle

        Catch ex As Exception
            glog.LogEntry(gError, "Error getting record from Database. Table: " & _tableNameDB & ex.Message, gMyName, False)
            Call NewError("ModuleDLL", "GetDataRecordsByTableGroupPARENTNameOracle", ex.Message, "", Nothing)
            Return dataReaderOracle
        End Try
    End Function
    ''' <summary>
    ''' Routes a group-key lookup by DbType in the same way as GetDataRecordsDataExtRetTable. An
    ''' unmatched type, or any error thrown before a provider routine catches it, yields Nothing.
    ''' </summary>
    Public Function GetDataRecordsByTableGroupPARENTName(_tableNameDB As String, _GroupPARENT_IDKEY As String) As Object
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    Return GetDataRecordsByTableGroupPARENTNameAccess(_tableNameDB, _GroupPARENT_IDKEY)
                Case DatabaseType.SQLServer
                    Return GetDataRecordsByTableGroupPARENTNameSql(_tableNameDB, _GroupPARENT_IDKEY)
                Case DatabaseType.Azure
                    Return GetDataRecordsByTableGroupPARENTNameSql(_tableNameDB, _GroupPARENT_IDKEY)
                Case DatabaseType.MySQL
                    Return GetDataRecordsByTableGroupPARENTNameMySql(_tableNameDB, _GroupPARENT_IDKEY)
                Case DatabaseType.Oracle
                    Return GetDataRecordsByTableGroupPARENTNameOracle(_tableNameDB, _GroupPARENT_IDKEY)
            End Select
            Return Nothing
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: GetDataRecordsByTableGroupPARENTName", gMyName, False)
            Call NewError("ModuleDLL", "GetDataRecordsByTableGroupPARENTName", ex.Message, "", Nothing)
            Return Nothing
        End Try
    End Function
#End Region
#End Region


    ''' <summary>
    ''' Replaces the stored extension rows for one parent with the contents of _tempDataExtRetList.
    ''' With no Else branch, an unknown DbType writes nothing and logs nothing. Each provider
    ''' routine catches its own errors, so this catch only sees failures in the switch itself.
    ''' </summary>
    Public Sub DataExtDefPopulate(_tableNameDB As String, _PARENT_IDKEY As String, _tempDataExtRetList As List(Of DataExtRet))
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    Call DataExtDefPopulateAccess(_tableNameDB, _PARENT_IDKEY, _tempDataExtRetList)
                Case DatabaseType.SQLServer
                    Call DataExtDefPopulateSql(_tableNameDB, _PARENT_IDKEY, _tempDataExtRetList)
                Case DatabaseType.Azure
                    Call DataExtDefPopulateSql(_tableNameDB, _PARENT_IDKEY, _tempDataExtRetList)
                Case DatabaseType.MySQL
                    Call DataExtDefPopulateMySql(_tableNameDB, _PARENT_IDKEY, _tempDataExtRetList)
                Case DatabaseType.Oracle
                    Call DataExtDefPopulateOracle(_tableNameDB, _PARENT_IDKEY, _tempDataExtRetList)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error populating DataExtDef. Table: " & _tableNameDB & ex.Message, gMyName, False)
            Call NewError("ModuleDLL", "DataExtDefPopulate", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' The delete and all inserts share one transaction. Either every old row for the parent is
    ''' replaced, or after a failure and rollback the old rows stay as they were.
    ''' </summary>
    Private Sub DataExtDefPopulateSql(_tableNameDB As String, _PARENT_IDKEY As String, _tempDataExtRetList As List(Of DataExtRet))
        Dim tranSQL As SqlClient.SqlTransaction = Nothing
        Try

            ' Delete first
            Dim deleteSQL As String = "DELETE FROM " & _tableNameDB & " WHERE PARENT_IDKEY=@PARENT_IDKEY"

            ' Commands in this transaction need the shared connection open and free of any open
            ' reader. Readers returned by the functions above must therefore be closed before this
            ' is called.
            tranSQL = oConnSQL.BeginTransaction()
            commandSQL = New SqlClient.SqlCommand(deleteSQL, oConnSQL)
            With commandSQL
                .Connection = oConnSQL
                ' SqlClient requires every command on a connection with a pending local
                ' transaction to carry that transaction, otherwise ExecuteNonQuery throws.
                .Transaction = tranSQL
                .CommandType = CommandType.Text
                .CommandText = deleteSQL
                .Parameters.Clear()
                .Parameters.AddWithValue("@PARENT_IDKEY", _PARENT_IDKEY)
            End With

            ' Deletes by the _PARENT_IDKEY argument, while the inserts below use each record's own
            ' PARENT_IDKEY. These should be the same key, or the next call will not clear the rows
            ' written now.
            commandSQL.ExecuteNonQuery()
            commandSQL.Dispose()

            ' SeqNum records the list order, starting at 1. A list of three records is stored as
            ' SeqNum 1, 2 and 3, and the numbering restarts at 1 on each call. An empty list
            ' leaves the parent with no rows after the delete.
            Dim SeqNumCount As Integer = 1
            ' Insert
            For Each DataExtRec As DataExtRet In _tempDataExtRetList
                ' Only the table name is concatenated. All six values, including SeqNum, go
                ' through parameters.
                Dim insertSQL As String = "INSERT INTO " & _tableNameDB & " (OwnerID,DataExtName,DataExtType,DataExtValue,PARENT_IDKEY,SeqNum) VALUES (@OwnerID,@DataExtName,@DataExtType,@DataExtValue,@PARENT_IDKEY,@SeqNum)"

                commandSQL = New SqlClient.SqlCommand(insertSQL, oConnSQL)
                With commandSQL
                    .Connection = oConnSQL
                    .Transaction = tranSQL
                    .CommandType = CommandType.Text
                    .CommandText = insertSQL
                    .Parameters.Clear()
                    .Parameters.AddWithValue("@OwnerID", DataExtRec.OwnerID)
                    .Parameters.AddWithValue("@DataExtName", DataExtRec.DataExtName)
                    .Parameters.AddWithValue("@DataExtType", DataExtRec.DataExtType)
                    .Parameters.AddWithValue("@DataExtValue", DataExtRec.DataExtValue)
                    .Parameters.AddWithValue("@PARENT_IDKEY", DataExtRec.PARENT_IDKEY)
                    .Parameters.AddWithValue("@SeqNum", SeqNumCount)
                End With
                commandSQL.ExecuteNonQuery()
                commandSQL.Dispose()
                SeqNumCount = SeqNumCount + 1
            Next
            ' Commit runs only after the delete and every insert have succeeded.
            tranSQL.Commit()

        Catch ex As Exception
            ' The failure is handled here and not rethrown, so callers learn of it only through
            ' the log and NewError. Rollback comes last and undoes the delete as well as any
            ' inserts already made.
            If commandSQL IsNot Nothing Then commandSQL.Dispose()
            glog.LogEntry(gError, "Error populating DataExtDef. Table: " & _tableNameDB & ex.Message, gMyName, False)
            Call NewError("ModuleDLL", "DataExtDefPopulateSql", ex.Message, "", Nothing)
            If tranSQL IsNot Nothing Then tranSQL.Rollback()
        End Try


    End Sub
    Private Sub DataExtDefPopulateMySql(_tableNameDB As String, _PARENT_IDKEY As String, _tempDataExtRetList As List(Of DataExtRet))
        Dim tranMySQL As MySql.Data.MySqlClient.MySqlTransaction = Nothing
        Try

            ' Delete first
            Dim deleteSQL As String = "DELETE FROM " & _tableNameDB & " WHERE PARENT_IDKEY=@PARENT_IDKEY"

            ' Mirrors the SqlClient path: a delete, then numbered inserts, all in one transaction.
            ' On MySQL, rollback only undoes work on transactional storage engines such as InnoDB.
            tranMySQL = oConnMySQL.BeginTransaction()
            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(deleteSQL, oConnMySQL)
            With commandMySQL
                .Connection = oConnMySQL
                ' The MySQL provider also expects each command on a connection with an active
                ' transaction to be bound to it.
                .Transaction = tranMySQL
                .CommandType = CommandType.Text
                .CommandText = deleteSQL
                .Parameters.Clear()
                .Parameters.AddWithValue("@PARENT_IDKEY", _PARENT_IDKEY)
            End With

            commandMySQL.ExecuteNonQuery()
            commandMySQL.Dispose()

            Dim SeqNumCount As Integer = 1
            ' Insert
            For Each DataExtRec As DataExtRet In _tempDataExtRetList
                Dim insertSQL As String = "INSERT INTO " & _tableNameDB & " (OwnerID,DataExtName,DataExtType,DataExtValue,PARENT_IDKEY,SeqNum) VALUES (@OwnerID,@DataExtName,@DataExtType,@DataExtValue,@PARENT_IDKEY,@SeqNum)"

                commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(insertSQL, oConnMySQL)
                With commandMySQL
                    .Connection = oConnMySQL
                    .Transaction = tranMySQL
                    .CommandType = CommandType.Text
                    .CommandText = insertSQL
                    .Parameters.Clear()
                    .Parameters.AddWithValue("@OwnerID", DataExtRec.OwnerID)
                    .Parameters.AddWithValue("@DataExtName", DataExtRec.DataExtName)
                    .Parameters.AddWithValue("@DataExtType", DataExtRec.DataExtType)
                    .Parameters.AddWithValue("@DataExtValue", DataExtRec.DataExtValue)
                    .Parameters.AddWithValue("@PARENT_IDKEY", DataExtRec.PARENT_IDKEY)
                    .Parameters.AddWithValue("@SeqNum", SeqNumCount)
                End With
                commandMySQL.ExecuteNonQuery()
                commandMySQL.Dispose()
                SeqNumCount = SeqNumCount + 1
            Next
            tranMySQL.Commit()

        Catch ex As Exception
            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
            glog.LogEntry(gError, "Error populating DataExtDef. Table: " & _tableNameDB & ex.Message, gMyName, False)
            Call NewError("ModuleDLL", "DataExtDeDataExtDefPopulateMySqlfPopulateSql", ex.Message, "", Nothing)
            ' Rolling back restores the parent's previous rows when the table's engine supports
            ' transactions.
            If tranMySQL IsNot Nothing Then tranMySQL.Rollback()
        End Try


    End Sub
    Private Sub DataExtDefPopulateAccess(_tableNameDB As String, _PARENT_IDKEY As String, _tempDataExtRetList As List(Of DataExtRet))
        Dim tranAccess As OleDbTransaction = Nothing
        Try

            ' Delete first
            Dim deleteSQL As String = "DELETE FROM " & _tableNameDB & " WHERE PARENT_IDKEY=@PARENT_IDKEY"

            ' OleDb also requires each command on a connection with a pending local transaction to
            ' carry that transaction.
            tranAccess = oConnAccess.BeginTransaction()
            commandAccess = New OleDbCommand(deleteSQL, oConnAccess)
            With commandAccess
                .Connection = oConnAccess
                .Transaction = tranAccess
                .CommandType = CommandType.Text
                .CommandText = deleteSQL
                .Parameters.Clear()
                ' OleDb fills placeholders by position, so the single key value here lines up with
                ' the one placeholder in the DELETE.
                .Parameters.AddWithValue("@PARENT_IDKEY", _PARENT_IDKEY)
            End With

            commandAccess.ExecuteNonQuery()
            commandAccess.Dispose()

            Dim SeqNumCount As Integer = 1
            ' Insert
            For Each DataExtRec As DataExtRet In _tempDataExtRetList
                Dim insertSQL As String = "INSERT INTO " & _tableNameDB & " (OwnerID,DataExtName,DataExtType,DataExtValue,PARENT_IDKEY,SeqNum) VALUES (@OwnerID,@DataExtName,@DataExtType,@DataExtValue,@PARENT_IDKEY,@SeqNum)"

                commandAccess = New OleDbCommand(insertSQL, oConnAccess)
                With commandAccess
                    .Connection = oConnAccess
                    .Transaction = tranAccess
                    .CommandType = CommandType.Text
                    .CommandText = insertSQL
                    ' OleDb ignores parameter names and fills the six placeholders by position.
                    ' The AddWithValue calls below must stay in the same order as the column list
                    ' in the VALUES clause.
                    .Parameters.Clear()
                    .Parameters.AddWithValue("@OwnerID", DataExtRec.OwnerID)
                    .Parameters.AddWithValue("@DataExtName", DataExtRec.DataExtName)
                    .Parameters.AddWithValue("@DataExtType", DataExtRec.DataExtType)
                    .Parameters.AddWithValue("@DataExtValue", DataExtRec.DataExtValue)
                    .Parameters.AddWithValue("@PARENT_IDKEY", DataExtRec.PARENT_IDKEY)
                    .Parameters.AddWithValue("@SeqNum", SeqNumCount)
                End With
                commandAccess.ExecuteNonQuery()
                commandAccess.Dispose()
                SeqNumCount = SeqNumCount + 1
            Next
            ' Nothing is committed until every row is inserted, so a failure partway leaves the
            ' table as it was once the catch rolls back.
            tranAccess.Commit()

        Catch ex As Exception
            If commandAccess IsNot Nothing Then commandAccess.Dispose()
            glog.LogEntry(gError, "Error populating DataExtDef. Table: " & _tableNameDB & ex.Message, gMyName, False)
            Call NewError("ModuleDLL", "DataExtDefPopulateAccess", ex.Message, "", Nothing)
            If tranAccess IsNot Nothing Then tranAccess.Rollback()
        End Try

    End Sub


End Module
