Public Class QuickBooksTests

    <Fact>
    Public Sub Connect_IsRefusedByTheLicenceCheck()
        Dim msg As String = ""
        Assert.False(New QBConnection().Connect("YourAppName", "ANY-KEY", "", msg))
        Assert.Equal("License error", msg)
    End Sub

    <Fact>
    Public Sub Customer_AddQueryModifyDelete_KeepsTheCompanyFile()
        Dim companyFile As String = Path.Combine(Path.GetTempPath(), "qbtests-" & Guid.NewGuid().ToString("N") & ".qbw")
        Try
            Dim custs As New Customers
            QBSession.Open(companyFile)
            Dim id As String = custs.UpdateQuickBooks(New Customer With {.Name = "Joe Widgets", .IsActive = "True", .Operation = "Add"}).Single().ListID
            QBSession.Close()

            QBSession.Open(companyFile)
            Dim found As Customer = custs.GetCustomerByListIDs(id).Single()
            Assert.Equal("Joe Widgets", found.Name)
            found.Name = "Joe Widgets Ltd"
            found.Operation = "Update"
            Assert.Equal("Joe Widgets Ltd", custs.UpdateQuickBooks(found).Single().FullName)
            Assert.True(custs.DeleteCustomerFromQuickBooksByListID(id))
            QBSession.Close()

            QBSession.Open(companyFile)
            Assert.Empty(custs.GetCustomerByListIDs(id))
            QBSession.Close()
        Finally
            File.Delete(companyFile)
        End Try
    End Sub

End Class
