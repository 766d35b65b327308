' Copies QuickBooks charge transactions into a relational database and sends locally changed
' charge rows back to QuickBooks. Populate loads everything through one request, a sequential
' paged loop, or a worker thread that fetches pages while the caller writes them. RefreshFromQB
' first removes transactions reported as deleted, then writes changed ones. UpdateQB turns
' database rows into delete, add and modify requests. Each load parses the XML reply with
' WalkChargeQueryRs and hands the Charge list to SendResponseToDatabase, which updates or inserts
' rows for the configured database. Shared globals such as gResponse, gStatusCode, gRetCount and
' gCancel carry state from step to step, so the order of request, status parse and status check
' matters.
Imports System.Xml

''' <summary>
''' Each populate path reassigns chargeList and the two queues when it starts. Two loads running on
''' one instance at the same time would therefore share and overwrite that state. The writers also
''' move the global progress counters as they go.
''' </summary>
Public Class Charges
    ''' <summary>
    ''' Working list of parsed charges. Load paths replace it with a new list instead of clearing
    ''' it. AddRecords and ModRecords also reuse it for the single record parsed from a reply, so
    ''' after UpdateQB it can hold the last record refreshed.
    ''' </summary>
    Public chargeList As New List(Of Charge)
    ''' <summary>
    ''' Rows read back from the database for UpdateQB. They are appended as update rows first, then
    ''' add rows, then delete rows. UpdateQB walks the list in that order, so a record's position
    ''' decides when its request is sent and which request ID it gets.
    ''' </summary>
    Public chargeListToUpd As New List(Of Charge)
    ''' <summary>
    ''' Name used for QuickBooks requests, trace saves and error records. The writers' SQL text
    ''' names the table directly as charge rather than reading TableNameDB.
    ''' </summary>
    Public Const TableNameQB As String = "Charge"
    Public Const TableNameDB As String = "charge"
    ''' <summary>
    ''' Table identifier passed together with TableNameQB to the count, request and iterator
    ''' helpers.
    ''' </summary>
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.Charge
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True

    ''' <summary>
    ''' Progress reporting for the host. StatusEvent carries a message, RecordEvent carries a
    ''' position and a total, and CancelEvent is raised when a step sees gCancel. Some paths that
    ''' notice gCancel after a write return False without raising CancelEvent.
    ''' </summary>
    Public Event StatusEvent(_Status As String)
    ''' <summary>
    ''' The charge writers raise this with gRecordSent and gtotalRecord. The linked-transaction
    ''' passes raise it with a counter that restarts at 1 for each charge. UpdateQB's helpers raise
    ''' it with their per-operation counters against the expected counts.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    Public Event CancelEvent()

    ''' <summary>
    ''' Raw XML pages fetched by the worker thread. GetRecordsFromQb enqueues a page and dequeues it
    ''' right away for parsing, so in normal flow the queue holds one reply at a time. Only that
    ''' thread touches it.
    ''' </summary>
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Number of records fetched so far. It is compared against gtotalRecord to decide whether more
    ''' pages are needed. The worker thread and PopulateBlock write it, and PopulateBlockMultiThreat
    ''' reads it once the worker has ended.
    ''' </summary>
    Private mRecordCount As Integer = 0
    ''' <summary>
    ''' Hand-off between the worker thread and the writing loop; each entry is the parsed list from
    ''' one page. Enqueue and Dequeue run under SyncLock on the queue itself. The Count reads used
    ''' for polling and back-pressure are made outside the lock.
    ''' </summary>
    Private mChargeParsedQueue As New Queue(Of List(Of Charge))
    ' Set while RefreshFromQB writes rows, so the TxnID lookup runs even in an append mode.
    Private mRefreshing As Boolean = False
    ''' <summary>
    ''' Full load of the charge table. It asks QuickBooks for the record count first. When the count
    ''' parses and exceeds gTask.AmountRecordsPerQuery, the work goes to PopulateBlockMultiThreat or
    ''' PopulateBlock, chosen by gPopulateMultiThreading; otherwise one request fetches everything.
    ''' Returns True only when the records have been written and AppendEndQuery has run. A
    ''' cancellation, an empty reply, a non-zero status or an exception returns False.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating Charge Table.", gMyName)
            RaiseEvent StatusEvent("Populating Charge Table.")
            ' gRecordSent counts the rows handed to the writers and feeds RecordEvent, so it
            ' restarts at zero for each load.
            gRecordSent = 0
            chargeList = New List(Of Charge)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            'Stop cancellation
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The count comes back in gRetCount as text. The test below compares it with the
            ' string "0", not with a number.
            GetRecordCount(TableNameQB, EnumTableName)

            ' A count other than "0" continues here. Example: with AmountRecordsPerQuery at 1000,
            ' a count of "4200" goes to a paged path, while "350" falls through to the single
            ' request below. A count that fails TryParse also falls through. A count of "0" skips
            ' straight to the status-message check at the end.
            If gRetCount <> "0" Then

                ' TryParse stores the parsed count in gtotalRecord, which the paged paths use as
                ' their starting total and loop bound.
                If Int32.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        If gPopulateMultiThreading Then
                            Return PopulateBlockMultiThreat()
                        Else
                            Return PopulateBlock()
                        End If
                    End If
                End If


                RaiseEvent StatusEvent("Querying QuickBooks")
                'Stop cancellation
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The whole table is fetched in one reply, held in gResponse for the parse below.
                SendRequestToQB(TableNameQB, EnumTableName)

                RaiseEvent StatusEvent("QuickBooks Queried")
                'Stop cancellation
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' An empty reply means the request produced nothing to parse. gStatusMessage holds
                ' the reason, and it is logged before failing.
                If gResponse = "" Then
                    glog.LogEntry(gError, "Charge: " & gStatusMessage, gMyName)
                    Return False
                End If

                ' The status checks that follow read gStatusCode and gStatusMessage as they stand
                ' after this call.
                GetAttributes(TableNameQB)

                ' Status "0" is the success case. Any other code falls through to the message
                ' check at the end of the method.
                If gStatusCode = "0" Then
                    'Save attributes to trace
                    TracePopulateSave(TableNameQB)
                    ' Called with no response text, so it parses gResponse from the request above.
                    WalkChargeQueryRs(chargeList)
                    RaiseEvent StatusEvent("Sending records to database")
                    'Stop cancellation
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' On this path AppendStartQuery runs before the connection is opened and
                    ' before the table is cleared. The paged paths clear the table first and call
                    ' it afterward.
                    AppendStartQuery(TableNameDB)

                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating Charge Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' gAppendData "del" empties the table first, either by recreating it or by
                    ' deleting its rows, depending on gCreateTablesFromScratch. Any other value
                    ' keeps existing rows, and the writers then update or insert according to
                    ' their lookup rule.
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If


                    ' The total is reset to the number actually parsed. RecordEvent then reports
                    ' progress against the list being written rather than against the earlier
                    ' count reply.
                    gtotalRecord = chargeList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(chargeList)
                    ' A cancel seen during the write returns False without AppendEndQuery, so the
                    ' end query runs only after a write that reached the end of the list.
                    If gCancel Then
                        Return False
                    End If
                    AppendEndQuery(TableNameDB)
                    Return True
                End If
            End If

            'else: gStatusMessage Is "A query request did not find a matching object in QuickBooks"
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Charge is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                Return False
            Else
                glog.LogEntry(gError, "Error Populating  Charge   table. " & gStatusMessage, gMyName)
                Return False
            End If
        Catch ex As Exception
            ' Any exception is logged, recorded with NewError under the Populate label, and the
            ' load reports failure.
            glog.LogEntry(gError, "Error Populating Charge  table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Populate", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Threaded paged load. A worker thread running GetRecordsFromQb fetches and parses pages into
    ''' mChargeParsedQueue. Meanwhile this thread opens the database, clears the table once the
    ''' first page is parsed, and writes pages as they arrive. The function is declared without a
    ''' return type, so its Boolean results reach Populate as Object.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        Dim RecordsReceived As String = ""
        ' Starts from the count reply and drops by one page size for each page written. The
        ' writing loop ends when it reaches zero or below.
        Dim RecordCount As Integer = gtotalRecord
        Dim iThread As Threading.Thread = Nothing
        Try

            ' Fresh queues and counters, so nothing left from an earlier run is written into this
            ' load.
            mResponseQueue = New Queue(Of String)
            mChargeParsedQueue = New Queue(Of List(Of Charge))
            mRecordCount = 0
            chargeList = New List(Of Charge)
            RaiseEvent StatusEvent("Querying QuickBooks")
            'Stop cancellation
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The thread starts before the connection is opened, so the first page is being fetched
            ' while the database is prepared. The table is cleared only once that page is parsed.
            iThread = New Threading.Thread(AddressOf GetRecordsFromQb)
            iThread.Start()

            If OpenDatabaseConnection() = False Then
                ' Without a connection the worker is aborted, so it stops fetching pages that
                ' would never be written.
                iThread.Abort()
                glog.LogEntry(gError, "Error Populating Charge Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is cleared only once the first block has been read from QuickBooks.
            If Not FirstBlockParsed(iThread, Function() mChargeParsedQueue.Count, TableNameQB) Then
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If
            ' Clearing waits until a parsed page is in hand. If the first QuickBooks request
            ' fails, the existing table is left untouched.
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If


            AppendStartQuery(TableNameDB)

            Do While True
                ' Cancellation aborts the worker before returning, so no further pages are
                ' fetched.
                If gCancel Then
                    iThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If


                ' When no parsed page is waiting, the loop waits briefly and checks again. It
                ' leaves after enough pages have been written, when cancellation is seen, or when
                ' the producer has ended with nothing left to write; a producer that failed before
                ' reading every record ends the load without the end query.
                If mChargeParsedQueue.Count = 0 Then
                    ' The worker has ended and nothing is queued. Example: with gtotalRecord 2500
                    ' and mRecordCount 2500, every page was fetched and the loop leaves normally.
                    ' With mRecordCount 1000, the worker stopped early and the method returns
                    ' False without AppendEndQuery.
                    If Not iThread.IsAlive AndAlso mChargeParsedQueue.Count = 0 Then
                        If mRecordCount >= gtotalRecord Then Exit Do
                        glog.LogEntry(gError, "Populate Block MultiThreat Charge  Table. Producer stopped before all records were read.", gMyName)
                        Return False
                    End If
                    ' A 10 ms wait keeps the poll from spinning while the worker fetches the next
                    ' page.
                    Threading.Thread.Sleep(10)
                    Continue Do
                End If

                RaiseEvent StatusEvent("Sending records to database")
                'Stop cancellation
                If gCancel Then
                    iThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The count drops by the page size, not by the records actually in the page.
                ' Example: a count of 2500 with 1000 per query gives 1500, then 500, then -500, so
                ' the loop leaves after the third page.
                RecordCount = RecordCount - gTask.AmountRecordsPerQuery
                ' Dequeue takes the same lock the worker uses for Enqueue, so the two never change
                ' the queue at the same moment.
                SyncLock mChargeParsedQueue
                    chargeList = mChargeParsedQueue.Dequeue
                End SyncLock
                SendResponseToDatabase(chargeList)
                ' A new list, so the next page is not appended to the one just written.
                chargeList = New List(Of Charge)
                If RecordCount <= 0 Then Exit Do

            Loop


            ' A cancel during the last write returns False and skips AppendEndQuery.
            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)
            Return True

        Catch ex As Exception
            ' The worker is aborted if it was created, the error is recorded, and the trace is
            ' kept with TraceErrorSave.
            If iThread IsNot Nothing Then
                iThread.Abort()
            End If
            glog.LogEntry(gError, "Populate Block MultiThreat Charge  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "")
            TraceErrorSave(TableNameQB)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Worker-thread producer. It starts the QuickBooks iterator and works out the total from the
    ''' first reply. It then keeps fetching pages with gIteratorID until mRecordCount reaches
    ''' gtotalRecord, parsing each page into its own list and queueing it. It reads and writes the
    ''' shared globals gResponse, gRetCount, gIteratorRemainingCount and gtotalRecord while the
    ''' writing loop runs on the other thread.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim mChargeList As New List(Of Charge)
        Try

            ' True starts a new iterator. Later calls pass False and gIteratorID to continue the
            ' same iterator.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True)
            ' An empty reply ends the thread with nothing queued. The writing loop then sees a
            ' dead thread and an empty queue.
            If gResponse = "" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb Charge  Table. " & gStatusMessage, gMyName)
                Exit Try
            End If

            mResponseQueue.Enqueue(gResponse)


            ' The total is this page plus what the iterator reports as remaining. Example: a first
            ' page of 1000 with 1500 remaining gives gtotalRecord 2500 and mRecordCount 1000, so
            ' two more full pages are fetched.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)

            ' Peek lets the trace keep the raw reply before Dequeue hands it to the parser.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            ' The reply is passed explicitly with both flags False. The parser therefore looks for
            ' ChargeQueryRs in this page, whatever gResponse holds later.
            WalkChargeQueryRs(mChargeList, mResponseQueue.Dequeue(), False, False)
            SyncLock mChargeParsedQueue
                mChargeParsedQueue.Enqueue(mChargeList)
            End SyncLock
            mChargeList = New List(Of Charge)
            RaiseEvent StatusEvent("QuickBooks Queried")
            'Stop cancellation
            If gCancel Then
                Exit Try
            End If

            ' The loop runs on records fetched, so a page that returns fewer records than
            ' requested simply leads to another request.
            Do While mRecordCount < gtotalRecord
                'Stop cancellation
                If gCancel Then
                    Exit Try
                End If

                ' Back-pressure: while more than ten parsed pages are waiting, the worker sleeps
                ' 100 ms at a time. This bounds how many pages sit in memory ahead of the database
                ' writes.
                Do While mChargeParsedQueue.Count > 10
                    Threading.Thread.Sleep(100)
                Loop

                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                mChargeList = New List(Of Charge)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkChargeQueryRs(mChargeList, mResponseQueue.Dequeue(), False, False)
                SyncLock mChargeParsedQueue
                    mChargeParsedQueue.Enqueue(mChargeList)
                End SyncLock
                ' The count grows after the page is queued, so mRecordCount can briefly lag behind
                ' the queue. The writing loop compares it only after the thread has ended.
                mRecordCount += Integer.Parse(gRetCount)

            Loop


        Catch ex As Exception
            ' An abort from the writing side, recognised by its message text, or a cancellation
            ' ends the thread quietly. The runtime raises ThreadAbortException again at the end of
            ' the catch, which still ends the thread. Other errors are logged and recorded before
            ' the thread finishes.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Exit Try
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb Charge  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Sequential paged load on the calling thread: fetch a page, write it, fetch the next. The
    ''' first page is checked with FirstReplyIsGood and parsed before the database is opened and
    ''' cleared, so a failed first request leaves the table as it was. Returns True once every page
    ''' is written and AppendEndQuery has run.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Dim RecordsReceived As String = ""
        Dim RecordCount As Integer = gtotalRecord
        Try
            gRecordSent = 0
            mRecordCount = 0
            chargeList = New List(Of Charge)
            RaiseEvent StatusEvent("Querying QuickBooks")
            'Stop cancellation
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Starts the iterator. The reply lands in gResponse, and gRetCount and
            ' gIteratorRemainingCount, read after the first write, describe this page.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True)

            RaiseEvent StatusEvent("QuickBooks Queried")
            'Stop cancellation
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' A bad first reply returns False here without logging in this method.
            If Not FirstReplyIsGood(TableNameQB) Then Return False

            ' No response is passed, so the gResponse from the iterator start is parsed.
            WalkChargeQueryRs(chargeList)

            RaiseEvent StatusEvent("Sending records to database")
            'Stop cancellation
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating Charge Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If


            AppendStartQuery(TableNameDB)

            SendResponseToDatabase(chargeList)


            ' Computed after the first page is written but before the next request replaces
            ' gRetCount. Example: 500 returned with 120 remaining gives gtotalRecord 620 and
            ' mRecordCount 500, so one more request follows. Changing gtotalRecord here also
            ' changes the total that RecordEvent reports from this point on.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)

            ' The running count of fetched records is saved to the trace after each page.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)
            ' Each round fetches, counts, parses and writes one page. The loop ends when the
            ' fetched count reaches the total.
            Do While mRecordCount < gtotalRecord
                ' A new list per page, so each write sends only that page's charges.
                chargeList = New List(Of Charge)
                RaiseEvent StatusEvent("Querying QuickBooks")
                'Stop cancellation
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)

                RaiseEvent StatusEvent("QuickBooks Queried")
                'Stop cancellation
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Counted before parsing, so the loop condition follows what QuickBooks returned
                ' even when a record fails to parse and is dropped.
                mRecordCount += Integer.Parse(gRetCount)
                WalkChargeQueryRs(chargeList)

                RaiseEvent StatusEvent("Sending records to database")
                'Stop cancellation
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendResponseToDatabase(chargeList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Loop


            ' A cancel inside the last write returns False and skips AppendEndQuery.
            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)

            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Charge  table. " & ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlock", ex.Message, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Incremental refresh. Transactions that QuickBooks reports as deleted are removed from the
    ''' database first. The changed records returned by the refresh request are then written with
    ''' mRefreshing set, so the writers look each one up by TxnID and update it instead of inserting
    ''' a duplicate. Returns True when that write finishes.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing Charge table.", gMyName)
            RaiseEvent StatusEvent("Refreshing Charge table.")
            gRecordSent = 0
            chargeList = New List(Of Charge)

            ' The status text mentions a record count, but no count query runs on this path.
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            'Stop cancellation
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            RaiseEvent StatusEvent("Querying QuickBooks")
            'Stop cancellation
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If


            ' Errors inside HandlesDeletedTxnFromQB are caught there, so a failed
            ' deleted-transaction step does not stop the refresh.
            HandlesDeletedTxnFromQB()
            ' The refresh reply lands in gResponse. The status checked next is read after
            ' GetAttributes.
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)

            RaiseEvent StatusEvent("QuickBooks Queried")

            'Stop cancellation
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gResponse = "" Then
                glog.LogEntry(gError, "Charge: " & gStatusMessage, gMyName)
                Return False
            End If

            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                'Save attributes to trace
                TraceRefreshSave(TableNameQB)
                WalkChargeQueryRs(chargeList)

                RaiseEvent StatusEvent("Sending records to database")
                'Stop cancellation
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Progress totals follow the parsed list, and the sent counter restarts for this
                ' write.
                gtotalRecord = chargeList.Count
                gRecordSent = 0
                ' The flag forces the TxnID lookup in the writers for this write only.
                ' SendResponseToDatabase catches its own exceptions, so the reset on the following
                ' line also runs after a failed write.
                mRefreshing = True
                SendResponseToDatabase(chargeList)
                mRefreshing = False
                If gCancel Then
                    Return False
                End If
                Return True
            End If

            ' Both no-match messages are informational. The first is the plain QuickBooks text;
            ' the second is the same text prefixed with the table name. All three outcomes return
            ' False, so only the log level separates a refresh with nothing to do from an error.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "Charge table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                Return False
            ElseIf gStatusMessage = "Charge table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing Charge table. " & gStatusMessage, gMyName)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing Charge table. " & ex.Message, gMyName)
            NewError(TableNameQB, "RefreshFromQB", ex.Message, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Asks QuickBooks for deleted charge transactions and removes each one's linkedtxnret rows and
    ''' then its charge row. When a row was found, the deleted transaction's PrintData is logged
    ''' under the TxnDeleted source. A failure is logged and recorded but not raised, so
    ''' RefreshFromQB carries on.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, EnumTableName)

            GetAttributesTxnDeleted()
            Dim isRecordFound As Boolean = False
            If gStatusCode = "0" Then
                WalkTxnDeletedRetQueryRs()
                ' isRecordFound is set to False once, before the loop. It is then handed to
                ' DeleteTxnRecordFromDB and read after that call to decide whether to log.
                isRecordFound = False
                For Each _tempTxnDeletedRet As TxnDeletedRet In gTxnDeletedRetList
                    ' Child rows go first, before the parent row keyed by the same TxnID.
                    DeleteChildRecordFromDB("linkedtxnret", _tempTxnDeletedRet.TxnID)
                    DeleteTxnRecordFromDB(TableNameDB, _tempTxnDeletedRet.TxnID, isRecordFound)
                    If isRecordFound Then
                        glog.LogEntry(gInfo, _tempTxnDeletedRet.PrintData, "TxnDeleted")
                    End If
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB Charge table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "")
        End Try

    End Sub
    ''' <summary>
    ''' Pushes local changes to QuickBooks. Rows flagged for update, add and delete are read into
    ''' chargeListToUpd. Each row is then dispatched on its Operation value, with a request ID that
    ''' grows by one per row whether or not the request succeeds. Per-row errors are logged and
    ''' skipped, and TraceUpdateSave runs once the whole list is done.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Dim requestID As Integer
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. Charge table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. Charge table.")
            gRecordSent = 0
            ' Request IDs start at 1 and label the add and modify request headers. The Nth row in
            ' chargeListToUpd is sent with ID N; for example, the third row gets ID 3 even if the
            ' first two failed.
            requestID = 1
            ' The trace lists are rebuilt for each run. The helpers add one request entry and one
            ' response entry keyed by TxnID for most outcomes.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            chargeListToUpd = New List(Of Charge)

            RaiseEvent StatusEvent("Querying database...")

            'Stop cancellation
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            Dim _tempCharge As Charge
            ' dataReaderObject is a shared field. Each reader is closed before the next query
            ' reuses the field, and a reader left open by an exception is closed in the outer
            ' catch.
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                Do While dataReaderObject.Read
                    _tempCharge = New Charge
                    _tempCharge.SetDataFromDB(dataReaderObject)
                    chargeListToUpd.Add(_tempCharge)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                Do While dataReaderObject.Read
                    _tempCharge = New Charge
                    _tempCharge.SetDataFromDB(dataReaderObject)
                    chargeListToUpd.Add(_tempCharge)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If Not dataReaderObject Is Nothing Then
                Do While dataReaderObject.Read
                    _tempCharge = New Charge
                    _tempCharge.SetDataFromDB(dataReaderObject)
                    chargeListToUpd.Add(_tempCharge)
                Loop
                dataReaderObject.Close()
            End If

            RaiseEvent StatusEvent("Database queried")
            'Stop cancellation
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Record counting
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount


            For Each _tempCharge In chargeListToUpd
                Try
                    ' gIDKEYUpdating and gUserData are globals that the helpers read. The first
                    ' labels error records; the second is copied back onto a refreshed row.
                    gIDKEYUpdating = _tempCharge.TxnID
                    gUserData = _tempCharge.UserData
                    ' Operation is matched exactly as lowercase text. A row with any other value
                    ' sends nothing but still uses up a request ID.
                    If _tempCharge.Operation = "delete" Then
                        DeleteRecords(_tempCharge)
                    End If
                    If _tempCharge.Operation = "add" Then
                        AddRecords(_tempCharge, requestID)
                    End If
                    If _tempCharge.Operation = "update" Then
                        ModRecords(_tempCharge, requestID)
                    End If

                    requestID += 1

                Catch ex As Exception
                    ' The ID also advances on failure, keeping IDs aligned with row positions.
                    requestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks Charge table. TxnID:" & _tempCharge.TxnID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try

                'Stop cancellation
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

            Next
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            ' The reader is closed here in case the exception came while it was open.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks Charge table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function

    'Delete records from QB
    Private Sub DeleteRecords(_tempCharge As Charge)
        ' Deletes one transaction in QuickBooks by TxnID and records the request and reply for the
        ' trace. On success the deleted count and progress move on and, when gRefreshDatabase is
        ' set, the local charge row and its linkedtxnret rows are removed. On failure the error is
        ' recorded and SetOperationFieldTxnID is called for the local row.
        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            'Stop cancellation
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            DeleteTxnRecordFromQB(_tempCharge.TxnID, TableNameQB)
            ' The reply is stored with gResponseQBError appended, so the trace shows both the
            ' reply and any error text.
            gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempCharge.TxnID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempCharge.TxnID, gResponse & gResponseQBError))
            ' Status "0" counts as a successful delete.
            If gStatusCode = "0" Then
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempCharge.TxnID, gMyName)

                ' Here the parent row is removed before its children, the reverse of the order
                ' HandlesDeletedTxnFromQB uses.
                If gRefreshDatabase Then
                    DeleteTxnRecordFromDB(TableNameDB, _tempCharge.TxnID)
                    DeleteChildRecordFromDB("linkedtxnret", _tempCharge.TxnID)

                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempCharge.TxnID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: Charge. Record: " & _tempCharge.TxnID & ". " & gStatusMessage, gMyName)
                SetOperationFieldTxnID(TableNameDB, _tempCharge.TxnID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Charge table. TxnID:" & _tempCharge.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub


    'Add records to QB
    Private Sub AddRecords(_tempCharge As Charge, _requestID As Integer)
        ' Adds one charge to QuickBooks. The row is checked with CheckBeforeSend_AddRq, and a
        ' non-empty result is treated as error text with nothing sent. Otherwise the request is
        ' built, sent and judged by gStatusSeverity and the reply. With gRefreshDatabase set, the
        ' charge returned in ChargeAddRs replaces the local row, so the row carries the values
        ' from the reply.
        Try
            Dim resultAdd As String
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            'Stop cancellation
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            resultAdd = ""
            resultAdd = _tempCharge.CheckBeforeSend_AddRq

            If resultAdd = "" Then
                ' The header carries _requestID. A non-empty return from BuildXml_AddRq ends the
                ' method before anything is sent or traced.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                If _tempCharge.BuildXml_AddRq <> "" Then
                    Exit Sub
                End If

                BuildXmlTableFooterAddRq(TableNameQB)

                ' NewSendRequest returns the reply. It becomes gResponse for the attribute parse
                ' and for the refresh parse below.
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)

                ' gOperationResult prefers the QuickBooks error text over the severity. It is
                ' later set to Added when the local row is refreshed.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempCharge.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempCharge.TxnID, gResponse))

                ' Success needs both a severity other than Error and a non-empty reply.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded = gRecordAdded + 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    If gRefreshDatabase Then
                        'Get the record to database
                        Dim isRecordFound As Boolean = False
                        chargeList = New List(Of Charge)
                        ' True selects ChargeAddRs, so the ChargeRet in this add reply is what
                        ' gets parsed.
                        WalkChargeQueryRs(chargeList, gResponse, True)
                        ' The charge is in QuickBooks now; when the reply held no record, the row kept
                        ' under the local TxnID is marked so that it is not added again.
                        If chargeList.Count = 0 Then SetOperationFieldTxnID(TableNameDB, _tempCharge.TxnID)

                        ' gUserData was taken from the local row before sending. It is put back so
                        ' the rewritten row keeps it.
                        chargeList.First.UserData = gUserData
                        ' The old row is looked up by the TxnID it had locally, while the
                        ' rewritten row uses the TxnID from the reply. Deleting and reinserting
                        ' covers the case where the two differ.
                        DeleteTxnRecordFromDB(TableNameDB, _tempCharge.TxnID, isRecordFound)
                        DeleteChildRecordFromDB("linkedtxnret", _tempCharge.TxnID)
                        RaiseEvent StatusEvent("Record deleted on the database...")

                        ' This write also advances gRecordSent and raises RecordEvent through the
                        ' writer.
                        SendResponseToDatabase(chargeList)
                        gOperationResult = "Added"
                        ' The operation field is set on the row under its new TxnID.
                        SetOperationFieldTxnID(TableNameDB, chargeList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If
                Else
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: Charge. " & gStatusMessage, gMyName)
                    SetOperationFieldTxnID(TableNameDB, _tempCharge.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If

            Else
                ' A failed pre-send check is traced with an empty request and the check's message
                ' as the reply. This keeps the two trace lists the same length.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempCharge.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempCharge.TxnID, resultAdd))
                glog.LogEntry(gError, "Charge table. TxnID: " & _tempCharge.TxnID & ". Error . " & resultAdd, gMyName)
                NewError(TableNameQB, "AddRecords", resultAdd, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")

            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. Charge table. TxnID:" & _tempCharge.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub


    'Modified records to QuickBooks
    Private Sub ModRecords(_tempCharge As Charge, _requestID As Integer)
        ' Modifies one charge in QuickBooks. After CheckBeforeSend_ModRq passes, the request is
        ' sent in a loop: a status of 3200 makes it take EditSequence from the reply and send
        ' again, and any other status ends the loop. Success is then judged as in AddRecords. With
        ' gRefreshDatabase set, the charge from ChargeModRs is written over the local row.
        Try
            Dim resultMod As String
            Dim secondresultMod As String
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            'Stop cancellation
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            resultMod = ""
            secondresultMod = ""
            secondresultMod = _tempCharge.CheckBeforeSend_ModRq

            If secondresultMod = "" Then
                ' Example: the local EditSequence is stale, so QuickBooks answers 3200. The first
                ' ChargeRet in that reply supplies the current EditSequence, and the rebuilt
                ' request goes out with the same request ID. The loop repeats as long as 3200
                ' comes back.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                    If _tempCharge.BuildXml_ModRq <> "" Then
                        Exit Sub
                    End If

                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs(TableNameQB)

                    If gStatusCode = "3200" Then
                        Dim resultQuery As New List(Of Charge)
                        ' The reply is parsed as ChargeModRs, and only its first charge's
                        ' EditSequence is used.
                        WalkChargeQueryRs(resultQuery, gResponse, False, True)
                        _tempCharge.EditSequence = resultQuery.First.EditSequence
                    Else
                        Exit Do
                    End If
                Loop

                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempCharge.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempCharge.TxnID, gResponse))

                ' gOperationResult becomes Updated as soon as the request succeeds, before the
                ' optional database refresh.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    gOperationResult = "Updated"

                    ' No row is deleted first, unlike the add path. The writer's lookup rule
                    ' decides between updating the existing row and inserting a new one.
                    If gRefreshDatabase Then
                        chargeList = New List(Of Charge)
                        WalkChargeQueryRs(chargeList, gResponse, False, True)
                        chargeList.First.UserData = gUserData
                        SendResponseToDatabase(chargeList)
                        SetOperationFieldTxnID(TableNameDB, chargeList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: Charge. " & gStatusMessage, gMyName)
                    SetOperationFieldTxnID(TableNameDB, _tempCharge.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If

            Else
                ' Same trace layout as a failed add check: an empty request and the check message
                ' as the reply.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempCharge.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempCharge.TxnID, secondresultMod))
                glog.LogEntry(gError, "Charge table. TxnID: " & _tempCharge.TxnID & ". Error . " & secondresultMod, gMyName)
                NewError(TableNameQB, "ModRecords", secondresultMod, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. Charge table. TxnID:" & _tempCharge.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub


    ''' <summary>
    ''' Routes a parsed list to the writer for the configured database type. Both SQL Server types
    ''' share one writer, and any other DbType writes nothing. Exceptions are logged here and
    ''' recorded with NewError.
    ''' </summary>
    Private Sub SendResponseToDatabase(ByVal _chargeList As List(Of Charge))
        Try
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate(_chargeList)

                Case Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate(_chargeList)

                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate(_chargeList)

                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate(_chargeList)

                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate(_chargeList)

            End Select
            Return
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending Charge Response to database. " & ex.Message, gMyName)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "")
            Return
        End Try

    End Sub

    ''' <summary>
    ''' Writes charges through OleDb in two passes. First each charge row is updated or inserted.
    ''' Then, when gSupportSubTablesPopulate is set, each charge's linkedtxnret rows are replaced. A
    ''' failure on one row is logged with SQL text and recorded with NewError, and the loop moves on
    ''' to the next row.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _chargeList As List(Of Charge))
        Dim sql As String = ""
        Dim sql1 As String = ""
        Dim sql2 As String = ""
        Dim sql3 As String = ""
        ' An Object, because it holds ExecuteScalar's result; the > 0 test compares it as a
        ' number. It is declared once for the whole list, so between lookups it keeps the last
        ' value read.
        Dim recordCount As Object = 0
        For Each _tempCharge As Charge In _chargeList
            Try
                RaiseEvent StatusEvent("Sending to database: Charge")
                ' Counted before the write, so the reported progress includes rows that then fail.
                gRecordSent = gRecordSent + 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' Cancellation ends the whole method, so the linked-transaction pass is skipped as
                ' well.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                'Check if the record is already inserted to the database
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' The existence check runs only when the UserData field is supported,
                    ' gAppendData is empty or a refresh is writing. In every other mode no lookup is
                    ' made and each charge is inserted as a new row.
                    sql = "SELECT COUNT(*) FROM charge WHERE TxnID = @TxnID"
                    commandAccess = New OleDb.OleDbCommand(sql, oConnAccess)
                    ' If yields "" when TxnID is Nothing, so the lookup always has a value to
                    ' bind.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(_tempCharge.TxnID, ""))
                    recordCount = commandAccess.ExecuteScalar
                    commandAccess.Dispose()
                End If

                If recordCount > 0 Then
                    sql1 = "UPDATE charge Set "
                    commandAccess = New OleDb.OleDbCommand
                    With commandAccess
                        ' OleDb binds parameters by position, not by name. Each field below
                        ' therefore adds its parameter and its SET fragment in the same step,
                        ' keeping both in the same order. TxnID is added last to match the WHERE
                        ' clause at the end of the text.
                        .Parameters.Clear()

                        ' .TxnID not updated
                        If _tempCharge.TimeCreated <> "" Then
                            ' Dates are parsed with the machine's current culture, while the
                            ' decimal fields below use InvariantCulture.
                            .Parameters.AddWithValue("@TimeCreated", DateTime.Parse(_tempCharge.TimeCreated))
                            sql1 = sql1 & "TimeCreated=@TimeCreated"
                        End If
                        If _tempCharge.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", DateTime.Parse(_tempCharge.TimeModified))
                            sql1 = sql1 & ",TimeModified=@TimeModified"

                        End If
                        If _tempCharge.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempCharge.EditSequence)
                            sql1 = sql1 & ",EditSequence=@EditSequence"

                        End If
                        If _tempCharge.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_tempCharge.TxnNumber))
                            sql1 = sql1 & ",TxnNumber=@TxnNumber"

                        End If
                        If _tempCharge.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", _tempCharge.CustomerRef_ListID)
                            sql1 = sql1 & ",CustomerRef_ListID=@CustomerRef_ListID"

                        End If
                        If _tempCharge.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", _tempCharge.CustomerRef_FullName)
                            sql1 = sql1 & ",CustomerRef_FullName=@CustomerRef_FullName"

                        End If
                        If _tempCharge.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", DateTime.Parse(_tempCharge.TxnDate))
                            sql1 = sql1 & ",TxnDate=@TxnDate"

                        End If
                        If _tempCharge.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _tempCharge.RefNumber)
                            sql1 = sql1 & ",RefNumber=@RefNumber"

                        End If
                        If _tempCharge.ItemRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemRef_ListID", _tempCharge.ItemRef_ListID)
                            sql1 = sql1 & ",ItemRef_ListID=@ItemRef_ListID"

                        End If
                        If _tempCharge.ItemRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemRef_FullName", _tempCharge.ItemRef_FullName)
                            sql1 = sql1 & ",ItemRef_FullName=@ItemRef_FullName"

                        End If
                        If _tempCharge.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", _tempCharge.InvSiteRef_ListID)
                            sql1 = sql1 & ",InvSiteRef_ListID=@InvSiteRef_ListID"

                        End If
                        If _tempCharge.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", _tempCharge.InvSiteRef_FullName)
                            sql1 = sql1 & ",InvSiteRef_FullName=@InvSiteRef_FullName"

                        End If
                        If _tempCharge.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", _tempCharge.InvSiteLocRef_ListID)
                            sql1 = sql1 & ",InvSiteLocRef_ListID=@InvSiteLocRef_ListID"

                        End If
                        If _tempCharge.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", _tempCharge.InvSiteLocRef_FullName)
                            sql1 = sql1 & ",InvSiteLocRef_FullName=@InvSiteLocRef_FullName"

                        End If
                        If _tempCharge.Quantity <> "" Then
                            ' InvariantCulture reads a point as the decimal separator, so "12.50"
                            ' parses the same on any machine.
                            .Parameters.AddWithValue("@Quantity", Decimal.Parse(_tempCharge.Quantity, Globalization.CultureInfo.InvariantCulture))
                            sql1 = sql1 & ",Quantity=@Quantity"

                        End If
                        If _tempCharge.UnitOfMeasure <> "" Then
                            .Parameters.AddWithValue("@UnitOfMeasure", _tempCharge.UnitOfMeasure)
                            sql1 = sql1 & ",UnitOfMeasure=@UnitOfMeasure"

                        End If
                        If _tempCharge.OverrideUOMSetRef_ListID <> "" Then
                            .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", _tempCharge.OverrideUOMSetRef_ListID)
                            sql1 = sql1 & ",OverrideUOMSetRef_ListID=@OverrideUOMSetRef_ListID"

                        End If
                        If _tempCharge.OverrideUOMSetRef_FullName <> "" Then
                            .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", _tempCharge.OverrideUOMSetRef_FullName)
                            sql1 = sql1 & ",OverrideUOMSetRef_FullName=@OverrideUOMSetRef_FullName"

                        End If
                        If _tempCharge.Rate <> "" Then
                            .Parameters.AddWithValue("@Rate", Decimal.Parse(_tempCharge.Rate, Globalization.CultureInfo.InvariantCulture))
                            sql1 = sql1 & ",Rate=@Rate"

                        End If
                        If _tempCharge.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Decimal.Parse(_tempCharge.Amount, Globalization.CultureInfo.InvariantCulture))
                            sql1 = sql1 & ",Amount=@Amount"

                        End If
                        If _tempCharge.BalanceRemaining <> "" Then
                            .Parameters.AddWithValue("@BalanceRemaining", Decimal.Parse(_tempCharge.BalanceRemaining, Globalization.CultureInfo.InvariantCulture))
                            sql1 = sql1 & ",BalanceRemaining=@BalanceRemaining"

                        End If
                        If _tempCharge.Desc <> "" Then
                            ' Desc is bracketed because DESC is an SQL keyword. The parameter name
                            ' is only a label here, since binding is by position.
                            .Parameters.AddWithValue("@FooDesc", _tempCharge.Desc)
                            sql1 = sql1 & ",[Desc]=@FooDesc"

                        End If
                        If _tempCharge.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", _tempCharge.ARAccountRef_ListID)
                            sql1 = sql1 & ",ARAccountRef_ListID=@ARAccountRef_ListID"

                        End If
                        If _tempCharge.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", _tempCharge.ARAccountRef_FullName)
                            sql1 = sql1 & ",ARAccountRef_FullName=@ARAccountRef_FullName"

                        End If
                        If _tempCharge.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _tempCharge.ClassRef_ListID)
                            sql1 = sql1 & ",ClassRef_ListID=@ClassRef_ListID"

                        End If
                        If _tempCharge.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _tempCharge.ClassRef_FullName)
                            sql1 = sql1 & ",ClassRef_FullName=@ClassRef_FullName"

                        End If
                        If _tempCharge.BilledDate <> "" Then
                            .Parameters.AddWithValue("@BilledDate", DateTime.Parse(_tempCharge.BilledDate))
                            sql1 = sql1 & ",BilledDate=@BilledDate"

                        End If
                        If _tempCharge.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", DateTime.Parse(_tempCharge.DueDate))
                            sql1 = sql1 & ",DueDate=@DueDate"

                        End If
                        If _tempCharge.IsPaid <> "" Then
                            ' Boolean.Parse accepts true or false in any letter case. Other text
                            ' throws, and the row is logged as failed.
                            .Parameters.AddWithValue("@IsPaid", Boolean.Parse(_tempCharge.IsPaid))
                            sql1 = sql1 & ",IsPaid=@IsPaid"

                        End If
                        If _tempCharge.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _tempCharge.ExternalGUID)
                            sql1 = sql1 & ",ExternalGUID=@ExternalGUID"

                        End If
                        ' LSData is set to an empty string on every update, while inserts leave it
                        ' out. Because it is always added, the SET list is never empty.
                        .Parameters.AddWithValue("@LSData", "")
                        sql1 = sql1 & ",LSData=@LSData"

                        ' UserData is written only when present, so an update never blanks a
                        ' UserData value already stored in the row.
                        If _tempCharge.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempCharge.UserData)
                            sql1 = sql1 & ",UserData=@UserData"

                        End If
                        .Parameters.AddWithValue("@TxnID", If(_tempCharge.TxnID, ""))
                        sql1 = sql1 & " WHERE TxnID=@TxnID"
                        ' Removes the leading comma when TimeCreated was empty. Example: with only
                        ' TimeModified set, the text starts "UPDATE charge Set
                        ' ,TimeModified=@TimeModified,LSData=@LSData" and becomes "UPDATE charge
                        ' Set TimeModified=@TimeModified,LSData=@LSData".
                        sql1 = sql1.Replace("UPDATE charge Set ,", "UPDATE charge Set ")

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sql1
                    End With
                    commandAccess.ExecuteNonQuery()
                    ' Counts statements run, whether or not a row matched.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    ' not exist add to the database
                    sql2 = ""
                    sql3 = ""

                    sql1 = "INSERT INTO charge ( "
                    commandAccess = New OleDb.OleDbCommand

                    With commandAccess
                        .Parameters.Clear()

                        ' Column and value lists grow together, so the Nth column pairs with the
                        ' Nth placeholder and parameter. TxnID is the one entry without a leading
                        ' comma. Example: TxnID "T1" and Amount "5" give INSERT INTO charge (
                        ' TxnID,Amount ) VALUES ( @TxnID,@Amount ).
                        If _tempCharge.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _tempCharge.TxnID)
                            sql2 = sql2 & "TxnID"
                            sql3 = sql3 & "@TxnID"
                        End If

                        If _tempCharge.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", DateTime.Parse(_tempCharge.TimeCreated))
                            sql2 = sql2 & ",TimeCreated"
                            sql3 = sql3 & ",@TimeCreated"
                        End If
                        If _tempCharge.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", DateTime.Parse(_tempCharge.TimeModified))
                            sql2 = sql2 & ",TimeModified"
                            sql3 = sql3 & ",@TimeModified"
                        End If
                        If _tempCharge.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempCharge.EditSequence)
                            sql2 = sql2 & ",EditSequence"
                            sql3 = sql3 & ",@EditSequence"
                        End If
                        If _tempCharge.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_tempCharge.TxnNumber))
                            sql2 = sql2 & ",TxnNumber"
                            sql3 = sql3 & ",@TxnNumber"
                        End If
                        If _tempCharge.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", _tempCharge.CustomerRef_ListID)
                            sql2 = sql2 & ",CustomerRef_ListID"
                            sql3 = sql3 & ",@CustomerRef_ListID"
                        End If
                        If _tempCharge.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", _tempCharge.CustomerRef_FullName)
                            sql2 = sql2 & ",CustomerRef_FullName"
                            sql3 = sql3 & ",@CustomerRef_FullName"
                        End If
                        If _tempCharge.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", DateTime.Parse(_tempCharge.TxnDate))
                            sql2 = sql2 & ",TxnDate"
                            sql3 = sql3 & ",@TxnDate"
                        End If
                        If _tempCharge.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _tempCharge.RefNumber)
                            sql2 = sql2 & ",RefNumber"
                            sql3 = sql3 & ",@RefNumber"
                        End If
                        If _tempCharge.ItemRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemRef_ListID", _tempCharge.ItemRef_ListID)
                            sql2 = sql2 & ",ItemRef_ListID"
                            sql3 = sql3 & ",@ItemRef_ListID"
                        End If
                        If _tempCharge.ItemRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemRef_FullName", _tempCharge.ItemRef_FullName)
                            sql2 = sql2 & ",ItemRef_FullName"
                            sql3 = sql3 & ",@ItemRef_FullName"
                        End If
                        If _tempCharge.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", _tempCharge.InvSiteRef_ListID)
                            sql2 = sql2 & ",InvSiteRef_ListID"
                            sql3 = sql3 & ",@InvSiteRef_ListID"
                        End If
                        If _tempCharge.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", _tempCharge.InvSiteRef_FullName)
                            sql2 = sql2 & ",InvSiteRef_FullName"
                            sql3 = sql3 & ",@InvSiteRef_FullName"
                        End If
                        If _tempCharge.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", _tempCharge.InvSiteLocRef_ListID)
                            sql2 = sql2 & ",InvSiteLocRef_ListID"
                            sql3 = sql3 & ",@InvSiteLocRef_ListID"
                        End If
                        If _tempCharge.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", _tempCharge.InvSiteLocRef_FullName)
                            sql2 = sql2 & ",InvSiteLocRef_FullName"
                            sql3 = sql3 & ",@InvSiteLocRef_FullName"
                        End If
                        If _tempCharge.Quantity <> "" Then
                            .Parameters.AddWithValue("@Quantity", Decimal.Parse(_tempCharge.Quantity, Globalization.CultureInfo.InvariantCulture))
                            sql2 = sql2 & ",Quantity"
                            sql3 = sql3 & ",@Quantity"
                        End If
                        If _tempCharge.UnitOfMeasure <> "" Then
                            .Parameters.AddWithValue("@UnitOfMeasure", _tempCharge.UnitOfMeasure)
                            sql2 = sql2 & ",UnitOfMeasure"
                            sql3 = sql3 & ",@UnitOfMeasure"
                        End If
                        If _tempCharge.OverrideUOMSetRef_ListID <> "" Then
                            .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", _tempCharge.OverrideUOMSetRef_ListID)
                            sql2 = sql2 & ",OverrideUOMSetRef_ListID"
                            sql3 = sql3 & ",@OverrideUOMSetRef_ListID"
                        End If
                        If _tempCharge.OverrideUOMSetRef_FullName <> "" Then
                            .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", _tempCharge.OverrideUOMSetRef_FullName)
                            sql2 = sql2 & ",OverrideUOMSetRef_FullName"
                            sql3 = sql3 & ",@OverrideUOMSetRef_FullName"
                        End If
                        If _tempCharge.Rate <> "" Then
                            .Parameters.AddWithValue("@Rate", Decimal.Parse(_tempCharge.Rate, Globalization.CultureInfo.InvariantCulture))
                            sql2 = sql2 & ",Rate"
                            sql3 = sql3 & ",@Rate"
                        End If
                        If _tempCharge.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Decimal.Parse(_tempCharge.Amount, Globalization.CultureInfo.InvariantCulture))
                            sql2 = sql2 & ",Amount"
                            sql3 = sql3 & ",@Amount"
                        End If
                        If _tempCharge.BalanceRemaining <> "" Then
                            .Parameters.AddWithValue("@BalanceRemaining", Decimal.Parse(_tempCharge.BalanceRemaining, Globalization.CultureInfo.InvariantCulture))
                            sql2 = sql2 & ",BalanceRemaining"
                            sql3 = sql3 & ",@BalanceRemaining"
                        End If
                        ' Desc > "" holds for any non-empty text, the same test as the <> "" used
                        ' for the other fields.
                        If _tempCharge.Desc > "" Then
                            .Parameters.AddWithValue("@FooDesc", _tempCharge.Desc)
                            sql2 = sql2 & ",[Desc]"
                            sql3 = sql3 & ",@FooDesc"
                        End If
                        If _tempCharge.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", _tempCharge.ARAccountRef_ListID)
                            sql2 = sql2 & ",ARAccountRef_ListID"
                            sql3 = sql3 & ",@ARAccountRef_ListID"
                        End If
                        If _tempCharge.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", _tempCharge.ARAccountRef_FullName)
                            sql2 = sql2 & ",ARAccountRef_FullName"
                            sql3 = sql3 & ",@ARAccountRef_FullName"
                        End If
                        If _tempCharge.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _tempCharge.ClassRef_ListID)
                            sql2 = sql2 & ",ClassRef_ListID"
                            sql3 = sql3 & ",@ClassRef_ListID"
                        End If
                        If _tempCharge.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _tempCharge.ClassRef_FullName)
                            sql2 = sql2 & ",ClassRef_FullName"
                            sql3 = sql3 & ",@ClassRef_FullName"
                        End If
                        If _tempCharge.BilledDate <> "" Then
                            .Parameters.AddWithValue("@BilledDate", DateTime.Parse(_tempCharge.BilledDate))
                            sql2 = sql2 & ",BilledDate"
                            sql3 = sql3 & ",@BilledDate"
                        End If
                        If _tempCharge.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", DateTime.Parse(_tempCharge.DueDate))
                            sql2 = sql2 & ",DueDate"
                            sql3 = sql3 & ",@DueDate"
                        End If
                        If _tempCharge.IsPaid <> "" Then
                            .Parameters.AddWithValue("@IsPaid", Boolean.Parse(_tempCharge.IsPaid))
                            sql2 = sql2 & ",IsPaid"
                            sql3 = sql3 & ",@IsPaid"
                        End If
                        If _tempCharge.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _tempCharge.ExternalGUID)
                            sql2 = sql2 & ",ExternalGUID"
                            sql3 = sql3 & ",@ExternalGUID"
                        End If
                        If _tempCharge.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempCharge.UserData)
                            sql2 = sql2 & ",UserData"
                            sql3 = sql3 & ",@UserData"
                        End If

                        sql = sql1 & sql2 & " ) VALUES ( " & sql3 & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With

                    commandAccess.ExecuteNonQuery()
                    ' Counts inserted rows for the run's totals.
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' The failing command is disposed. The logged SQL is the variable sql, which holds
                ' the lookup or INSERT text; the UPDATE text is built in sql1.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _tempCharge.TxnID & ". " & sql & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Access", ex.Message, _tempCharge.TxnID)
            End Try
        Next

        ' The child pass runs after the charge pass has gone over the whole list. Cancellation
        ' here ends the method between charges, leaving the remaining charges' links as they were.
        If gSupportSubTablesPopulate Then
            For Each _tempCharge As Charge In _chargeList
                If _tempCharge.linkedTxnList.Count > 0 Then
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    ' The charge's existing linkedtxnret rows are removed before its current links
                    ' are inserted, so a repeated load replaces the set instead of adding
                    ' duplicates. A charge whose list is empty only gets the delete in the Else
                    ' branch, so any child rows it already has are removed.
                    DeleteChildRecordFromDB("linkedtxnret", _tempCharge.TxnID)

                    RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                    ' counter and totalCounter restart for each charge, so RecordEvent reports the
                    ' position within that charge's links.
                    Dim counter As Int64 = 0
                    Dim totalCounter As Int64 = _tempCharge.linkedTxnList.Count
                    For Each _tempLinkedTxn As LinkedTxn In _tempCharge.linkedTxnList
                        Try
                            counter = counter + 1
                            RaiseEvent RecordEvent(counter, totalCounter)
                            sql2 = ""
                            sql3 = ""
                            sql1 = "INSERT INTO linkedtxnret ( "

                            commandAccess = New OleDb.OleDbCommand
                            With commandAccess
                                .Parameters.Clear()

                                If _tempLinkedTxn.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", _tempLinkedTxn.TxnID)
                                    sql2 = sql2 & "TxnID"
                                    sql3 = sql3 & "@TxnID"
                                End If
                                If _tempLinkedTxn.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", _tempLinkedTxn.TxnType)
                                    sql2 = sql2 & ",TxnType"
                                    sql3 = sql3 & ",@TxnType"
                                End If
                                If _tempLinkedTxn.TxnDate <> "" Then
                                    .Parameters.AddWithValue("@TxnDate", DateTime.Parse(_tempLinkedTxn.TxnDate))
                                    sql2 = sql2 & ",TxnDate"
                                    sql3 = sql3 & ",@TxnDate"
                                End If
                                If _tempLinkedTxn.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", _tempLinkedTxn.RefNumber)
                                    sql2 = sql2 & ",RefNumber"
                                    sql3 = sql3 & ",@RefNumber"
                                End If
                                If _tempLinkedTxn.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", _tempLinkedTxn.LinkType)
                                    sql2 = sql2 & ",LinkType"
                                    sql3 = sql3 & ",@LinkType"
                                End If
                                If _tempLinkedTxn.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Decimal.Parse(_tempLinkedTxn.Amount, Globalization.CultureInfo.InvariantCulture))
                                    sql2 = sql2 & ",Amount"
                                    sql3 = sql3 & ",@Amount"
                                End If
                                ' PARENT_IDKEY holds the owning charge's TxnID, set when the reply
                                ' was parsed.
                                If _tempLinkedTxn.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _tempLinkedTxn.PARENT_IDKEY)
                                    sql2 = sql2 & ",PARENT_IDKEY"
                                    sql3 = sql3 & ",@PARENT_IDKEY"
                                End If
                                ' SeqNum is the 1-based link position set in WalkChargeRet, so
                                ' parsed links pass this test and keep their order.
                                If _tempLinkedTxn.SeqNum <> 0 Then
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(_tempLinkedTxn.SeqNum))
                                    sql2 = sql2 & ",SeqNum"
                                    sql3 = sql3 & ",@SeqNum"
                                End If

                                sql = sql1 & sql2 & " ) VALUES ( " & sql3 & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sql
                            End With
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Catch ex As Exception
                            If commandAccess IsNot Nothing Then commandAccess.Dispose()
                            glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _tempLinkedTxn.TxnID & ". " & sql & " " & ex.Message, gMyName)
                            NewError("LinkedTxn", "Populating Access", ex.Message, _tempLinkedTxn.TxnID)
                        End Try

                    Next
                Else
                    DeleteChildRecordFromDB("linkedtxnret", _tempCharge.TxnID)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' SQL Server and Azure writer, with the same two passes and field rules as AccessPopulate.
    ''' SqlClient binds @-named parameters by name, so the order of AddWithValue calls does not
    ''' affect binding here. The command is disposed after each lookup, UPDATE and INSERT.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _chargeList As List(Of Charge))
        Dim sql As String = ""
        Dim sql1 As String = ""
        Dim sql2 As String = ""
        Dim sql3 As String = ""
        Dim recordCount As Object = 0

        For Each _tempCharge As Charge In _chargeList
            Try
                RaiseEvent StatusEvent("Sending to database: Charge")
                'Record counting
                gRecordSent = gRecordSent + 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' Check if the record is already inserted to the database
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' The lookup runs when UserData is supported, when gAppendData is empty, or
                    ' during a refresh. Otherwise recordCount stays 0 and the INSERT branch is
                    ' taken.
                    sql = "SELECT COUNT(*) FROM charge WHERE TxnID = @TxnID"
                    commandSQL = New SqlClient.SqlCommand(sql, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@TxnID", If(_tempCharge.TxnID, ""))
                    recordCount = commandSQL.ExecuteScalar
                    commandSQL.Dispose()
                End If

                ' A positive count means the TxnID already has a row. Only the non-empty fields of
                ' the charge are written to it; the others keep their stored values.
                If recordCount > 0 Then
                    sql1 = "UPDATE charge Set "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        If _tempCharge.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", DateTime.Parse(_tempCharge.TimeCreated))
                            sql1 = sql1 & "TimeCreated=@TimeCreated"
                        End If
                        If _tempCharge.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", DateTime.Parse(_tempCharge.TimeModified))
                            sql1 = sql1 & ",TimeModified=@TimeModified"

                        End If
                        If _tempCharge.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempCharge.EditSequence)
                            sql1 = sql1 & ",EditSequence=@EditSequence"

                        End If
                        If _tempCharge.TxnNumber <> "" Then
                            ' TxnNumber is parsed to Integer, so non-numeric text throws and fails
                            ' this row.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_tempCharge.TxnNumber))
                            sql1 = sql1 & ",TxnNumber=@TxnNumber"

                        End If
                        If _tempCharge.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", _tempCharge.CustomerRef_ListID)
                            sql1 = sql1 & ",CustomerRef_ListID=@CustomerRef_ListID"

                        End If
                        If _tempCharge.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", _tempCharge.CustomerRef_FullName)
                            sql1 = sql1 & ",CustomerRef_FullName=@CustomerRef_FullName"

                        End If
                        If _tempCharge.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", DateTime.Parse(_tempCharge.TxnDate))
                            sql1 = sql1 & ",TxnDate=@TxnDate"

                        End If
                        If _tempCharge.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _tempCharge.RefNumber)
                            sql1 = sql1 & ",RefNumber=@RefNumber"

                        End If
                        If _tempCharge.ItemRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemRef_ListID", _tempCharge.ItemRef_ListID)
                            sql1 = sql1 & ",ItemRef_ListID=@ItemRef_ListID"

                        End If
                        If _tempCharge.ItemRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemRef_FullName", _tempCharge.ItemRef_FullName)
                            sql1 = sql1 & ",ItemRef_FullName=@ItemRef_FullName"

                        End If
                        If _tempCharge.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", _tempCharge.InvSiteRef_ListID)
                            sql1 = sql1 & ",InvSiteRef_ListID=@InvSiteRef_ListID"

                        End If
                        If _tempCharge.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", _tempCharge.InvSiteRef_FullName)
                            sql1 = sql1 & ",InvSiteRef_FullName=@InvSiteRef_FullName"

                        End If
                        If _tempCharge.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", _tempCharge.InvSiteLocRef_ListID)
                            sql1 = sql1 & ",InvSiteLocRef_ListID=@InvSiteLocRef_ListID"

                        End If
                        If _tempCharge.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", _tempCharge.InvSiteLocRef_FullName)
                            sql1 = sql1 & ",InvSiteLocRef_FullName=@InvSiteLocRef_FullName"

                        End If
                        If _tempCharge.Quantity <> "" Then
                            .Parameters.AddWithValue("@Quantity", Decimal.Parse(_tempCharge.Quantity, Globalization.CultureInfo.InvariantCulture))
                            sql1 = sql1 & ",Quantity=@Quantity"

                        End If
                        If _tempCharge.UnitOfMeasure <> "" Then
                            .Parameters.AddWithValue("@UnitOfMeasure", _tempCharge.UnitOfMeasure)
                            sql1 = sql1 & ",UnitOfMeasure=@UnitOfMeasure"

                        End If
                        If _tempCharge.OverrideUOMSetRef_ListID <> "" Then
                            .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", _tempCharge.OverrideUOMSetRef_ListID)
                            sql1 = sql1 & ",OverrideUOMSetRef_ListID=@OverrideUOMSetRef_ListID"

                        End If
                        If _tempCharge.OverrideUOMSetRef_FullName <> "" Then
                            .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", _tempCharge.OverrideUOMSetRef_FullName)
                            sql1 = sql1 & ",OverrideUOMSetRef_FullName=@OverrideUOMSetRef_FullName"

                        End If
                        If _tempCharge.Rate <> "" Then
                            .Parameters.AddWithValue("@Rate", Decimal.Parse(_tempCharge.Rate, Globalization.CultureInfo.InvariantCulture))
                            sql1 = sql1 & ",Rate=@Rate"

                        End If
                        If _tempCharge.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Decimal.Parse(_tempCharge.Amount, Globalization.CultureInfo.InvariantCulture))
                            sql1 = sql1 & ",Amount=@Amount"

                        End If
                        If _tempCharge.BalanceRemaining <> "" Then
                            .Parameters.AddWithValue("@BalanceRemaining", Decimal.Parse(_tempCharge.BalanceRemaining, Globalization.CultureInfo.InvariantCulture))
                            sql1 = sql1 & ",BalanceRemaining=@BalanceRemaining"

                        End If
                        If _tempCharge.Desc <> "" Then
                            .Parameters.AddWithValue("@FooDesc", _tempCharge.Desc)
                            ' [Desc] is bracketed because DESC is a keyword in T-SQL.
                            sql1 = sql1 & ",[Desc]=@FooDesc"

                        End If
                        If _tempCharge.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", _tempCharge.ARAccountRef_ListID)
                            sql1 = sql1 & ",ARAccountRef_ListID=@ARAccountRef_ListID"

                        End If
                        If _tempCharge.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", _tempCharge.ARAccountRef_FullName)
                            sql1 = sql1 & ",ARAccountRef_FullName=@ARAccountRef_FullName"

                        End If
                        If _tempCharge.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _tempCharge.ClassRef_ListID)
                            sql1 = sql1 & ",ClassRef_ListID=@ClassRef_ListID"

                        End If
                        If _tempCharge.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _tempCharge.ClassRef_FullName)
                            sql1 = sql1 & ",ClassRef_FullName=@ClassRef_FullName"

                        End If
                        If _tempCharge.BilledDate <> "" Then
                            .Parameters.AddWithValue("@BilledDate", DateTime.Parse(_tempCharge.BilledDate))
                            sql1 = sql1 & ",BilledDate=@BilledDate"

                        End If
                        If _tempCharge.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", DateTime.Parse(_tempCharge.DueDate))
                            sql1 = sql1 & ",DueDate=@DueDate"

                        End If
                        If _tempCharge.IsPaid <> "" Then
                            .Parameters.AddWithValue("@IsPaid", Boolean.Parse(_tempCharge.IsPaid))
                            sql1 = sql1 & ",IsPaid=@IsPaid"

                        End If
                        If _tempCharge.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _tempCharge.ExternalGUID)
                            sql1 = sql1 & ",ExternalGUID=@ExternalGUID"

                        End If
                        ' LSData is cleared on each update and ensures at least one SET item
                        ' before the WHERE clause.
                        .Parameters.AddWithValue("@LSData", "")
                        sql1 = sql1 & ",LSData=@LSData"

                        If _tempCharge.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempCharge.UserData)
                            sql1 = sql1 & ",UserData=@UserData"

                        End If
                        .Parameters.AddWithValue("@TxnID", If(_tempCharge.TxnID, ""))
                        sql1 = sql1 & " WHERE TxnID=@TxnID"
                        ' Handles a charge without TimeCreated, whose SET list would otherwise
                        ' begin with a comma.
                        sql1 = sql1.Replace("UPDATE charge Set ,", "UPDATE charge Set ")

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sql1
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    ' not exist add to the database
                    sql2 = ""
                    sql3 = ""

                    sql1 = "INSERT INTO charge ( "
                    commandSQL = New SqlClient.SqlCommand()
                    With commandSQL
                        .Parameters.Clear()
                        ' INSERT lists are built in step. A charge with TxnID and no other
                        ' non-empty fields inserts just the TxnID column.
                        If _tempCharge.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _tempCharge.TxnID)
                            sql2 = sql2 & "TxnID"
                            sql3 = sql3 & "@TxnID"
                        End If

                        If _tempCharge.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", DateTime.Parse(_tempCharge.TimeCreated))
                            sql2 = sql2 & ",TimeCreated"
                            sql3 = sql3 & ",@TimeCreated"
                        End If
                        If _tempCharge.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", DateTime.Parse(_tempCharge.TimeModified))
                            sql2 = sql2 & ",TimeModified"
                            sql3 = sql3 & ",@TimeModified"
                        End If
                        If _tempCharge.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempCharge.EditSequence)
                            sql2 = sql2 & ",EditSequence"
                            sql3 = sql3 & ",@EditSequence"
                        End If
                        If _tempCharge.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_tempCharge.TxnNumber))
                            sql2 = sql2 & ",TxnNumber"
                            sql3 = sql3 & ",@TxnNumber"
                        End If
                        If _tempCharge.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", _tempCharge.CustomerRef_ListID)
                            sql2 = sql2 & ",CustomerRef_ListID"
                            sql3 = sql3 & ",@CustomerRef_ListID"
                        End If
                        If _tempCharge.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", _tempCharge.CustomerRef_FullName)
                            sql2 = sql2 & ",CustomerRef_FullName"
                            sql3 = sql3 & ",@CustomerRef_FullName"
                        End If
                        If _tempCharge.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", DateTime.Parse(_tempCharge.TxnDate))
                            sql2 = sql2 & ",TxnDate"
                            sql3 = sql3 & ",@TxnDate"
                        End If
                        If _tempCharge.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _tempCharge.RefNumber)
                            sql2 = sql2 & ",RefNumber"
                            sql3 = sql3 & ",@RefNumber"
                        End If
                        If _tempCharge.ItemRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemRef_ListID", _tempCharge.ItemRef_ListID)
                            sql2 = sql2 & ",ItemRef_ListID"
                            sql3 = sql3 & ",@ItemRef_ListID"
                        End If
                        If _tempCharge.ItemRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemRef_FullName", _tempCharge.ItemRef_FullName)
                            sql2 = sql2 & ",ItemRef_FullName"
                            sql3 = sql3 & ",@ItemRef_FullName"
                        End If
                        If _tempCharge.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", _tempCharge.InvSiteRef_ListID)
                            sql2 = sql2 & ",InvSiteRef_ListID"
                            sql3 = sql3 & ",@InvSiteRef_ListID"
                        End If
                        If _tempCharge.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", _tempCharge.InvSiteRef_FullName)
                            sql2 = sql2 & ",InvSiteRef_FullName"
                            sql3 = sql3 & ",@InvSiteRef_FullName"
                        End If
                        If _tempCharge.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", _tempCharge.InvSiteLocRef_ListID)
                            sql2 = sql2 & ",InvSiteLocRef_ListID"
                            sql3 = sql3 & ",@InvSiteLocRef_ListID"
                        End If
                        If _tempCharge.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", _tempCharge.InvSiteLocRef_FullName)
                            sql2 = sql2 & ",InvSiteLocRef_FullName"
                            sql3 = sql3 & ",@InvSiteLocRef_FullName"
                        End If
                        If _tempCharge.Quantity <> "" Then
                            .Parameters.AddWithValue("@Quantity", Decimal.Parse(_tempCharge.Quantity, Globalization.CultureInfo.InvariantCulture))
                            sql2 = sql2 & ",Quantity"
                            sql3 = sql3 & ",@Quantity"
                        End If
                        If _tempCharge.UnitOfMeasure <> "" Then
                            .Parameters.AddWithValue("@UnitOfMeasure", _tempCharge.UnitOfMeasure)
                            sql2 = sql2 & ",UnitOfMeasure"
                            sql3 = sql3 & ",@UnitOfMeasure"
                        End If
                        If _tempCharge.OverrideUOMSetRef_ListID <> "" Then
                            .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", _tempCharge.OverrideUOMSetRef_ListID)
                            sql2 = sql2 & ",OverrideUOMSetRef_ListID"
                            sql3 = sql3 & ",@OverrideUOMSetRef_ListID"
                        End If
                        If _tempCharge.OverrideUOMSetRef_FullName <> "" Then
                            .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", _tempCharge.OverrideUOMSetRef_FullName)
                            sql2 = sql2 & ",OverrideUOMSetRef_FullName"
                            sql3 = sql3 & ",@OverrideUOMSetRef_FullName"
                        End If
                        If _tempCharge.Rate <> "" Then
                            .Parameters.AddWithValue("@Rate", Decimal.Parse(_tempCharge.Rate, Globalization.CultureInfo.InvariantCulture))
                            sql2 = sql2 & ",Rate"
                            sql3 = sql3 & ",@Rate"
                        End If
                        If _tempCharge.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Decimal.Parse(_tempCharge.Amount, Globalization.CultureInfo.InvariantCulture))
                            sql2 = sql2 & ",Amount"
                            sql3 = sql3 & ",@Amount"
                        End If
                        If _tempCharge.BalanceRemaining <> "" Then
                            .Parameters.AddWithValue("@BalanceRemaining", Decimal.Parse(_tempCharge.BalanceRemaining, Globalization.CultureInfo.InvariantCulture))
                            sql2 = sql2 & ",BalanceRemaining"
                            sql3 = sql3 & ",@BalanceRemaining"
                        End If
                        ' Same non-empty test as <> "".
                        If _tempCharge.Desc > "" Then
                            .Parameters.AddWithValue("@FooDesc", _tempCharge.Desc)
                            sql2 = sql2 & ",[Desc]"
                            sql3 = sql3 & ",@FooDesc"
                        End If
                        If _tempCharge.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", _tempCharge.ARAccountRef_ListID)
                            sql2 = sql2 & ",ARAccountRef_ListID"
                            sql3 = sql3 & ",@ARAccountRef_ListID"
                        End If
                        If _tempCharge.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", _tempCharge.ARAccountRef_FullName)
                            sql2 = sql2 & ",ARAccountRef_FullName"
                            sql3 = sql3 & ",@ARAccountRef_FullName"
                        End If
                        If _tempCharge.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _tempCharge.ClassRef_ListID)
                            sql2 = sql2 & ",ClassRef_ListID"
                            sql3 = sql3 & ",@ClassRef_ListID"
                        End If
                        If _tempCharge.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _tempCharge.ClassRef_FullName)
                            sql2 = sql2 & ",ClassRef_FullName"
                            sql3 = sql3 & ",@ClassRef_FullName"
                        End If
                        If _tempCharge.BilledDate <> "" Then
                            .Parameters.AddWithValue("@BilledDate", DateTime.Parse(_tempCharge.BilledDate))
                            sql2 = sql2 & ",BilledDate"
                            sql3 = sql3 & ",@BilledDate"
                        End If
                        If _tempCharge.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", DateTime.Parse(_tempCharge.DueDate))
                            sql2 = sql2 & ",DueDate"
                            sql3 = sql3 & ",@DueDate"
                        End If
                        If _tempCharge.IsPaid <> "" Then
                            .Parameters.AddWithValue("@IsPaid", Boolean.Parse(_tempCharge.IsPaid))
                            sql2 = sql2 & ",IsPaid"
                            sql3 = sql3 & ",@IsPaid"
                        End If
                        If _tempCharge.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _tempCharge.ExternalGUID)
                            sql2 = sql2 & ",ExternalGUID"
                            sql3 = sql3 & ",@ExternalGUID"
                        End If
                        If _tempCharge.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempCharge.UserData)
                            sql2 = sql2 & ",UserData"
                            sql3 = sql3 & ",@UserData"
                        End If

                        sql = sql1 & sql2 & " ) VALUES ( " & sql3 & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                ' The failed command is disposed, and the row's TxnID is logged and recorded so
                ' the failure can be traced to one charge.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & _tempCharge.TxnID & ". " & sql & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, _tempCharge.TxnID)
            End Try
        Next

        If gSupportSubTablesPopulate Then
            For Each _tempCharge As Charge In _chargeList
                ' Charges without linked transactions get only the delete of the child rows they
                ' already have.
                If _tempCharge.linkedTxnList.Count = 0 Then
                    DeleteChildRecordFromDB("linkedtxnret", _tempCharge.TxnID)
                    Continue For
                End If
                ' The cancel check sits after the no-link case. Charges without links are still
                ' cleared after gCancel is set, until a charge with links is reached.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                DeleteChildRecordFromDB("linkedtxnret", _tempCharge.TxnID)

                RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                ' Per-charge progress counters, restarting at 1 for each charge.
                Dim counter As Int64 = 0
                Dim totalCounter As Int64 = _tempCharge.linkedTxnList.Count
                For Each _tempLinkedTxn As LinkedTxn In _tempCharge.linkedTxnList
                    Try
                        counter = counter + 1
                        RaiseEvent RecordEvent(counter, totalCounter)
                        sql2 = ""
                        sql3 = ""
                        sql1 = "INSERT INTO linkedtxnret ( "

                        commandSQL = New SqlClient.SqlCommand
                        With commandSQL
                            .Parameters.Clear()

                            If _tempLinkedTxn.TxnID <> "" Then
                                .Parameters.AddWithValue("@TxnID", _tempLinkedTxn.TxnID)
                                sql2 = sql2 & "TxnID"
                                sql3 = sql3 & "@TxnID"
                            End If
                            If _tempLinkedTxn.TxnType <> "" Then
                                .Parameters.AddWithValue("@TxnType", _tempLinkedTxn.TxnType)
                                sql2 = sql2 & ",TxnType"
                                sql3 = sql3 & ",@TxnType"
                            End If
                            If _tempLinkedTxn.TxnDate <> "" Then
                                .Parameters.AddWithValue("@TxnDate", DateTime.Parse(_tempLinkedTxn.TxnDate))
                                sql2 = sql2 & ",TxnDate"
                                sql3 = sql3 & ",@TxnDate"
                            End If
                            If _tempLinkedTxn.RefNumber <> "" Then
                                .Parameters.AddWithValue("@RefNumber", _tempLinkedTxn.RefNumber)
                                sql2 = sql2 & ",RefNumber"
                                sql3 = sql3 & ",@RefNumber"
                            End If
                            If _tempLinkedTxn.LinkType <> "" Then
                                .Parameters.AddWithValue("@LinkType", _tempLinkedTxn.LinkType)
                                sql2 = sql2 & ",LinkType"
                                sql3 = sql3 & ",@LinkType"
                            End If
                            If _tempLinkedTxn.Amount <> "" Then
                                .Parameters.AddWithValue("@Amount", Decimal.Parse(_tempLinkedTxn.Amount, Globalization.CultureInfo.InvariantCulture))
                                sql2 = sql2 & ",Amount"
                                sql3 = sql3 & ",@Amount"
                            End If
                            If _tempLinkedTxn.PARENT_IDKEY <> "" Then
                                .Parameters.AddWithValue("@PARENT_IDKEY", _tempLinkedTxn.PARENT_IDKEY)
                                sql2 = sql2 & ",PARENT_IDKEY"
                                sql3 = sql3 & ",@PARENT_IDKEY"
                            End If
                            ' Integer.Parse receives SeqNum converted to text and returns the same
                            ' number.
                            If _tempLinkedTxn.SeqNum <> 0 Then
                                .Parameters.AddWithValue("@SeqNum", Integer.Parse(_tempLinkedTxn.SeqNum))
                                sql2 = sql2 & ",SeqNum"
                                sql3 = sql3 & ",@SeqNum"
                            End If

                            sql = sql1 & sql2 & " ) VALUES ( " & sql3 & " )"
                            .Connection = oConnSQL
                            .CommandType = CommandType.Text
                            .CommandText = sql
                        End With
                        commandSQL.ExecuteNonQuery()
                        commandSQL.Dispose()
                    Catch ex As Exception
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & _tempLinkedTxn.TxnID & ". " & sql & " " & ex.Message, gMyName)
                        NewError("LinkedTxn", "Populating Sql server db", ex.Message, _tempLinkedTxn.TxnID)
                    End Try

                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' MySQL writer with the same passes and field rules as AccessPopulate. The description column
    ''' is named Description here rather than Desc, and MySqlCommand takes the @-prefixed parameter
    ''' names.
    ''' </summary>
    Private Sub MySQLServerPopulate(ByVal _chargeList As List(Of Charge))
        Dim sql As String = ""
        Dim sql1 As String = ""
        Dim sql2 As String = ""
        Dim sql3 As String = ""
        Dim recordCount As Object = 0

        For Each _tempCharge As Charge In _chargeList
            Try
                RaiseEvent StatusEvent("Sending to database: Charge")
                'Record counting
                gRecordSent = gRecordSent + 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                'Check if the record is already inserted to the database
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' The lookup uses the same @TxnID name as the SQL Server writer; MySqlClient
                    ' accepts @ as its parameter prefix.
                    sql = "SELECT COUNT(*) FROM charge WHERE TxnID = @TxnID"
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sql, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@TxnID", If(_tempCharge.TxnID, ""))
                    recordCount = commandMySQL.ExecuteScalar
                    commandMySQL.Dispose()
                End If

                ' A found row is updated field by field; fields missing from the charge keep their
                ' stored values.
                If recordCount > 0 Then
                    sql1 = "UPDATE charge Set "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        If _tempCharge.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", DateTime.Parse(_tempCharge.TimeCreated))
                            sql1 = sql1 & "TimeCreated=@TimeCreated"
                        End If
                        If _tempCharge.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", DateTime.Parse(_tempCharge.TimeModified))
                            sql1 = sql1 & ",TimeModified=@TimeModified"
                        End If
                        If _tempCharge.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempCharge.EditSequence)
                            sql1 = sql1 & ",EditSequence=@EditSequence"
                        End If
                        If _tempCharge.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_tempCharge.TxnNumber))
                            sql1 = sql1 & ",TxnNumber=@TxnNumber"
                        End If
                        If _tempCharge.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", _tempCharge.CustomerRef_ListID)
                            sql1 = sql1 & ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If
                        If _tempCharge.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", _tempCharge.CustomerRef_FullName)
                            sql1 = sql1 & ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If
                        If _tempCharge.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", DateTime.Parse(_tempCharge.TxnDate))
                            sql1 = sql1 & ",TxnDate=@TxnDate"
                        End If
                        If _tempCharge.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _tempCharge.RefNumber)
                            sql1 = sql1 & ",RefNumber=@RefNumber"
                        End If
                        If _tempCharge.ItemRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemRef_ListID", _tempCharge.ItemRef_ListID)
                            sql1 = sql1 & ",ItemRef_ListID=@ItemRef_ListID"
                        End If
                        If _tempCharge.ItemRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemRef_FullName", _tempCharge.ItemRef_FullName)
                            sql1 = sql1 & ",ItemRef_FullName=@ItemRef_FullName"
                        End If
                        If _tempCharge.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", _tempCharge.InvSiteRef_ListID)
                            sql1 = sql1 & ",InvSiteRef_ListID=@InvSiteRef_ListID"
                        End If
                        If _tempCharge.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", _tempCharge.InvSiteRef_FullName)
                            sql1 = sql1 & ",InvSiteRef_FullName=@InvSiteRef_FullName"
                        End If
                        If _tempCharge.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", _tempCharge.InvSiteLocRef_ListID)
                            sql1 = sql1 & ",InvSiteLocRef_ListID=@InvSiteLocRef_ListID"
                        End If
                        If _tempCharge.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", _tempCharge.InvSiteLocRef_FullName)
                            sql1 = sql1 & ",InvSiteLocRef_FullName=@InvSiteLocRef_FullName"
                        End If
                        If _tempCharge.Quantity <> "" Then
                            .Parameters.AddWithValue("@Quantity", Decimal.Parse(_tempCharge.Quantity, Globalization.CultureInfo.InvariantCulture))
                            sql1 = sql1 & ",Quantity=@Quantity"
                        End If
                        If _tempCharge.UnitOfMeasure <> "" Then
                            .Parameters.AddWithValue("@UnitOfMeasure", _tempCharge.UnitOfMeasure)
                            sql1 = sql1 & ",UnitOfMeasure=@UnitOfMeasure"
                        End If
                        If _tempCharge.OverrideUOMSetRef_ListID <> "" Then
                            .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", _tempCharge.OverrideUOMSetRef_ListID)
                            sql1 = sql1 & ",OverrideUOMSetRef_ListID=@OverrideUOMSetRef_ListID"
                        End If
                        If _tempCharge.OverrideUOMSetRef_FullName <> "" Then
                            .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", _tempCharge.OverrideUOMSetRef_FullName)
                            sql1 = sql1 & ",OverrideUOMSetRef_FullName=@OverrideUOMSetRef_FullName"
                        End If
                        If _tempCharge.Rate <> "" Then
                            .Parameters.AddWithValue("@Rate", Decimal.Parse(_tempCharge.Rate, Globalization.CultureInfo.InvariantCulture))
                            sql1 = sql1 & ",Rate=@Rate"
                        End If
                        If _tempCharge.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Decimal.Parse(_tempCharge.Amount, Globalization.CultureInfo.InvariantCulture))
                            sql1 = sql1 & ",Amount=@Amount"
                        End If
                        If _tempCharge.BalanceRemaining <> "" Then
                            .Parameters.AddWithValue("@BalanceRemaining", Decimal.Parse(_tempCharge.BalanceRemaining, Globalization.CultureInfo.InvariantCulture))
                            sql1 = sql1 & ",BalanceRemaining=@BalanceRemaining"
                        End If
                        ' Stored in the Description column, where the Access and SQL Server
                        ' writers use [Desc].
                        If _tempCharge.Desc <> "" Then
                            .Parameters.AddWithValue("@Description", _tempCharge.Desc)
                            sql1 = sql1 & ",Description=@Description"
                        End If
                        If _tempCharge.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", _tempCharge.ARAccountRef_ListID)
                            sql1 = sql1 & ",ARAccountRef_ListID=@ARAccountRef_ListID"
                        End If
                        If _tempCharge.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", _tempCharge.ARAccountRef_FullName)
                            sql1 = sql1 & ",ARAccountRef_FullName=@ARAccountRef_FullName"
                        End If
                        If _tempCharge.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _tempCharge.ClassRef_ListID)
                            sql1 = sql1 & ",ClassRef_ListID=@ClassRef_ListID"
                        End If
                        If _tempCharge.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _tempCharge.ClassRef_FullName)
                            sql1 = sql1 & ",ClassRef_FullName=@ClassRef_FullName"
                        End If
                        If _tempCharge.BilledDate <> "" Then
                            .Parameters.AddWithValue("@BilledDate", DateTime.Parse(_tempCharge.BilledDate))
                            sql1 = sql1 & ",BilledDate=@BilledDate"
                        End If
                        If _tempCharge.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", DateTime.Parse(_tempCharge.DueDate))
                            sql1 = sql1 & ",DueDate=@DueDate"
                        End If
                        If _tempCharge.IsPaid <> "" Then
                            .Parameters.AddWithValue("@IsPaid", Boolean.Parse(_tempCharge.IsPaid))
                            sql1 = sql1 & ",IsPaid=@IsPaid"
                        End If
                        If _tempCharge.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _tempCharge.ExternalGUID)
                            sql1 = sql1 & ",ExternalGUID=@ExternalGUID"
                        End If
                        .Parameters.AddWithValue("@LSData", "")
                        sql1 = sql1 & ",LSData=@LSData"

                        If _tempCharge.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempCharge.UserData)
                            sql1 = sql1 & ",UserData=@UserData"
                        End If
                        .Parameters.AddWithValue("@TxnID", If(_tempCharge.TxnID, ""))
                        sql1 = sql1 & " WHERE TxnID=@TxnID"
                        ' Removes the comma left when TimeCreated is empty.
                        sql1 = sql1.Replace("UPDATE charge Set ,", "UPDATE charge Set ")

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sql1
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    ' Counts update statements run.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    ' not exist add to the database
                    sql2 = ""
                    sql3 = ""

                    ' Column and value lists are built in step, as in the other writers.
                    sql1 = "INSERT INTO charge ( "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        If _tempCharge.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _tempCharge.TxnID)
                            sql2 = sql2 & "TxnID"
                            sql3 = sql3 & "@TxnID"
                        End If

                        If _tempCharge.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", DateTime.Parse(_tempCharge.TimeCreated))
                            sql2 = sql2 & ",TimeCreated"
                            sql3 = sql3 & ",@TimeCreated"
                        End If
                        If _tempCharge.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", DateTime.Parse(_tempCharge.TimeModified))
                            sql2 = sql2 & ",TimeModified"
                            sql3 = sql3 & ",@TimeModified"
                        End If
                        If _tempCharge.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _tempCharge.EditSequence)
                            sql2 = sql2 & ",EditSequence"
                            sql3 = sql3 & ",@EditSequence"
                        End If
                        If _tempCharge.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_tempCharge.TxnNumber))
                            sql2 = sql2 & ",TxnNumber"
                            sql3 = sql3 & ",@TxnNumber"
                        End If
                        If _tempCharge.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", _tempCharge.CustomerRef_ListID)
                            sql2 = sql2 & ",CustomerRef_ListID"
                            sql3 = sql3 & ",@CustomerRef_ListID"
                        End If
                        If _tempCharge.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", _tempCharge.CustomerRef_FullName)
                            sql2 = sql2 & ",CustomerRef_FullName"
                            sql3 = sql3 & ",@CustomerRef_FullName"
                        End If
                        If _tempCharge.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", DateTime.Parse(_tempCharge.TxnDate))
                            sql2 = sql2 & ",TxnDate"
                            sql3 = sql3 & ",@TxnDate"
                        End If
                        If _tempCharge.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _tempCharge.RefNumber)
                            sql2 = sql2 & ",RefNumber"
                            sql3 = sql3 & ",@RefNumber"
                        End If
                        If _tempCharge.ItemRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemRef_ListID", _tempCharge.ItemRef_ListID)
                            sql2 = sql2 & ",ItemRef_ListID"
                            sql3 = sql3 & ",@ItemRef_ListID"
                        End If
                        If _tempCharge.ItemRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemRef_FullName", _tempCharge.ItemRef_FullName)
                            sql2 = sql2 & ",ItemRef_FullName"
                            sql3 = sql3 & ",@ItemRef_FullName"
                        End If
                        If _tempCharge.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", _tempCharge.InvSiteRef_ListID)
                            sql2 = sql2 & ",InvSiteRef_ListID"
                            sql3 = sql3 & ",@InvSiteRef_ListID"
                        End If
                        If _tempCharge.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", _tempCharge.InvSiteRef_FullName)
                            sql2 = sql2 & ",InvSiteRef_FullName"
                            sql3 = sql3 & ",@InvSiteRef_FullName"
                        End If
                        If _tempCharge.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", _tempCharge.InvSiteLocRef_ListID)
                            sql2 = sql2 & ",InvSiteLocRef_ListID"
                            sql3 = sql3 & ",@InvSiteLocRef_ListID"
                        End If
                        If _tempCharge.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", _tempCharge.InvSiteLocRef_FullName)
                            sql2 = sql2 & ",InvSiteLocRef_FullName"
                            sql3 = sql3 & ",@InvSiteLocRef_FullName"
                        End If
                        If _tempCharge.Quantity <> "" Then
                            .Parameters.AddWithValue("@Quantity", Decimal.Parse(_tempCharge.Quantity, Globalization.CultureInfo.InvariantCulture))
                            sql2 = sql2 & ",Quantity"
                            sql3 = sql3 & ",@Quantity"
                        End If
                        If _tempCharge.UnitOfMeasure <> "" Then
                            .Parameters.AddWithValue("@UnitOfMeasure", _tempCharge.UnitOfMeasure)
                            sql2 = sql2 & ",UnitOfMeasure"
                            sql3 = sql3 & ",@UnitOfMeasure"
                        End If
                        If _tempCharge.OverrideUOMSetRef_ListID <> "" Then
                            .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", _tempCharge.OverrideUOMSetRef_ListID)
                            sql2 = sql2 & ",OverrideUOMSetRef_ListID"
                            sql3 = sql3 & ",@OverrideUOMSetRef_ListID"
                        End If
                        If _tempCharge.OverrideUOMSetRef_FullName <> "" Then
                            .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", _tempCharge.OverrideUOMSetRef_FullName)
                            sql2 = sql2 & ",OverrideUOMSetRef_FullName"
                            sql3 = sql3 & ",@OverrideUOMSetRef_FullName"
                        End If
                        If _tempCharge.Rate <> "" Then
                            .Parameters.AddWithValue("@Rate", Decimal.Parse(_tempCharge.Rate, Globalization.CultureInfo.InvariantCulture))
                            sql2 = sql2 & ",Rate"
                            sql3 = sql3 & ",@Rate"
                        End If
                        If _tempCharge.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Decimal.Parse(_tempCharge.Amount, Globalization.CultureInfo.InvariantCulture))
                            sql2 = sql2 & ",Amount"
                            sql3 = sql3 & ",@Amount"
                        End If
                        If _tempCharge.BalanceRemaining <> "" Then
                            .Parameters.AddWithValue("@BalanceRemaining", Decimal.Parse(_tempCharge.BalanceRemaining, Globalization.CultureInfo.InvariantCulture))
                            sql2 = sql2 & ",BalanceRemaining"
                            sql3 = sql3 & ",@BalanceRemaining"
                        End If
                        ' Same non-empty test as <> "".
                        If _tempCharge.Desc > "" Then
                            .Parameters.AddWithValue("@Description", _tempCharge.Desc)
                            sql2 = sql2 & ",Description"
                            sql3 = sql3 & ",@Description"
                        End If
                        If _tempCharge.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", _tempCharge.ARAccountRef_ListID)
                            sql2 = sql2 & ",ARAccountRef_ListID"
                            sql3 = sql3 & ",@ARAccountRef_ListID"
                        End If
                        If _tempCharge.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", _tempCharge.ARAccountRef_FullName)
                            sql2 = sql2 & ",ARAccountRef_FullName"
                            sql3 = sql3 & ",@ARAccountRef_FullName"
                        End If
                        If _tempCharge.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _tempCharge.ClassRef_ListID)
                            sql2 = sql2 & ",ClassRef_ListID"
                            sql3 = sql3 & ",@ClassRef_ListID"
                        End If
                        If _tempCharge.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _tempCharge.ClassRef_FullName)
                            sql2 = sql2 & ",ClassRef_FullName"
                            sql3 = sql3 & ",@ClassRef_FullName"
                        End If
                        If _tempCharge.BilledDate <> "" Then
                            .Parameters.AddWithValue("@BilledDate", DateTime.Parse(_tempCharge.BilledDate))
                            sql2 = sql2 & ",BilledDate"
                            sql3 = sql3 & ",@BilledDate"
                        End If
                        If _tempCharge.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", DateTime.Parse(_tempCharge.DueDate))
                            sql2 = sql2 & ",DueDate"
                            sql3 = sql3 & ",@DueDate"
                        End If
                        If _tempCharge.IsPaid <> "" Then
                            .Parameters.AddWithValue("@IsPaid", Boolean.Parse(_tempCharge.IsPaid))
                            sql2 = sql2 & ",IsPaid"
                            sql3 = sql3 & ",@IsPaid"
                        End If
                        If _tempCharge.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _tempCharge.ExternalGUID)
                            sql2 = sql2 & ",ExternalGUID"
                            sql3 = sql3 & ",@ExternalGUID"
                        End If
                        If _tempCharge.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _tempCharge.UserData)
                            sql2 = sql2 & ",UserData"
                            sql3 = sql3 & ",@UserData"
                        End If


                        sql = sql1 & sql2 & " ) VALUES ( " & sql3 & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' The failed command is disposed, and the error is logged with the row's TxnID.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & _tempCharge.TxnID & ". " & sql & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, _tempCharge.TxnID)
            End Try
        Next

        ' When gSupportSubTablesPopulate is off, existing linkedtxnret rows are left untouched.
        If gSupportSubTablesPopulate Then
            For Each _tempCharge As Charge In _chargeList
                If _tempCharge.linkedTxnList.Count > 0 Then
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    ' The charge's child rows are replaced as a set. A charge with no links only
                    ' has its existing child rows deleted.
                    DeleteChildRecordFromDB("linkedtxnret", _tempCharge.TxnID)

                    RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                    Dim counter As Int64 = 0
                    Dim totalCounter As Int64 = _tempCharge.linkedTxnList.Count
                    For Each _tempLinkedTxn As LinkedTxn In _tempCharge.linkedTxnList
                        Try
                            counter = counter + 1
                            RaiseEvent RecordEvent(counter, totalCounter)
                            sql2 = ""
                            sql3 = ""
                            sql1 = "INSERT INTO linkedtxnret ( "

                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()

                                If _tempLinkedTxn.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", _tempLinkedTxn.TxnID)
                                    sql2 = sql2 & "TxnID"
                                    sql3 = sql3 & "@TxnID"
                                End If
                                If _tempLinkedTxn.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", _tempLinkedTxn.TxnType)
                                    sql2 = sql2 & ",TxnType"
                                    sql3 = sql3 & ",@TxnType"
                                End If
                                If _tempLinkedTxn.TxnDate <> "" Then
                                    .Parameters.AddWithValue("@TxnDate", DateTime.Parse(_tempLinkedTxn.TxnDate))
                                    sql2 = sql2 & ",TxnDate"
                                    sql3 = sql3 & ",@TxnDate"
                                End If
                                If _tempLinkedTxn.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", _tempLinkedTxn.RefNumber)
                                    sql2 = sql2 & ",RefNumber"
                                    sql3 = sql3 & ",@RefNumber"
                                End If
                                If _tempLinkedTxn.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", _tempLinkedTxn.LinkType)
                                    sql2 = sql2 & ",LinkType"
                                    sql3 = sql3 & ",@LinkType"
                                End If
                                If _tempLinkedTxn.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Decimal.Parse(_tempLinkedTxn.Amount, Globalization.CultureInfo.InvariantCulture))
                                    sql2 = sql2 & ",Amount"
                                    sql3 = sql3 & ",@Amount"
                                End If
                                If _tempLinkedTxn.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _tempLinkedTxn.PARENT_IDKEY)
                                    sql2 = sql2 & ",PARENT_IDKEY"
                                    sql3 = sql3 & ",@PARENT_IDKEY"
                                End If
                                ' SeqNum is 1 or more for links built by WalkChargeRet.
                                If _tempLinkedTxn.SeqNum <> 0 Then
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(_tempLinkedTxn.SeqNum))
                                    sql2 = sql2 & ",SeqNum"
                                    sql3 = sql3 & ",@SeqNum"
                                End If

                                sql = sql1 & sql2 & " ) VALUES ( " & sql3 & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sql
                            End With
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Catch ex As Exception
                            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & _tempLinkedTxn.TxnID & ". " & sql & " " & ex.Message, gMyName)
                            NewError("LinkedTxn", "Populating MySQL server db", ex.Message, _tempLinkedTxn.TxnID)
                        End Try

                    Next
                Else
                    DeleteChildRecordFromDB("linkedtxnret", _tempCharge.TxnID)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Oracle writer. Placeholders use the colon prefix, and parameters are added as
    ''' OracleParameter objects named without it. OracleCommand binds by position unless BindByName
    ''' is set, which this code does not do. Each parameter is therefore added in the same order as
    ''' its placeholder, with TxnID last for the WHERE clause of the update.
    ''' </summary>
    Private Sub OraclePopulate(ByVal _chargeList As List(Of Charge))
        Dim sql As String = ""
        Dim sql1 As String = ""
        Dim sql2 As String = ""
        Dim sql3 As String = ""
        Dim recordCount As Object = 0
        For Each _tempCharge As Charge In _chargeList
            Try
                RaiseEvent StatusEvent("Sending to database: Charge")
                gRecordSent = gRecordSent + 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                'Check if the record is already inserted to the database
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' The lookup binds its single :TxnID parameter.
                    sql = "SELECT COUNT(*) FROM charge WHERE TxnID = :TxnID"
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(sql, oConnOracle)
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", If(_tempCharge.TxnID, "")))
                    recordCount = commandOracle.ExecuteScalar
                    commandOracle.Dispose()
                End If

                ' A positive count updates the found row; otherwise the charge is inserted.
                If recordCount > 0 Then
                    sql1 = "UPDATE charge Set "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        If _tempCharge.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", DateTime.Parse(_tempCharge.TimeCreated)))
                            sql1 = sql1 & "TimeCreated=:TimeCreated"
                        End If
                        If _tempCharge.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", DateTime.Parse(_tempCharge.TimeModified)))
                            sql1 = sql1 & ",TimeModified=:TimeModified"
                        End If
                        If _tempCharge.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", _tempCharge.EditSequence))
                            sql1 = sql1 & ",EditSequence=:EditSequence"
                        End If
                        If _tempCharge.TxnNumber <> "" Then
                            ' TxnNumber is passed as text here, where the other writers parse it
                            ' to Integer first; conversion is left to the provider.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnNumber", _tempCharge.TxnNumber))
                            sql1 = sql1 & ",TxnNumber=:TxnNumber"
                        End If
                        If _tempCharge.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_ListID", _tempCharge.CustomerRef_ListID))
                            sql1 = sql1 & ",CustomerRef_ListID=:CustomerRef_ListID"
                        End If
                        If _tempCharge.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_FullName", _tempCharge.CustomerRef_FullName))
                            sql1 = sql1 & ",CustomerRef_FullName=:CustomerRef_FullName"
                        End If
                        If _tempCharge.TxnDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", DateTime.Parse(_tempCharge.TxnDate)))
                            sql1 = sql1 & ",TxnDate=:TxnDate"
                        End If
                        If _tempCharge.RefNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", _tempCharge.RefNumber))
                            sql1 = sql1 & ",RefNumber=:RefNumber"
                        End If
                        If _tempCharge.ItemRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemRef_ListID", _tempCharge.ItemRef_ListID))
                            sql1 = sql1 & ",ItemRef_ListID=:ItemRef_ListID"
                        End If
                        If _tempCharge.ItemRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemRef_FullName", _tempCharge.ItemRef_FullName))
                            sql1 = sql1 & ",ItemRef_FullName=:ItemRef_FullName"
                        End If
                        If _tempCharge.InvSiteRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteRef_ListID", _tempCharge.InvSiteRef_ListID))
                            sql1 = sql1 & ",InvSiteRef_ListID=:InvSiteRef_ListID"
                        End If
                        If _tempCharge.InvSiteRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteRef_FullName", _tempCharge.InvSiteRef_FullName))
                            sql1 = sql1 & ",InvSiteRef_FullName=:InvSiteRef_FullName"
                        End If
                        If _tempCharge.InvSiteLocRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_ListID", _tempCharge.InvSiteLocRef_ListID))
                            sql1 = sql1 & ",InvSiteLocRef_ListID=:InvSiteLocRef_ListID"
                        End If
                        If _tempCharge.InvSiteLocRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_FullName", _tempCharge.InvSiteLocRef_FullName))
                            sql1 = sql1 & ",InvSiteLocRef_FullName=:InvSiteLocRef_FullName"
                        End If
                        If _tempCharge.Quantity <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Quantity", Decimal.Parse(_tempCharge.Quantity, Globalization.CultureInfo.InvariantCulture)))
                            sql1 = sql1 & ",Quantity=:Quantity"
                        End If
                        If _tempCharge.UnitOfMeasure <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UnitOfMeasure", _tempCharge.UnitOfMeasure))
                            sql1 = sql1 & ",UnitOfMeasure=:UnitOfMeasure"
                        End If
                        If _tempCharge.OverrideUOMSetRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OverrideUOMSetRef_ListID", _tempCharge.OverrideUOMSetRef_ListID))
                            sql1 = sql1 & ",OverrideUOMSetRef_ListID=:OverrideUOMSetRef_ListID"
                        End If
                        If _tempCharge.OverrideUOMSetRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OverrideUOMSetRef_FullName", _tempCharge.OverrideUOMSetRef_FullName))
                            sql1 = sql1 & ",OverrideUOMSetRef_FullName=:OverrideUOMSetRef_FullName"
                        End If
                        If _tempCharge.Rate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Rate", Decimal.Parse(_tempCharge.Rate, Globalization.CultureInfo.InvariantCulture)))
                            sql1 = sql1 & ",Rate=:Rate"
                        End If
                        If _tempCharge.Amount <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Decimal.Parse(_tempCharge.Amount, Globalization.CultureInfo.InvariantCulture)))
                            sql1 = sql1 & ",Amount=:Amount"
                        End If
                        If _tempCharge.BalanceRemaining <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BalanceRemaining", Decimal.Parse(_tempCharge.BalanceRemaining, Globalization.CultureInfo.InvariantCulture)))
                            sql1 = sql1 & ",BalanceRemaining=:BalanceRemaining"
                        End If
                        If _tempCharge.Desc <> "" Then
                            ' Stored in the Description column, as in the MySQL writer.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Description", _tempCharge.Desc))
                            sql1 = sql1 & ",Description=:Description"
                        End If
                        If _tempCharge.ARAccountRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ARAccountRef_ListID", _tempCharge.ARAccountRef_ListID))
                            sql1 = sql1 & ",ARAccountRef_ListID=:ARAccountRef_ListID"
                        End If
                        If _tempCharge.ARAccountRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ARAccountRef_FullName", _tempCharge.ARAccountRef_FullName))
                            sql1 = sql1 & ",ARAccountRef_FullName=:ARAccountRef_FullName"
                        End If
                        If _tempCharge.ClassRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_ListID", _tempCharge.ClassRef_ListID))
                            sql1 = sql1 & ",ClassRef_ListID=:ClassRef_ListID"
                        End If
                        If _tempCharge.ClassRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_FullName", _tempCharge.ClassRef_FullName))
                            sql1 = sql1 & ",ClassRef_FullName=:ClassRef_FullName"
                        End If
                        If _tempCharge.BilledDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BilledDate", DateTime.Parse(_tempCharge.BilledDate)))
                            sql1 = sql1 & ",BilledDate=:BilledDate"
                        End If
                        If _tempCharge.DueDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DueDate", DateTime.Parse(_tempCharge.DueDate)))
                            sql1 = sql1 & ",DueDate=:DueDate"
                        End If
                        If _tempCharge.IsPaid <> "" Then
                            ' IsPaid is passed as its text rather than run through Boolean.Parse.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsPaid", _tempCharge.IsPaid))
                            sql1 = sql1 & ",IsPaid=:IsPaid"
                        End If
                        If _tempCharge.ExternalGUID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", _tempCharge.ExternalGUID))
                            sql1 = sql1 & ",ExternalGUID=:ExternalGUID"
                        End If
                        ' LSData is cleared on each update and keeps the SET list from being
                        ' empty.
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", ""))
                        sql1 = sql1 & ",LSData=:LSData"
                        If _tempCharge.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", _tempCharge.UserData))
                            sql1 = sql1 & ",UserData=:UserData"
                        End If
                        ' TxnID goes last because the WHERE placeholder is last in the text and
                        ' parameters bind by position.
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", If(_tempCharge.TxnID, "")))
                        sql1 = sql1 & " WHERE TxnID=:TxnID"
                        ' Removes the comma left when TimeCreated is empty.
                        sql1 = sql1.Replace("UPDATE charge Set ,", "UPDATE charge Set ")

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sql1
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    ' not exist add to the database
                    sql2 = ""
                    sql3 = ""

                    sql1 = "INSERT INTO charge ( "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand()
                    With commandOracle
                        .Parameters.Clear()

                        ' Column and placeholder lists are built in step, with parameters added in
                        ' the same order.
                        If _tempCharge.TxnID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", _tempCharge.TxnID))
                            sql2 = sql2 & "TxnID"
                            sql3 = sql3 & ":TxnID"
                        End If
                        If _tempCharge.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", DateTime.Parse(_tempCharge.TimeCreated)))
                            sql2 = sql2 & ",TimeCreated"
                            sql3 = sql3 & ",:TimeCreated"
                        End If
                        If _tempCharge.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", DateTime.Parse(_tempCharge.TimeModified)))
                            sql2 = sql2 & ",TimeModified"
                            sql3 = sql3 & ",:TimeModified"
                        End If
                        If _tempCharge.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", _tempCharge.EditSequence))
                            sql2 = sql2 & ",EditSequence"
                            sql3 = sql3 & ",:EditSequence"
                        End If
                        If _tempCharge.TxnNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnNumber", _tempCharge.TxnNumber))
                            sql2 = sql2 & ",TxnNumber"
                            sql3 = sql3 & ",:TxnNumber"
                        End If
                        If _tempCharge.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_ListID", _tempCharge.CustomerRef_ListID))
                            sql2 = sql2 & ",CustomerRef_ListID"
                            sql3 = sql3 & ",:CustomerRef_ListID"
                        End If
                        If _tempCharge.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_FullName", _tempCharge.CustomerRef_FullName))
                            sql2 = sql2 & ",CustomerRef_FullName"
                            sql3 = sql3 & ",:CustomerRef_FullName"
                        End If
                        If _tempCharge.TxnDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", DateTime.Parse(_tempCharge.TxnDate)))
                            sql2 = sql2 & ",TxnDate"
                            sql3 = sql3 & ",:TxnDate"
                        End If
                        If _tempCharge.RefNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", _tempCharge.RefNumber))
                            sql2 = sql2 & ",RefNumber"
                            sql3 = sql3 & ",:RefNumber"
                        End If
                        If _tempCharge.ItemRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemRef_ListID", _tempCharge.ItemRef_ListID))
                            sql2 = sql2 & ",ItemRef_ListID"
                            sql3 = sql3 & ",:ItemRef_ListID"
                        End If
                        If _tempCharge.ItemRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ItemRef_FullName", _tempCharge.ItemRef_FullName))
                            sql2 = sql2 & ",ItemRef_FullName"
                            sql3 = sql3 & ",:ItemRef_FullName"
                        End If
                        If _tempCharge.InvSiteRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteRef_ListID", _tempCharge.InvSiteRef_ListID))
                            sql2 = sql2 & ",InvSiteRef_ListID"
                            sql3 = sql3 & ",:InvSiteRef_ListID"
                        End If
                        If _tempCharge.InvSiteRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteRef_FullName", _tempCharge.InvSiteRef_FullName))
                            sql2 = sql2 & ",InvSiteRef_FullName"
                            sql3 = sql3 & ",:InvSiteRef_FullName"
                        End If
                        If _tempCharge.InvSiteLocRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_ListID", _tempCharge.InvSiteLocRef_ListID))
                            sql2 = sql2 & ",InvSiteLocRef_ListID"
                            sql3 = sql3 & ",:InvSiteLocRef_ListID"
                        End If
                        If _tempCharge.InvSiteLocRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_FullName", _tempCharge.InvSiteLocRef_FullName))
                            sql2 = sql2 & ",InvSiteLocRef_FullName"
                            sql3 = sql3 & ",:InvSiteLocRef_FullName"
                        End If
                        If _tempCharge.Quantity <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Quantity", Decimal.Parse(_tempCharge.Quantity, Globalization.CultureInfo.InvariantCulture)))
                            sql2 = sql2 & ",Quantity"
                            sql3 = sql3 & ",:Quantity"
                        End If
                        If _tempCharge.UnitOfMeasure <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UnitOfMeasure", _tempCharge.UnitOfMeasure))
                            sql2 = sql2 & ",UnitOfMeasure"
                            sql3 = sql3 & ",:UnitOfMeasure"
                        End If
                        If _tempCharge.OverrideUOMSetRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OverrideUOMSetRef_ListID", _tempCharge.OverrideUOMSetRef_ListID))
                            sql2 = sql2 & ",OverrideUOMSetRef_ListID"
                            sql3 = sql3 & ",:OverrideUOMSetRef_ListID"
                        End If
                        If _tempCharge.OverrideUOMSetRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OverrideUOMSetRef_FullName", _tempCharge.OverrideUOMSetRef_FullName))
                            sql2 = sql2 & ",OverrideUOMSetRef_FullName"
                            sql3 = sql3 & ",:OverrideUOMSetRef_FullName"
                        End If
                        If _tempCharge.Rate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Rate", Decimal.Parse(_tempCharge.Rate, Globalization.CultureInfo.InvariantCulture)))
                            sql2 = sql2 & ",Rate"
                            sql3 = sql3 & ",:Rate"
                        End If
                        If _tempCharge.Amount <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Decimal.Parse(_tempCharge.Amount, Globalization.CultureInfo.InvariantCulture)))
                            sql2 = sql2 & ",Amount"
                            sql3 = sql3 & ",:Amount"
                        End If
                        If _tempCharge.BalanceRemaining <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BalanceRemaining", Decimal.Parse(_tempCharge.BalanceRemaining, Globalization.CultureInfo.InvariantCulture)))
                            sql2 = sql2 & ",BalanceRemaining"
                            sql3 = sql3 & ",:BalanceRemaining"
                        End If
                        ' Same non-empty test as <> "".
                        If _tempCharge.Desc > "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Description", _tempCharge.Desc))
                            sql2 = sql2 & ",Description"
                            sql3 = sql3 & ",:Description"
                        End If
                        If _tempCharge.ARAccountRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ARAccountRef_ListID", _tempCharge.ARAccountRef_ListID))
                            sql2 = sql2 & ",ARAccountRef_ListID"
                            sql3 = sql3 & ",:ARAccountRef_ListID"
                        End If
                        If _tempCharge.ARAccountRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ARAccountRef_FullName", _tempCharge.ARAccountRef_FullName))
                            sql2 = sql2 & ",ARAccountRef_FullName"
                            sql3 = sql3 & ",:ARAccountRef_FullName"
                        End If
                        If _tempCharge.ClassRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_ListID", _tempCharge.ClassRef_ListID))
                            sql2 = sql2 & ",ClassRef_ListID"
                            sql3 = sql3 & ",:ClassRef_ListID"
                        End If
                        If _tempCharge.ClassRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_FullName", _tempCharge.ClassRef_FullName))
                            sql2 = sql2 & ",ClassRef_FullName"
                            sql3 = sql3 & ",:ClassRef_FullName"
                        End If
                        If _tempCharge.BilledDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BilledDate", DateTime.Parse(_tempCharge.BilledDate)))
                            sql2 = sql2 & ",BilledDate"
                            sql3 = sql3 & ",:BilledDate"
                        End If
                        If _tempCharge.DueDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DueDate", DateTime.Parse(_tempCharge.DueDate)))
                            sql2 = sql2 & ",DueDate"
                            sql3 = sql3 & ",:DueDate"
                        End If
                        If _tempCharge.IsPaid <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsPaid", _tempCharge.IsPaid))
                            sql2 = sql2 & ",IsPaid"
                            sql3 = sql3 & ",:IsPaid"
                        End If
                        If _tempCharge.ExternalGUID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", _tempCharge.ExternalGUID))
                            sql2 = sql2 & ",ExternalGUID"
                            sql3 = sql3 & ",:ExternalGUID"
                        End If
                        If _tempCharge.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", _tempCharge.UserData))
                            sql2 = sql2 & ",UserData"
                            sql3 = sql3 & ",:UserData"
                        End If

                        sql = sql1 & sql2 & " ) VALUES ( " & sql3 & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' The failed command is disposed, and the error is logged with the row's TxnID.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & _tempCharge.TxnID & ". " & sql & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, _tempCharge.TxnID)
            End Try

        Next

        ' Links are replaced per charge: delete, then insert, in the same order as the other
        ' writers.
        If gSupportSubTablesPopulate Then
            For Each _tempCharge As Charge In _chargeList
                If _tempCharge.linkedTxnList.Count > 0 Then
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    DeleteChildRecordFromDB("linkedtxnret", _tempCharge.TxnID)

                    RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                    Dim counter As Int64 = 0
                    Dim totalCounter As Int64 = _tempCharge.linkedTxnList.Count
                    For Each _tempLinkedTxn As LinkedTxn In _tempCharge.linkedTxnList
                        Try
                            counter = counter + 1
                            RaiseEvent RecordEvent(counter, totalCounter)
                            sql2 = ""
                            sql3 = ""
                            sql1 = "INSERT INTO linkedtxnret ( "

                            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                            With commandOracle
                                .Parameters.Clear()

                                If _tempLinkedTxn.TxnID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", _tempLinkedTxn.TxnID))
                                    sql2 = sql2 & "TxnID"
                                    sql3 = sql3 & ":TxnID"
                                End If
                                If _tempLinkedTxn.TxnType <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnType", _tempLinkedTxn.TxnType))
                                    sql2 = sql2 & ",TxnType"
                                    sql3 = sql3 & ",:TxnType"
                                End If
                                If _tempLinkedTxn.TxnDate <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", DateTime.Parse(_tempLinkedTxn.TxnDate)))
                                    sql2 = sql2 & ",TxnDate"
                                    sql3 = sql3 & ",:TxnDate"
                                End If
                                If _tempLinkedTxn.RefNumber <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", _tempLinkedTxn.RefNumber))
                                    sql2 = sql2 & ",RefNumber"
                                    sql3 = sql3 & ",:RefNumber"
                                End If
                                If _tempLinkedTxn.LinkType <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LinkType", _tempLinkedTxn.LinkType))
                                    sql2 = sql2 & ",LinkType"
                                    sql3 = sql3 & ",:LinkType"
                                End If
                                If _tempLinkedTxn.Amount <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Decimal.Parse(_tempLinkedTxn.Amount, Globalization.CultureInfo.InvariantCulture)))
                                    sql2 = sql2 & ",Amount"
                                    sql3 = sql3 & ",:Amount"
                                End If
                                If _tempLinkedTxn.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", _tempLinkedTxn.PARENT_IDKEY))
                                    sql2 = sql2 & ",PARENT_IDKEY"
                                    sql3 = sql3 & ",:PARENT_IDKEY"
                                End If
                                If _tempLinkedTxn.SeqNum <> 0 Then
                                    ' SeqNum is passed as a number, without the Integer.Parse step
                                    ' of the other writers.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", _tempLinkedTxn.SeqNum))
                                    sql2 = sql2 & ",SeqNum"
                                    sql3 = sql3 & ",:SeqNum"
                                End If

                                sql = sql1 & sql2 & " ) VALUES ( " & sql3 & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sql
                            End With
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Catch ex As Exception
                            If commandOracle IsNot Nothing Then commandOracle.Dispose()
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & _tempLinkedTxn.TxnID & ". " & sql & " " & ex.Message, gMyName)
                            NewError("LinkedTxn", "Populating Oracle  db", ex.Message, _tempLinkedTxn.TxnID)
                        End Try

                    Next
                Else
                    DeleteChildRecordFromDB("linkedtxnret", _tempCharge.TxnID)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Parses a QuickBooks reply into Charge objects appended to _chargeList. The reply comes from
    ''' _Response, or from gResponse when _Response is empty. _AddRs picks ChargeAddRs and takes
    ''' precedence over _ModRs, which picks ChargeModRs; with neither set, the parser looks for
    ''' ChargeQueryRs. Errors are logged and recorded, and the list keeps whatever was added before
    ''' the error.
    ''' </summary>
    Private Sub WalkChargeQueryRs(ByVal _chargeList As List(Of Charge), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        Try
            If gCancel Then
                Exit Sub
            End If

            Dim x As New XmlDocument
            If _Response <> "" Then
                x.LoadXml(_Response)
            Else
                x.LoadXml(gResponse)
            End If
            Dim nodeList As XmlNodeList

            If _AddRs Then
                nodeList = x.GetElementsByTagName("ChargeAddRs")
            ElseIf _ModRs Then
                nodeList = x.GetElementsByTagName("ChargeModRs")
            Else
                nodeList = x.GetElementsByTagName("ChargeQueryRs")
            End If

            If nodeList.Count > 0 Then
                ' Only the first matching response element is taken, and it is kept in
                ' gResponseNode.
                gResponseNode = nodeList.Item(0)
                ' The test reads the global gStatusCode as it stands, not a status inside this
                ' reply. A non-numeric value throws and ends the parse in the catch.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' The path starts with //, so it selects every ChargeRet element in the whole
                    ' document, not only those under gResponseNode.
                    Dim ChargeRetList As XmlNodeList = gResponseNode.SelectNodes("//ChargeRet")
                    Dim i As Integer = 0
                    For i = 0 To ChargeRetList.Count - 1
                        ' Cancellation stops between records, and the charges already parsed stay
                        ' in the list.
                        If gCancel Then
                            Exit Sub
                        End If

                        Dim ChargeRet As XmlNode = ChargeRetList.Item(i)
                        WalkChargeRet(ChargeRet, _chargeList)
                    Next
                End If
            End If
        Catch ex As Exception
            ' Errors are recorded under the label WalkItemOtherChargeQueryRs; that is the text to
            ' search for in the error records.
            glog.LogEntry(gError, "Error Parsing Charge Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkItemOtherChargeQueryRs", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds one Charge from a ChargeRet element and appends it to _chargeList. Each field is set
    ''' only when its element exists; absent ones keep the Charge's defaults, which the writers'
    ''' &lt;&gt; "" tests skip whether they are Nothing or empty. Reference elements such as
    ''' CustomerRef are read through their ListID and FullName children. An exception drops this
    ''' charge entirely, since the append is the last step.
    ''' </summary>
    Private Sub WalkChargeRet(ByVal ChargeRet As XmlNode, ByVal _chargeList As List(Of Charge))
        Try
            If gCancel Then
                Exit Sub
            End If

            If ChargeRet Is Nothing Then
                Exit Sub
            End If

            Dim _tempCharge As New Charge()

            With _tempCharge
                ' Relative paths starting with ./ read only the direct children of this ChargeRet.
                If Not ChargeRet.SelectSingleNode("./TxnID") Is Nothing Then .TxnID = ChargeRet.SelectSingleNode("./TxnID").InnerText
                If Not ChargeRet.SelectSingleNode("./TimeCreated") Is Nothing Then .TimeCreated = ChargeRet.SelectSingleNode("./TimeCreated").InnerText
                If Not ChargeRet.SelectSingleNode("./TimeModified") Is Nothing Then .TimeModified = ChargeRet.SelectSingleNode("./TimeModified").InnerText
                If Not ChargeRet.SelectSingleNode("./EditSequence") Is Nothing Then .EditSequence = ChargeRet.SelectSingleNode("./EditSequence").InnerText
                If Not ChargeRet.SelectSingleNode("./TxnNumber") Is Nothing Then .TxnNumber = ChargeRet.SelectSingleNode("./TxnNumber").InnerText

                If Not ChargeRet.SelectSingleNode("./CustomerRef") Is Nothing Then
                    If Not ChargeRet.SelectSingleNode("./CustomerRef/ListID") Is Nothing Then _tempCharge.CustomerRef_ListID = ChargeRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                    If Not ChargeRet.SelectSingleNode("./CustomerRef/FullName") Is Nothing Then _tempCharge.CustomerRef_FullName = ChargeRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                End If
                If Not ChargeRet.SelectSingleNode("./TxnDate") Is Nothing Then .TxnDate = ChargeRet.SelectSingleNode("./TxnDate").InnerText
                If Not ChargeRet.SelectSingleNode("./RefNumber") Is Nothing Then .RefNumber = ChargeRet.SelectSingleNode("./RefNumber").InnerText

                If Not ChargeRet.SelectSingleNode("./ItemRef") Is Nothing Then
                    If Not ChargeRet.SelectSingleNode("./ItemRef/ListID") Is Nothing Then _tempCharge.ItemRef_ListID = ChargeRet.SelectSingleNode("./ItemRef/ListID").InnerText
                    If Not ChargeRet.SelectSingleNode("./ItemRef/FullName") Is Nothing Then _tempCharge.ItemRef_FullName = ChargeRet.SelectSingleNode("./ItemRef/FullName").InnerText
                End If
                ' InventorySiteRef and InventorySiteLocationRef map to the shorter InvSite and
                ' InvSiteLoc fields.
                If Not ChargeRet.SelectSingleNode("./InventorySiteRef") Is Nothing Then
                    If Not ChargeRet.SelectSingleNode("./InventorySiteRef/ListID") Is Nothing Then _tempCharge.InvSiteRef_ListID = ChargeRet.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                    If Not ChargeRet.SelectSingleNode("./InventorySiteRef/FullName") Is Nothing Then _tempCharge.InvSiteRef_FullName = ChargeRet.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                End If
                If Not ChargeRet.SelectSingleNode("./InventorySiteLocationRef") Is Nothing Then
                    If Not ChargeRet.SelectSingleNode("./InventorySiteLocationRef/ListID") Is Nothing Then _tempCharge.InvSiteLocRef_ListID = ChargeRet.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                    If Not ChargeRet.SelectSingleNode("./InventorySiteLocationRef/FullName") Is Nothing Then _tempCharge.InvSiteLocRef_FullName = ChargeRet.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                End If
                If Not ChargeRet.SelectSingleNode("./Quantity") Is Nothing Then .Quantity = ChargeRet.SelectSingleNode("./Quantity").InnerText
                If Not ChargeRet.SelectSingleNode("./UnitOfMeasure") Is Nothing Then .UnitOfMeasure = ChargeRet.SelectSingleNode("./UnitOfMeasure").InnerText
                If Not ChargeRet.SelectSingleNode("./OverrideUOMSetRef") Is Nothing Then
                    If Not ChargeRet.SelectSingleNode("./OverrideUOMSetRef/ListID") Is Nothing Then _tempCharge.OverrideUOMSetRef_ListID = ChargeRet.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                    If Not ChargeRet.SelectSingleNode("./OverrideUOMSetRef/FullName") Is Nothing Then _tempCharge.OverrideUOMSetRef_FullName = ChargeRet.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                End If
                If Not ChargeRet.SelectSingleNode("./Rate") Is Nothing Then .Rate = ChargeRet.SelectSingleNode("./Rate").InnerText
                If Not ChargeRet.SelectSingleNode("./Amount") Is Nothing Then .Amount = ChargeRet.SelectSingleNode("./Amount").InnerText
                If Not ChargeRet.SelectSingleNode("./BalanceRemaining") Is Nothing Then .BalanceRemaining = ChargeRet.SelectSingleNode("./BalanceRemaining").InnerText
                If Not ChargeRet.SelectSingleNode("./Desc") Is Nothing Then .Desc = ChargeRet.SelectSingleNode("./Desc").InnerText
                If Not ChargeRet.SelectSingleNode("./ARAccountRef") Is Nothing Then
                    If Not ChargeRet.SelectSingleNode("./ARAccountRef/ListID") Is Nothing Then _tempCharge.ARAccountRef_ListID = ChargeRet.SelectSingleNode("./ARAccountRef/ListID").InnerText
                    If Not ChargeRet.SelectSingleNode("./ARAccountRef/FullName") Is Nothing Then _tempCharge.ARAccountRef_FullName = ChargeRet.SelectSingleNode("./ARAccountRef/FullName").InnerText
                End If
                If Not ChargeRet.SelectSingleNode("./ClassRef") Is Nothing Then
                    If Not ChargeRet.SelectSingleNode("./ClassRef/ListID") Is Nothing Then _tempCharge.ClassRef_ListID = ChargeRet.SelectSingleNode("./ClassRef/ListID").InnerText
                    If Not ChargeRet.SelectSingleNode("./ClassRef/FullName") Is Nothing Then _tempCharge.ClassRef_FullName = ChargeRet.SelectSingleNode("./ClassRef/FullName").InnerText
                End If
                If Not ChargeRet.SelectSingleNode("./BilledDate") Is Nothing Then .BilledDate = ChargeRet.SelectSingleNode("./BilledDate").InnerText
                If Not ChargeRet.SelectSingleNode("./DueDate") Is Nothing Then .DueDate = ChargeRet.SelectSingleNode("./DueDate").InnerText
                If Not ChargeRet.SelectSingleNode("./IsPaid") Is Nothing Then .IsPaid = ChargeRet.SelectSingleNode("./IsPaid").InnerText
                If Not ChargeRet.SelectSingleNode("./ExternalGUID") Is Nothing Then .ExternalGUID = ChargeRet.SelectSingleNode("./ExternalGUID").InnerText

                ' Each LinkedTxn child becomes a LinkedTxn with its parent key and position. A
                ' charge with none keeps its linkedTxnList as it was, and the writers then delete
                ' its child rows.
                Dim invLinkedTxnList As XmlNodeList = ChargeRet.SelectNodes("./LinkedTxn")

                If (Not invLinkedTxnList Is Nothing) Then
                    'Add reference to parent
                    Dim _tempLinkedTxn As New LinkedTxn
                    Dim j As Integer = 0
                    For j = 0 To invLinkedTxnList.Count - 1
                        _tempLinkedTxn = New LinkedTxn
                        ' Each node is one LinkedTxn element of this charge.
                        Dim SalesReceiptLineRetNode As XmlNode = invLinkedTxnList.Item(j)
                        With _tempLinkedTxn
                            If Not SalesReceiptLineRetNode.SelectSingleNode("./TxnID") Is Nothing Then .TxnID = SalesReceiptLineRetNode.SelectSingleNode("./TxnID").InnerText
                            If Not SalesReceiptLineRetNode.SelectSingleNode("./TxnType") Is Nothing Then .TxnType = SalesReceiptLineRetNode.SelectSingleNode("./TxnType").InnerText
                            If Not SalesReceiptLineRetNode.SelectSingleNode("./TxnDate") Is Nothing Then .TxnDate = SalesReceiptLineRetNode.SelectSingleNode("./TxnDate").InnerText
                            If Not SalesReceiptLineRetNode.SelectSingleNode("./RefNumber") Is Nothing Then .RefNumber = SalesReceiptLineRetNode.SelectSingleNode("./RefNumber").InnerText
                            If Not SalesReceiptLineRetNode.SelectSingleNode("./LinkType") Is Nothing Then .LinkType = SalesReceiptLineRetNode.SelectSingleNode("./LinkType").InnerText
                            If Not SalesReceiptLineRetNode.SelectSingleNode("./Amount") Is Nothing Then .Amount = SalesReceiptLineRetNode.SelectSingleNode("./Amount").InnerText
                        End With
                        ' Outside the inner With, .TxnID refers to the charge. Each link's
                        ' PARENT_IDKEY is therefore the charge's TxnID, parsed earlier from
                        ' ./TxnID.
                        _tempLinkedTxn.PARENT_IDKEY = .TxnID
                        ' Positions are 1-based: the first link gets SeqNum 1, the second 2.
                        _tempLinkedTxn.SeqNum = j + 1
                        .linkedTxnList.Add(_tempLinkedTxn)
                    Next
                End If
            End With
            ' The charge is appended only after every field and link has been read without an
            ' exception.
            _chargeList.Add(_tempCharge)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gMyName)
            ' Recorded under the label WalkItemOtherChargeRet.
            NewError(TableNameQB, "WalkItemOtherChargeRet", ex.Message, "")
        End Try
    End Sub

End Class
