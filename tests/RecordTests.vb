Imports SDKQBConnection

''' <summary>
''' Sales-side records through the handlers against the QuickBooks stand-in. The tests begin behind
''' the licence check: they open a session on the stand-in and set the session globals as
''' QBConnection.Connect does after the check.
''' </summary>
<Collection("QuickBooks session")>
Public Class RecordTests

    <Fact>
    Public Sub CustomerWithJobInvoiceAndTimeTrackingAreAddedAndReadBack()
        Dim companyFile As String = Path.Combine(Path.GetTempPath(), "recordtests_" & Guid.NewGuid().ToString("N") & ".xml")
        QBSession.Open(companyFile)
        Try
            Dim customers As New Customers
            Dim parent As New Customer With {.Name = "Abercrombie, Kristy", .CompanyName = "Abercrombie Kitchens", .BillAddress_Addr1 = "5647 Cypress Hill Rd",
                                             .BillAddress_City = "Bayshore", .Phone = "415-555-6579", .Operation = "Add"}
            Dim job As New Customer With {.Name = "Family Room", .ParentRef_FullName = "Abercrombie, Kristy", .JobStatus = "InProgress",
                                          .JobStartDate = "2021-11-01", .Operation = "Add"}
            Dim added As List(Of Customer) = customers.UpdateQuickBooks(Nothing, New List(Of Customer) From {parent, job})

            Assert.Equal({"Added", "Added"}, added.Select(Function(c) c.Operation))
            Dim readParent As Customer = customers.GetCustomerByListIDs(added(0).ListID).Single()
            Assert.Equal("Abercrombie Kitchens", readParent.CompanyName)
            Assert.Equal("5647 Cypress Hill Rd", readParent.BillAddress_Addr1)
            Assert.Equal("Bayshore", readParent.BillAddress_City)
            Assert.Equal("415-555-6579", readParent.Phone)
            Dim readJob As Customer = customers.GetCustomerByFullNames("Abercrombie, Kristy:Family Room").Single()
            Assert.Equal(added(1).ListID, readJob.ListID)
            Assert.Equal(readParent.ListID, readJob.ParentRef_ListID)
            Assert.Equal("InProgress", readJob.JobStatus)
            Assert.Equal("2021-11-01", readJob.JobStartDate)

            Dim invoices As New Invoices
            Dim invoice As New Invoice With {.CustomerRef_FullName = readJob.FullName, .TxnDate = "2021-11-05", .RefNumber = "111", .Memo = "Family room work",
                                             .Operation = "Add"}
            invoice.invoiceLineRetList.Add(New InvoiceLineRet With {.ItemRef_FullName = "Installation", .Desc = "Install cabinets", .Quantity = "2", .Rate = "35", .SeqNum = 1})
            invoice.invoiceLineRetList.Add(New InvoiceLineRet With {.ItemRef_FullName = "Repairs", .Amount = "15", .SeqNum = 2})
            Dim addedInvoice As Invoice = invoices.UpdateQuickBooks(invoice, Nothing).Single()

            Assert.Equal("Added", addedInvoice.Operation)
            Dim readInvoice As Invoice = invoices.GetInvoiceByTxnIDs(addedInvoice.TxnID, IncludeLineItems:=True).Single()
            Assert.Equal("Abercrombie, Kristy:Family Room", readInvoice.CustomerRef_FullName)
            Assert.Equal("2021-11-05", readInvoice.TxnDate)
            Assert.Equal("111", readInvoice.RefNumber)
            Assert.Equal("Family room work", readInvoice.Memo)
            Assert.Equal({"Installation", "Repairs"}, readInvoice.invoiceLineRetList.Select(Function(l) l.ItemRef_FullName))
            Assert.Equal("Install cabinets", readInvoice.invoiceLineRetList(0).Desc)
            Assert.Equal("2", readInvoice.invoiceLineRetList(0).Quantity)
            Assert.Equal("35.00", readInvoice.invoiceLineRetList(0).Rate)
            Assert.Equal("15.00", readInvoice.invoiceLineRetList(1).Amount)
            Assert.All(readInvoice.invoiceLineRetList, Sub(l) Assert.NotEqual("", l.TxnLineID))

            Dim timeTrackings As New TimeTrackings
            Dim entry As New TimeTracking With {.TxnDate = "2021-11-08", .EntityRef_FullName = "Dan T. Miller", .CustomerRef_FullName = readJob.FullName,
                                                .ItemServiceRef_FullName = "Installation", .Duration = "PT2H30M", .Notes = "Cabinets", .BillableStatus = "Billable",
                                                .Operation = "Add"}
            Dim addedEntry As TimeTracking = timeTrackings.UpdateQuickBooks(entry, Nothing).Single()

            Dim readEntry As TimeTracking = timeTrackings.GetTimeTrackingByTxnIDs(addedEntry.TxnID).Single()
            Assert.Equal("2021-11-08", readEntry.TxnDate)
            Assert.Equal("Dan T. Miller", readEntry.EntityRef_FullName)
            Assert.Equal("Abercrombie, Kristy:Family Room", readEntry.CustomerRef_FullName)
            Assert.Equal("Installation", readEntry.ItemServiceRef_FullName)
            Assert.Equal("PT2H30M", readEntry.Duration)
            Assert.Equal("Cabinets", readEntry.Notes)
            Assert.Equal("Billable", readEntry.BillableStatus)
        Finally
            QBSession.Close()
            File.Delete(companyFile)
        End Try
    End Sub

    ''' <summary>
    ''' A modify keeps the line it names by TxnLineID, adds the "-1" line and drops the line it leaves
    ''' out, in the order the handler lines them up.
    ''' </summary>
    <Fact>
    Public Sub InvoiceUpdateChangesKeptLineAddsNewLineAndDropsTheOther()
        Dim companyFile As String = Path.Combine(Path.GetTempPath(), "recordtests_" & Guid.NewGuid().ToString("N") & ".xml")
        QBSession.Open(companyFile)
        Try
            Dim invoices As New Invoices
            Dim invoice As New Invoice With {.CustomerRef_FullName = "Cook, Brian", .RefNumber = "112", .Operation = "Add"}
            invoice.invoiceLineRetList.Add(New InvoiceLineRet With {.ItemRef_FullName = "Installation", .Desc = "Install cabinets", .Amount = "70"})
            invoice.invoiceLineRetList.Add(New InvoiceLineRet With {.ItemRef_FullName = "Repairs", .Amount = "15"})
            Dim stored As Invoice = invoices.UpdateQuickBooks(invoice, Nothing).Single()

            stored.Operation = "update"
            stored.Memo = "Second visit"
            stored.invoiceLineRetList(0).Desc = "Install and level cabinets"
            stored.invoiceLineRetList.RemoveAt(1)
            stored.invoiceLineRetList.Add(New InvoiceLineRet With {.TxnLineID = "-1", .ItemRef_FullName = "Hardware", .Amount = "12.5"})
            invoices.UpdateQuickBooks(stored, Nothing)

            Dim read As Invoice = invoices.GetInvoiceByTxnIDs(stored.TxnID, IncludeLineItems:=True).Single()
            Assert.Equal("Second visit", read.Memo)
            Assert.Equal({"Installation", "Hardware"}, read.invoiceLineRetList.Select(Function(l) l.ItemRef_FullName))
            Assert.Equal(stored.invoiceLineRetList(0).TxnLineID, read.invoiceLineRetList(0).TxnLineID)
            Assert.Equal("Install and level cabinets", read.invoiceLineRetList(0).Desc)
            Assert.Equal("12.50", read.invoiceLineRetList(1).Amount)
            Assert.NotEqual("-1", read.invoiceLineRetList(1).TxnLineID)
        Finally
            QBSession.Close()
            File.Delete(companyFile)
        End Try
    End Sub

End Class
