Imports MySql.Data.MySqlClient
Imports SDKDatabase

''' <summary>
''' The error table, reports and custom fields against the local MariaDB (MYSQL_HOST, MYSQL_PORT,
''' MYSQL_USER, MYSQL_PASSWORD) and the QuickBooks stand-in, behind the licence check.
''' </summary>
Public Class ErrorsReportsDataExtTests
    Inherits TempAppDataTests

    ''' <summary>
    ''' A separate connection on the named database is opened for each call, apart from the module
    ''' connection, and each row comes back as an object array in column order with NULLs left as
    ''' DBNull.Value.
    ''' </summary>
    Private Shared Function Rows(sql As String, database As String) As List(Of Object())
        Dim result As New List(Of Object())
        Using connection As New MySqlConnection(ServerConnectionString() & ";database=" & database)
            connection.Open()
            Using reader As MySqlDataReader = New MySqlCommand(sql, connection).ExecuteReader()
                While reader.Read()
                    Dim values(reader.FieldCount - 1) As Object
                    reader.GetValues(values)
                    result.Add(values)
                End While
            End Using
        End Using
        Return result
    End Function

    ''' <summary>A MySQL database of the table catalogue, saved in the config, as a caller points the library at it.</summary>
    Private Shared Function DatabaseOfTheConfig(name As String) As Database
        ' The entry is looked up by the same name in the databases collection that NewDatabase
        ' returns, so callers can assign it straight to gDatabaseSchema before
        ' OpenDatabaseConnection.
        Return NewDatabase(name).databases.ItemExists(name)
    End Function

    Private Shared Sub DropDatabase(name As String)
        ' Each test calls this in Finally after CloseDatabaseConnectionModule, so the drop goes
        ' through the server connection string and not through the module connection.
        Call New QcDatabase().DropMySQLDatabase(name, ServerConnectionString())
    End Sub

    Private Shared Function NewCompanyFile(ParamArray rets() As String) As String
        ' A Guid in the name gives each test its own company file, so repeated or parallel runs
        ' never share one.
        Dim companyFile As String = Path.Combine(Path.GetTempPath(), "sdkrep_" & Guid.NewGuid().ToString("N") & ".qbw")
        ' The given Ret elements are joined inside one root, so the file holds only what the test
        ' passes in, for example a single ColorDef.
        File.WriteAllText(companyFile, "<QBCompanyFile>" & String.Concat(rets) & "</QBCompanyFile>")
        Return companyFile
    End Function

    ''' <summary>
    ''' Definition 7, named Color, is a STR255TYPE field assigned to Customer and Vendor; tests
    ''' rewrite it with Replace to assign it to other objects or to copy it as a second field.
    ''' </summary>
    Private Const ColorDef As String = "<DataExtDefRet><OwnerID>0</OwnerID><DataExtID>7</DataExtID><DataExtName>Color</DataExtName>" &
        "<DataExtType>STR255TYPE</DataExtType><AssignToObject>Customer</AssignToObject><AssignToObject>Vendor</AssignToObject></DataExtDefRet>"

    <Fact>
    Public Sub ErrorTable_IsWrittenReadAndCleared()
        ' The database is made before Try, so if making it fails, the drop in Finally never runs.
        NewDatabase("sdkrep_errors")
        Try
            Dim qb As New QBInterface
            Dim message As String = ""
            Assert.True(qb.OpenDatabaseConnectionByDBName("sdkrep_errors", message), message)

            ' The in-memory list is reset, one error is queued, and the queue is then written to
            ' error_table over the connection opened above.
            NewErrorList()
            NewError("Customer", "UpdateQB", "The name is already in use.", "80000001-1")
            PopulateErrorTables()

            Dim written As ErrorClass = Assert.Single(qb.GetRecordsFromErrorTable())
            Assert.Equal("Customer", written.TableName)
            Assert.Equal("UpdateQB", written.FunctionFail)
            Assert.Equal("The name is already in use.", written.ErrorMessage)
            ' TimeCreated must match the queued error's value, so the column keeps the timestamp
            ' unchanged.
            Assert.Equal(gErrorList.Single().TimeCreated, written.TimeCreated)
            Assert.True(qb.ClearRecordsFromErrorTable("sdkrep_errors", message), message)
            ' The check uses a separate connection, so the cleared table is seen from outside the
            ' module connection.
            Assert.Empty(Rows("SELECT * FROM error_table", "sdkrep_errors"))
        Finally
            CloseDatabaseConnectionModule()
            DropDatabase("sdkrep_errors")
        End Try
    End Sub

    <Fact>
    Public Sub Report_PopulateWritesEveryRowIntoItsTable()
        ' The report has one row of each kind: a TextRow with only a value, a DataRow with RowData
        ' and two ColData, and a TotalRow with ColData but no RowData; column 1 has no title value
        ' and column 2 is titled TOTAL.
        Dim companyFile As String = NewCompanyFile(
            "<ReportRet reportType=""ProfitAndLossStandard""><ReportTitle>Profit &amp; Loss</ReportTitle><ReportBasis>Accrual</ReportBasis>" &
            "<NumRows>3</NumRows><NumColumns>2</NumColumns><NumColTitleRows>1</NumColTitleRows>" &
            "<ColDesc colID=""1"" dataType=""STRTYPE""><ColTitle titleRow=""1"" /><ColType>Label</ColType></ColDesc>" &
            "<ColDesc colID=""2"" dataType=""AMTTYPE""><ColTitle titleRow=""1"" value=""TOTAL"" /><ColType>Amount</ColType></ColDesc>" &
            "<ReportData><TextRow rowNumber=""1"" value=""Income"" />" &
            "<DataRow rowNumber=""2""><RowData rowType=""account"" value=""Sales"" /><ColData colID=""1"" value=""Sales"" /><ColData colID=""2"" value=""150.00"" /></DataRow>" &
            "<TotalRow rowNumber=""3""><ColData colID=""1"" value=""Net Income"" /><ColData colID=""2"" value=""150.00"" /></TotalRow>" &
            "</ReportData></ReportRet>")
        ' The schema is set before the connection opens, because OpenDatabaseConnection reads
        ' gDatabaseSchema.
        gDatabaseSchema = DatabaseOfTheConfig("sdkrep_report")
        Try
            Assert.True(OpenDatabaseConnection())
            QBSession.Open(companyFile)
            Dim reports As New Reports
            reports.GetReportList()
            Dim report As New Report With {.ReportDisplayName = "P&L", .DatabaseTableName = "profit_loss"}
            ' Clone fills report from the catalogue's fixed Profit and Loss entry; the asserts
            ' below show the table name profit_loss set above is still used.
            reports.Clone(report, reports.GetFixedReportByReportName(Enumerations.qbReportName.RPT_PROFIT_AND_LOSS_STANDARD))

            Assert.True(report.Populate())

            ' Columns are named by ColType (Label and Amount), not by title, and three
            ' row-description columns follow them.
            Assert.Equal({"Label", "Amount", "RowCategory", "RowDataType", "RowDataValue"},
                         Rows("SELECT column_name FROM information_schema.columns WHERE table_schema = 'sdkrep_report' AND table_name = 'profit_loss' ORDER BY ordinal_position", "sdkrep_report").Select(Function(r) CStr(r(0))))
            Dim written = Rows("SELECT Label, Amount, RowCategory, RowDataType, RowDataValue FROM profit_loss", "sdkrep_report")
            Assert.Equal(3, written.Count)
            ' The TextRow has no ColData, so Label and Amount are NULL; its value goes to
            ' RowDataValue and RowDataType stays NULL.
            Assert.Equal(New Object() {DBNull.Value, DBNull.Value, "TextRow", DBNull.Value, "Income"}, written(0))
            ' The rowType account is stored as Account, so the row type goes through a lookup
            ' rather than being copied as written.
            Assert.Equal(New Object() {"Sales", "150.00", "DataRow", "Account", "Sales"}, written(1))
            ' The TotalRow has no RowData, yet it gets None and an empty string, unlike the
            ' TextRow's NULL type.
            Assert.Equal(New Object() {"Net Income", "150.00", "TotalRow", "None", ""}, written(2))
        Finally
            QBSession.Close()
            CloseDatabaseConnectionModule()
            DropDatabase("sdkrep_report")
            File.Delete(companyFile)
        End Try
    End Sub

    <Fact>
    Public Sub Reports_ListSaveAndLoadKeepTheChosenReports()
        Dim folder As String = Path.Combine(appDataPath, "IxlaTra", "IxlaTraDesktop")
        Dim reportFile As String = Path.Combine(folder, "ConfigReport.xml")
        ' Nothing here means no report file existed before, which decides between deleting and
        ' restoring it in Finally.
        Dim kept As String = If(File.Exists(reportFile), File.ReadAllText(reportFile), Nothing)
        ' Save writes into this folder and does not make it.
        Dim madeFolder As Boolean = Not Directory.Exists(Path.Combine(appDataPath, "IxlaTra"))
        Directory.CreateDirectory(folder)
        Try
            Dim reports As New Reports
            Dim catalogue As List(Of Report) = reports.GetReportList()
            Dim aging As Report = catalogue.Single(Function(r) r.ReportName = Enumerations.qbReportName.RPT_AR_AGING_SUMMARY)
            Assert.Equal(Enumerations.qbReportType.AGED_RECEIVABLE_OR_PAYABLE, aging.ReportType)
            ' No report name occurs twice in the catalogue, so Single by ReportName above cannot
            ' meet two matches.
            Assert.Equal(catalogue.Count, catalogue.Select(Function(r) r.ReportName).Distinct().Count())

            Dim chosen As New Report With {.ReportDisplayName = "AR aging", .DatabaseTableName = "ar_aging"}
            reports.Clone(chosen, aging)
            ' The filters are added after Clone, so what Load returns for them must come from Save
            ' and not from the catalogue.
            chosen.ReportFilters.EntityFullNameList.AddRange({"Joe Widgets", "Acme"})
            chosen.ReportFilters.ReportDateMacro = Enumerations.qbReportDateMacro.ThisMonth
            reports.reportListToRun.Add(chosen)
            reports.Save()

            Dim loaded As New Reports
            loaded.Load()
            Dim back As Report = loaded.GetReportToRunByDisplayName("AR aging")
            Assert.Equal("ar_aging", back.DatabaseTableName)
            Assert.Equal(Enumerations.qbReportName.RPT_AR_AGING_SUMMARY, back.ReportName)
            ' AllowsReportAsOf is never set on chosen directly, so a match shows that Clone copied
            ' it and Save and Load kept it.
            Assert.Equal(aging.AllowsReportAsOf, back.AllowsReportAsOf)
            Assert.Equal({"Joe Widgets", "Acme"}, back.ReportFilters.EntityFullNameList)
            Assert.Equal(Enumerations.qbReportDateMacro.ThisMonth, back.ReportFilters.ReportDateMacro)

            ' A save that stops on a report without filters leaves the saved reports in the file.
            reports.reportListToRun.Add(New Report With {.ReportDisplayName = "No filters", .ReportFilters = Nothing})
            reports.Save()
            Dim again As New Reports
            again.Load()
            ' The null-conditional keeps a missing report as an assert failure rather than a
            ' NullReferenceException.
            Assert.Equal("ar_aging", again.GetReportToRunByDisplayName("AR aging")?.DatabaseTableName)
        Finally
            ' The user's earlier report file is put back, or the file this test made is removed.
            If kept Is Nothing Then File.Delete(reportFile) Else File.WriteAllText(reportFile, kept)
            ' The IxlaTra tree is removed only if this test created it.
            If madeFolder Then Directory.Delete(Path.Combine(appDataPath, "IxlaTra"), True)
        End Try
    End Sub

    <Fact>
    Public Sub DataExtDefs_PopulateReadsTheDefinitionsAndRefreshWritesThem()
        Dim companyFile As String = NewCompanyFile(ColorDef)
        gDatabaseSchema = DatabaseOfTheConfig("sdkrep_dataext")
        Try
            Assert.True(OpenDatabaseConnection())
            QBSession.Open(companyFile)
            Dim defs As New DataExtDefs

            ' Populate reads the definitions into memory only; the empty dataextdef table checked
            ' below shows it writes nothing to the database.
            Assert.True(defs.Populate())
            ' Color is the only definition for both Vendor and Customer, so it sits at position 1
            ' for each.
            Assert.Equal(1L, defs.GetCustomFieldPosition("Color", "Vendor"))
            Assert.Equal("Color", defs.GetCustomFieldNameByPosition(1, "Customer"))
            Assert.Empty(Rows("SELECT * FROM dataextdef", "sdkrep_dataext"))

            Assert.True(defs.RefreshFromQB())
            Dim written = Assert.Single(Rows("SELECT DataExtID, OwnerID, DataExtName, DataExtType, AssignToObject FROM dataextdef", "sdkrep_dataext"))
            ' The AssignToObject values are each followed by a colon, so Customer and Vendor give
            ' Customer:Vendor:, and the IDs are stored as text.
            Assert.Equal(New Object() {"7", "0", "Color", "STR255TYPE", "Customer:Vendor:"}, written)
        Finally
            QBSession.Close()
            CloseDatabaseConnectionModule()
            DropDatabase("sdkrep_dataext")
            File.Delete(companyFile)
        End Try
    End Sub

    <Fact>
    Public Sub DataExtDefs_UpdateQBSendsTheRowsMarkedAddAndDelete()
        Dim companyFile As String = NewCompanyFile(ColorDef)
        gDatabaseSchema = DatabaseOfTheConfig("sdkrep_defupdate")
        Try
            Assert.True(OpenDatabaseConnection())
            ' The Color row, which already exists in the company file, is marked delete, and a new
            ' Size row is marked add; afterwards both the file and the table should hold only
            ' Size.
            Execute("INSERT INTO dataextdef (DataExtID, OwnerID, DataExtName, DataExtType, AssignToObject, Operation) VALUES " &
                    "('7', '0', 'Color', 'STR255TYPE', 'Customer:Vendor:', 'delete'), ('1', '0', 'Size', 'STR255TYPE', 'Vendor:', 'add')", "sdkrep_defupdate")
            QBSession.Open(companyFile)
            ' UpdateQB reads these globals; gRefreshDatabase is reset in Finally so later tests do
            ' not inherit it.
            gRefreshDatabase = True
            gCurrentTableNameDB = "dataextdef"

            Assert.True(New DataExtDefs().UpdateQB())
            ' The session is closed before the file is read; Finally calls Close again on the
            ' session that is already closed.
            QBSession.Close()

            Assert.Equal({"Size"}, System.Xml.Linq.XElement.Load(companyFile).Elements("DataExtDefRet").Select(Function(d) d.Element("DataExtName").Value))
            Assert.Equal({"Size"}, Rows("SELECT DataExtName FROM dataextdef", "sdkrep_defupdate").Select(Function(r) CStr(r(0))))
        Finally
            gRefreshDatabase = False
            QBSession.Close()
            CloseDatabaseConnectionModule()
            DropDatabase("sdkrep_defupdate")
            File.Delete(companyFile)
        End Try
    End Sub

    <Fact>
    Public Sub DataExt_CustomerCustomFieldIsAddedModifiedAndDeleted()
        Dim companyFile As String = NewCompanyFile(ColorDef)
        ' gPrintCustomFieldName is global, so it is saved here and restored in Finally; with it
        ' False, values are the bare value Red, with no field name.
        Dim printName As Boolean = gPrintCustomFieldName
        Try
            gPrintCustomFieldName = False
            Dim custs As New Customers
            QBSession.Open(companyFile)
            ' The customer comes back as written, with CustomField1 holding the value of the first
            ' Customer definition, Color.
            Dim added As Customer = custs.UpdateQuickBooks(New Customer With {.Name = "Joe Widgets", .IsActive = "True", .CustomField1 = "Red", .Operation = "Add"}).Single()
            Assert.Equal("Red", added.CustomField1)

            added.CustomField1 = "Blue"
            added.Operation = "Update"
            Assert.Equal("Blue", custs.UpdateQuickBooks(added).Single().CustomField1)

            ' The customer is read again by ListID, so the clearing update starts from the stored
            ' record rather than the returned object.
            Dim changed As Customer = custs.GetCustomerByListIDs(added.ListID).Single()
            changed.CustomField1 = ""
            changed.Operation = "Update"
            Assert.Equal("", custs.UpdateQuickBooks(changed).Single().CustomField1)
            QBSession.Close()
            ' Clearing the field to an empty string removes the DataExtRet completely instead of
            ' storing an empty value.
            Assert.Empty(System.Xml.Linq.XElement.Load(companyFile).Descendants("DataExtRet"))
        Finally
            QBSession.Close()
            gPrintCustomFieldName = printName
            File.Delete(companyFile)
        End Try
    End Sub

    ''' <summary>Vendors (like Employees, Estimates, ...) build the DataExt request from the owner's table and ID, with no position.</summary>
    <Fact>
    Public Sub DataExt_HandlerPassingItsTableAndIDSetsTheCustomField()
        Dim companyFile As String = NewCompanyFile(ColorDef)
        Try
            QBSession.Open(companyFile)
            ' The definitions are loaded before the handler runs; the value Color:Red names its
            ' field itself, so no position is needed.
            GetDataExtDefFromQB()
            Dim added As Vendor = New Vendors().UpdateQuickBooks(New Vendor With {.Name = "Acme Supplies", .IsActive = "True", .CustomField1 = "Color:Red", .Operation = "Add"}).Single()
            Assert.Equal("Color:Red", added.CustomField1)
        Finally
            QBSession.Close()
            File.Delete(companyFile)
        End Try
    End Sub

    ''' <summary>A transaction's custom field goes out as TxnDataExtType and TxnID when UpdateQB adds the row.</summary>
    <Fact>
    Public Sub DataExt_TransactionAddedByUpdateQBGetsItsCustomField()
        ' The Vendor assignment becomes Estimate, so the Color definition applies to Customer and
        ' Estimate.
        Dim companyFile As String = NewCompanyFile(ColorDef.Replace("<AssignToObject>Vendor", "<AssignToObject>Estimate"))
        gDatabaseSchema = DatabaseOfTheConfig("sdkrep_txnext")
        Try
            Assert.True(OpenDatabaseConnection())
            Using command As New MySqlCommand("INSERT INTO estimate (TxnID, CustomerRef_FullName, CustomField1, Operation) VALUES ('1', 'Joe Widgets', 'Color:Red', 'add')", oConnMySQL)
                command.ExecuteNonQuery()
                ' PARENT_IDKEY 1 links this line to the estimate with TxnID 1, so the added
                ' estimate has a line.
                command.CommandText = "INSERT INTO estimatelineret (PARENT_IDKEY, ItemRef_FullName, Amount) VALUES ('1', 'Widget', 10)"
                command.ExecuteNonQuery()
            End Using
            QBSession.Open(companyFile)
            GetDataExtDefFromQB()
            ' UpdateQB takes its add rows from the table named here.
            gCurrentTableNameDB = "estimate"

            Assert.True(New Estimates().UpdateQB())
            QBSession.Close()

            ' The DataExtRet under the new EstimateRet shows that Color:Red was split into the
            ' name Color and the value Red.
            Dim ext As System.Xml.Linq.XElement = System.Xml.Linq.XElement.Load(companyFile).Element("EstimateRet").Element("DataExtRet")
            Assert.Equal("Color", ext.Element("DataExtName").Value)
            Assert.Equal("Red", ext.Element("DataExtValue").Value)
        Finally
            QBSession.Close()
            CloseDatabaseConnectionModule()
            DropDatabase("sdkrep_txnext")
            File.Delete(companyFile)
        End Try
    End Sub

    ''' <summary>With positions (no names in the values), an invoice's second custom field goes to the second definition.</summary>
    <Fact>
    Public Sub DataExt_InvoiceAddedByUpdateQBGetsItsCustomFieldsByPosition()
        ' The copy is definition 8, named Size, and is otherwise the same as Color.
        Dim sizeDef As String = ColorDef.Replace("<DataExtID>7</DataExtID><DataExtName>Color", "<DataExtID>8</DataExtID><DataExtName>Size")
        ' The Replace runs on both definitions together, so each is assigned to Customer and
        ' Invoice.
        Dim companyFile As String = NewCompanyFile((ColorDef & sizeDef).Replace("<AssignToObject>Vendor", "<AssignToObject>Invoice"))
        Dim printName As Boolean = gPrintCustomFieldName
        gDatabaseSchema = DatabaseOfTheConfig("sdkrep_invoiceext")
        Try
            gPrintCustomFieldName = False
            Assert.True(OpenDatabaseConnection())
            Using command As New MySqlCommand("INSERT INTO invoice (TxnID, CustomerRef_FullName, CustomField1, CustomField2, Operation) VALUES ('1', 'Joe Widgets', 'Red', 'Large', 'add')", oConnMySQL)
                command.ExecuteNonQuery()
                command.CommandText = "INSERT INTO invoicelineret (PARENT_IDKEY, ItemRef_FullName, Amount) VALUES ('1', 'Widget', 10)"
                command.ExecuteNonQuery()
            End Using
            QBSession.Open(companyFile)
            GetDataExtDefFromQB()
            gCurrentTableNameDB = "invoice"

            Assert.True(New Invoices().UpdateQB())
            QBSession.Close()

            Dim exts = System.Xml.Linq.XElement.Load(companyFile).Element("InvoiceRet").Elements("DataExtRet")
            ' The pairs are sorted because the order of the DataExtRet elements is not fixed; Red
            ' in CustomField1 goes to the first definition, Color, and Large in CustomField2 goes
            ' to the second, Size.
            Assert.Equal({"Color Red", "Size Large"}, exts.Select(Function(e) e.Element("DataExtName").Value & " " & e.Element("DataExtValue").Value).OrderBy(Function(v) v).ToArray())
        Finally
            gPrintCustomFieldName = printName
            QBSession.Close()
            CloseDatabaseConnectionModule()
            DropDatabase("sdkrep_invoiceext")
            File.Delete(companyFile)
        End Try
    End Sub

End Class
