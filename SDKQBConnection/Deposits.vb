Imports Enumerations

''' <summary>
''' An instance keeps only its working lists, the two hand-off queues, a page counter and the
''' refresh flag. Replies, status codes, counters, connections, commands and the cancel flag are
''' globals shared with the rest of the program. Each step reads what the previous call left in
''' those globals, so the methods keep a fixed order: send a request, read its status, walk the
''' reply, then write. Changing that order means some step reads a stale reply or status.
''' </summary>
Public Class Deposits
#Region "Public Variables"
    ''' <summary>
    ''' Current batch of parsed deposits passed to SendResponseToDatabase. Populate, both paged
    ''' loaders, RefreshFromQB, AddRecords and ModRecords each assign a new list before filling it,
    ''' so after any call it holds only the most recent page or reply. AddRecords and ModRecords
    ''' read element 0 of it as the single record QuickBooks has just returned.
    ''' </summary>
    Public depositList As List(Of Deposit) = New List(Of Deposit)
    ''' <summary>
    ''' Deposits loaded from the database by UpdateQB. Rows flagged for update are appended first,
    ''' then rows flagged for add, then rows flagged for delete, and they are sent to QuickBooks in
    ''' that order. Each entry later receives its depositlineret and cashbackinforet rows, so the
    ''' child lists are filled before any request is built. UpdateQB assigns a new list at the start
    ''' of every run.
    ''' </summary>
    Public depositListToUpd As List(Of Deposit) = New List(Of Deposit)
    ''' <summary>
    ''' Table name used on the QuickBooks side: it is passed to the count, request and trace helpers
    ''' and is recorded as the table in every NewError entry this class writes.
    ''' </summary>
    Public Const TableNameQB As String = "Deposit"
    ''' <summary>
    ''' Table name passed to the database helpers that create or empty the table, read flagged rows,
    ''' delete rows and run the append start and end queries. The SQL built inside the four writers
    ''' names the deposit table directly, so this constant does not reach those statements.
    ''' </summary>
    Public Const TableNameDB As String = "deposit"
    Public Const EnumTableName As qbTableName = qbTableName.Deposit
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = False
    ' Set while RefreshFromQB writes rows, so the TxnID lookup runs even in append mode.
    Private mRefreshing As Boolean = False
#End Region
#Region "Multi-threading variables."

    ''' <summary>
    ''' Number of records QuickBooks has returned so far in a paged load, summed from each reply's
    ''' returned count. PopulateBlock updates it on the calling thread; in the multi-threaded load
    ''' the worker writes it and the calling thread reads it to tell a worker that read everything
    ''' from one that ended early. Example: pages of 1000, 1000 and 500 bring it to 1000, 2000 and
    ''' then 2500.
    ''' </summary>
    Private mRecordCount As Integer = 0

#End Region

#Region "Events"
    ''' <summary>
    ''' Free-text progress message. During the multi-threaded load GetRecordsFromQb raises it on the
    ''' worker thread, so a handler can run on either the worker thread or the caller's thread.
    ''' </summary>
    Public Event StatusEvent(ByVal _Status As String)
    ''' <summary>
    ''' Progress as a sent count and a total. The writers report gRecordSent against gtotalRecord
    ''' for parent rows and a per-parent counter against that parent's child count for child rows;
    ''' DeleteRecords, AddRecords and ModRecords report their running success counts against the
    ''' counts UpdateQB reads from gTableList.
    ''' </summary>
    Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Raised on the calling thread when a step sees gCancel, just before that step returns False
    ''' or exits. The worker in GetRecordsFromQb only exits on cancel; the loop in
    ''' PopulateBlockMultiThreat raises the event for it.
    ''' </summary>
    Public Event CancelEvent()
#End Region

#Region "Private Variables"

#Region "Multi-threading variables."

    ''' <summary>
    ''' Raw XML replies fetched by the worker thread. GetRecordsFromQb enqueues each reply and then
    ''' peeks it for the trace and dequeues it for parsing straight away, so the queue is empty
    ''' again before the next fetch and only the worker touches it.
    ''' </summary>
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Parsed pages waiting to be written, one List(Of Deposit) per QuickBooks reply. The worker
    ''' enqueues and the calling thread dequeues, both inside SyncLock on this queue object. Count
    ''' is read without the lock, both by the caller's polling loop and by the worker's throttle.
    ''' </summary>
    Private mDepositParsedQueue As New Queue(Of List(Of Deposit))

#End Region
#End Region

#Region "Generic Functions"
    '////////////////////////////////////////////////////////////
    '//Generic Functions.
    '//These shouldn't have to change from one object to the next
    '//unless special processing is needed.
    '/////////////////////////////////////////////////////////////
    Public Function Populate() As Boolean
        ' Full load of the deposit table. It asks QuickBooks for the record count first; a count
        ' above gTask.AmountRecordsPerQuery goes to one of the paged loaders, otherwise one
        ' request fetches everything, the table is emptied or recreated in "del" mode, and the
        ' parsed records are written after AppendStartQuery and before AppendEndQuery. True means
        ' the whole batch was written and the end query ran. Cancel, an empty reply, a non-zero
        ' status code, a missing connection or an exception all give False.
        Try
            glog.LogEntry(gInfo, "Populating Deposit Table.", gMyName)

            RaiseEvent StatusEvent("Populating Deposit Table.")
            ' gRecordSent counts parent rows as the writers attempt them and drives their
            ' RecordEvent progress, so it starts at zero for each load.
            gRecordSent = 0

            ' A new list per call, so records parsed by an earlier load on this instance are never
            ' written again.
            depositList = New List(Of Deposit)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            'This will allow to kick out of the populate if we are waiting for the request to be finished and 
            'the user wants to cancel.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The count this call yields is read from gRetCount straight after, as a string.
            GetRecordCount(TableNameQB, qbTableName.Deposit)

            ' A count of "0" runs neither branch: control drops to the message checks after the
            ' outer If, which log a warning when gStatusMessage is the no-match message and an
            ' error otherwise. Populate returns False in both cases without touching the database.
            If gRetCount = "0" Then

            Else
                ' TryParse fills gtotalRecord as a side effect, and AndAlso keeps the page-size
                ' comparison from running after a failed parse. Example: with 1000 records per
                ' query a count of "2500" goes to a paged loader and its result is returned, while
                ' "800" or a non-numeric count falls through to the single request below.
                ' gPopulateMultiThreading picks between the worker-thread loader and the
                ' sequential one.
                If Integer.TryParse(gRetCount, gtotalRecord) AndAlso gtotalRecord > gTask.AmountRecordsPerQuery Then
                    If gPopulateMultiThreading Then
                        Return PopulateBlockMultiThreat()
                    Else
                        Return PopulateBlock()
                    End If
                End If
                RaiseEvent StatusEvent("Querying QuickBooks")
                'This will allow to kick out of the populate if we are waiting for the request to be finished and 
                'the user wants to cancel.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' One request for all deposits; its reply lands in gResponse and any failure text
                ' in gStatusMessage.
                SendRequestToQB(TableNameQB, qbTableName.Deposit)

                RaiseEvent StatusEvent("QuickBooks Queried")
                'This will allow to kick out of the populate if we are waiting for the request to be finished and 
                'the user wants to cancel.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' An empty reply leaves nothing to parse, so the load stops here with the status
                ' message logged and no database work done.
                If gResponse = "" Then
                    glog.LogEntry(gError, "Deposit: " & gStatusMessage, gMyName)
                    Return False
                End If

                ' Reads the reply's status attributes into gStatusCode and gStatusMessage. Only
                ' code "0" goes on to parse and write; every other code reaches the message checks
                ' after this If.
                GetAttributes(TableNameQB)

                If gStatusCode = "0" Then

                    TracePopulateSave(TableNameQB)

                    ' With no response argument WalkDepositQueryRs parses gResponse, the reply
                    ' just checked. It appends to depositList and logs its own parse errors, so a
                    ' reply that fails to parse leaves the list short or empty instead of throwing
                    ' here.
                    WalkDepositQueryRs(depositList)

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' The connection is opened only after QuickBooks answered with status 0, so a
                    ' failed query never touches the database. A missing connection raises
                    ' CancelEvent, the same event a user cancel raises.
                    If Not OpenDatabaseConnection Then
                        glog.LogEntry(gError, "Error Populating Deposit Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    AppendStartQuery(TableNameDB)

                    ' "del" mode replaces the table contents: with gCreateTablesFromScratch the
                    ' table is created again through gDatabaseDLL, otherwise its rows are deleted.
                    ' Any other gAppendData value keeps the existing rows, and the writers then
                    ' update or insert record by record. Here AppendStartQuery has already run
                    ' before this step.
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                        DeleteRecordFromDB(TableNameDB)
                    End If

                    ' Progress totals use the number of records actually parsed, not the count
                    ' QuickBooks reported, so the last RecordEvent from the parent pass reads sent
                    ' equal to total.
                    gtotalRecord = depositList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(depositList)

                    ' A cancel during writing leaves the rows already written in place and skips
                    ' AppendEndQuery; the writer that saw the cancel has already raised
                    ' CancelEvent.
                    If gCancel Then Return False
                    ' AppendEndQuery runs only when the single batch was written through to the
                    ' end; it pairs with the AppendStartQuery above.
                    AppendEndQuery(TableNameDB)

                    Return True
                End If
            End If

            'Error Report

            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                'This error is normal if there are no records in the table.
                glog.LogEntry(gWarning, "Deposit is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                ' The exact text QuickBooks gives when a query matches nothing is logged as a
                ' warning, since an empty table or an unsupported table is an expected outcome;
                ' the result is still False.
                Return False
            End If

            'There was an error
            glog.LogEntry(gError, "Error Populating  Deposit   Table. " & gStatusMessage, gMyName)
            Return False


        Catch ex As Exception
            ' Any exception that escapes the steps above, such as one from the database helpers,
            ' is logged, recorded with NewError under the Populating step, and the load returns
            ' False.
            glog.LogEntry(gError, "Error Populating Deposit  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Populating", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Paged load on two threads: GetRecordsFromQb fetches and parses pages on a worker while this
    ''' thread opens the database, waits for the first parsed page, handles "del" mode, then
    ''' dequeues pages and writes them. The loop ends when tempTotalRecord, lowered by one page size
    ''' per written page, reaches zero or below, or when the worker has ended with every record read
    ''' and nothing queued. Declared without a return type, so it returns an Object holding a
    ''' Boolean, which Populate's Return converts. Cancel aborts the worker and returns False; a
    ''' worker that ends early gives False without AppendEndQuery.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        Dim SQL As String = ""
        ' Countdown of records still to write, copied from the gtotalRecord that Populate parsed
        ' before the worker starts; the worker later overwrites gtotalRecord but not this copy.
        Dim tempTotalRecord As Integer = 0
        tempTotalRecord = gtotalRecord
        ' Held outside the Try so the Catch can abort the worker if it was started before the
        ' exception.
        Dim XmlThread As Threading.Thread = Nothing
        Try

            ' New queues for every run, so pages or replies left behind by an aborted earlier run
            ' are never written into this load.
            mResponseQueue = New Queue(Of String)
            mDepositParsedQueue = New Queue(Of List(Of Deposit))

            ' The worker adds each page's returned count to mRecordCount and the loop below
            ' compares it with gtotalRecord, so it must be zero before the worker starts.
            mRecordCount = 0

            depositList = New List(Of Deposit)

            RaiseEvent StatusEvent("Querying QuickBooks")
            'This will allow to kick out of the populate if we are waiting for the request to be finished and 
            'the user wants to cancel.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The worker starts before the table is cleared. It may queue pages early, but
            ' nothing reaches the database until the loop below dequeues them.
            XmlThread = New Threading.Thread(AddressOf GetRecordsFromQb)
            ' From here on the calling thread sends no QuickBooks requests itself; it opens the
            ' database, waits for the first page and writes pages as the worker produces them,
            ' while the worker uses the QuickBooks globals.
            XmlThread.Start()

            If Not OpenDatabaseConnection() Then
                ' Without a connection nothing can be written, so the worker is aborted before
                ' returning instead of being left to fetch pages that would never be read.
                XmlThread.Abort()
                glog.LogEntry(gError, "Error Populating Deposit Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The table is cleared only once the worker has parsed its first page.
            If Not FirstBlockParsed(XmlThread, Function() mDepositParsedQueue.Count, TableNameQB) Then
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If

            'Add the database saving here
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                DeleteRecordFromDB(TableNameDB)
            End If

            ' AppendStartQuery runs after the "del" step and before the first page is written;
            ' AppendEndQuery runs only on the normal exit after the loop.
            AppendStartQuery(TableNameDB)

            'Looping to check when the records can be saved to the database.
            Do
                'Check before looping.
                If gCancel = True Then
                    'Make sure we stop the thread when cancel is clicked.
                    XmlThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' While nothing is parsed yet, the loop waits briefly and goes back to the cancel
                ' check. Once the worker has ended with nothing left to write, the loop ends; a
                ' worker that failed before reading every record ends the load without the end
                ' query.
                If mDepositParsedQueue.Count = 0 Then
                    ' Count is read again after IsAlive: a worker that enqueues its last page and
                    ' ends between the two reads is seen as having work left, so that page is
                    ' written on the next pass instead of being lost.
                    If Not XmlThread.IsAlive AndAlso mDepositParsedQueue.Count = 0 Then
                        ' Worked case: the worker set gtotalRecord to 2500. If mRecordCount
                        ' reached 2500 the load is complete and goes on to AppendEndQuery; if the
                        ' worker stopped at 2000 after an error or an empty reply, the rows
                        ' already written stay and the load returns False.
                        If mRecordCount >= gtotalRecord Then Exit Do
                        glog.LogEntry(gError, "Populate Block MultiThreat Deposit  Table. Worker stopped before all records were read.", gMyName)
                        Return False
                    End If
                    ' The 10 ms wait keeps the poll from spinning. tempTotalRecord is unchanged on
                    ' this path, so the loop test cannot end the loop while the queue is empty.
                    Threading.Thread.Sleep(10)
                    Continue Do
                End If

                RaiseEvent StatusEvent("Sending records to database")
                'This will allow to kick out of the populate if we are waiting for the request to be finished and 
                'the user wants to cancel.
                If gCancel = True Then
                    'Make sure we stop the thread when cancel is clicked.
                    XmlThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The countdown drops by one full page per dequeued page, even when the last page
                ' is shorter. Example: 2500 records at 1000 per query give 1500, 500 and then
                ' -500, so the Loop Until test ends the loop after the third page is written.
                tempTotalRecord = tempTotalRecord - gTask.AmountRecordsPerQuery
                ' Dequeue runs under the same lock the worker holds for Enqueue, so a page is
                ' never taken while it is being added.
                SyncLock mDepositParsedQueue
                    depositList = mDepositParsedQueue.Dequeue
                End SyncLock
                ' gRecordSent keeps counting across pages, so RecordEvent shows progress over the
                ' whole load. The worker sets gtotalRecord to returned plus remaining before it
                ' enqueues its first page, so that figure is the progress total here.
                SendResponseToDatabase(depositList)
                ' depositList gets a new empty list so it no longer refers to the page just
                ' written.
                depositList = New List(Of Deposit)

            Loop Until tempTotalRecord <= 0

            ' A cancel raised while the last page was being written is seen here and skips
            ' AppendEndQuery.
            If gCancel Then Return False
            AppendEndQuery(TableNameDB)
            Return True

        Catch ex As Exception
            ' The worker may still be running when an exception arrives here, so it is aborted
            ' before the error is logged.
            If XmlThread IsNot Nothing Then
                XmlThread.Abort()
            End If
            glog.LogEntry(gError, "Populate Block MultiThreat Deposit  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "")
            TraceErrorSave(TableNameQB)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Worker-thread body for PopulateBlockMultiThreat. The first GetRecordAndDataStart call, with
    ''' True, opens a QuickBooks iterator; each later call passes False and gIteratorID to fetch the
    ''' next page. Each reply is traced, parsed into a new list and enqueued under the queue lock,
    ''' and mRecordCount grows by the page's returned count until it reaches gtotalRecord. Reading
    ''' gResponse, gRetCount and gIteratorRemainingCount right after each call relies on no other
    ''' thread sending QuickBooks requests in between. Errors end the thread and are recorded unless
    ''' they come from an abort or a cancel.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim depositListMultiThread As List(Of Deposit) = New List(Of Deposit)
        Try


            ' True starts the iterator; the reply, the returned count and the remaining count are
            ' read from globals straight after.
            GetRecordAndDataStart(TableNameQB, qbTableName.Deposit, True)
            ' An empty first reply ends the worker with nothing queued and mRecordCount still 0,
            ' which the caller sees as a worker that ended without a page.
            If gResponse = "" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb Deposit  Table. " & gStatusMessage, gMyName)
                Exit Sub
            End If

            ' The reply passes through mResponseQueue: Peek gives it to the trace and Dequeue
            ' gives it to the parser, so the queue is empty again before the next fetch.
            mResponseQueue.Enqueue(gResponse)

            'The variable is use to keep track of how many record we still need to process.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)

            'The variable is use to keep track of how many record we process.
            mRecordCount = Integer.Parse(gRetCount)

            ' At this point, for a first reply of 1000 records with 1500 remaining, gtotalRecord
            ' is 2500 and mRecordCount is 1000; gtotalRecord then serves as the completion target
            ' for both threads.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)

            ' Parsing the dequeued string rather than gResponse keeps this page's text fixed while
            ' later requests overwrite the global.
            WalkDepositQueryRs(depositListMultiThread, mResponseQueue.Dequeue)

            SyncLock mDepositParsedQueue
                mDepositParsedQueue.Enqueue(depositListMultiThread)
            End SyncLock

            ' A new list for the next page, so the list just enqueued is never changed after the
            ' caller may have dequeued it.
            depositListMultiThread = New List(Of Deposit)


            ' This StatusEvent is raised on the worker thread, not on the caller's.
            RaiseEvent StatusEvent("QuickBooks Queried")

            'This will allow to kick out of the populate if we are waiting for the request to be finished and 
            'the user wants to cancel.
            If gCancel = True Then
                ' A cancel after the first page stops fetching. The worker only exits; the
                ' caller's loop checks gCancel itself, aborts this thread and raises CancelEvent.
                Exit Sub
            End If

            ' The body runs once before the Until test. This path is only taken when the count
            ' exceeds one page, so at least a second page is expected.
            Do
                'This will allow to kick out of the populate if we are waiting for the request to be finished and 
                'the user wants to cancel.
                If gCancel = True Then
                    Exit Sub
                End If
                ' Fetching pauses in 100 ms steps while more than ten parsed pages are waiting in
                ' mDepositParsedQueue.
                Do Until mDepositParsedQueue.Count <= 10
                    Threading.Thread.Sleep(100)
                Loop

                ' False with gIteratorID continues the iterator opened by the first call and
                ' returns the next page.
                GetRecordAndDataStart(TableNameQB, qbTableName.Deposit, False, gIteratorID)

                ' Each later reply is queued, traced and parsed the same way as the first.
                mResponseQueue.Enqueue(gResponse)
                depositListMultiThread = New List(Of Deposit)

                TracePopulateSave(TableNameQB, mResponseQueue.Peek)

                WalkDepositQueryRs(depositListMultiThread, mResponseQueue.Dequeue)

                SyncLock mDepositParsedQueue
                    mDepositParsedQueue.Enqueue(depositListMultiThread)
                End SyncLock

                ' Integer.Parse throws on a non-numeric count, which the Catch below records.
                ' Example: after pages of 1000 and 1000 a final page of 500 brings the count to
                ' 2500, equal to gtotalRecord, and the loop ends.
                mRecordCount += Integer.Parse(gRetCount)

            Loop Until mRecordCount >= gtotalRecord

        Catch ex As Exception
            ' An abort from the caller or a cancel is expected and is not recorded. Any other
            ' exception is logged and recorded, and the thread ends; the caller then sees a
            ' finished worker with records still missing.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                'Aborting the thread
            Else
                glog.LogEntry(gError, "ErrorGetRecordsFromQb Deposit  Table. " & ex.Message, gMyName)
                NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "")
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Sequential paged load on the calling thread. The first call opens a QuickBooks iterator;
    ''' once FirstReplyIsGood accepts the reply and the connection opens, "del" mode is applied and
    ''' the first page is written. Each further pass fetches the next page with gIteratorID, parses
    ''' it and writes it, until mRecordCount reaches gtotalRecord, the returned plus remaining count
    ''' from the first reply. Cancel at any check returns False without AppendEndQuery, and pages
    ''' already written stay.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Try
            gRecordSent = 0
            ' mRecordCount is reset so the While test counts only this run's pages.
            mRecordCount = 0

            depositList = New List(Of Deposit)
            RaiseEvent StatusEvent("Querying QuickBooks")
            'This will allow to kick out of the populate if we are waiting for the request to be finished and 
            'the user wants to cancel.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' True opens the iterator; gRetCount, gIteratorRemainingCount and gIteratorID describe
            ' this first page afterwards.
            GetRecordAndDataStart(TableNameQB, qbTableName.Deposit, True)

            RaiseEvent StatusEvent("QuickBooks Queried")
            'This will allow to kick out of the populate if we are waiting for the request to be finished and 
            'the user wants to cancel.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' FirstReplyIsGood decides whether the first reply can be used. On False the load
            ' returns without raising CancelEvent and with the database untouched.
            If Not FirstReplyIsGood(TableNameQB) Then Return False

            ' Parses gResponse, the first page just accepted.
            WalkDepositQueryRs(depositList)

            RaiseEvent StatusEvent("Sending records to database")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If


            ' The connection opens only after the first reply is accepted and parsed, so a refused
            ' first reply never touches the database.
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating Deposit Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The table is cleared once, before the first page is written and only once the
            ' first reply is known good and the connection is open. Later pages are added to
            ' what is already there.
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                DeleteRecordFromDB(TableNameDB)
            End If

            ' AppendStartQuery runs after the "del" step and before the first page; AppendEndQuery
            ' runs once, after the last page.
            AppendStartQuery(TableNameDB)
            SendResponseToDatabase(depositList)

            ' The total is fixed from the first reply. Example: 1000 returned with 1500 remaining
            ' gives gtotalRecord 2500, and mRecordCount becomes 1000. The first page was written
            ' before this assignment, so its progress events used the count Populate stored.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            'The variable is use to keep track of how many record we process.
            mRecordCount += Integer.Parse(gRetCount)

            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            ' Example: a total of 2500 at 1000 per page runs two passes here, bringing
            ' mRecordCount to 2000 and then 2500.
            While mRecordCount < gtotalRecord

                ' A new list per page, so each write covers only the page just fetched.
                depositList = New List(Of Deposit)


                RaiseEvent StatusEvent("Querying QuickBooks")
                'This will allow to kick out of the populate if we are waiting for the request to be finished and 
                'the user wants to cancel.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If


                ' False with gIteratorID continues the same iterator, so pages follow each other
                ' without overlap.
                GetRecordAndDataStart(TableNameQB, qbTableName.Deposit, False, gIteratorID)

                RaiseEvent StatusEvent("QuickBooks Queried")
                'This will allow to kick out of the populate if we are waiting for the request to be finished and 
                'the user wants to cancel.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The count is taken from gRetCount before parsing, so a page whose parse fails
                ' still advances the loop and is not fetched again.
                mRecordCount += Integer.Parse(gRetCount)

                ' No response argument, so the reply left in gResponse by the call above is
                ' parsed.
                WalkDepositQueryRs(depositList)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendResponseToDatabase(depositList)
                ' The trace entry is written after each page's write, with the running record
                ' count.
                TracePopulateSave(TableNameQB, mRecordCount.ToString)

            End While

            ' A cancel raised inside the last write reaches here and skips AppendEndQuery.
            If gCancel Then Return False
            AppendEndQuery(TableNameDB)

            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Deposit  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Populating Block", ex.Message, "")
            ' Any exception ends the paged load with False; pages written before it stay in the
            ' table.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Incremental refresh. It first removes rows for transactions QuickBooks reports as deleted,
    ''' then fetches changed deposits with SendRequestToQB_RefreshOperation and writes them with
    ''' mRefreshing set, so every record is looked up by TxnID and updated or inserted. The table is
    ''' never cleared and no append start or end query runs. True only when status 0 came back and
    ''' the write finished without cancel; the no-match messages, logged as information, still
    ''' return False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing Deposit Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing Deposit Table.")
            gRecordSent = 0
            depositList = New List(Of Deposit)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            'This will allow to kick out of the populate if we are waiting for the request to be finished and 
            'the user wants to cancel.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False

            End If
            RaiseEvent StatusEvent("Querying QuickBooks")
            'This will allow to kick out of the populate if we are waiting for the request to be finished and 
            'the user wants to cancel.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Deletions run first and catch their own errors, so a failed deleted-transaction
            ' query is logged and the refresh continues.
            HandlesDeletedTxnFromQB()


            ' Its reply and status arrive in gResponse and gStatusMessage and are checked the same
            ' way as in Populate.
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.Deposit)

            RaiseEvent StatusEvent("QuickBooks Queried")
            'This will allow to kick out of the populate if we are waiting for the request to be finished and 
            'the user wants to cancel.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gResponse = "" Then
                glog.LogEntry(gError, "Deposit: " & gStatusMessage, gMyName)
                Return False
            End If

            GetAttributes(TableNameQB)

            ' Only status "0" is written; any other code reaches the message checks below.
            If gStatusCode = "0" Then

                TraceRefreshSave(TableNameQB)

                ' Parses gResponse, the refresh reply checked above.
                WalkDepositQueryRs(depositList)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Progress totals use the parsed count, as in Populate.
                gtotalRecord = depositList.Count
                gRecordSent = 0
                ' Reset straight after the write. SendResponseToDatabase catches its own
                ' exceptions, so the flag is cleared even when a row fails, and later loads on
                ' this instance are not forced into TxnID lookups.
                mRefreshing = True
                SendResponseToDatabase(depositList)
                mRefreshing = False
                ' A cancel during the write returns False after the flag has already been cleared.
                If gCancel Then Return False

                Return True
            End If

            ' Two forms of the no-match message are accepted: the bare text and the same text
            ' prefixed with the table name. Both are logged as information rather than as a
            ' warning or error, and both return False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                'This error is normal if there are no records in the table.
                glog.LogEntry(gInfo, "Deposit table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                Return False
            End If

            If gStatusMessage = "Deposit table. A query request did not find a matching object in QuickBooks" Then
                'This error is normal if there are no records in the table.
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
                Return False
            End If

            'There was an error
            glog.LogEntry(gError, "Error Refreshing Deposit table. " & gStatusMessage, gMyName)
            Return False


        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing Deposit table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Refreshing", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks QuickBooks for deleted deposits and removes them from the database. For each entry in
    ''' gTxnDeletedRetList the cashbackinforet and depositlineret rows are deleted first and the
    ''' deposit row last, and a log entry is written when recordDeleted is True after
    ''' DeleteTxnRecordFromDB. A status other than "0" deletes nothing. Exceptions are logged and
    ''' recorded here, so RefreshFromQB carries on after a failure.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        'This function is for databases that do not have TimeModified.
        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.Deposit)

            GetAttributesTxnDeleted()

            If gStatusCode = "0" Then
                ' Parses the deleted-transaction reply into the global gTxnDeletedRetList, which
                ' the loop reads next.
                WalkTxnDeletedRetQueryRs()
                Dim recordDeleted As Boolean = False
                ' One entry per deleted transaction in the reply; an empty list deletes nothing.
                For Each TxnDeteleted In gTxnDeletedRetList
                    ' Child rows keyed by the TxnID are deleted before the parent row, and they
                    ' are deleted even when no parent row matches.
                    DeleteChildRecordFromDB("cashbackinforet", TxnDeteleted.TxnID)
                    DeleteChildRecordFromDB("depositlineret", TxnDeteleted.TxnID)
                    ' recordDeleted is passed in and read after the call to decide whether the
                    ' entry's PrintData text is logged under TxnDeleted.
                    DeleteTxnRecordFromDB(TableNameDB, TxnDeteleted.TxnID, recordDeleted)
                    If recordDeleted Then
                        glog.LogEntry(gInfo, TxnDeteleted.PrintData, "TxnDeleted")
                    End If
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB Deposit table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Pushes database changes to QuickBooks. Rows flagged for update, add and delete are read into
    ''' depositListToUpd, each gets its child rows, then each record's Operation value routes it to
    ''' ModRecords, AddRecords or DeleteRecords with a request ID. Request and reply XML for every
    ''' record are collected in gRequestXmlList and gResponseXmlList and written out by the final
    ''' trace. An error on one record is logged and the loop moves on, so True means the loop
    ''' finished without cancel, not that every record succeeded.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        'This function is for databases that have user_data field.
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. Deposit table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. Deposit table.")
            gRecordSent = 0
            ' Incremented once per record, including deletes, unmatched operations and failures,
            ' so a record's ID equals its position in depositListToUpd: the third record gets 3.
            Dim requestID As Integer = 1
            'Full response is generated here.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            ' New list per run, so records from a previous UpdateQB call are not sent again.
            depositListToUpd = New List(Of Deposit)

            'Load here the deposit related to Deleted, Added, Updated columns.
            '//Getting recrods marked to be updated by UserData-----------------------------------------------------------------
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            ' A reader that is Nothing is skipped, leaving the list as it is.
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim tempDeposit As New Deposit
                    tempDeposit.SetDataFromDB(dataReaderObject)
                    depositListToUpd.Add(tempDeposit)
                End While
                ' Each reader is closed before the next is requested, because the same
                ' dataReaderObject variable is reused for all of them.
                dataReaderObject.Close()
            End If

            '//Getting recrods marked to be Added by UserData-----------------------------------------------------------------
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            ' Rows flagged for add are appended after the update rows, so updates are sent first.
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim tempDeposit As New Deposit
                    tempDeposit.SetDataFromDB(dataReaderObject)
                    depositListToUpd.Add(tempDeposit)
                End While
                dataReaderObject.Close()
            End If
            '//Getting recrods marked to be deleted by UserData-----------------------------------------------------------------
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            ' Rows flagged for delete come last, after updates and adds.
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim tempDeposit As New Deposit
                    tempDeposit.SetDataFromDB(dataReaderObject)
                    depositListToUpd.Add(tempDeposit)
                End While
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Second pass: child rows are loaded for every deposit by its TxnID before any request
            ' is built, so each record carries its lines into the operation methods.
            For Each tempDeposit In depositListToUpd

                ' Deposit lines are read into depositLineRetList; a deposit with no stored lines
                ' keeps its list unchanged.
                dataReaderObject = GetDataRecordsByTableChildName("depositlineret", tempDeposit.TxnID)
                Dim tempDepositLineRet As DepositLineRet
                While dataReaderObject.Read
                    tempDepositLineRet = New DepositLineRet
                    tempDepositLineRet.SetDataFromDB(dataReaderObject)
                    tempDeposit.depositLineRetList.Add(tempDepositLineRet)
                End While
                dataReaderObject.Close()

                ' Cash-back rows are read into cashBackInfoRetList after the lines, again keyed by
                ' the parent TxnID.
                dataReaderObject = GetDataRecordsByTableChildName("cashbackinforet", tempDeposit.TxnID)
                Dim tempCashBackInfoRet As CashBackInfoRet
                While dataReaderObject.Read
                    tempCashBackInfoRet = New CashBackInfoRet
                    tempCashBackInfoRet.SetDataFromDB(dataReaderObject)
                    tempDeposit.cashBackInfoRetList.Add(tempCashBackInfoRet)
                End While
                dataReaderObject.Close()

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            ' Totals for progress come from the table entry for gCurrentTableNameDB and are read
            ' once before any request is sent.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount


            ' Dispatch pass; the cancel check at the end of each pass stops the run after the
            ' current record.
            For Each tempDeposit In depositListToUpd

                Try

                    ' gIDKEYUpdating and gUserData are globals read by the operation methods: the
                    ' first labels their NewError entries, the second is copied onto the record
                    ' written back after an add or a modify.
                    gIDKEYUpdating = tempDeposit.TxnID
                    gUserData = tempDeposit.UserData
                    ' Three separate tests on exact lowercase text; a record matches at most one.
                    ' Any other Operation value sends nothing but still takes a request ID.
                    If tempDeposit.Operation = "delete" Then
                        DeleteRecords(tempDeposit)
                    End If
                    If tempDeposit.Operation = "add" Then
                        AddRecords(tempDeposit, requestID)
                    End If
                    If tempDeposit.Operation = "update" Then
                        ModRecords(tempDeposit, requestID)
                    End If
                    requestID += 1
                Catch ex As Exception
                    ' The ID also advances on failure, keeping later IDs equal to their list
                    ' positions.
                    requestID += 1
                    ' The log and NewError carry the TxnID of the failing record, also held in
                    ' gIDKEYUpdating.
                    glog.LogEntry(gError, "Error Updating QuickBooks Deposit table. TxnID:" & tempDeposit.TxnID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            'Doing a final trace save so all information is in this file.
            TraceUpdateSave(TableNameQB)

            ' Reaching here means every record was attempted; per-record failures show only in the
            ' log, the NewError entries and the XML lists.
            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks Deposit table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes one deposit in QuickBooks by TxnID and records the request and the reply. On status
    ''' "0" it counts the deletion and, when gRefreshDatabase is set, removes the deposit row and
    ''' both child tables' rows from the database. On any other status it records the error and
    ''' calls SetOperationFieldTxnID for the row. Exceptions are logged and recorded here rather
    ''' than passed to UpdateQB.
    ''' </summary>
    Private Sub DeleteRecords(_tempDeposit As Deposit)
        'At this point we take the record and process it to QuickBooks. 
        'Be aware that if the record comes from the database, the data is in the DB format, so it must be adapted for QuickBooks. Some tables might need special processing.
        Try

            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            'This will allow to kick out of the populate  if we are waiting for the request to be finished and 
            'the user wants to cancel.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            ' The lines below read this call's results from gXmlBuilder, gResponse,
            ' gResponseQBError, gStatusCode and gStatusMessage.
            DeleteTxnRecordFromQB(_tempDeposit.TxnID, TableNameQB)
            gRequestXmlList.Add(Tuple.Create(_tempDeposit.TxnID, gXmlBuilder.GetXmlRequest))
            ' The reply entry joins gResponse and gResponseQBError, so the trace keeps any
            ' QuickBooks error text next to the reply.
            gResponseXmlList.Add(Tuple.Create(_tempDeposit.TxnID, gResponse & gResponseQBError))
            'Parsing the response from QuickBooks is different than the normal login on the other functions
            'due to that if the record is deleted, there is no record number.
            If gStatusCode = "0" Then

                ' gRowsDeleted counts successful deletions and is reported against
                ' gRecordDeleteCount.
                gRowsDeleted += 1
                RaiseEvent RecordEvent(gRowsDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempDeposit.TxnID, gMyName)
                'Update the Database
                'In case we want to refresh the database related to the updated data
                If gRefreshDatabase Then
                    ' Whether the parent row was removed is not checked here, so the child rows
                    ' are deleted either way.
                    DeleteTxnRecordFromDB(TableNameDB, _tempDeposit.TxnID)
                    ' Child rows are deleted by the same TxnID after the parent row.
                    DeleteChildRecordFromDB("cashbackinforet", _tempDeposit.TxnID)
                    DeleteChildRecordFromDB("depositlineret", _tempDeposit.TxnID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempDeposit.TxnID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")

                Else
                    ' With gRefreshDatabase off, the row stays in the database unchanged and only
                    ' this warning is written.
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)

                End If

            Else
                'If the record trying to be deleted doesn't exist, I get an error code different than 0
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                'The normal login is follow when an error is parsed from the OSR.
                glog.LogEntry(gError, "Error deleting record. Table: Deposit. Record: " & _tempDeposit.TxnID & ". " & gStatusMessage, gMyName)
                ' The failed row's operation field is set through SetOperationFieldTxnID with its
                ' TxnID, as AddRecords and ModRecords do on failure.
                SetOperationFieldTxnID(TableNameDB, _tempDeposit.TxnID)

                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. Deposit table. TxnID:" & _tempDeposit.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Sends one new deposit to QuickBooks. CheckBeforeSend_AddRq returns "" when the record can be
    ''' sent, otherwise a message that is logged, recorded and stored as the reply. A sendable
    ''' record is built into an add request between a header carrying _requestID and a footer; a
    ''' non-empty return from BuildXml_AddRq ends the method without sending. On success with
    ''' gRefreshDatabase, the stored rows are replaced by the record as QuickBooks returned it,
    ''' keeping the database's UserData.
    ''' </summary>
    Private Sub AddRecords(_tempDeposit As Deposit, _requestID As Integer)
        Dim SQL As String
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")

            'This will allow to kick out of the populate if we are waiting for the request to be finished and 
            'the user wants to cancel.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            'Checking if the record can be sent over.
            SQL = ""
            ' The returned text is also the error message; empty means every check passed.
            SQL = _tempDeposit.CheckBeforeSend_AddRq

            ' Only an empty check result lets the add be built and sent.
            If SQL = "" Then
                'The CheckBeforeSend_AddRq doesn't need to emty the sql variable.
                'This function is called only in the case where the table is available for updates.
                'Not supported on READONLY tables.

                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                ' Non-empty ends the method here: nothing is sent, logged or added to the XML
                ' lists, though the header has already been added to gXmlBuilder.
                If _tempDeposit.BuildXml_AddRq <> "" Then
                    Exit Sub
                End If

                ' The footer closes the request, so gXmlBuilder now holds the whole add request.
                BuildXmlTableFooterAddRq(TableNameQB)

                ' NewSendRequest sends the built request and its result becomes gResponse for the
                ' parsing below.
                gResponse = gXmlBuilder.NewSendRequest

                'Parsing the response from QuickBooks is different than the normal login on the other functions
                'due to that if the record is deleted, there is no record number.
                GetAttributesFromAddRs(TableNameQB)
                ' gOperationResult takes QuickBooks' error text when there is one, otherwise the
                ' severity; after a successful refresh it is overwritten with "Added".
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                ' The request and reply are recorded whether or not the add succeeded.
                gRequestXmlList.Add(Tuple.Create(_tempDeposit.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempDeposit.TxnID, gResponse))


                ' Success needs both a severity other than "Error" and a non-empty reply, so a
                ' warning severity counts as success.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    'update the database
                    If gRefreshDatabase Then
                        'Delete old record
                        DeleteTxnRecordFromDB(TableNameDB, _tempDeposit.TxnID)
                        'Bulk delete on childtable by the idKey
                        DeleteChildRecordFromDB("cashbackinforet", _tempDeposit.TxnID)
                        ' The stored rows are found by the TxnID the record had in the database
                        ' and are deleted; the reply's record, carrying the TxnID QuickBooks
                        ' returned, is then written through the writers, and
                        ' SetOperationFieldTxnID is called with that returned TxnID.
                        DeleteChildRecordFromDB("depositlineret", _tempDeposit.TxnID)
                        RaiseEvent StatusEvent("Record deleted on the database...")

                        'Bulk insert on child table by the record idkey
                        'Add new record
                        depositList = New List(Of Deposit)
                        ' _AddRs True makes the parser read the DepositAddRs element.
                        ' depositList(0) below throws if the reply had no DepositRet, and the
                        ' outer Catch records that.
                        WalkDepositQueryRs(depositList, gResponse, True)
                        ' UserData comes from the database row through gUserData, so the refreshed
                        ' row keeps it.
                        depositList(0).UserData = gUserData
                        ' Written through the same writers as a load, so the new row and its child
                        ' rows go in under QuickBooks' TxnID.
                        SendResponseToDatabase(depositList)
                        ' Set to "Added" before SetOperationFieldTxnID runs for the new TxnID.
                        gOperationResult = "Added"
                        SetOperationFieldTxnID(TableNameDB, depositList(0).TxnID)
                        'Updating the data on the send data columns update.
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)

                    End If

                Else
                    'If the record trying to be added isn't sent to QuickBooks, I get an error code different
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    'than 0, the normal procedure it to follow when an error is parsed from the OSR.
                    glog.LogEntry(gError, "Error adding record. Table: Deposit. " & gStatusMessage, gMyName)
                    ' On failure the operation field is set for the row under its original TxnID.
                    SetOperationFieldTxnID(TableNameDB, _tempDeposit.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' A record that fails the check gets an empty request entry and the check message
                ' as its reply entry, so the trace still lists it by TxnID.
                gRequestXmlList.Add(Tuple.Create(_tempDeposit.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempDeposit.TxnID, SQL))
                glog.LogEntry(gError, "Deposit table. TxnID: " & _tempDeposit.TxnID & ". Error . " & SQL, gMyName)
                NewError(TableNameQB, "AddRecords", SQL, gIDKEYUpdating)
                'If the record has a No matching record to update in the database, I must tell parser to don't look for the
                'name and code.
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If


        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. Deposit table. TxnID:" & _tempDeposit.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Sends one changed deposit to QuickBooks. After CheckBeforeSend_ModRq passes, a modify
    ''' request is built and sent. When the reply's status code is 3200, the EditSequence in that
    ''' reply's DepositRet is copied onto the deposit and the request is rebuilt and sent again from
    ''' ModifyAgain, for as long as 3200 comes back. Success is judged and recorded as in
    ''' AddRecords; with gRefreshDatabase the reply's record is written through the writers without
    ''' deleting the stored row first.
    ''' </summary>
    Private Sub ModRecords(_tempDeposit As Deposit, _requestID As Integer)
        Dim SQL As String = ""
        Dim recSQL As String = ""
        Dim dlstModify As List(Of Deposit)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            'This will allow to kick out of the populate if we are waiting for the request to be finished and 
            'the user wants to cancel.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If
            'Checking if the record can be sent over.
            SQL = ""
            recSQL = ""
            ' Empty means the record passed its checks; any text is used as the error message in
            ' the Else branch.
            recSQL = _tempDeposit.CheckBeforeSend_ModRq

            If recSQL = "" Then
                'The CheckBeforeSend_ModRq doesn't need to emty the sql variable.
                'This function is called only in the case where the table is available for updates.
                'Not supported on READONLY tables.
                'The EditSequence is a way to keep track of the record in the database according to changes
                'between populating the database and updating to QuickBooks. It must be updated every time the record 
                'is updated on the database.
ModifyAgain:
                ' Each retry builds a fresh header with the same _requestID, so a retried request
                ' keeps the record's ID.
                BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                ' Non-empty ends the method without sending or recording anything.
                If _tempDeposit.BuildXml_ModRq <> "" Then
                    Exit Sub
                End If
                BuildXmlTableFooterModRq(TableNameQB)
                ' The reply becomes gResponse and is parsed for its status next.
                gResponse = gXmlBuilder.NewSendRequest

                'Parsing the response from QuickBooks is different than the normal login on the other functions
                'due to that if the record is deleted, there is no record number.
                GetAttributesFromModRs(TableNameQB)
                ' This is the one status that leads to a retry; the retry uses the EditSequence
                ' found in the reply itself.
                If gStatusCode = "3200" Then
                    dlstModify = New List(Of Deposit)
                    ' _ModRs True reads the DepositModRs element of the reply.
                    WalkDepositQueryRs(dlstModify, gResponse, False, True)
                    ' dlstModify(0) throws when the reply carries no DepositRet; the outer Catch
                    ' records it and no retry follows.
                    _tempDeposit.EditSequence = dlstModify(0).EditSequence
                    GoTo ModifyAgain
                End If

                ' Only the final reply after any retries is judged and recorded in the XML lists.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempDeposit.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempDeposit.TxnID, gResponse))


                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated = gRecordUpdated + 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' Set before the optional database refresh, which does not change it
                    ' afterwards.
                    gOperationResult = "Updated"
                    'update the database
                    If gRefreshDatabase Then
                        ' No delete here: the writer looks the stored row up by TxnID when
                        ' gSupportUserDataField, an empty gAppendData or mRefreshing allows the
                        ' lookup, and then updates it; it replaces the child rows either way.
                        depositList = New List(Of Deposit)
                        WalkDepositQueryRs(depositList, gResponse, False, True)
                        depositList(0).UserData = gUserData
                        ' The reply's record, with UserData copied from gUserData, goes through
                        ' the same writers as a load.
                        SendResponseToDatabase(depositList)

                        ' The operation field is set for the TxnID carried in the reply.
                        SetOperationFieldTxnID(TableNameDB, depositList(0).TxnID)
                        'Updating the data on the send data columns update.
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)

                    End If
                Else
                    ' On failure NewError is recorded with QuickBooks' status message and the
                    ' record's TxnID.
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    'If the record trying to be modifed isn't sent to QuickBooks, I get an error code different
                    'That 0, the normal login it to follow when an error is parsed from the OSR.
                    glog.LogEntry(gError, "Error modifying record. Table: Deposit. " & gStatusMessage, gMyName)
                    ' The failed row's operation field is set under its own TxnID.
                    SetOperationFieldTxnID(TableNameDB, _tempDeposit.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")


                End If
            Else
                ' A record that fails its check is recorded as in AddRecords: empty request entry,
                ' check message as the reply entry.
                gRequestXmlList.Add(Tuple.Create(_tempDeposit.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempDeposit.TxnID, recSQL))
                glog.LogEntry(gError, "Deposit table. TxnID: " & _tempDeposit.TxnID & ". Error . " & recSQL, gMyName)
                NewError(TableNameQB, "ModRecords", recSQL, gIDKEYUpdating)
                'If the record has a No matching record to update in the Database, I must tell parser to don't look for the
                'Name and code.
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If


        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. Deposit table. TxnID:" & _tempDeposit.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Writes parent rows and then their lines through the provider for gDatabaseSchema.DbType. Any
    ''' other DbType writes nothing. Errors that escape the provider methods are logged here and
    ''' recorded with NewError.
    ''' </summary>
    Private Sub SendResponseToDatabase(_depositList As List(Of Deposit))

        Try

            'Pick up which database and use the correct class.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate(_depositList)
                ' SQL Server and Azure share one writer.
                Case Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate(_depositList)
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate(_depositList)
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate(_depositList)
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate(_depositList)
            End Select

        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending Deposit Response to database. " & ex.Message, gMyName)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Access writer for one batch. For each deposit it checks cancel, raises progress, optionally
    ''' counts stored rows with the same TxnID, then runs an UPDATE when one exists or an INSERT
    ''' otherwise, building the SQL text and OleDb parameters together from the non-empty fields. A
    ''' failing row is logged with its SQL and recorded, and the next row is tried. When
    ''' gSupportSubTablesPopulate is set, two later passes replace each deposit's cashbackinforet
    ''' rows and then its depositlineret rows, statement by statement with no transaction around
    ''' them.
    ''' </summary>
    Private Sub AccessPopulate(_depositList As List(Of Deposit))
        Dim SQL As String = ""
        Dim strsqlF As String = ""
        Dim strsqlv As String = ""
        Dim SQLRecord As String = ""
        ' Declared As Object and set to 0 once before the loop; it changes only when the existence
        ' query runs. That query's condition does not change during the loop, so either every row
        ' is counted or none is, and with none every row is inserted.
        Dim recordCount As Object = 0

        For Each tempDeposit In _depositList
            Try
                'This will allow to kick out of the populate if we are waiting for the request to be finished and 
                'the user wants to cancel.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Counts every row attempted, including rows that later fail, so progress reflects
                ' attempts rather than successful writes.
                gRecordSent += 1

                SQLRecord = ""
                RaiseEvent StatusEvent("Sending to database: " & "Deposit")
                ' Parent progress uses gtotalRecord, which the caller set to the batch size or to
                ' the whole load's total.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                'Checking if the record already exist
                'The flag variable gSupportUserDataField is use to change this selection, in case the Accounting application has userdata field,
                'we can avoid performing this selection that is time consuming.
                'gAppendData = "app" returns something different than "",that mean the table is in not full refresh mode.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    'A "Select count(*)" is the fastest way to check if a record already exist on the database.
                    'But it only works with Access and Sqlserver. if we want to support multiple database, we need to use the recordcount 
                    'property "commandAccess.ExecuteScalar"
                    SQL = "SELECT COUNT(*) FROM deposit WHERE TxnID = @TxnID"
                    ' ExecuteScalar returns the count boxed; since recordCount is an Object,
                    ' recordCount > 0 below is a late-bound comparison. If(TxnID, "") binds an
                    ' empty string instead of Nothing when the deposit has no TxnID.
                    commandAccess = New OleDb.OleDbCommand(SQL, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@TxnID", If(tempDeposit.TxnID, ""))
                    recordCount = commandAccess.ExecuteScalar
                    commandAccess.Dispose()
                End If

                'modify record by TxnID=
                If recordCount > 0 Then
                    ' Only non-empty fields are added, so a blank value leaves the stored column
                    ' as it is instead of clearing it. TimeCreated is the one SET item without a
                    ' leading comma; every other item starts with one.
                    SQLRecord = "UPDATE deposit Set "
                    commandAccess = New OleDb.OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        If tempDeposit.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses using the current thread culture and
                            ' Convert.ToDecimal using the invariant culture. Integer.Parse throws on
                            ' a non-numeric TxnNumber, and the whole row then goes to the Catch
                            ' below.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempDeposit.TimeCreated))
                            SQLRecord = SQLRecord & "TimeCreated=@TimeCreated"
                        End If
                        If tempDeposit.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempDeposit.TimeModified))
                            SQLRecord = SQLRecord & ",TimeModified=@TimeModified"
                        End If
                        If tempDeposit.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempDeposit.EditSequence)
                            SQLRecord = SQLRecord & ",EditSequence=@EditSequence"
                        End If
                        If tempDeposit.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(tempDeposit.TxnNumber))
                            SQLRecord = SQLRecord & ",TxnNumber=@TxnNumber"
                        End If
                        If tempDeposit.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(tempDeposit.TxnDate))
                            SQLRecord = SQLRecord & ",TxnDate=@TxnDate"
                        End If
                        If tempDeposit.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", tempDeposit.DepositToAccountRef_ListID)
                            SQLRecord = SQLRecord & ",DepositToAccountRef_ListID=@DepositToAccountRef_ListID"
                        End If
                        If tempDeposit.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", tempDeposit.DepositToAccountRef_FullName)
                            SQLRecord = SQLRecord & ",DepositToAccountRef_FullName=@DepositToAccountRef_FullName"
                        End If
                        If tempDeposit.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", tempDeposit.Memo)
                            SQLRecord = SQLRecord & ",[Memo]=@FooMemo"
                        End If
                        If tempDeposit.DepositTotal <> "" Then
                            .Parameters.AddWithValue("@DepositTotal", Convert.ToDecimal(tempDeposit.DepositTotal, Globalization.CultureInfo.InvariantCulture))
                            SQLRecord = SQLRecord & ",DepositTotal=@DepositTotal"
                        End If
                        If tempDeposit.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", tempDeposit.CurrencyRef_ListID)
                            SQLRecord = SQLRecord & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If tempDeposit.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", tempDeposit.CurrencyRef_FullName)
                            SQLRecord = SQLRecord & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        If tempDeposit.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(tempDeposit.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            SQLRecord = SQLRecord & ",ExchangeRate=@ExchangeRate"
                        End If
                        If tempDeposit.DepositTotalInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@DepositTotalInHomeCurrency", Convert.ToDecimal(tempDeposit.DepositTotalInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            SQLRecord = SQLRecord & ",DepositTotalInHomeCurrency=@DepositTotalInHomeCurrency"
                        End If
                        If tempDeposit.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", tempDeposit.ExternalGUID)
                            SQLRecord = SQLRecord & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' LSData is always reset to an empty string, which also keeps the SET list
                        ' from being empty when every optional field is blank.
                        .Parameters.AddWithValue("@LSData", "")
                        SQLRecord = SQLRecord & ",LSData=@LSData"
                        'This is only for QuickBooks that supports UserData
                        If tempDeposit.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempDeposit.UserData)
                            SQLRecord = SQLRecord & ",UserData=@UserData"
                        End If
                        'Key to update
                        ' @TxnID is added last because the WHERE clause comes last in
                        ' SQLRecord. Under OleDb positional binding, adding it earlier would
                        ' bind the key to a SET column.
                        .Parameters.AddWithValue("@TxnID", If(tempDeposit.TxnID, ""))
                        SQLRecord = SQLRecord & " WHERE TxnID=@TxnID"
                        ' Removes the comma left when TimeCreated was empty. Example: with only
                        ' TimeModified set, "UPDATE deposit Set
                        ' ,TimeModified=@TimeModified,LSData=@LSData WHERE TxnID=@TxnID" becomes
                        ' "UPDATE deposit Set TimeModified=@TimeModified,LSData=@LSData WHERE
                        ' TxnID=@TxnID".
                        SQLRecord = SQLRecord.Replace("UPDATE deposit Set ,", "UPDATE deposit Set ")
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = SQLRecord
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' gRowsUpdated and gRowsAdded count only statements that ran without an
                    ' exception.
                    gRowsUpdated += 1
                Else
                    'Add record by INSERT INTO
                    strsqlF = "" : strsqlv = ""
                    ' Columns and placeholders grow in step in strsqlF and strsqlv, and each
                    ' parameter is added in the same If as its placeholder, so parameter order
                    ' matches placeholder order as OleDb's positional binding needs.
                    SQLRecord = "INSERT INTO deposit ( "
                    commandAccess = New OleDb.OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        If tempDeposit.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", tempDeposit.TxnID)
                            strsqlF = strsqlF & "TxnID"
                            strsqlv = strsqlv & "@TxnID"
                        End If
                        If tempDeposit.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempDeposit.TimeCreated))
                            strsqlF = strsqlF & ",TimeCreated"
                            strsqlv = strsqlv & ",@TimeCreated"
                        End If
                        If tempDeposit.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempDeposit.TimeModified))
                            strsqlF = strsqlF & ",TimeModified"
                            strsqlv = strsqlv & ",@TimeModified"
                        End If
                        If tempDeposit.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempDeposit.EditSequence)
                            strsqlF = strsqlF & ",EditSequence"
                            strsqlv = strsqlv & ",@EditSequence"
                        End If
                        If tempDeposit.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(tempDeposit.TxnNumber))
                            strsqlF = strsqlF & ",TxnNumber"
                            strsqlv = strsqlv & ",@TxnNumber"
                        End If
                        If tempDeposit.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(tempDeposit.TxnDate))
                            strsqlF = strsqlF & ",TxnDate"
                            strsqlv = strsqlv & ",@TxnDate"
                        End If
                        If tempDeposit.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", tempDeposit.DepositToAccountRef_ListID)
                            strsqlF = strsqlF & ",DepositToAccountRef_ListID"
                            strsqlv = strsqlv & ",@DepositToAccountRef_ListID"
                        End If
                        If tempDeposit.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", tempDeposit.DepositToAccountRef_FullName)
                            strsqlF = strsqlF & ",DepositToAccountRef_FullName"
                            strsqlv = strsqlv & ",@DepositToAccountRef_FullName"
                        End If
                        If tempDeposit.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", tempDeposit.Memo)
                            strsqlF = strsqlF & ",[Memo]"
                            strsqlv = strsqlv & ",@FooMemo"
                        End If
                        If tempDeposit.DepositTotal <> "" Then
                            .Parameters.AddWithValue("@DepositTotal", Convert.ToDecimal(tempDeposit.DepositTotal, Globalization.CultureInfo.InvariantCulture))
                            strsqlF = strsqlF & ",DepositTotal"
                            strsqlv = strsqlv & ",@DepositTotal"
                        End If
                        If tempDeposit.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", tempDeposit.CurrencyRef_ListID)
                            strsqlF = strsqlF & ",CurrencyRef_ListID"
                            strsqlv = strsqlv & ",@CurrencyRef_ListID"
                        End If
                        If tempDeposit.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", tempDeposit.CurrencyRef_FullName)
                            strsqlF = strsqlF & ",CurrencyRef_FullName"
                            strsqlv = strsqlv & ",@CurrencyRef_FullName"
                        End If
                        If tempDeposit.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(tempDeposit.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            strsqlF = strsqlF & ",ExchangeRate"
                            strsqlv = strsqlv & ",@ExchangeRate"
                        End If
                        If tempDeposit.DepositTotalInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@DepositTotalInHomeCurrency", Convert.ToDecimal(tempDeposit.DepositTotalInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            strsqlF = strsqlF & ",DepositTotalInHomeCurrency"
                            strsqlv = strsqlv & ",@DepositTotalInHomeCurrency"
                        End If
                        If tempDeposit.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", tempDeposit.ExternalGUID)
                            strsqlF = strsqlF & ",ExternalGUID"
                            strsqlv = strsqlv & ",@ExternalGUID"
                        End If
                        If tempDeposit.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempDeposit.UserData)
                            strsqlF = strsqlF & ",UserData"
                            strsqlv = strsqlv & ",@UserData"
                        End If
                        ' Example: with TxnID, TxnDate and DepositTotal set the text is "INSERT
                        ' INTO deposit ( TxnID,TxnDate,DepositTotal ) VALUES (
                        ' @TxnID,@TxnDate,@DepositTotal )". Columns left out get the table's
                        ' default, and LSData is not written on insert.
                        SQLRecord = SQLRecord & strsqlF & " ) VALUES ( " & strsqlv & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = SQLRecord
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' commandAccess is not declared in this method; it is disposed here because the
                ' failing statement skipped the Dispose after ExecuteNonQuery. The log line
                ' carries the SQL text so the failing statement can be read back.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & tempDeposit.TxnID & ". " & SQLRecord & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Access", ex.Message, tempDeposit.TxnID)
            End Try
        Next

        ' Child rows are written only after every parent in the batch, one child table at a time;
        ' for each parent the stored child rows are deleted and all current ones inserted, so the
        ' stored lines follow the last reply.
        If gSupportSubTablesPopulate Then
            'Populate
            For Each tablerecord In _depositList
                ' A parent with no cash-back lines skips this block, and its stored cashbackinforet
                ' rows are deleted in the Else below instead.
                If tablerecord.cashBackInfoRetList.Count > 0 Then

                    Try

                        'This will allow to kick out of the populate if we are waiting for the request to be finished and 
                        'the user wants to cancel.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            ' Cancel leaves the whole method, so the depositlineret pass does not
                            ' run either.
                            Exit Sub
                        End If
                        'using direct update query strategy. Deleting all childrecord in database, inserting all new childrecord.
                        DeleteChildRecordFromDB("cashbackinforet", tablerecord.TxnID)

                        RaiseEvent StatusEvent("Sending to database: CashBackInfoRet")

                        ' Progress here counts one parent's cash-back rows, for example 1 of 3, 2
                        ' of 3, 3 of 3, and restarts for the next parent.
                        Dim SubtableCount As Long
                        SubtableCount = 0
                        Dim totalRecordsSubtable As Long
                        totalRecordsSubtable = tablerecord.cashBackInfoRetList.Count
                        For Each childtableRecord In tablerecord.cashBackInfoRetList
                            SubtableCount += 1
                            RaiseEvent RecordEvent(SubtableCount, totalRecordsSubtable)
                            strsqlF = "" : strsqlv = ""
                            SQLRecord = "INSERT INTO cashbackinforet ( "
                            commandAccess = New OleDb.OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                If childtableRecord.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", childtableRecord.TxnLineID)
                                    strsqlF = strsqlF & "TxnLineID"
                                    strsqlv = strsqlv & "@TxnLineID"
                                End If
                                If childtableRecord.AccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_ListID", childtableRecord.AccountRef_ListID)
                                    strsqlF = strsqlF & ",AccountRef_ListID"
                                    strsqlv = strsqlv & ",@AccountRef_ListID"
                                End If
                                If childtableRecord.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", childtableRecord.AccountRef_FullName)
                                    strsqlF = strsqlF & ",AccountRef_FullName"
                                    strsqlv = strsqlv & ",@AccountRef_FullName"
                                End If
                                If childtableRecord.Memo <> "" Then
                                    .Parameters.AddWithValue("@FooMemo", childtableRecord.Memo)
                                    strsqlF = strsqlF & ",[Memo]"
                                    strsqlv = strsqlv & ",@FooMemo"
                                End If
                                If childtableRecord.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(childtableRecord.Amount, Globalization.CultureInfo.InvariantCulture))
                                    strsqlF = strsqlF & ",Amount"
                                    strsqlv = strsqlv & ",@Amount"
                                End If
                                If childtableRecord.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", childtableRecord.PARENT_IDKEY)
                                    strsqlF = strsqlF & ",PARENT_IDKEY"
                                    strsqlv = strsqlv & ",@PARENT_IDKEY"
                                End If
                                'Don't forget the SeqNo. If the table hasn't any other key field assign for ALL table.
                                'SeqNo is mandatory in this case.
                                If childtableRecord.SeqNum <> -1 Then
                                    ' SeqNum -1 means no position was set; WalkDepositRet numbers
                                    ' children 1, 2, 3 in reply order, and the value is bound as
                                    ' text.
                                    .Parameters.AddWithValue("@SeqNum", childtableRecord.SeqNum.ToString)
                                    strsqlF = strsqlF & ",SeqNum"
                                    strsqlv = strsqlv & ",@SeqNum"
                                End If
                                'Insert one new record.
                                SQLRecord = SQLRecord & strsqlF & " ) VALUES ( " & strsqlv & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = SQLRecord
                            End With
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next

                    Catch ex As Exception
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        ' The error is logged against the parent's TxnID with the last SQL text,
                        ' and the next parent is processed.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & tablerecord.TxnID & ". " & SQLRecord & " " & ex.Message, gMyName)
                        NewError(TableNameQB, "Populating Access", ex.Message, tablerecord.TxnID)
                    End Try
                Else
                    DeleteChildRecordFromDB("cashbackinforet", tablerecord.TxnID)
                End If
            Next
            ' Second child pass, for depositlineret, runs after every parent's cash-back rows are
            ' done.
            For Each tablerecord In _depositList
                If tablerecord.depositLineRetList.Count > 0 Then

                    Try

                        'This will allow to kick out of the populate if we are waiting for the request to be finished and 
                        'the user wants to cancel.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        'using direct update query strategy. Deleting all childrecord in database, inserting all new childrecord.
                        DeleteChildRecordFromDB("depositlineret", tablerecord.TxnID)

                        RaiseEvent StatusEvent("Sending to database: DepositLineRet")

                        Dim SubtableCount As Long
                        SubtableCount = 0
                        Dim totalRecordsSubtable As Long
                        totalRecordsSubtable = tablerecord.depositLineRetList.Count
                        For Each childtableRecord In tablerecord.depositLineRetList
                            SubtableCount += 1
                            RaiseEvent RecordEvent(SubtableCount, totalRecordsSubtable)
                            strsqlF = "" : strsqlv = ""
                            SQLRecord = "INSERT INTO depositlineret ( "
                            commandAccess = New OleDb.OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                If childtableRecord.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", childtableRecord.TxnType)
                                    strsqlF = strsqlF & "TxnType"
                                    strsqlv = strsqlv & "@TxnType"
                                End If
                                If childtableRecord.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", childtableRecord.TxnID)
                                    strsqlF = strsqlF & ",TxnID"
                                    strsqlv = strsqlv & ",@TxnID"
                                End If
                                If childtableRecord.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", childtableRecord.TxnLineID)
                                    strsqlF = strsqlF & ",TxnLineID"
                                    strsqlv = strsqlv & ",@TxnLineID"
                                End If
                                If childtableRecord.PaymentTxnLineID <> "" Then
                                    .Parameters.AddWithValue("@PaymentTxnLineID", childtableRecord.PaymentTxnLineID)
                                    strsqlF = strsqlF & ",PaymentTxnLineID"
                                    strsqlv = strsqlv & ",@PaymentTxnLineID"
                                End If
                                If childtableRecord.EntityRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@EntityRef_ListID", childtableRecord.EntityRef_ListID)
                                    strsqlF = strsqlF & ",EntityRef_ListID"
                                    strsqlv = strsqlv & ",@EntityRef_ListID"
                                End If
                                If childtableRecord.EntityRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@EntityRef_FullName", childtableRecord.EntityRef_FullName)
                                    strsqlF = strsqlF & ",EntityRef_FullName"
                                    strsqlv = strsqlv & ",@EntityRef_FullName"
                                End If
                                If childtableRecord.AccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_ListID", childtableRecord.AccountRef_ListID)
                                    strsqlF = strsqlF & ",AccountRef_ListID"
                                    strsqlv = strsqlv & ",@AccountRef_ListID"
                                End If
                                If childtableRecord.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", childtableRecord.AccountRef_FullName)
                                    strsqlF = strsqlF & ",AccountRef_FullName"
                                    strsqlv = strsqlv & ",@AccountRef_FullName"
                                End If
                                If childtableRecord.Memo <> "" Then
                                    .Parameters.AddWithValue("@FooMemo", childtableRecord.Memo)
                                    strsqlF = strsqlF & ",[Memo]"
                                    strsqlv = strsqlv & ",@FooMemo"
                                End If
                                If childtableRecord.CheckNumber <> "" Then
                                    .Parameters.AddWithValue("@CheckNumber", childtableRecord.CheckNumber)
                                    strsqlF = strsqlF & ",CheckNumber"
                                    strsqlv = strsqlv & ",@CheckNumber"
                                End If
                                If childtableRecord.PaymentMethodRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@PaymentMethodRef_ListID", childtableRecord.PaymentMethodRef_ListID)
                                    strsqlF = strsqlF & ",PaymentMethodRef_ListID"
                                    strsqlv = strsqlv & ",@PaymentMethodRef_ListID"
                                End If
                                If childtableRecord.PaymentMethodRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@PaymentMethodRef_FullName", childtableRecord.PaymentMethodRef_FullName)
                                    strsqlF = strsqlF & ",PaymentMethodRef_FullName"
                                    strsqlv = strsqlv & ",@PaymentMethodRef_FullName"
                                End If
                                If childtableRecord.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", childtableRecord.ClassRef_ListID)
                                    strsqlF = strsqlF & ",ClassRef_ListID"
                                    strsqlv = strsqlv & ",@ClassRef_ListID"
                                End If
                                If childtableRecord.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", childtableRecord.ClassRef_FullName)
                                    strsqlF = strsqlF & ",ClassRef_FullName"
                                    strsqlv = strsqlv & ",@ClassRef_FullName"
                                End If
                                If childtableRecord.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(childtableRecord.Amount, Globalization.CultureInfo.InvariantCulture))
                                    strsqlF = strsqlF & ",Amount"
                                    strsqlv = strsqlv & ",@Amount"
                                End If
                                If childtableRecord.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", childtableRecord.PARENT_IDKEY)
                                    strsqlF = strsqlF & ",PARENT_IDKEY"
                                    strsqlv = strsqlv & ",@PARENT_IDKEY"
                                End If
                                'Don't forget the SeqNo. If the table hasn't any other key field assign for ALL table.
                                'SeqNo is mandatory in this case.
                                If childtableRecord.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", childtableRecord.SeqNum.ToString)
                                    strsqlF = strsqlF & ",SeqNum"
                                    strsqlv = strsqlv & ",@SeqNum"
                                End If
                                'Insert one new record.
                                strsqlF = strsqlF.TrimStart(","c)
                                ' TrimStart drops the leading comma left when TxnType was empty.
                                ' Example: ",TxnID,TxnLineID,Amount" becomes
                                ' "TxnID,TxnLineID,Amount", and the placeholder list is trimmed
                                ' the same way so the two stay aligned.
                                strsqlv = strsqlv.TrimStart(","c)
                                SQLRecord = SQLRecord & strsqlF & " ) VALUES ( " & strsqlv & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = SQLRecord
                            End With
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next

                    Catch ex As Exception
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & tablerecord.TxnID & ". " & SQLRecord & " " & ex.Message, gMyName)
                        NewError(TableNameQB, "Populating Access", ex.Message, tablerecord.TxnID)
                    End Try
                Else
                    ' A parent whose reply had no deposit lines has its stored depositlineret rows
                    ' deleted, so lines removed in QuickBooks disappear from the table too.
                    DeleteChildRecordFromDB("depositlineret", tablerecord.TxnID)
                End If
            Next


        End If

    End Sub

    ''' <summary>
    ''' SQL Server writer, also used for Azure. Parent rows follow the same count, UPDATE or INSERT
    ''' steps as the Access writer, with SqlClient commands on oConnSQL. For each parent with child
    ''' rows, the delete and the inserts run between BEGIN TRANSACTION and COMMIT TRANSACTION sent
    ''' through ExecSQLServerTxnText, and an exception calls RollbackSQLServerTxn before logging.
    ''' Row and child failures are logged per record and do not stop the batch.
    ''' </summary>
    Private Sub SQLServerPopulate(_depositList As List(Of Deposit))
        Dim SQL As String = ""
        Dim strsqlF As String = ""
        Dim strsqlv As String = ""
        Dim SQLRecord As String = ""
        Dim recordCount As Object = 0

        For Each tempDeposit In _depositList
            Try
                'This will allow to kick out of the populate if we are waiting for the request to be finished and 
                'the user wants to cancel.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1

                SQLRecord = ""
                RaiseEvent StatusEvent("Sending to database: " & "Deposit")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                'Checking if the record already exist
                'The flag variable gSupportUserDataField is use to change this selection, in case the Accounting application has userdata field,
                'we can avoid performing this selection that is time consuming.
                'gAppendData = "app" returns something different than "",that mean the table is in not full refresh mode.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    'A "Select count(*)" is the fastest way to check if a record already exist on the database.
                    'But it only works with Access and Sqlserver. if we want to support multiple database, we need to use the recordcount 
                    'property "commandSQL.ExecuteScalar"
                    SQL = "SELECT COUNT(*) FROM deposit WHERE TxnID = @TxnID"
                    ' SqlClient binds @-prefixed parameters by name, so their order in the
                    ' collection does not matter in this writer.
                    commandSQL = New SqlClient.SqlCommand(SQL, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@TxnID", If(tempDeposit.TxnID, ""))
                    recordCount = commandSQL.ExecuteScalar
                    commandSQL.Dispose()
                End If

                'modify record by TxnID=
                If recordCount > 0 Then
                    ' Same SET building as the Access writer: blank fields keep their stored
                    ' values and LSData is always cleared.
                    SQLRecord = "UPDATE deposit Set "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If tempDeposit.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempDeposit.TimeCreated))
                            SQLRecord = SQLRecord & "TimeCreated=@TimeCreated"
                        End If
                        If tempDeposit.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempDeposit.TimeModified))
                            SQLRecord = SQLRecord & ",TimeModified=@TimeModified"
                        End If
                        If tempDeposit.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempDeposit.EditSequence)
                            SQLRecord = SQLRecord & ",EditSequence=@EditSequence"
                        End If
                        If tempDeposit.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(tempDeposit.TxnNumber))
                            SQLRecord = SQLRecord & ",TxnNumber=@TxnNumber"
                        End If
                        If tempDeposit.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(tempDeposit.TxnDate))
                            SQLRecord = SQLRecord & ",TxnDate=@TxnDate"
                        End If
                        If tempDeposit.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", tempDeposit.DepositToAccountRef_ListID)
                            SQLRecord = SQLRecord & ",DepositToAccountRef_ListID=@DepositToAccountRef_ListID"
                        End If
                        If tempDeposit.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", tempDeposit.DepositToAccountRef_FullName)
                            SQLRecord = SQLRecord & ",DepositToAccountRef_FullName=@DepositToAccountRef_FullName"
                        End If
                        If tempDeposit.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", tempDeposit.Memo)
                            SQLRecord = SQLRecord & ",[Memo]=@FooMemo"
                        End If
                        If tempDeposit.DepositTotal <> "" Then
                            .Parameters.AddWithValue("@DepositTotal", Convert.ToDecimal(tempDeposit.DepositTotal, Globalization.CultureInfo.InvariantCulture))
                            SQLRecord = SQLRecord & ",DepositTotal=@DepositTotal"
                        End If
                        If tempDeposit.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", tempDeposit.CurrencyRef_ListID)
                            SQLRecord = SQLRecord & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If tempDeposit.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", tempDeposit.CurrencyRef_FullName)
                            SQLRecord = SQLRecord & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        If tempDeposit.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(tempDeposit.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            SQLRecord = SQLRecord & ",ExchangeRate=@ExchangeRate"
                        End If
                        If tempDeposit.DepositTotalInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@DepositTotalInHomeCurrency", Convert.ToDecimal(tempDeposit.DepositTotalInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            SQLRecord = SQLRecord & ",DepositTotalInHomeCurrency=@DepositTotalInHomeCurrency"
                        End If
                        If tempDeposit.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", tempDeposit.ExternalGUID)
                            SQLRecord = SQLRecord & ",ExternalGUID=@ExternalGUID"
                        End If
                        .Parameters.AddWithValue("@LSData", "")
                        SQLRecord = SQLRecord & ",LSData=@LSData"
                        'This is only for QuickBooks that supports UserData
                        If tempDeposit.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempDeposit.UserData)
                            SQLRecord = SQLRecord & ",UserData=@UserData"
                        End If
                        'Key to update
                        .Parameters.AddWithValue("@TxnID", If(tempDeposit.TxnID, ""))
                        SQLRecord = SQLRecord & " WHERE TxnID=@TxnID"
                        ' Example: with TimeCreated empty, "Set ,TimeModified=..." becomes "Set
                        ' TimeModified=...".
                        SQLRecord = SQLRecord.Replace("UPDATE deposit Set ,", "UPDATE deposit Set ")
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = SQLRecord
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated += 1
                Else
                    'Add record by INSERT INTO
                    strsqlF = "" : strsqlv = ""
                    ' INSERT built as in the Access writer; blank fields are left out of both the
                    ' column list and the value list.
                    SQLRecord = "INSERT INTO deposit ( "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If tempDeposit.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", tempDeposit.TxnID)
                            strsqlF = strsqlF & "TxnID"
                            strsqlv = strsqlv & "@TxnID"
                        End If
                        If tempDeposit.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempDeposit.TimeCreated))
                            strsqlF = strsqlF & ",TimeCreated"
                            strsqlv = strsqlv & ",@TimeCreated"
                        End If
                        If tempDeposit.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempDeposit.TimeModified))
                            strsqlF = strsqlF & ",TimeModified"
                            strsqlv = strsqlv & ",@TimeModified"
                        End If
                        If tempDeposit.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempDeposit.EditSequence)
                            strsqlF = strsqlF & ",EditSequence"
                            strsqlv = strsqlv & ",@EditSequence"
                        End If
                        If tempDeposit.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(tempDeposit.TxnNumber))
                            strsqlF = strsqlF & ",TxnNumber"
                            strsqlv = strsqlv & ",@TxnNumber"
                        End If
                        If tempDeposit.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(tempDeposit.TxnDate))
                            strsqlF = strsqlF & ",TxnDate"
                            strsqlv = strsqlv & ",@TxnDate"
                        End If
                        If tempDeposit.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", tempDeposit.DepositToAccountRef_ListID)
                            strsqlF = strsqlF & ",DepositToAccountRef_ListID"
                            strsqlv = strsqlv & ",@DepositToAccountRef_ListID"
                        End If
                        If tempDeposit.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", tempDeposit.DepositToAccountRef_FullName)
                            strsqlF = strsqlF & ",DepositToAccountRef_FullName"
                            strsqlv = strsqlv & ",@DepositToAccountRef_FullName"
                        End If
                        If tempDeposit.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", tempDeposit.Memo)
                            strsqlF = strsqlF & ",[Memo]"
                            strsqlv = strsqlv & ",@FooMemo"
                        End If
                        If tempDeposit.DepositTotal <> "" Then
                            .Parameters.AddWithValue("@DepositTotal", Convert.ToDecimal(tempDeposit.DepositTotal, Globalization.CultureInfo.InvariantCulture))
                            strsqlF = strsqlF & ",DepositTotal"
                            strsqlv = strsqlv & ",@DepositTotal"
                        End If
                        If tempDeposit.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", tempDeposit.CurrencyRef_ListID)
                            strsqlF = strsqlF & ",CurrencyRef_ListID"
                            strsqlv = strsqlv & ",@CurrencyRef_ListID"
                        End If
                        If tempDeposit.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", tempDeposit.CurrencyRef_FullName)
                            strsqlF = strsqlF & ",CurrencyRef_FullName"
                            strsqlv = strsqlv & ",@CurrencyRef_FullName"
                        End If
                        If tempDeposit.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(tempDeposit.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            strsqlF = strsqlF & ",ExchangeRate"
                            strsqlv = strsqlv & ",@ExchangeRate"
                        End If
                        If tempDeposit.DepositTotalInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@DepositTotalInHomeCurrency", Convert.ToDecimal(tempDeposit.DepositTotalInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            strsqlF = strsqlF & ",DepositTotalInHomeCurrency"
                            strsqlv = strsqlv & ",@DepositTotalInHomeCurrency"
                        End If
                        If tempDeposit.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", tempDeposit.ExternalGUID)
                            strsqlF = strsqlF & ",ExternalGUID"
                            strsqlv = strsqlv & ",@ExternalGUID"
                        End If
                        If tempDeposit.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempDeposit.UserData)
                            strsqlF = strsqlF & ",UserData"
                            strsqlv = strsqlv & ",@UserData"
                        End If
                        SQLRecord = SQLRecord & strsqlF & " ) VALUES ( " & strsqlv & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = SQLRecord
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' Disposes the command the failed statement left open; the batch then moves on to
                ' the next deposit.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & tempDeposit.TxnID & ". " & SQLRecord & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, tempDeposit.TxnID)
            End Try
        Next

        ' Child passes as in the Access writer, but each parent's replacement is wrapped in a
        ' transaction.
        If gSupportSubTablesPopulate Then
            'Populate
            For Each tablerecord In _depositList
                If tablerecord.cashBackInfoRetList.Count > 0 Then

                    Try

                        'This will allow to kick out of the populate if we are waiting for the request to be finished and 
                        'the user wants to cancel.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        'using direct update query strategy. Deleting all childrecord in database, inserting all new childrecord.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        ' The cancel check sits before BEGIN TRANSACTION, so leaving on cancel
                        ' never leaves a transaction open. This delete and the inserts below come
                        ' between that BEGIN and the COMMIT after the loop; on an exception
                        ' RollbackSQLServerTxn is called before logging.
                        DeleteChildRecordFromDB("cashbackinforet", tablerecord.TxnID)

                        RaiseEvent StatusEvent("Sending to database: CashBackInfoRet")

                        Dim SubtableCount As Long
                        SubtableCount = 0
                        Dim totalRecordsSubtable As Long
                        totalRecordsSubtable = tablerecord.cashBackInfoRetList.Count
                        For Each childtableRecord In tablerecord.cashBackInfoRetList
                            SubtableCount += 1
                            RaiseEvent RecordEvent(SubtableCount, totalRecordsSubtable)
                            strsqlF = "" : strsqlv = ""
                            SQLRecord = "INSERT INTO cashbackinforet ( "
                            commandSQL = New SqlClient.SqlCommand
                            With commandSQL
                                .Parameters.Clear()
                                If childtableRecord.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", childtableRecord.TxnLineID)
                                    strsqlF = strsqlF & "TxnLineID"
                                    strsqlv = strsqlv & "@TxnLineID"
                                End If
                                If childtableRecord.AccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_ListID", childtableRecord.AccountRef_ListID)
                                    strsqlF = strsqlF & ",AccountRef_ListID"
                                    strsqlv = strsqlv & ",@AccountRef_ListID"
                                End If
                                If childtableRecord.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", childtableRecord.AccountRef_FullName)
                                    strsqlF = strsqlF & ",AccountRef_FullName"
                                    strsqlv = strsqlv & ",@AccountRef_FullName"
                                End If
                                If childtableRecord.Memo <> "" Then
                                    .Parameters.AddWithValue("@FooMemo", childtableRecord.Memo)
                                    strsqlF = strsqlF & ",[Memo]"
                                    strsqlv = strsqlv & ",@FooMemo"
                                End If
                                If childtableRecord.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(childtableRecord.Amount, Globalization.CultureInfo.InvariantCulture))
                                    strsqlF = strsqlF & ",Amount"
                                    strsqlv = strsqlv & ",@Amount"
                                End If
                                If childtableRecord.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", childtableRecord.PARENT_IDKEY)
                                    strsqlF = strsqlF & ",PARENT_IDKEY"
                                    strsqlv = strsqlv & ",@PARENT_IDKEY"
                                End If
                                'Don't forget the SeqNo. If the table hasn't any other key field assign for ALL table.
                                'SeqNo is mandatory in this case.
                                If childtableRecord.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", childtableRecord.SeqNum.ToString)
                                    strsqlF = strsqlF & ",SeqNum"
                                    strsqlv = strsqlv & ",@SeqNum"
                                End If
                                'Insert one new record.
                                SQLRecord = SQLRecord & strsqlF & " ) VALUES ( " & strsqlv & " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = SQLRecord
                            End With
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()
                        Next
                        ' COMMIT is sent only after the last child insert for this parent
                        ' succeeds.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")

                    Catch ex As Exception
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        RollbackSQLServerTxn()
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & tablerecord.TxnID & ". " & SQLRecord & " " & ex.Message, gMyName)
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, tablerecord.TxnID)
                    End Try
                Else
                    ' With no cash-back rows in the reply, the stored ones are deleted outside any
                    ' transaction.
                    DeleteChildRecordFromDB("cashbackinforet", tablerecord.TxnID)
                End If
            Next
            For Each tablerecord In _depositList
                If tablerecord.depositLineRetList.Count > 0 Then

                    Try

                        'This will allow to kick out of the populate if we are waiting for the request to be finished and 
                        'the user wants to cancel.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        'using direct update query strategy. Deleting all childrecord in database, inserting all new childrecord.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        ' Same transaction bracket as the cash-back pass, for this parent's
                        ' depositlineret rows.
                        DeleteChildRecordFromDB("depositlineret", tablerecord.TxnID)

                        RaiseEvent StatusEvent("Sending to database: DepositLineRet")

                        Dim SubtableCount As Long
                        SubtableCount = 0
                        Dim totalRecordsSubtable As Long
                        totalRecordsSubtable = tablerecord.depositLineRetList.Count
                        For Each childtableRecord In tablerecord.depositLineRetList
                            SubtableCount += 1
                            RaiseEvent RecordEvent(SubtableCount, totalRecordsSubtable)
                            strsqlF = "" : strsqlv = ""
                            SQLRecord = "INSERT INTO depositlineret ( "
                            commandSQL = New SqlClient.SqlCommand
                            With commandSQL
                                .Parameters.Clear()
                                If childtableRecord.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", childtableRecord.TxnType)
                                    strsqlF = strsqlF & "TxnType"
                                    strsqlv = strsqlv & "@TxnType"
                                End If
                                If childtableRecord.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", childtableRecord.TxnID)
                                    strsqlF = strsqlF & ",TxnID"
                                    strsqlv = strsqlv & ",@TxnID"
                                End If
                                If childtableRecord.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", childtableRecord.TxnLineID)
                                    strsqlF = strsqlF & ",TxnLineID"
                                    strsqlv = strsqlv & ",@TxnLineID"
                                End If
                                If childtableRecord.PaymentTxnLineID <> "" Then
                                    .Parameters.AddWithValue("@PaymentTxnLineID", childtableRecord.PaymentTxnLineID)
                                    strsqlF = strsqlF & ",PaymentTxnLineID"
                                    strsqlv = strsqlv & ",@PaymentTxnLineID"
                                End If
                                If childtableRecord.EntityRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@EntityRef_ListID", childtableRecord.EntityRef_ListID)
                                    strsqlF = strsqlF & ",EntityRef_ListID"
                                    strsqlv = strsqlv & ",@EntityRef_ListID"
                                End If
                                If childtableRecord.EntityRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@EntityRef_FullName", childtableRecord.EntityRef_FullName)
                                    strsqlF = strsqlF & ",EntityRef_FullName"
                                    strsqlv = strsqlv & ",@EntityRef_FullName"
                                End If
                                If childtableRecord.AccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_ListID", childtableRecord.AccountRef_ListID)
                                    strsqlF = strsqlF & ",AccountRef_ListID"
                                    strsqlv = strsqlv & ",@AccountRef_ListID"
                                End If
                                If childtableRecord.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", childtableRecord.AccountRef_FullName)
                                    strsqlF = strsqlF & ",AccountRef_FullName"
                                    strsqlv = strsqlv & ",@AccountRef_FullName"
                                End If
                                If childtableRecord.Memo <> "" Then
                                    .Parameters.AddWithValue("@FooMemo", childtableRecord.Memo)
                                    strsqlF = strsqlF & ",[Memo]"
                                    strsqlv = strsqlv & ",@FooMemo"
                                End If
                                If childtableRecord.CheckNumber <> "" Then
                                    .Parameters.AddWithValue("@CheckNumber", childtableRecord.CheckNumber)
                                    strsqlF = strsqlF & ",CheckNumber"
                                    strsqlv = strsqlv & ",@CheckNumber"
                                End If
                                If childtableRecord.PaymentMethodRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@PaymentMethodRef_ListID", childtableRecord.PaymentMethodRef_ListID)
                                    strsqlF = strsqlF & ",PaymentMethodRef_ListID"
                                    strsqlv = strsqlv & ",@PaymentMethodRef_ListID"
                                End If
                                If childtableRecord.PaymentMethodRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@PaymentMethodRef_FullName", childtableRecord.PaymentMethodRef_FullName)
                                    strsqlF = strsqlF & ",PaymentMethodRef_FullName"
                                    strsqlv = strsqlv & ",@PaymentMethodRef_FullName"
                                End If
                                If childtableRecord.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", childtableRecord.ClassRef_ListID)
                                    strsqlF = strsqlF & ",ClassRef_ListID"
                                    strsqlv = strsqlv & ",@ClassRef_ListID"
                                End If
                                If childtableRecord.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", childtableRecord.ClassRef_FullName)
                                    strsqlF = strsqlF & ",ClassRef_FullName"
                                    strsqlv = strsqlv & ",@ClassRef_FullName"
                                End If
                                If childtableRecord.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(childtableRecord.Amount, Globalization.CultureInfo.InvariantCulture))
                                    strsqlF = strsqlF & ",Amount"
                                    strsqlv = strsqlv & ",@Amount"
                                End If
                                If childtableRecord.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", childtableRecord.PARENT_IDKEY)
                                    strsqlF = strsqlF & ",PARENT_IDKEY"
                                    strsqlv = strsqlv & ",@PARENT_IDKEY"
                                End If
                                'Don't forget the SeqNo. If the table hasn't any other key field assign for ALL table.
                                'SeqNo is mandatory in this case.
                                If childtableRecord.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", childtableRecord.SeqNum.ToString)
                                    strsqlF = strsqlF & ",SeqNum"
                                    strsqlv = strsqlv & ",@SeqNum"
                                End If
                                'Insert one new record.
                                strsqlF = strsqlF.TrimStart(","c)
                                ' Leading comma trimmed as in the Access writer when TxnType is
                                ' empty.
                                strsqlv = strsqlv.TrimStart(","c)
                                SQLRecord = SQLRecord & strsqlF & " ) VALUES ( " & strsqlv & " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = SQLRecord
                            End With
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()
                        Next
                        ExecSQLServerTxnText("COMMIT TRANSACTION")

                    Catch ex As Exception
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        ' Rollback is attempted before logging, and the loop carries on with the
                        ' next parent.
                        RollbackSQLServerTxn()
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & tablerecord.TxnID & ". " & SQLRecord & " " & ex.Message, gMyName)
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, tablerecord.TxnID)
                    End Try
                Else
                    ' A parent with no deposit lines has its stored lines deleted without a
                    ' transaction.
                    DeleteChildRecordFromDB("depositlineret", tablerecord.TxnID)
                End If
            Next


        End If

    End Sub

    Private Sub MySQLServerPopulate(_depositList As List(Of Deposit))
        Dim SQL As String = ""
        Dim strsqlF As String = ""
        Dim strsqlv As String = ""
        Dim SQLRecord As String = ""
        Dim recordCount As Object = 0

        For Each tempDeposit In _depositList
            Try
                'This will allow to kick out of the populate if we are waiting for the request to be finished and 
                'the user wants to cancel.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1

                SQLRecord = ""
                RaiseEvent StatusEvent("Sending to database: " & "Deposit")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                'Checking if the record already exist
                'The flag variable gSupportUserDataField is use to change this selection, in case the Accounting application has userdata field,
                'we can avoid performing this selection that is time consuming.
                'gAppendData = "app" returns something different than "",that mean the table is in not full refresh mode.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    'A "Select count(*)" is the fastest way to check if a record already exist on the database.
                    'But it only works with Access and Sqlserver. if we want to support multiple database, we need to use the recordcount 
                    'property "commandMySQL.ExecuteScalar"
                    SQL = "SELECT COUNT(*) FROM deposit WHERE TxnID = @TxnID"
                    ' MySqlClient binds the @-prefixed parameters by name.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(SQL, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@TxnID", If(tempDeposit.TxnID, ""))
                    recordCount = commandMySQL.ExecuteScalar
                    commandMySQL.Dispose()
                End If

                'modify record by TxnID=
                If recordCount > 0 Then
                    SQLRecord = "UPDATE deposit Set "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If tempDeposit.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempDeposit.TimeCreated))
                            SQLRecord = SQLRecord & "TimeCreated=@TimeCreated"
                        End If
                        If tempDeposit.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempDeposit.TimeModified))
                            SQLRecord = SQLRecord & ",TimeModified=@TimeModified"
                        End If
                        If tempDeposit.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempDeposit.EditSequence)
                            SQLRecord = SQLRecord & ",EditSequence=@EditSequence"
                        End If
                        If tempDeposit.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(tempDeposit.TxnNumber))
                            SQLRecord = SQLRecord & ",TxnNumber=@TxnNumber"
                        End If
                        If tempDeposit.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(tempDeposit.TxnDate))
                            SQLRecord = SQLRecord & ",TxnDate=@TxnDate"
                        End If
                        If tempDeposit.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", tempDeposit.DepositToAccountRef_ListID)
                            SQLRecord = SQLRecord & ",DepositToAccountRef_ListID=@DepositToAccountRef_ListID"
                        End If
                        If tempDeposit.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", tempDeposit.DepositToAccountRef_FullName)
                            SQLRecord = SQLRecord & ",DepositToAccountRef_FullName=@DepositToAccountRef_FullName"
                        End If
                        If tempDeposit.Memo <> "" Then
                            ' Memo is not bracketed here; MySQL quotes identifiers with backticks,
                            ' not square brackets.
                            .Parameters.AddWithValue("@Memo", tempDeposit.Memo)
                            SQLRecord = SQLRecord & ",Memo=@Memo"
                        End If
                        If tempDeposit.DepositTotal <> "" Then
                            .Parameters.AddWithValue("@DepositTotal", Convert.ToDecimal(tempDeposit.DepositTotal, Globalization.CultureInfo.InvariantCulture))
                            SQLRecord = SQLRecord & ",DepositTotal=@DepositTotal"
                        End If
                        If tempDeposit.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", tempDeposit.CurrencyRef_ListID)
                            SQLRecord = SQLRecord & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If tempDeposit.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", tempDeposit.CurrencyRef_FullName)
                            SQLRecord = SQLRecord & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        If tempDeposit.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(tempDeposit.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            SQLRecord = SQLRecord & ",ExchangeRate=@ExchangeRate"
                        End If
                        If tempDeposit.DepositTotalInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@DepositTotalInHomeCurrency", Convert.ToDecimal(tempDeposit.DepositTotalInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            SQLRecord = SQLRecord & ",DepositTotalInHomeCurrency=@DepositTotalInHomeCurrency"
                        End If
                        If tempDeposit.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", tempDeposit.ExternalGUID)
                            SQLRecord = SQLRecord & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' LSData is cleared on every update, as in the other writers.
                        .Parameters.AddWithValue("@LSData", "")
                        SQLRecord = SQLRecord & ",LSData=@LSData"
                        'This is only for QuickBooks that supports UserData
                        If tempDeposit.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempDeposit.UserData)
                            SQLRecord = SQLRecord & ",UserData=@UserData"
                        End If
                        'Key to update
                        .Parameters.AddWithValue("@TxnID", If(tempDeposit.TxnID, ""))
                        SQLRecord = SQLRecord & " WHERE TxnID=@TxnID"
                        ' Removes the comma left by an empty TimeCreated.
                        SQLRecord = SQLRecord.Replace("UPDATE deposit Set ,", "UPDATE deposit Set ")
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = SQLRecord
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated += 1
                Else
                    'Add record by INSERT INTO
                    strsqlF = "" : strsqlv = ""
                    ' INSERT assembled from non-empty fields only; LSData is not part of it.
                    SQLRecord = "INSERT INTO deposit ( "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If tempDeposit.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", tempDeposit.TxnID)
                            strsqlF = strsqlF & "TxnID"
                            strsqlv = strsqlv & "@TxnID"
                        End If
                        If tempDeposit.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(tempDeposit.TimeCreated))
                            strsqlF = strsqlF & ",TimeCreated"
                            strsqlv = strsqlv & ",@TimeCreated"
                        End If
                        If tempDeposit.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(tempDeposit.TimeModified))
                            strsqlF = strsqlF & ",TimeModified"
                            strsqlv = strsqlv & ",@TimeModified"
                        End If
                        If tempDeposit.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", tempDeposit.EditSequence)
                            strsqlF = strsqlF & ",EditSequence"
                            strsqlv = strsqlv & ",@EditSequence"
                        End If
                        If tempDeposit.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(tempDeposit.TxnNumber))
                            strsqlF = strsqlF & ",TxnNumber"
                            strsqlv = strsqlv & ",@TxnNumber"
                        End If
                        If tempDeposit.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(tempDeposit.TxnDate))
                            strsqlF = strsqlF & ",TxnDate"
                            strsqlv = strsqlv & ",@TxnDate"
                        End If
                        If tempDeposit.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", tempDeposit.DepositToAccountRef_ListID)
                            strsqlF = strsqlF & ",DepositToAccountRef_ListID"
                            strsqlv = strsqlv & ",@DepositToAccountRef_ListID"
                        End If
                        If tempDeposit.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", tempDeposit.DepositToAccountRef_FullName)
                            strsqlF = strsqlF & ",DepositToAccountRef_FullName"
                            strsqlv = strsqlv & ",@DepositToAccountRef_FullName"
                        End If
                        If tempDeposit.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", tempDeposit.Memo)
                            strsqlF = strsqlF & ",Memo"
                            strsqlv = strsqlv & ",@Memo"
                        End If
                        If tempDeposit.DepositTotal <> "" Then
                            .Parameters.AddWithValue("@DepositTotal", Convert.ToDecimal(tempDeposit.DepositTotal, Globalization.CultureInfo.InvariantCulture))
                            strsqlF = strsqlF & ",DepositTotal"
                            strsqlv = strsqlv & ",@DepositTotal"
                        End If
                        If tempDeposit.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", tempDeposit.CurrencyRef_ListID)
                            strsqlF = strsqlF & ",CurrencyRef_ListID"
                            strsqlv = strsqlv & ",@CurrencyRef_ListID"
                        End If
                        If tempDeposit.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", tempDeposit.CurrencyRef_FullName)
                            strsqlF = strsqlF & ",CurrencyRef_FullName"
                            strsqlv = strsqlv & ",@CurrencyRef_FullName"
                        End If
                        If tempDeposit.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(tempDeposit.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            strsqlF = strsqlF & ",ExchangeRate"
                            strsqlv = strsqlv & ",@ExchangeRate"
                        End If
                        If tempDeposit.DepositTotalInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@DepositTotalInHomeCurrency", Convert.ToDecimal(tempDeposit.DepositTotalInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            strsqlF = strsqlF & ",DepositTotalInHomeCurrency"
                            strsqlv = strsqlv & ",@DepositTotalInHomeCurrency"
                        End If
                        If tempDeposit.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", tempDeposit.ExternalGUID)
                            strsqlF = strsqlF & ",ExternalGUID"
                            strsqlv = strsqlv & ",@ExternalGUID"
                        End If
                        If tempDeposit.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", tempDeposit.UserData)
                            strsqlF = strsqlF & ",UserData"
                            strsqlv = strsqlv & ",@UserData"
                        End If
                        SQLRecord = SQLRecord & strsqlF & " ) VALUES ( " & strsqlv & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = SQLRecord
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' The failing row is logged with its SQL text and the next deposit is processed.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & tempDeposit.TxnID & ". " & SQLRecord & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, tempDeposit.TxnID)
            End Try
        Next

        ' Lines are written after all parents. A parent with an empty list only has its stored
        ' lines deleted, by the Else branch of the block.
        If gSupportSubTablesPopulate Then
            'Populate
            For Each tablerecord In _depositList
                If tablerecord.cashBackInfoRetList.Count > 0 Then

                    Try

                        'This will allow to kick out of the populate if we are waiting for the request to be finished and 
                        'the user wants to cancel.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        'using direct update query strategy. Deleting all childrecord in database, inserting all new childrecord.
                        ExecMySQLTxnText("START TRANSACTION")
                        ' Cancel is checked before START TRANSACTION, so no transaction is open on
                        ' exit. The delete and the inserts for this parent run inside it until
                        ' COMMIT.
                        DeleteChildRecordFromDB("cashbackinforet", tablerecord.TxnID)

                        RaiseEvent StatusEvent("Sending to database: CashBackInfoRet")

                        Dim SubtableCount As Long
                        SubtableCount = 0
                        Dim totalRecordsSubtable As Long
                        totalRecordsSubtable = tablerecord.cashBackInfoRetList.Count
                        For Each childtableRecord In tablerecord.cashBackInfoRetList
                            SubtableCount += 1
                            RaiseEvent RecordEvent(SubtableCount, totalRecordsSubtable)
                            strsqlF = "" : strsqlv = ""
                            SQLRecord = "INSERT INTO cashbackinforet ( "
                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                If childtableRecord.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", childtableRecord.TxnLineID)
                                    strsqlF = strsqlF & "TxnLineID"
                                    strsqlv = strsqlv & "@TxnLineID"
                                End If
                                If childtableRecord.AccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_ListID", childtableRecord.AccountRef_ListID)
                                    strsqlF = strsqlF & ",AccountRef_ListID"
                                    strsqlv = strsqlv & ",@AccountRef_ListID"
                                End If
                                If childtableRecord.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", childtableRecord.AccountRef_FullName)
                                    strsqlF = strsqlF & ",AccountRef_FullName"
                                    strsqlv = strsqlv & ",@AccountRef_FullName"
                                End If
                                If childtableRecord.Memo <> "" Then
                                    .Parameters.AddWithValue("@Memo", childtableRecord.Memo)
                                    strsqlF = strsqlF & ",Memo"
                                    strsqlv = strsqlv & ",@Memo"
                                End If
                                If childtableRecord.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(childtableRecord.Amount, Globalization.CultureInfo.InvariantCulture))
                                    strsqlF = strsqlF & ",Amount"
                                    strsqlv = strsqlv & ",@Amount"
                                End If
                                If childtableRecord.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", childtableRecord.PARENT_IDKEY)
                                    strsqlF = strsqlF & ",PARENT_IDKEY"
                                    strsqlv = strsqlv & ",@PARENT_IDKEY"
                                End If
                                'Don't forget the SeqNo. If the table hasn't any other key field assign for ALL table.
                                'SeqNo is mandatory in this case.
                                If childtableRecord.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", childtableRecord.SeqNum.ToString)
                                    strsqlF = strsqlF & ",SeqNum"
                                    strsqlv = strsqlv & ",@SeqNum"
                                End If
                                'Insert one new record.
                                SQLRecord = SQLRecord & strsqlF & " ) VALUES ( " & strsqlv & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = SQLRecord
                            End With
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Next
                        ExecMySQLTxnText("COMMIT")

                    Catch ex As Exception
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        ' Rollback is attempted before logging, and the next parent is processed.
                        RollbackMySQLTxn()
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & tablerecord.TxnID & ". " & SQLRecord & " " & ex.Message, gMyName)
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, tablerecord.TxnID)
                    End Try
                Else
                    DeleteChildRecordFromDB("cashbackinforet", tablerecord.TxnID)
                End If
            Next
            For Each tablerecord In _depositList
                If tablerecord.depositLineRetList.Count > 0 Then

                    Try

                        'This will allow to kick out of the populate if we are waiting for the request to be finished and 
                        'the user wants to cancel.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        'using direct update query strategy. Deleting all childrecord in database, inserting all new childrecord.
                        ExecMySQLTxnText("START TRANSACTION")
                        ' Same bracket for the depositlineret rows of this parent.
                        DeleteChildRecordFromDB("depositlineret", tablerecord.TxnID)

                        RaiseEvent StatusEvent("Sending to database: DepositLineRet")

                        Dim SubtableCount As Long
                        SubtableCount = 0
                        Dim totalRecordsSubtable As Long
                        totalRecordsSubtable = tablerecord.depositLineRetList.Count
                        For Each childtableRecord In tablerecord.depositLineRetList
                            SubtableCount += 1
                            RaiseEvent RecordEvent(SubtableCount, totalRecordsSubtable)
                            strsqlF = "" : strsqlv = ""
                            SQLRecord = "INSERT INTO depositlineret ( "
                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                If childtableRecord.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", childtableRecord.TxnType)
                                    strsqlF = strsqlF & "TxnType"
                                    strsqlv = strsqlv & "@TxnType"
                                End If
                                If childtableRecord.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", childtableRecord.TxnID)
                                    strsqlF = strsqlF & ",TxnID"
                                    strsqlv = strsqlv & ",@TxnID"
                                End If
                                If childtableRecord.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", childtableRecord.TxnLineID)
                                    strsqlF = strsqlF & ",TxnLineID"
                                    strsqlv = strsqlv & ",@TxnLineID"
                                End If
                                If childtableRecord.PaymentTxnLineID <> "" Then
                                    .Parameters.AddWithValue("@PaymentTxnLineID", childtableRecord.PaymentTxnLineID)
                                    strsqlF = strsqlF & ",PaymentTxnLineID"
                                    strsqlv = strsqlv & ",@PaymentTxnLineID"
                                End If
                                If childtableRecord.EntityRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@EntityRef_ListID", childtableRecord.EntityRef_ListID)
                                    strsqlF = strsqlF & ",EntityRef_ListID"
                                    strsqlv = strsqlv & ",@EntityRef_ListID"
                                End If
                                If childtableRecord.EntityRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@EntityRef_FullName", childtableRecord.EntityRef_FullName)
                                    strsqlF = strsqlF & ",EntityRef_FullName"
                                    strsqlv = strsqlv & ",@EntityRef_FullName"
                                End If
                                If childtableRecord.AccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_ListID", childtableRecord.AccountRef_ListID)
                                    strsqlF = strsqlF & ",AccountRef_ListID"
                                    strsqlv = strsqlv & ",@AccountRef_ListID"
                                End If
                                If childtableRecord.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", childtableRecord.AccountRef_FullName)
                                    strsqlF = strsqlF & ",AccountRef_FullName"
                                    strsqlv = strsqlv & ",@AccountRef_FullName"
                                End If
                                If childtableRecord.Memo <> "" Then
                                    .Parameters.AddWithValue("@Memo", childtableRecord.Memo)
                                    strsqlF = strsqlF & ",Memo"
                                    strsqlv = strsqlv & ",@Memo"
                                End If
                                If childtableRecord.CheckNumber <> "" Then
                                    .Parameters.AddWithValue("@CheckNumber", childtableRecord.CheckNumber)
                                    strsqlF = strsqlF & ",CheckNumber"
                                    strsqlv = strsqlv & ",@CheckNumber"
                                End If
                                If childtableRecord.PaymentMethodRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@PaymentMethodRef_ListID", childtableRecord.PaymentMethodRef_ListID)
                                    strsqlF = strsqlF & ",PaymentMethodRef_ListID"
                                    strsqlv = strsqlv & ",@PaymentMethodRef_ListID"
                                End If
                                If childtableRecord.PaymentMethodRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@PaymentMethodRef_FullName", childtableRecord.PaymentMethodRef_FullName)
                                    strsqlF = strsqlF & ",PaymentMethodRef_FullName"
                                    strsqlv = strsqlv & ",@PaymentMethodRef_FullName"
                                End If
                                If childtableRecord.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", childtableRecord.ClassRef_ListID)
                                    strsqlF = strsqlF & ",ClassRef_ListID"
                                    strsqlv = strsqlv & ",@ClassRef_ListID"
                                End If
                                If childtableRecord.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", childtableRecord.ClassRef_FullName)
                                    strsqlF = strsqlF & ",ClassRef_FullName"
                                    strsqlv = strsqlv & ",@ClassRef_FullName"
                                End If
                                If childtableRecord.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(childtableRecord.Amount, Globalization.CultureInfo.InvariantCulture))
                                    strsqlF = strsqlF & ",Amount"
                                    strsqlv = strsqlv & ",@Amount"
                                End If
                                If childtableRecord.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", childtableRecord.PARENT_IDKEY)
                                    strsqlF = strsqlF & ",PARENT_IDKEY"
                                    strsqlv = strsqlv & ",@PARENT_IDKEY"
                                End If
                                'Don't forget the SeqNo. If the table hasn't any other key field assign for ALL table.
                                'SeqNo is mandatory in this case.
                                If childtableRecord.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", childtableRecord.SeqNum.ToString)
                                    strsqlF = strsqlF & ",SeqNum"
                                    strsqlv = strsqlv & ",@SeqNum"
                                End If
                                'Insert one new record.
                                strsqlF = strsqlF.TrimStart(","c)
                                ' Trims the comma left by an empty TxnType, keeping columns and
                                ' placeholders aligned.
                                strsqlv = strsqlv.TrimStart(","c)
                                SQLRecord = SQLRecord & strsqlF & " ) VALUES ( " & strsqlv & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = SQLRecord
                            End With
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Next
                        ExecMySQLTxnText("COMMIT")

                    Catch ex As Exception
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        RollbackMySQLTxn()
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & tablerecord.TxnID & ". " & SQLRecord & " " & ex.Message, gMyName)
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, tablerecord.TxnID)
                    End Try
                Else
                    ' Stored lines are deleted for a parent whose reply had none.
                    DeleteChildRecordFromDB("depositlineret", tablerecord.TxnID)
                End If
            Next


        End If

    End Sub

    ''' <summary>
    ''' Oracle writer. It follows the same steps as the other writers but with OracleCommand on
    ''' oConnOracle, placeholders written as :Name in the SQL and parameters created under the bare
    ''' name. TxnNumber is bound as text instead of being parsed to Integer, and no transaction
    ''' surrounds the child replacement. Failures are logged per record and the batch continues.
    ''' </summary>
    Private Sub OraclePopulate(_depositList As List(Of Deposit))
        Dim SQL As String = ""
        Dim strsqlF As String = ""
        Dim strsqlv As String = ""
        Dim SQLRecord As String = ""
        Dim recordCount As Object = 0

        For Each tempDeposit In _depositList
            Try
                'This will allow to kick out of the populate if we are waiting for the request to be finished and 
                'the user wants to cancel.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent += 1

                SQLRecord = ""
                RaiseEvent StatusEvent("Sending to database: " & "Deposit")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                'Checking if the record already exist
                'The flag variable gSupportUserDataField is use to change this selection, in case the Accounting application has userdata field,
                'we can avoid performing this selection that is time consuming.
                'gAppendData = "app" returns something different than "",that mean the table is in not full refresh mode.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    'A "Select count(*)" is the fastest way to check if a record already exist on the database.
                    'But it only works with Access and Sqlserver. if we want to support multiple database, we need to use the recordcount 
                    'property "commandOracle.ExecuteScalar"
                    SQL = "SELECT COUNT(*) FROM deposit WHERE TxnID = :TxnID"
                    ' COUNT(*) comes back as a boxed number that the late-bound recordCount > 0
                    ' below compares.
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(SQL, oConnOracle)
                    ' The parameter is named TxnID without the colon; the :TxnID placeholder in
                    ' the text refers to it.
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", If(tempDeposit.TxnID, "")))
                    recordCount = commandOracle.ExecuteScalar
                    commandOracle.Dispose()
                End If

                'modify record by TxnID=
                If recordCount > 0 Then
                    ' Same SET rules as the other writers: blank fields are left untouched and
                    ' LSData is cleared.
                    SQLRecord = "UPDATE deposit Set "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If tempDeposit.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(tempDeposit.TimeCreated)))
                            SQLRecord = SQLRecord & "TimeCreated=:TimeCreated"
                        End If
                        If tempDeposit.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(tempDeposit.TimeModified)))
                            SQLRecord = SQLRecord & ",TimeModified=:TimeModified"
                        End If
                        If tempDeposit.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", tempDeposit.EditSequence))
                            SQLRecord = SQLRecord & ",EditSequence=:EditSequence"
                        End If
                        If tempDeposit.TxnNumber <> "" Then
                            ' TxnNumber is bound as its text; conversion to the column type is
                            ' left to the database.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnNumber", tempDeposit.TxnNumber))
                            SQLRecord = SQLRecord & ",TxnNumber=:TxnNumber"
                        End If
                        If tempDeposit.TxnDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(tempDeposit.TxnDate)))
                            SQLRecord = SQLRecord & ",TxnDate=:TxnDate"
                        End If
                        If tempDeposit.DepositToAccountRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DepositToAccountRef_ListID", tempDeposit.DepositToAccountRef_ListID))
                            SQLRecord = SQLRecord & ",DepositToAccountRef_ListID=:DepositToAccountRef_ListID"
                        End If
                        If tempDeposit.DepositToAccountRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DepositToAccountRef_FullName", tempDeposit.DepositToAccountRef_FullName))
                            SQLRecord = SQLRecord & ",DepositToAccountRef_FullName=:DepositToAccountRef_FullName"
                        End If
                        If tempDeposit.Memo <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Memo", tempDeposit.Memo))
                            SQLRecord = SQLRecord & ",Memo=:Memo"
                        End If
                        If tempDeposit.DepositTotal <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DepositTotal", Convert.ToDecimal(tempDeposit.DepositTotal, Globalization.CultureInfo.InvariantCulture)))
                            SQLRecord = SQLRecord & ",DepositTotal=:DepositTotal"
                        End If
                        If tempDeposit.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", tempDeposit.CurrencyRef_ListID))
                            SQLRecord = SQLRecord & ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If
                        If tempDeposit.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", tempDeposit.CurrencyRef_FullName))
                            SQLRecord = SQLRecord & ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If
                        If tempDeposit.ExchangeRate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExchangeRate", Convert.ToDecimal(tempDeposit.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                            SQLRecord = SQLRecord & ",ExchangeRate=:ExchangeRate"
                        End If
                        If tempDeposit.DepositTotalInHomeCurrency <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DepositTotalInHomeCurrency", Convert.ToDecimal(tempDeposit.DepositTotalInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                            SQLRecord = SQLRecord & ",DepositTotalInHomeCurrency=:DepositTotalInHomeCurrency"
                        End If
                        If tempDeposit.ExternalGUID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", tempDeposit.ExternalGUID))
                            SQLRecord = SQLRecord & ",ExternalGUID=:ExternalGUID"
                        End If
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", ""))
                        SQLRecord = SQLRecord & ",LSData=:LSData"
                        'This is only for QuickBooks that supports UserData
                        If tempDeposit.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", tempDeposit.UserData))
                            SQLRecord = SQLRecord & ",UserData=:UserData"
                        End If
                        'Key to update
                        ' TxnID is added last to match the WHERE clause at the end of
                        ' SQLRecord, which positional binding requires.
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", If(tempDeposit.TxnID, "")))
                        SQLRecord = SQLRecord & " WHERE TxnID=:TxnID"
                        ' Same comma fix for an empty TimeCreated.
                        SQLRecord = SQLRecord.Replace("UPDATE deposit Set ,", "UPDATE deposit Set ")
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = SQLRecord
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated += 1
                Else
                    'Add record by INSERT INTO
                    strsqlF = "" : strsqlv = ""
                    ' Each parameter is added in the same If as its placeholder, so the order
                    ' matches for positional binding.
                    SQLRecord = "INSERT INTO deposit ( "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If tempDeposit.TxnID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", tempDeposit.TxnID))
                            strsqlF = strsqlF & "TxnID"
                            strsqlv = strsqlv & ":TxnID"
                        End If
                        If tempDeposit.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(tempDeposit.TimeCreated)))
                            strsqlF = strsqlF & ",TimeCreated"
                            strsqlv = strsqlv & ",:TimeCreated"
                        End If
                        If tempDeposit.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(tempDeposit.TimeModified)))
                            strsqlF = strsqlF & ",TimeModified"
                            strsqlv = strsqlv & ",:TimeModified"
                        End If
                        If tempDeposit.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", tempDeposit.EditSequence))
                            strsqlF = strsqlF & ",EditSequence"
                            strsqlv = strsqlv & ",:EditSequence"
                        End If
                        If tempDeposit.TxnNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnNumber", tempDeposit.TxnNumber))
                            strsqlF = strsqlF & ",TxnNumber"
                            strsqlv = strsqlv & ",:TxnNumber"
                        End If
                        If tempDeposit.TxnDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(tempDeposit.TxnDate)))
                            strsqlF = strsqlF & ",TxnDate"
                            strsqlv = strsqlv & ",:TxnDate"
                        End If
                        If tempDeposit.DepositToAccountRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DepositToAccountRef_ListID", tempDeposit.DepositToAccountRef_ListID))
                            strsqlF = strsqlF & ",DepositToAccountRef_ListID"
                            strsqlv = strsqlv & ",:DepositToAccountRef_ListID"
                        End If
                        If tempDeposit.DepositToAccountRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DepositToAccountRef_FullName", tempDeposit.DepositToAccountRef_FullName))
                            strsqlF = strsqlF & ",DepositToAccountRef_FullName"
                            strsqlv = strsqlv & ",:DepositToAccountRef_FullName"
                        End If
                        If tempDeposit.Memo <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Memo", tempDeposit.Memo))
                            strsqlF = strsqlF & ",Memo"
                            strsqlv = strsqlv & ",:Memo"
                        End If
                        If tempDeposit.DepositTotal <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DepositTotal", Convert.ToDecimal(tempDeposit.DepositTotal, Globalization.CultureInfo.InvariantCulture)))
                            strsqlF = strsqlF & ",DepositTotal"
                            strsqlv = strsqlv & ",:DepositTotal"
                        End If
                        If tempDeposit.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", tempDeposit.CurrencyRef_ListID))
                            strsqlF = strsqlF & ",CurrencyRef_ListID"
                            strsqlv = strsqlv & ",:CurrencyRef_ListID"
                        End If
                        If tempDeposit.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", tempDeposit.CurrencyRef_FullName))
                            strsqlF = strsqlF & ",CurrencyRef_FullName"
                            strsqlv = strsqlv & ",:CurrencyRef_FullName"
                        End If
                        If tempDeposit.ExchangeRate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExchangeRate", Convert.ToDecimal(tempDeposit.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                            strsqlF = strsqlF & ",ExchangeRate"
                            strsqlv = strsqlv & ",:ExchangeRate"
                        End If
                        If tempDeposit.DepositTotalInHomeCurrency <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DepositTotalInHomeCurrency", Convert.ToDecimal(tempDeposit.DepositTotalInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                            strsqlF = strsqlF & ",DepositTotalInHomeCurrency"
                            strsqlv = strsqlv & ",:DepositTotalInHomeCurrency"
                        End If
                        If tempDeposit.ExternalGUID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", tempDeposit.ExternalGUID))
                            strsqlF = strsqlF & ",ExternalGUID"
                            strsqlv = strsqlv & ",:ExternalGUID"
                        End If
                        If tempDeposit.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", tempDeposit.UserData))
                            strsqlF = strsqlF & ",UserData"
                            strsqlv = strsqlv & ",:UserData"
                        End If
                        SQLRecord = SQLRecord & strsqlF & " ) VALUES ( " & strsqlv & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = SQLRecord
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' The failing row is logged with its SQL text and the next deposit is processed.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & tempDeposit.TxnID & ". " & SQLRecord & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, tempDeposit.TxnID)
            End Try
        Next

        If gSupportSubTablesPopulate Then
            'Populate
            For Each tablerecord In _depositList
                If tablerecord.cashBackInfoRetList.Count > 0 Then

                    Try

                        'This will allow to kick out of the populate if we are waiting for the request to be finished and 
                        'the user wants to cancel.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        'using direct update query strategy. Deleting all childrecord in database, inserting all new childrecord.
                        DeleteChildRecordFromDB("cashbackinforet", tablerecord.TxnID)

                        ' Child passes as in the Access writer: delete then insert, each statement
                        ' on its own without a transaction.
                        RaiseEvent StatusEvent("Sending to database: CashBackInfoRet")

                        Dim SubtableCount As Long
                        SubtableCount = 0
                        Dim totalRecordsSubtable As Long
                        totalRecordsSubtable = tablerecord.cashBackInfoRetList.Count
                        For Each childtableRecord In tablerecord.cashBackInfoRetList
                            SubtableCount += 1
                            RaiseEvent RecordEvent(SubtableCount, totalRecordsSubtable)
                            strsqlF = "" : strsqlv = ""
                            SQLRecord = "INSERT INTO cashbackinforet ( "
                            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                If childtableRecord.TxnLineID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnLineID", childtableRecord.TxnLineID))
                                    strsqlF = strsqlF & "TxnLineID"
                                    strsqlv = strsqlv & ":TxnLineID"
                                End If
                                If childtableRecord.AccountRef_ListID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AccountRef_ListID", childtableRecord.AccountRef_ListID))
                                    strsqlF = strsqlF & ",AccountRef_ListID"
                                    strsqlv = strsqlv & ",:AccountRef_ListID"
                                End If
                                If childtableRecord.AccountRef_FullName <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AccountRef_FullName", childtableRecord.AccountRef_FullName))
                                    strsqlF = strsqlF & ",AccountRef_FullName"
                                    strsqlv = strsqlv & ",:AccountRef_FullName"
                                End If
                                If childtableRecord.Memo <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Memo", childtableRecord.Memo))
                                    strsqlF = strsqlF & ",Memo"
                                    strsqlv = strsqlv & ",:Memo"
                                End If
                                If childtableRecord.Amount <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Convert.ToDecimal(childtableRecord.Amount, Globalization.CultureInfo.InvariantCulture)))
                                    strsqlF = strsqlF & ",Amount"
                                    strsqlv = strsqlv & ",:Amount"
                                End If
                                If childtableRecord.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", childtableRecord.PARENT_IDKEY))
                                    strsqlF = strsqlF & ",PARENT_IDKEY"
                                    strsqlv = strsqlv & ",:PARENT_IDKEY"
                                End If
                                'Don't forget the SeqNo. If the table hasn't any other key field assign for ALL table.
                                'SeqNo is mandatory in this case.
                                If childtableRecord.SeqNum <> -1 Then
                                    ' SeqNum is bound as text, as in the other writers.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", childtableRecord.SeqNum.ToString))
                                    strsqlF = strsqlF & ",SeqNum"
                                    strsqlv = strsqlv & ",:SeqNum"
                                End If
                                'Insert one new record.
                                SQLRecord = SQLRecord & strsqlF & " ) VALUES ( " & strsqlv & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = SQLRecord
                            End With
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Next

                    Catch ex As Exception
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & tablerecord.TxnID & ". " & SQLRecord & " " & ex.Message, gMyName)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, tablerecord.TxnID)
                    End Try
                Else
                    DeleteChildRecordFromDB("cashbackinforet", tablerecord.TxnID)
                End If
            Next
            For Each tablerecord In _depositList
                If tablerecord.depositLineRetList.Count > 0 Then

                    Try

                        'This will allow to kick out of the populate if we are waiting for the request to be finished and 
                        'the user wants to cancel.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        'using direct update query strategy. Deleting all childrecord in database, inserting all new childrecord.
                        DeleteChildRecordFromDB("depositlineret", tablerecord.TxnID)

                        RaiseEvent StatusEvent("Sending to database: DepositLineRet")

                        Dim SubtableCount As Long
                        SubtableCount = 0
                        Dim totalRecordsSubtable As Long
                        totalRecordsSubtable = tablerecord.depositLineRetList.Count
                        For Each childtableRecord In tablerecord.depositLineRetList
                            SubtableCount += 1
                            RaiseEvent RecordEvent(SubtableCount, totalRecordsSubtable)
                            strsqlF = "" : strsqlv = ""
                            SQLRecord = "INSERT INTO depositlineret ( "
                            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                If childtableRecord.TxnType <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnType", childtableRecord.TxnType))
                                    strsqlF = strsqlF & "TxnType"
                                    strsqlv = strsqlv & ":TxnType"
                                End If
                                If childtableRecord.TxnID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", childtableRecord.TxnID))
                                    strsqlF = strsqlF & ",TxnID"
                                    strsqlv = strsqlv & ",:TxnID"
                                End If
                                If childtableRecord.TxnLineID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnLineID", childtableRecord.TxnLineID))
                                    strsqlF = strsqlF & ",TxnLineID"
                                    strsqlv = strsqlv & ",:TxnLineID"
                                End If
                                If childtableRecord.PaymentTxnLineID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PaymentTxnLineID", childtableRecord.PaymentTxnLineID))
                                    strsqlF = strsqlF & ",PaymentTxnLineID"
                                    strsqlv = strsqlv & ",:PaymentTxnLineID"
                                End If
                                If childtableRecord.EntityRef_ListID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EntityRef_ListID", childtableRecord.EntityRef_ListID))
                                    strsqlF = strsqlF & ",EntityRef_ListID"
                                    strsqlv = strsqlv & ",:EntityRef_ListID"
                                End If
                                If childtableRecord.EntityRef_FullName <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EntityRef_FullName", childtableRecord.EntityRef_FullName))
                                    strsqlF = strsqlF & ",EntityRef_FullName"
                                    strsqlv = strsqlv & ",:EntityRef_FullName"
                                End If
                                If childtableRecord.AccountRef_ListID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AccountRef_ListID", childtableRecord.AccountRef_ListID))
                                    strsqlF = strsqlF & ",AccountRef_ListID"
                                    strsqlv = strsqlv & ",:AccountRef_ListID"
                                End If
                                If childtableRecord.AccountRef_FullName <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AccountRef_FullName", childtableRecord.AccountRef_FullName))
                                    strsqlF = strsqlF & ",AccountRef_FullName"
                                    strsqlv = strsqlv & ",:AccountRef_FullName"
                                End If
                                If childtableRecord.Memo <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Memo", childtableRecord.Memo))
                                    strsqlF = strsqlF & ",Memo"
                                    strsqlv = strsqlv & ",:Memo"
                                End If
                                If childtableRecord.CheckNumber <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CheckNumber", childtableRecord.CheckNumber))
                                    strsqlF = strsqlF & ",CheckNumber"
                                    strsqlv = strsqlv & ",:CheckNumber"
                                End If
                                If childtableRecord.PaymentMethodRef_ListID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PaymentMethodRef_ListID", childtableRecord.PaymentMethodRef_ListID))
                                    strsqlF = strsqlF & ",PaymentMethodRef_ListID"
                                    strsqlv = strsqlv & ",:PaymentMethodRef_ListID"
                                End If
                                If childtableRecord.PaymentMethodRef_FullName <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PaymentMethodRef_FullName", childtableRecord.PaymentMethodRef_FullName))
                                    strsqlF = strsqlF & ",PaymentMethodRef_FullName"
                                    strsqlv = strsqlv & ",:PaymentMethodRef_FullName"
                                End If
                                If childtableRecord.ClassRef_ListID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_ListID", childtableRecord.ClassRef_ListID))
                                    strsqlF = strsqlF & ",ClassRef_ListID"
                                    strsqlv = strsqlv & ",:ClassRef_ListID"
                                End If
                                If childtableRecord.ClassRef_FullName <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_FullName", childtableRecord.ClassRef_FullName))
                                    strsqlF = strsqlF & ",ClassRef_FullName"
                                    strsqlv = strsqlv & ",:ClassRef_FullName"
                                End If
                                If childtableRecord.Amount <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Convert.ToDecimal(childtableRecord.Amount, Globalization.CultureInfo.InvariantCulture)))
                                    strsqlF = strsqlF & ",Amount"
                                    strsqlv = strsqlv & ",:Amount"
                                End If
                                If childtableRecord.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", childtableRecord.PARENT_IDKEY))
                                    strsqlF = strsqlF & ",PARENT_IDKEY"
                                    strsqlv = strsqlv & ",:PARENT_IDKEY"
                                End If
                                'Don't forget the SeqNo. If the table hasn't any other key field assign for ALL table.
                                'SeqNo is mandatory in this case.
                                If childtableRecord.SeqNum <> -1 Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", childtableRecord.SeqNum.ToString))
                                    strsqlF = strsqlF & ",SeqNum"
                                    strsqlv = strsqlv & ",:SeqNum"
                                End If
                                'Insert one new record.
                                strsqlF = strsqlF.TrimStart(","c)
                                ' Trims the leading comma left by an empty TxnType.
                                strsqlv = strsqlv.TrimStart(","c)
                                SQLRecord = SQLRecord & strsqlF & " ) VALUES ( " & strsqlv & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = SQLRecord
                            End With
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Next

                    Catch ex As Exception
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & tablerecord.TxnID & ". " & SQLRecord & " " & ex.Message, gMyName)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, tablerecord.TxnID)
                    End Try
                Else
                    ' Stored lines are deleted for a parent whose reply had none.
                    DeleteChildRecordFromDB("depositlineret", tablerecord.TxnID)
                End If
            Next


        End If

    End Sub

    ''' <summary>
    ''' Parses a QuickBooks reply into Deposit objects appended to _depositList. The XML comes from
    ''' _Response when it is given, otherwise from gResponse; _AddRs selects the DepositAddRs
    ''' element, otherwise _ModRs selects DepositModRs, otherwise DepositQueryRs. The first such
    ''' element is stored in the global gResponseNode, and when gStatusCode is zero or more each
    ''' DepositRet is handed to WalkDepositRet. Parse errors are logged and recorded here, never
    ''' thrown, so callers see a shorter or empty list.
    ''' </summary>
    Private Sub WalkDepositQueryRs(_depositList As List(Of Deposit), Optional _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try

            'This will allow to kick out of the populate if we are waiting for the request to be finished and 
            'the user wants to cancel.
            If gCancel = True Then
                Exit Sub
            End If
            Dim xmlDoc As New Xml.XmlDocument
            ' An empty _Response falls back to gResponse, so callers that have just sent a request
            ' need not pass the reply.
            If _Response <> "" Then
                xmlDoc.LoadXml(_Response)
            Else
                xmlDoc.LoadXml(gResponse)
            End If
            Dim nodeList As Xml.XmlNodeList
            ' _AddRs takes precedence when both flags are set.
            If _AddRs Then
                nodeList = xmlDoc.GetElementsByTagName("DepositAddRs")
            ElseIf _ModRs Then
                nodeList = xmlDoc.GetElementsByTagName("DepositModRs")
            Else
                nodeList = xmlDoc.GetElementsByTagName("DepositQueryRs")
            End If


            ' A reply without the chosen element adds nothing and raises no error.
            If nodeList.Count > 0 Then
                gResponseNode = nodeList.Item(0)
                ' gStatusCode is converted here, so a non-numeric value throws into the Catch, and
                ' a negative code skips the records.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    Dim dbresponseNList As Xml.XmlNodeList
                    ' The XPath starts with //, which searches the whole document from its root
                    ' rather than only under gResponseNode, so every DepositRet in the reply is
                    ' returned in document order.
                    dbresponseNList = gResponseNode.SelectNodes("//DepositRet")
                    Dim i As Integer
                    For i = 0 To dbresponseNList.Count - 1
                        'This will allow to kick out of the populate if we are waiting for the request to be finished and 
                        'the user wants to cancel.
                        If gCancel = True Then
                            Exit Sub
                        End If
                        Dim dbresponseN As Xml.XmlNode = dbresponseNList.Item(i)
                        ' WalkDepositRet appends each record; a cancel between records leaves the
                        ' list holding the records parsed so far.
                        WalkDepositRet(dbresponseN, _depositList)
                    Next
                End If
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing Deposit Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkItemOtherChargeQueryRs", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds one Deposit from a DepositRet element and appends it to _depositList. Each simple
    ''' field is copied from a direct child element when present; reference elements such as
    ''' DepositToAccountRef are flattened into _ListID and _FullName properties. CashBackInfoRet and
    ''' DepositLineRet children become child objects tagged with the parent TxnID and a 1-based
    ''' SeqNum. The deposit is appended only after all children are read, so an exception part-way
    ''' adds nothing for this record; cancel is checked only on entry.
    ''' </summary>
    Private Sub WalkDepositRet(ByVal DepositRet As Xml.XmlNode, _depositList As List(Of Deposit))
        Try

            'This will allow to kick out of the populate if we are waiting for the request to be finished and 
            'the user wants to cancel.
            If gCancel = True Then
                Exit Sub
            End If

            If DepositRet Is Nothing Then
                Return
            End If
            Dim tempDeposit As New Deposit
            With tempDeposit
                ' The ./ paths match only direct children, so a TxnID nested inside a line element
                ' is never taken as the deposit's own.
                If Not DepositRet.SelectSingleNode("./TxnID") Is Nothing Then
                    .TxnID = DepositRet.SelectSingleNode("./TxnID").InnerText
                End If
                If Not DepositRet.SelectSingleNode("./TimeCreated") Is Nothing Then
                    .TimeCreated = DepositRet.SelectSingleNode("./TimeCreated").InnerText
                End If
                If Not DepositRet.SelectSingleNode("./TimeModified") Is Nothing Then
                    .TimeModified = DepositRet.SelectSingleNode("./TimeModified").InnerText
                End If
                If Not DepositRet.SelectSingleNode("./EditSequence") Is Nothing Then
                    .EditSequence = DepositRet.SelectSingleNode("./EditSequence").InnerText
                End If
                If Not DepositRet.SelectSingleNode("./TxnNumber") Is Nothing Then
                    .TxnNumber = DepositRet.SelectSingleNode("./TxnNumber").InnerText
                End If
                If Not DepositRet.SelectSingleNode("./TxnDate") Is Nothing Then
                    .TxnDate = DepositRet.SelectSingleNode("./TxnDate").InnerText
                End If
                ' Each reference is read only when its element exists; a missing ListID or
                ' FullName inside it leaves that property as the Deposit was constructed.
                If Not DepositRet.SelectSingleNode("./DepositToAccountRef") Is Nothing Then
                    If Not DepositRet.SelectSingleNode("./DepositToAccountRef/ListID") Is Nothing Then
                        .DepositToAccountRef_ListID = DepositRet.SelectSingleNode("./DepositToAccountRef/ListID").InnerText
                    End If
                    If Not DepositRet.SelectSingleNode("./DepositToAccountRef/FullName") Is Nothing Then
                        .DepositToAccountRef_FullName = DepositRet.SelectSingleNode("./DepositToAccountRef/FullName").InnerText
                    End If
                End If
                If Not DepositRet.SelectSingleNode("./Memo") Is Nothing Then
                    .Memo = DepositRet.SelectSingleNode("./Memo").InnerText
                End If
                If Not DepositRet.SelectSingleNode("./DepositTotal") Is Nothing Then
                    .DepositTotal = DepositRet.SelectSingleNode("./DepositTotal").InnerText
                End If
                If Not DepositRet.SelectSingleNode("./CurrencyRef") Is Nothing Then
                    If Not DepositRet.SelectSingleNode("./CurrencyRef/ListID") Is Nothing Then
                        .CurrencyRef_ListID = DepositRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    End If
                    If Not DepositRet.SelectSingleNode("./CurrencyRef/FullName") Is Nothing Then
                        .CurrencyRef_FullName = DepositRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                    End If
                End If
                If Not DepositRet.SelectSingleNode("./ExchangeRate") Is Nothing Then
                    .ExchangeRate = DepositRet.SelectSingleNode("./ExchangeRate").InnerText
                End If
                If Not DepositRet.SelectSingleNode("./DepositTotalInHomeCurrency") Is Nothing Then
                    .DepositTotalInHomeCurrency = DepositRet.SelectSingleNode("./DepositTotalInHomeCurrency").InnerText
                End If
                If Not DepositRet.SelectSingleNode("./ExternalGUID") Is Nothing Then
                    .ExternalGUID = DepositRet.SelectSingleNode("./ExternalGUID").InnerText
                End If

                ' With no CashBackInfoRet children the loop body does not run and the list stays
                ' empty, which makes the writers delete any stored cash-back rows for this
                ' deposit.
                Dim nodeList As Xml.XmlNodeList = DepositRet.SelectNodes("./CashBackInfoRet")
                If nodeList IsNot Nothing Then
                    Dim newItem As New CashBackInfoRet
                    Dim i As Integer = 0
                    For i = 0 To nodeList.Count - 1
                        newItem = New CashBackInfoRet
                        Dim nodeitem As Xml.XmlNode = nodeList.Item(i)
                        With newItem
                            If Not nodeitem.SelectSingleNode("./TxnLineID") Is Nothing Then
                                .TxnLineID = nodeitem.SelectSingleNode("./TxnLineID").InnerText
                            End If
                            If Not nodeitem.SelectSingleNode("./AccountRef") Is Nothing Then
                                If Not nodeitem.SelectSingleNode("./AccountRef/ListID") Is Nothing Then
                                    .AccountRef_ListID = nodeitem.SelectSingleNode("./AccountRef/ListID").InnerText
                                End If
                                If Not nodeitem.SelectSingleNode("./AccountRef/FullName") Is Nothing Then
                                    .AccountRef_FullName = nodeitem.SelectSingleNode("./AccountRef/FullName").InnerText
                                End If
                            End If
                            If Not nodeitem.SelectSingleNode("./Memo") Is Nothing Then
                                .Memo = nodeitem.SelectSingleNode("./Memo").InnerText
                            End If
                            If Not nodeitem.SelectSingleNode("./Amount") Is Nothing Then
                                .Amount = nodeitem.SelectSingleNode("./Amount").InnerText
                            End If
                        End With
                        ' PARENT_IDKEY takes the parent's TxnID read at the top, so the TxnID must
                        ' be read before the children; it links each child row to its deposit in
                        ' the database.
                        newItem.PARENT_IDKEY = tempDeposit.TxnID
                        ' SeqNum numbers children from 1 in reply order; three cash-back elements
                        ' get 1, 2 and 3. The writers store it unless it is -1.
                        newItem.SeqNum = i + 1
                        'Adding to the list as a sub element of the class
                        tempDeposit.cashBackInfoRetList.Add(newItem)
                    Next
                End If
                ' Deposit lines are read the same way; their TxnID and TxnLineID come from the
                ' line element itself, not from the deposit.
                Dim nodeList1 As Xml.XmlNodeList = DepositRet.SelectNodes("./DepositLineRet")
                If nodeList1 IsNot Nothing Then
                    Dim newItem1 As New DepositLineRet
                    Dim i As Integer = 0
                    For i = 0 To nodeList1.Count - 1
                        newItem1 = New DepositLineRet
                        Dim nodeitem1 As Xml.XmlNode = nodeList1.Item(i)
                        With newItem1
                            If Not nodeitem1.SelectSingleNode("./TxnType") Is Nothing Then
                                .TxnType = nodeitem1.SelectSingleNode("./TxnType").InnerText
                            End If
                            If Not nodeitem1.SelectSingleNode("./TxnID") Is Nothing Then
                                .TxnID = nodeitem1.SelectSingleNode("./TxnID").InnerText
                            End If
                            If Not nodeitem1.SelectSingleNode("./TxnLineID") Is Nothing Then
                                .TxnLineID = nodeitem1.SelectSingleNode("./TxnLineID").InnerText
                            End If
                            If Not nodeitem1.SelectSingleNode("./PaymentTxnLineID") Is Nothing Then
                                .PaymentTxnLineID = nodeitem1.SelectSingleNode("./PaymentTxnLineID").InnerText
                            End If
                            If Not nodeitem1.SelectSingleNode("./EntityRef") Is Nothing Then
                                If Not nodeitem1.SelectSingleNode("./EntityRef/ListID") Is Nothing Then
                                    .EntityRef_ListID = nodeitem1.SelectSingleNode("./EntityRef/ListID").InnerText
                                End If
                                If Not nodeitem1.SelectSingleNode("./EntityRef/FullName") Is Nothing Then
                                    .EntityRef_FullName = nodeitem1.SelectSingleNode("./EntityRef/FullName").InnerText
                                End If
                            End If
                            If Not nodeitem1.SelectSingleNode("./AccountRef") Is Nothing Then
                                If Not nodeitem1.SelectSingleNode("./AccountRef/ListID") Is Nothing Then
                                    .AccountRef_ListID = nodeitem1.SelectSingleNode("./AccountRef/ListID").InnerText
                                End If
                                If Not nodeitem1.SelectSingleNode("./AccountRef/FullName") Is Nothing Then
                                    .AccountRef_FullName = nodeitem1.SelectSingleNode("./AccountRef/FullName").InnerText
                                End If
                            End If
                            If Not nodeitem1.SelectSingleNode("./Memo") Is Nothing Then
                                .Memo = nodeitem1.SelectSingleNode("./Memo").InnerText
                            End If
                            If Not nodeitem1.SelectSingleNode("./CheckNumber") Is Nothing Then
                                .CheckNumber = nodeitem1.SelectSingleNode("./CheckNumber").InnerText
                            End If
                            If Not nodeitem1.SelectSingleNode("./PaymentMethodRef") Is Nothing Then
                                If Not nodeitem1.SelectSingleNode("./PaymentMethodRef/ListID") Is Nothing Then
                                    .PaymentMethodRef_ListID = nodeitem1.SelectSingleNode("./PaymentMethodRef/ListID").InnerText
                                End If
                                If Not nodeitem1.SelectSingleNode("./PaymentMethodRef/FullName") Is Nothing Then
                                    .PaymentMethodRef_FullName = nodeitem1.SelectSingleNode("./PaymentMethodRef/FullName").InnerText
                                End If
                            End If
                            If Not nodeitem1.SelectSingleNode("./ClassRef") Is Nothing Then
                                If Not nodeitem1.SelectSingleNode("./ClassRef/ListID") Is Nothing Then
                                    .ClassRef_ListID = nodeitem1.SelectSingleNode("./ClassRef/ListID").InnerText
                                End If
                                If Not nodeitem1.SelectSingleNode("./ClassRef/FullName") Is Nothing Then
                                    .ClassRef_FullName = nodeitem1.SelectSingleNode("./ClassRef/FullName").InnerText
                                End If
                            End If
                            If Not nodeitem1.SelectSingleNode("./Amount") Is Nothing Then
                                .Amount = nodeitem1.SelectSingleNode("./Amount").InnerText
                            End If
                        End With
                        newItem1.PARENT_IDKEY = tempDeposit.TxnID
                        ' Numbering restarts at 1 for deposit lines, independent of the cash-back
                        ' rows.
                        newItem1.SeqNum = i + 1
                        'Adding to the list as a sub element of the class
                        tempDeposit.depositLineRetList.Add(newItem1)
                    Next
                End If
            End With
            ' Appended last, after both child lists are filled.
            _depositList.Add(tempDeposit)

        Catch ex As Exception
            ' The error is logged under gAppName; this record is dropped and the caller's loop
            ' continues with the next DepositRet.
            glog.LogEntry(gError, ex.Message, gAppName)
            NewError(TableNameQB, "WalkItemOtherChargeRet", ex.Message, "")
        End Try

    End Sub
#End Region

End Class
