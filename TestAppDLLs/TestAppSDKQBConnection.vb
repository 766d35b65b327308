Imports SDKQBConnection


''' <summary>
''' This form keeps the list view in step with gConfig.companyFiles and runs sample calls against
''' the company file selected in it.
''' </summary>
Public Class TestAppSDKQBConnection
    Public gAppName As String = "YourAppName"
    Public gCompanyAppName As String = "YourCompanyName"
    Public AppName As String = "TestApp"
    ''' <summary>
    ''' One QBConnection instance is shared by every handler. Each sample connects to the selected
    ''' file, runs one call, and then closes the connection.
    ''' </summary>
    Public qb As New QBConnection
    Public gCompanyFile As New CompanyFile
    Public gConfig As New Config
    Private Sub TestAppSDKQBConnection_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Don't create a log here, because when the app calls this SDKQBConnection.dll/an, the Version of this .dll will have a version number different than the version number the unistaller uses. This will create two separate log files. 
        Try
            gConfig.Load(False)
            lvCompanyFiles.Items.Clear()
            Dim count As Integer = 0
            ' There is one row per saved company file, in the order the config holds them.
            For Each _CompanyFile As CompanyFile In gConfig.companyFiles.companyFiles
                lvCompanyFiles.Items.Add(_CompanyFile.CompanyName)
                ' Items(count) is the row just added only because the list was cleared first and
                ' count rises once per row. The path goes in as the second column, under Company
                ' Path.
                lvCompanyFiles.Items(count).SubItems.Add(_CompanyFile.CompanyPath)
                count = count + 1
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub btnConnectQB_Click(sender As Object, e As EventArgs) Handles btnConnectQB.Click
        'Please remember that the QBConnection.dll works only with QuickBooks desktop versions. 
        Try
            ' An empty path connects to the company file in QuickBooks' active window.
            ConnectToQuickBooks("") 'Leave the path empty to connect to the active window
        Catch ex As Exception
            MessageBox.Show(ex.Message, AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    Private Sub btnCloseConnectionQB_Click(sender As Object, e As EventArgs) Handles btnCloseConnectionQB.Click
        'Please remember that the QBConnection.dll works only with QuickBooks desktop versions. 
        Try
            CloseQBConnection()
        Catch ex As Exception
            MessageBox.Show(ex.Message, AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        Try
            'Make sure this QuickBooks Company file isn't already opened.
            'Let's first make sure QuickBooks is openedd and the company file is opened.  
            Dim prcQBWs As Process()
            Dim prcQBW32s As Process()
            ' Both process names are checked so that either QuickBooks executable counts as open.
            prcQBWs = Process.GetProcessesByName("QBW")
            prcQBW32s = Process.GetProcessesByName("QBW32")

            ' QuickBooks counts as running if either a QBW or a QBW32 process exists. And
            ' evaluates both counts here, which is harmless because both arrays are already
            ' filled.
            If prcQBWs.Count() = 0 And prcQBW32s.Count() = 0 Then
                MessageBox.Show("Company file needs to be opened in QuickBooks before to be added.", gMyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            'Only one QuickBooks instance can be opened when adding a FenriNex Company File
            If prcQBWs.Count() > 1 Then
                MessageBox.Show("When adding a company file, you can only have one QuickBooks instance opened.", gMyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            ' Connecting with an empty path uses the active window's company file, so the file
            ' added is whichever one is in front in QuickBooks.
            If ConnectToQuickBooks("") = True Then
                Dim _companyFilePath As String = qb.GetCompanyPath
                ' Duplicates are matched by company path, not by name. The connection is closed
                ' before leaving so it does not stay open.
                If gConfig.companyFiles.ItemExistsByCompanyPath(_companyFilePath) IsNot Nothing Then
                    MessageBox.Show("Currently open company file already exists.", AppName)
                    CloseQBConnection()
                    Exit Sub
                End If


                gCompanyFile.CompanyPath = _companyFilePath
                gCompanyFile.CompanyName = qb.GetCompanyName
                ' The path and name are read while still connected. The connection is closed
                ' before the list is changed and saved, so a save failure does not leave
                ' QuickBooks connected.
                CloseQBConnection()
                gConfig.companyFiles.companyFiles.Add(gCompanyFile)
                ' This saves and then reloads. The list view below is rebuilt from the reloaded
                ' list.
                SaveConfiguration()
                'Refresh listview
                lvCompanyFiles.Items.Clear()
                Dim count As Integer = 0
                For Each _CompanyFile As CompanyFile In gConfig.companyFiles.companyFiles
                    lvCompanyFiles.Items.Add(_CompanyFile.CompanyName)
                    ' This relies on the same index rule as the form load: the list view was
                    ' cleared just above, so count matches each new row's index.
                    lvCompanyFiles.Items(count).SubItems.Add(_CompanyFile.CompanyPath)
                    count = count + 1
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' This will try to connect to QuickBooks. Multiple QuickBooks company files can be opened. So, this method is called directly from the TestApp when a user wants to connect to QuickBooks. You can pass an empty String in parameter _CompanyPath in that case. It will try to get the Active Window company file path. An error message will be returned if an active window is not found. If the TestApp needs to make sure a spcific company file is opened, pass the company file path, If the companyfile is not opened, an error message will be displayed to the User.
    ''' </summary> 
    ''' <param name="_CompanyPath">This parameter can be empty or the path of the QuickBooks company file.</param>
    ''' <returns>True or false depending on the results of the tasks</returns>
    '''<revisionHistory><revision date="12/15/2021">Initial version.</revision></revisionHistory>
    Public Function ConnectToQuickBooks(ByVal _CompanyPath As String) As Boolean
        ' Success is judged only by _ErrorMessage being empty after Connect. Any exception returns
        ' False with no message box, so callers that exit on False give the user no feedback in
        ' that case.
        Try
            'Pass empty name so the Active window company file is opened if the company paht is lready opened. An error message will be displayed if the company file isn't opened.
            'Please remember that the AppName is typically the Application EXE file name that uses this method.

            Dim _ErrorMessage As String = String.Empty
            Dim LicenseKey As String = "The license key that you get on the email"
            qb.Connect(AppName, LicenseKey, _CompanyPath, _ErrorMessage)
            'AppName can be the name of the application that is using this code
            If _ErrorMessage <> "" Then
                MessageBox.Show(_ErrorMessage, AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub CloseQBConnection()
        Try
            ' Errors here are shown but not rethrown, so callers continue after a failed close.
            qb.CloseConnection()
        Catch ex As Exception
            MessageBox.Show(ex.Message, AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Sub SaveConfiguration()
        Try
            gConfig.Save()
            ' The config is reloaded right after saving, so gConfig reflects what was written.
            ' Failures are only shown, not rethrown, so callers such as btnAdd carry on and
            ' rebuild the list view anyway.
            gConfig.Load(False)
        Catch ex As Exception
            MessageBox.Show(ex.Message, AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub


    Private Sub linkConfigFilePath_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkConfigFilePath.LinkClicked
        Try
            Dim _path As String = gConfig.configFilePathFolder 'this path is populated when the Config file is loaded. 
            ' The folder is opened in Explorer. Any failure shows the information message and is
            ' logged rather than shown as an error.
            Process.Start("explorer.exe", """" & _path & """")
        Catch ex As Exception
            MessageBox.Show("Logs folder hasn't been set yet.", gMyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            glog.LogEntry(gError, ex.Message, AppName, False)
        End Try
    End Sub
    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        Try
            'Make sure there is a selected item. 
            If lvCompanyFiles.SelectedItems.Count = 0 Then
                MessageBox.Show("Select a company file", AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' lvCompanyFiles has MultiSelect set to False, so at most one item is selected and
            ' this loop runs once.
            For i = 0 To lvCompanyFiles.SelectedItems.Count - 1
                Select Case MessageBox.Show("Are you sure you want to delete: " & lvCompanyFiles.SelectedItems(i).Text & "?", gMyName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                    Case DialogResult.Yes
                        ' The saved entry is found by the row's Company Path column, as names can
                        ' repeat. The config is changed and saved before the row is removed, so
                        ' the file on disk is updated first.
                        gConfig.companyFiles.companyFiles.Remove(gConfig.companyFiles.ItemExistsByCompanyPath(lvCompanyFiles.SelectedItems(i).SubItems(1).Text))
                        SaveConfiguration()
                        ' The row is removed by its own Index, after the config has already been
                        ' saved without it.
                        lvCompanyFiles.Items.RemoveAt(lvCompanyFiles.SelectedItems(i).Index)
                        lvCompanyFiles.Refresh()
                    Case DialogResult.No
                        ' Answering No stops the loop, and nothing is removed for that item.
                        Exit Sub
                End Select
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    Private Sub btnCustomer_Click(sender As Object, e As EventArgs) Handles btnCustomerAdd.Click
        'Customer ADD
        'This code sample adds two customers (one with properties populated) 
        Try
            If lvCompanyFiles.SelectedItems.Count = 0 Then
                MessageBox.Show("Select a company file", AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            'Customer data handling class
            Dim custs As New Customers

            'These are the Customer records. 
            Dim customer1 As New Customer

            ' The path comes from the selected row's Company Path column, so this
            ' connects to that specific file rather than the active window. Only SelectedItems(0)
            ' is used because MultiSelect is False.
            If ConnectToQuickBooks(lvCompanyFiles.SelectedItems(0).SubItems(1).Text) = False Then
                Exit Sub
            End If

            'Create customer object to be added 
            customer1 = New Customer
            With customer1
                .ListID = "123"
                .Name = "Joe Widgets 8"
                ' IsActive and Operation are set as strings here, not as Boolean or enum values.
                .IsActive = "True"
                .Operation = "Add" 'This is a new record to be added. To update a record, use Update. All records to be added that don't have Operation type populated will noy be added. 
            End With

            'Create second customer objecct to be added (specifying a Job for the previous customer)
            Dim customer2 As New Customer
            With customer2
                .ListID = "1234"
                .Name = "Job 8"
                ' The job refers to its parent by name. That is why customer1 is added to the list
                ' before customer2.
                .ParentRef_FullName = customer1.Name 'The parent customer must be created before we can create the Job
                .Operation = "Add" 'This is a new record to be added. To update a record, use Update. All records to be added that don't have Operation type populated will noy be added. 
            End With
            'After populating the Customer properties above, 
            'populate a List To pass To the handling class method
            'this list contains all the records being ADDED For this 
            'particular API, in the correct order In which they should
            'be added (Parent before the Job)
            Dim ArrayCustomersAdd As New List(Of Customer)
            ' The order here is the order of addition: parent before job.
            ArrayCustomersAdd.Add(customer1)
            ArrayCustomersAdd.Add(customer2)

            'Since only additions In this code sample, pass Nothing In the first parameter
            custs.UpdateQuickBooks(Nothing, ArrayCustomersAdd)

            'Close the QuickBooks connection
            CloseQBConnection()
        Catch ex As Exception
            CloseQBConnection()
            MessageBox.Show(ex.Message, AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnCustomerGet_Click(sender As Object, e As EventArgs) Handles btnCustomerGet.Click
        'Customer GET
        'This code sample gets all active cutsomers and formats the output. 
        Try
            If lvCompanyFiles.SelectedItems.Count = 0 Then
                MessageBox.Show("Select a company file", AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' Every exit path after this point, whether early exit, success or the Catch block,
            ' puts the cursor back to Default.
            Cursor = Cursors.WaitCursor
            'Connect to QuickBooks. First line of code to call to make all other API calls below work. 
            If ConnectToQuickBooks(lvCompanyFiles.SelectedItems(0).SubItems(1).Text) = False Then
                Cursor = Cursors.Default
                Exit Sub
            End If

            'Customer data handling class
            Dim custs As New Customers

            'Local variable that will contain a list of Cust objects 
            'With the same properties as the business object Cust
            'This is initialized to prevent mistakes in the code
            Dim ListOfCustomers As New List(Of Customer)

            'Get all current Customers, ordering them by Full name
            'and passing QBFC constants to adjust the call to this
            'very specific API from QB Where we want only active Customers,
            'we only want a maximum of 20 records To be returned, And 
            'ONLY Name filter will be considered (In this Case there is no Name filter)
            'Because the method returns a list, we specify that this list will
            'be stored in the local variable we created above
            ListOfCustomers = custs.GetAllCustomer(Enumerations.qbActiveStatus.ActiveOnly, 20, Enumerations.qbOperator.StartWith, "", "")

            'Populate a string To show the names Of the Customers that were returned. 
            Dim strListOfCustomers As String = ""
            For Each customer As Customer In ListOfCustomers
                strListOfCustomers = strListOfCustomers & customer.FullName & Environment.NewLine
            Next
            Cursor = Cursors.Default
            ' If no customers come back, the message box is shown empty.
            MessageBox.Show(strListOfCustomers, AppName, MessageBoxButtons.OK, MessageBoxIcon.Information)

            'Close the QuickBooks connection
            CloseQBConnection()
        Catch ex As Exception
            CloseQBConnection()
            Cursor = Cursors.Default
            MessageBox.Show(ex.Message, AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnInvoiceGet_Click(sender As Object, e As EventArgs) Handles btnInvoiceGet.Click
        Try
            If lvCompanyFiles.SelectedItems.Count = 0 Then
                MessageBox.Show("Select a company file", AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            Cursor = Cursors.WaitCursor
            'Connect to QuickBooks. First line of code to call to make all other API calls below work. 
            If ConnectToQuickBooks(lvCompanyFiles.SelectedItems(0).SubItems(1).Text) = False Then
                Cursor = Cursors.Default
                Exit Sub
            End If

            'Invoice data handling class
            Dim invc As New Invoices

            'Local variable that will contain a list of Invoice objects 
            'With the same properties as the business object Invoice
            'This is initialized To prevent mistakes in the code
            Dim ListOfInvoices As New List(Of Invoice)

            'Get the Invoices, passing QBFC constants to adjust the call to this
            'very specific API from QB, we only want a maximum of 10 records To
            'be returned, And ONLY Name filter will be considered (In
            'this Case there is no Name filter already) 
            'Because the method returns a list, we specify that this list will
            'be stored In the local variable we created above
            ListOfInvoices = invc.GetAllInvoice(True, True, Enumerations.qbPaidStatus.PaidOnly, 10, "")

            'Populate a string To show the Invoices that were returned. 
            Dim strListOfInvoices As String = ""
            For Each invoice As Invoice In ListOfInvoices
                strListOfInvoices = strListOfInvoices & invoice.TxnID & " " & invoice.TxnNumber & " " & invoice.CustomerRef_FullName & " " & invoice.ClassRef_FullName & " " & invoice.ARAccountRef_FullName & Environment.NewLine

                For Each invoiceLine As InvoiceLineRet In invoice.invoiceLineRetList
                    ' Each line is indented four spaces under the invoice it belongs to, so each
                    ' invoice reads as a group.
                    strListOfInvoices = strListOfInvoices & Space(4) & invoiceLine.TxnLineID & " " & invoiceLine.ItemRef_FullName & " " & invoiceLine.Desc & " " & invoiceLine.PARENT_IDKEY & Environment.NewLine
                Next
            Next
            Cursor = Cursors.Default
            MessageBox.Show(strListOfInvoices, AppName, MessageBoxButtons.OK, MessageBoxIcon.Information)

            'Close the QuickBooks connection
            CloseQBConnection()
        Catch ex As Exception
            CloseQBConnection()
            Cursor = Cursors.Default
            MessageBox.Show(ex.Message, AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnInvoiceAdd_Click(sender As Object, e As EventArgs) Handles btnInvoiceAdd.Click
        Try
            If lvCompanyFiles.SelectedItems.Count = 0 Then
                MessageBox.Show("Select a company file", AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            'Connect to QuickBooks. First line of code to call to make all other API calls below work. 
            If ConnectToQuickBooks(lvCompanyFiles.SelectedItems(0).SubItems(1).Text) = False Then
                Exit Sub
            End If

            'Invoice data handling class
            Dim invcs As New Invoices

            'This Is the Invoice record that will be created
            'for our sample code
            Dim newInvoice As New Invoice

            'This Is the InvoiceLiNeRet record that will be used To query And/or create/modify
            'for our sample code. While it Is only one record per itteration, it will be populated
            'into a list that Is REQUIRED To pass To the business logic class BEFORE we call
            'UpdateQuickbooks() method
            Dim newInvoiceLineRet As New InvoiceLineRet

            'This will be a list of invoice records returned
            Dim ArrayInvoices As List(Of Invoice)

            'Begin Invoice By Add
            With newInvoice
                .TxnID = "123456"
                .CustomerRef_FullName = "Abercrombie, Kristy"
                .TxnDate = "11/5/2021"
                .RefNumber = "111"
                .Operation = "Add"
            End With

            'This is required because at least one InvoiceLiNeRet must
            'be passed into the newInvoice object for this API
            With newInvoiceLineRet
                .ItemRef_FullName = "Installation"
                .Amount = "10"
                .SeqNum = 1
            End With
            ' SeqNum 1 and 2 set the order used once gSortRecordsBySeqNum is True.
            newInvoice.invoiceLineRetList.Add(newInvoiceLineRet)

            'Add invoice with complex InvoiceLinieRet objects
            newInvoiceLineRet = New InvoiceLineRet
            'This is required because at least one InvoiceLiNeRet must
            'be passed into the newInvoice object
            With newInvoiceLineRet
                .ItemRef_FullName = "Repairs"
                .Amount = "15"
                .SeqNum = 2
            End With
            newInvoice.invoiceLineRetList.Add(newInvoiceLineRet)

            'Order according to thei SeqNum.
            gSortRecordsBySeqNum = True

            ArrayInvoices = New List(Of Invoice)
            ' The invoice goes in the first argument with Nothing in the second. The returned list
            ' is printed in the same layout as the Invoice Get sample.
            ArrayInvoices = invcs.UpdateQuickBooks(newInvoice, Nothing)

            Dim _data As String = ""
            For Each _invoice As Invoice In ArrayInvoices
                _data = _data & _invoice.TxnID & " " & _invoice.TxnNumber & " " & _invoice.CustomerRef_FullName & " " & _invoice.ClassRef_FullName & " " & _invoice.ARAccountRef_FullName & Environment.NewLine
                For Each invoiceLine As InvoiceLineRet In _invoice.invoiceLineRetList
                    _data = _data & Space(4) & invoiceLine.TxnLineID & " " & invoiceLine.ItemRef_FullName & " " & invoiceLine.Desc & " " & invoiceLine.PARENT_IDKEY & Environment.NewLine
                Next
            Next

            MessageBox.Show(_data, AppName, MessageBoxButtons.OK, MessageBoxIcon.Information)

            'Close the QuickBooks connection
            CloseQBConnection()
        Catch ex As Exception
            CloseQBConnection()
            MessageBox.Show(ex.Message, AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnTimeTrackingGet_Click(sender As Object, e As EventArgs) Handles btnTimeTrackingGet.Click
        'TimeTracking GET
        'This code sample gets all timetrackings tracking(s) and formats the output. 
        Try
            If lvCompanyFiles.SelectedItems.Count = 0 Then
                MessageBox.Show("Select a company file", AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            Cursor = Cursors.WaitCursor
            'Connect to QuickBooks. First line of code to call to make all other API calls below work. 
            If ConnectToQuickBooks(lvCompanyFiles.SelectedItems(0).SubItems(1).Text) = False Then
                Cursor = Cursors.Default
                Exit Sub
            End If

            'TimeTracking data handling class
            Dim timetracks As New TimeTrackings

            'Local variable that will contain a list of TimeTracking objects 
            'With the same properties as the business object 
            'This is initialized To prevent mistakes in the code
            Dim ListOfTimeTrackings As New List(Of TimeTracking)

            'Get all current TimeTrackings
            'we only want a maximum of 10 records To be returned
            'Because the method returns a list, we specify that this list will
            'be stored In the local variable we created above
            ListOfTimeTrackings = timetracks.GetAllTimeTracking(10, "")

            'Populate a string To show the TimeTrackings that were returned. 
            Dim strListOfTimeTrackings As String = ""
            For Each timetracking As TimeTracking In ListOfTimeTrackings
                strListOfTimeTrackings = strListOfTimeTrackings & timetracking.TxnID & " " & timetracking.TxnDate & " " & timetracking.EntityRef_FullName & " " & timetracking.ItemServiceRef_FullName & " " & timetracking.Duration & Environment.NewLine
            Next
            Cursor = Cursors.Default
            MessageBox.Show(strListOfTimeTrackings, AppName, MessageBoxButtons.OK, MessageBoxIcon.Information)

            'Close the QuickBooks connection
            CloseQBConnection()
        Catch ex As Exception
            CloseQBConnection()
            Cursor = Cursors.Default
            MessageBox.Show(ex.Message, AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnTimeTrackingAdd_Click(sender As Object, e As EventArgs) Handles btnTimeTrackingAdd.Click
        'TimeTracking ADD
        'This code sample adds a time tracking tracking
        Try
            If lvCompanyFiles.SelectedItems.Count = 0 Then
                MessageBox.Show("Select a company file", AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            'Connect to QuickBooks. 
            If ConnectToQuickBooks(lvCompanyFiles.SelectedItems(0).SubItems(1).Text) = False Then
                Exit Sub
            End If

            'TimeTracking data handling class
            Dim timetracks As New TimeTrackings

            'This is the TimeTracking record that will be used To add or update
            Dim ownTimeTracking As New TimeTracking

            'This will be a list of time tracking records returned
            Dim ArrayTimeTrackings As New List(Of TimeTracking)

            'Add our new record

            With ownTimeTracking
                .TxnID = "123456"
                .TxnDate = "11/8/2021"
                .EntityRef_FullName = "Dan T. Miller"
                .ItemServiceRef_FullName = "Installation"
                ' The duration is an ISO 8601 duration string, so "PT2H30M" means 2 hours and 30
                ' minutes, or 150 minutes in all.
                .Duration = "PT2H30M"
                .Operation = "Add"
            End With

            ' A single record is passed first with Nothing second. The records returned are listed
            ' in the same format as the Time Tracking Get sample.
            ArrayTimeTrackings = timetracks.UpdateQuickBooks(ownTimeTracking, Nothing) 'Nothing will be passed on this record for the ArrayTimeTrackings object 

            Dim _data As String = ""
            For Each _timetracking As TimeTracking In ArrayTimeTrackings
                _data = _data & _timetracking.TxnID & " " & _timetracking.TxnDate & " " & _timetracking.EntityRef_FullName & " " & _timetracking.ItemServiceRef_FullName & " " & _timetracking.Duration & Environment.NewLine
            Next

            Cursor = Cursors.Default
            MessageBox.Show(_data, AppName, MessageBoxButtons.OK, MessageBoxIcon.Information)

            'Close the QuickBooks connection
            CloseQBConnection()
        Catch ex As Exception
            CloseQBConnection()
            MessageBox.Show(ex.Message, AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


End Class
