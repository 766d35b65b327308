Imports MySql.Data.MySqlClient
Imports SDKDatabase

''' <summary>
''' The sync jobs (Populate, RefreshFromQB, UpdateQB, record counts, latest date modified) through the
''' MySQL path, on the local MariaDB (MYSQL_HOST, MYSQL_PORT, MYSQL_USER, MYSQL_PASSWORD) and a company
''' file of the QuickBooks stand-in. Each test has its own company file and database.
''' </summary>
Public Class DatabaseJobsTests
    Inherits TempAppDataTests

    ''' <summary>
    ''' Runs a query against the named database on the server given by ServerConnectionString and
    ''' returns every row. The adapter opens and closes the connection by itself, and Using disposes
    ''' it.
    ''' </summary>
    Private Shared Function Query(sql As String, database As String) As DataTable
        Using connection As New MySqlConnection(ServerConnectionString() & ";database=" & database)
            Dim table As New DataTable
            Call New MySqlDataAdapter(sql, connection).Fill(table)
            Return table
        End Using
    End Function

    ''' <summary>
    ''' Makes the database with the library's tables, saves it as a Database entry of the config and opens it by
    ''' name, as a caller does; the job globals start from their defaults.
    ''' </summary>
    Private Shared Sub OpenDatabase(database As String, Optional setOperationFieldToResult As Boolean = False)
        ' NewDatabase returns a Config holding the new database entry. The flag is set on it
        ' before Save, so the entry read by OpenDatabaseConnectionByDBName carries it, and a
        ' failed open shows its message as the assertion text.
        Dim config As Config = NewDatabase(database)
        config.SetOperationFieldToResult = setOperationFieldToResult
        config.Save()
        Dim message As String = ""
        Assert.True(New QBInterface().OpenDatabaseConnectionByDBName(database, message), message)
        ' These job globals outlive a test in the process, so each one is reset here: no append
        ' mode, no sub-tables, no rebuild, no refresh, and a new Task.
        gAppendData = ""
        gSupportSubTablesPopulate = False
        gCreateTablesFromScratch = False
        gRefreshDatabase = False
        gTask = New SDKQBConnection.Task
    End Sub

    Private Shared Sub Finish(companyFile As String, database As String)
        ' Closes the database connection, closes the QuickBooks session only when gConnected shows
        ' one open, then deletes the company file and drops the database, so a failed test leaves
        ' nothing behind for the next.
        CloseDatabaseConnectionModule()
        If gConnected Then QBSession.Close()
        File.Delete(companyFile)
        Execute("DROP DATABASE IF EXISTS " & database, "")
    End Sub

    Private Shared Function CheckRet(txnID As String, refNumber As String) As XElement
        ' A short check as QuickBooks returns it: a fixed bank account reference, date 2024-01-02
        ' and amount 12.50. Only TxnID and RefNumber change between calls.
        Return New XElement("CheckRet", New XElement("TxnID", txnID), New XElement("TimeCreated", "2024-01-02T10:00:00+00:00"),
            New XElement("TimeModified", "2024-01-02T10:00:00+00:00"), New XElement("EditSequence", "1704189600"),
            New XElement("AccountRef", New XElement("ListID", "A1-1"), New XElement("FullName", "Bank")), New XElement("TxnDate", "2024-01-02"),
            New XElement("Amount", "12.50"), New XElement("RefNumber", refNumber))
    End Function

    Private Shared Function Column(sql As String, database As String) As String()
        ' Returns the first column of each row as text, with NULL for a database null, so a whole
        ' table compares as one string array in row order.
        Return Query(sql, database).Rows.Cast(Of DataRow).Select(Function(r) If(IsDBNull(r(0)), "NULL", CStr(r(0)))).ToArray()
    End Function

    ' A known customer without TimeCreated is updated too: its SET list then starts at TimeModified.
    <Fact>
    Public Sub Populate_UpdatesKnownCustomersAndInsertsNewOnes()
        Dim database As String = "sdksync_populate"
        Dim sam As XElement = CustomerRet("30-1", "Sam Tools")
        sam.Element("TimeCreated").Remove()
        ' Before the load, 10-1 and 30-1 are stored with short names and 99-1 is not in the
        ' company file. Afterwards the known rows carry the QuickBooks name and IsActive 1, 20-1
        ' is inserted, and 99-1 is left as it was, with no IsActive, since gAppendData is empty.
        Dim companyFile As String = NewCompanyFile("Sync", CustomerRet("10-1", "Joe Widgets"), CustomerRet("20-1", "Ann Bolts"), sam)
        Try
            OpenDatabase(database)
            Execute("INSERT INTO customer (ListID, Name) VALUES ('10-1', 'Joe'), ('30-1', 'Sam'), ('99-1', 'Kept Ltd')", database)
            QBSession.Open(companyFile)

            Assert.True(New Customers().Populate())

            Assert.Equal({"10-1 Joe Widgets 1", "20-1 Ann Bolts 1", "30-1 Sam Tools 1", "99-1 Kept Ltd"},
                         Column("SELECT CONCAT_WS(' ', ListID, Name, IsActive) FROM customer ORDER BY ListID", database))
        Finally
            Finish(companyFile, database)
        End Try
    End Sub

    <Fact>
    Public Sub Populate_WithSubTables_WritesTheShipToAddresses()
        Dim database As String = "sdksync_subtables"
        Dim companyFile As String = NewCompanyFile("Sync", CustomerRet("10-1", "Joe Widgets",
            New XElement("ShipToAddress", New XElement("Name", "Depot"), New XElement("Addr1", "1 Dock Rd"), New XElement("DefaultShipTo", "true"))))
        Try
            OpenDatabase(database)
            ' Sub-tables are written only with gSupportSubTablesPopulate set. The ship-to address
            ' row carries the customer's ListID as PARENT_IDKEY.
            gSupportSubTablesPopulate = True
            QBSession.Open(companyFile)

            Assert.True(New Customers().Populate())

            Assert.Equal({"10-1 Depot 1 Dock Rd"}, Column("SELECT CONCAT_WS(' ', PARENT_IDKEY, Name, Addr1) FROM shiptoaddressret", database))
        Finally
            Finish(companyFile, database)
        End Try
    End Sub

    ' "del" empties the table (or makes it anew, with gCreateTablesFromScratch) first; any other text is a marker:
    ' the rows are marked, every record is inserted anew and the rows still marked are deleted.
    <Theory>
    <InlineData("del", False)>
    <InlineData("del", True)>
    <InlineData("run-7", False)>
    Public Sub Populate_ReplacesTheRowsWithDelOrAMarker(appendData As String, fromScratch As Boolean)
        ' All three cases share one database name; Finish drops it after each. In every case only
        ' the company file's customer remains: 99-1 is gone and 10-1 has the QuickBooks name.
        Dim database As String = "sdksync_append"
        Dim companyFile As String = NewCompanyFile("Sync", CustomerRet("10-1", "Joe Widgets"))
        Try
            OpenDatabase(database)
            Execute("INSERT INTO customer (ListID, Name) VALUES ('10-1', 'Joe'), ('99-1', 'Gone Ltd')", database)
            gAppendData = appendData
            gCreateTablesFromScratch = fromScratch
            QBSession.Open(companyFile)

            Assert.True(New Customers().Populate())

            Assert.Equal({"10-1 Joe Widgets"}, Column("SELECT CONCAT_WS(' ', ListID, Name) FROM customer", database))
        Finally
            Finish(companyFile, database)
        End Try
    End Sub

    ' A cancel during the write ends the load with False and keeps the marked rows the writer did not reach.
    <Fact>
    Public Sub TemplatePopulate_CancelledWithAMarkerKeepsTheRowsNotReached()
        Dim database As String = "sdksync_template_cancel"
        Dim companyFile As String = NewCompanyFile("Sync",
            New XElement("TemplateRet", New XElement("ListID", "T1-1"), New XElement("Name", "Invoice A"), New XElement("IsActive", "true")),
            New XElement("TemplateRet", New XElement("ListID", "T2-1"), New XElement("Name", "Invoice B"), New XElement("IsActive", "true")))
        Dim templates As New Templates
        ' The handler cancels at the first progress event. T1-1 is then in the table, and T2-1,
        ' marked but never reached, is kept rather than deleted.
        AddHandler templates.RecordEvent, Sub(sent As Integer, total As Integer) gCancel = True
        Try
            OpenDatabase(database)
            Execute("INSERT INTO template (ListID, Name) VALUES ('T2-1', 'Invoice B')", database)
            gAppendData = "run-9"
            QBSession.Open(companyFile)

            Assert.False(templates.Populate())

            Assert.Equal({"T1-1", "T2-1"}, Column("SELECT ListID FROM template ORDER BY ListID", database))
        Finally
            ' gCancel is a global, so it is cleared before Finish and no later job starts already
            ' cancelled.
            gCancel = False
            Finish(companyFile, database)
        End Try
    End Sub

    ' In "del" mode the table is cleared only once the database connection is open.
    <Fact>
    Public Sub TransferPopulateInBlocks_KeepsTheRowsWhenTheConnectionFails()
        Dim database As String = "sdksync_transfer_noconn"
        Dim companyFile As String = NewCompanyFile("Sync",
            New XElement("TransferRet", New XElement("TxnID", "X1-1"), New XElement("TxnDate", "2024-01-02"), New XElement("Amount", "5.00")),
            New XElement("TransferRet", New XElement("TxnID", "X2-1"), New XElement("TxnDate", "2024-01-03"), New XElement("Amount", "7.00")))
        Try
            OpenDatabase(database)
            Execute("INSERT INTO transfer (TxnID) VALUES ('X1-1'), ('X2-1')", database)
            gAppendData = "del"
            ' Block mode with one record per query, so the two transfers are asked for one at a
            ' time.
            gPopulateMultiThreading = True
            gTask.AmountRecordsPerQuery = 1
            QBSession.Open(companyFile)
            ' The schema's database name is changed after the setup connection is open, so the
            ' job's own connection goes to a database that does not exist. Populate returns False,
            ' and both stored rows must still be there.
            gDatabaseSchema.DbName = database & "_missing"

            Assert.False(New Transfers().Populate())

            Assert.Equal({"X1-1", "X2-1"}, Column("SELECT TxnID FROM transfer ORDER BY TxnID", database))
        Finally
            Finish(companyFile, database)
        End Try
    End Sub

    <Fact>
    Public Sub TransferTable_UpdateQBAddSendsTheDestinationAccount()
        Dim database As String = "sdksync_transfer_add"
        Dim companyFile As String = NewCompanyFile("Sync")
        Try
            OpenDatabase(database)
            ' A row marked add with both accounts. After UpdateQB the company file's TransferRet
            ' must hold A2-1 as the destination ListID.
            Execute("INSERT INTO transfer (TxnID, TxnDate, TransferFromAccountRef_ListID, TransferToAccountRef_ListID, Amount, Operation) " &
                    "VALUES ('new', '2024-01-02', 'A1-1', 'A2-1', 5, 'add')", database)
            ' gCurrentTableNameDB names the database table the UpdateQB job reads from, and it is
            ' set before the UpdateQB calls in these tests.
            gCurrentTableNameDB = "transfer"
            QBSession.Open(companyFile)

            Assert.True(New Transfers().UpdateQB())

            QBSession.Close()
            ' The session is closed before the company file is read. The null-conditional chain
            ' gives Nothing for a missing element, so an absent account fails the Equal instead of
            ' throwing.
            Assert.Equal("A2-1", CStr(XElement.Load(companyFile).Element("TransferRet")?.Element("TransferToAccountRef")?.Element("ListID")))
        Finally
            Finish(companyFile, database)
        End Try
    End Sub

    <Fact>
    Public Sub RefreshFromQB_WritesChangedCustomersAndRemovesDeletedOnes()
        Dim database As String = "sdksync_refresh"
        Dim changed As XElement = CustomerRet("20-1", "Ann Bolts Ltd")
        ' Only 20-1 has a TimeModified after the history date, and 30-1 is listed as deleted in
        ' QuickBooks.
        changed.SetElementValue("TimeModified", "2024-03-01T10:00:00+00:00")
        Dim companyFile As String = NewCompanyFile("Sync", CustomerRet("10-1", "Joe Widgets"), changed,
            New XElement("ListDeletedRet", New XElement("ListDelType", "Customer"), New XElement("ListID", "30-1"),
                         New XElement("TimeDeleted", "2024-03-01T10:00:00+00:00"), New XElement("FullName", "Old Nails")))
        Try
            OpenDatabase(database)
            Execute("INSERT INTO customer (ListID, Name, TimeModified) VALUES ('10-1', 'Joe', '2024-01-02 10:00:00'), " &
                    "('20-1', 'Ann Bolts', '2024-01-02 10:00:00'), ('30-1', 'Old Nails', '2024-01-02 10:00:00')", database)
            ' The history row gives the customer table a last-modified date of 2024-02-01.
            ' GetLatestDateModifiedTable loads it into gLatestDatetime before the refresh. Then
            ' 10-1, unchanged since, keeps its old name and has no IsActive, 20-1 is updated, and
            ' 30-1 is removed.
            Execute("INSERT INTO history (TableName, ModifiedDateTime) VALUES ('customer', '2024-02-01 00:00:00')", database)
            QBSession.Open(companyFile)
            Call New QBInterface().GetLatestDateModifiedTable("customer")

            Assert.True(New Customers().RefreshFromQB())

            Assert.Equal({"10-1 Joe 2024-01-02 10:00:00", "20-1 Ann Bolts Ltd 2024-03-01 10:00:00 1"},
                         Column("SELECT CONCAT_WS(' ', ListID, Name, TimeModified, IsActive) FROM customer ORDER BY ListID", database))
        Finally
            Finish(companyFile, database)
        End Try
    End Sub

    ' A refresh has no marker pass, so a row it brings again is updated even while an append marker is set.
    <Fact>
    Public Sub RefreshFromQB_UpdatesAKnownCustomerTypeWithAMarkerSet()
        Dim database As String = "sdksync_refresh_marker"
        Dim companyFile As String = NewCompanyFile("Sync", New XElement("CustomerTypeRet", New XElement("ListID", "CT-1"),
            New XElement("TimeCreated", "2024-01-02T10:00:00+00:00"), New XElement("TimeModified", "2024-03-01T10:00:00+00:00"),
            New XElement("EditSequence", "1709287200"), New XElement("Name", "Retail"), New XElement("FullName", "Retail"), New XElement("IsActive", "true")))
        Try
            OpenDatabase(database)
            Execute("INSERT INTO customertype (ListID, Name, TimeModified) VALUES ('CT-1', 'Shop', '2024-01-02 10:00:00')", database)
            Execute("INSERT INTO history (TableName, ModifiedDateTime) VALUES ('customertype', '2024-02-01 00:00:00')", database)
            ' Even with the marker set, the stored Shop row is expected as Retail after the
            ' refresh, still as a single row.
            gAppendData = "run-7"
            QBSession.Open(companyFile)
            Call New QBInterface().GetLatestDateModifiedTable("customertype")

            Assert.True(New CustomerTypes().RefreshFromQB())

            Assert.Equal({"CT-1 Retail"}, Column("SELECT CONCAT_WS(' ', ListID, Name) FROM customertype", database))
        Finally
            Finish(companyFile, database)
        End Try
    End Sub

    <Fact>
    Public Sub UpdateQB_SendsTheMarkedRowsAndSetsTheirOperationToTheResult()
        Dim database As String = "sdksync_update"
        Dim companyFile As String = NewCompanyFile("Sync", CustomerRet("10-1", "Joe Widgets"), CustomerRet("20-1", "Ann Bolts"))
        Try
            ' With setOperationFieldToResult the job writes each row's outcome into Operation, as
            ' the expected Added, Updated and Error values show.
            OpenDatabase(database, setOperationFieldToResult:=True)
            QBSession.Open(companyFile)
            Assert.True(New Customers().Populate())
            Execute("UPDATE customer SET Name = 'Joe Widgets Ltd', Operation = 'update' WHERE ListID = '10-1'", database)
            Execute("UPDATE customer SET Operation = 'delete' WHERE ListID = '20-1'", database)
            ' 'new' is the local ListID of the row to add. 90-1 is a delete for a customer the
            ' company file never had.
            Execute("INSERT INTO customer (ListID, Name, IsActive, Operation) VALUES ('new', 'Carl Nuts', 1, 'add'), ('90-1', 'Gone Co', 1, 'delete')", database)
            gRefreshDatabase = True
            gCurrentTableNameDB = "customer"

            Assert.True(New Customers().UpdateQB())

            ' Ann Bolts, deleted in QuickBooks, is gone from the table. Gone Co, which QuickBooks
            ' could not find, stays with Error.
            Assert.Equal({"Carl Nuts Added", "Gone Co Error", "Joe Widgets Ltd Updated"},
                         Column("SELECT CONCAT_WS(' ', Name, Operation) FROM customer ORDER BY Name", database))
            ' The added row no longer holds the local 'new' key after the update.
            Assert.DoesNotContain("new", Column("SELECT ListID FROM customer", database))
            QBSession.Close()
            Assert.Equal({"Carl Nuts", "Joe Widgets Ltd"},
                         XElement.Load(companyFile).Elements("CustomerRet").Select(Function(c) c.Element("Name").Value).OrderBy(Function(n) n).ToArray())
        Finally
            Finish(companyFile, database)
        End Try
    End Sub

    <Fact>
    Public Sub UpdateQB_InDelMode_RefreshesTheModifiedClassInItsOwnRow()
        Dim database As String = "sdksync_class_del"
        Dim companyFile As String = NewCompanyFile("Sync", New XElement("ClassRet", New XElement("ListID", "K1-1"),
            New XElement("TimeCreated", "2024-01-02T10:00:00+00:00"), New XElement("TimeModified", "2024-01-02T10:00:00+00:00"),
            New XElement("EditSequence", "1704189600"), New XElement("Name", "Walls"), New XElement("FullName", "Walls"),
            New XElement("IsActive", "true"), New XElement("Sublevel", "0")))
        Try
            OpenDatabase(database)
            ' In del mode the updated class must come back as one row under its ListID, carrying
            ' the new name, not as a second copy.
            gAppendData = "del"
            QBSession.Open(companyFile)
            Assert.True(New Classes().Populate())
            Execute("UPDATE class SET Name = 'Roofs', Operation = 'update' WHERE ListID = 'K1-1'", database)
            gRefreshDatabase = True
            gCurrentTableNameDB = "class"

            Assert.True(New Classes().UpdateQB())

            Assert.Equal({"K1-1 Roofs"}, Column("SELECT CONCAT_WS(' ', ListID, Name) FROM class", database))
        Finally
            Finish(companyFile, database)
        End Try
    End Sub

    <Fact>
    Public Sub UpdateQB_InDelMode_RefreshesTheModifiedVehicleInItsOwnRow()
        Dim database As String = "sdksync_vehicle_del"
        Dim companyFile As String = NewCompanyFile("Sync", New XElement("VehicleRet", New XElement("ListID", "V1-1"),
            New XElement("TimeCreated", "2024-01-02T10:00:00+00:00"), New XElement("TimeModified", "2024-01-02T10:00:00+00:00"),
            New XElement("EditSequence", "1704189600"), New XElement("Name", "Van"), New XElement("IsActive", "true")))
        Try
            OpenDatabase(database)
            gAppendData = "del"
            QBSession.Open(companyFile)
            ' Vehicles go through the same del-mode path as classes: after UpdateQB the table must
            ' still hold V1-1 once, named Truck.
            Assert.True(New Vehicles().Populate())
            Execute("UPDATE vehicle SET Name = 'Truck', Operation = 'update' WHERE ListID = 'V1-1'", database)
            gRefreshDatabase = True
            gCurrentTableNameDB = "vehicle"

            Assert.True(New Vehicles().UpdateQB())

            Assert.Equal({"V1-1 Truck"}, Column("SELECT CONCAT_WS(' ', ListID, Name) FROM vehicle", database))
        Finally
            Finish(companyFile, database)
        End Try
    End Sub

    <Fact>
    Public Sub Populate_StoresTheCompanysAccountantCopyFlagAsQuickBooksSendsIt()
        Dim database As String = "sdksync_company"
        Dim companyFile As String = NewCompanyFile("Sync")
        Dim company As XElement = XElement.Load(companyFile)
        company.Element("CompanyRet").Add(New XElement("AccountantCopy", New XElement("AccountantCopyExists", "false")))
        company.Save(companyFile)
        Try
            OpenDatabase(database)
            QBSession.Open(companyFile)

            Assert.True(New Company().Populate())

            ' AccountantCopyExists false in the XML is expected to be stored as 0 in the
            ' AccountantCopy column.
            Assert.Equal({"Sync 0"}, Column("SELECT CONCAT_WS(' ', CompanyName, AccountantCopy) FROM company", database))
        Finally
            Finish(companyFile, database)
        End Try
    End Sub

    <Fact>
    Public Sub GetAddUpdateDeleteRecordCount_CountsTheRowsByOperation()
        Dim database As String = "sdksync_counts"
        Try
            OpenDatabase(database)
            ' Rows are counted by their Operation value: two add, one update, one delete, and the
            ' NULL row counts nowhere. The single delete in the check table shows that a table
            ' with a reserved name is counted as well.
            Execute("INSERT INTO customer (ListID, Operation) VALUES ('1', 'add'), ('2', 'add'), ('3', 'update'), ('4', 'delete'), ('5', NULL)", database)
            Execute("INSERT INTO `check` (TxnID, Operation) VALUES ('6', 'delete')", database)
            Dim tables As New QBTables

            ' The counts are written into the QBTable entries of the given QBTables, which are
            ' looked up below by database table name.
            Call New QBInterface().GetAddUpdateDeleteRecordCount(tables, gDatabaseSchema)

            Dim customer As QBTable = tables.GetTableByTableNameDB("customer")
            Assert.Equal({2, 1, 1}, {customer.InsertCount, customer.UpdateCount, customer.DeleteCount})
            Assert.Equal(1, tables.GetTableByTableNameDB("check").DeleteCount)
        Finally
            Execute("DROP DATABASE IF EXISTS " & database, "")
        End Try
    End Sub

    <Fact>
    Public Sub GetLatestDateModifiedTable_ReadsTheTablesRowOfTheHistory()
        Dim database As String = "sdksync_history"
        Try
            OpenDatabase(database)
            Execute("INSERT INTO history (TableName, ModifiedDateTime) VALUES ('invoice', '2024-05-06 07:08:09'), ('customer', '2024-02-01 12:30:00')", database)

            Dim latest As Date = New QBInterface().GetLatestDateModifiedTable("customer")

            ' The customer row's 2024-02-01 12:30:00 is returned, not the later invoice date, so
            ' the lookup goes by table name and not by the latest date overall. The same value is
            ' left in gLatestDatetime, which the refresh tests set before RefreshFromQB.
            Assert.Equal(New Date(2024, 2, 1, 12, 30, 0), latest)
            Assert.Equal(latest, gLatestDatetime)
        Finally
            ' No QuickBooks session or company file was opened here, so only the connection is
            ' closed before the drop.
            CloseDatabaseConnectionModule()
            Execute("DROP DATABASE IF EXISTS " & database, "")
        End Try
    End Sub

    ' check is a reserved word in MySQL: the append modes and the Operation update must quote it.
    <Theory>
    <InlineData("del")>
    <InlineData("run-7")>
    Public Sub CheckTable_PopulateReplacesTheRowsWithDelOrAMarker(appendData As String)
        Dim database As String = "sdksync_check_append"
        Dim companyFile As String = NewCompanyFile("Sync", CheckRet("C1-1", "101"))
        Try
            OpenDatabase(database)
            ' The test's own SQL quotes check with backticks as well.
            Execute("INSERT INTO `check` (TxnID, RefNumber) VALUES ('C1-1', '100'), ('C9-1', '900')", database)
            gAppendData = appendData
            QBSession.Open(companyFile)

            Assert.True(New Checks().Populate())

            ' In both modes C9-1 is gone and C1-1 holds the new RefNumber 101.
            Assert.Equal({"C1-1 101"}, Column("SELECT CONCAT_WS(' ', TxnID, RefNumber) FROM `check`", database))
        Finally
            Finish(companyFile, database)
        End Try
    End Sub

    ' QuickBooks writes amounts with a dot whatever the culture of the machine, and a line of an item group is
    ' tied to the group's line.
    <Fact>
    Public Sub CheckTable_PopulateWithSubTablesStoresTheAmountAndTheGroupOfTheLines()
        Dim database As String = "sdksync_check_lines"
        Dim check As XElement = CheckRet("C1-1", "101")
        check.Add(New XElement("ItemGroupLineRet", New XElement("TxnLineID", "G1-1"),
            New XElement("ItemGroupRef", New XElement("ListID", "IG-1"), New XElement("FullName", "Kit")), New XElement("Quantity", "1"),
            New XElement("ItemLineRet", New XElement("TxnLineID", "L1-1"), New XElement("ItemRef", New XElement("FullName", "Bolt")), New XElement("Quantity", "2"))))
        Dim companyFile As String = NewCompanyFile("Sync", check)
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            OpenDatabase(database)
            gSupportSubTablesPopulate = True
            QBSession.Open(companyFile)
            ' The culture is switched to de-DE, whose decimal separator is a comma, only after
            ' setup, so that only the job runs under it. Finally puts the old culture back.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")

            Assert.True(New Checks().Populate())

            ' The amount comes back as 12.50000, at the column's decimals, so the dot in the XML
            ' was read as the decimal point.
            Assert.Equal({"C1-1 12.50000"}, Column("SELECT CONCAT_WS(' ', TxnID, Amount) FROM `check`", database))
            ' The item line inside the group gets the check's TxnID as PARENT_IDKEY and the group
            ' line's TxnLineID as GroupPARENT_IDKEY.
            Assert.Equal({"L1-1 C1-1 G1-1"}, Column("SELECT CONCAT_WS(' ', TxnLineID, PARENT_IDKEY, GroupPARENT_IDKEY) FROM itemlineret", database))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
            Finish(companyFile, database)
        End Try
    End Sub

    ' A bill's item lines reach their table: each line's SeqNum is a number, not text.
    <Fact>
    Public Sub BillTable_PopulateWithSubTablesStoresTheItemLines()
        Dim database As String = "sdksync_bill_lines"
        Dim companyFile As String = NewCompanyFile("Sync", New XElement("BillRet", New XElement("TxnID", "B1-1"),
            New XElement("TimeCreated", "2024-01-02T10:00:00+00:00"), New XElement("TimeModified", "2024-01-02T10:00:00+00:00"),
            New XElement("EditSequence", "1704189600"), New XElement("VendorRef", New XElement("FullName", "Acme")), New XElement("TxnDate", "2024-01-02"),
            New XElement("ItemLineRet", New XElement("TxnLineID", "L1-1"), New XElement("ItemRef", New XElement("FullName", "Bolt")), New XElement("Quantity", "2"))))
        Try
            OpenDatabase(database)
            gSupportSubTablesPopulate = True
            QBSession.Open(companyFile)

            Assert.True(New Bills().Populate())

            ' The line reaches itemlineret with the bill's TxnID as its parent.
            Assert.Equal({"L1-1 B1-1"}, Column("SELECT CONCAT_WS(' ', TxnLineID, PARENT_IDKEY) FROM itemlineret", database))
        Finally
            Finish(companyFile, database)
        End Try
    End Sub

    ' QuickBooks sends amounts with a point, whatever the regional settings of the machine. A memo that comes
    ' again with no linked transactions loses the links stored for it.
    <Fact>
    Public Sub CreditMemoTable_PopulateStoresTheAmountsUnderACommaDecimalCulture()
        Dim database As String = "sdksync_creditmemo_culture"
        Dim companyFile As String = NewCompanyFile("Sync", New XElement("CreditMemoRet", New XElement("TxnID", "M1-1"),
            New XElement("TimeCreated", "2024-01-02T10:00:00+00:00"), New XElement("TimeModified", "2024-01-02T10:00:00+00:00"),
            New XElement("EditSequence", "1704189600"), New XElement("TxnDate", "2024-01-02"), New XElement("Subtotal", "12.50")))
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            OpenDatabase(database)
            ' A linked transaction is stored for M1-1, but the memo comes with none, so that row
            ' must be gone after the load.
            Execute("INSERT INTO linkedtxnret (TxnID, PARENT_IDKEY) VALUES ('I9-1', 'M1-1')", database)
            gSupportSubTablesPopulate = True
            QBSession.Open(companyFile)
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")

            Assert.True(New CreditMemos().Populate())

            Threading.Thread.CurrentThread.CurrentCulture = culture
            Assert.Equal({"M1-1 12.50000"}, Column("SELECT CONCAT_WS(' ', TxnID, Subtotal) FROM creditmemo", database))
            Assert.Empty(Column("SELECT TxnID FROM linkedtxnret", database))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
            Finish(companyFile, database)
        End Try
    End Sub

    <Fact>
    Public Sub CheckTable_UpdateQBSetsTheOperationToTheResult()
        Dim database As String = "sdksync_check_update"
        Dim companyFile As String = NewCompanyFile("Sync", CheckRet("C1-1", "101"))
        Try
            OpenDatabase(database, setOperationFieldToResult:=True)
            QBSession.Open(companyFile)
            Assert.True(New Checks().Populate())
            ' Every check row is marked update with RefNumber 102, and C9-9 is a delete for a
            ' transaction QuickBooks lacks. The expected results are Updated and Error.
            Execute("UPDATE `check` SET RefNumber = '102', Operation = 'update'", database)
            Execute("INSERT INTO `check` (TxnID, Operation) VALUES ('C9-9', 'delete')", database)
            gRefreshDatabase = True
            gCurrentTableNameDB = "check"

            Assert.True(New Checks().UpdateQB())

            Assert.Equal({"C1-1 102 Updated", "C9-9 Error"}, Column("SELECT CONCAT_WS(' ', TxnID, RefNumber, Operation) FROM `check` ORDER BY TxnID", database))
        Finally
            Finish(companyFile, database)
        End Try
    End Sub

    ' An estimate already stored is written again with UPDATE: Other must be written, and the stored lines of an
    ' estimate that has only a group must be replaced, not kept beside the new ones.
    <Fact>
    Public Sub EstimatePopulate_UpdatesOtherAndReplacesTheGroupLines()
        Dim database As String = "sdksync_estimate"
        Dim companyFile As String = NewCompanyFile("Sync", New XElement("EstimateRet", New XElement("TxnID", "E1-1"),
            New XElement("TimeCreated", "2024-01-02T10:00:00+00:00"), New XElement("TimeModified", "2024-01-02T10:00:00+00:00"),
            New XElement("CustomerRef", New XElement("FullName", "Joe Widgets")), New XElement("RefNumber", "E1"), New XElement("Other", "New"),
            New XElement("EstimateLineGroupRet", New XElement("TxnLineID", "G1"), New XElement("ItemGroupRef", New XElement("FullName", "Kit")),
                New XElement("EstimateLineRet", New XElement("TxnLineID", "L1"), New XElement("ItemRef", New XElement("FullName", "Bolt"))))))
        Try
            OpenDatabase(database)
            gSupportSubTablesPopulate = True
            ' The stored estimate has Other 'Old' and one line under group G1. After Populate,
            ' Other is New and the line table holds L1 once, not twice.
            Execute("INSERT INTO estimate (TxnID, RefNumber, Other) VALUES ('E1-1', 'E1', 'Old')", database)
            Execute("INSERT INTO estimatelineret (TxnLineID, ItemRef_FullName, PARENT_IDKEY, GroupPARENT_IDKEY) VALUES ('L1', 'Bolt', 'E1-1', 'G1')", database)
            QBSession.Open(companyFile)

            Assert.True(New Estimates().Populate())

            Assert.Equal({"E1-1 New"}, Column("SELECT CONCAT_WS(' ', TxnID, Other) FROM estimate", database))
            Assert.Equal({"L1 Bolt"}, Column("SELECT CONCAT_WS(' ', TxnLineID, ItemRef_FullName) FROM estimatelineret", database))
        Finally
            Finish(companyFile, database)
        End Try
    End Sub

    <Fact>
    Public Sub ItemSalesTaxTable_UpdateQBSendsTheDescriptionAndClass()
        Dim database As String = "sdksync_salestax_update"
        Dim companyFile As String = NewCompanyFile("Sync", New XElement("ItemSalesTaxRet", New XElement("ListID", "S1-1"),
            New XElement("TimeCreated", "2024-01-02T10:00:00+00:00"), New XElement("TimeModified", "2024-01-02T10:00:00+00:00"),
            New XElement("EditSequence", "1704189600"), New XElement("Name", "State Tax"), New XElement("IsActive", "true"), New XElement("TaxRate", "7.5")))
        Try
            OpenDatabase(database)
            QBSession.Open(companyFile)
            Assert.True(New ItemSalesTaxes().Populate())
            ' ItemDesc and ClassRef_FullName are changed in the table. The company file must then
            ' hold them as ItemDesc and ClassRef/FullName.
            Execute("UPDATE itemsalestax SET ItemDesc = 'State sales tax', ClassRef_FullName = 'East', Operation = 'update'", database)
            gCurrentTableNameDB = "itemsalestax"

            Assert.True(New ItemSalesTaxes().UpdateQB())

            QBSession.Close()
            Dim stored As XElement = XElement.Load(companyFile).Element("ItemSalesTaxRet")
            Assert.Equal("State sales tax", CStr(stored.Element("ItemDesc")))
            Assert.Equal("East", CStr(stored.Element("ClassRef")?.Element("FullName")))
        Finally
            Finish(companyFile, database)
        End Try
    End Sub

    ' A deposit line that names only the payment it deposits (its TxnID) sends that payment.
    <Fact>
    Public Sub DepositTable_UpdateQBSendsThePaymentOfALine()
        Dim database As String = "sdksync_deposit_update"
        Dim companyFile As String = NewCompanyFile("Sync")
        Try
            OpenDatabase(database)
            QBSession.Open(companyFile)
            Execute("INSERT INTO deposit (TxnID, DepositToAccountRef_FullName, Operation) VALUES ('D-1', 'Checking', 'add')", database)
            ' The line row keeps the payment's TxnID in TxnID and the deposit's in PARENT_IDKEY.
            ' The deposit sent to QuickBooks is expected to carry it as the line's PaymentTxnID.
            Execute("INSERT INTO depositlineret (TxnID, PARENT_IDKEY) VALUES ('P-1', 'D-1')", database)
            gCurrentTableNameDB = "deposit"

            Assert.True(New Deposits().UpdateQB())

            QBSession.Close()
            Assert.Equal("P-1", CStr(XElement.Load(companyFile).Element("DepositRet")?.Element("DepositLineRet")?.Element("PaymentTxnID")))
        Finally
            Finish(companyFile, database)
        End Try
    End Sub

    ' qbXML amounts always have a dot, whatever the culture of the machine, and a line of an item group is tied to
    ' the group's line.
    <Fact>
    Public Sub ItemReceiptTable_PopulateWithSubTablesStoresTheTotalAmountAndTheGroupOfTheLines()
        Dim database As String = "sdksync_itemreceipt"
        Dim companyFile As String = NewCompanyFile("Sync", New XElement("ItemReceiptRet", New XElement("TxnID", "R1-1"),
            New XElement("TimeCreated", "2024-01-02T10:00:00+00:00"), New XElement("TimeModified", "2024-01-02T10:00:00+00:00"),
            New XElement("EditSequence", "1704189600"), New XElement("VendorRef", New XElement("ListID", "V1-1")), New XElement("TxnDate", "2024-01-02"),
            New XElement("TotalAmount", "12.50"),
            New XElement("ItemGroupLineRet", New XElement("TxnLineID", "G1-1"), New XElement("ItemGroupRef", New XElement("FullName", "Kit")),
                New XElement("ItemLineRet", New XElement("TxnLineID", "L1-1"), New XElement("ItemRef", New XElement("FullName", "Bolt"))))))
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            OpenDatabase(database)
            gSupportSubTablesPopulate = True
            QBSession.Open(companyFile)
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")

            Assert.True(New ItemReceipts().Populate())

            Threading.Thread.CurrentThread.CurrentCulture = culture
            ' TotalAmount 12.50, read while de-DE was in force, must be stored as 12.50000. The
            ' group line's id is expected in GroupPARENT_IDKEY.
            Assert.Equal({"R1-1 12.50000"}, Column("SELECT CONCAT_WS(' ', TxnID, TotalAmount) FROM itemreceipt", database))
            Assert.Equal({"L1-1 R1-1 G1-1"}, Column("SELECT CONCAT_WS(' ', TxnLineID, PARENT_IDKEY, GroupPARENT_IDKEY) FROM itemlineret", database))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
            Finish(companyFile, database)
        End Try
    End Sub

    ' A receipt stored for the first time takes the INSERT: its Other and ExternalGUID are kept as on an UPDATE.
    <Fact>
    Public Sub SalesReceiptTable_PopulateStoresOtherAndExternalGUIDOfANewReceipt()
        Dim database As String = "sdksync_salesreceipt"
        Dim companyFile As String = NewCompanyFile("Sync", New XElement("SalesReceiptRet", New XElement("TxnID", "R1-1"),
            New XElement("TimeCreated", "2024-01-02T10:00:00+00:00"), New XElement("TimeModified", "2024-01-02T10:00:00+00:00"),
            New XElement("EditSequence", "1704189600"), New XElement("TxnDate", "2024-01-02"), New XElement("Other", "Counter 2"),
            New XElement("ExternalGUID", "{6B29FC40-CA47-1067-B31D-00DD010662DA}")))
        Try
            OpenDatabase(database)
            QBSession.Open(companyFile)

            Assert.True(New SalesReceipts().Populate())

            ' The braced GUID is kept as text with its braces, next to Other, on a receipt that
            ' was not stored before.
            Assert.Equal({"R1-1 Counter 2 {6B29FC40-CA47-1067-B31D-00DD010662DA}"}, Column("SELECT CONCAT_WS(' ', TxnID, Other, ExternalGUID) FROM salesreceipt", database))
        Finally
            Finish(companyFile, database)
        End Try
    End Sub

    ' An order row marked add is sent with the line group stored for it in salesorderlinegroupret.
    <Fact>
    Public Sub SalesOrderTable_UpdateQBAddsTheOrderWithItsLineGroup()
        Dim database As String = "sdksync_salesorder_group"
        Dim companyFile As String = NewCompanyFile("Sync")
        Try
            OpenDatabase(database)
            Execute("INSERT INTO salesorder (TxnID, CustomerRef_FullName, Operation) VALUES ('SO-LOCAL', 'Joe Widgets', 'add')", database)
            ' The group row is tied to the order through its local TxnID SO-LOCAL in PARENT_IDKEY.
            Execute("INSERT INTO salesorderlinegroupret (TxnLineID, ItemGroupRef_FullName, PARENT_IDKEY) VALUES ('-1', 'Kit', 'SO-LOCAL')", database)
            QBSession.Open(companyFile)
            gCurrentTableNameDB = "salesorder"

            Assert.True(New SalesOrders().UpdateQB())

            QBSession.Close()
            Dim stored As XElement = XElement.Load(companyFile).Element("SalesOrderRet")
            ' NotNull comes first, so a missing order fails here instead of showing up later as
            ' Nothing from the null-conditional chain.
            Assert.NotNull(stored)
            Assert.Equal("Kit", CStr(stored.Element("SalesOrderLineGroupRet")?.Element("ItemGroupRef")?.Element("FullName")))
        Finally
            Finish(companyFile, database)
        End Try
    End Sub

    ' A payment sent again with no applied transactions keeps none of its old applied rows, and an applied
    ' transaction keeps its discount class.
    <Fact>
    Public Sub ReceivePaymentTable_PopulateWithSubTablesReplacesTheAppliedRows()
        Dim database As String = "sdksync_receivepayment"
        ' The payment function builds a bare payment for a given TxnID, so two payments differ
        ' only in their id.
        Dim payment As Func(Of String, XElement) = Function(txnID) New XElement("ReceivePaymentRet", New XElement("TxnID", txnID),
            New XElement("TimeCreated", "2024-01-02T10:00:00+00:00"), New XElement("TimeModified", "2024-01-02T10:00:00+00:00"),
            New XElement("EditSequence", "1704189600"), New XElement("CustomerRef", New XElement("ListID", "10-1")),
            New XElement("TxnDate", "2024-01-02"), New XElement("TotalAmount", "5.00"))
        Dim applied As XElement = payment("P1-1")
        applied.Add(New XElement("AppliedToTxnRet", New XElement("TxnID", "I1-1"), New XElement("TxnType", "Invoice"),
            New XElement("Amount", "5.00"), New XElement("DiscountClassRef", New XElement("FullName", "East"))))
        Dim companyFile As String = NewCompanyFile("Sync", applied, payment("P2-1"))
        Try
            OpenDatabase(database)
            ' An old applied row for P2-1, which comes with no applied transactions, so it must be
            ' removed. P1-1's row is written with its discount class East.
            Execute("INSERT INTO appliedtotxnret (TxnID, PARENT_IDKEY) VALUES ('I9-1', 'P2-1')", database)
            gSupportSubTablesPopulate = True
            QBSession.Open(companyFile)

            Assert.True(New ReceivePayments().Populate())

            Assert.Equal({"I1-1 P1-1 East"}, Column("SELECT CONCAT_WS(' ', TxnID, PARENT_IDKEY, DiscountClassRef_FullName) FROM appliedtotxnret", database))
        Finally
            Finish(companyFile, database)
        End Try
    End Sub

    ' In "del" mode the table is emptied only once the database connection is open: a connection that cannot be
    ' opened leaves the rows as they were.
    <Fact>
    Public Sub CustomerMsgTable_PopulateInDelModeKeepsTheRowsWhenTheConnectionFails()
        Dim database As String = "sdksync_customermsg_del"
        Dim companyFile As String = NewCompanyFile("Sync", New XElement("CustomerMsgRet", New XElement("ListID", "M1-1"),
            New XElement("TimeCreated", "2024-01-02T10:00:00+00:00"), New XElement("TimeModified", "2024-01-02T10:00:00+00:00"),
            New XElement("EditSequence", "1704189600"), New XElement("Name", "Thanks"), New XElement("IsActive", "true")))
        Try
            OpenDatabase(database)
            Execute("INSERT INTO customermsg (ListID, Name) VALUES ('M9-1', 'Kept')", database)
            gAppendData = "del"
            ' The schema's port is set to 1 after setup, so the job's own connection fails. The
            ' test's queries go through ServerConnectionString, not the schema, and still reach
            ' the server.
            gDatabaseSchema.DbPort = "1"
            QBSession.Open(companyFile)

            Assert.False(New CustomerMsgs().Populate())

            Assert.Equal({"M9-1 Kept"}, Column("SELECT CONCAT_WS(' ', ListID, Name) FROM customermsg", database))
        Finally
            Finish(companyFile, database)
        End Try
    End Sub

End Class
