' Copies QuickBooks invoices into a database table and its two line tables, invoicelineret and
' invoicelinegroupret, or refreshes them. Populate asks for a record count and then picks a path:
' one request for a small count, a sequential block loop over an iterator, or a background reader
' thread feeding parsed batches to the calling thread. ContinueRecordAndDataBlock pulls one more
' block from an iterator that an earlier block request opened and returns it to the caller instead
' of writing it. RefreshFromQB sends a refresh request and writes the result with mRefreshing set,
' without clearing tables. All paths share module-level state (gResponse, gRetCount, gIteratorID,
' gIteratorRemainingCount, gtotalRecord, mRecordCount) and check gCancel between steps.
Imports System.Threading.Thread
Imports Enumerations

Partial Public Class Invoices

    ''' <summary>
    ''' Returns the next iterator block as a queue in parse order. It returns an empty queue with
    ''' errorMsg set when there is no connection, when no records remain ("Completed"), or on an
    ''' exception. An empty queue with errorMsg unchanged means the run was cancelled.
    ''' TotalRecordNumber, RemainingRecordNumber and ReturnedRecordNumber are filled only when a
    ''' block is actually fetched.
    ''' </summary>
    Public Function ContinueRecordAndDataBlock(Optional ByRef errorMsg As String = "",
                                  Optional ByRef TotalRecordNumber As Integer = Nothing,
         Optional ByRef ReturnedRecordNumber As Integer = Nothing,
         Optional ByRef RemainingRecordNumber As Integer = Nothing) As Queue(Of Invoice)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Invoice table: Error: No QuickBooks connection was found")
                Return New Queue(Of Invoice)
            End If

            ' Integer.Parse throws if the remaining-count text is empty or not numeric, so an
            ' earlier block request must have set it. The throw lands in the Catch and comes back
            ' as an exception message.
            If Integer.Parse(gIteratorRemainingCount) <= 0 Then
                errorMsg = "Completed"
                RaiseEvent StatusEvent("Completed")
                Return New Queue(Of Invoice)
            End If

            Dim lInvoiceList As New List(Of Invoice)
            Dim lInvoiceQueue As New Queue(Of Invoice)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of Invoice)
            End If

            ' False with gIteratorID continues the open iterator. GetRecordsFromQb and
            ' PopulateBlock pass True with an empty ID when they start a new one.
            GetRecordAndDataStart(TableNameQB, qbTableName.Invoice, False, gIteratorID)

            TotalRecordNumber = gtotalRecord
            RemainingRecordNumber = Integer.Parse(gIteratorRemainingCount)
            ' mRecordCount is cumulative across calls, so blocks of 500, 500 and 200 report 500,
            ' 1000 and 1200. PopulateBlock and PopulateBlockMultiThreat reset it to zero.
            mRecordCount += Integer.Parse(gRetCount)
            ReturnedRecordNumber = mRecordCount
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of Invoice)
            End If
            ' This passes gResponse explicitly, while the other callers in this class pass an
            ' empty string.
            WalkInvoiceQueryRs(lInvoiceList, gResponse, False, False)
            For Each itm In lInvoiceList
                lInvoiceQueue.Enqueue(itm)
            Next
            Return lInvoiceQueue
        Catch ex As Exception
            errorMsg = "Invoice table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Invoice table. ErrorExceptionMessage: " & ex.Message)
            Return New Queue(Of Invoice)
        End Try
    End Function


    ''' <summary>
    ''' Zero records, a non-zero status code or an unmatched query all end in a False return, logged
    ''' as a warning or an error. For example, with 500 records per query, a count of 1200 takes a
    ''' block path, and a count of 300 takes the single-request path below.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating Invoice Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating Invoice Table.")
            gRecordSent = 0
            invoiceList = New List(Of Invoice)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            GetRecordCount(TableNameQB, qbTableName.Invoice)

            If gRetCount = "0" Then
                'only use to check if any records are returned from QB db. no db populate
            Else
                ' If TryParse fails, gtotalRecord is set to 0 and the code falls through to the
                ' single-request path, not a block path.
                If Integer.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        If gPopulateMultiThreading Then
                            ' gPopulateMultiThreading only chooses between the threaded and the
                            ' sequential block loaders. Both are used only above the per-query
                            ' limit.
                            Return PopulateBlockMultiThreat()
                        End If
                        Return PopulateBlock()
                    End If
                End If

                'populate with 1 record qb request and its block notify
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendRequestToQB(TableNameQB, qbTableName.Invoice)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' An empty response stops here, before GetAttributes, and the status message is
                ' logged as the error.
                If gResponse = "" Then
                    glog.LogEntry(gError, TableNameQB & ": " & gStatusMessage, gMyName, False)
                    Return False
                End If

                GetAttributes(TableNameQB)

                ' Only status code "0" reaches the database. Any other code drops to the message
                ' checks after the If blocks.
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")
                    WalkInvoiceQueryRs(invoiceList, "", False, False)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating Invoice Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    AppendStartQuery(TableNameDB)
                    ' In "del" mode the three tables are either recreated or emptied, depending on
                    ' gCreateTablesFromScratch. Any other gAppendData value appends to existing
                    ' rows. On this path the clearing runs after AppendStartQuery; the block
                    ' loaders clear first.
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "invoicelineret", gConnectionString)
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "invoicelinegroupret", gConnectionString)
                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                        DeleteRecordFromDB(TableNameDB, True)
                        DeleteRecordFromDB("invoicelineret", True)
                        DeleteRecordFromDB("invoicelinegroupret", True)
                    End If
                    ' The total is reset to the parsed list size, so progress counting during the
                    ' send refers to this list only.
                    gtotalRecord = invoiceList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(invoiceList)
                    ' A cancel during the send skips AppendEndQuery.
                    If gCancel Then Return False
                    AppendEndQuery(TableNameDB)
                    Return True
                End If
            End If

            ' This exact text is treated as "no invoices" and logged as a warning. Any other
            ' message is logged as an error below.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Invoice is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return False
            End If
            'Caught all non-failure unsupported errors
            glog.LogEntry(gError, "Error Populating  Invoice   Table. " & gStatusMessage, gMyName, False)
            Return False

        Catch ex As Exception
            'errors caught here are true errors and require fixing
            glog.LogEntry(gError, "Error Populating Invoice  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    Private Function PopulateBlockMultiThreat()
        'for gtotalRecord parts.
        Dim lTotalRecVariable As String = ""
        ' Counts down by AmountRecordsPerQuery per dequeued batch. For example, 1200 records at
        ' 500 per query gives 700, 200 and then -300, so the loop exits after the third batch.
        Dim lTotalRecordNumber As Integer = gtotalRecord
        Dim lQueuePopulator As System.Threading.Thread = Nothing
        Try
            ' The shared queues and counter are replaced before the reader thread starts, so the
            ' reader never sees entries from an earlier run.
            mResponseQueue = New Queue(Of String)
            mInvoiceParsedQueue = New Queue(Of List(Of Invoice))
            mRecordCount = 0
            invoiceList = New List(Of Invoice)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' GetRecordsFromQb runs on this new thread. It shares mResponseQueue,
            ' mInvoiceParsedQueue, mRecordCount and gtotalRecord with the loop below.
            lQueuePopulator = New System.Threading.Thread(AddressOf GetRecordsFromQb)
            lQueuePopulator.Start()
            ' The table is cleared only once the reader has parsed its first block.
            If Not FirstBlockParsed(lQueuePopulator, Function() mInvoiceParsedQueue.Count, TableNameQB) Then
                ' When the first block does not arrive, CancelEvent is raised only if gCancel is
                ' set. Otherwise the method returns False silently.
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating Invoice Table. NO database connection.", gMyName, False)
                Try
                    ' Abort failures are swallowed. The reader's own Catch treats the abort
                    ' message as a quiet exit.
                    lQueuePopulator.Abort()
                Catch ex As Exception

                End Try
                RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "invoicelineret", gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "invoicelinegroupret", gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                DeleteRecordFromDB(TableNameDB, True)
                DeleteRecordFromDB("invoicelineret", True)
                DeleteRecordFromDB("invoicelinegroupret", True)
            End If

            ' Unlike the single-request path, the start query here runs after the tables are
            ' cleared.
            AppendStartQuery(TableNameDB)
            Do
                If gCancel Then
                    Try
                        lQueuePopulator.Abort()
                    Catch ex As Exception

                    End Try
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Waits until the producer has parsed a batch, and leaves the loop once the
                ' producer has ended with nothing left to write; a producer that failed before
                ' reading every record ends the load without the end query. Cancellation is still
                ' checked on every pass.
                If mInvoiceParsedQueue.Count = 0 Then
                    If Not lQueuePopulator.IsAlive AndAlso mInvoiceParsedQueue.Count = 0 Then
                        If mRecordCount < gtotalRecord Then Return False
                        Exit Do
                    End If
                    ' The consumer polls every 10 ms while waiting for the reader.
                    Sleep(10)
                    Continue Do
                End If
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    Try
                        lQueuePopulator.Abort()
                    Catch ex As Exception

                    End Try
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Each batch is counted as a full AmountRecordsPerQuery records, whatever its real
                ' size.
                lTotalRecordNumber -= gTask.AmountRecordsPerQuery
                ' Locks the same queue object the reader locks when it enqueues.
                SyncLock mInvoiceParsedQueue
                    invoiceList = mInvoiceParsedQueue.Dequeue
                End SyncLock
                SendResponseToDatabase(invoiceList)
                invoiceList = New List(Of Invoice)
                ' Can exit on this count while the reader thread is still alive.
                If lTotalRecordNumber <= 0 Then Exit Do
            Loop

            ' On cancel the end query is not sent.
            If gCancel Then Return False
            AppendEndQuery(TableNameDB)

            Return True
        Catch ex As Exception
            'errors caught here are true errors and require fixing
            If lQueuePopulator IsNot Nothing Then
                Try
                    lQueuePopulator.Abort()
                Catch
                End Try
            End If
            glog.LogEntry(gError, "Populate Block MultiThreat Invoice  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "", Nothing)
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs on the reader thread. It starts a new iterator and parses each block into its own list,
    ''' then pushes that list onto mInvoiceParsedQueue for the consumer loop. It stops when the
    ''' cumulative returned count reaches the total, on cancel, or on any exception.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim lPopulateInvoiceList As New List(Of Invoice)
        Try
            GetRecordAndDataStart(TableNameQB, qbTableName.Invoice, True, "")
            ' An empty first response ends the thread early. The consumer then sees the thread
            ' ended with nothing queued.
            If gResponse = "" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb Invoice  Table. " & gStatusMessage, gMyName, False)
                Exit Sub
            End If
            ' Each response is enqueued and then peeked and dequeued at once, so this queue never
            ' holds more than one entry here.
            mResponseQueue.Enqueue(gResponse)
            ' The total is the first block's count plus what remains. For example, 500 returned
            ' and 700 remaining gives 1200.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkInvoiceQueryRs(lPopulateInvoiceList, mResponseQueue.Dequeue, False, False)
            SyncLock mInvoiceParsedQueue
                mInvoiceParsedQueue.Enqueue(lPopulateInvoiceList)
            End SyncLock
            ' A fresh list is used so the one already handed to the consumer is never touched
            ' again.
            lPopulateInvoiceList = New List(Of Invoice)
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then Exit Sub

            Do Until mRecordCount >= gtotalRecord
                If gCancel Then Exit Sub
                ' Back-pressure: no new request is sent while more than 10 parsed batches are
                ' waiting. The check repeats every 100 ms.
                Do While mInvoiceParsedQueue.Count > 10
                    Sleep(100)
                Loop

                ' Continues the iterator opened by the first request, using gIteratorID.
                GetRecordAndDataStart(TableNameQB, qbTableName.Invoice, False, gIteratorID)

                mResponseQueue.Enqueue(gResponse)
                lPopulateInvoiceList = New List(Of Invoice)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkInvoiceQueryRs(lPopulateInvoiceList, mResponseQueue.Dequeue, False, False)
                SyncLock mInvoiceParsedQueue
                    mInvoiceParsedQueue.Enqueue(lPopulateInvoiceList)
                End SyncLock

                ' The count rises only after the batch is enqueued, so the consumer's check for an
                ' early end compares against records already handed over.
                mRecordCount += Integer.Parse(gRetCount)
            Loop
        Catch ex As Exception
            ' An abort or a cancel ends the thread without logging. Other exceptions are logged
            ' and recorded through NewError before the thread ends.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Return
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb Invoice  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Sequential block loader. It fetches and parses the first block before touching the database,
    ''' writes each block as soon as it is parsed, and then continues the iterator until the
    ''' cumulative count reaches the total.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Try
            gRecordSent = 0

            mRecordCount = 0
            invoiceList = New List(Of Invoice)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' True with an empty ID opens a new iterator for the first block.
            GetRecordAndDataStart(TableNameQB, qbTableName.Invoice, True, "")

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            WalkInvoiceQueryRs(invoiceList, "", False, False)
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The table is cleared only once the first reply is known good.
            If Not FirstReplyIsGood(TableNameQB) Then Return False
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating Invoice Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "invoicelineret", gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "invoicelinegroupret", gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                DeleteRecordFromDB(TableNameDB, True)
                DeleteRecordFromDB("invoicelineret", True)
                DeleteRecordFromDB("invoicelinegroupret", True)
            End If

            AppendStartQuery(TableNameDB)
            SendResponseToDatabase(invoiceList)

            ' The total comes from the first block. For example, 500 returned and 700 remaining
            ' gives 1200, so the loop below runs until mRecordCount reaches 1200.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            While mRecordCount < gtotalRecord

                invoiceList = New List(Of Invoice)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                GetRecordAndDataStart(TableNameQB, qbTableName.Invoice, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The count is added before parsing, so the While condition already includes this
                ' block on the next pass.
                mRecordCount += Integer.Parse(gRetCount)
                WalkInvoiceQueryRs(invoiceList, "", False, False)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendResponseToDatabase(invoiceList)

                ' The trace is saved with the cumulative record count as text.
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            End While
            If gCancel Then Return False
            ' The end query is sent only after every block is written and only when the run was
            ' not cancelled.
            AppendEndQuery(TableNameDB)
            Return True
        Catch ex As Exception
            'errors caught here are true errors and require fixing
            glog.LogEntry(gError, "Error Populating Block Invoice  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating Block", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlike Populate, this never clears tables or sends the start and end queries. Deleted
    ''' transactions are handled first, then changed invoices are written with mRefreshing set.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        'Refresh Code
        Try
            glog.LogEntry(gInfo, "Refreshing Invoice Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing Invoice Table.")
            gRecordSent = 0

            invoiceList = New List(Of Invoice)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Send RefreshEnterprise Request to QB
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Runs before the refresh request, so deleted transactions are handled even when no
            ' changed invoices come back.
            HandlesDeletedTxnFromQB()
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.Invoice)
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
                WalkInvoiceQueryRs(invoiceList, "", False, False)
                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The total is reset to the parsed list size so progress refers to this refresh.
                gtotalRecord = invoiceList.Count
                gRecordSent = 0

                ' Collects the ItemRef_ListID of every invoice line into gTxnLineItemIDKEY before
                ' the records are sent.
                For Each itm In invoiceList
                    For Each itm_ln In itm.invoiceLineRetList
                        gTxnLineItemIDKEY.Add(itm_ln.ItemRef_ListID)
                    Next
                Next

                ' mRefreshing is set only around SendResponseToDatabase and cleared after it
                ' returns.
                mRefreshing = True
                SendResponseToDatabase(invoiceList)
                mRefreshing = False
                If gCancel Then Return False
                Return True
            End If

            ' Both this text and the prefixed form below are logged as info, yet the method still
            ' returns False, as it does for errors.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "Invoice table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            End If

            If gStatusMessage = "Invoice table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            End If
            'Caught all non-failure unsupported errors
            glog.LogEntry(gError, "Error Refreshing Invoice table. " & gStatusMessage, gMyName, False)
            ' Any other non-zero status ends here, logged as an error.
            Return False

        Catch ex As Exception
            'errors caught here are true errors and require fixing
            glog.LogEntry(gError, "Error Refreshing Invoice table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Refreshing", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

End Class
