Imports MySql.Data.MySqlClient
Imports SDKDatabase

''' <summary>
''' QBInterface for a caller: browsing a database as the database explorer does, and the progress and cancel
''' events of a table job run through QBInterface's own handler objects, on the local MariaDB (MYSQL_HOST,
''' MYSQL_PORT, MYSQL_USER, MYSQL_PASSWORD) and the QuickBooks stand-in behind the licence check. The config
''' lives in a temporary appDataPath, so a real user's config is left alone.
''' </summary>
Public Class QBInterfaceTests
    Inherits TempAppDataTests

    ''' <summary>A company file of the stand-in with three customers, opened behind the licence check, and the database open by name.</summary>
    Private Shared Function OpenCustomerJob(qbi As QBInterface, database As String) As String
        ' Three customers, so a full job is expected to report the counts 1/3, 2/3 and 3/3 and to
        ' write the ListIDs 10-1, 20-1 and 30-1.
        Dim companyFile As String = NewCompanyFile("Events", {"10-1", "20-1", "30-1"}.Select(Function(id) CustomerRet(id, "Customer " & id)).ToArray())
        NewDatabase(database)
        Dim message As String = ""
        ' The returned message is passed to Assert.True, so a failed open shows why it failed.
        Assert.True(qbi.OpenDatabaseConnectionByDBName(database, message), message)
        ' These globals are module-level and carry over between tests, so each job resets them
        ' before it runs.
        gAppendData = ""
        gSupportSubTablesPopulate = False
        gTask = New SDKQBConnection.Task
        ' The QuickBooks session opens last, after the database is ready.
        QBSession.Open(companyFile)
        Return companyFile
    End Function

    Private Shared Function ListIDs(database As String) As String()
        Dim table As New DataTable
        ' A new connection reads the table, leaving the connection under test as it is.
        Using connection As New MySqlConnection(ServerConnectionString() & ";database=" & database)
            ' ORDER BY ListID gives a fixed order for the Equal assertions.
            Call New MySqlDataAdapter("SELECT ListID FROM customer ORDER BY ListID", connection).Fill(table)
        End Using
        Return table.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray()
    End Function

    Private Shared Sub Finish(companyFile As String, database As String)
        CloseDatabaseConnectionModule()
        ' Only a session that is still connected is closed.
        If gConnected Then QBSession.Close()
        File.Delete(companyFile)
        ' The drop runs with no database named, through the server connection.
        Execute("DROP DATABASE IF EXISTS " & database, "")
    End Sub

    <Fact>
    Public Sub DatabaseExplorer_OpensBrowsesAndClosesTheDatabaseByName()
        Dim database As String = "sdkqbi_browse"
        Try
            NewDatabase(database)
            Execute("INSERT INTO customer (ListID, Name) VALUES ('10-1', 'Joe Widgets'), ('20-1', 'Ann Bolts')", database)
            ' check is quoted with backticks because CHECK is a reserved word in MySQL.
            Execute("INSERT INTO `check` (TxnID, RefNumber) VALUES ('C1-1', '101')", database)
            Execute("INSERT INTO error_table (TableName) VALUES ('Customer')", database)
            Dim qbi As New QBInterface
            Dim message As String = ""

            qbi.OpenDatabaseConnectionForDatabaseExplorer(database)
            Dim customers As DataTable = qbi.GetTableDataRecordFromDatabaseByTableName("customer")
            Dim checks As DataTable = qbi.GetTableDataRecordFromDatabaseByTableName("check")
            ' The explorer's connection string is the one the error table is cleared through.
            Assert.True(qbi.ClearRecordsFromErrorTable(database, message), message)
            Dim errors As DataTable = qbi.GetTableDataRecordFromDatabaseByTableName("error_table")
            qbi.CloseDatabaseConnectionForDatabaseExplorer()

            Assert.Equal({"Joe Widgets", "Ann Bolts"}, customers.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Name"))))
            Assert.Equal("101", CStr(Assert.Single(checks.Rows.Cast(Of DataRow))("RefNumber")))
            Assert.Empty(errors.Rows)
            ' Closing the explorer must leave the shared oConnMySQL closed.
            Assert.Equal(ConnectionState.Closed, oConnMySQL.State)

            ' The same database is opened and closed again by name, and that path must leave
            ' oConnMySQL closed too.
            Assert.True(qbi.OpenDatabaseConnectionByDBName(database, message), message)
            qbi.CloseDatabaseConnection()
            Assert.Equal(ConnectionState.Closed, oConnMySQL.State)
        Finally
            CloseDatabaseConnectionModule()
            Execute("DROP DATABASE IF EXISTS " & database, "")
        End Try
    End Sub

    <Fact>
    Public Sub TableJob_ProgressReachesTheCallerOfQBInterface()
        Dim database As String = "sdkqbi_progress"
        Dim qbi As New QBInterface
        Dim counts As New List(Of String)
        Dim statuses As New List(Of String)
        AddHandler qbi.RecordEvent, Sub(sent, total) counts.Add(sent & "/" & total)
        ' cancel is ByRef, so a status handler could stop the job; this one only records the
        ' status.
        AddHandler qbi.StatusEvent, Sub(status As String, ByRef cancel As Boolean) statuses.Add(status)
        Dim companyFile As String = OpenCustomerJob(qbi, database)
        Try
            Assert.True(qbi.customer.Populate())

            ' One RecordEvent is expected per record, as the count sent so far over the total.
            Assert.Equal({"1/3", "2/3", "3/3"}, counts)
            Assert.Contains("Sending to database: Customer", statuses)
            Assert.Equal({"10-1", "20-1", "30-1"}, ListIDs(database))
        Finally
            Finish(companyFile, database)
        End Try
    End Sub

    <Fact>
    Public Sub TableJob_CancelledAfterTheFirstRecordStopsAndSaysSo()
        Dim database As String = "sdkqbi_cancel"
        Dim qbi As New QBInterface
        Dim cancelled As Integer = 0
        ' The first record's event sets cancel, so the job is expected to stop after one record,
        ' raise CancelEvent exactly once and leave only 10-1 written.
        AddHandler qbi.RecordEvent, Sub(sent, total) qbi.SetCancelVariable(True)
        AddHandler qbi.CancelEvent, Sub() cancelled += 1
        Dim companyFile As String = OpenCustomerJob(qbi, database)
        Try
            qbi.customer.Populate()

            Assert.Equal(1, cancelled)
            Assert.Equal({"10-1"}, ListIDs(database))
        Finally
            ' The cancel flag is cleared before cleanup, so it is not left set.
            qbi.SetCancelVariable(False)
            Finish(companyFile, database)
        End Try
    End Sub

End Class
