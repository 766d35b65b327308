' Moves QuickBooks Customer records into the database and sends customer custom fields back to
' QuickBooks as DataExt requests. Populate chooses between one whole-table request and paged
' iterator reads, and hands large tables to PopulateBlock. StartRecordAndDataBlock and
' ContinueRecordAndDataBlock expose the same iterator to a caller that pulls one page at a time as
' a queue. Each step works through shared globals: a request helper leaves its reply and counts in
' gResponse, gRetCount, gIteratorRemainingCount and the status fields, and the next lines read
' them, so a query must finish before its counts or response are used. gCancel is checked between
' steps, and failures go to NewError and the log instead of being thrown.
Option Explicit On

Partial Public Class Customers

    'Errors

    Private Function AddCustomFields(_sendCustomer As Customer, _sentCustomer As Customer) As Boolean
        'Add Data Ext
        Try

            ' The fifteen values are passed in field order. The loop below walks the shared
            ' gCustomFieldList and numbers each entry from 1 by its position, so the counter
            ' handed to the request builders is the field's slot.
            CustomFieldsListMaker(_sendCustomer.CustomField1, _sendCustomer.CustomField2, _sendCustomer.CustomField3,
                                          _sendCustomer.CustomField4, _sendCustomer.CustomField5, _sendCustomer.CustomField6,
                                          _sendCustomer.CustomField7, _sendCustomer.CustomField8, _sendCustomer.CustomField9,
                                          _sendCustomer.CustomField10, _sendCustomer.CustomField11, _sendCustomer.CustomField12,
                                          _sendCustomer.CustomField13, _sendCustomer.CustomField14, _sendCustomer.CustomField15)

            Dim counter As Integer = 0

            For Each data As String In gCustomFieldList
                Try
                    ' The counter is raised before any skip, so a skipped entry still uses up its
                    ' number and later fields keep their slot.
                    counter += 1
                    BuildXmlTableHeaderModRq("DataExt", counter) 'To modify a record
                    ' When the builder returns False, the loop moves on without a footer or a
                    ' send, so no request goes out for that field.
                    If Not BuildDataExtAdd(data, counter, TableNameQB, _sentCustomer.ListID, "", "", "", "") Then
                        Continue For
                    End If
                    BuildXmlTableFooterModRq("DataExt")
                    ' Sends the built request and keeps the reply in gResponse. The status check
                    ' below follows the parse of that reply.
                    gResponse = gXmlBuilder.NewSendRequest
                    GetAttributesFromModRs("DataExt")
                    ' A QuickBooks error on one field is filed against gIDKEYUpdating and logged,
                    ' and the remaining fields are still sent.
                    If gStatusSeverity = "Error" Then
                        NewError(TableNameQB, "ModRecords", gStatusMessage + ". Custom Field: " + data, gIDKEYUpdating, Nothing)
                        glog.LogEntry(gError, "Error modifying record. Table: Customer. " + gStatusMessage + ". Custom Field: " + data,
                                      gMyName)
                    End If
                Catch ex As Exception
                    ' Exceptions are caught per field, so one bad value does not stop the rest,
                    ' and the method still returns True.
                    NewError(TableNameQB, "AddRecords", ex.Message + ". Custom Field: " + data, gIDKEYUpdating, Nothing)
                    glog.LogEntry(gError, "Error modifying record. Table: Customer. " + ex.Message + ". Custom Field: " & data,
                                  gMyName)
                End Try
            Next
            Return True
        Catch ex As Exception
            ' Only a failure outside the per-field loop, such as while building the list, reaches
            ' here. It is filed under the customer's ListID, and the method returns False.
            NewError(TableNameQB, "AddCustomFields", ex.Message, _sendCustomer.ListID, errorList)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Sends only the custom fields that differ between the new values and the values last sent. At
    ''' each position the new value is compared with the old one. Equal values are skipped, the
    ''' literal text "Null" becomes a delete request, and anything else becomes a modify request.
    ''' For example, if field 3 was "Blue" and is now "Null", counter is 3 and a DataExt delete is
    ''' built, sent and parsed as a delete reply.
    ''' </summary>
    Private Function UpdateCustomFields(_sendCustomer As Customer, _sentCustomer As Customer) As Boolean
        'Add Data Ext
        Try
            Dim oldData As New List(Of String)
            ' oldData is indexed 0-based by counter - 1 once counter is raised. The two lists must
            ' therefore list the fields in the same order, or changes land on the wrong field.
            oldData = CustomFieldsListCopier(_sentCustomer.CustomField1, _sentCustomer.CustomField2,
                                                     _sentCustomer.CustomField3, _sentCustomer.CustomField4,
                                                     _sentCustomer.CustomField5, _sentCustomer.CustomField6,
                                                     _sentCustomer.CustomField7, _sentCustomer.CustomField8,
                                                     _sentCustomer.CustomField9, _sentCustomer.CustomField10,
                                                     _sentCustomer.CustomField11, _sentCustomer.CustomField12,
                                                     _sentCustomer.CustomField13, _sentCustomer.CustomField14,
                                                     _sentCustomer.CustomField15)

            CustomFieldsListMaker(_sendCustomer.CustomField1, _sendCustomer.CustomField2, _sendCustomer.CustomField3,
                                          _sendCustomer.CustomField4, _sendCustomer.CustomField5, _sendCustomer.CustomField6,
                                          _sendCustomer.CustomField7, _sendCustomer.CustomField8, _sendCustomer.CustomField9,
                                          _sendCustomer.CustomField10, _sendCustomer.CustomField11, _sendCustomer.CustomField12,
                                          _sendCustomer.CustomField13, _sendCustomer.CustomField14, _sendCustomer.CustomField15)

            Dim counter As Integer = 0

            For Each data As String In gCustomFieldList
                Try
                    counter += 1
                    ' If oldData has fewer entries than gCustomFieldList, this index throws. The
                    ' inner Catch logs it for that field, and the loop goes on.
                    If data = oldData(counter - 1) Then
                        Continue For
                    End If
                    ' The header, footer and reply parser below all use this same "Null" test, so
                    ' a field is handled wholly as a delete or wholly as a modify.
                    If data = "Null" Then
                        BuildXmlTableHeaderDelRq("DataExt", counter) 'To delete list Custom field
                    Else
                        BuildXmlTableHeaderModRq("DataExt", counter) 'To modify a record
                    End If
                    ' A False result skips the footer and the send for this field.
                    If Not BuildDataExtMod(data, counter, TableNameQB, _sentCustomer.ListID, "", "", "", "") Then
                        Continue For
                    End If
                    If data = "Null" Then
                        BuildXmlTableFooterDelRq("DataExt")
                    Else
                        BuildXmlTableFooterModRq("DataExt")
                    End If
                    gResponse = gXmlBuilder.NewSendRequest
                    If data = "Null" Then
                        GetAttributesFromDelRs("DataExt")
                    Else
                        GetAttributesFromModRs("DataExt")
                    End If
                    If gStatusSeverity = "Error" Then
                        NewError(TableNameQB, "ModRecords", gStatusMessage + ". Custom Field: " + data, gIDKEYUpdating, Nothing)
                        glog.LogEntry(gError, "Error modifying record. Table: Customer. " + gStatusMessage + ". Custom Field: " + data,
                                      gMyName)
                    End If
                Catch ex As Exception
                    NewError(TableNameQB, "ModRecords", ex.Message + ". Custom Field: " + data, gIDKEYUpdating, Nothing)
                    glog.LogEntry(gError, "Error modifying record. Table: Customer. " + ex.Message + ". Custom Field: " & data,
                                  gMyName)
                End Try
            Next
            Return True
        Catch ex As Exception
            NewError(TableNameQB, "UpdateCustomFields", ex.Message, _sendCustomer.ListID, errorList)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Starts a paged read for a caller that pulls customers page by page: it sets the page size,
    ''' opens the QuickBooks iterator and returns the first page as a queue. The ByRef counts report
    ''' progress. For example, gRetCount "100" and gIteratorRemainingCount "250" give
    ''' TotalRecordNumber 350, ReturnedRecordNumber 100 and RemainingRecordNumber 250. A missing
    ''' connection, a cancel and an exception all return an empty queue. Only the first and last set
    ''' errorMsg, so a caller tells them apart by errorMsg and the events.
    ''' </summary>
    Public Function StartRecordAndDataBlock(ByVal MaxReturnedPerRequest As Integer, Optional ByRef errorMsg As String = "",
                                            Optional ByRef TotalRecordNumber As Integer = Nothing,
                                            Optional ByRef ReturnedRecordNumber As Integer = Nothing,
                                            Optional ByRef RemainingRecordNumber As Integer = Nothing) As Queue(Of Customer)

        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB + " table: Error: No QuickBooks connection was found")
                Return New Queue(Of Customer)
            End If
            Dim customerL = New List(Of Customer)
            Dim customerQ = New Queue(Of Customer)
            ' The page size is stored on the shared task; Populate also compares record counts
            ' against this value.
            gTask.AmountRecordsPerQuery = MaxReturnedPerRequest
            RaiseEvent StatusEvent("Querying QuickBooks")

            'Query and set Response
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of Customer)
            End If
            ' True opens a new iterator. The counts and response read below come from this call's
            ' reply, and ContinueRecordAndDataBlock later resumes through gIteratorID.
            GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.Customer, True)
            ' The total is fixed here from the first reply. Later pages report this stored value
            ' instead of recomputing it.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            TotalRecordNumber = gtotalRecord
            RemainingRecordNumber = Integer.Parse(gIteratorRemainingCount)
            ' mRecordCount restarts at this page's count and becomes the running total that
            ' ContinueRecordAndDataBlock adds to.
            mRecordCount = Integer.Parse(gRetCount)
            ReturnedRecordNumber = mRecordCount
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of Customer)
            End If
            ' Records are parsed into a list and then copied into the queue in the same order.
            WalkCustomerQueryRs(customerL, gResponse)
            For Each line In customerL
                customerQ.Enqueue(line)
            Next
            StartRecordAndDataBlock = customerQ
        Catch ex As Exception
            errorMsg = TableNameQB + " table" + ". ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent(TableNameQB + " table" + ". ErrorExceptionMessage: " + ex.Message)
            Return New Queue(Of Customer)
        End Try

    End Function

    ''' <summary>
    ''' Fetches the next page of the iterator opened by StartRecordAndDataBlock, so it must only
    ''' follow that call. It resumes with gIteratorID and relies on gtotalRecord and mRecordCount
    ''' kept from earlier pages.
    ''' </summary>
    Public Function ContinueRecordAndDataBlock(Optional ByRef errorMsg As String = "",
                                               Optional ByRef TotalRecordNumber As Integer = Nothing,
                                               Optional ByRef ReturnedRecordNumber As Integer = Nothing,
                                               Optional ByRef RemainingRecordNumber As Integer = Nothing) As Queue(Of Customer)

        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB + " table: Error: No QuickBooks connection was found")
                Return New Queue(Of Customer)
            End If
            ' No records left is reported as errorMsg "Completed" with an empty queue, which is
            ' the caller's signal to stop. If gIteratorRemainingCount is not a number, Parse
            ' throws and the Catch reports it instead.
            If Integer.Parse(gIteratorRemainingCount) <= 0 Then
                errorMsg = "Completed"
                RaiseEvent StatusEvent("Completed")
                Return New Queue(Of Customer)
            End If
            Dim customerL = New List(Of Customer)
            Dim customerQ = New Queue(Of Customer)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of Customer)
            End If
            GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.Customer, False, gIteratorID)
            TotalRecordNumber = gtotalRecord
            RemainingRecordNumber = Integer.Parse(gIteratorRemainingCount)
            ' Adds this page to the running count. After pages of 100 and 100 with 150 remaining,
            ' ReturnedRecordNumber is 200 and TotalRecordNumber stays 350.
            mRecordCount += Integer.Parse(gRetCount)
            ReturnedRecordNumber = mRecordCount
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of Customer)
            End If
            WalkCustomerQueryRs(customerL, gResponse)
            For Each line In customerL
                customerQ.Enqueue(line)
            Next
            ContinueRecordAndDataBlock = customerQ
        Catch ex As Exception
            errorMsg = TableNameQB + " table" + ". ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent(TableNameQB + " table" + ". ErrorExceptionMessage: " + ex.Message)
            Return New Queue(Of Customer)
        End Try

    End Function
    ''' <summary>
    ''' Fills the database's Customer table from QuickBooks and returns True only when records were
    ''' written without a cancel. A record count larger than gTask.AmountRecordsPerQuery is handed
    ''' to the paged readers; otherwise the whole table comes back in one request.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating Customer Table.", gMyName)
            RaiseEvent StatusEvent("Populating Customer Table.")
            gRecordSent = 0
            customerList = New List(Of Customer)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Leaves the table's record count in gRetCount. A count of "0" skips straight to the
            ' status checks at the end.
            GetRecordCount(TableNameQB, Enumerations.qbTableName.Customer)
            If gRetCount <> "0" Then
                ' If gRetCount is not a number, TryParse sets gtotalRecord to 0 and the
                ' single-request path below runs.
                If Integer.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        If gPopulateMultiThreading Then
                            Return PopulateBlockMultiThreat()
                        Else
                            Return PopulateBlock()
                        End If
                    End If
                End If
                'Query and set Response
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendRequestToQB(TableNameQB, Enumerations.qbTableName.Customer)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty reply is treated as a failure and logged with gStatusMessage.
                If gResponse = "" Then
                    glog.LogEntry(gError, "Customer: " + gStatusMessage, gMyName)
                    NewError(TableNameQB, "Populating", gStatusMessage, gIDKEYUpdating, Nothing)
                    Return False
                Else
                    GetAttributes(TableNameQB)
                    ' Status code "0" means success. Any other code falls through to the checks
                    ' after this block.
                    If gStatusCode = "0" Then
                        TracePopulateSave(TableNameQB)
                        WalkCustomerQueryRs(customerList)
                        RaiseEvent StatusEvent("Sending records to database")
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return False
                        End If
                        AppendStartQuery(TableNameDB)
                        If Not OpenDatabaseConnection() Then
                            glog.LogEntry(gError, "Error Populating Customer Table. NO database connection.", gMyName)
                            RaiseEvent CancelEvent()
                            Return False
                        End If
                        ' With gAppendData "del", both the customer table and shiptoaddressret are
                        ' emptied before the new records are sent, either by recreating the tables
                        ' or by deleting their rows.
                        If gAppendData = "del" And gCreateTablesFromScratch Then
                            gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                            gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "shiptoaddressret", gConnectionString)
                        ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                            DeleteRecordFromDB(TableNameDB, True)
                            DeleteRecordFromDB("shiptoaddressret", True)
                        End If
                        ' The counts are reset to this batch before sending, so sending progress
                        ' is measured against what was parsed.
                        gtotalRecord = customerList.Count
                        gRecordSent = 0
                        SendResponseToDatabase(customerList)
                        ' A cancel during sending returns False without raising CancelEvent and
                        ' without AppendEndQuery.
                        If gCancel Then
                            Return False
                        End If
                        AppendEndQuery(TableNameDB)
                        Return True
                    End If
                End If
            End If

            ' The no-match message means the table has no customers. It is logged as a warning,
            ' not filed as an error.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Customer is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName)
                Return False
            End If

            glog.LogEntry(gError, "Error Populating " + " Customer " + "  Table. " + gStatusMessage, gMyName)
            NewError(TableNameQB, "Populating", gStatusMessage, gIDKEYUpdating, Nothing)
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Customer " + " Table. " + ex.Message, gMyName)
            NewError(TableNameQB, "Populating", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Populates through the QuickBooks iterator page by page, writing each page before fetching
    ''' the next. The first reply sets the total, and the loop runs until the running count reaches
    ''' it. For example, with a total of 250 and pages of 100, the count goes 100, 200, 250 and the
    ''' loop stops after the third page.
    ''' </summary>
    Private Function PopulateBlock() As Boolean

        Try
            gRecordSent = 0
            mRecordCount = 0
            customerList = New List(Of Customer)
            RaiseEvent StatusEvent("Querying QuickBooks")
            'Query and set Response
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.Customer, True)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' A bad first reply stops here, before the database is opened or cleared.
            If Not FirstReplyIsGood(TableNameQB) Then Return False
            WalkCustomerQueryRs(customerList, gResponse)
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating Customer Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Clearing happens once, before the first page is written, so later pages are added on
            ' top of the first.
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "shiptoaddressret", gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                DeleteRecordFromDB(TableNameDB, True)
                DeleteRecordFromDB("shiptoaddressret", True)
            End If
            AppendStartQuery(TableNameDB)
            SendResponseToDatabase(customerList)
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mRecordCount.ToString)
            While mRecordCount < gtotalRecord
                ' A fresh list for each page keeps SendResponseToDatabase from resending earlier
                ' pages.
                customerList = New List(Of Customer)
                RaiseEvent StatusEvent("Querying QuickBooks")
                'Query and set Response
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' False resumes the open iterator through gIteratorID instead of starting over.
                GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.Customer, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                mRecordCount += Integer.Parse(gRetCount)
                WalkCustomerQueryRs(customerList, gResponse)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendResponseToDatabase(customerList)
                ' The running count is traced after each page is saved.
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            End While
            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Customer " + " Table. " + ex.Message, gMyName)
            NewError(TableNameQB, "PopulatingBlock", ex.Message, "", Nothing)
            Return False
        End Try
    End Function
End Class
