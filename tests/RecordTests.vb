''' <summary>
''' Sales-side records through the handlers against the QuickBooks stand-in. The tests begin behind
''' the licence check: they open a session on the stand-in and set the session globals as
''' QBConnection.Connect does after the check.
''' </summary>
<Collection("QuickBooks session")>
Public Class RecordTests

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
