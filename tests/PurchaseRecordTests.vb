''' <summary>
''' Purchase-side records through the handlers against the QuickBooks stand-in. The test begins
''' behind the licence check: it opens a session on the stand-in and sets the session globals as
''' QBConnection.Connect does after the check.
''' </summary>
<Collection("QuickBooks session")>
Public Class PurchaseRecordTests

    ''' <summary>
    ''' The company file gets a unique temporary name (a Guid in "N" form, 32 hex digits), so
    ''' repeated runs never share stored records; Finally deletes it.
    ''' </summary>
    <Fact>
    Public Sub VendorAndPurchaseOrderWithTwoLinesAreAddedAndReadBack()
        Dim companyFile As String = Path.Combine(Path.GetTempPath(), "purchasetests_" & Guid.NewGuid().ToString("N") & ".xml")
        QBSession.Open(companyFile)
        Try
            Dim vendors As New Vendors
            Dim vendor As New Vendor With {.Name = "Acme Supply", .CompanyName = "Acme Supply Ltd", .Phone = "555-0100",
                                           .VendorAddress_Addr1 = "1 Mill Road", .VendorAddress_City = "Springfield", .Operation = "add"}
            ' The added vendor is read back by the ListID it was given, so the assertions check
            ' the stored record and not the input object.
            Dim addedVendor As Vendor = vendors.UpdateQuickBooks(vendor).Single()

            Dim readVendor As Vendor = vendors.GetVendorByListIDs(addedVendor.ListID).Single()
            Assert.Equal("Acme Supply", readVendor.Name)
            Assert.Equal("Acme Supply Ltd", readVendor.CompanyName)
            Assert.Equal("555-0100", readVendor.Phone)
            Assert.Equal("1 Mill Road", readVendor.VendorAddress_Addr1)
            Assert.Equal("Springfield", readVendor.VendorAddress_City)

            ' VendorRef_ListID comes from the vendor that was read back, which links the order to
            ' that stored vendor.
            Dim order As New PurchaseOrder With {.VendorRef_ListID = readVendor.ListID, .TxnDate = "2024-03-01", .RefNumber = "PO-7",
                                                 .Memo = "Spring stock", .Operation = "add"}
            order.purchaseOrderLineRetList.Add(New PurchaseOrderLineRet With {.Desc = "Bolts", .Quantity = "10", .Rate = "1.50", .SeqNum = 1})
            order.purchaseOrderLineRetList.Add(New PurchaseOrderLineRet With {.Desc = "Nuts", .Quantity = "20", .Rate = "0.25", .SeqNum = 2})
            Dim orders As New PurchaseOrders
            Dim addedOrder As PurchaseOrder = orders.UpdateQuickBooks(order).Single()

            ' IncludeLineItems:=True is needed for purchaseOrderLineRetList to be filled; the
            ' lines are expected in SeqNum order, Bolts then Nuts.
            Dim readOrder As PurchaseOrder = orders.GetPurchaseOrderByTxnIDs(addedOrder.TxnID, IncludeLineItems:=True).Single()
            Assert.Equal(readVendor.ListID, readOrder.VendorRef_ListID)
            Assert.Equal("2024-03-01", readOrder.TxnDate)
            Assert.Equal("PO-7", readOrder.RefNumber)
            Assert.Equal("Spring stock", readOrder.Memo)
            Assert.Equal({"Bolts", "Nuts"}, readOrder.purchaseOrderLineRetList.Select(Function(l) l.Desc))
            ' Comparing as Decimal under the invariant culture makes "10" and "10.00" equal, so
            ' the check does not depend on how the quantity text is formatted.
            Assert.Equal({10D, 20D}, readOrder.purchaseOrderLineRetList.Select(Function(l) Decimal.Parse(l.Quantity, Globalization.CultureInfo.InvariantCulture)))
            Assert.Equal({1.5D, 0.25D}, readOrder.purchaseOrderLineRetList.Select(Function(l) Decimal.Parse(l.Rate, Globalization.CultureInfo.InvariantCulture)))
            ' Each stored line must have received its own TxnLineID.
            Assert.All(readOrder.purchaseOrderLineRetList, Sub(l) Assert.NotEqual("", l.TxnLineID))

            ' A date range whose start is not before its end is refused, not sent.
            Dim rangeError As String = ""
            Assert.Empty(orders.GetPurchaseOrderTxnDateRange(#3/1/2024#, #3/1/2024#, errorMsg:=rangeError))
            Assert.NotEqual("", rangeError)
        Finally
            ' The session is closed before the file is deleted, so nothing is still using it.
            QBSession.Close()
            File.Delete(companyFile)
        End Try
    End Sub

End Class
