''' <summary>
''' The program's window jobs (003 TestAppSDKQBConnection) through the same library calls, in the same
''' order, that each handler makes; a test can't answer the handler's message boxes. The config file
''' lives in a temporary appDataPath, so a real user's ConfigFile.xml is left alone. QuickBooks jobs
''' begin behind the licence check (QBSession) where the handler calls ConnectToQuickBooks.
''' </summary>
Public Class ProgramTests
    Inherits TempAppDataTests

    ''' <summary>
    ''' The file sits in the folder the test base class provides, so StoreInCompanyFile writes the
    ''' same path that QBSession.Open later opens through the config entry.
    ''' </summary>
    Private ReadOnly companyFile As String = Path.Combine(folder, "Rock Castle Construction.qbw")

    ''' <summary>The form's gConfig after a saved config file holding one company file, as the rows show it.</summary>
    Private Function ConfigWithCompanyFile() As Config
        ' Builds the saved file with one Config and returns a second Config loaded from disk, so
        ' callers see what Save persisted rather than the in-memory list.
        Dim saved As New Config
        saved.companyFiles.companyFiles.Add(New CompanyFile With {.CompanyName = "Rock Castle Construction", .CompanyPath = companyFile})
        saved.Save()
        Dim formConfig As New Config
        formConfig.Load(False)
        Return formConfig
    End Function

    ''' <summary>The company file stored by QuickBooks, with the records a Get sample lists.</summary>
    Private Sub StoreInCompanyFile(ParamArray rets As XElement())
        ' Overwrites the company file each time with a QBCompanyFile root holding a CompanyRet
        ' followed by the given records; called with no records, only the CompanyRet is written.
        Call New XElement("QBCompanyFile", New XElement("CompanyRet", New XElement("CompanyName", "Rock Castle Construction")), rets).Save(companyFile)
    End Sub

    <Fact>
    Public Sub WindowOpen_ListsNameAndPathOfEachCompanyFileInTheConfig()
        ' A fresh Load before anything is saved must give an empty list, so the single entry
        ' asserted next can only come from ConfigWithCompanyFile.
        Dim empty As New Config
        empty.Load(False)
        Assert.Empty(empty.companyFiles.companyFiles)

        Dim formConfig As Config = ConfigWithCompanyFile()
        ' Joining name and path with "|" lets one Equal check both fields and also the entry
        ' count.
        Assert.Equal({"Rock Castle Construction|" & companyFile}, formConfig.companyFiles.companyFiles.Select(Function(c) c.CompanyName & "|" & c.CompanyPath))
    End Sub

    <Fact>
    Public Sub CloseConnection_EndsTheSessionOnce()
        Dim qb As New QBConnection
        ' The session is opened through QBSession rather than qb, yet qb is expected to report it,
        ' so QBConnection reads the shared session state.
        QBSession.Open(companyFile)
        Assert.True(qb.IsConnected())

        ' The first close returns True, clears the company path and leaves the file on disk; the
        ' second returns False because no session is left to end.
        Assert.True(qb.CloseConnection())
        Assert.False(qb.IsConnected())
        Assert.Equal("", qb.GetCompanyPath())
        Assert.True(File.Exists(companyFile))
        Assert.False(qb.CloseConnection())
    End Sub

    <Fact>
    Public Sub AddCompanyFile_AddsTheFileOpenInQuickBooksOnceAndSavesTheConfig()
        ' The variable is saved here and restored in Finally, so tests that run later see its
        ' earlier value.
        Dim savedOpenFile As String = Environment.GetEnvironmentVariable("QB_OPEN_COMPANY_FILE")
        Environment.SetEnvironmentVariable("QB_OPEN_COMPANY_FILE", companyFile)
        Try
            Dim qb As New QBConnection
            Dim formConfig As New Config
            formConfig.Load(False)
            ' Run 1 adds the open file; run 2 must find it by path and exit, and Assert.Equal(2,
            ' run) fails if the lookup matches on run 1. If run 2 missed the lookup, a second
            ' entry would be added and the final assertion would fail.
            For Each run In {1, 2}
                ' No path is passed to Open; the final assertion expects the path that was set in
                ' QB_OPEN_COMPANY_FILE.
                QBSession.Open("")
                Dim _companyFilePath As String = qb.GetCompanyPath
                If formConfig.companyFiles.ItemExistsByCompanyPath(_companyFilePath) IsNot Nothing Then
                    Assert.Equal(2, run)
                    QBSession.Close()
                    Exit For
                End If
                ' Name and path are read before Close, because CloseConnection_EndsTheSessionOnce
                ' shows that the path reads "" once the session has ended.
                Dim _companyFile As New CompanyFile With {.CompanyPath = _companyFilePath, .CompanyName = qb.GetCompanyName}
                QBSession.Close()
                formConfig.companyFiles.companyFiles.Add(_companyFile)
                ' Save and then Load, as the handler does, so the lookup on run 2 checks the
                ' persisted list.
                formConfig.Save()
                formConfig.Load(False)
            Next

            ' A separate Config read from disk proves that exactly one entry was saved across both
            ' runs.
            Dim reopened As New Config
            reopened.Load(False)
            Assert.Equal({"Rock Castle Construction|" & companyFile}, reopened.companyFiles.companyFiles.Select(Function(c) c.CompanyName & "|" & c.CompanyPath))
        Finally
            Environment.SetEnvironmentVariable("QB_OPEN_COMPANY_FILE", savedOpenFile)
        End Try
    End Sub

    <Fact>
    Public Sub DeleteCompanyFile_RemovesTheEntryFromTheConfigFile()
        Dim formConfig As Config = ConfigWithCompanyFile()
        ' The entry is found by name and removed by its CompanyName, so removal is keyed by name,
        ' not by path.
        formConfig.companyFiles.Remove(formConfig.companyFiles.CompanyFileByName("Rock Castle Construction").CompanyName)
        formConfig.Save()
        formConfig.Load(False)

        Dim reopened As New Config
        reopened.Load(False)
        Assert.Empty(reopened.companyFiles.companyFiles)
    End Sub

    <Fact>
    Public Sub ConfigFilePathLink_OpensTheFolderThatHoldsTheConfigFile()
        Dim formConfig As Config = ConfigWithCompanyFile()
        ' The folder is joined with a backslash, matching where Save put ConfigFile.xml.
        Assert.True(File.Exists(formConfig.configFilePathFolder & "\ConfigFile.xml"))
    End Sub

    <Fact>
    Public Sub CustomerAddSample_AddsTheCustomerAndItsJob()
        Dim formConfig As Config = ConfigWithCompanyFile()
        QBSession.Open(formConfig.companyFiles.CompanyFileByName("Rock Castle Construction").CompanyPath)
        Try
            ' The ListIDs given here are inputs only; customer2 names customer1 as its parent by
            ' Name, so it becomes a job under that customer.
            Dim customer1 As New Customer With {.ListID = "123", .Name = "Joe Widgets 8", .IsActive = "True", .Operation = "Add"}
            Dim customer2 As New Customer With {.ListID = "1234", .Name = "Job 8", .ParentRef_FullName = customer1.Name, .Operation = "Add"}
            Dim added As List(Of Customer) = New Customers().UpdateQuickBooks(Nothing, New List(Of Customer) From {customer1, customer2})

            ' Each Operation comes back as "Added". The job's FullName is built as parent name,
            ' colon, own name, for example "Joe Widgets 8:Job 8".
            Assert.Equal({"Added Joe Widgets 8", "Added Joe Widgets 8:Job 8"}, added.Select(Function(c) c.Operation & " " & c.FullName))
        Finally
            QBSession.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CustomerGetSample_ListsTheActiveCustomers()
        ' One active and one inactive customer are stored, so ActiveOnly is expected to drop "Old
        ' Customer".
        StoreInCompanyFile(<CustomerRet><ListID>80000001-1</ListID><Name>Abercrombie, Kristy</Name><FullName>Abercrombie, Kristy</FullName><IsActive>true</IsActive></CustomerRet>,
                           <CustomerRet><ListID>80000002-1</ListID><Name>Old Customer</Name><FullName>Old Customer</FullName><IsActive>false</IsActive></CustomerRet>)
        Dim formConfig As Config = ConfigWithCompanyFile()
        QBSession.Open(formConfig.companyFiles.CompanyFileByName("Rock Castle Construction").CompanyPath)
        Try
            Dim ListOfCustomers As List(Of Customer) = New Customers().GetAllCustomer(Enumerations.qbActiveStatus.ActiveOnly, 20, Enumerations.qbOperator.StartWith, "", "")

            Assert.Equal({"Abercrombie, Kristy"}, ListOfCustomers.Select(Function(c) c.FullName))
        Finally
            QBSession.Close()
        End Try
    End Sub

    <Fact>
    Public Sub InvoiceGetSample_ListsInvoicesWithTheirLines()
        ' One paid invoice with one line; its TxnID "1A-1" is expected back as the line's
        ' PARENT_IDKEY.
        StoreInCompanyFile(<InvoiceRet><TxnID>1A-1</TxnID><TxnNumber>7</TxnNumber><CustomerRef><FullName>Abercrombie, Kristy</FullName></CustomerRef>
                               <ClassRef><FullName>Remodel</FullName></ClassRef><ARAccountRef><FullName>Accounts Receivable</FullName></ARAccountRef><IsPaid>true</IsPaid>
                               <InvoiceLineRet><TxnLineID>1C-1</TxnLineID><ItemRef><FullName>Installation</FullName></ItemRef><Desc>Install cabinets</Desc><Amount>10.00</Amount></InvoiceLineRet>
                           </InvoiceRet>)
        Dim formConfig As Config = ConfigWithCompanyFile()
        QBSession.Open(formConfig.companyFiles.CompanyFileByName("Rock Castle Construction").CompanyPath)
        Try
            ' Single fails unless exactly one invoice comes back.
            Dim invoice As Invoice = New Invoices().GetAllInvoice(True, True, Enumerations.qbPaidStatus.PaidOnly, 10, "").Single()

            Assert.Equal("1A-1 7 Abercrombie, Kristy Remodel Accounts Receivable", invoice.TxnID & " " & invoice.TxnNumber & " " & invoice.CustomerRef_FullName & " " & invoice.ClassRef_FullName & " " & invoice.ARAccountRef_FullName)
            ' PARENT_IDKEY equal to "1A-1" shows that each line is tied to the TxnID of its
            ' invoice.
            Assert.Equal({"1C-1 Installation Install cabinets 1A-1"}, invoice.invoiceLineRetList.Select(Function(l) l.TxnLineID & " " & l.ItemRef_FullName & " " & l.Desc & " " & l.PARENT_IDKEY))
        Finally
            QBSession.Close()
        End Try
    End Sub

    <Fact>
    Public Sub InvoiceAddSample_AddsTheInvoiceWithItsLinesInSeqNumOrder()
        Dim formConfig As Config = ConfigWithCompanyFile()
        QBSession.Open(formConfig.companyFiles.CompanyFileByName("Rock Castle Construction").CompanyPath)
        Try
            ' The TxnID "123456" is only input; the assertion below expects QuickBooks to replace
            ' it. The date "11/5/2021" is expected back as "2021-11-05".
            Dim newInvoice As New Invoice With {.TxnID = "123456", .CustomerRef_FullName = "Abercrombie, Kristy", .TxnDate = "11/5/2021", .RefNumber = "111", .Operation = "Add"}
            ' The lines are added in the order SeqNum 2, then 1, so the expected order
            ' Installation, Repairs can only come from sorting.
            newInvoice.invoiceLineRetList.Add(New InvoiceLineRet With {.ItemRef_FullName = "Repairs", .Amount = "15", .SeqNum = 2})
            newInvoice.invoiceLineRetList.Add(New InvoiceLineRet With {.ItemRef_FullName = "Installation", .Amount = "10", .SeqNum = 1})
            ' The global flag is what turns on SeqNum ordering for this add.
            gSortRecordsBySeqNum = True
            Dim added As Invoice = New Invoices().UpdateQuickBooks(newInvoice, Nothing).Single()

            Assert.NotEqual("123456", added.TxnID)
            Assert.Equal("2021-11-05 Abercrombie, Kristy", added.TxnDate & " " & added.CustomerRef_FullName)
            ' Both lines carry the new TxnID as their PARENT_IDKEY, not "123456".
            Assert.Equal({"Installation " & added.TxnID, "Repairs " & added.TxnID}, added.invoiceLineRetList.Select(Function(l) l.ItemRef_FullName & " " & l.PARENT_IDKEY))
        Finally
            ' Closed in Finally so that the next test starts with no session open.
            QBSession.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TimeTrackingGetSample_ListsTheTimeEntries()
        ' Duration is in ISO 8601 form and is expected back as the same text.
        StoreInCompanyFile(<TimeTrackingRet><TxnID>2B-1</TxnID><TxnDate>2021-11-08</TxnDate><EntityRef><FullName>Dan T. Miller</FullName></EntityRef>
                               <ItemServiceRef><FullName>Installation</FullName></ItemServiceRef><Duration>PT2H30M</Duration></TimeTrackingRet>)
        Dim formConfig As Config = ConfigWithCompanyFile()
        QBSession.Open(formConfig.companyFiles.CompanyFileByName("Rock Castle Construction").CompanyPath)
        Try
            Dim ListOfTimeTrackings As List(Of TimeTracking) = New TimeTrackings().GetAllTimeTracking(10, "")

            Assert.Equal({"2B-1 2021-11-08 Dan T. Miller Installation PT2H30M"}, ListOfTimeTrackings.Select(Function(t) t.TxnID & " " & t.TxnDate & " " & t.EntityRef_FullName & " " & t.ItemServiceRef_FullName & " " & t.Duration))
        Finally
            QBSession.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TimeTrackingAddSample_AddsTheTimeEntry()
        Dim formConfig As Config = ConfigWithCompanyFile()
        QBSession.Open(formConfig.companyFiles.CompanyFileByName("Rock Castle Construction").CompanyPath)
        Try
            ' TxnDate "11/8/2021" is expected back as "2021-11-08", and the given TxnID "123456"
            ' is expected to be replaced.
            Dim ownTimeTracking As New TimeTracking With {.TxnID = "123456", .TxnDate = "11/8/2021", .EntityRef_FullName = "Dan T. Miller",
                                                          .ItemServiceRef_FullName = "Installation", .Duration = "PT2H30M", .Operation = "Add"}
            Dim added As TimeTracking = New TimeTrackings().UpdateQuickBooks(ownTimeTracking, Nothing).Single()

            Assert.NotEqual("123456", added.TxnID)
            Assert.Equal("2021-11-08 Dan T. Miller Installation PT2H30M", added.TxnDate & " " & added.EntityRef_FullName & " " & added.ItemServiceRef_FullName & " " & added.Duration)
        Finally
            QBSession.Close()
        End Try
    End Sub

End Class
