' Moves credit-card bill payment records between QuickBooks and a local database in both
' directions. Populate asks QuickBooks for a record count and then picks a path. Small tables take
' one request. Larger ones go either to a sequential iterator loop (PopulateBlock) or to a
' producer thread that feeds parsed blocks through a locked queue (PopulateBlockMultiThreat).
' Every path parses replies with WalkBillPaymentCreditCardQueryRs and writes them through
' SendResponseToDatabase, which picks the Access, SQL Server, MySQL or Oracle writer.
' RefreshFromQB removes transactions QuickBooks reports as deleted, then upserts changed ones,
' while UpdateQB sends pending local adds and deletes. State passes through globals such as
' gResponse, gStatusCode, gRetCount, gtotalRecord and gCancel, so each QuickBooks call must be
' read back from them before the next call overwrites them.
Imports System.Xml
Imports System.Threading
Imports Enumerations

''' <summary>
''' Every public operation works through instance fields: the two record lists, the queues,
''' mRecordCount and mRefreshing. Each operation replaces or resets the fields it uses as it starts,
''' so leftovers from an earlier call on the same instance are not written again.
''' </summary>
Public Class BillPaymentCreditCards
    '*************************************************************************************************
    '
    ' File: BillPaymentCreditCard.vb, part of SDKQBConnection class library
    '
    ' Purpose: Implements BillPaymentCreditCard for SDKQBConnection class library
    '*************************************************************************************************
    Public billPaymentCreditCardList As List(Of BillPaymentCreditCard)
    ''' <summary>
    ''' Filled by UpdateQB with the pending add rows first and the pending delete rows after. Each
    ''' row carries its appliedtotxnret lines, and the list is walked in that order when sending to
    ''' QuickBooks.
    ''' </summary>
    Public billPaymentCreditCardListToUpd As List(Of BillPaymentCreditCard)
    ''' <summary>
    ''' Used as the request name for every QuickBooks call, as the element prefix in log and error
    ''' text, and as the prefix of one of the "no match" status texts that RefreshFromQB compares
    ''' against.
    ''' </summary>
    Public Const TableNameQB As String = "BillPaymentCreditCard"
    ''' <summary>
    ''' Passed to the database helpers such as DeleteRecordFromDB and AppendStartQuery. The SQL text
    ''' in the four writer methods spells out billpaymentcreditcard literally and does not read this
    ''' constant, so a table rename touches both places.
    ''' </summary>
    Public Const TableNameDB As String = "billpaymentcreditcard"
    ''' <summary>
    ''' Lets code that works with the qbTableName enumeration refer to this table. The calls in this
    ''' class pass qbTableName.BillPaymentCreditCard directly.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.BillPaymentCreditCard
    Public Const InsertAllows As Boolean = True
    ''' <summary>
    ''' UpdateQB acts only on records whose Operation is "add" or "delete"; no modify request is
    ''' built anywhere in this class, which agrees with this flag being False.
    ''' </summary>
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    ''' <summary>
    ''' Both lists start empty, so a caller that reads them before any operation runs sees zero
    ''' records rather than Nothing.
    ''' </summary>
    Public Sub New()
        billPaymentCreditCardList = New List(Of BillPaymentCreditCard)
        billPaymentCreditCardListToUpd = New List(Of BillPaymentCreditCard)
    End Sub
    ''' <summary>
    ''' RaiseEvent calls handlers synchronously on the thread that raises the event.
    ''' GetRecordsFromQb raises StatusEvent from its worker thread, so during a multithreaded
    ''' populate some handlers run off the caller's thread.
    ''' </summary>
    Public Event StatusEvent(_Status As String)
    ''' <summary>
    ''' Progress pair. The writers send (gRecordSent, gtotalRecord) for main rows and a per-record
    ''' (counter, total) for applied lines. DeleteRecords and AddRecords send running QuickBooks
    ''' counts against gRecordDeleteCount or gRecordAddCount.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    ''' <summary>
    ''' Raised wherever a gCancel checkpoint is hit, right before the method returns. Listeners
    ''' receive no arguments and have to read gCancel or their own state for context.
    ''' </summary>
    Public Event CancelEvent()
    ''' <summary>
    ''' Raw QuickBooks replies on the producer path. Each reply is enqueued, traced through Peek and
    ''' then dequeued straight into the parser, so the queue holds at most one reply at a time.
    ''' </summary>
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Count of records read from QuickBooks so far in an iterator run. In the multithreaded path
    ''' the producer writes it and the consumer loop reads it, to tell a complete run from one that
    ''' stopped early. PopulateBlock uses it the same way on one thread.
    ''' </summary>
    Private mRecordCount As Integer = 0
    ''' <summary>
    ''' Parsed blocks handed from GetRecordsFromQb to PopulateBlockMultiThreat, oldest first.
    ''' Enqueue and Dequeue both run inside SyncLock on this queue object. The producer pauses while
    ''' more than ten blocks wait, so no more than eleven unwritten blocks are held.
    ''' </summary>
    Private mBillPaymentCreditCardParsedQueue As New Queue(Of List(Of BillPaymentCreditCard))
    ' Set while RefreshFromQB writes rows, so the TxnID lookup runs even in an append mode.
    Private mRefreshing As Boolean = False

    ''' <summary>
    ''' Entry point for a full load from QuickBooks. The record count decides the path. When the
    ''' count is above gTask.AmountRecordsPerQuery, the work goes to PopulateBlockMultiThreat or
    ''' PopulateBlock according to gPopulateMultiThreading, and their result is returned. Otherwise
    ''' one request fetches everything. For example, with 500 records per query a count of 1200 goes
    ''' to a block path and a count of 300 stays here. Returns False on cancel, an empty reply, a
    ''' non-zero status, a count of zero or an exception.
    ''' </summary>
    Public Function Populate() As Boolean
        '*************************************************************************************************
        'Purpose  Querys data from QB and sends it to the database
        'Inputs
        'Outputs  True or False
        'Update History:
        '*************************************************************************************************

        Try
            glog.LogEntry(gInfo, "Populating " & TableNameQB & " Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating " & TableNameQB & " Table.")
            ' gRecordSent is the running progress counter the writers increment for every record
            ' they handle. It is zeroed at the start of each table load so RecordEvent starts from
            ' one.
            gRecordSent = 0

            ' A fresh list so records parsed by an earlier call on this instance are not sent to
            ' the database a second time.
            billPaymentCreditCardList = New List(Of BillPaymentCreditCard)

            'get the total of records to be sent to the database
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' Each gCancel checkpoint raises CancelEvent and returns False before the next
            ' QuickBooks or database step. A cancel therefore takes effect between steps rather
            ' than in the middle of one.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'Cancel here
            GetRecordCount(TableNameQB, qbTableName.BillPaymentCreditCard)
            ' A count of "0" skips every fetch and falls through to the status message checks
            ' further down. Those always end the call with False and either a warning or an error
            ' entry, depending on gStatusMessage.
            If gRetCount = "0" Then  'no items
            Else
                ' TryParse writes the parsed count straight into the global gtotalRecord. When the
                ' text does not parse, the size test is skipped and the single-request path below
                ' runs as if the table were small.
                If Integer.TryParse(gRetCount, gtotalRecord) Then
                    ' Only counts strictly above the block size go to the iterator paths. With 500
                    ' per query, a count of exactly 500 is still fetched in one request here.
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        If gPopulateMultiThreading Then
                            ' PopulateBlockMultiThreat is declared without a return type, so it
                            ' returns Object. The boxed True or False is converted back to Boolean
                            ' by this Return.
                            Return PopulateBlockMultiThreat()
                        Else
                            Return PopulateBlock()
                        End If
                    End If
                End If


                'You only need to query for each item in case of a SubLevel (0 = NO)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The raw reply is left in gResponse and any failure text in gStatusMessage; the
                ' checks that follow read both of those globals.
                SendRequestToQB(TableNameQB, qbTableName.BillPaymentCreditCard)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                'Cancel here
                If gResponse = "" Then
                    ' An empty gResponse means no reply came back. Only gStatusMessage explains
                    ' why, so it is logged as the error text.
                    glog.LogEntry(gError, TableNameQB & ": " & gStatusMessage, gMyName)
                    Return False
                End If
                ' GetAttributes fills gStatusCode and gStatusMessage from the reply. Only the code
                ' "0" leads to parsing and writing. Any other code drops past this block to the
                ' message checks near the end.
                GetAttributes(TableNameQB)
                If gStatusCode = "0" Then
                    ' The empty second argument here contrasts with the iterator paths, which pass
                    ' the raw reply or a running record count to the same trace call.
                    TracePopulateSave(TableNameQB, "")
                    ' Called without a reply argument, so the parser reads the global gResponse
                    ' set by the request above.
                    WalkBillPaymentCreditCardQueryRs(billPaymentCreditCardList)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    'Cancel here
                    'Here we are sending back the records to the database
                    '   Not worry about updates or inserts that is done at the database level
                    AppendStartQuery(TableNameDB)
                    ' The connection is opened only after QuickBooks has answered and the reply
                    ' has been parsed. A failed query therefore never leads to the table being
                    ' dropped or emptied.
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating " & TableNameQB & " Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' With gAppendData "del", the table is rebuilt through CreateTable when
                    ' gCreateTablesFromScratch is set, and emptied through DeleteRecordFromDB
                    ' otherwise. Any other gAppendData value keeps the existing rows, and the
                    ' writers then insert or upsert according to their own lookup rule.
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If
                    ' gtotalRecord is switched from the count QuickBooks reported to the number of
                    ' records actually parsed, so the RecordEvent totals match the rows being
                    ' written.
                    gtotalRecord = billPaymentCreditCardList.Count
                    gRecordSent = 0
                    ' SendResponseToDatabase catches and logs its own errors, so this call does
                    ' not throw. A failed row shows up only in the log and in the NewError list,
                    ' and the load still returns True.
                    SendResponseToDatabase(billPaymentCreditCardList)
                    ' A cancel seen inside the writers returns here without AppendEndQuery.
                    ' CancelEvent has already been raised by the writer that saw the flag.
                    If gCancel Then
                        Return False
                    End If
                    ' Closes the bracket opened by AppendStartQuery. It runs only when every
                    ' record was handed to the writers without a cancel.
                    AppendEndQuery(TableNameDB)
                    Return True
                End If
            End If

            ' Compares against the exact text QuickBooks returns when a query matches nothing.
            ' That case is logged as a warning, not an error. Any other wording of the message
            ' lands on the error entry below.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                'message to put in the log then get out
                glog.LogEntry(gWarning, TableNameQB & " is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                Return False
            End If

            ' Any other non-zero status, and a zero count without the "no match" text, end here as
            ' an error with gStatusMessage in the log.
            glog.LogEntry(gError, "Error Populating  " & TableNameQB & "   Table. " & gStatusMessage, gMyName)
            Return False
        Catch ex As Exception
            ' Exceptions from any step above are logged and recorded with NewError, and the load
            ' reports False. Rows already written before the exception are not removed.
            glog.LogEntry(gError, "Error Populating " & TableNameQB & "  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating ", ex.Message, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Producer-consumer load for large tables. GetRecordsFromQb runs on its own thread, fetching
    ''' iterator blocks, parsing each into a list and enqueuing it. This method waits for the first
    ''' block, clears the table if asked, then dequeues and writes blocks in arrival order. The loop
    ''' ends when the countdown below reaches zero, or when the producer has finished and the queue
    ''' is empty.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        ' Countdown from the count Populate obtained, reduced by one block size for each block
        ' written. With 1200 records and 500 per query it goes 700, 200 and then -300, so the loop
        ' exits after the third block. The iterator total the producer later writes into
        ' gtotalRecord does not change it.
        Dim lastTotalRecord As Integer = gtotalRecord
        Dim newThread As Thread = Nothing
        Try
            ' Fresh queues and a zero counter, so no reply, block or count from an earlier run on
            ' this instance mixes into this one. This reset has to happen before the producer
            ' thread starts, because the producer writes to these fields at once.
            mResponseQueue = New Queue(Of String)
            mBillPaymentCreditCardParsedQueue = New Queue(Of List(Of BillPaymentCreditCard))
            mRecordCount = 0

            ' Working list for the block currently being written. Each dequeued block replaces it,
            ' and it is cleared again after each write.
            billPaymentCreditCardList = New List(Of BillPaymentCreditCard)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'Cancel here
            'Here we are having an iterator type based query with multi threading
            '    We are going get the data from the responses on its own thread
            newThread = New Thread(AddressOf GetRecordsFromQb)
            ' The producer starts fetching before the connection is opened. The table is dropped
            ' or emptied only once the producer has parsed its first block, and nothing it parses
            ' is written until the loop below, so the old rows are always cleared before the
            ' first new row goes in.
            newThread.Start()

            'Drop the table structures if they exist and if requested
            If OpenDatabaseConnection() = False Then
                ' If the database cannot be opened, the producer is aborted at once, since no
                ' block it fetched would ever be dequeued or written.
                newThread.Abort()
                glog.LogEntry(gError, "Error Populating " & TableNameQB & " Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is cleared only once the first block has been read from QuickBooks.
            If Not FirstBlockParsed(newThread, Function() mBillPaymentCreditCardParsedQueue.Count, TableNameQB) Then
                ' When FirstBlockParsed returns False, CancelEvent is raised only if gCancel is
                ' set. Any other failure returns False without an event from this method.
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If
            ' Follows the same del/CreateTable rule as Populate. It is reached only after the
            ' first block is in the queue and before any block is written.
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            ' Opened after the table has been cleared and before the first block goes in;
            ' AppendEndQuery below closes it only on a full, uncancelled run.
            AppendStartQuery(TableNameDB)
            Do
                If gCancel Then
                    newThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Polls with a short wait until the producer has put its next parsed block on the
                ' queue. gCancel is checked on every pass, so a cancel still ends the wait. Once the
                ' producer has ended with nothing left to write, the loop ends; a producer that
                ' failed before reading every record ends the load without the end query.
                If mBillPaymentCreditCardParsedQueue.Count = 0 Then
                    ' The queue Count is read again after IsAlive. A block enqueued just before
                    ' the producer ended is then still written rather than lost between the two
                    ' tests.
                    If Not newThread.IsAlive AndAlso mBillPaymentCreditCardParsedQueue.Count = 0 Then
                        ' mRecordCount and gtotalRecord are both set by the producer from the
                        ' iterator counts. Equal or more means every record was read, and the loop
                        ' ends normally. Fewer means the producer stopped early, and the load
                        ' fails without the end query.
                        If mRecordCount >= gtotalRecord Then Exit Do
                        glog.LogEntry(gError, "Populate Block MultiThreat " & TableNameQB & "  Table. Producer stopped before all records were read.", gMyName)
                        Return False
                    End If
                    ' A 10 ms sleep keeps the poll from spinning a processor core while the
                    ' producer waits on QuickBooks.
                    Thread.Sleep(10)
                    Continue Do
                End If
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    newThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Subtracts one full block size per block, not the block's real length, so a short
                ' final block still brings the countdown to zero or below.
                lastTotalRecord -= gTask.AmountRecordsPerQuery
                ' Dequeue takes the same lock as the producer's Enqueue. The Count reads above are
                ' taken outside the lock and only decide whether to wait.
                SyncLock mBillPaymentCreditCardParsedQueue
                    billPaymentCreditCardList = mBillPaymentCreditCardParsedQueue.Dequeue
                End SyncLock
                ' Blocks are written on this thread in the order the producer queued them.
                ' Meanwhile the producer keeps fetching until it has eleven blocks waiting.
                SendResponseToDatabase(billPaymentCreditCardList)
                ' Replaced after each write so the list holding the next block starts empty; the
                ' written block is no longer referenced here.
                billPaymentCreditCardList = New List(Of BillPaymentCreditCard)
                If lastTotalRecord <= 0 Then
                    Exit Do
                End If
            Loop
            ' A cancel noticed inside the writers leaves gCancel set. Returning here skips
            ' AppendEndQuery, matching the cancel handling of the other paths.
            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)
            Return True
        Catch ex As Exception
            ' On any failure the producer is aborted, so it stops calling QuickBooks for a load
            ' that has already ended.
            If newThread IsNot Nothing Then
                newThread.Abort()
            End If
            glog.LogEntry(gError, "Populate Block MultiThreat " & TableNameQB & "  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "")
            ' Saves a trace for the failed table after the error is recorded, alongside the log
            ' entry and NewError.
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function 'PopulateBlockMultiThreat

    ''' <summary>
    ''' Producer body for PopulateBlockMultiThreat, run on a separate thread. The first request
    ''' starts the iterator, and its counts set gtotalRecord and mRecordCount. Each reply is parsed
    ''' into its own list and queued under the lock. Later requests continue with gIteratorID until
    ''' mRecordCount reaches gtotalRecord. It stops early on gCancel. Any error ends the thread
    ''' after logging, which the consumer detects through IsAlive and the record count.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        ' A new list is made for every block because the queued list object is the one the
        ' consumer later writes. Refilling it would change a block that has already been handed
        ' over.
        Dim localBillPaymentCreditCardList As New List(Of BillPaymentCreditCard)
        Try
            'Here we are having an iterator type based query
            '   We are going to save the response on a queue, so we can parse the data
            '   later on while we are going to request more information from QB.
            GetRecordAndDataStart(TableNameQB, qbTableName.BillPaymentCreditCard, True)
            ' An empty first reply ends the thread with nothing queued. The consumer is then left
            ' with a stopped producer and an empty queue.
            If gResponse = "" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb " & TableNameQB & "  Table. " & gStatusMessage, gMyName)
                Return
            End If
            ' This follows the call with True, which starts a new iterator; the calls inside the
            ' loop pass False and gIteratorID to continue the same one.
            mResponseQueue.Enqueue(gResponse)
            ' The total is the records in this reply plus the iterator's remaining count: a first
            ' reply of 500 with 700 remaining gives 1200. Int32.Parse throws on empty or
            ' non-numeric text, which the Catch below logs as a producer failure.
            gtotalRecord = Int32.Parse(gRetCount) + Int32.Parse(gIteratorRemainingCount)
            mRecordCount = Int32.Parse(gRetCount)
            ' Peek lets the trace see the reply before Dequeue hands the same string to the
            ' parser.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkBillPaymentCreditCardQueryRs(localBillPaymentCreditCardList, mResponseQueue.Dequeue)
            ' Locked against the consumer's Dequeue; the list is not touched by this thread after
            ' being queued, since a new one is assigned right after.
            SyncLock mBillPaymentCreditCardParsedQueue
                mBillPaymentCreditCardParsedQueue.Enqueue(localBillPaymentCreditCardList)
            End SyncLock
            localBillPaymentCreditCardList = New List(Of BillPaymentCreditCard)
            ' Raised from this worker thread, so StatusEvent handlers run here rather than on the
            ' thread that called Populate.
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                Return
            End If
            'Cancel here
            Do While mRecordCount < gtotalRecord
                If gCancel Then
                    Return
                End If
                ' Back-pressure. While more than ten parsed blocks wait, the producer sleeps in
                ' 100 ms steps instead of asking QuickBooks for more, which bounds the memory held
                ' by unwritten blocks. This wait does not itself look at gCancel; on cancel the
                ' consumer aborts the thread.
                Do While mBillPaymentCreditCardParsedQueue.Count > 10
                    Thread.Sleep(100)
                Loop
                ' Continues the iterator started above, using the ID QuickBooks returned;
                ' gRetCount is refreshed by this call and added to mRecordCount below.
                GetRecordAndDataStart(TableNameQB, qbTableName.BillPaymentCreditCard, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                localBillPaymentCreditCardList = New List(Of BillPaymentCreditCard)
                ' As with the first block, the reply is traced through Peek before Dequeue passes
                ' the same text to the parser.
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkBillPaymentCreditCardQueryRs(localBillPaymentCreditCardList, mResponseQueue.Dequeue)
                SyncLock mBillPaymentCreditCardParsedQueue
                    mBillPaymentCreditCardParsedQueue.Enqueue(localBillPaymentCreditCardList)
                End SyncLock
                ' Added after the block is queued, so the loop test sees the new count on its next
                ' check. The run stops once the iterator total is reached; with 500-record replies
                ' and a total of 1200, the loop makes two more requests after the first.
                mRecordCount += Int32.Parse(gRetCount)
            Loop

        Catch ex As Exception
            ' An abort from the consumer arrives here as an exception whose message this test
            ' matches. Such stops, and any stop while gCancel is set, return quietly without an
            ' error entry.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Return
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb " & TableNameQB & "  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "")
            Return
        End Try

    End Sub

    ''' <summary>
    ''' Single-threaded iterator load. Each block is requested, parsed and written before the next
    ''' request, so only one block is held in memory at a time. The first reply is checked before
    ''' the table is touched. The totals come from the iterator counts that QuickBooks returns with
    ''' that reply.
    ''' </summary>
    Private Function PopulateBlock() As Boolean


        Try
            ' Both counters start at zero, so progress and the loop test count only this run's
            ' records.
            gRecordSent = 0
            mRecordCount = 0
            billPaymentCreditCardList = New List(Of BillPaymentCreditCard)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'Cancel here
            GetRecordAndDataStart(TableNameQB, qbTableName.BillPaymentCreditCard, True)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' FirstReplyIsGood judges the first reply. When it returns False, the load ends before
            ' any connection is opened or any table is cleared or dropped.
            If Not FirstReplyIsGood(TableNameQB) Then Return False

            'Cancel here
            'Here we are having an iterator type based query
            WalkBillPaymentCreditCardQueryRs(billPaymentCreditCardList)

            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'Cancel here
            'Drop the table structures if they exist and if requested
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating " & TableNameQB & " Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The same del/CreateTable rule as in Populate, applied after the first block has been
            ' parsed and just before anything is written.
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If
            AppendStartQuery(TableNameDB)
            ' The first block is written before gtotalRecord is recomputed, so its RecordEvent
            ' progress uses the total Populate set from the record count.
            SendResponseToDatabase(billPaymentCreditCardList)
            ' The iterator total is the first reply's count plus the remaining count, for example
            ' 500 plus 700 gives 1200. Int32.Parse throws on non-numeric text, and the Catch below
            ' ends the load.
            gtotalRecord = Int32.Parse(gRetCount) + Int32.Parse(gIteratorRemainingCount)
            mRecordCount += Int32.Parse(gRetCount)
            ' The trace receives the running record count as text, giving one entry per block with
            ' the number read so far.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Do While mRecordCount < gtotalRecord
                ' A new list per block, so records of the previous block are not sent to the
                ' database again.
                billPaymentCreditCardList = New List(Of BillPaymentCreditCard)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Continues the iterator; gRetCount and the reply in gResponse now describe this
                ' block.
                GetRecordAndDataStart(TableNameQB, qbTableName.BillPaymentCreditCard, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Counted before parsing, so a reply that fails to parse still moves the count
                ' forward and the loop cannot repeat the same request forever.
                mRecordCount += Int32.Parse(gRetCount)
                WalkBillPaymentCreditCardQueryRs(billPaymentCreditCardList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendResponseToDatabase(billPaymentCreditCardList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Loop
            If gCancel Then
                Return False
            End If
            ' Reached only after every block was written without a cancel; it closes the bracket
            ' opened before the first block.
            AppendEndQuery(TableNameDB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block " & TableNameQB & "  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating Block ", ex.Message, "")
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Incremental sync from QuickBooks. It first deletes local rows for transactions that
    ''' QuickBooks reports as deleted. It then asks for changed records and writes them with
    ''' mRefreshing set, so each row is updated when its TxnID exists and inserted otherwise. It
    ''' neither clears the table nor calls AppendStartQuery or AppendEndQuery. Returns True only
    ''' when a changed set was parsed and written; "nothing changed" also gives False, logged at
    ''' info level.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        '*************************************************************************************************
        'Purpose  Querys QB for updated information, if no changes detected then does not update the database
        '         All changes that are not supposed to be there such as changes that were not propagated
        '         to QB on the updates are gone.
        'Inputs
        'Outputs  True or False
        'Update History:
        '*************************************************************************************************
        Try

            glog.LogEntry(gInfo, "Refreshing " & TableNameQB & " Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing " & TableNameQB & " Table.")
            ' Progress restarts at zero for this refresh; gtotalRecord is set from the parsed list
            ' before the write.
            gRecordSent = 0

            billPaymentCreditCardList = New List(Of BillPaymentCreditCard)

            'get the total of records to be sent to the database
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'Cancel here

            'You only need to query for each item in case of a SubLevel (0 = NO)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Deletions are handled before the changed-record query. Errors there are logged
            ' inside HandlesDeletedTxnFromQB and do not stop the refresh.
            HandlesDeletedTxnFromQB()
            ' The refresh request replaces the full query used by Populate; its reply is left in
            ' gResponse and read by the checks that follow.
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.BillPaymentCreditCard)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'Cancel here
            If gResponse = "" Then
                ' No reply came back, so the refresh ends with False and the status text in the
                ' log. Deletions done above stay done.
                glog.LogEntry(gError, TableNameQB & ": " & gStatusMessage, gMyName)
                Return False
            End If
            GetAttributes(TableNameQB)
            ' Only status "0" leads to writing. Other codes fall through to the "no match" checks,
            ' which treat an empty result as nothing changed.
            If gStatusCode = "0" Then
                ' A refresh-specific trace, taken before parsing, so it records the raw reply even
                ' if parsing then fails.
                TraceRefreshSave(TableNameQB)
                WalkBillPaymentCreditCardQueryRs(billPaymentCreditCardList)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                'Cancel here
                'Here we are sending back the records to the database
                '   Not worry about updates or inserts that is done at the database level

                gtotalRecord = billPaymentCreditCardList.Count
                ' Counted from zero so RecordEvent shows progress through the changed set only.
                gRecordSent = 0

                ' mRefreshing makes every writer look up each TxnID, so rows from an earlier
                ' populate are updated in place rather than inserted again. SendResponseToDatabase
                ' catches its own errors, so the reset on the next line always runs, and a later
                ' Populate is not affected.
                mRefreshing = True
                SendResponseToDatabase(billPaymentCreditCardList)
                mRefreshing = False
                If gCancel Then
                    Return False
                End If
                Return True
            End If

            ' Two exact texts count as "nothing changed": the plain QuickBooks message and a
            ' variant prefixed with the table name. Both log at info level and return False, the
            ' same value as a failure, so callers cannot tell the two apart from the return value.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                'message to put in the log then get out
                glog.LogEntry(gInfo, TableNameQB & " table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                Return False
            End If

            If gStatusMessage = TableNameQB & " table. A query request did not find a matching object in QuickBooks" Then
                'message to put in the log then get out
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
                Return False
            End If
            glog.LogEntry(gError, "Error Refreshing " & TableNameQB & " table. " & gStatusMessage, gMyName)
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing " & TableNameQB & " table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Removes from the local database each transaction of this type that QuickBooks reports as
    ''' deleted, together with its child rows. For each deleted TxnID it reads the appliedtotxnret
    ''' rows and, through their TxnIDs, the linkedtxnret rows. It then deletes the linked rows, the
    ''' applied rows and finally the parent row. Reading comes first because the linkedtxnret keys
    ''' are known only from the applied rows, and deleting appliedtotxnret first would lose them.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            'Here we are having an iterator type based query
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.BillPaymentCreditCard)
            ' Fills gStatusCode from the deleted-transactions reply; only "0" leads to any local
            ' deletion.
            GetAttributesTxnDeleted()
            If gStatusCode = "0" Then
                ' Fills the global gTxnDeletedRetList that the loop below walks, one entry per
                ' deleted transaction.
                WalkTxnDeletedRetQueryRs()
                Dim vDeletedTx As Boolean = False 'deleted Tx
                Dim vtemp As BillPaymentCreditCard
                For Each vTxnDeletedRet As TxnDeletedRet In gTxnDeletedRetList
                    ' A temporary record holding only the TxnID and the child rows read back from
                    ' the database. It serves as a carrier for the keys needed by the deletions
                    ' that follow.
                    vtemp = New BillPaymentCreditCard
                    vtemp.TxnID = vTxnDeletedRet.TxnID

                    'Load the relationship tables
                    dataReaderObject = GetDataRecordsByTableChildName("appliedtotxnret", vtemp.TxnID)
                    ' dataReaderObject is a shared variable. Each reader is closed before the next
                    ' query reuses it, so the per-line queries below can run.
                    Do While dataReaderObject.Read
                        Dim vtempAppliedToTxnRet As New AppliedToTxnRet
                        vtempAppliedToTxnRet.SetDataFromDB(dataReaderObject)
                        vtemp.appliedToTxnRetList.Add(vtempAppliedToTxnRet)
                    Loop
                    dataReaderObject.Close()

                    ' Reads the linkedtxnret rows for each applied line, keyed by the line's
                    ' TxnID, which is the PARENT_IDKEY that WalkBillPaymentCreditCardRet gives
                    ' linked transactions.
                    For Each vtempAppliedToTxnRet As AppliedToTxnRet In vtemp.appliedToTxnRetList
                        dataReaderObject = GetDataRecordsByTableChildName("linkedtxnret", vtempAppliedToTxnRet.TxnID)
                        Do While dataReaderObject.Read
                            Dim vtempLinkedTxn As New LinkedTxn
                            vtempLinkedTxn.SetDataFromDB(dataReaderObject)
                            vtempAppliedToTxnRet.linkedTxnList.Add(vtempLinkedTxn)
                        Loop
                        dataReaderObject.Close()
                    Next

                    For Each vtempAppliedToTxnRet As AppliedToTxnRet In vtemp.appliedToTxnRetList
                        DeleteChildRecordFromDB("linkedtxnret", vtempAppliedToTxnRet.TxnID) 'Not keyed by TxnID we only need to delete it once
                    Next
                    ' Applied rows are removed by the parent TxnID after their linked rows are
                    ' gone, and before the parent row itself.
                    DeleteChildRecordFromDB("appliedtotxnret", vtemp.TxnID)


                    ' vDeletedTx is read back after this call. When it comes back True, the
                    ' deleted transaction's PrintData is logged with "TxnDeleted" as the source.
                    DeleteTxnRecordFromDB(BillPaymentCreditCards.TableNameDB, vTxnDeletedRet.TxnID, vDeletedTx)
                    If vDeletedTx Then
                        glog.LogEntry(gInfo, vTxnDeletedRet.PrintData, "TxnDeleted")
                    End If
                Next
            End If

        Catch ex As Exception
            ' On failure, the shared reader is closed if it is still open. The remaining deleted
            ' transactions are not processed in this run, and the refresh carries on with its
            ' changed-record query.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB " & TableNameQB & " table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Pushes pending local changes to QuickBooks. It reads the rows to add and the rows to delete
    ''' into billPaymentCreditCardListToUpd and loads each row's appliedtotxnret lines. It then
    ''' sends the rows in list order through AddRecords or DeleteRecords. A failure on one record is
    ''' logged and the loop moves on. The method returns True unless it is cancelled or fails
    ''' outside the per-record handling.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        '*************************************************************************************************
        'Purpose  Gets all records from the insert and deletion table and sends them to 
        '         QB.
        '         User shuts down the application
        'Inputs
        'Outputs  True or False
        'Update History:
        '*************************************************************************************************
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. " & TableNameQB & " table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. " & TableNameQB & " table.")
            gRecordSent = 0

            ' count is the request ID passed to AddRecords. It goes up for every record, add or
            ' delete, successful or not, so IDs follow list position: for add, delete, add the two
            ' adds get 1 and 3.
            Dim count As Integer = 1
            ' Request and response XML pairs keyed by TxnID are collected fresh for this run.
            ' DeleteRecords and AddRecords each append one pair per record they try to send.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            'Fill the list with the Records in the database
            '   At this point the Id **cannot** be part of the class object
            '   because we don't know what the QB ID is going to be.

            'In the dataReaderObject are the records to be insert
            '   Now we start counting the records based on the number of records to add
            billPaymentCreditCardListToUpd = New List(Of BillPaymentCreditCard)
            ' Add rows are read first and delete rows after. The send loop keeps that order, so
            ' every add reaches QuickBooks before any delete.
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            ' A Nothing reader means there is nothing of this kind to send and is skipped. A
            ' reader with no rows simply adds nothing.
            If dataReaderObject IsNot Nothing Then
                Dim vbillPaymentCreditCard As BillPaymentCreditCard
                Do While dataReaderObject.Read
                    vbillPaymentCreditCard = New BillPaymentCreditCard
                    vbillPaymentCreditCard.SetDataFromDB(dataReaderObject)
                    billPaymentCreditCardListToUpd.Add(vbillPaymentCreditCard)
                Loop
                dataReaderObject.Close()
            End If

            'In the dataReaderObject are the records to be deleted
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            ' Delete rows are appended after the adds to the same list and told apart later only
            ' by their Operation value.
            If dataReaderObject IsNot Nothing Then
                Dim vbillPaymentCreditCard As BillPaymentCreditCard
                Do While dataReaderObject.Read
                    vbillPaymentCreditCard = New BillPaymentCreditCard
                    vbillPaymentCreditCard.SetDataFromDB(dataReaderObject)
                    billPaymentCreditCardListToUpd.Add(vbillPaymentCreditCard)
                Loop
                dataReaderObject.Close()
            End If

            'validate all the deletions and additions so we can get the total amount of updates
            '  Only the Records that can be sent to QB will be sent
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            RaiseEvent StatusEvent("Reading local database.")

            For Each vbillPaymentCreditCard As BillPaymentCreditCard In billPaymentCreditCardListToUpd
                ' Lines are loaded for adds and deletes alike. Both DeleteRecords and AddRecords
                ' walk appliedToTxnRetList to remove linkedtxnret rows by line TxnID, and the
                ' lines are on the object when BuildXml_AddRq runs.
                dataReaderObject = GetDataRecordsByTableChildName("appliedtotxnret", vbillPaymentCreditCard.TxnID)
                Do While dataReaderObject.Read
                    Dim vappliedToTxnRet As New AppliedToTxnRet
                    vappliedToTxnRet.SetDataFromDB(dataReaderObject)
                    vbillPaymentCreditCard.appliedToTxnRetList.Add(vappliedToTxnRet)
                Loop
                dataReaderObject.Close()
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            ' Progress totals come from the table entry for gCurrentTableNameDB rather than from
            ' this list's length. The RecordEvent totals of the two senders therefore use counts
            ' kept outside this class.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount

            'Send the add and deletes
            '   Against QB
            '       This has to be done in sequence, deletes are sent one by one
            '       Adds depend on the ID so they are scanned updated and then added
            '           to the end of the table to be updated later.
            For Each vbillPaymentCreditCard As BillPaymentCreditCard In billPaymentCreditCardListToUpd
                Try
                    ' gIDKEYUpdating and gUserData are globals set for each record. NewError calls
                    ' tag errors with gIDKEYUpdating, and AddRecords copies gUserData onto the
                    ' record QuickBooks returns.
                    gIDKEYUpdating = vbillPaymentCreditCard.TxnID
                    gUserData = vbillPaymentCreditCard.UserData
                    ' An Operation other than "delete" or "add" sends nothing but still moves
                    ' count forward, keeping request IDs aligned with list position.
                    If vbillPaymentCreditCard.Operation = "delete" Then
                        DeleteRecords(vbillPaymentCreditCard)
                    End If
                    If vbillPaymentCreditCard.Operation = "add" Then
                        AddRecords(vbillPaymentCreditCard, count)
                    End If

                    count += 1

                Catch ex As Exception
                    ' The count also goes up on failure, so the next record's request ID does not
                    ' depend on whether this one succeeded.
                    count += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks " & TableNameQB & " table. TxnID:" & vbillPaymentCreditCard.TxnID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try

                ' A cancel is checked after each record. Records already sent to QuickBooks stay
                ' sent, and nothing here undoes them.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            ' Saves the update trace only after the whole list was handled without a cancel or an
            ' outer failure.
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            ' Closes the shared reader if a failure left it open while loading rows, so the next
            ' query on it does not find an open reader.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks " & TableNameQB & " table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Sends one delete to QuickBooks. On status "0" with gRefreshDatabase set, it also removes the
    ''' local row and its children. On any other status it records the error and calls
    ''' SetOperationFieldTxnID on the local row. Exceptions stay inside this method and are logged
    ''' with the TxnID, so UpdateQB simply moves to the next record.
    ''' </summary>
    Private Sub DeleteRecords(_tempBillPaymentCreditCard As BillPaymentCreditCard)
        '*************************************************************************************************
        'Purpose  Sending the Record for deletion
        'Inputs
        'Outputs
        'Update History:
        '*************************************************************************************************
        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            DeleteTxnRecordFromQB(_tempBillPaymentCreditCard.TxnID, TableNameQB)
            ' The request and response are recorded whatever the outcome. gResponseQBError is
            ' appended to the response text, so a QuickBooks error message stays beside the raw
            ' reply it belongs to.
            gRequestXmlList.Add(New Tuple(Of String, String)(_tempBillPaymentCreditCard.TxnID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(New Tuple(Of String, String)(_tempBillPaymentCreditCard.TxnID, gResponse & gResponseQBError))
            ' gRecordDeleted counts successful deletes across the run. RecordEvent reports it
            ' against gRecordDeleteCount, which UpdateQB took from the table list.
            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempBillPaymentCreditCard.TxnID, gMyName)
                ' The local child rows are removed using appliedToTxnRetList, which UpdateQB
                ' filled before the send loop. linkedtxnret rows are found by each applied line's
                ' TxnID, so that list has to be loaded before this call.
                If gRefreshDatabase Then
                    'Delete the record from the database
                    DeleteTxnRecordFromDB(TableNameDB, _tempBillPaymentCreditCard.TxnID)
                    DeleteChildRecordFromDB("appliedtotxnret", _tempBillPaymentCreditCard.TxnID)
                    For Each vRecord As AppliedToTxnRet In _tempBillPaymentCreditCard.appliedToTxnRetList
                        DeleteChildRecordFromDB("linkedtxnret", vRecord.TxnID)
                    Next
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempBillPaymentCreditCard.TxnID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    ' Without gRefreshDatabase, QuickBooks has deleted the transaction but the
                    ' local rows are left in place; only this warning records it.
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: " & TableNameQB & ". Record: " & _tempBillPaymentCreditCard.TxnID & ". " & gStatusMessage, gMyName)
                ' The local row is kept and passed to SetOperationFieldTxnID after the error is
                ' recorded and logged.
                SetOperationFieldTxnID(TableNameDB, _tempBillPaymentCreditCard.TxnID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. " & TableNameQB & " table. TxnID:" & _tempBillPaymentCreditCard.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Sends one new bill payment to QuickBooks under request ID _requestID. The record is
    ''' validated, then built into XML between a header and a footer and sent. On success with
    ''' gRefreshDatabase set, the local row stored under its local TxnID is replaced by the record
    ''' QuickBooks returns, which carries the QuickBooks TxnID. Failures are logged and recorded,
    ''' and no exception leaves this method.
    ''' </summary>
    Private Sub AddRecords(_tempBillPaymentCreditCard As BillPaymentCreditCard, _requestID As Integer)
        '*************************************************************************************************
        'Purpose  Sending the Record for Addition
        'Inputs
        'Outputs
        'Update History:
        '*************************************************************************************************

        Dim vError As String
        Try

            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If
            vError = ""
            ' CheckBeforeSend_AddRq returns "" when the record can be sent, or the reason it
            ' cannot, which is then logged and stored as the response.
            vError = _tempBillPaymentCreditCard.CheckBeforeSend_AddRq()
            If vError = "" Then
                'Build the header
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A non-empty result from BuildXml_AddRq skips the footer and the send. No request
                ' or response pair is added for this record, and no log entry is written here.
                If _tempBillPaymentCreditCard.BuildXml_AddRq() = "" Then
                    BuildXmlTableFooterAddRq(TableNameQB)
                    ' Header, body and footer have been built into gXmlBuilder in that order;
                    ' NewSendRequest sends what was built and returns the raw reply.
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromAddRs(TableNameQB)
                    ' gOperationResult holds the QuickBooks error text when there is one, and
                    ' otherwise the status severity. On a refreshed success it is overwritten with
                    ' "Added" further down.
                    If gResponseQBError <> "" Then
                        gOperationResult = gResponseQBError
                    Else
                        gOperationResult = gStatusSeverity
                    End If


                    gRequestXmlList.Add(New Tuple(Of String, String)(_tempBillPaymentCreditCard.TxnID, gXmlBuilder.GetXmlRequest()))
                    gResponseXmlList.Add(New Tuple(Of String, String)(_tempBillPaymentCreditCard.TxnID, gResponse))


                    ' Success requires both a severity other than "Error" and a non-empty reply. A
                    ' blank reply counts as a failure even when no error text came back.
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        gRecordAdded = gRecordAdded + 1
                        RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                        ' Without gRefreshDatabase the add reaches QuickBooks but the local row
                        ' keeps its local TxnID; only the warning below records it.
                        If gRefreshDatabase Then

                            'reload the record, at this time the record only have the ID information
                            '   because that is what we send to QuickBooks
                            'We are going to reload it from what come back from QuickBooks
                            billPaymentCreditCardList = New List(Of BillPaymentCreditCard)
                            ' True selects the BillPaymentCreditCardAddRs element, and the reply
                            ' passed in is parsed instead of the global gResponse.
                            WalkBillPaymentCreditCardQueryRs(billPaymentCreditCardList, gResponse, True)
                            ' The bill payment is in QuickBooks now; when the reply held no record, the
                            ' row kept under the local TxnID is marked so that it is not added again.
                            If billPaymentCreditCardList.Count = 0 Then SetOperationFieldTxnID(TableNameDB, _tempBillPaymentCreditCard.TxnID)
                            ' gUserData, captured in UpdateQB from the local row, is carried onto
                            ' the returned record so the user's data survives the replace.
                            billPaymentCreditCardList.First.UserData = gUserData
                            ' The local row is deleted under its local TxnID before the returned
                            ' record is written under the QuickBooks TxnID, so the table does not
                            ' end up holding both.
                            DeleteTxnRecordFromDB(TableNameDB, _tempBillPaymentCreditCard.TxnID)
                            DeleteChildRecordFromDB("appliedtotxnret", _tempBillPaymentCreditCard.TxnID)
                            ' linkedtxnret rows are removed by each applied line's TxnID, using
                            ' the lines UpdateQB loaded for this record.
                            For Each vAppliedToTxnRet As AppliedToTxnRet In _tempBillPaymentCreditCard.appliedToTxnRetList
                                DeleteChildRecordFromDB("linkedtxnret", vAppliedToTxnRet.TxnID)
                            Next
                            RaiseEvent StatusEvent("Record deleted on the database...")
                            ' Written with mRefreshing False, so whether the writers look up the
                            ' TxnID first depends on gSupportUserDataField and gAppendData, as it
                            ' does during a populate.
                            SendResponseToDatabase(billPaymentCreditCardList)
                            gOperationResult = "Added"
                            ' Called with the QuickBooks TxnID of the row just written, not with
                            ' the local TxnID that was deleted above.
                            SetOperationFieldTxnID(TableNameDB, billPaymentCreditCardList.First.TxnID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")
                        Else
                            glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                        End If
                    Else
                        NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                        glog.LogEntry(gError, "Error adding record. Table: " & TableNameQB & ". " & gStatusMessage, gMyName)
                        ' After a rejected add, the local row is kept under its local TxnID and
                        ' passed to SetOperationFieldTxnID.
                        SetOperationFieldTxnID(TableNameDB, _tempBillPaymentCreditCard.TxnID)
                        RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    End If
                End If
            Else
                ' A record that fails validation still gets a request and response pair, with an
                ' empty request and the validation text as the response. The two lists therefore
                ' stay aligned by TxnID.
                gRequestXmlList.Add(New Tuple(Of String, String)(_tempBillPaymentCreditCard.TxnID, ""))
                gResponseXmlList.Add(New Tuple(Of String, String)(_tempBillPaymentCreditCard.TxnID, vError))
                glog.LogEntry(gError, TableNameQB & " table. TxnID: " & _tempBillPaymentCreditCard.TxnID & ". Error . " & vError, gMyName)
                NewError(TableNameQB, "AddRecords", vError, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. " & TableNameQB & " table. TxnID:" & _tempBillPaymentCreditCard.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the writer by gDatabaseSchema.DbType. Azure shares the SQL Server writer, and any
    ''' type without a Case writes nothing. The writers catch per-row errors themselves. This Catch
    ''' covers anything else and keeps exceptions from reaching callers, so a caller cannot tell
    ''' from the call alone whether rows were written.
    ''' </summary>
    Private Sub SendResponseToDatabase(_billPaymentCreditCardList As List(Of BillPaymentCreditCard))
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_billPaymentCreditCardList)
                Case DatabaseType.SQLServer
                    SQLServerPopulate(_billPaymentCreditCardList)
                Case DatabaseType.Azure
                    SQLServerPopulate(_billPaymentCreditCardList)
                Case DatabaseType.MySQL
                    MySQLServerPopulate(_billPaymentCreditCardList)
                Case DatabaseType.Oracle
                    OraclePopulate(_billPaymentCreditCardList)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending " & _
                       TableNameQB & " Response to database. " & ex.Message, gMyName)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Makes two passes over the list. The first upserts each billpaymentcreditcard row. The second
    ''' replaces the appliedtotxnret rows of every record, only deleting them for a record that has
    ''' none. Each row has its own Try, so a bad row is logged together with its SQL and the rest
    ''' still go in. A cancel returns at once and skips the applied-line pass.
    ''' </summary>
    Private Sub AccessPopulate(_billPaymentCreditCardList As List(Of BillPaymentCreditCard))
        '*************************************************************************************************
        'Purpose  Sending To Access Database
        'Inputs
        'Outputs
        'Update History:
        '*************************************************************************************************
        Dim quickBooksCount As String = ""
        Dim UpdateSQL As String = ""
        Dim InsertSQLA As String = ""
        Dim InsertSQLB As String = ""
        ' An Object kept across rows. When the lookup runs, it is replaced on every row by
        ' ExecuteScalar's result; otherwise it keeps its initial 0. The > 0 test below is
        ' late-bound, so whatever numeric type the provider returns compares correctly.
        Dim recordCount As Object = 0

        For Each vbillPaymentCreditCard As BillPaymentCreditCard In _billPaymentCreditCardList
            Try
                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                ' gRecordSent keeps counting across blocks and across calls, because callers reset
                ' it only at the start of a load or a refresh.
                gRecordSent += 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' A cancel stops before the current row is written and skips the applied-line pass
                ' entirely for this list.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                ' The existence check runs only when gSupportUserDataField is set, gAppendData
                ' is empty or a refresh is writing. Otherwise recordCount keeps the 0 it was
                ' declared with for the whole list, so every row goes to the INSERT branch and no
                ' existing TxnID is looked up.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    quickBooksCount = "SELECT COUNT(*) FROM billpaymentcreditcard WHERE TxnID = @TxnID"
                    commandAccess = New OleDb.OleDbCommand(quickBooksCount, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@TxnID", vbillPaymentCreditCard.TxnID)
                    ' COUNT(*) for this TxnID. A positive result sends the row to UPDATE; zero
                    ' sends it to INSERT.
                    recordCount = commandAccess.ExecuteScalar
                    commandAccess.Dispose()
                End If

                If recordCount > 0 Then
                    ' Only non-empty fields are set, so a field QuickBooks left out keeps its
                    ' stored value. OleDb binds parameters by position rather than by name. Each
                    ' AddWithValue must therefore come in the same order as its placeholder in the
                    ' text, and @TxnID is added last to match the WHERE clause at the end.
                    UpdateSQL = "UPDATE billpaymentcreditcard Set "
                    commandAccess = New OleDb.OleDbCommand
                    'When you are dealing with Date values, Access does not like the string conversion
                    '   Therefore we need to convert the values to DateTime
                    With commandAccess
                        .Parameters.Clear()
                        ' TimeCreated is the only fragment without a leading comma. When it is
                        ' empty the text reads "Set ," until the Replace further down removes that
                        ' comma.
                        If vbillPaymentCreditCard.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", System.Convert.ToDateTime(vbillPaymentCreditCard.TimeCreated))
                            UpdateSQL = UpdateSQL & "TimeCreated=@TimeCreated"
                        End If
                        If vbillPaymentCreditCard.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", System.Convert.ToDateTime(vbillPaymentCreditCard.TimeModified))
                            UpdateSQL = UpdateSQL & ",TimeModified=@TimeModified"
                        End If
                        If vbillPaymentCreditCard.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", vbillPaymentCreditCard.EditSequence)
                            UpdateSQL = UpdateSQL & ",EditSequence=@EditSequence"
                        End If
                        If vbillPaymentCreditCard.TxnNumber <> "" Then
                            ' Integer.Parse throws on a non-numeric TxnNumber. That sends the
                            ' whole row to the Catch, and the other rows still go in.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(vbillPaymentCreditCard.TxnNumber))
                            UpdateSQL = UpdateSQL & ",TxnNumber=@TxnNumber"
                        End If
                        If vbillPaymentCreditCard.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", vbillPaymentCreditCard.PayeeEntityRef_ListID)
                            UpdateSQL = UpdateSQL & ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
                        End If
                        If vbillPaymentCreditCard.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", vbillPaymentCreditCard.PayeeEntityRef_FullName)
                            UpdateSQL = UpdateSQL & ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
                        End If
                        If vbillPaymentCreditCard.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", vbillPaymentCreditCard.APAccountRef_ListID)
                            UpdateSQL = UpdateSQL & ",APAccountRef_ListID=@APAccountRef_ListID"
                        End If
                        If vbillPaymentCreditCard.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", vbillPaymentCreditCard.APAccountRef_FullName)
                            UpdateSQL = UpdateSQL & ",APAccountRef_FullName=@APAccountRef_FullName"
                        End If
                        If vbillPaymentCreditCard.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", System.Convert.ToDateTime(vbillPaymentCreditCard.TxnDate))
                            UpdateSQL = UpdateSQL & ",TxnDate=@TxnDate"
                        End If
                        If vbillPaymentCreditCard.CreditCardAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CreditCardAccountRef_ListID", vbillPaymentCreditCard.CreditCardAccountRef_ListID)
                            UpdateSQL = UpdateSQL & ",CreditCardAccountRef_ListID=@CreditCardAccountRef_ListID"
                        End If
                        If vbillPaymentCreditCard.CreditCardAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CreditCardAccountRef_FullName", vbillPaymentCreditCard.CreditCardAccountRef_FullName)
                            UpdateSQL = UpdateSQL & ",CreditCardAccountRef_FullName=@CreditCardAccountRef_FullName"
                        End If
                        If vbillPaymentCreditCard.Amount <> "" Then
                            ' Amounts are parsed with InvariantCulture, so "1234.50" reads the
                            ' same on any machine culture. Dates go through Convert.ToDateTime,
                            ' which uses the current culture.
                            .Parameters.AddWithValue("@Amount", System.Convert.ToDecimal(vbillPaymentCreditCard.Amount, Globalization.CultureInfo.InvariantCulture))
                            UpdateSQL = UpdateSQL & ",Amount=@Amount"
                        End If
                        If vbillPaymentCreditCard.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", vbillPaymentCreditCard.CurrencyRef_ListID)
                            UpdateSQL = UpdateSQL & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If vbillPaymentCreditCard.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", vbillPaymentCreditCard.CurrencyRef_FullName)
                            UpdateSQL = UpdateSQL & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        If vbillPaymentCreditCard.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", System.Convert.ToDecimal(vbillPaymentCreditCard.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            UpdateSQL = UpdateSQL & ",ExchangeRate=@ExchangeRate"
                        End If
                        If vbillPaymentCreditCard.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", System.Convert.ToDecimal(vbillPaymentCreditCard.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            UpdateSQL = UpdateSQL & ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If
                        If vbillPaymentCreditCard.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", vbillPaymentCreditCard.RefNumber)
                            UpdateSQL = UpdateSQL & ",RefNumber=@RefNumber"
                        End If
                        If vbillPaymentCreditCard.Memo <> "" Then
                            ' [Memo] is bracketed so the column name is read as an identifier. For
                            ' OleDb the parameter name does not matter, since only its position is
                            ' used.
                            .Parameters.AddWithValue("@FooMemo", vbillPaymentCreditCard.Memo)
                            UpdateSQL = UpdateSQL & ",[Memo]=@FooMemo"
                        End If
                        If vbillPaymentCreditCard.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", vbillPaymentCreditCard.ExternalGUID)
                            UpdateSQL = UpdateSQL & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' LSData is always set to an empty string. This also keeps the SET list
                        ' from being empty even when every optional field is blank.
                        .Parameters.AddWithValue("@LSData", "")
                        UpdateSQL = UpdateSQL & ",LSData=@LSData"
                        ' UserData is written only when non-empty, so a blank value from
                        ' QuickBooks never wipes a value kept locally.
                        If vbillPaymentCreditCard.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", vbillPaymentCreditCard.UserData)
                            UpdateSQL = UpdateSQL & ",UserData=@UserData"
                        End If
                        ' If() turns a Nothing TxnID into "", so the WHERE parameter always has a
                        ' value to bind.
                        .Parameters.AddWithValue("@TxnID", If(vbillPaymentCreditCard.TxnID, ""))
                        UpdateSQL = UpdateSQL & " WHERE TxnID=@TxnID"
                        ' With TimeCreated blank and TimeModified set, "UPDATE
                        ' billpaymentcreditcard Set ,TimeModified=@TimeModified" becomes "UPDATE
                        ' billpaymentcreditcard Set TimeModified=@TimeModified". Only a comma
                        ' directly after Set is removed.
                        UpdateSQL = UpdateSQL.Replace("UPDATE billpaymentcreditcard Set ,", "UPDATE billpaymentcreditcard Set ")
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = UpdateSQL
                    End With
                    commandAccess.ExecuteNonQuery()
                    ' gRowsUpdated and gRowsAdded are global tallies shared by every writer and
                    ' every call, separate from the progress counter.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    InsertSQLA = ""
                    InsertSQLB = ""
                    ' Built as two parallel strings. InsertSQLA holds the column names and
                    ' InsertSQLB the placeholders, and every fragment after the first starts with
                    ' a comma. Both follow the order of the parameters, which OleDb needs for
                    ' positional binding.
                    UpdateSQL = "INSERT INTO billpaymentcreditcard ( "
                    commandAccess = New OleDb.OleDbCommand
                    'When you are dealing with Date values, Access does not like the string conversion
                    '   Therefore we need to convert the values to DateTime
                    With commandAccess
                        .Parameters.Clear()
                        ' TxnID is the first column, so it is the one fragment added without a
                        ' leading comma.
                        If vbillPaymentCreditCard.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", vbillPaymentCreditCard.TxnID)
                            InsertSQLA = InsertSQLA & "TxnID"
                            InsertSQLB = InsertSQLB & "@TxnID"
                        End If
                        If vbillPaymentCreditCard.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", System.Convert.ToDateTime(vbillPaymentCreditCard.TimeCreated))
                            InsertSQLA = InsertSQLA & ",TimeCreated"
                            InsertSQLB = InsertSQLB & ",@TimeCreated"
                        End If
                        If vbillPaymentCreditCard.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", System.Convert.ToDateTime(vbillPaymentCreditCard.TimeModified))
                            InsertSQLA = InsertSQLA & ",TimeModified"
                            InsertSQLB = InsertSQLB & ",@TimeModified"
                        End If
                        If vbillPaymentCreditCard.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", vbillPaymentCreditCard.EditSequence)
                            InsertSQLA = InsertSQLA & ",EditSequence"
                            InsertSQLB = InsertSQLB & ",@EditSequence"
                        End If
                        If vbillPaymentCreditCard.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(vbillPaymentCreditCard.TxnNumber))
                            InsertSQLA = InsertSQLA & ",TxnNumber"
                            InsertSQLB = InsertSQLB & ",@TxnNumber"
                        End If
                        If vbillPaymentCreditCard.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", vbillPaymentCreditCard.PayeeEntityRef_ListID)
                            InsertSQLA = InsertSQLA & ",PayeeEntityRef_ListID"
                            InsertSQLB = InsertSQLB & ",@PayeeEntityRef_ListID"
                        End If
                        If vbillPaymentCreditCard.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", vbillPaymentCreditCard.PayeeEntityRef_FullName)
                            InsertSQLA = InsertSQLA & ",PayeeEntityRef_FullName"
                            InsertSQLB = InsertSQLB & ",@PayeeEntityRef_FullName"
                        End If
                        If vbillPaymentCreditCard.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", vbillPaymentCreditCard.APAccountRef_ListID)
                            InsertSQLA = InsertSQLA & ",APAccountRef_ListID"
                            InsertSQLB = InsertSQLB & ",@APAccountRef_ListID"
                        End If
                        If vbillPaymentCreditCard.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", vbillPaymentCreditCard.APAccountRef_FullName)
                            InsertSQLA = InsertSQLA & ",APAccountRef_FullName"
                            InsertSQLB = InsertSQLB & ",@APAccountRef_FullName"
                        End If
                        If vbillPaymentCreditCard.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", System.Convert.ToDateTime(vbillPaymentCreditCard.TxnDate))
                            InsertSQLA = InsertSQLA & ",TxnDate"
                            InsertSQLB = InsertSQLB & ",@TxnDate"
                        End If
                        If vbillPaymentCreditCard.CreditCardAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CreditCardAccountRef_ListID", vbillPaymentCreditCard.CreditCardAccountRef_ListID)
                            InsertSQLA = InsertSQLA & ",CreditCardAccountRef_ListID"
                            InsertSQLB = InsertSQLB & ",@CreditCardAccountRef_ListID"
                        End If
                        If vbillPaymentCreditCard.CreditCardAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CreditCardAccountRef_FullName", vbillPaymentCreditCard.CreditCardAccountRef_FullName)
                            InsertSQLA = InsertSQLA & ",CreditCardAccountRef_FullName"
                            InsertSQLB = InsertSQLB & ",@CreditCardAccountRef_FullName"
                        End If
                        If vbillPaymentCreditCard.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", System.Convert.ToDecimal(vbillPaymentCreditCard.Amount, Globalization.CultureInfo.InvariantCulture))
                            InsertSQLA = InsertSQLA & ",Amount"
                            InsertSQLB = InsertSQLB & ",@Amount"
                        End If
                        If vbillPaymentCreditCard.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", vbillPaymentCreditCard.CurrencyRef_ListID)
                            InsertSQLA = InsertSQLA & ",CurrencyRef_ListID"
                            InsertSQLB = InsertSQLB & ",@CurrencyRef_ListID"
                        End If
                        If vbillPaymentCreditCard.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", vbillPaymentCreditCard.CurrencyRef_FullName)
                            InsertSQLA = InsertSQLA & ",CurrencyRef_FullName"
                            InsertSQLB = InsertSQLB & ",@CurrencyRef_FullName"
                        End If
                        If vbillPaymentCreditCard.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", System.Convert.ToDecimal(vbillPaymentCreditCard.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            InsertSQLA = InsertSQLA & ",ExchangeRate"
                            InsertSQLB = InsertSQLB & ",@ExchangeRate"
                        End If
                        If vbillPaymentCreditCard.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", System.Convert.ToDecimal(vbillPaymentCreditCard.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            InsertSQLA = InsertSQLA & ",AmountInHomeCurrency"
                            InsertSQLB = InsertSQLB & ",@AmountInHomeCurrency"
                        End If
                        If vbillPaymentCreditCard.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", vbillPaymentCreditCard.RefNumber)
                            InsertSQLA = InsertSQLA & ",RefNumber"
                            InsertSQLB = InsertSQLB & ",@RefNumber"
                        End If
                        If vbillPaymentCreditCard.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", vbillPaymentCreditCard.Memo)
                            InsertSQLA = InsertSQLA & ",[Memo]"
                            InsertSQLB = InsertSQLB & ",@FooMemo"
                        End If
                        If vbillPaymentCreditCard.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", vbillPaymentCreditCard.ExternalGUID)
                            InsertSQLA = InsertSQLA & ",ExternalGUID"
                            InsertSQLB = InsertSQLB & ",@ExternalGUID"
                        End If
                        If vbillPaymentCreditCard.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", vbillPaymentCreditCard.UserData)
                            InsertSQLA = InsertSQLA & ",UserData"
                            InsertSQLB = InsertSQLB & ",@UserData"
                        End If
                        ' For a record with only TxnID, TimeCreated and Amount set, this yields
                        ' "INSERT INTO billpaymentcreditcard ( TxnID,TimeCreated,Amount ) VALUES (
                        ' @TxnID,@TimeCreated,@Amount )".
                        UpdateSQL = UpdateSQL & InsertSQLA & " ) VALUES ( " & InsertSQLB & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = UpdateSQL
                    End With
                    commandAccess.ExecuteNonQuery()
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' The failing command is disposed. The log entry includes the SQL built so far, so
                ' a bad column or value can be traced from the log alone.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & vbillPaymentCreditCard.TxnID & ". " & UpdateSQL & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Access", ex.Message, vbillPaymentCreditCard.TxnID)
            End Try
        Next

        'for the AppliedToTxnRet
        '	Then populate the database, I'm backing it up again by the OpenDatabaseConnection in case
        '		it was closed during the populate of the Customer (Server connection gets disconnected
        '		) happens sometime with access.
        For Each vbillPaymentCreditCard As BillPaymentCreditCard In _billPaymentCreditCardList
            ' A record with no applied lines has its appliedtotxnret rows deleted and none inserted. A
            ' record with lines has them all deleted and inserted again, so a rerun replaces them
            ' instead of adding duplicates.
            If gSupportSubTablesPopulate Then
                If vbillPaymentCreditCard.appliedToTxnRetList.Count > 0 Then
                    ' Cancel is checked once per record that has lines, before its old lines are
                    ' deleted, so a cancel stops before the next record's lines are touched.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return
                    End If
                    'Cancel here
                    DeleteChildRecordFromDB("appliedtotxnret", vbillPaymentCreditCard.TxnID)
                    RaiseEvent StatusEvent("Sending to database: AppliedToTxnRet")
                    ' counter and total restart for each record. RecordEvent here reports progress
                    ' within one record's lines, not across the whole list.
                    Dim counter As Int64 = 0
                    Dim total As Int64 = vbillPaymentCreditCard.appliedToTxnRetList.Count
                    For Each vappliedToTxnRet As AppliedToTxnRet In vbillPaymentCreditCard.appliedToTxnRetList
                        Try
                            counter += 1
                            RaiseEvent RecordEvent(counter, total)
                            InsertSQLA = ""
                            InsertSQLB = ""
                            ' Uses the same paired-string build as the main insert. PARENT_IDKEY
                            ' links the line to its bill payment's TxnID, and SeqNum is its
                            ' 1-based position; WalkBillPaymentCreditCardRet sets both.
                            UpdateSQL = "INSERT INTO appliedtotxnret ( "
                            commandAccess = New OleDb.OleDbCommand
                            'When you are dealing with Date values, Access does not like the string conversion
                            '   Therefore we need to convert the values to DateTime
                            With commandAccess
                                .Parameters.Clear()
                                If vappliedToTxnRet.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", vappliedToTxnRet.TxnID)
                                    InsertSQLA = InsertSQLA & "TxnID"
                                    InsertSQLB = InsertSQLB & "@TxnID"
                                End If
                                If vappliedToTxnRet.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", vappliedToTxnRet.TxnType)
                                    InsertSQLA = InsertSQLA & ",TxnType"
                                    InsertSQLB = InsertSQLB & ",@TxnType"
                                End If
                                If vappliedToTxnRet.TxnDate <> "" Then
                                    .Parameters.AddWithValue("@TxnDate", System.Convert.ToDateTime(vappliedToTxnRet.TxnDate))
                                    InsertSQLA = InsertSQLA & ",TxnDate"
                                    InsertSQLB = InsertSQLB & ",@TxnDate"
                                End If
                                If vappliedToTxnRet.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", vappliedToTxnRet.RefNumber)
                                    InsertSQLA = InsertSQLA & ",RefNumber"
                                    InsertSQLB = InsertSQLB & ",@RefNumber"
                                End If
                                If vappliedToTxnRet.BalanceRemaining <> "" Then
                                    .Parameters.AddWithValue("@BalanceRemaining", System.Convert.ToDecimal(vappliedToTxnRet.BalanceRemaining, Globalization.CultureInfo.InvariantCulture))
                                    InsertSQLA = InsertSQLA & ",BalanceRemaining"
                                    InsertSQLB = InsertSQLB & ",@BalanceRemaining"
                                End If
                                If vappliedToTxnRet.CreditRemaining <> "" Then
                                    .Parameters.AddWithValue("@CreditRemaining", System.Convert.ToDecimal(vappliedToTxnRet.CreditRemaining, Globalization.CultureInfo.InvariantCulture))
                                    InsertSQLA = InsertSQLA & ",CreditRemaining"
                                    InsertSQLB = InsertSQLB & ",@CreditRemaining"
                                End If
                                If vappliedToTxnRet.CreditRemainingInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", System.Convert.ToDecimal(vappliedToTxnRet.CreditRemainingInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                                    InsertSQLA = InsertSQLA & ",CreditRemainingInHomeCurrency"
                                    InsertSQLB = InsertSQLB & ",@CreditRemainingInHomeCurrency"
                                End If
                                If vappliedToTxnRet.RefundAmountInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@RefundAmountInHomeCurrency", System.Convert.ToDecimal(vappliedToTxnRet.RefundAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                                    InsertSQLA = InsertSQLA & ",RefundAmountInHomeCurrency"
                                    InsertSQLB = InsertSQLB & ",@RefundAmountInHomeCurrency"
                                End If
                                If vappliedToTxnRet.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", System.Convert.ToDecimal(vappliedToTxnRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                    InsertSQLA = InsertSQLA & ",Amount"
                                    InsertSQLB = InsertSQLB & ",@Amount"
                                End If
                                If vappliedToTxnRet.DiscountAmount <> "" Then
                                    .Parameters.AddWithValue("@DiscountAmount", System.Convert.ToDecimal(vappliedToTxnRet.DiscountAmount, Globalization.CultureInfo.InvariantCulture))
                                    InsertSQLA = InsertSQLA & ",DiscountAmount"
                                    InsertSQLB = InsertSQLB & ",@DiscountAmount"
                                End If
                                If vappliedToTxnRet.DiscountAccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_ListID", vappliedToTxnRet.DiscountAccountRef_ListID)
                                    InsertSQLA = InsertSQLA & ",DiscountAccountRef_ListID"
                                    InsertSQLB = InsertSQLB & ",@DiscountAccountRef_ListID"
                                End If
                                If vappliedToTxnRet.DiscountAccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_FullName", vappliedToTxnRet.DiscountAccountRef_FullName)
                                    InsertSQLA = InsertSQLA & ",DiscountAccountRef_FullName"
                                    InsertSQLB = InsertSQLB & ",@DiscountAccountRef_FullName"
                                End If
                                If vappliedToTxnRet.DiscountClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_ListID", vappliedToTxnRet.DiscountClassRef_ListID)
                                    InsertSQLA = InsertSQLA & ",DiscountClassRef_ListID"
                                    InsertSQLB = InsertSQLB & ",@DiscountClassRef_ListID"
                                End If
                                If vappliedToTxnRet.DiscountClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_FullName", vappliedToTxnRet.DiscountClassRef_FullName)
                                    InsertSQLA = InsertSQLA & ",DiscountClassRef_FullName"
                                    InsertSQLB = InsertSQLB & ",@DiscountClassRef_FullName"
                                End If
                                If vappliedToTxnRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", vappliedToTxnRet.PARENT_IDKEY)
                                    InsertSQLA = InsertSQLA & ",PARENT_IDKEY"
                                    InsertSQLB = InsertSQLB & ",@PARENT_IDKEY"
                                End If
                                ' SeqNum is turned into text for the emptiness test and parsed
                                ' back to Integer for the parameter, so the stored value is the
                                ' 1-based position.
                                If CStr(vappliedToTxnRet.SeqNum) <> "" Then
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(vappliedToTxnRet.SeqNum))
                                    InsertSQLA = InsertSQLA & ",SeqNum"
                                    InsertSQLB = InsertSQLB & ",@SeqNum"
                                End If
                                UpdateSQL = UpdateSQL & InsertSQLA & " ) VALUES ( " & InsertSQLB & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = UpdateSQL
                            End With
                            commandAccess.ExecuteNonQuery()
                        Catch ex As Exception
                            ' One failed line is logged under AppliedToTxnRet with its SQL, and
                            ' the other lines of the same record are still inserted.
                            If commandAccess IsNot Nothing Then commandAccess.Dispose()
                            glog.LogEntry(gError, "Error Populating Access db. TxnID:" & vappliedToTxnRet.TxnID & ". " & UpdateSQL & " " & ex.Message, gMyName)
                            NewError("AppliedToTxnRet", "Populating Access", ex.Message, vappliedToTxnRet.TxnID)
                        End Try
                    Next
                Else
                    ' A record with no lines in the reply has any stored lines removed, so a line
                    ' dropped in QuickBooks does not linger locally.
                    DeleteChildRecordFromDB("appliedtotxnret", vbillPaymentCreditCard.TxnID)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' The same two passes as AccessPopulate, run through SqlClient on oConnSQL. SqlClient binds
    ''' @-named parameters by name, so the order of the AddWithValue calls does not affect binding
    ''' here, though the text keeps the same column order as the Access writer.
    ''' </summary>
    Private Sub SQLServerPopulate(_billPaymentCreditCardList As List(Of BillPaymentCreditCard))
        '*************************************************************************************************
        'Purpose  Sending To SQL Server Database
        'Inputs
        'Outputs
        'Update History:
        '*************************************************************************************************
        Dim quickBooksCount As String = ""
        Dim UpdateSQL As String = ""
        Dim InsertSQLA As String = ""
        Dim InsertSQLB As String = ""
        ' Serves the same purpose as in AccessPopulate: either replaced by every lookup or left at
        ' 0 for the whole list, then compared late-bound.
        Dim recordCount As Object = 0


        For Each vbillPaymentCreditCard As BillPaymentCreditCard In _billPaymentCreditCardList
            Try
                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                ' Shares the same global progress counter as the other writers, counted before the
                ' cancel check.
                gRecordSent += 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                ' The same rule applies as in AccessPopulate. Without gSupportUserDataField, with
                ' a non-empty gAppendData and outside a refresh, recordCount stays 0 and every row
                ' is inserted.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    quickBooksCount = "SELECT COUNT(*) FROM billpaymentcreditcard WHERE TxnID = @TxnID"
                    commandSQL = New SqlClient.SqlCommand(quickBooksCount, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@TxnID", vbillPaymentCreditCard.TxnID)
                    ' COUNT(*) returns an Integer here. The late-bound > 0 test picks UPDATE for
                    ' an existing TxnID and INSERT otherwise.
                    recordCount = commandSQL.ExecuteScalar
                    commandSQL.Dispose()
                End If

                If recordCount > 0 Then
                    ' Follows the same partial-update rule as Access: blank fields are left out,
                    ' LSData is always cleared, UserData is set only when present, and TxnID is
                    ' the key in WHERE.
                    UpdateSQL = "UPDATE billpaymentcreditcard Set "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If vbillPaymentCreditCard.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", System.Convert.ToDateTime(vbillPaymentCreditCard.TimeCreated))
                            UpdateSQL = UpdateSQL & "TimeCreated=@TimeCreated"
                        End If
                        If vbillPaymentCreditCard.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", System.Convert.ToDateTime(vbillPaymentCreditCard.TimeModified))
                            UpdateSQL = UpdateSQL & ",TimeModified=@TimeModified"
                        End If
                        If vbillPaymentCreditCard.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", vbillPaymentCreditCard.EditSequence)
                            UpdateSQL = UpdateSQL & ",EditSequence=@EditSequence"
                        End If
                        If vbillPaymentCreditCard.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(vbillPaymentCreditCard.TxnNumber))
                            UpdateSQL = UpdateSQL & ",TxnNumber=@TxnNumber"
                        End If
                        If vbillPaymentCreditCard.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", vbillPaymentCreditCard.PayeeEntityRef_ListID)
                            UpdateSQL = UpdateSQL & ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
                        End If
                        If vbillPaymentCreditCard.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", vbillPaymentCreditCard.PayeeEntityRef_FullName)
                            UpdateSQL = UpdateSQL & ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
                        End If
                        If vbillPaymentCreditCard.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", vbillPaymentCreditCard.APAccountRef_ListID)
                            UpdateSQL = UpdateSQL & ",APAccountRef_ListID=@APAccountRef_ListID"
                        End If
                        If vbillPaymentCreditCard.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", vbillPaymentCreditCard.APAccountRef_FullName)
                            UpdateSQL = UpdateSQL & ",APAccountRef_FullName=@APAccountRef_FullName"
                        End If
                        If vbillPaymentCreditCard.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", System.Convert.ToDateTime(vbillPaymentCreditCard.TxnDate))
                            UpdateSQL = UpdateSQL & ",TxnDate=@TxnDate"
                        End If
                        If vbillPaymentCreditCard.CreditCardAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CreditCardAccountRef_ListID", vbillPaymentCreditCard.CreditCardAccountRef_ListID)
                            UpdateSQL = UpdateSQL & ",CreditCardAccountRef_ListID=@CreditCardAccountRef_ListID"
                        End If
                        If vbillPaymentCreditCard.CreditCardAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CreditCardAccountRef_FullName", vbillPaymentCreditCard.CreditCardAccountRef_FullName)
                            UpdateSQL = UpdateSQL & ",CreditCardAccountRef_FullName=@CreditCardAccountRef_FullName"
                        End If
                        If vbillPaymentCreditCard.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", System.Convert.ToDecimal(vbillPaymentCreditCard.Amount, Globalization.CultureInfo.InvariantCulture))
                            UpdateSQL = UpdateSQL & ",Amount=@Amount"
                        End If
                        If vbillPaymentCreditCard.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", vbillPaymentCreditCard.CurrencyRef_ListID)
                            UpdateSQL = UpdateSQL & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If vbillPaymentCreditCard.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", vbillPaymentCreditCard.CurrencyRef_FullName)
                            UpdateSQL = UpdateSQL & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        If vbillPaymentCreditCard.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", System.Convert.ToDecimal(vbillPaymentCreditCard.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            UpdateSQL = UpdateSQL & ",ExchangeRate=@ExchangeRate"
                        End If
                        If vbillPaymentCreditCard.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", System.Convert.ToDecimal(vbillPaymentCreditCard.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            UpdateSQL = UpdateSQL & ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If
                        If vbillPaymentCreditCard.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", vbillPaymentCreditCard.RefNumber)
                            UpdateSQL = UpdateSQL & ",RefNumber=@RefNumber"
                        End If
                        If vbillPaymentCreditCard.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", vbillPaymentCreditCard.Memo)
                            ' SQL Server reads the square brackets as identifier quoting, so the
                            ' Memo column name is taken literally.
                            UpdateSQL = UpdateSQL & ",[Memo]=@FooMemo"
                        End If
                        If vbillPaymentCreditCard.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", vbillPaymentCreditCard.ExternalGUID)
                            UpdateSQL = UpdateSQL & ",ExternalGUID=@ExternalGUID"
                        End If
                        .Parameters.AddWithValue("@LSData", "")
                        UpdateSQL = UpdateSQL & ",LSData=@LSData"
                        If vbillPaymentCreditCard.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", vbillPaymentCreditCard.UserData)
                            UpdateSQL = UpdateSQL & ",UserData=@UserData"
                        End If
                        .Parameters.AddWithValue("@TxnID", If(vbillPaymentCreditCard.TxnID, ""))
                        UpdateSQL = UpdateSQL & " WHERE TxnID=@TxnID"
                        ' Drops the stray comma left when TimeCreated is blank; the SET list
                        ' itself is never empty because LSData is always present.
                        UpdateSQL = UpdateSQL.Replace("UPDATE billpaymentcreditcard Set ,", "UPDATE billpaymentcreditcard Set ")
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = UpdateSQL
                    End With
                    commandSQL.ExecuteNonQuery()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    InsertSQLA = ""
                    InsertSQLB = ""
                    ' The insert lists only non-empty fields. Columns left out take whatever
                    ' default the table defines.
                    UpdateSQL = "INSERT INTO billpaymentcreditcard ( "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If vbillPaymentCreditCard.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", vbillPaymentCreditCard.TxnID)
                            InsertSQLA = InsertSQLA & "TxnID"
                            InsertSQLB = InsertSQLB & "@TxnID"
                        End If
                        If vbillPaymentCreditCard.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", System.Convert.ToDateTime(vbillPaymentCreditCard.TimeCreated))
                            InsertSQLA = InsertSQLA & ",TimeCreated"
                            InsertSQLB = InsertSQLB & ",@TimeCreated"
                        End If
                        If vbillPaymentCreditCard.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", System.Convert.ToDateTime(vbillPaymentCreditCard.TimeModified))
                            InsertSQLA = InsertSQLA & ",TimeModified"
                            InsertSQLB = InsertSQLB & ",@TimeModified"
                        End If
                        If vbillPaymentCreditCard.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", vbillPaymentCreditCard.EditSequence)
                            InsertSQLA = InsertSQLA & ",EditSequence"
                            InsertSQLB = InsertSQLB & ",@EditSequence"
                        End If
                        If vbillPaymentCreditCard.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(vbillPaymentCreditCard.TxnNumber))
                            InsertSQLA = InsertSQLA & ",TxnNumber"
                            InsertSQLB = InsertSQLB & ",@TxnNumber"
                        End If
                        If vbillPaymentCreditCard.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", vbillPaymentCreditCard.PayeeEntityRef_ListID)
                            InsertSQLA = InsertSQLA & ",PayeeEntityRef_ListID"
                            InsertSQLB = InsertSQLB & ",@PayeeEntityRef_ListID"
                        End If
                        If vbillPaymentCreditCard.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", vbillPaymentCreditCard.PayeeEntityRef_FullName)
                            InsertSQLA = InsertSQLA & ",PayeeEntityRef_FullName"
                            InsertSQLB = InsertSQLB & ",@PayeeEntityRef_FullName"
                        End If
                        If vbillPaymentCreditCard.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", vbillPaymentCreditCard.APAccountRef_ListID)
                            InsertSQLA = InsertSQLA & ",APAccountRef_ListID"
                            InsertSQLB = InsertSQLB & ",@APAccountRef_ListID"
                        End If
                        If vbillPaymentCreditCard.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", vbillPaymentCreditCard.APAccountRef_FullName)
                            InsertSQLA = InsertSQLA & ",APAccountRef_FullName"
                            InsertSQLB = InsertSQLB & ",@APAccountRef_FullName"
                        End If
                        If vbillPaymentCreditCard.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", System.Convert.ToDateTime(vbillPaymentCreditCard.TxnDate))
                            InsertSQLA = InsertSQLA & ",TxnDate"
                            InsertSQLB = InsertSQLB & ",@TxnDate"
                        End If
                        If vbillPaymentCreditCard.CreditCardAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CreditCardAccountRef_ListID", vbillPaymentCreditCard.CreditCardAccountRef_ListID)
                            InsertSQLA = InsertSQLA & ",CreditCardAccountRef_ListID"
                            InsertSQLB = InsertSQLB & ",@CreditCardAccountRef_ListID"
                        End If
                        If vbillPaymentCreditCard.CreditCardAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CreditCardAccountRef_FullName", vbillPaymentCreditCard.CreditCardAccountRef_FullName)
                            InsertSQLA = InsertSQLA & ",CreditCardAccountRef_FullName"
                            InsertSQLB = InsertSQLB & ",@CreditCardAccountRef_FullName"
                        End If
                        If vbillPaymentCreditCard.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", System.Convert.ToDecimal(vbillPaymentCreditCard.Amount, Globalization.CultureInfo.InvariantCulture))
                            InsertSQLA = InsertSQLA & ",Amount"
                            InsertSQLB = InsertSQLB & ",@Amount"
                        End If
                        If vbillPaymentCreditCard.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", vbillPaymentCreditCard.CurrencyRef_ListID)
                            InsertSQLA = InsertSQLA & ",CurrencyRef_ListID"
                            InsertSQLB = InsertSQLB & ",@CurrencyRef_ListID"
                        End If
                        If vbillPaymentCreditCard.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", vbillPaymentCreditCard.CurrencyRef_FullName)
                            InsertSQLA = InsertSQLA & ",CurrencyRef_FullName"
                            InsertSQLB = InsertSQLB & ",@CurrencyRef_FullName"
                        End If
                        If vbillPaymentCreditCard.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", System.Convert.ToDecimal(vbillPaymentCreditCard.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            InsertSQLA = InsertSQLA & ",ExchangeRate"
                            InsertSQLB = InsertSQLB & ",@ExchangeRate"
                        End If
                        If vbillPaymentCreditCard.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", System.Convert.ToDecimal(vbillPaymentCreditCard.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            InsertSQLA = InsertSQLA & ",AmountInHomeCurrency"
                            InsertSQLB = InsertSQLB & ",@AmountInHomeCurrency"
                        End If
                        If vbillPaymentCreditCard.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", vbillPaymentCreditCard.RefNumber)
                            InsertSQLA = InsertSQLA & ",RefNumber"
                            InsertSQLB = InsertSQLB & ",@RefNumber"
                        End If
                        If vbillPaymentCreditCard.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", vbillPaymentCreditCard.Memo)
                            InsertSQLA = InsertSQLA & ",[Memo]"
                            InsertSQLB = InsertSQLB & ",@FooMemo"
                        End If
                        If vbillPaymentCreditCard.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", vbillPaymentCreditCard.ExternalGUID)
                            InsertSQLA = InsertSQLA & ",ExternalGUID"
                            InsertSQLB = InsertSQLB & ",@ExternalGUID"
                        End If
                        If vbillPaymentCreditCard.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", vbillPaymentCreditCard.UserData)
                            InsertSQLA = InsertSQLA & ",UserData"
                            InsertSQLB = InsertSQLB & ",@UserData"
                        End If
                        ' Joins the column list and the placeholder list into one INSERT
                        ' statement, in the form shown for the Access writer.
                        UpdateSQL = UpdateSQL & InsertSQLA & " ) VALUES ( " & InsertSQLB & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = UpdateSQL
                    End With
                    commandSQL.ExecuteNonQuery()
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' Logs the failing row's TxnID and SQL under the SQL Server label; the loop
                ' continues with the next record.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & vbillPaymentCreditCard.TxnID & ". " & UpdateSQL & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, vbillPaymentCreditCard.TxnID)
            End Try
        Next

        'for the AppliedToTxnRet
        For Each vbillPaymentCreditCard As BillPaymentCreditCard In _billPaymentCreditCardList
            ' With gSupportSubTablesPopulate off, appliedtotxnret is left untouched, whatever the
            ' reply holds. With it on, each record's stored lines are replaced by the ones just
            ' parsed.
            If gSupportSubTablesPopulate Then
                If vbillPaymentCreditCard.appliedToTxnRetList.Count > 0 Then
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return
                    End If
                    'Cancel here
                    DeleteChildRecordFromDB("appliedtotxnret", vbillPaymentCreditCard.TxnID)
                    RaiseEvent StatusEvent("Sending to database: AppliedToTxnRet")
                    ' The per-record progress counter restarts for each bill payment, as in the
                    ' Access writer.
                    Dim counter As Int64 = 0
                    Dim total As Int64 = vbillPaymentCreditCard.appliedToTxnRetList.Count
                    For Each vappliedToTxnRet As AppliedToTxnRet In vbillPaymentCreditCard.appliedToTxnRetList
                        Try
                            counter += 1
                            RaiseEvent RecordEvent(counter, total)
                            InsertSQLA = ""
                            InsertSQLB = ""
                            ' Lines are always inserted, never updated, because the record's old
                            ' lines were deleted just above.
                            UpdateSQL = "INSERT INTO appliedtotxnret ( "
                            commandSQL = New SqlClient.SqlCommand
                            With commandSQL
                                .Parameters.Clear()
                                If vappliedToTxnRet.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", vappliedToTxnRet.TxnID)
                                    InsertSQLA = InsertSQLA & "TxnID"
                                    InsertSQLB = InsertSQLB & "@TxnID"
                                End If
                                If vappliedToTxnRet.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", vappliedToTxnRet.TxnType)
                                    InsertSQLA = InsertSQLA & ",TxnType"
                                    InsertSQLB = InsertSQLB & ",@TxnType"
                                End If
                                If vappliedToTxnRet.TxnDate <> "" Then
                                    .Parameters.AddWithValue("@TxnDate", System.Convert.ToDateTime(vappliedToTxnRet.TxnDate))
                                    InsertSQLA = InsertSQLA & ",TxnDate"
                                    InsertSQLB = InsertSQLB & ",@TxnDate"
                                End If
                                If vappliedToTxnRet.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", vappliedToTxnRet.RefNumber)
                                    InsertSQLA = InsertSQLA & ",RefNumber"
                                    InsertSQLB = InsertSQLB & ",@RefNumber"
                                End If
                                If vappliedToTxnRet.BalanceRemaining <> "" Then
                                    .Parameters.AddWithValue("@BalanceRemaining", System.Convert.ToDecimal(vappliedToTxnRet.BalanceRemaining, Globalization.CultureInfo.InvariantCulture))
                                    InsertSQLA = InsertSQLA & ",BalanceRemaining"
                                    InsertSQLB = InsertSQLB & ",@BalanceRemaining"
                                End If
                                If vappliedToTxnRet.CreditRemaining <> "" Then
                                    .Parameters.AddWithValue("@CreditRemaining", System.Convert.ToDecimal(vappliedToTxnRet.CreditRemaining, Globalization.CultureInfo.InvariantCulture))
                                    InsertSQLA = InsertSQLA & ",CreditRemaining"
                                    InsertSQLB = InsertSQLB & ",@CreditRemaining"
                                End If
                                If vappliedToTxnRet.CreditRemainingInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", System.Convert.ToDecimal(vappliedToTxnRet.CreditRemainingInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                                    InsertSQLA = InsertSQLA & ",CreditRemainingInHomeCurrency"
                                    InsertSQLB = InsertSQLB & ",@CreditRemainingInHomeCurrency"
                                End If
                                If vappliedToTxnRet.RefundAmountInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@RefundAmountInHomeCurrency", System.Convert.ToDecimal(vappliedToTxnRet.RefundAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                                    InsertSQLA = InsertSQLA & ",RefundAmountInHomeCurrency"
                                    InsertSQLB = InsertSQLB & ",@RefundAmountInHomeCurrency"
                                End If
                                If vappliedToTxnRet.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", System.Convert.ToDecimal(vappliedToTxnRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                    InsertSQLA = InsertSQLA & ",Amount"
                                    InsertSQLB = InsertSQLB & ",@Amount"
                                End If
                                If vappliedToTxnRet.DiscountAmount <> "" Then
                                    .Parameters.AddWithValue("@DiscountAmount", System.Convert.ToDecimal(vappliedToTxnRet.DiscountAmount, Globalization.CultureInfo.InvariantCulture))
                                    InsertSQLA = InsertSQLA & ",DiscountAmount"
                                    InsertSQLB = InsertSQLB & ",@DiscountAmount"
                                End If
                                If vappliedToTxnRet.DiscountAccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_ListID", vappliedToTxnRet.DiscountAccountRef_ListID)
                                    InsertSQLA = InsertSQLA & ",DiscountAccountRef_ListID"
                                    InsertSQLB = InsertSQLB & ",@DiscountAccountRef_ListID"
                                End If
                                If vappliedToTxnRet.DiscountAccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_FullName", vappliedToTxnRet.DiscountAccountRef_FullName)
                                    InsertSQLA = InsertSQLA & ",DiscountAccountRef_FullName"
                                    InsertSQLB = InsertSQLB & ",@DiscountAccountRef_FullName"
                                End If
                                If vappliedToTxnRet.DiscountClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_ListID", vappliedToTxnRet.DiscountClassRef_ListID)
                                    InsertSQLA = InsertSQLA & ",DiscountClassRef_ListID"
                                    InsertSQLB = InsertSQLB & ",@DiscountClassRef_ListID"
                                End If
                                If vappliedToTxnRet.DiscountClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_FullName", vappliedToTxnRet.DiscountClassRef_FullName)
                                    InsertSQLA = InsertSQLA & ",DiscountClassRef_FullName"
                                    InsertSQLB = InsertSQLB & ",@DiscountClassRef_FullName"
                                End If
                                If vappliedToTxnRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", vappliedToTxnRet.PARENT_IDKEY)
                                    InsertSQLA = InsertSQLA & ",PARENT_IDKEY"
                                    InsertSQLB = InsertSQLB & ",@PARENT_IDKEY"
                                End If
                                If CStr(vappliedToTxnRet.SeqNum) <> "" Then
                                    ' SeqNum is parsed back to Integer, matching the Access
                                    ' writer; the value is the line's 1-based position in the
                                    ' reply.
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(vappliedToTxnRet.SeqNum))
                                    InsertSQLA = InsertSQLA & ",SeqNum"
                                    InsertSQLB = InsertSQLB & ",@SeqNum"
                                End If
                                UpdateSQL = UpdateSQL & InsertSQLA & " ) VALUES ( " & InsertSQLB & " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = UpdateSQL
                            End With
                            commandSQL.ExecuteNonQuery()
                        Catch ex As Exception
                            ' A failed line is recorded under AppliedToTxnRet with the line's
                            ' TxnID, not the parent's.
                            If commandSQL IsNot Nothing Then commandSQL.Dispose()
                            glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & vappliedToTxnRet.TxnID & ". " & UpdateSQL & " " & ex.Message, gMyName)
                            NewError("AppliedToTxnRet", "Populating Sql server db", ex.Message, vappliedToTxnRet.TxnID)
                        End Try
                    Next
                Else
                    ' A record whose reply lists no lines loses any lines stored for it earlier.
                    DeleteChildRecordFromDB("appliedtotxnret", vbillPaymentCreditCard.TxnID)
                End If
            End If
        Next

    End Sub

    Private Sub MySQLServerPopulate(_billPaymentCreditCardList As List(Of BillPaymentCreditCard))
        '*************************************************************************************************
        'Purpose  Sending To MySQL Server Database
        'Inputs
        'Outputs
        'Update History:
        '*************************************************************************************************
        Dim quickBooksCount As String = ""
        Dim UpdateSQL As String = ""
        Dim InsertSQLA As String = ""
        Dim InsertSQLB As String = ""
        ' Used the same way as in AccessPopulate; the MySQL lookup result replaces it on every row
        ' when the lookup runs.
        Dim recordCount As Object = 0

        For Each vbillPaymentCreditCard As BillPaymentCreditCard In _billPaymentCreditCardList
            Try
                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                gRecordSent += 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                ' The same rule applies as in AccessPopulate. Without gSupportUserDataField, with
                ' a non-empty gAppendData and outside a refresh, recordCount stays 0 and every row
                ' is inserted.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    quickBooksCount = "SELECT COUNT(*) FROM billpaymentcreditcard WHERE TxnID = @TxnID"
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(quickBooksCount, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@TxnID", vbillPaymentCreditCard.TxnID)
                    ' MySQL returns COUNT(*) as a 64-bit integer. The late-bound > 0 test handles
                    ' it the same way as the Integer from other providers.
                    recordCount = commandMySQL.ExecuteScalar
                    commandMySQL.Dispose()
                End If

                If recordCount > 0 Then
                    ' Follows the same partial-update rule: only non-empty fields, LSData always
                    ' cleared, UserData only when present, and TxnID in WHERE.
                    UpdateSQL = "UPDATE billpaymentcreditcard Set "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If vbillPaymentCreditCard.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", System.Convert.ToDateTime(vbillPaymentCreditCard.TimeCreated))
                            UpdateSQL = UpdateSQL & "TimeCreated=@TimeCreated"
                        End If
                        If vbillPaymentCreditCard.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", System.Convert.ToDateTime(vbillPaymentCreditCard.TimeModified))
                            UpdateSQL = UpdateSQL & ",TimeModified=@TimeModified"
                        End If
                        If vbillPaymentCreditCard.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", vbillPaymentCreditCard.EditSequence)
                            UpdateSQL = UpdateSQL & ",EditSequence=@EditSequence"
                        End If
                        If vbillPaymentCreditCard.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(vbillPaymentCreditCard.TxnNumber))
                            UpdateSQL = UpdateSQL & ",TxnNumber=@TxnNumber"
                        End If
                        If vbillPaymentCreditCard.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", vbillPaymentCreditCard.PayeeEntityRef_ListID)
                            UpdateSQL = UpdateSQL & ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
                        End If
                        If vbillPaymentCreditCard.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", vbillPaymentCreditCard.PayeeEntityRef_FullName)
                            UpdateSQL = UpdateSQL & ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
                        End If
                        If vbillPaymentCreditCard.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", vbillPaymentCreditCard.APAccountRef_ListID)
                            UpdateSQL = UpdateSQL & ",APAccountRef_ListID=@APAccountRef_ListID"
                        End If
                        If vbillPaymentCreditCard.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", vbillPaymentCreditCard.APAccountRef_FullName)
                            UpdateSQL = UpdateSQL & ",APAccountRef_FullName=@APAccountRef_FullName"
                        End If
                        If vbillPaymentCreditCard.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", System.Convert.ToDateTime(vbillPaymentCreditCard.TxnDate))
                            UpdateSQL = UpdateSQL & ",TxnDate=@TxnDate"
                        End If
                        If vbillPaymentCreditCard.CreditCardAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CreditCardAccountRef_ListID", vbillPaymentCreditCard.CreditCardAccountRef_ListID)
                            UpdateSQL = UpdateSQL & ",CreditCardAccountRef_ListID=@CreditCardAccountRef_ListID"
                        End If
                        If vbillPaymentCreditCard.CreditCardAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CreditCardAccountRef_FullName", vbillPaymentCreditCard.CreditCardAccountRef_FullName)
                            UpdateSQL = UpdateSQL & ",CreditCardAccountRef_FullName=@CreditCardAccountRef_FullName"
                        End If
                        If vbillPaymentCreditCard.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", System.Convert.ToDecimal(vbillPaymentCreditCard.Amount, Globalization.CultureInfo.InvariantCulture))
                            UpdateSQL = UpdateSQL & ",Amount=@Amount"
                        End If
                        If vbillPaymentCreditCard.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", vbillPaymentCreditCard.CurrencyRef_ListID)
                            UpdateSQL = UpdateSQL & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If vbillPaymentCreditCard.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", vbillPaymentCreditCard.CurrencyRef_FullName)
                            UpdateSQL = UpdateSQL & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        If vbillPaymentCreditCard.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", System.Convert.ToDecimal(vbillPaymentCreditCard.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            UpdateSQL = UpdateSQL & ",ExchangeRate=@ExchangeRate"
                        End If
                        If vbillPaymentCreditCard.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", System.Convert.ToDecimal(vbillPaymentCreditCard.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            UpdateSQL = UpdateSQL & ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If
                        If vbillPaymentCreditCard.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", vbillPaymentCreditCard.RefNumber)
                            UpdateSQL = UpdateSQL & ",RefNumber=@RefNumber"
                        End If
                        If vbillPaymentCreditCard.Memo <> "" Then
                            ' Memo is used unquoted as the column name here, with a plain @Memo
                            ' parameter rather than the @FooMemo name the Access and SQL Server
                            ' writers use.
                            .Parameters.AddWithValue("@Memo", vbillPaymentCreditCard.Memo)
                            UpdateSQL = UpdateSQL & ",Memo=@Memo"
                        End If
                        If vbillPaymentCreditCard.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", vbillPaymentCreditCard.ExternalGUID)
                            UpdateSQL = UpdateSQL & ",ExternalGUID=@ExternalGUID"
                        End If
                        .Parameters.AddWithValue("@LSData", "")
                        UpdateSQL = UpdateSQL & ",LSData=@LSData"
                        If vbillPaymentCreditCard.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", vbillPaymentCreditCard.UserData)
                            UpdateSQL = UpdateSQL & ",UserData=@UserData"
                        End If
                        .Parameters.AddWithValue("@TxnID", If(vbillPaymentCreditCard.TxnID, ""))
                        UpdateSQL = UpdateSQL & " WHERE TxnID=@TxnID"
                        ' Removes the comma left after Set when TimeCreated is blank, exactly as
                        ' in the other writers.
                        UpdateSQL = UpdateSQL.Replace("UPDATE billpaymentcreditcard Set ,", "UPDATE billpaymentcreditcard Set ")
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = UpdateSQL
                    End With
                    commandMySQL.ExecuteNonQuery()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    InsertSQLA = ""
                    InsertSQLB = ""
                    ' Same paired column and placeholder build. Blank fields are left out of the
                    ' INSERT entirely rather than written as empty strings.
                    UpdateSQL = "INSERT INTO billpaymentcreditcard ( "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If vbillPaymentCreditCard.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", vbillPaymentCreditCard.TxnID)
                            InsertSQLA = InsertSQLA & "TxnID"
                            InsertSQLB = InsertSQLB & "@TxnID"
                        End If
                        If vbillPaymentCreditCard.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", System.Convert.ToDateTime(vbillPaymentCreditCard.TimeCreated))
                            InsertSQLA = InsertSQLA & ",TimeCreated"
                            InsertSQLB = InsertSQLB & ",@TimeCreated"
                        End If
                        If vbillPaymentCreditCard.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", System.Convert.ToDateTime(vbillPaymentCreditCard.TimeModified))
                            InsertSQLA = InsertSQLA & ",TimeModified"
                            InsertSQLB = InsertSQLB & ",@TimeModified"
                        End If
                        If vbillPaymentCreditCard.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", vbillPaymentCreditCard.EditSequence)
                            InsertSQLA = InsertSQLA & ",EditSequence"
                            InsertSQLB = InsertSQLB & ",@EditSequence"
                        End If
                        If vbillPaymentCreditCard.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(vbillPaymentCreditCard.TxnNumber))
                            InsertSQLA = InsertSQLA & ",TxnNumber"
                            InsertSQLB = InsertSQLB & ",@TxnNumber"
                        End If
                        If vbillPaymentCreditCard.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", vbillPaymentCreditCard.PayeeEntityRef_ListID)
                            InsertSQLA = InsertSQLA & ",PayeeEntityRef_ListID"
                            InsertSQLB = InsertSQLB & ",@PayeeEntityRef_ListID"
                        End If
                        If vbillPaymentCreditCard.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", vbillPaymentCreditCard.PayeeEntityRef_FullName)
                            InsertSQLA = InsertSQLA & ",PayeeEntityRef_FullName"
                            InsertSQLB = InsertSQLB & ",@PayeeEntityRef_FullName"
                        End If
                        If vbillPaymentCreditCard.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", vbillPaymentCreditCard.APAccountRef_ListID)
                            InsertSQLA = InsertSQLA & ",APAccountRef_ListID"
                            InsertSQLB = InsertSQLB & ",@APAccountRef_ListID"
                        End If
                        If vbillPaymentCreditCard.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", vbillPaymentCreditCard.APAccountRef_FullName)
                            InsertSQLA = InsertSQLA & ",APAccountRef_FullName"
                            InsertSQLB = InsertSQLB & ",@APAccountRef_FullName"
                        End If
                        If vbillPaymentCreditCard.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", System.Convert.ToDateTime(vbillPaymentCreditCard.TxnDate))
                            InsertSQLA = InsertSQLA & ",TxnDate"
                            InsertSQLB = InsertSQLB & ",@TxnDate"
                        End If
                        If vbillPaymentCreditCard.CreditCardAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CreditCardAccountRef_ListID", vbillPaymentCreditCard.CreditCardAccountRef_ListID)
                            InsertSQLA = InsertSQLA & ",CreditCardAccountRef_ListID"
                            InsertSQLB = InsertSQLB & ",@CreditCardAccountRef_ListID"
                        End If
                        If vbillPaymentCreditCard.CreditCardAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CreditCardAccountRef_FullName", vbillPaymentCreditCard.CreditCardAccountRef_FullName)
                            InsertSQLA = InsertSQLA & ",CreditCardAccountRef_FullName"
                            InsertSQLB = InsertSQLB & ",@CreditCardAccountRef_FullName"
                        End If
                        If vbillPaymentCreditCard.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", System.Convert.ToDecimal(vbillPaymentCreditCard.Amount, Globalization.CultureInfo.InvariantCulture))
                            InsertSQLA = InsertSQLA & ",Amount"
                            InsertSQLB = InsertSQLB & ",@Amount"
                        End If
                        If vbillPaymentCreditCard.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", vbillPaymentCreditCard.CurrencyRef_ListID)
                            InsertSQLA = InsertSQLA & ",CurrencyRef_ListID"
                            InsertSQLB = InsertSQLB & ",@CurrencyRef_ListID"
                        End If
                        If vbillPaymentCreditCard.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", vbillPaymentCreditCard.CurrencyRef_FullName)
                            InsertSQLA = InsertSQLA & ",CurrencyRef_FullName"
                            InsertSQLB = InsertSQLB & ",@CurrencyRef_FullName"
                        End If
                        If vbillPaymentCreditCard.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", System.Convert.ToDecimal(vbillPaymentCreditCard.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            InsertSQLA = InsertSQLA & ",ExchangeRate"
                            InsertSQLB = InsertSQLB & ",@ExchangeRate"
                        End If
                        If vbillPaymentCreditCard.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", System.Convert.ToDecimal(vbillPaymentCreditCard.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            InsertSQLA = InsertSQLA & ",AmountInHomeCurrency"
                            InsertSQLB = InsertSQLB & ",@AmountInHomeCurrency"
                        End If
                        If vbillPaymentCreditCard.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", vbillPaymentCreditCard.RefNumber)
                            InsertSQLA = InsertSQLA & ",RefNumber"
                            InsertSQLB = InsertSQLB & ",@RefNumber"
                        End If
                        If vbillPaymentCreditCard.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", vbillPaymentCreditCard.Memo)
                            InsertSQLA = InsertSQLA & ",Memo"
                            InsertSQLB = InsertSQLB & ",@Memo"
                        End If
                        If vbillPaymentCreditCard.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", vbillPaymentCreditCard.ExternalGUID)
                            InsertSQLA = InsertSQLA & ",ExternalGUID"
                            InsertSQLB = InsertSQLB & ",@ExternalGUID"
                        End If
                        If vbillPaymentCreditCard.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", vbillPaymentCreditCard.UserData)
                            InsertSQLA = InsertSQLA & ",UserData"
                            InsertSQLB = InsertSQLB & ",@UserData"
                        End If
                        ' Completes the INSERT text from the two lists; the parameters already
                        ' carry the matching names.
                        UpdateSQL = UpdateSQL & InsertSQLA & " ) VALUES ( " & InsertSQLB & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = UpdateSQL
                    End With
                    commandMySQL.ExecuteNonQuery()
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' Disposes the failing command and logs its TxnID and SQL under the MySQL label;
                ' the other rows are still written.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & vbillPaymentCreditCard.TxnID & ". " & UpdateSQL & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, vbillPaymentCreditCard.TxnID)
            End Try
        Next

        'for the AppliedToTxnRet
        For Each vbillPaymentCreditCard As BillPaymentCreditCard In _billPaymentCreditCardList
            If gSupportSubTablesPopulate Then
                ' A record with lines has its stored lines deleted and reinserted. A record
                ' without lines has them deleted only, in the Else branch.
                If vbillPaymentCreditCard.appliedToTxnRetList.Count > 0 Then
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return
                    End If
                    'Cancel here
                    DeleteChildRecordFromDB("appliedtotxnret", vbillPaymentCreditCard.TxnID)
                    RaiseEvent StatusEvent("Sending to database: AppliedToTxnRet")
                    ' The per-record progress counter for the line inserts, restarting at one for
                    ' each bill payment.
                    Dim counter As Int64 = 0
                    Dim total As Int64 = vbillPaymentCreditCard.appliedToTxnRetList.Count
                    For Each vappliedToTxnRet As AppliedToTxnRet In vbillPaymentCreditCard.appliedToTxnRetList
                        Try
                            counter += 1
                            RaiseEvent RecordEvent(counter, total)
                            InsertSQLA = ""
                            InsertSQLB = ""
                            ' Lines are inserted fresh after the delete, so rerunning a load does
                            ' not duplicate them.
                            UpdateSQL = "INSERT INTO appliedtotxnret ( "
                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                If vappliedToTxnRet.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", vappliedToTxnRet.TxnID)
                                    InsertSQLA = InsertSQLA & "TxnID"
                                    InsertSQLB = InsertSQLB & "@TxnID"
                                End If
                                If vappliedToTxnRet.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", vappliedToTxnRet.TxnType)
                                    InsertSQLA = InsertSQLA & ",TxnType"
                                    InsertSQLB = InsertSQLB & ",@TxnType"
                                End If
                                If vappliedToTxnRet.TxnDate <> "" Then
                                    .Parameters.AddWithValue("@TxnDate", System.Convert.ToDateTime(vappliedToTxnRet.TxnDate))
                                    InsertSQLA = InsertSQLA & ",TxnDate"
                                    InsertSQLB = InsertSQLB & ",@TxnDate"
                                End If
                                If vappliedToTxnRet.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", vappliedToTxnRet.RefNumber)
                                    InsertSQLA = InsertSQLA & ",RefNumber"
                                    InsertSQLB = InsertSQLB & ",@RefNumber"
                                End If
                                If vappliedToTxnRet.BalanceRemaining <> "" Then
                                    .Parameters.AddWithValue("@BalanceRemaining", System.Convert.ToDecimal(vappliedToTxnRet.BalanceRemaining, Globalization.CultureInfo.InvariantCulture))
                                    InsertSQLA = InsertSQLA & ",BalanceRemaining"
                                    InsertSQLB = InsertSQLB & ",@BalanceRemaining"
                                End If
                                If vappliedToTxnRet.CreditRemaining <> "" Then
                                    .Parameters.AddWithValue("@CreditRemaining", System.Convert.ToDecimal(vappliedToTxnRet.CreditRemaining, Globalization.CultureInfo.InvariantCulture))
                                    InsertSQLA = InsertSQLA & ",CreditRemaining"
                                    InsertSQLB = InsertSQLB & ",@CreditRemaining"
                                End If
                                If vappliedToTxnRet.CreditRemainingInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", System.Convert.ToDecimal(vappliedToTxnRet.CreditRemainingInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                                    InsertSQLA = InsertSQLA & ",CreditRemainingInHomeCurrency"
                                    InsertSQLB = InsertSQLB & ",@CreditRemainingInHomeCurrency"
                                End If
                                If vappliedToTxnRet.RefundAmountInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@RefundAmountInHomeCurrency", System.Convert.ToDecimal(vappliedToTxnRet.RefundAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                                    InsertSQLA = InsertSQLA & ",RefundAmountInHomeCurrency"
                                    InsertSQLB = InsertSQLB & ",@RefundAmountInHomeCurrency"
                                End If
                                If vappliedToTxnRet.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", System.Convert.ToDecimal(vappliedToTxnRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                    InsertSQLA = InsertSQLA & ",Amount"
                                    InsertSQLB = InsertSQLB & ",@Amount"
                                End If
                                If vappliedToTxnRet.DiscountAmount <> "" Then
                                    .Parameters.AddWithValue("@DiscountAmount", System.Convert.ToDecimal(vappliedToTxnRet.DiscountAmount, Globalization.CultureInfo.InvariantCulture))
                                    InsertSQLA = InsertSQLA & ",DiscountAmount"
                                    InsertSQLB = InsertSQLB & ",@DiscountAmount"
                                End If
                                If vappliedToTxnRet.DiscountAccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_ListID", vappliedToTxnRet.DiscountAccountRef_ListID)
                                    InsertSQLA = InsertSQLA & ",DiscountAccountRef_ListID"
                                    InsertSQLB = InsertSQLB & ",@DiscountAccountRef_ListID"
                                End If
                                If vappliedToTxnRet.DiscountAccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_FullName", vappliedToTxnRet.DiscountAccountRef_FullName)
                                    InsertSQLA = InsertSQLA & ",DiscountAccountRef_FullName"
                                    InsertSQLB = InsertSQLB & ",@DiscountAccountRef_FullName"
                                End If
                                If vappliedToTxnRet.DiscountClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_ListID", vappliedToTxnRet.DiscountClassRef_ListID)
                                    InsertSQLA = InsertSQLA & ",DiscountClassRef_ListID"
                                    InsertSQLB = InsertSQLB & ",@DiscountClassRef_ListID"
                                End If
                                If vappliedToTxnRet.DiscountClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_FullName", vappliedToTxnRet.DiscountClassRef_FullName)
                                    InsertSQLA = InsertSQLA & ",DiscountClassRef_FullName"
                                    InsertSQLB = InsertSQLB & ",@DiscountClassRef_FullName"
                                End If
                                If vappliedToTxnRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", vappliedToTxnRet.PARENT_IDKEY)
                                    InsertSQLA = InsertSQLA & ",PARENT_IDKEY"
                                    InsertSQLB = InsertSQLB & ",@PARENT_IDKEY"
                                End If
                                If CStr(vappliedToTxnRet.SeqNum) <> "" Then
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(vappliedToTxnRet.SeqNum))
                                    InsertSQLA = InsertSQLA & ",SeqNum"
                                    InsertSQLB = InsertSQLB & ",@SeqNum"
                                End If
                                UpdateSQL = UpdateSQL & InsertSQLA & " ) VALUES ( " & InsertSQLB & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = UpdateSQL
                            End With
                            commandMySQL.ExecuteNonQuery()
                        Catch ex As Exception
                            ' A failed line is logged and the remaining lines of the record are
                            ' still tried.
                            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & vappliedToTxnRet.TxnID & ". " & UpdateSQL & " " & ex.Message, gMyName)
                            NewError("AppliedToTxnRet", "Populating MySQL server db", ex.Message, vappliedToTxnRet.TxnID)
                        End Try
                    Next
                Else
                    DeleteChildRecordFromDB("appliedtotxnret", vbillPaymentCreditCard.TxnID)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' The same two passes as AccessPopulate, run through ODP.NET on oConnOracle. Placeholders use
    ''' the :Name form, and parameters are created without a prefix. OracleCommand binds by position
    ''' unless BindByName is set, which this code does not set, so the order of Parameters.Add calls
    ''' must follow the placeholder order. TxnNumber and SeqNum are passed as they come, where the
    ''' other writers parse them to Integer.
    ''' </summary>
    Private Sub OraclePopulate(_billPaymentCreditCardList As List(Of BillPaymentCreditCard))
        '*************************************************************************************************
        'Purpose  Sending To Oracle Database
        'Inputs
        'Outputs
        'Update History:
        '*************************************************************************************************
        Dim quickBooksCount As String = ""
        Dim UpdateSQL As String = ""
        Dim InsertSQLA As String = ""
        Dim InsertSQLB As String = ""
        ' Holds the same role as in AccessPopulate; the Oracle lookup result replaces it on every
        ' row when the lookup runs.
        Dim recordCount As Object = 0

        For Each vbillPaymentCreditCard As BillPaymentCreditCard In _billPaymentCreditCardList
            Try
                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                gRecordSent += 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                ' The same rule applies as in AccessPopulate. Without gSupportUserDataField, with
                ' a non-empty gAppendData and outside a refresh, recordCount stays 0 and every row
                ' is inserted.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    quickBooksCount = "SELECT COUNT(*) FROM billpaymentcreditcard WHERE TxnID = :TxnID"
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(quickBooksCount, oConnOracle)
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", vbillPaymentCreditCard.TxnID))
                    ' Oracle returns COUNT(*) as a Decimal. The late-bound > 0 test still sends
                    ' existing TxnIDs to UPDATE.
                    recordCount = commandOracle.ExecuteScalar
                    commandOracle.Dispose()
                End If

                If recordCount > 0 Then
                    ' Same partial-update rule as the other writers. Because binding is
                    ' positional, the TxnID parameter is added last to match the WHERE placeholder
                    ' at the end.
                    UpdateSQL = "UPDATE billpaymentcreditcard Set "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If vbillPaymentCreditCard.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", System.Convert.ToDateTime(vbillPaymentCreditCard.TimeCreated)))
                            UpdateSQL = UpdateSQL & "TimeCreated=:TimeCreated"
                        End If
                        If vbillPaymentCreditCard.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", System.Convert.ToDateTime(vbillPaymentCreditCard.TimeModified)))
                            UpdateSQL = UpdateSQL & ",TimeModified=:TimeModified"
                        End If
                        If vbillPaymentCreditCard.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", vbillPaymentCreditCard.EditSequence))
                            UpdateSQL = UpdateSQL & ",EditSequence=:EditSequence"
                        End If
                        If vbillPaymentCreditCard.TxnNumber <> "" Then
                            ' TxnNumber is bound as the text from the reply, unlike the other
                            ' writers, which parse it with Integer.Parse first.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnNumber", vbillPaymentCreditCard.TxnNumber))
                            UpdateSQL = UpdateSQL & ",TxnNumber=:TxnNumber"
                        End If
                        If vbillPaymentCreditCard.PayeeEntityRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PayeeEntityRef_ListID", vbillPaymentCreditCard.PayeeEntityRef_ListID))
                            UpdateSQL = UpdateSQL & ",PayeeEntityRef_ListID=:PayeeEntityRef_ListID"
                        End If
                        If vbillPaymentCreditCard.PayeeEntityRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PayeeEntityRef_FullName", vbillPaymentCreditCard.PayeeEntityRef_FullName))
                            UpdateSQL = UpdateSQL & ",PayeeEntityRef_FullName=:PayeeEntityRef_FullName"
                        End If
                        If vbillPaymentCreditCard.APAccountRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("APAccountRef_ListID", vbillPaymentCreditCard.APAccountRef_ListID))
                            UpdateSQL = UpdateSQL & ",APAccountRef_ListID=:APAccountRef_ListID"
                        End If
                        If vbillPaymentCreditCard.APAccountRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("APAccountRef_FullName", vbillPaymentCreditCard.APAccountRef_FullName))
                            UpdateSQL = UpdateSQL & ",APAccountRef_FullName=:APAccountRef_FullName"
                        End If
                        If vbillPaymentCreditCard.TxnDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", System.Convert.ToDateTime(vbillPaymentCreditCard.TxnDate)))
                            UpdateSQL = UpdateSQL & ",TxnDate=:TxnDate"
                        End If
                        If vbillPaymentCreditCard.CreditCardAccountRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CreditCardAccountRef_ListID", vbillPaymentCreditCard.CreditCardAccountRef_ListID))
                            UpdateSQL = UpdateSQL & ",CreditCardAccountRef_ListID=:CreditCardAccountRef_ListID"
                        End If
                        If vbillPaymentCreditCard.CreditCardAccountRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CreditCardAccountRef_FullName", vbillPaymentCreditCard.CreditCardAccountRef_FullName))
                            UpdateSQL = UpdateSQL & ",CreditCardAccountRef_FullName=:CreditCardAccountRef_FullName"
                        End If
                        If vbillPaymentCreditCard.Amount <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", System.Convert.ToDecimal(vbillPaymentCreditCard.Amount, Globalization.CultureInfo.InvariantCulture)))
                            UpdateSQL = UpdateSQL & ",Amount=:Amount"
                        End If
                        If vbillPaymentCreditCard.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", vbillPaymentCreditCard.CurrencyRef_ListID))
                            UpdateSQL = UpdateSQL & ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If
                        If vbillPaymentCreditCard.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", vbillPaymentCreditCard.CurrencyRef_FullName))
                            UpdateSQL = UpdateSQL & ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If
                        If vbillPaymentCreditCard.ExchangeRate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExchangeRate", System.Convert.ToDecimal(vbillPaymentCreditCard.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                            UpdateSQL = UpdateSQL & ",ExchangeRate=:ExchangeRate"
                        End If
                        If vbillPaymentCreditCard.AmountInHomeCurrency <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AmountInHomeCurrency", System.Convert.ToDecimal(vbillPaymentCreditCard.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                            UpdateSQL = UpdateSQL & ",AmountInHomeCurrency=:AmountInHomeCurrency"
                        End If
                        If vbillPaymentCreditCard.RefNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", vbillPaymentCreditCard.RefNumber))
                            UpdateSQL = UpdateSQL & ",RefNumber=:RefNumber"
                        End If
                        If vbillPaymentCreditCard.Memo <> "" Then
                            ' Memo is used unquoted as the column name, with a :Memo placeholder.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Memo", vbillPaymentCreditCard.Memo))
                            UpdateSQL = UpdateSQL & ",Memo=:Memo"
                        End If
                        If vbillPaymentCreditCard.ExternalGUID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", vbillPaymentCreditCard.ExternalGUID))
                            UpdateSQL = UpdateSQL & ",ExternalGUID=:ExternalGUID"
                        End If
                        ' LSData is always bound and set, as in the other writers, so the SET list
                        ' is never empty.
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", ""))
                        UpdateSQL = UpdateSQL & ",LSData=:LSData"
                        If vbillPaymentCreditCard.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", vbillPaymentCreditCard.UserData))
                            UpdateSQL = UpdateSQL & ",UserData=:UserData"
                        End If
                        ' Added after every SET parameter so that its position matches the :TxnID
                        ' placeholder in the trailing WHERE clause.
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", If(vbillPaymentCreditCard.TxnID, "")))
                        UpdateSQL = UpdateSQL & " WHERE TxnID=:TxnID"
                        ' Removes the comma left after Set when TimeCreated is blank, as in the
                        ' other writers.
                        UpdateSQL = UpdateSQL.Replace("UPDATE billpaymentcreditcard Set ,", "UPDATE billpaymentcreditcard Set ")
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = UpdateSQL
                    End With
                    commandOracle.ExecuteNonQuery()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    InsertSQLA = ""
                    InsertSQLB = ""
                    ' Parameters are added in the same sequence as the column fragments, which
                    ' positional binding needs.
                    UpdateSQL = "INSERT INTO billpaymentcreditcard ( "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If vbillPaymentCreditCard.TxnID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", vbillPaymentCreditCard.TxnID))
                            InsertSQLA = InsertSQLA & "TxnID"
                            InsertSQLB = InsertSQLB & ":TxnID"
                        End If
                        If vbillPaymentCreditCard.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", System.Convert.ToDateTime(vbillPaymentCreditCard.TimeCreated)))
                            InsertSQLA = InsertSQLA & ",TimeCreated"
                            InsertSQLB = InsertSQLB & ",:TimeCreated"
                        End If
                        If vbillPaymentCreditCard.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", System.Convert.ToDateTime(vbillPaymentCreditCard.TimeModified)))
                            InsertSQLA = InsertSQLA & ",TimeModified"
                            InsertSQLB = InsertSQLB & ",:TimeModified"
                        End If
                        If vbillPaymentCreditCard.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", vbillPaymentCreditCard.EditSequence))
                            InsertSQLA = InsertSQLA & ",EditSequence"
                            InsertSQLB = InsertSQLB & ",:EditSequence"
                        End If
                        If vbillPaymentCreditCard.TxnNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnNumber", vbillPaymentCreditCard.TxnNumber))
                            InsertSQLA = InsertSQLA & ",TxnNumber"
                            InsertSQLB = InsertSQLB & ",:TxnNumber"
                        End If
                        If vbillPaymentCreditCard.PayeeEntityRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PayeeEntityRef_ListID", vbillPaymentCreditCard.PayeeEntityRef_ListID))
                            InsertSQLA = InsertSQLA & ",PayeeEntityRef_ListID"
                            InsertSQLB = InsertSQLB & ",:PayeeEntityRef_ListID"
                        End If
                        If vbillPaymentCreditCard.PayeeEntityRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PayeeEntityRef_FullName", vbillPaymentCreditCard.PayeeEntityRef_FullName))
                            InsertSQLA = InsertSQLA & ",PayeeEntityRef_FullName"
                            InsertSQLB = InsertSQLB & ",:PayeeEntityRef_FullName"
                        End If
                        If vbillPaymentCreditCard.APAccountRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("APAccountRef_ListID", vbillPaymentCreditCard.APAccountRef_ListID))
                            InsertSQLA = InsertSQLA & ",APAccountRef_ListID"
                            InsertSQLB = InsertSQLB & ",:APAccountRef_ListID"
                        End If
                        If vbillPaymentCreditCard.APAccountRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("APAccountRef_FullName", vbillPaymentCreditCard.APAccountRef_FullName))
                            InsertSQLA = InsertSQLA & ",APAccountRef_FullName"
                            InsertSQLB = InsertSQLB & ",:APAccountRef_FullName"
                        End If
                        If vbillPaymentCreditCard.TxnDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", System.Convert.ToDateTime(vbillPaymentCreditCard.TxnDate)))
                            InsertSQLA = InsertSQLA & ",TxnDate"
                            InsertSQLB = InsertSQLB & ",:TxnDate"
                        End If
                        If vbillPaymentCreditCard.CreditCardAccountRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CreditCardAccountRef_ListID", vbillPaymentCreditCard.CreditCardAccountRef_ListID))
                            InsertSQLA = InsertSQLA & ",CreditCardAccountRef_ListID"
                            InsertSQLB = InsertSQLB & ",:CreditCardAccountRef_ListID"
                        End If
                        If vbillPaymentCreditCard.CreditCardAccountRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CreditCardAccountRef_FullName", vbillPaymentCreditCard.CreditCardAccountRef_FullName))
                            InsertSQLA = InsertSQLA & ",CreditCardAccountRef_FullName"
                            InsertSQLB = InsertSQLB & ",:CreditCardAccountRef_FullName"
                        End If
                        If vbillPaymentCreditCard.Amount <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", System.Convert.ToDecimal(vbillPaymentCreditCard.Amount, Globalization.CultureInfo.InvariantCulture)))
                            InsertSQLA = InsertSQLA & ",Amount"
                            InsertSQLB = InsertSQLB & ",:Amount"
                        End If
                        If vbillPaymentCreditCard.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", vbillPaymentCreditCard.CurrencyRef_ListID))
                            InsertSQLA = InsertSQLA & ",CurrencyRef_ListID"
                            InsertSQLB = InsertSQLB & ",:CurrencyRef_ListID"
                        End If
                        If vbillPaymentCreditCard.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", vbillPaymentCreditCard.CurrencyRef_FullName))
                            InsertSQLA = InsertSQLA & ",CurrencyRef_FullName"
                            InsertSQLB = InsertSQLB & ",:CurrencyRef_FullName"
                        End If
                        If vbillPaymentCreditCard.ExchangeRate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExchangeRate", System.Convert.ToDecimal(vbillPaymentCreditCard.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                            InsertSQLA = InsertSQLA & ",ExchangeRate"
                            InsertSQLB = InsertSQLB & ",:ExchangeRate"
                        End If
                        If vbillPaymentCreditCard.AmountInHomeCurrency <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AmountInHomeCurrency", System.Convert.ToDecimal(vbillPaymentCreditCard.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                            InsertSQLA = InsertSQLA & ",AmountInHomeCurrency"
                            InsertSQLB = InsertSQLB & ",:AmountInHomeCurrency"
                        End If
                        If vbillPaymentCreditCard.RefNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", vbillPaymentCreditCard.RefNumber))
                            InsertSQLA = InsertSQLA & ",RefNumber"
                            InsertSQLB = InsertSQLB & ",:RefNumber"
                        End If
                        If vbillPaymentCreditCard.Memo <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Memo", vbillPaymentCreditCard.Memo))
                            InsertSQLA = InsertSQLA & ",Memo"
                            InsertSQLB = InsertSQLB & ",:Memo"
                        End If
                        If vbillPaymentCreditCard.ExternalGUID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", vbillPaymentCreditCard.ExternalGUID))
                            InsertSQLA = InsertSQLA & ",ExternalGUID"
                            InsertSQLB = InsertSQLB & ",:ExternalGUID"
                        End If
                        If vbillPaymentCreditCard.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", vbillPaymentCreditCard.UserData))
                            InsertSQLA = InsertSQLA & ",UserData"
                            InsertSQLB = InsertSQLB & ",:UserData"
                        End If
                        ' Joins the column list and the :placeholder list into one INSERT
                        ' statement.
                        UpdateSQL = UpdateSQL & InsertSQLA & " ) VALUES ( " & InsertSQLB & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = UpdateSQL
                    End With
                    commandOracle.ExecuteNonQuery()
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' Disposes the failing command and logs the row's TxnID and SQL under the Oracle
                ' label; the loop continues.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & vbillPaymentCreditCard.TxnID & ". " & UpdateSQL & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, vbillPaymentCreditCard.TxnID)
            End Try
        Next

        'for the AppliedToTxnRet
        For Each vbillPaymentCreditCard As BillPaymentCreditCard In _billPaymentCreditCardList
            If gSupportSubTablesPopulate Then
                ' Lines are replaced for a record that has them and removed for one that has none,
                ' only when gSupportSubTablesPopulate is on.
                If vbillPaymentCreditCard.appliedToTxnRetList.Count > 0 Then
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return
                    End If
                    'Cancel here
                    DeleteChildRecordFromDB("appliedtotxnret", vbillPaymentCreditCard.TxnID)
                    RaiseEvent StatusEvent("Sending to database: AppliedToTxnRet")
                    Dim counter As Int64 = 0
                    Dim total As Int64 = vbillPaymentCreditCard.appliedToTxnRetList.Count
                    For Each vappliedToTxnRet As AppliedToTxnRet In vbillPaymentCreditCard.appliedToTxnRetList
                        Try
                            counter += 1
                            RaiseEvent RecordEvent(counter, total)
                            InsertSQLA = ""
                            InsertSQLB = ""
                            ' Built in the same order as the parameters, which positional binding
                            ' requires.
                            UpdateSQL = "INSERT INTO appliedtotxnret ( "
                            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                If vappliedToTxnRet.TxnID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", vappliedToTxnRet.TxnID))
                                    InsertSQLA = InsertSQLA & "TxnID"
                                    InsertSQLB = InsertSQLB & ":TxnID"
                                End If
                                If vappliedToTxnRet.TxnType <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnType", vappliedToTxnRet.TxnType))
                                    InsertSQLA = InsertSQLA & ",TxnType"
                                    InsertSQLB = InsertSQLB & ",:TxnType"
                                End If
                                If vappliedToTxnRet.TxnDate <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", System.Convert.ToDateTime(vappliedToTxnRet.TxnDate)))
                                    InsertSQLA = InsertSQLA & ",TxnDate"
                                    InsertSQLB = InsertSQLB & ",:TxnDate"
                                End If
                                If vappliedToTxnRet.RefNumber <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", vappliedToTxnRet.RefNumber))
                                    InsertSQLA = InsertSQLA & ",RefNumber"
                                    InsertSQLB = InsertSQLB & ",:RefNumber"
                                End If
                                If vappliedToTxnRet.BalanceRemaining <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BalanceRemaining", System.Convert.ToDecimal(vappliedToTxnRet.BalanceRemaining, Globalization.CultureInfo.InvariantCulture)))
                                    InsertSQLA = InsertSQLA & ",BalanceRemaining"
                                    InsertSQLB = InsertSQLB & ",:BalanceRemaining"
                                End If
                                If vappliedToTxnRet.CreditRemaining <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CreditRemaining", System.Convert.ToDecimal(vappliedToTxnRet.CreditRemaining, Globalization.CultureInfo.InvariantCulture)))
                                    InsertSQLA = InsertSQLA & ",CreditRemaining"
                                    InsertSQLB = InsertSQLB & ",:CreditRemaining"
                                End If
                                If vappliedToTxnRet.CreditRemainingInHomeCurrency <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CreditRemainingInHomeCurrency", System.Convert.ToDecimal(vappliedToTxnRet.CreditRemainingInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                                    InsertSQLA = InsertSQLA & ",CreditRemainingInHomeCurrency"
                                    InsertSQLB = InsertSQLB & ",:CreditRemainingInHomeCurrency"
                                End If
                                If vappliedToTxnRet.RefundAmountInHomeCurrency <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefundAmountInHomeCurrency", System.Convert.ToDecimal(vappliedToTxnRet.RefundAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                                    InsertSQLA = InsertSQLA & ",RefundAmountInHomeCurrency"
                                    InsertSQLB = InsertSQLB & ",:RefundAmountInHomeCurrency"
                                End If
                                If vappliedToTxnRet.Amount <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", System.Convert.ToDecimal(vappliedToTxnRet.Amount, Globalization.CultureInfo.InvariantCulture)))
                                    InsertSQLA = InsertSQLA & ",Amount"
                                    InsertSQLB = InsertSQLB & ",:Amount"
                                End If
                                If vappliedToTxnRet.DiscountAmount <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountAmount", System.Convert.ToDecimal(vappliedToTxnRet.DiscountAmount, Globalization.CultureInfo.InvariantCulture)))
                                    InsertSQLA = InsertSQLA & ",DiscountAmount"
                                    InsertSQLB = InsertSQLB & ",:DiscountAmount"
                                End If
                                If vappliedToTxnRet.DiscountAccountRef_ListID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountAccountRef_ListID", vappliedToTxnRet.DiscountAccountRef_ListID))
                                    InsertSQLA = InsertSQLA & ",DiscountAccountRef_ListID"
                                    InsertSQLB = InsertSQLB & ",:DiscountAccountRef_ListID"
                                End If
                                If vappliedToTxnRet.DiscountAccountRef_FullName <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountAccountRef_FullName", vappliedToTxnRet.DiscountAccountRef_FullName))
                                    InsertSQLA = InsertSQLA & ",DiscountAccountRef_FullName"
                                    InsertSQLB = InsertSQLB & ",:DiscountAccountRef_FullName"
                                End If
                                If vappliedToTxnRet.DiscountClassRef_ListID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountClassRef_ListID", vappliedToTxnRet.DiscountClassRef_ListID))
                                    InsertSQLA = InsertSQLA & ",DiscountClassRef_ListID"
                                    InsertSQLB = InsertSQLB & ",:DiscountClassRef_ListID"
                                End If
                                If vappliedToTxnRet.DiscountClassRef_FullName <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountClassRef_FullName", vappliedToTxnRet.DiscountClassRef_FullName))
                                    InsertSQLA = InsertSQLA & ",DiscountClassRef_FullName"
                                    InsertSQLB = InsertSQLB & ",:DiscountClassRef_FullName"
                                End If
                                If vappliedToTxnRet.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", vappliedToTxnRet.PARENT_IDKEY))
                                    InsertSQLA = InsertSQLA & ",PARENT_IDKEY"
                                    InsertSQLB = InsertSQLB & ",:PARENT_IDKEY"
                                End If
                                If CStr(vappliedToTxnRet.SeqNum) <> "" Then
                                    ' SeqNum is bound as it is, without the Integer.Parse the
                                    ' other writers apply.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", vappliedToTxnRet.SeqNum))
                                    InsertSQLA = InsertSQLA & ",SeqNum"
                                    InsertSQLB = InsertSQLB & ",:SeqNum"
                                End If
                                UpdateSQL = UpdateSQL & InsertSQLA & " ) VALUES ( " & InsertSQLB & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = UpdateSQL
                            End With
                            commandOracle.ExecuteNonQuery()
                        Catch ex As Exception
                            ' One failed line is logged under AppliedToTxnRet and the rest still
                            ' go in.
                            If commandOracle IsNot Nothing Then commandOracle.Dispose()
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & vappliedToTxnRet.TxnID & ". " & UpdateSQL & " " & ex.Message, gMyName)
                            NewError("AppliedToTxnRet", "Populating Oracle  db", ex.Message, vappliedToTxnRet.TxnID)
                        End Try
                    Next
                Else
                    ' A record with no lines in the reply has its stored lines removed.
                    DeleteChildRecordFromDB("appliedtotxnret", vbillPaymentCreditCard.TxnID)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Parses a QuickBooks reply into BillPaymentCreditCard objects and appends them to the given
    ''' list. It loads _Response when one is passed, and otherwise the global gResponse. _AddRs
    ''' picks the BillPaymentCreditCardAddRs element instead of BillPaymentCreditCardQueryRs. Each
    ''' BillPaymentCreditCardRet element goes to WalkBillPaymentCreditCardRet. Errors are logged and
    ''' leave the list holding whatever was parsed before them.
    ''' </summary>
    Private Sub WalkBillPaymentCreditCardQueryRs(_billPaymentCreditCardList As List(Of BillPaymentCreditCard), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False)
        '*************************************************************************************************
        'Purpose  Getting The Customers QB Response
        ' 		 This function will be called by every other type, Add Mod and Query
        'Inputs
        'Outputs
        'Update History:
        '*************************************************************************************************
        Try
            If gCancel Then
                Return
            End If
            Dim xmlDocument As New XmlDocument
            ' An explicit reply lets the producer thread and AddRecords parse text other than
            ' whatever gResponse currently holds.
            If _Response <> "" Then
                xmlDocument.LoadXml(_Response)
            Else
                xmlDocument.LoadXml(gResponse)
            End If
            'Get the records as nodes
            Dim nodelist As XmlNodeList
            'sets it to all the ITEMS returned as the query did not specify names
            If _AddRs Then
                nodelist = xmlDocument.GetElementsByTagName("BillPaymentCreditCardAddRs")
            Else
                nodelist = xmlDocument.GetElementsByTagName("BillPaymentCreditCardQueryRs")
            End If
            ' A reply without the expected element adds nothing and raises no error, so the caller
            ' sees an empty list.
            If nodelist.Count > 0 Then
                'Go to the only node we have
                gResponseNode = nodelist.Item(0)
                'verifies that it returned a positive response
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    'There can be multiple responses check them
                    Dim nodelistRecords As XmlNodeList = gResponseNode.SelectNodes("//BillPaymentCreditCardRet")
                    ' The XPath "//BillPaymentCreditCardRet" starts at the document root. It
                    ' collects every matching element in the whole reply, not only those under
                    ' gResponseNode. The status test above reads the global gStatusCode, not a
                    ' value taken from this reply.
                    For i As Integer = 0 To nodelistRecords.Count - 1
                        ' Cancel is checked before each record, so a cancel leaves the records
                        ' parsed so far in the list.
                        If gCancel Then
                            Return
                        End If
                        Dim xmlNode As XmlNode = nodelistRecords.Item(i)
                        ' Each record is parsed inside its own Try, so one malformed record is
                        ' left out while the rest are still added.
                        WalkBillPaymentCreditCardRet(xmlNode, _billPaymentCreditCardList)
                    Next
                End If
            End If

        Catch ex As Exception
            ' Reached when the XML fails to load or the status text does not convert; the list
            ' keeps any records added before the failure.
            glog.LogEntry(gError, "Error Parsing BillPaymentCreditCard Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkBillPaymentCreditCardQueryRs", ex.Message, "")
        End Try

    End Sub 'WalkBillPaymentCreditCardQueryRs

    ''' <summary>
    ''' Copies one BillPaymentCreditCardRet node into a new BillPaymentCreditCard and appends it to
    ''' the list. Each field is set only when its element exists, so absent elements keep the
    ''' object's initial values, and the writers then leave those columns out. Reference elements
    ''' such as PayeeEntityRef are flattened into _ListID and _FullName pairs. Applied lines and
    ''' their linked transactions become child lists with parent keys and 1-based sequence numbers.
    ''' </summary>
    Private Sub WalkBillPaymentCreditCardRet(BillPaymentCreditCardRet As XmlNode, _billPaymentCreditCardList As List(Of BillPaymentCreditCard))
        '*************************************************************************************************
        'Purpose  Populate database
        'Inputs   xmlNode
        'Outputs
        'Update History:
        '*************************************************************************************************
        Try
            If gCancel Then
                Return
            End If
            ' A missing node adds nothing, so the list length can be smaller than the number of
            ' matches the caller found.
            If BillPaymentCreditCardRet Is Nothing Then
                Return
            End If
            Dim vbillPaymentCreditCard As New BillPaymentCreditCard
            '&ENDSUB&.  DO NOT DELETE THIS LINE.

            With vbillPaymentCreditCard
                'values that are constants or focus was set specifically only for insert
                If BillPaymentCreditCardRet.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = BillPaymentCreditCardRet.SelectSingleNode("./TxnID").InnerText
                If BillPaymentCreditCardRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = BillPaymentCreditCardRet.SelectSingleNode("./TimeCreated").InnerText
                If BillPaymentCreditCardRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = BillPaymentCreditCardRet.SelectSingleNode("./TimeModified").InnerText
                If BillPaymentCreditCardRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = BillPaymentCreditCardRet.SelectSingleNode("./EditSequence").InnerText
                If BillPaymentCreditCardRet.SelectSingleNode("./TxnNumber") IsNot Nothing Then .TxnNumber = BillPaymentCreditCardRet.SelectSingleNode("./TxnNumber").InnerText
                ' The outer test skips both lookups when the reference element is missing. Inside
                ' it, ListID and FullName are read independently, so either one may be set alone.
                If BillPaymentCreditCardRet.SelectSingleNode("./PayeeEntityRef") IsNot Nothing Then
                    If BillPaymentCreditCardRet.SelectSingleNode("./PayeeEntityRef/ListID") IsNot Nothing Then .PayeeEntityRef_ListID = BillPaymentCreditCardRet.SelectSingleNode("./PayeeEntityRef/ListID").InnerText
                    If BillPaymentCreditCardRet.SelectSingleNode("./PayeeEntityRef/FullName") IsNot Nothing Then .PayeeEntityRef_FullName = BillPaymentCreditCardRet.SelectSingleNode("./PayeeEntityRef/FullName").InnerText
                End If
                If BillPaymentCreditCardRet.SelectSingleNode("./APAccountRef") IsNot Nothing Then
                    If BillPaymentCreditCardRet.SelectSingleNode("./APAccountRef/ListID") IsNot Nothing Then .APAccountRef_ListID = BillPaymentCreditCardRet.SelectSingleNode("./APAccountRef/ListID").InnerText
                    If BillPaymentCreditCardRet.SelectSingleNode("./APAccountRef/FullName") IsNot Nothing Then .APAccountRef_FullName = BillPaymentCreditCardRet.SelectSingleNode("./APAccountRef/FullName").InnerText
                End If
                If BillPaymentCreditCardRet.SelectSingleNode("./CreditCardAccountRef") IsNot Nothing Then
                    If BillPaymentCreditCardRet.SelectSingleNode("./CreditCardAccountRef/ListID") IsNot Nothing Then .CreditCardAccountRef_ListID = BillPaymentCreditCardRet.SelectSingleNode("./CreditCardAccountRef/ListID").InnerText
                    If BillPaymentCreditCardRet.SelectSingleNode("./CreditCardAccountRef/FullName") IsNot Nothing Then .CreditCardAccountRef_FullName = BillPaymentCreditCardRet.SelectSingleNode("./CreditCardAccountRef/FullName").InnerText
                End If
                If BillPaymentCreditCardRet.SelectSingleNode("./CurrencyRef") IsNot Nothing Then
                    If BillPaymentCreditCardRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing Then .CurrencyRef_ListID = BillPaymentCreditCardRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    If BillPaymentCreditCardRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing Then .CurrencyRef_FullName = BillPaymentCreditCardRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If
                ' Numbers and dates are kept as text here; they are converted only when the
                ' writers build their parameters, which is where a bad value fails.
                If BillPaymentCreditCardRet.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = BillPaymentCreditCardRet.SelectSingleNode("./Amount").InnerText
                If BillPaymentCreditCardRet.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = BillPaymentCreditCardRet.SelectSingleNode("./TxnDate").InnerText
                If BillPaymentCreditCardRet.SelectSingleNode("./ExchangeRate") IsNot Nothing Then .ExchangeRate = BillPaymentCreditCardRet.SelectSingleNode("./ExchangeRate").InnerText
                If BillPaymentCreditCardRet.SelectSingleNode("./AmountInHomeCurrency") IsNot Nothing Then .AmountInHomeCurrency = BillPaymentCreditCardRet.SelectSingleNode("./AmountInHomeCurrency").InnerText
                If BillPaymentCreditCardRet.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = BillPaymentCreditCardRet.SelectSingleNode("./RefNumber").InnerText
                If BillPaymentCreditCardRet.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = BillPaymentCreditCardRet.SelectSingleNode("./Memo").InnerText
                If BillPaymentCreditCardRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = BillPaymentCreditCardRet.SelectSingleNode("./ExternalGUID").InnerText
                ' TxnID was read first, above, because each applied line copies it into
                ' PARENT_IDKEY.
                Dim nodeListAppliedToTxnRet As XmlNodeList = BillPaymentCreditCardRet.SelectNodes("./AppliedToTxnRet")
                If nodeListAppliedToTxnRet IsNot Nothing Then
                    Dim Counter As Integer = 0
                    Dim appliedToTxnRetItem As New AppliedToTxnRet
                    ' Counter + 1 becomes SeqNum: a payment applied to two bills yields lines with
                    ' SeqNum 1 and 2, both with PARENT_IDKEY equal to the payment's TxnID.
                    For Counter = 0 To nodeListAppliedToTxnRet.Count - 1
                        ' A new object per line, so lines never share fields or linked-transaction
                        ' lists.
                        appliedToTxnRetItem = New AppliedToTxnRet
                        Dim xmlNodeAdditional As XmlNode = nodeListAppliedToTxnRet.Item(Counter)
                        With appliedToTxnRetItem
                            If xmlNodeAdditional.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = xmlNodeAdditional.SelectSingleNode("./TxnID").InnerText
                            If xmlNodeAdditional.SelectSingleNode("./TxnType") IsNot Nothing Then .TxnType = xmlNodeAdditional.SelectSingleNode("./TxnType").InnerText
                            If xmlNodeAdditional.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = xmlNodeAdditional.SelectSingleNode("./TxnDate").InnerText
                            If xmlNodeAdditional.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = xmlNodeAdditional.SelectSingleNode("./RefNumber").InnerText
                            If xmlNodeAdditional.SelectSingleNode("./BalanceRemaining") IsNot Nothing Then .BalanceRemaining = xmlNodeAdditional.SelectSingleNode("./BalanceRemaining").InnerText
                            If xmlNodeAdditional.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = xmlNodeAdditional.SelectSingleNode("./Amount").InnerText
                            If xmlNodeAdditional.SelectSingleNode("./DiscountAmount") IsNot Nothing Then .DiscountAmount = xmlNodeAdditional.SelectSingleNode("./DiscountAmount").InnerText
                            ' The discount account reference is flattened the same way as the
                            ' payment's references, each half read only when present.
                            If xmlNodeAdditional.SelectSingleNode("./DiscountAccountRef") IsNot Nothing Then
                                If xmlNodeAdditional.SelectSingleNode("./DiscountAccountRef/ListID") IsNot Nothing Then .DiscountAccountRef_ListID = xmlNodeAdditional.SelectSingleNode("./DiscountAccountRef/ListID").InnerText
                                If xmlNodeAdditional.SelectSingleNode("./DiscountAccountRef/FullName") IsNot Nothing Then .DiscountAccountRef_FullName = xmlNodeAdditional.SelectSingleNode("./DiscountAccountRef/FullName").InnerText
                            End If
                            ' Linked transactions are read per applied line and kept in that
                            ' line's linkedTxnList.
                            Dim nodeListLinkedTxn As XmlNodeList = xmlNodeAdditional.SelectNodes("./LinkedTxn")
                            If nodeListLinkedTxn IsNot Nothing Then
                                Dim CounterLinkedTxn As Integer = 0
                                Dim linkedTxnItem As New LinkedTxn
                                For CounterLinkedTxn = 0 To nodeListLinkedTxn.Count - 1
                                    linkedTxnItem = New LinkedTxn
                                    Dim xmlNodeLinkedTxn As XmlNode = nodeListLinkedTxn.Item(CounterLinkedTxn)
                                    With linkedTxnItem
                                        If xmlNodeLinkedTxn.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = xmlNodeLinkedTxn.SelectSingleNode("./TxnID").InnerText
                                        If xmlNodeLinkedTxn.SelectSingleNode("./TxnType") IsNot Nothing Then .TxnType = xmlNodeLinkedTxn.SelectSingleNode("./TxnType").InnerText
                                        If xmlNodeLinkedTxn.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = xmlNodeLinkedTxn.SelectSingleNode("./TxnDate").InnerText
                                        If xmlNodeLinkedTxn.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = xmlNodeLinkedTxn.SelectSingleNode("./RefNumber").InnerText
                                        If xmlNodeLinkedTxn.SelectSingleNode("./LinkType") IsNot Nothing Then .LinkType = xmlNodeLinkedTxn.SelectSingleNode("./LinkType").InnerText
                                        If xmlNodeLinkedTxn.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = xmlNodeLinkedTxn.SelectSingleNode("./Amount").InnerText
                                        ' A linked transaction's PARENT_IDKEY is the applied
                                        ' line's TxnID, not the payment's. This is the key the
                                        ' delete paths pass when removing linkedtxnret rows.
                                        .PARENT_IDKEY = appliedToTxnRetItem.TxnID
                                        ' Numbering restarts at 1 for each applied line, so SeqNum
                                        ' is a position within one line, not within the payment.
                                        .SeqNum = CounterLinkedTxn + 1
                                    End With
                                    appliedToTxnRetItem.linkedTxnList.Add(linkedTxnItem)
                                Next
                            End If
                        End With
                        ' Set after the line's fields and linked transactions are read; the parent
                        ' key is the payment TxnID read at the top.
                        appliedToTxnRetItem.PARENT_IDKEY = vbillPaymentCreditCard.TxnID
                        appliedToTxnRetItem.SeqNum = Counter + 1
                        vbillPaymentCreditCard.appliedToTxnRetList.Add(appliedToTxnRetItem)
                    Next
                End If
            End With
            ' Added only after every field and child list is set. An exception anywhere above
            ' leaves this record out of the list entirely.
            _billPaymentCreditCardList.Add(vbillPaymentCreditCard)
        Catch ex As Exception
            ' The log entry carries only the exception message; NewError adds the table and method
            ' name for the error list.
            glog.LogEntry(gError, ex.Message, gMyName)
            NewError(TableNameQB, "WalkBillPaymentCreditCardRet", ex.Message, "")
        End Try
    End Sub 'WalkBillPaymentCreditCardRet

End Class 'BillPaymentCreditCards
