' Loads QuickBooks purchase orders into a database table and keeps that table in step with later
' changes. Populate reads a record count first, then takes one of three paths: a single request, a
' sequential block loop (PopulateBlock), or a two-thread hand-off where GetRecordsFromQb fetches
' and parses batches while PopulateBlockMultiThreat writes them. ContinueRecordAndDataBlock lets a
' caller pull one continuation block at a time as a queue. RefreshFromQB first removes
' transactions deleted in QuickBooks through HandlesDeletedTxnFromQB, then writes changed orders
' while mRefreshing is set. Every request step overwrites shared globals such as gResponse,
' gRetCount, gIteratorID, gIteratorRemainingCount, gStatusCode and gStatusMessage, so each value
' must be read right after the call that sets it.
Imports System.Threading
Imports Enumerations

Partial Public Class PurchaseOrders
#Region "Object Properties"

#End Region

#Region "Enumerations"
#End Region

#Region "Methods for Populate QuickBooks Data"


#Region "Delegates and Events"
#End Region

#Region "Populate Subs"

    ''' <summary>
    ''' Returns the next block of an iterator that an earlier start call left in gIteratorID. Every
    ''' failure path, plus completion and cancel, returns an empty queue. errorMsg says which case
    ''' occurred, except on cancel, where it is left unchanged. mRecordCount is not reset here, so
    ''' ReturnedRecordNumber is a running total across calls. For example, three calls returning
    ''' 100, 100 and 37 records report 100, 200 and 237.
    ''' </summary>
    Public Function ContinueRecordAndDataBlock(Optional ByRef errorMsg As String = "",
                                        Optional ByRef TotalRecordNumber As Integer = 0,
                                        Optional ByRef ReturnedRecordNumber As Integer = 0,
                                        Optional ByRef RemainingRecordNumber As Integer = 0) As Queue(Of PurchaseOrder)
        Try
            ' The connection check comes before the remaining-count check, so a lost connection is
            ' reported even when the iterator is finished.
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New Queue(Of PurchaseOrder)

            End If
            ' gIteratorRemainingCount is text. If it cannot be parsed, Integer.Parse throws and
            ' the Catch returns an empty queue with the exception message. A value of 0 or below
            ' sends no request.
            If Integer.Parse(gIteratorRemainingCount) <= 0 Then
                errorMsg = "Completed"
                RaiseEvent StatusEvent("Completed")
                Return New Queue(Of PurchaseOrder)
            Else
                Dim tmpPurchaseOrderList As New List(Of PurchaseOrder)

                Dim accountQueue As New Queue(Of PurchaseOrder)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return New Queue(Of PurchaseOrder)
                End If

                ' False with gIteratorID continues the existing iterator rather than starting a
                ' new one. The reply refreshes gRetCount and gIteratorRemainingCount, which are
                ' read on the next lines.
                GetRecordAndDataStart(TableNameQB, qbTableName.PurchaseOrder, False, gIteratorID)
                TotalRecordNumber = gtotalRecord

                RemainingRecordNumber = Integer.Parse(gIteratorRemainingCount)
                mRecordCount += Integer.Parse(gRetCount)
                ReturnedRecordNumber = mRecordCount
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return New Queue(Of PurchaseOrder)
                End If
                ' The freshly set gResponse is parsed into a temporary list, which is then copied
                ' into the queue in the same order.
                WalkPurchaseOrderQueryRs(tmpPurchaseOrderList, gResponse, False, False)

                For Each acct In tmpPurchaseOrderList
                    accountQueue.Enqueue(acct)
                Next
                Return accountQueue
            End If
        Catch ex As Exception
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New Queue(Of PurchaseOrder)
        End Try

    End Function
    ''' <summary>
    ''' Populates the table by getting a record count and preparing for a multiThreat.
    ''' </summary>
    ''' <returns></returns>
    Public Function Populate() As Boolean
        ' Populate chooses its path from the record count. A count above
        ' gTask.AmountRecordsPerQuery goes to a block path; any other count is fetched with a
        ' single request. It returns True only when records were written and the end query ran.
        Try
            glog.LogEntry(gInfo, "Populating PurchaseOrder Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating PurchaseOrder Table.")
            gRecordSent = 0

            purchaseOrderList = New List(Of PurchaseOrder)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' GetRecordCount leaves the table's record count as text in gRetCount.
            GetRecordCount(TableNameQB, qbTableName.PurchaseOrder)

            ' A count of "0" skips every fetch and falls through to the status-message check at
            ' the end of the method.
            If gRetCount <> "0" Then
                ' TryParse writes the count into gtotalRecord. If parsing fails, the code falls
                ' through to the single-request path. With 500 records per query, a count of 1200
                ' goes to a block path, while a count of exactly 500 does not, because the
                ' comparison is strictly greater.
                If Integer.TryParse(gRetCount, gtotalRecord) Then
                    'If the returned value is less than _
                    ' the amount Of records _
                    ' per query, go And proceed
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        If gPopulateMultiThreading Then
                            Return PopulateBlockMultiThreat()
                        Else
                            Return PopulateBlock()
                        End If

                    End If
                End If

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Asks for the whole table in one request. A failed request leaves gResponse
                ' empty, which is checked next.
                SendRequestToQB(TableNameQB, qbTableName.PurchaseOrder)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                If gResponse = "" Then
                    glog.LogEntry(gError, TableNameQB & ": " & gStatusMessage, gMyName, False)
                    Return False
                End If

                ' GetAttributes fills gStatusCode and gStatusMessage from the reply. Any status
                ' other than "0" skips the write and reaches the message check below.
                GetAttributes(TableNameQB)
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")
                    ' The same empty second argument is used in PopulateBlock and RefreshFromQB
                    ' right after their requests, while GetRecordsFromQb passes the reply text
                    ' explicitly.
                    WalkPurchaseOrderQueryRs(purchaseOrderList, "", False, False)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating PurchaseOrder Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' On this path the start query is issued before the table is recreated or
                    ' emptied. Both block paths issue it afterwards.
                    AppendStartQuery(TableNameDB)

                    ' In "del" mode the table is either rebuilt from scratch or has all rows
                    ' deleted. Any other gAppendData value keeps existing rows, so new rows are
                    ' added alongside them.
                    If ((gAppendData = "del") And (gCreateTablesFromScratch = True)) Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf ((gAppendData = "del") And (gCreateTablesFromScratch = False)) Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If
                    ' gtotalRecord is replaced with the parsed list size so that gRecordSent and
                    ' gtotalRecord track exactly what is written.
                    gtotalRecord = purchaseOrderList.Count
                    gRecordSent = 0

                    SendResponseToDatabase(purchaseOrderList)
                    If gCancel Then
                        ' A cancel during the write returns without the end query and without
                        ' raising CancelEvent.
                        Return False
                    End If

                    AppendEndQuery(TableNameDB)
                    Return True
                End If
            End If

            ' Reached when the count was "0" or the status code was not "0". The no-match message
            ' means the table is empty or unsupported, so it is logged as a warning rather than as
            ' an error.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, TableNameQB & " is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Populating  " & TableNameQB & "   Table. " & gStatusMessage, gMyName, False)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating PurchaseOrder  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Populates when the amount of records in QuickBooks exceeds the maximum return size using RecordCount in a loop.
    ''' </summary>
    ''' <returns></returns>
    Private Function PopulateBlockMultiThreat()
        Dim iteratorID As String = ""
        ' Starts from the count Populate parsed and drops by one block size per written batch.
        ' With 1200 records and 500 per query, it goes 700, 200, then −300, and the loop ends
        ' after the third batch.
        Dim localTotalRecord As Integer = gtotalRecord
        Dim t As Threading.Thread = Nothing
        Try
            ' Both queues are recreated for each run. mPurchaseOrderParsedQueue is shared with the
            ' fetch thread, and every enqueue and dequeue on it happens inside a SyncLock on the
            ' queue itself.
            mResponseQueue = New Queue(Of String)
            mPurchaseOrderParsedQueue = New Queue(Of List(Of PurchaseOrder))
            mRecordCount = 0                        'Used in a loop, When value less Then record count get more of data And record from QuickBooks
            purchaseOrderList = New List(Of PurchaseOrder)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' GetRecordsFromQb runs on its own thread as the producer. This method stays the
            ' consumer that writes to the database.
            t = New Threading.Thread(AddressOf GetRecordsFromQb)
            t.Start()
            ' FirstBlockParsed receives the thread and a function that reads the parsed-queue
            ' count. A False result ends the load, and CancelEvent is raised only when gCancel is
            ' set.
            If Not FirstBlockParsed(t, Function() mPurchaseOrderParsedQueue.Count, TableNameQB) Then
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If
            If Not OpenDatabaseConnection() Then
                ' The fetch thread is aborted when no database is available. Its Catch recognises
                ' the abort message and exits without logging.
                t.Abort()
                glog.LogEntry(gError, "Error Populating PurchaseOrder Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is recreated or emptied on this thread once the fetch thread has parsed
            ' its first batch and the connection is open. This always happens before the first
            ' batch is written.
            If ((gAppendData = "del") And (gCreateTablesFromScratch = True)) Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf ((gAppendData = "del") And (gCreateTablesFromScratch = False)) Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            AppendStartQuery(TableNameDB)
            Do
                If gCancel Then
                    t.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Nothing is written until the fetch thread has parsed a batch. Continue Do keeps
                ' checking gCancel on every pass while it waits briefly. Once the fetch thread has
                ' ended with nothing left to write, the loop ends; a fetch that failed before
                ' reading every record ends the load without the end query.
                If mPurchaseOrderParsedQueue.Count = 0 Then
                    If Not t.IsAlive AndAlso mPurchaseOrderParsedQueue.Count = 0 Then
                        If mRecordCount >= gtotalRecord Then Exit Do
                        glog.LogEntry(gError, "Populate Block MultiThreat PurchaseOrder  Table. Fetch stopped before all records were read.", gMyName, False)
                        Return False
                    End If
                    ' Polls every 10 ms while waiting for the fetch thread to queue a batch.
                    Thread.Sleep(10)
                    Continue Do
                End If

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    t.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                localTotalRecord -= gTask.AmountRecordsPerQuery
                ' Takes the lock that the fetch thread also takes on enqueue, so a dequeue never
                ' overlaps an enqueue.
                SyncLock mPurchaseOrderParsedQueue
                    purchaseOrderList = mPurchaseOrderParsedQueue.Dequeue
                End SyncLock
                SendResponseToDatabase(purchaseOrderList)
                ' Starts a fresh list so the next dequeued batch does not reuse the list that was
                ' just written.
                purchaseOrderList = New List(Of PurchaseOrder)
                If localTotalRecord <= 0 Then
                    Exit Do
                End If


            Loop
            ' A cancel seen after the loop skips the end query.
            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)

            Return True
        Catch ex As Exception
            ' t is still Nothing if the exception happened before the thread was created.
            If t IsNot Nothing Then
                t.Abort()
            End If
            glog.LogEntry(gError, "Populate Block MultiThreat PurchaseOrder  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "", Nothing)
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Runs on the worker thread and produces parsed batches for PopulateBlockMultiThreat.
    ''' mResponseQueue is used as a one-item hand-off: each reply is enqueued, peeked for tracing
    ''' and dequeued for parsing, so it is empty again between requests. This thread writes
    ''' gtotalRecord and mRecordCount, which the writer thread reads to decide whether the fetch
    ''' finished.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim tmppurchaseOrderList As New List(Of PurchaseOrder)
        Try

            ' True with an empty iterator ID starts a new iterator, which sets the gIteratorID
            ' used by later continuation calls.
            GetRecordAndDataStart(TableNameQB, qbTableName.PurchaseOrder, True, "")
            ' On failure nothing is queued. The writer thread then sees the thread ended with an
            ' empty queue and compares mRecordCount with gtotalRecord.
            If gResponse = "" OrElse gStatusCode <> "0" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb PurchaseOrder  Table. " & gStatusMessage, gMyName, False)
                Exit Sub
            End If
            mResponseQueue.Enqueue(gResponse)
            ' The total is records returned plus records remaining. For example, 500 + 700 = 1200,
            ' which overwrites the count that Populate parsed.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)
            'Collect Record from QB
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkPurchaseOrderQueryRs(tmppurchaseOrderList, mResponseQueue.Dequeue, False, False)
            SyncLock mPurchaseOrderParsedQueue
                mPurchaseOrderParsedQueue.Enqueue(tmppurchaseOrderList)
            End SyncLock
            tmppurchaseOrderList = New List(Of PurchaseOrder)
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                Exit Sub
            End If
            ' Keeps requesting until the summed returned counts reach the total. With 500 per
            ' reply, mRecordCount goes 500, 1000, then 1200.
            Do While mRecordCount < gtotalRecord
                If gCancel Then
                    Exit Sub
                End If
                ' Fetching pauses while more than 10 parsed batches are waiting to be written.
                Do While mPurchaseOrderParsedQueue.Count > 10
                    Thread.Sleep(100)
                Loop
                GetRecordAndDataStart(TableNameQB, qbTableName.PurchaseOrder, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                tmppurchaseOrderList = New List(Of PurchaseOrder)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkPurchaseOrderQueryRs(tmppurchaseOrderList, mResponseQueue.Dequeue, False, False)
                SyncLock mPurchaseOrderParsedQueue
                    mPurchaseOrderParsedQueue.Enqueue(tmppurchaseOrderList)
                End SyncLock
                ' The count is raised only after the batch is queued, so the writer can dequeue a
                ' batch before mRecordCount reflects it.
                mRecordCount += Integer.Parse(gRetCount)
            Loop
        Catch ex As Exception

            ' An abort from the writer thread or a cancel ends the thread silently. Any other
            ' exception is logged and recorded with NewError.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Exit Sub
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb " & TableNameQB & "  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Populates when the amount of records in QuickBooks exceeds the maximum return size using RecordCount in a loop.
    ''' </summary>
    ''' <returns></returns>
    Private Function PopulateBlock() As Boolean
        ' Sequential block load. Each block is fetched, parsed and written before the next
        ' request, so only one batch is held at a time and no second thread shares the globals.
        Try
            gRecordSent = 0
            mRecordCount = 0                        'Used in a loop, When value less Then record count get more of data And record from QuickBooks
            purchaseOrderList = New List(Of PurchaseOrder)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If


            'Grab First Record And the remaining record revision number
            GetRecordAndDataStart(TableNameQB, qbTableName.PurchaseOrder, True, "")

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' FirstReplyIsGood judges the first reply. A False result ends the load before
            ' anything is parsed or written.
            If Not FirstReplyIsGood(TableNameQB) Then Return False

            WalkPurchaseOrderQueryRs(purchaseOrderList, "", False, False)
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating PurchaseOrder Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If

            'Create Tables
            If ((gAppendData = "del") And (gCreateTablesFromScratch = True)) Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf ((gAppendData = "del") And (gCreateTablesFromScratch = False)) Then
                DeleteRecordFromDB(TableNameDB, True)
            End If
            ' The start query follows table preparation, so a rebuilt or emptied table is in place
            ' before rows arrive.
            AppendStartQuery(TableNameDB)
            'Send initial chunk of data to Database
            SendResponseToDatabase(purchaseOrderList)

            ' The total comes from the first reply: returned plus remaining. For example, 500
            ' returned with 700 remaining gives 1200, with mRecordCount at 500 after this block.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)

            ' Saves the running record count as the trace after each written block.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Do While mRecordCount < gtotalRecord
                purchaseOrderList = New List(Of PurchaseOrder)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If


                ' Continues the iterator from gIteratorID. The reply's gRetCount is added to
                ' mRecordCount before parsing.
                GetRecordAndDataStart(TableNameQB, qbTableName.PurchaseOrder, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                mRecordCount += Integer.Parse(gRetCount)
                WalkPurchaseOrderQueryRs(purchaseOrderList, "", False, False)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendResponseToDatabase(purchaseOrderList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)


            Loop
            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block PurchaseOrder  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating Block", ex.Message, "", Nothing)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Refresh does three things in order. It removes deleted transactions, fetches changed orders
    ''' in one request, and writes them while mRefreshing is True. It returns True only after a
    ''' completed write. When nothing changed, it returns False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing PurchaseOrder Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing PurchaseOrder Table.")
            gRecordSent = 0

            purchaseOrderList = New List(Of PurchaseOrder)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Deletions are applied before changed orders are fetched. Its own errors are logged
            ' inside it and do not stop the refresh.
            HandlesDeletedTxnFromQB()
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.PurchaseOrder)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gResponse = "" Then
                glog.LogEntry(gError, TableNameQB & ": " & gStatusMessage, gMyName, False)
                Return False
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)

                WalkPurchaseOrderQueryRs(purchaseOrderList, "", False, False)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The progress counters are reset to the number of changed orders about to be
                ' written.
                gtotalRecord = purchaseOrderList.Count
                gRecordSent = 0


                ' Adds the ItemRef_ListID of every line of every fetched order to
                ' gTxnLineItemIDKEY before writing. An order with no lines adds nothing.
                For Each txn As PurchaseOrder In purchaseOrderList
                    For Each item As PurchaseOrderLineRet In txn.purchaseOrderLineRetList
                        gTxnLineItemIDKEY.Add(item.ItemRef_ListID)
                    Next
                Next

                ' mRefreshing is True only for the duration of this write call.
                mRefreshing = True
                SendResponseToDatabase(purchaseOrderList)
                mRefreshing = False
                If gCancel Then
                    Return False
                End If
                Return True
            Else
                ' The no-match message means nothing changed since the last run, so it is logged
                ' as information.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then

                    glog.LogEntry(gInfo, TableNameQB & " table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                    Return False
                ElseIf gStatusMessage = "PurchaseOrder table. A query request did not find a matching object in QuickBooks" Then
                    'The QuickBooks table You are attempting to populate is Not supported for your version of QuickBooks
                    glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                    ' The table-prefixed form of the message is logged as information, as the
                    ' comment above describes.
                    Return False
                Else
                    glog.LogEntry(gError, "Error Refreshing " & TableNameQB & " table. " & gStatusMessage, gMyName, False)
                    Return False
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing " & TableNameQB & " table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Refreshing", ex.Message, "", Nothing)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Removes transactions that QuickBooks reports as deleted. For each TxnID, rows in the three
    ''' child tables are deleted before the parent row, so no child row is left referring to a
    ''' removed order. DeleteTxnRecordFromDB receives isDeleted and is followed by a read of it.
    ''' Only when isDeleted is True is the transaction's PrintData logged under "TxnDeleted".
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.PurchaseOrder)
            GetAttributesTxnDeleted()

            ' A status other than "0" deletes nothing. Exceptions are logged and recorded, not
            ' rethrown, so RefreshFromQB carries on to its changed-record query.
            If gStatusCode = "0" Then
                WalkTxnDeletedRetQueryRs()
                Dim isDeleted = False
                For Each detxn As TxnDeletedRet In gTxnDeletedRetList
                    DeleteChildRecordFromDB("linkedtxnret", detxn.TxnID)
                    DeleteChildRecordFromDB("purchaseorderlineret", detxn.TxnID)
                    DeleteChildRecordFromDB("purchaseorderlinegroupret", detxn.TxnID)
                    DeleteTxnRecordFromDB(TableNameDB, detxn.TxnID, isDeleted)
                    If isDeleted Then
                        glog.LogEntry(gInfo, detxn.PrintData(), "TxnDeleted", False)
                    End If

                Next
            End If


        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB PurchaseOrder table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "", Nothing)
        End Try

    End Sub
#End Region

#End Region
End Class
