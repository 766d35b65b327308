' Copies QuickBooks customer records into a local database table and sends local changes back to
' QuickBooks. A full load runs GetRecordsFromQb on a background thread, which requests blocks
' through an iterator, parses each block into a list and queues it, while PopulateBlockMultiThreat
' dequeues those lists under a lock and writes them with SendResponseToDatabase. RefreshFromQB
' first removes customers that QuickBooks reports as deleted, together with their child rows, and
' then fetches and writes records from a refresh request. UpdateQB reads the rows marked for
' update, add and delete along with their child tables, then sends each one to QuickBooks
' according to its operation. The methods share module-level state such as gResponse,
' gStatusMessage, gCancel and gtotalRecord, which each request overwrites.
Option Strict Off
Option Explicit On
Imports System.Threading
Imports Enumerations

Partial Public Class Customers


    ''' <summary>
    ''' Returns True only after AppendEndQuery has run. A cancel, a missing connection, a failed
    ''' first block, a reader that stops early, or an exception all give False, and the querier
    ''' thread is aborted on the cancel, connection and exception paths.
    ''' </summary>
    Private Function PopulateBlockMultiThreat() As Object

        Dim RequestXML As String = ""
        Dim maxReturned As Integer = gtotalRecord
        Dim mThreadQuerier As Thread = Nothing
        Try
            ' Resets the queues and counter that GetRecordsFromQb fills. This has to happen before
            ' the thread starts, or the thread could enqueue into the previous run's objects.
            mResponseQueue = New Queue(Of String)
            mCustomerParsedQueue = New Queue(Of List(Of Customer))
            mRecordCount = 0
            customerList = New List(Of Customer)

            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Checking for a cancel before the thread starts means a cancel here leaves nothing
            ' running.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The querier starts before the connection is opened, so the QuickBooks query overlaps
            ' the table work below. The tables are reset only once its first block is parsed.
            mThreadQuerier = New Thread(AddressOf GetRecordsFromQb)
            mThreadQuerier.Start()
            ' The querier is already running, so a missing connection has to abort it rather than
            ' leave it querying QuickBooks.
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating Customer Table. NO database connection.", gMyName, False)
                mThreadQuerier.Abort()
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is cleared only once the first block has been read from QuickBooks.
            If Not FirstBlockParsed(mThreadQuerier, Function() mCustomerParsedQueue.Count, TableNameQB) Then
                ' FirstBlockParsed can also fail without a cancel; CancelEvent is raised only when
                ' gCancel is set.
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If
            ' In "del" mode, the customer table and shiptoaddressret are either recreated or
            ' emptied, depending on gCreateTablesFromScratch. Any other gAppendData value keeps
            ' the existing rows, so new records are appended.
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)     'creating table in db
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "shiptoaddressret", gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                DeleteRecordFromDB(TableNameDB, True)     'delete the database
                DeleteRecordFromDB("shiptoaddressret", True)
            End If
            ' Pairs with AppendEndQuery after the loop. The end query runs only when the loop
            ' exits normally without a cancel.
            AppendStartQuery(TableNameDB)
            ' Polls the parsed queue, waiting briefly while it is empty. Leaving the loop needs a
            ' cancel, enough blocks to use up maxReturned, or the querier thread ending with nothing
            ' left queued; a querier that stopped before reading every record ends the load without
            ' the end query.
            Do While True
                If gCancel = True Then
                    mThreadQuerier.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' For example, with gtotalRecord at 2500 and a finished thread that counted 2500,
                ' the loop exits normally. If the thread stopped after counting 1000, the error is
                ' logged and False is returned.
                If Not mThreadQuerier.IsAlive AndAlso mCustomerParsedQueue.Count = 0 Then
                    If mRecordCount >= gtotalRecord Then Exit Do
                    glog.LogEntry(gError, "Populate Block MultiThreat Customer  Table. Reader stopped before all records were read.", gMyName, False)
                    Return False
                End If
                If mCustomerParsedQueue.Count > 0 Then
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel = True Then
                        mThreadQuerier.Abort()
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' Counts down by block size rather than by parsed rows. With maxReturned at
                    ' 2500 and 1000 records per query, the third block leaves -500, and the loop
                    ' ends once that block is written.
                    maxReturned = maxReturned - gTask.AmountRecordsPerQuery

                    ' Locks the same queue object the querier locks while enqueuing, so Dequeue
                    ' and Enqueue never run at the same time.
                    SyncLock mCustomerParsedQueue
                        customerList = mCustomerParsedQueue.Dequeue()
                    End SyncLock
                    SendResponseToDatabase(customerList)
                    ' Starts a fresh list so the block just written is not reused by the next
                    ' dequeue.
                    customerList = New List(Of Customer)
                    If maxReturned <= 0 Then
                        Exit Do
                    End If
                Else
                    ' Waits 10 ms while the querier is still fetching or parsing the next block.
                    Thread.Sleep(10)
                End If
            Loop

            ' A cancel set while the last block was being written skips the end query and returns
            ' False without raising CancelEvent.
            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)
            Return True
        Catch ex As Exception
            ' Stops the querier so it does not keep requesting blocks after the load has failed.
            If mThreadQuerier IsNot Nothing Then mThreadQuerier.Abort()
            glog.LogEntry(gError, "Populate Block MultiThreat Customer  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "", Nothing)
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Runs on the querier thread. The first call starts the QuickBooks iterator, and later calls
    ''' continue it with gIteratorID. The first response sets gtotalRecord to the returned count
    ''' plus the remaining count: 1000 returned and 1500 remaining gives 2500, and blocks are then
    ''' requested until mRecordCount reaches 2500.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim tCustomerList As List(Of Customer) = New List(Of Customer)
        Try
            GetRecordAndDataStart(TableNameQB, qbTableName.Customer, True, "")
            ' An empty first response ends the thread with nothing queued, which the consumer then
            ' sees as a finished thread with an empty queue.
            If gResponse = "" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb Customer  Table. " & gStatusMessage, gMyName, False)
                Return
            End If
            ' The raw response only passes through mResponseQueue: it is enqueued, traced through
            ' Peek, then dequeued for parsing.
            mResponseQueue.Enqueue(gResponse)
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkCustomerQueryRs(tCustomerList, mResponseQueue.Dequeue, False, False)
            SyncLock mCustomerParsedQueue
                mCustomerParsedQueue.Enqueue(tCustomerList)
            End SyncLock
            ' A new list is needed because the one just queued now belongs to the consumer.
            tCustomerList = New List(Of Customer)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then Return
            Do Until mRecordCount >= gtotalRecord
                If gCancel = True Then Return
                ' Holds off the next request while more than 10 parsed blocks are waiting.
                Do Until mCustomerParsedQueue.Count <= 10
                    Thread.Sleep(100)
                Loop

                ' Unlike the first request, later responses are queued and parsed without an
                ' empty-response check.
                GetRecordAndDataStart(TableNameQB, qbTableName.Customer, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                tCustomerList = New List(Of Customer)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkCustomerQueryRs(tCustomerList, mResponseQueue.Dequeue, False, False)
                SyncLock mCustomerParsedQueue
                    mCustomerParsedQueue.Enqueue(tCustomerList)
                End SyncLock
                ' The count is raised only after the block is queued, which keeps the consumer's
                ' mRecordCount check consistent with what it can still dequeue.
                mRecordCount += Integer.Parse(gRetCount)
            Loop
        Catch ex As Exception
            ' An abort from the consumer or a cancel ends the thread quietly; any other failure is
            ' logged and recorded.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then Return
            glog.LogEntry(gError, "ErrorGetRecordsFromQb Customer  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "", Nothing)
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the refresh response has status code "0" and the records were sent
    ''' without a cancel. Failures in HandlesDeletedListFromQB are caught inside it, so the refresh
    ''' continues after them.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing Customer Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing Customer Table.")
            gRecordSent = 0
            customerList = New List(Of Customer)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Deletions are applied before the changed records are fetched and written.
            HandlesDeletedListFromQB()
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.Customer)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gResponse = "" Then
                glog.LogEntry(gError, "Customer: " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing", gStatusMessage, "", Nothing)
                Return False
            End If
            GetAttributes(TableNameQB)
            ' Status "0" is the success path; any other status falls through to the message checks
            ' below.
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkCustomerQueryRs(customerList, "", False, False)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' gtotalRecord is reset to this batch's size, and mRefreshing is True only while
                ' this send runs.
                gtotalRecord = customerList.Count
                gRecordSent = 0
                mRefreshing = True
                SendResponseToDatabase(customerList)
                mRefreshing = False
                If gCancel Then
                    Return False
                End If
                Return True
            End If

            ' Both not-found messages return False on exact string matches. The first is logged as
            ' info meaning nothing changed; the second is also recorded through NewError.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "Customer table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = "Customer table. A query request did not find a matching object in QuickBooks" Then
                NewError(TableNameQB, "Refreshing", gStatusMessage, "", Nothing)
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing Customer table. " & gStatusMessage, gMyName, False)
                NewError(TableNameQB, "Refreshing", gStatusMessage, "", Nothing)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing Customer table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Refreshing", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' For each ListID that QuickBooks reports as deleted, reads the customer's contacts and then
    ''' deletes rows in this order: additional contacts, each contact's additional contacts,
    ''' contacts, notes, ship-to addresses, and finally the customer row. Errors are logged and
    ''' swallowed.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, qbTableName.Customer)
            GetAttributesListDeleted()
            If gStatusCode = "0" Then
                WalkListDeletedRetQueryRs()
                Dim found As Boolean = False
                For Each ListDeleted In gListDeletedRetList
                    Dim currentCustomer As Customer = New Customer
                    currentCustomer.ListID = ListDeleted.ListID
                    ' Contacts must be read before the contactsret rows are deleted, because their
                    ' ListIDs are the keys for their own additional contacts.
                    dataReaderObject = GetDataRecordsByTableChildName("contactsret", currentCustomer.ListID)
                    Do While dataReaderObject.Read()
                        Dim contactsRet As ContactsRet = New ContactsRet
                        contactsRet.SetDataFromDB(dataReaderObject)
                        currentCustomer.contactsRetList.Add(contactsRet)
                    Loop
                    dataReaderObject.Close()

                    For Each cl As ContactsRet In currentCustomer.contactsRetList
                        dataReaderObject = GetDataRecordsByTableChildName("additionalcontactret", cl.ListID)
                        Do While dataReaderObject.Read()
                            Dim additionalContact As AdditionalContact = New AdditionalContact
                            additionalContact.SetDataFromDB(dataReaderObject)
                            cl.additionalContactList.Add(additionalContact)
                        Loop
                        dataReaderObject.Close()
                    Next
                    DeleteChildRecordFromDB("additionalcontactret", currentCustomer.ListID)
                    For Each cl In currentCustomer.contactsRetList
                        DeleteChildRecordFromDB("additionalcontactret", cl.ListID)
                    Next
                    DeleteChildRecordFromDB("contactsret", currentCustomer.ListID)
                    DeleteChildRecordFromDB("additionalnotesret", currentCustomer.ListID)
                    DeleteChildRecordFromDB("shiptoaddressret", currentCustomer.ListID)
                    DeleteListRecordFromDB(TableNameDB, currentCustomer.ListID, found)
                    ' Logs the deleted entry only when found is True after DeleteListRecordFromDB.
                    If found Then glog.LogEntry(gInfo, ListDeleted.PrintData(), "ListDeleted", False)

                Next
            End If
        Catch ex As Exception
            ' Closes a reader left open when an exception interrupts one of the read loops.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB Customer table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Gathers update rows, then add rows, then delete rows into one list, and sends them to
    ''' QuickBooks in that order. A failure on one record is logged and skipped, and the method
    ''' still returns True after the loop unless a cancel or an outer exception occurs.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. Customer table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. Customer table.")
            gRecordSent = 0
            ' A running sequence number passed to AddRecords and ModRecords; it starts at 1 and
            ' advances for every record, including deletes and failures.
            Dim count As Integer = 1
            ' The request and response lists are reset so they hold only this run's entries.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            customerListToUpd = New List(Of Customer)

            RaiseEvent StatusEvent("Querying database...")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' get data to modify from local db
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            ' A reader of Nothing means that operation contributes no rows.
            If Not dataReaderObject Is Nothing Then
                Do While dataReaderObject.Read()
                    Dim customer As Customer = New Customer
                    customer.SetDataFromDB(dataReaderObject)
                    customerListToUpd.Add(customer)
                Loop
                dataReaderObject.Close()
            End If

            ' get data to add from local db
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then

                Do While dataReaderObject.Read()
                    Dim customer As Customer = New Customer
                    customer.SetDataFromDB(dataReaderObject)
                    customerListToUpd.Add(customer)
                Loop
                dataReaderObject.Close()
            End If

            ' get data to delete from local db
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                Do While dataReaderObject.Read()
                    Dim customer As Customer = New Customer
                    customer.SetDataFromDB(dataReaderObject)
                    customerListToUpd.Add(customer)
                Loop
                dataReaderObject.Close()
            End If

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' fill child tables
            For Each ust As Customer In customerListToUpd
                ' get additionalcontactret table
                dataReaderObject = GetDataRecordsByTableChildName("additionalcontactret", ust.ListID)
                Do While dataReaderObject.Read()
                    Dim additionalContact As AdditionalContact = New AdditionalContact
                    additionalContact.SetDataFromDB(dataReaderObject)
                    ust.additionalContactList.Add(additionalContact)
                Loop
                dataReaderObject.Close()

                ' get contactsret table
                dataReaderObject = GetDataRecordsByTableChildName("contactsret", ust.ListID)
                Do While dataReaderObject.Read()
                    Dim contactsRet As ContactsRet = New ContactsRet
                    contactsRet.SetDataFromDB(dataReaderObject)
                    ust.contactsRetList.Add(contactsRet)
                Loop
                dataReaderObject.Close()

                ' The contacts list must be filled first, because each contact's ListID selects
                ' its additional contacts.
                For Each cl As ContactsRet In ust.contactsRetList
                    ' get additional contacts of each contact
                    dataReaderObject = GetDataRecordsByTableChildName("additionalcontactret", cl.ListID)
                    Do While dataReaderObject.Read()
                        Dim additionalContact As AdditionalContact = New AdditionalContact
                        additionalContact.SetDataFromDB(dataReaderObject)
                        cl.additionalContactList.Add(additionalContact)
                    Loop
                    dataReaderObject.Close()
                Next

                dataReaderObject = GetDataRecordsByTableChildName("additionalnotesret", ust.ListID)
                Do While dataReaderObject.Read()
                    Dim additionalNotesRet As AdditionalNotesRet = New AdditionalNotesRet
                    additionalNotesRet.SetDataFromDB(dataReaderObject)
                    ust.additionalNotesRetList.Add(additionalNotesRet)
                Loop
                dataReaderObject.Close()

                dataReaderObject = GetDataRecordsByTableChildName("shiptoaddressret", ust.ListID)
                Do While dataReaderObject.Read()
                    Dim shipToAddressRet As ShipToAddressRet = New ShipToAddressRet
                    shipToAddressRet.SetDataFromDB(dataReaderObject)
                    ust.shipToAddressRetList.Add(shipToAddressRet)
                Loop
                dataReaderObject.Close()

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' The counts come from the table entry named by gCurrentTableNameDB, not from
            ' TableNameDB.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount

            For Each ust As Customer In customerListToUpd
                Try
                    ' The ListID and user data are set globally before each operation; the catch
                    ' below passes gIDKEYUpdating to NewError.
                    gIDKEYUpdating = ust.ListID
                    gUserData = ust.UserData
                    ' A record's operation string selects at most one of the three calls; any
                    ' other value only advances count.
                    If ust.Operation = "delete" Then
                        DeleteRecords(ust)
                    End If
                    If ust.Operation = "add" Then
                        AddRecords(ust, count)
                    End If
                    If ust.Operation = "update" Then
                        ModRecords(ust, count)
                    End If
                    count += 1
                Catch ex As Exception
                    ' Count still advances on failure, so later records keep the same sequence
                    ' numbers they would have had.
                    count += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks Customer table. ListID:" & ust.ListID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating, Nothing)
                    Continue For
                End Try

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' The update trace is saved only when the loop finishes without a cancel.
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks Customer table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "", Nothing)
            Return False
        End Try
    End Function


End Class
