Imports Enumerations

''' <summary>
''' A caller's library jobs against the QuickBooks stand-in: the connection's company path, name and
''' close; reads with each kind of filter, counts and blocks; add and modify; delete. The tests begin
''' behind the licence check (QBSession) and each has its own company file.
''' </summary>
<Collection("QuickBooks session")>
Public Class ReadWriteTests

    ''' <summary>
    ''' Builds a stored record named after the table plus "Ret". Invoices are keyed by TxnID and
    ''' every other table by ListID. TimeCreated and TimeModified both take the given stamp, so a
    ''' filter on either date sees the same value. EditSequence is always "100", which is the stored
    ''' value that the stale-sequence test undercuts with "1".
    ''' </summary>
    Private Shared Function Ret(table As String, id As String, modified As String, ParamArray fields As Object()) As XElement
        Return New XElement(table & "Ret", New XElement(If(table = "Invoice", "TxnID", "ListID"), id), New XElement("TimeCreated", modified),
                            New XElement("TimeModified", modified), New XElement("EditSequence", "100"), fields)
    End Function

    ''' <summary>
    ''' Name keeps only the last colon-separated part of the full name. For example, "East:North" is
    ''' stored as Name "North" with FullName "East:North", the shape of a child under its parent.
    ''' Every record built here is active; an inactive one has to be built with Ret directly.
    ''' </summary>
    Private Shared Function Named(table As String, id As String, name As String, modified As String, ParamArray more As Object()) As XElement
        Return Ret(table, id, modified, New XElement("Name", name.Split(":"c).Last()), New XElement("FullName", name), New XElement("IsActive", "true"), more)
    End Function

    ''' <summary>
    ''' A reference carries both ListID and FullName, so the same record can be found by a filter on
    ''' either key.
    ''' </summary>
    Private Shared Function Ref(name As String, id As String, fullName As String) As XElement
        Return New XElement(name, New XElement("ListID", id), New XElement("FullName", fullName))
    End Function

    ''' <summary>
    ''' The modified argument is a bare date, and "T09:00:00+00:00" is appended so that TimeModified
    ''' becomes a full timestamp while TxnDate stays a date. For example, T-1 has TxnDate 2024-01-10
    ''' but is modified 2024-04-01, so the transaction-date and modified-date filters pick it
    ''' differently.
    ''' </summary>
    Private Shared Function Invoice(id As String, refNumber As String, txnDate As String, modified As String, customerID As String, customer As String, arAccountID As String) As XElement
        Return Ret("Invoice", id, modified & "T09:00:00+00:00", Ref("CustomerRef", customerID, customer), Ref("ARAccountRef", arAccountID, "Accounts Receivable"),
                   New XElement("TxnDate", txnDate), New XElement("RefNumber", refNumber))
    End Function

    ''' <summary>Five customers (one inactive), three classes, three invoices and a custom field for customers.</summary>
    Private Shared Function SampleCompanyFile() As String
        ' Class K-3 "East:North" is a child of K-1 "East", so customer C-4 counts under East with
        ' children. C-5 is built with Ret so that it can be inactive. Invoice T-3 belongs to C-6
        ' "Abercrombie, Kristy:Kitchen", a job under C-1, although no CustomerRet for C-6 exists.
        ' The two TransactionRet records, a customer invoice and a vendor bill, let the
        ' entity-type filter be told apart. The DataExtDefRet defines the custom field Colour on
        ' customers.
        Return NewCompanyFile("Rock Castle Construction", Named("Class", "K-1", "East", "2024-01-01T10:00:00+00:00"), Named("Class", "K-2", "West", "2024-01-01T10:00:00+00:00"),
                              Named("Class", "K-3", "East:North", "2024-01-01T10:00:00+00:00"),
                              Named("Customer", "C-1", "Abercrombie, Kristy", "2024-01-05T10:00:00+00:00", Ref("ClassRef", "K-1", "East")),
                              Named("Customer", "C-2", "Baker, Chris", "2024-02-10T10:00:00+00:00"),
                              Named("Customer", "C-3", "Cook, Brian", "2024-03-15T10:00:00+00:00", Ref("ClassRef", "K-2", "West")),
                              Named("Customer", "C-4", "Abbott, Ann", "2024-04-20T10:00:00+00:00", Ref("ClassRef", "K-3", "East:North")),
                              Ret("Customer", "C-5", "2024-05-25T10:00:00+00:00", New XElement("Name", "Zed Old"), New XElement("FullName", "Zed Old"), New XElement("IsActive", "false")),
                              Invoice("T-1", "1001", "2024-01-10", "2024-04-01", "C-1", "Abercrombie, Kristy", "AR-1"),
                              Invoice("T-2", "1002", "2024-02-10", "2024-02-11", "C-2", "Baker, Chris", "AR-2"),
                              Invoice("T-3", "2001", "2024-03-10", "2024-03-11", "C-6", "Abercrombie, Kristy:Kitchen", "AR-1"),
                              New XElement("TransactionRet", New XElement("TxnID", "T-1"), New XElement("TxnType", "Invoice"), Ref("EntityRef", "C-1", "Abercrombie, Kristy")),
                              New XElement("TransactionRet", New XElement("TxnID", "B-1"), New XElement("TxnType", "Bill"), Ref("EntityRef", "V-1", "Bolts Inc")),
                              New XElement("DataExtDefRet", New XElement("DataExtID", "D-1"), New XElement("OwnerID", "0"), New XElement("DataExtName", "Colour"),
                                           New XElement("DataExtType", "STR255TYPE"), New XElement("AssignToObject", "Customer")))
    End Function

    ''' <summary>
    ''' Sorting the names makes each assertion independent of the order the handler returns records
    ''' in.
    ''' </summary>
    Private Shared Function Names(customers As IEnumerable(Of Customer)) As String()
        Return customers.Select(Function(c) c.Name).OrderBy(Function(n) n).ToArray()
    End Function

    ''' <summary>
    ''' Sorts the ref numbers for the same reason Names does.
    ''' </summary>
    Private Shared Function Refs(invoices As IEnumerable(Of Invoice)) As String()
        Return invoices.Select(Function(i) i.RefNumber).OrderBy(Function(n) n).ToArray()
    End Function

    ''' <summary>
    ''' Closes only while gConnected is still True, because some tests close the session themselves.
    ''' The company file is deleted in every case so that no temp files are left behind.
    ''' </summary>
    Private Shared Sub Finish(companyFile As String)
        If gConnected Then QBSession.Close()
        File.Delete(companyFile)
    End Sub

    <Fact>
    Public Sub ConnectionGivesTheCompanyPathAndNameAndCloses()
        ' Each test builds its own company file, so a write in one test never reaches another.
        Dim companyFile As String = SampleCompanyFile()
        QBSession.Open(companyFile)
        Try
            Dim connection As New QBConnection
            Assert.Equal(companyFile, connection.GetCompanyPath())
            Assert.Equal("Rock Castle Construction", connection.GetCompanyName())

            ' The first CloseConnection returns True. After it, the connection reports not
            ' connected and an empty company path, and a second close returns False.
            Assert.True(connection.CloseConnection())
            Assert.False(connection.IsConnected())
            Assert.Equal("", connection.GetCompanyPath())
            Assert.False(connection.CloseConnection())
        Finally
            Finish(companyFile)
        End Try
    End Sub

    <Fact>
    Public Sub CustomersAreReadWithEachFilter()
        Dim companyFile As String = SampleCompanyFile()
        QBSession.Open(companyFile)
        Try
            Dim customers As New Customers
            Dim errorMsg As String = ""
            ' ActiveOnly leaves out C-5 "Zed Old", whose IsActive is false; InactiveOnly returns
            ' just that one, and All returns all five.
            Assert.Equal({"Abbott, Ann", "Abercrombie, Kristy", "Baker, Chris", "Cook, Brian"}, Names(customers.GetAllCustomer(qbActiveStatus.ActiveOnly)))
            Assert.Equal({"Zed Old"}, Names(customers.GetAllCustomer(qbActiveStatus.InactiveOnly)))
            Assert.Equal(5, customers.GetAllCustomer(qbActiveStatus.All).Count)
            ' MaxReturned:=2 caps the four active matches at two records.
            Assert.Equal(2, customers.GetAllCustomer(qbActiveStatus.ActiveOnly, MaxReturned:=2).Count)
            ' Takes one ListID plus a list of further IDs. C-5 comes back here although it is
            ' inactive.
            Assert.Equal({"Baker, Chris", "Zed Old"}, Names(customers.GetCustomerByListIDs("C-2", New List(Of String) From {"C-5"})))
            Assert.Equal({"Cook, Brian"}, Names(customers.GetCustomerByFullNames("Cook, Brian")))
            ' Only C-2 (Feb 10) and C-3 (Mar 15) fall inside Feb 1 to Mar 31 2024; C-1 (Jan 5) and
            ' C-4 (Apr 20) fall outside. A successful read leaves errorMsg empty.
            Assert.Equal({"Baker, Chris", "Cook, Brian"}, Names(customers.GetCustomersByDateRange(#2/1/2024#, #3/31/2024#, errorMsg:=errorMsg)))
            Assert.Equal("", errorMsg)
            ' "ab" matches the names "Abbott" and "Abercrombie" although both begin with a capital
            ' A.
            Assert.Equal({"Abbott, Ann", "Abercrombie, Kristy"}, Names(customers.GetCustomerByName("ab", qbMatchCriterion.StartsWith)))
            ' "er" is found inside "Abercrombie" and "Baker", but not in "Cook, Brian" or "Abbott,
            ' Ann".
            Assert.Equal({"Abercrombie, Kristy", "Baker, Chris"}, Names(customers.GetCustomerByName("er", qbMatchCriterion.Contains)))
            ' "Abbott" sorts before "Abe" because b comes before e, and "Cook" sorts after "Baz",
            ' so only Abercrombie and Baker lie in the range.
            Assert.Equal({"Abercrombie, Kristy", "Baker, Chris"}, Names(customers.GetCustomerByNameRange("Abe", "Baz")))
            Assert.Equal({"Abercrombie, Kristy"}, Names(customers.GetCustomerByClassListIDs("K-1")))
            Assert.Equal({"Cook, Brian"}, Names(customers.GetCustomerByClassFullNames("West")))
            ' With children, class K-1 "East" also takes K-3 "East:North", so C-4 joins C-1; C-3
            ' under West stays out.
            Assert.Equal({"Abbott, Ann", "Abercrombie, Kristy"}, Names(customers.GetCustomerByClassListIDWithChildren("K-1")))
            ' The names-only read returns the four active customers with an empty ListID on each.
            Dim namesOnly As List(Of Customer) = customers.GetCustomersNamesFromQB()
            Assert.Equal({"Abbott, Ann", "Abercrombie, Kristy", "Baker, Chris", "Cook, Brian"}, Names(namesOnly))
            Assert.All(namesOnly, Sub(c) Assert.Equal("", c.ListID))
        Finally
            Finish(companyFile)
        End Try
    End Sub

    <Fact>
    Public Sub InvoicesAreReadWithEachFilter()
        Dim companyFile As String = SampleCompanyFile()
        QBSession.Open(companyFile)
        Try
            Dim invoices As New Invoices
            ' Invoices are read without an active filter, so all three come back.
            Assert.Equal({"1001", "1002", "2001"}, Refs(invoices.GetAllInvoice()))
            Assert.Equal({"1002"}, Refs(invoices.GetInvoiceByRefNumbers("1002")))
            ' With the case-sensitive flag set, an exact ref number still matches.
            Assert.Equal({"2001"}, Refs(invoices.GetInvoiceByRefNumbers("2001", RefNumberCaseSensitive:=True)))
            ' Only T-1 has a TxnDate in January 2024 (the 10th).
            Assert.Equal({"1001"}, Refs(invoices.GetInvoiceTxnDateRange(#1/1/2024#, #1/31/2024#)))
            ' Only T-2 (modified 2024-02-11) falls between Jan 1 and Mar 1. T-1 is modified on Apr
            ' 1 even though its TxnDate is in January, and T-3 is modified on Mar 11.
            Assert.Equal({"1002"}, Refs(invoices.GetInvoiceModifiedDateRange(#1/1/2024#, #3/1/2024#)))
            ' T-3 is left out because its CustomerRef is C-6, not C-1.
            Assert.Equal({"1001"}, Refs(invoices.GetInvoiceByEntityListIDs("C-1")))
            Assert.Equal({"1002"}, Refs(invoices.GetInvoiceByEntityFullNames("Baker, Chris")))
            ' With children, "Abercrombie, Kristy" also matches the job "Abercrombie,
            ' Kristy:Kitchen", so T-3 joins T-1.
            Assert.Equal({"1001", "2001"}, Refs(invoices.GetInvoiceByEntityFullNameWithChildren("Abercrombie, Kristy")))
            ' T-1 and T-3 both post to AR-1, while T-2 posts to AR-2.
            Assert.Equal({"1001", "2001"}, Refs(invoices.GetInvoiceByAccountListIDs("AR-1")))
            ' "100" starts 1001 and 1002 but not 2001.
            Assert.Equal({"1001", "1002"}, Refs(invoices.GetInvoiceByRefNumberMatch("100", qbMatchCriterion.StartsWith)))
            ' Both bounds are included, so 1002 and 2001 match and 1001 falls below the range.
            Assert.Equal({"1002", "2001"}, Refs(invoices.GetInvoiceByRefNumberRange("1002", "2001")))
            ' The entity type goes out as its qbXML name, so only the customer's transaction comes back.
            Assert.Equal({"T-1"}, New Transactions().GetTransactionByEntityEntityTypes(qbEntityTypeFilter.qbCustomer).Select(Function(t) t.TxnID).ToArray())
        Finally
            Finish(companyFile)
        End Try
    End Sub

    <Fact>
    Public Sub UpdateQuickBooksDeletesTheListRecordsMarkedDelete()
        Dim stamp As String = "2024-02-10T10:00:00+00:00"
        ' One record is created for each list type whose delete goes through its UpdateQuickBooks,
        ' all with the same stamp.
        Dim companyFile As String = NewCompanyFile("Rock Castle Construction", Named("Employee", "E-1", "Ann", stamp), Named("ItemFixedAsset", "F-1", "Truck", stamp),
            Named("ItemPayment", "P-1", "Cash", stamp), Named("ItemSalesTaxGroup", "G-1", "County", stamp), Named("ItemSalesTax", "T-1", "State", stamp),
            Named("ItemSubtotal", "S-1", "Subtotal", stamp), Named("SalesTaxCode", "X-1", "Tax", stamp))
        QBSession.Open(companyFile)
        Try
            ' A ListID with Operation "delete" is all that a list-record delete is given.
            Call New Employees().UpdateQuickBooks(New Employee With {.ListID = "E-1", .Operation = "delete"})
            Call New ItemFixedAssets().UpdateQuickBooks(New ItemFixedAsset With {.ListID = "F-1", .Operation = "delete"})
            Call New ItemPayments().UpdateQuickBooks(New ItemPayment With {.ListID = "P-1", .Operation = "delete"})
            Call New ItemSalesTaxGroups().UpdateQuickBooks(New ItemSalesTaxGroup With {.ListID = "G-1", .Operation = "delete"})
            Call New ItemSalesTaxes().UpdateQuickBooks(New ItemSalesTax With {.ListID = "T-1", .Operation = "delete"})
            Call New ItemSubtotals().UpdateQuickBooks(New ItemSubtotal With {.ListID = "S-1", .Operation = "delete"})
            Call New SalesTaxCodes().UpdateQuickBooks(New SalesTaxCode With {.ListID = "X-1", .Operation = "delete"})
            ' The file is read only after Close, once the session's changes are on disk. Each of
            ' the seven deletes leaves one ListDeletedRet element.
            QBSession.Close()
            Assert.Equal(7, XElement.Load(companyFile).Elements("ListDeletedRet").Count())
        Finally
            Finish(companyFile)
        End Try
    End Sub

    <Fact>
    Public Sub NameRangesLeaveAnEmptyBoundOpen()
        Dim companyFile As String = NewCompanyFile("Rock Castle Construction", Named("Customer", "C-1", "Baker, Chris", "2024-02-10T10:00:00+00:00"),
            Named("Customer", "C-2", "Cook, Brian", "2024-02-10T10:00:00+00:00"), Named("ItemFixedAsset", "F-1", "Forklift", "2024-02-10T10:00:00+00:00"),
            Named("ItemFixedAsset", "F-2", "Truck", "2024-02-10T10:00:00+00:00"))
        QBSession.Open(companyFile)
        Try
            ' An empty upper bound leaves the range open above "C", so Cook is taken; Baker sorts
            ' below "C" and is left out.
            Assert.Equal({"Cook, Brian"}, Names(New Customers().GetCustomerByNameRange("C", "")))
            ' An empty lower bound leaves the range open below "G", so Forklift is taken and
            ' Truck, which sorts above "G", is left out.
            Assert.Equal({"Forklift"}, New ItemFixedAssets().GetItemFixedAssetByNameRange("", "G").Select(Function(a) a.Name))
        Finally
            Finish(companyFile)
        End Try
    End Sub

    <Fact>
    Public Sub BillsAndSalesOrdersAreReadWithTheirLinesByPaidStatus()
        ' Neither record carries any paid-status or line element, yet both are expected to pass
        ' the NotPaidOnly filter.
        Dim companyFile As String = NewCompanyFile("Rock Castle Construction",
            New XElement("BillRet", New XElement("TxnID", "B-1"), Ref("VendorRef", "V-1", "Timberloft"), New XElement("RefNumber", "B1")),
            New XElement("SalesOrderRet", New XElement("TxnID", "S-1"), Ref("ARAccountRef", "A-1", "Accounts Receivable"), New XElement("RefNumber", "S1")))
        QBSession.Open(companyFile)
        Try
            Assert.Equal({"B1"}, New Bills().GetAllBill(True, True, qbPaidStatus.NotPaidOnly).Select(Function(b) b.RefNumber))
            ' The bill is found through the FullName of its VendorRef.
            Assert.Equal({"B1"}, New Bills().GetBillByEntityFullNameWithChildren("Timberloft", True, PaidStatus:=qbPaidStatus.NotPaidOnly).Select(Function(b) b.RefNumber))
            ' The sales order is found through the FullName of its ARAccountRef.
            Assert.Equal({"S1"}, New SalesOrders().GetSalesOrderByAccountFullNameWithChildren("Accounts Receivable", True, PaidStatus:=qbPaidStatus.NotPaidOnly).Select(Function(s) s.RefNumber))
        Finally
            Finish(companyFile)
        End Try
    End Sub

    <Fact>
    Public Sub EstimatesAreReadByDateMacroAndPaidStatus()
        ' E-1 is dated on the day the test runs, so the Today macro finds it on any day; E-2 keeps
        ' a fixed 2024 date.
        Dim companyFile As String = NewCompanyFile("Rock Castle Construction",
            New XElement("EstimateRet", New XElement("TxnID", "E-1"), New XElement("TxnDate", Date.Today.ToString("yyyy-MM-dd")), New XElement("RefNumber", "E1")),
            New XElement("EstimateRet", New XElement("TxnID", "E-2"), New XElement("TxnDate", "2024-03-10"), New XElement("RefNumber", "E2")))
        QBSession.Open(companyFile)
        Try
            Dim estimates As New Estimates
            Assert.Equal({"E1"}, estimates.GetEstimateTxnDateMacro(qbDateMacro.Today).Select(Function(e) e.RefNumber))
            ' The range from Jan 1 2025 up to today takes E-1 and leaves out E-2, dated
            ' 2024-03-10.
            Assert.Equal({"E1"}, estimates.GetEstimateTxnDateRange(#1/1/2025#, Date.Today, PaidStatus:=qbPaidStatus.NotPaidOnly).Select(Function(e) e.RefNumber))
        Finally
            Finish(companyFile)
        End Try
    End Sub

    <Fact>
    Public Sub RecordsAreCountedAndReadInBlocks()
        Dim companyFile As String = SampleCompanyFile()
        QBSession.Open(companyFile)
        Try
            Dim customers As New Customers
            Dim invoices As New Invoices
            ' The count gives 4 although the file holds five customers, so the inactive C-5 is not
            ' counted; all three invoices are counted.
            Assert.Equal(4, customers.GetCustomerRecordCount())
            Assert.Equal(3, invoices.GetInvoiceRecordCount())

            Dim total, returned, remaining As Integer
            Dim errorMsg As String = ""
            ' The block reads cover all five customers, C-5 included. With a block size of 3 the
            ' first call gives total 5, returned 3 and remaining 2, and the queue holds 3 records.
            Dim first As Queue(Of Customer) = customers.StartRecordAndDataBlock(3, errorMsg, total, returned, remaining)
            Assert.Equal({5, 3, 2, 3}, {total, returned, remaining, first.Count})
            ' Returned is cumulative: after the second block it is 5, with remaining 0 and 2
            ' records in the queue.
            Dim second As Queue(Of Customer) = customers.ContinueRecordAndDataBlock(errorMsg, total, returned, remaining)
            Assert.Equal({5, 5, 0, 2}, {total, returned, remaining, second.Count})
            ' Together the two blocks hold each ListID exactly once, with no repeats and no gaps.
            Assert.Equal({"C-1", "C-2", "C-3", "C-4", "C-5"}, first.Concat(second).Select(Function(c) c.ListID).OrderBy(Function(id) id))
            ' A further Continue after remaining reached 0 returns nothing and sets errorMsg to
            ' "Completed".
            Assert.Empty(customers.ContinueRecordAndDataBlock(errorMsg))
            Assert.Equal("Completed", errorMsg)

            ' Three invoices in blocks of 2 give total 3, returned 2 and remaining 1.
            Dim page As Queue(Of Invoice) = invoices.StartRecordAndDataBlock(2, errorMsg, total, returned, remaining)
            Assert.Equal({3, 2, 1, 2}, {total, returned, remaining, page.Count})
            ' The second block holds the one invoice left, T-3.
            Assert.Equal({"T-3"}, invoices.ContinueRecordAndDataBlock(errorMsg, total, returned, remaining).Select(Function(i) i.TxnID))
            Assert.Equal({3, 3, 0}, {total, returned, remaining})
        Finally
            ' The global gTask is replaced with a new Task, so later tests start from a fresh Task
            ' and not from the one this test's block reads used.
            gTask = New SDKQBConnection.Task
            Finish(companyFile)
        End Try
    End Sub

    <Fact>
    Public Sub RecordsAreAddedAndModified()
        Dim companyFile As String = SampleCompanyFile()
        QBSession.Open(companyFile)
        Try
            Dim customers As New Customers
            ' The add returns the stored record, and Single requires exactly one. CustomField1
            ' uses the name:value form, where Colour is the custom field that the company file
            ' defines for customers.
            Dim customer As Customer = customers.UpdateQuickBooks(New Customer With {.Name = "Duncan, Dave", .CustomField1 = "Colour:Blue", .Operation = "add"}).Single()
            Assert.Equal("Colour:Blue", customer.CustomField1)
            customer.CustomField1 = "Colour:Green"
            ' The customer has no parent, so after the rename its FullName equals the new Name.
            customer.Name = "Duncan, David"
            customer.Operation = "update"
            Dim modified As Customer = customers.UpdateQuickBooks(customer).Single()
            Assert.Equal({"Colour:Green", "Duncan, David"}, {modified.CustomField1, modified.FullName})
            ' The job is placed under its parent by the parent's full name and is then read back
            ' by the "parent:job" full name.
            customers.UpdateQuickBooks(New Customer With {.Name = "Family Room", .ParentRef_FullName = "Duncan, David", .JobStatus = "InProgress", .JobStartDate = "2021-11-01",
                                                          .Phone = "415-555-6579", .BillAddress_Addr1 = "5647 Cypress Hill Rd", .Operation = "add"})
            Dim job As Customer = customers.GetCustomerByFullNames("Duncan, David:Family Room").Single()
            ' The job's ParentRef_ListID must equal the ListID that the parent received on its
            ' add.
            Assert.Equal({customer.ListID, "InProgress", "2021-11-01", "415-555-6579", "5647 Cypress Hill Rd"},
                         {job.ParentRef_ListID, job.JobStatus, job.JobStartDate, job.Phone, job.BillAddress_Addr1})

            Dim vendors As New Vendors
            Dim vendor As Vendor = vendors.UpdateQuickBooks(New Vendor With {.Name = "Acme", .Operation = "add"}).Single()
            vendor.CompanyName = "Acme Ltd"
            vendor.Operation = "update"
            Assert.Equal("Acme Ltd", vendors.UpdateQuickBooks(vendor).Single().CompanyName)
            ' Reading the vendor again by ListID shows that the change was stored and not only
            ' returned by the modify.
            Assert.Equal("Acme Ltd", vendors.GetVendorByListIDs(vendor.ListID).Single().CompanyName)

            Dim employees As New Employees
            Dim employee As Employee = employees.UpdateQuickBooks(New Employee With {.FirstName = "Dan", .LastName = "Miller", .Operation = "add"}).Single()
            employee.JobTitle = "Foreman"
            employee.Operation = "update"
            Assert.Equal("Foreman", employees.UpdateQuickBooks(employee).Single().JobTitle)

            Dim invoices As New Invoices
            ' IncludeLineItems:=True loads the lines, so the modify is sent with them.
            Dim invoice As Invoice = invoices.GetInvoiceByTxnIDs("T-2", IncludeLineItems:=True).Single()
            invoice.Memo = "Revised"
            invoice.Operation = "update"
            Dim updated As Invoice = invoices.UpdateQuickBooks(invoice).Single()
            ' The returned invoice has its Operation set to "Updated".
            Assert.Equal({"Revised", "Updated"}, {updated.Memo, updated.Operation})
            Dim newInvoice As New Invoice With {.CustomerRef_FullName = "Duncan, David:Family Room", .Memo = "Family room work", .Operation = "add"}
            newInvoice.invoiceLineRetList.Add(New InvoiceLineRet With {.ItemRef_FullName = "Installation", .Desc = "Install cabinets", .Quantity = "2", .Rate = "35"})
            newInvoice.invoiceLineRetList.Add(New InvoiceLineRet With {.ItemRef_FullName = "Repairs", .Amount = "15"})
            ' The new invoice is read back by the TxnID that the add returned, with its lines.
            Dim lines As List(Of InvoiceLineRet) = invoices.GetInvoiceByTxnIDs(invoices.UpdateQuickBooks(newInvoice).Single().TxnID, IncludeLineItems:=True).Single().invoiceLineRetList
            ' Values come back formatted: Rate "35" reads back as "35.00" and Amount "15" as
            ' "15.00", while Quantity stays "2".
            Assert.Equal({"Install cabinets", "2", "35.00", "15.00"}, {lines(0).Desc, lines(0).Quantity, lines(0).Rate, lines(1).Amount})
            ' Every stored line receives a TxnLineID.
            Assert.All(lines, Sub(l) Assert.NotEqual("", l.TxnLineID))

            Dim timeTrackings As New TimeTrackings
            Dim entry As TimeTracking = timeTrackings.UpdateQuickBooks(New TimeTracking With {.TxnDate = "2021-11-08", .EntityRef_FullName = "Dan T. Miller", .CustomerRef_FullName = "Duncan, David:Family Room",
                                                                   .Duration = "PT2H30M", .Notes = "Cabinets", .BillableStatus = "Billable", .Operation = "add"}).Single()
            Dim readEntry As TimeTracking = timeTrackings.GetTimeTrackingByTxnIDs(entry.TxnID).Single()
            Assert.Equal({"Duncan, David:Family Room", "Cabinets", "Billable"}, {readEntry.CustomerRef_FullName, readEntry.Notes, readEntry.BillableStatus})
            ' Hours 2 and Minutes 30 give "PT2H30M0S", with the seconds written out as 0S.
            Assert.Equal("PT2H30M0S", timeTrackings.AddToTimeTrackingList("", Hours:="2", Minutes:="30").Duration)
        Finally
            Finish(companyFile)
        End Try
    End Sub

    <Fact>
    Public Sub RecordsAreDeleted()
        Dim companyFile As String = SampleCompanyFile()
        Dim company As XElement = XElement.Load(companyFile)
        ' The sample file has no item receipt, so one is added to the XML before the session
        ' opens.
        company.Add(New XElement("ItemReceiptRet", New XElement("TxnID", "R-1"), New XElement("TxnDate", "2024-01-12")))
        company.Save(companyFile)
        QBSession.Open(companyFile)
        Try
            Dim invoices As New Invoices
            ' The direct delete by TxnID returns True when the invoice exists.
            Assert.True(invoices.DeleteInvoiceFromQuickBooksByTxnID("T-1"))
            ' The same kind of delete goes through UpdateQuickBooks with Operation "delete" and a
            ' TxnID.
            invoices.UpdateQuickBooks(New Invoice With {.TxnID = "T-2", .Operation = "delete"})
            Dim customers As New Customers
            customers.UpdateQuickBooks(New Customer With {.ListID = "C-4", .Operation = "delete"})
            Assert.True(customers.DeleteCustomerFromQuickBooksByListID("C-3"))
            ' The receipt is deleted by passing its TxnID, R-1.
            Assert.True(New ItemReceipts().DeleteItemReceiptFromQuickBooksByListID("R-1"))
            ' The receipt's absence is checked in the file only after Close writes the session's
            ' changes.
            QBSession.Close()
            Assert.Empty(XElement.Load(companyFile).Elements("ItemReceiptRet"))

            QBSession.Open(companyFile)
            ' After reopening, only T-3 is left of the three invoices.
            Assert.Equal({"T-3"}, invoices.GetAllInvoice().Select(Function(i) i.TxnID))
            ' C-3 and C-4 are gone, and C-5 stays out because it is inactive.
            Assert.Equal({"Abercrombie, Kristy", "Baker, Chris"}, Names(customers.GetAllCustomer(qbActiveStatus.ActiveOnly)))
        Finally
            Finish(companyFile)
        End Try
    End Sub

    <Fact>
    Public Sub AStaleEditSequenceIsReadAgainAndTheModifyRetried()
        Dim companyFile As String = SampleCompanyFile()
        QBSession.Open(companyFile)
        Try
            Dim customers As New Customers
            Dim customer As Customer = customers.GetCustomerByListIDs("C-2").Single()
            ' The stored EditSequence is "100", so "1" is stale; the modify is still expected to
            ' succeed with the new phone number.
            customer.EditSequence = "1"
            customer.Phone = "555-0102"
            customer.Operation = "update"
            Assert.Equal("555-0102", customers.UpdateQuickBooks(customer).Single().Phone)

            Dim invoices As New Invoices
            Dim invoice As Invoice = invoices.GetInvoiceByTxnIDs("T-2", IncludeLineItems:=True).Single()
            ' The same stale EditSequence on an invoice, which has lines, must also end with the
            ' new memo stored.
            invoice.EditSequence = "1"
            invoice.Memo = "Second try"
            invoice.Operation = "update"
            Assert.Equal("Second try", invoices.UpdateQuickBooks(invoice).Single().Memo)
        Finally
            Finish(companyFile)
        End Try
    End Sub

    <Fact>
    Public Sub AnEmptyCompanyGivesNoRecordsAndQuickBooksMessage()
        ' No records are passed, so the file holds only the company element.
        Dim companyFile As String = NewCompanyFile("Rock Castle Construction")
        QBSession.Open(companyFile)
        Try
            Dim customers As New Customers
            Dim errorMsg As String = ""
            Assert.Equal(0, customers.GetCustomerRecordCount())
            Assert.Equal(0, New Invoices().GetInvoiceRecordCount())
            ' An empty result set gives no records, and errorMsg carries QuickBooks' not-found
            ' text.
            Assert.Empty(customers.GetAllCustomer(errorMsg:=errorMsg))
            Assert.Contains("A query request did not find a matching object in QuickBooks", errorMsg)

            ' Total starts at -1 so that the assertion shows StartRecordAndDataBlock itself writes
            ' 0.
            Dim total As Integer = -1
            errorMsg = ""
            Assert.Empty(customers.StartRecordAndDataBlock(10, errorMsg, total))
            ' Unlike GetAllCustomer, a block start on an empty company leaves errorMsg empty.
            Assert.Equal("", errorMsg)
            Assert.Equal(0, total)
            ' Continuing after an empty start returns nothing and reports "Completed".
            Assert.Empty(customers.ContinueRecordAndDataBlock(errorMsg))
            Assert.Equal("Completed", errorMsg)
        Finally
            gTask = New SDKQBConnection.Task
            Finish(companyFile)
        End Try
    End Sub

    <Fact>
    Public Sub AfterCloseNothingIsSent()
        Dim companyFile As String = SampleCompanyFile()
        QBSession.Open(companyFile)
        ' The session is closed before the Try, so every call below runs with no connection.
        QBSession.Close()
        Try
            Dim customers As New Customers
            Dim errorMsg As String = ""
            Assert.Empty(customers.GetAllCustomer(errorMsg:=errorMsg))
            ' A read without a connection returns no records and reports "No QuickBooks connection
            ' was found".
            Assert.Equal("No QuickBooks connection was found", errorMsg)
            ' With no connection the count is -1, which sets it apart from the 0 that an empty
            ' company gives.
            Assert.Equal(-1, customers.GetCustomerRecordCount())
            ' Update returns nothing, delete returns False and the company name is empty.
            Assert.Empty(customers.UpdateQuickBooks(New Customer With {.Name = "Never Sent", .Operation = "add"}))
            Assert.False(New Invoices().DeleteInvoiceFromQuickBooksByTxnID("T-1"))
            Assert.Equal("", New QBConnection().GetCompanyName())

            ' After reopening, the checks show that the add was never stored and T-1 was never
            ' deleted.
            QBSession.Open(companyFile)
            Assert.Empty(customers.GetCustomerByFullNames("Never Sent"))
            Assert.Single(New Invoices().GetInvoiceByTxnIDs("T-1"))
        Finally
            Finish(companyFile)
        End Try
    End Sub

    <Fact>
    Public Sub ABatchGoesOnPastARecordThatFails()
        Dim companyFile As String = SampleCompanyFile()
        QBSession.Open(companyFile)
        Try
            Dim customers As New Customers
            ' The batch holds a valid add, an add with no name, a modify of the unknown ListID
            ' C-404 and a second valid add.
            Dim batch As New List(Of Customer) From {New Customer With {.Name = "First", .Operation = "add"}, New Customer With {.Operation = "add"},
                                                     New Customer With {.ListID = "C-404", .EditSequence = "1", .Operation = "update"},
                                                     New Customer With {.Name = "Last", .Operation = "add"}}
            ' The list is passed as the second argument with Nothing as the first. Only the two
            ' good adds come back, in batch order, so the failures do not stop the records that
            ' follow them.
            Assert.Equal({"First", "Last"}, customers.UpdateQuickBooks(Nothing, batch).Select(Function(c) c.Name))
            ' One error holds QuickBooks' message for the nameless add, and another is keyed by
            ' IDKEY to C-404.
            Assert.Contains(customers.GetErrorList, Function(e) e.ErrorMessage = "To add a Customer record, you need to enter a name.")
            Assert.Contains(customers.GetErrorList, Function(e) e.IDKEY = "C-404")
            ' Deleting an unknown TxnID returns False.
            Assert.False(New Invoices().DeleteInvoiceFromQuickBooksByTxnID("T-404"))
        Finally
            Finish(companyFile)
        End Try
    End Sub

End Class
