Imports System.Xml
Imports Enumerations
Imports System.Data.OleDb
Imports System.Threading

''' <summary>
''' Mirrors the BuildAssembly transactions from QuickBooks into the local buildassembly table and
''' its componentitemlineret child table, and sends rows marked add, update or delete back to
''' QuickBooks. Most state is passed through globals (gResponse, gStatusCode, gCancel, gtotalRecord
''' and so on), so the calls in each method depend on their order.
''' </summary>
Public Class BuildAssemblies
    Public buildAssemblyList As New List(Of BuildAssembly)
    Public buildAssemblyListToUpd As New List(Of BuildAssembly)
    ' Set while RefreshFromQB writes rows, so the TxnID lookup runs even in an append mode.
    Private mRefreshing As Boolean = False

    Public Const TableNameQB = "BuildAssembly"
    ''' <summary>
    ''' The populate routines write "buildassembly" and "componentitemlineret" directly into their
    ''' SQL, so changing this constant does not change those statements.
    ''' </summary>
    Public Const TableNameDB = "buildassembly"
    Public Const EnumTableName = qbTableName.qb_BuildAssembly
    Public Const InsertAllows = True
    Public Const UpdateAllows = True
    Public Const DeleteAllows = True
    Public Const FullPopulate = True

    Public Event StatusEvent(_Status As String)
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    Public Event CancelEvent()

    ''' <summary>
    ''' Raw qbXML responses waiting to be parsed by the GetRecordsFromQb thread.
    ''' PopulateBlockMultiThreat resets it before each run.
    ''' </summary>
    Dim mResponseQueue As New Queue(Of String)
    Dim mRecordCount As Integer = 0
    ''' <summary>
    ''' Hand-off between threads: GetRecordsFromQb enqueues one parsed list per block and
    ''' PopulateBlockMultiThreat dequeues and writes them. Each list belongs to the consumer once it
    ''' has been enqueued.
    ''' </summary>
    Dim mBuildAssemblyParsedQueue As New Queue(Of List(Of BuildAssembly))

    ''' <summary>
    ''' Loads every BuildAssembly from QuickBooks into the database. Large tables go to
    ''' PopulateBlock or PopulateBlockMultiThreat, and small ones are fetched with one request.
    ''' Returns False on cancel, on error, and also when QuickBooks has no records.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating BuildAssembly Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating BuildAssembly Table.")

            ' Zeroed because each populate routine adds one per record it writes and reports that
            ' count against gtotalRecord. A value left over from another table or an earlier run
            ' would make progress start part way through.
            gRecordSent = 0
            ' A fresh list, so records parsed by an earlier run are not written to the database a
            ' second time by this one.
            buildAssemblyList = New List(Of BuildAssembly)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' gCancel is checked before each request to QuickBooks and again after it, so a cancel
            ' takes effect between requests rather than in the middle of one, and CancelEvent
            ' tells the caller why False came back.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Leaves the count that QuickBooks reported in gRetCount as text. Both the zero test
            ' and the TryParse below read that global, so this call has to come before them.
            GetRecordCount(TableNameQB, qbTableName.qb_BuildAssembly)
            ' A count of exactly "0" skips both query paths and goes straight to the
            ' status-message checks below. If the count does not parse, the single-request path is
            ' used.
            If gRetCount <> "0" Then
                ' TryParse stores the number straight into gtotalRecord, which the database
                ' routines use as their progress total. When the text does not parse, TryParse
                ' sets gtotalRecord to 0, the block branch is skipped and the single request below
                ' is used.
                If Integer.TryParse(gRetCount, gtotalRecord) Then
                    ' Only counts above the per-query block size are fetched with an iterator.
                    ' Smaller tables are fetched with one request below.
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then     'if does have to split in blocks
                        ' Example: with 2500 records and AmountRecordsPerQuery at 1000, control
                        ' leaves here for one of the block routines. With exactly 1000 records the
                        ' test above is false and one request fetches them all. The block
                        ' routine's result is returned unchanged as the result of Populate.
                        If gPopulateMultiThreading Then
                            Return PopulateBlockMultiThreat()
                        Else
                            Return PopulateBlock()
                        End If
                    End If
                End If

                ' Single-request path, reached when the count fits in one block or could not be
                ' parsed as a number.
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Sends one query for the whole table. The reply is left in gResponse, which is
                ' tested next and later parsed without being passed as an argument.
                SendRequestToQB(TableNameQB, qbTableName.qb_BuildAssembly)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty reply means no response arrived, so there is nothing to parse; the
                ' reason is taken from gStatusMessage for the log entry.
                If gResponse = "" Then
                    glog.LogEntry(gError, "BuildAssembly: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                ' The status tests that follow read gStatusCode and gStatusMessage after this
                ' call, so it has to run before them and after the request above.
                GetAttributes(TableNameQB)


                ' Only status code "0" leads to a database write. Any other code skips the
                ' database entirely and falls through to the message tests after this block, which
                ' choose between a warning and an error entry.
                If gStatusCode = "0" Then

                    ' The second argument is empty on this path; PopulateBlock passes the running
                    ' record count and GetRecordsFromQb passes the response text instead.
                    TracePopulateSave(TableNameQB, "")
                    ' Called without a response string, so it parses gResponse from the request
                    ' just above and appends to buildAssemblyList, which was emptied at the start
                    ' of this method.
                    WalkBuildAssemblyQueryRs(buildAssemblyList)

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    'append queries to make inserts or updates going to db
                    AppendStartQuery(TableNameDB)

                    ' The "del" mode starts from an empty table: it is recreated when
                    ' gCreateTablesFromScratch is set, otherwise its rows are deleted. Any other
                    ' gAppendData value keeps the existing rows.
                    If OpenDatabaseConnection() = False Then
                        ' The database is opened only after QuickBooks has answered and the reply
                        ' has been parsed, so a missing connection costs the request but leaves
                        ' the table exactly as it was.
                        glog.LogEntry(gError, "Error Populating BuildAssembly Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' Both reset branches run only after a successful, parsed reply, so an error
                    ' reply from QuickBooks never empties the table. When gAppendData is anything
                    ' other than "del", neither branch runs and the rows are merged into what is
                    ' already there.
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        ' Recreates the table through gDatabaseDLL for the configured database
                        ' type and connection string before any row is written.
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If


                    ' Progress is reported against the records actually parsed, not the count
                    ' QuickBooks reported earlier.
                    gtotalRecord = buildAssemblyList.Count
                    ' Zeroed again next to gtotalRecord so that the counter and the total both
                    ' describe the list that is about to be written.
                    gRecordSent = 0
                    ' Writes every parsed record and then its component lines through the routine
                    ' chosen by gDatabaseSchema.DbType. A failure for a single record is logged
                    ' inside that routine and does not stop this method.
                    SendResponseToDatabase(buildAssemblyList)

                    ' A cancel seen while writing makes the method return False and skips
                    ' AppendEndQuery, so the end step runs only after the whole list has been
                    ' written.
                    If gCancel Then
                        Return False
                    End If
                    ' Closes the query opened by AppendStartQuery for this table; it is reached
                    ' only on the success path.
                    AppendEndQuery(TableNameDB)
                    ' True means the reply was parsed and handed to the database routine. Single
                    ' records that failed to insert or update were logged there and do not change
                    ' this result.
                    Return True
                End If
            End If


            ' An empty result comes back as this status message. It is logged as a warning, but
            ' the method still returns False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                ' The message is compared as exact text, so any change in its wording sends this
                ' case to the error branch below instead of the warning.
                glog.LogEntry(gWarning, "BuildAssembly is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return False
            End If
            ' Reached for a zero count whose message is not the empty-result text, and for any
            ' non-zero status code from the single request.
            glog.LogEntry(gError, "Error Populating  BuildAssembly   Table. " & gStatusMessage, gMyName, False)
            Return False
        Catch ex As Exception
            ' An exception from any helper lands here. Nothing done before it is undone, so the
            ' table may already have been reset or partly written when this runs.
            glog.LogEntry(gError, "Error Populating BuildAssembly  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Multithreaded block load. GetRecordsFromQb fetches and parses blocks on a second thread
    ''' while this method writes them to the database as they arrive.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()

        Dim returnErrorMessage As String = ""
        ' Starts from the count that Populate parsed and is lowered by one block size per block
        ' written. It is not refreshed from the iterator totals that the producer thread later
        ' writes into gtotalRecord.
        Dim remainingRecord As Integer = gtotalRecord
        ' Starts as Nothing so that the Catch below can tell whether a thread was ever created
        ' before it tries to abort one.
        Dim t As Thread = Nothing

        Try
            ' Both queues and the counter are replaced before the producer starts, so nothing left
            ' from an earlier aborted run can be dequeued or counted by this one.
            mResponseQueue = New Queue(Of String)
            mBuildAssemblyParsedQueue = New Queue(Of List(Of BuildAssembly))
            mRecordCount = 0
            ' The field is reused as the slot for each dequeued block in the loop below.
            buildAssemblyList = New List(Of BuildAssembly)
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The QuickBooks query starts on its own thread before the connection is opened, so
            ' fetching overlaps that preparation. The table is reset only once the first block is
            ' parsed, and no block is written until the connection is open.
            t = New Thread(AddressOf GetRecordsFromQb)
            ' From here on two threads share mRecordCount, gtotalRecord and gCancel. Only the
            ' parsed queue is guarded, by SyncLock on the queue object itself.
            t.Start()

            If OpenDatabaseConnection() = False Then
                ' The producer is stopped because no block could be written without a connection.
                ' Its Catch recognises the abort and exits without logging an error.
                t.Abort()
                glog.LogEntry(gError, "Error Populating BuildAssembly Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is cleared only once the first block has been read from QuickBooks.
            If Not FirstBlockParsed(t, Function() mBuildAssemblyParsedQueue.Count, TableNameQB) Then
                ' CancelEvent is raised only when the failure came from a cancel. Other failures
                ' return False without it, and in both cases the table has not been reset yet.
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If
            ' The reset runs only once the first block is in memory, so a QuickBooks failure
            ' before that point leaves the existing rows untouched. The first block stays in the
            ' queue and is written by the loop below.
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                DeleteRecordFromDB(TableNameDB, True)
            End If


            ' Opened once for the whole loop and closed by AppendEndQuery only after the expected
            ' number of blocks has been written.
            AppendStartQuery(TableNameDB)

            ' Each pass either waits briefly for the producer or writes exactly one block. The
            ' loop ends on cancel, on the block count, or when the producer has ended with nothing
            ' left in the queue.
            Do While True

                'verify if cancel button was pressed
                If gCancel Then
                    ' Abort raises ThreadAbortException in GetRecordsFromQb, whose Catch exits
                    ' quietly on it.
                    t.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The producer thread may not have queued a block yet. The loop keeps polling with
                ' a short wait, and each pass checks gCancel first. Once the producer has ended
                ' with nothing left to write, the loop ends; a producer that failed before reading
                ' every record ends the load without the end query.
                If mBuildAssemblyParsedQueue.Count = 0 Then
                    ' The queue is tested again after IsAlive. A producer that queued its last
                    ' block and then ended between the first test and this one would otherwise
                    ' look finished with nothing left to write.
                    If Not t.IsAlive AndAlso mBuildAssemblyParsedQueue.Count = 0 Then
                        ' Compared against the producer's own totals: mRecordCount is what it
                        ' fetched and gtotalRecord is the iterator total it computed, so a
                        ' producer that read everything ends the loop normally and the end query
                        ' still runs.
                        If mRecordCount >= gtotalRecord Then Exit Do
                        ' Reached when the producer ended early, for example after an empty reply
                        ' or a logged exception. Blocks already written stay in the table.
                        glog.LogEntry(gError, "Populate Block MultiThreat BuildAssembly  Table. Producer stopped before all records were read.", gMyName, False)
                        Return False
                    End If
                    ' A 10 ms wait keeps the loop from spinning on the CPU while the producer is
                    ' still fetching the next block.
                    Thread.Sleep(10)
                    Continue Do
                End If

                RaiseEvent StatusEvent("Sending records to database")

                'verify if cancel button was pressed
                If gCancel Then
                    ' Checked again just before a block is dequeued and written, so a cancel
                    ' raised while the status event was being handled stops the load before more
                    ' rows reach the database.
                    t.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Counts down one full block per dequeued list, no matter how many records it
                ' held. Example: 2500 records with 1000 per query gives 1500, 500, then -500, so
                ' the loop ends after the third block.
                remainingRecord = remainingRecord - gTask.AmountRecordsPerQuery

                ' The same lock object is used by the producer's Enqueue calls, because Queue(Of
                ' T) does not allow a reader and a writer at the same time without one.
                SyncLock mBuildAssemblyParsedQueue
                    buildAssemblyList = mBuildAssemblyParsedQueue.Dequeue()
                End SyncLock
                ' Writes the block with gtotalRecord as the progress total. Once the producer has
                ' parsed its first block, that total is the iterator count rather than the count
                ' Populate parsed.
                SendResponseToDatabase(buildAssemblyList)
                ' A new list is assigned so the written block is no longer referenced through the
                ' class field.
                buildAssemblyList = New List(Of BuildAssembly)

                ' Ends once the expected number of blocks has been written. Blocks fetched after
                ' that are not written.
                If remainingRecord <= 0 Then
                    Exit Do
                End If
            Loop

            ' Guards AppendEndQuery. If gCancel was set while the last block was being written,
            ' the loop may already have ended on its count, and this returns False instead of
            ' closing the query.
            If gCancel Then
                Return False
            End If
            ' Runs once, after every expected block has been written and no cancel was seen.
            AppendEndQuery(TableNameDB)

            Return True

        Catch ex As Exception
            ' The producer may still be fetching when an exception reaches this point, so it is
            ' stopped before the error is logged and recorded.
            If t IsNot Nothing Then
                t.Abort()
            End If
            glog.LogEntry(gError, "Populate Block MultiThreat BuildAssembly  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "", Nothing)
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Producer for PopulateBlockMultiThreat. It fetches every block through the QuickBooks
    ''' iterator and queues one parsed list per block. The local buildAssemblyList hides the class
    ''' field.
    ''' </summary>
    Private Sub GetRecordsFromQb()

        ' Each parsed block gets its own list. Once a list has been queued, this method never
        ' touches it again.
        Dim buildAssemblyList As New List(Of BuildAssembly)

        Try
            'gets the first block of record from QB
            'iterator = Start, retrieves the records and saves the iterator ID
            GetRecordAndDataStart(TableNameQB, qbTableName.qb_BuildAssembly, True, "")
            ' With no reply, nothing is queued and the thread ends here after logging; the
            ' consumer later sees a finished producer that fetched fewer records than expected.
            If gResponse = "" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb BuildAssembly  Table. " & gStatusMessage, gMyName, False)
                Exit Sub
            End If

            'add the response in the queue of responses
            mResponseQueue.Enqueue(gResponse)

            'Total number of record to be queried
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)

            'Count the number of retrieved records 
            mRecordCount = Integer.Parse(gRetCount)

            'append the records to the parsed queue
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)

            ' Peek above and Dequeue here return the same response, so the trace and the parse see
            ' identical text.
            WalkBuildAssemblyQueryRs(buildAssemblyList, mResponseQueue.Dequeue)
            ' The list now belongs to the consumer, so a new one is created rather than reusing
            ' this one.
            SyncLock mBuildAssemblyParsedQueue
                ' Queued under the same lock the consumer takes for Dequeue.
                mBuildAssemblyParsedQueue.Enqueue(buildAssemblyList)
            End SyncLock
            buildAssemblyList = New List(Of BuildAssembly)

            ' Raised from this worker thread, so handlers of StatusEvent run on it rather than on
            ' the thread that started the load.
            RaiseEvent StatusEvent("QuickBooks Queried")

            ' A cancel stops fetching after the first block. The consumer checks gCancel on its
            ' own and aborts this thread in any case.
            If gCancel Then
                Exit Sub
            End If

            'Gets more records from QB if available
            'iterator ID = ON..... and gets new block of records
            Do While mRecordCount < gtotalRecord

                ' Checked once per block, before the back-pressure wait and before the next
                ' request is sent.
                If gCancel Then
                    Exit Sub
                End If

                'Wait before queueing more records to avoid a full memory exception, if queue is too big
                Do While mBuildAssemblyParsedQueue.Count > 10
                    ' Back-pressure. The test is made before each fetch, so at most 11 parsed
                    ' blocks wait at once: 10 waiting plus the one fetched next. The count is read
                    ' without the lock and is only used as a limit on memory.
                    Thread.Sleep(100)
                Loop

                ' Each call continues from gIteratorID. Example: a first block of 1000 with 1500
                ' remaining sets gtotalRecord to 2500, and the loop then fetches until
                ' mRecordCount reaches it, e.g. blocks of 1000 and 500.
                GetRecordAndDataStart(TableNameQB, qbTableName.qb_BuildAssembly, False, gIteratorID)

                'add the response to the queue
                mResponseQueue.Enqueue(gResponse)
                ' A new list per block, since the previous one now belongs to the consumer.
                buildAssemblyList = New List(Of BuildAssembly)

                'add the records in the queue of records parsed
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)

                ' Parses the response that was just fetched. mResponseQueue holds it only between
                ' the Enqueue above and this Dequeue, so the queue never has more than one entry.
                WalkBuildAssemblyQueryRs(buildAssemblyList, mResponseQueue.Dequeue)
                SyncLock mBuildAssemblyParsedQueue
                    ' Queued under the lock shared with the consumer's Dequeue.
                    mBuildAssemblyParsedQueue.Enqueue(buildAssemblyList)
                End SyncLock

                'increment the number of record retrieved
                mRecordCount += Integer.Parse(gRetCount)
            Loop

        Catch ex As Exception

            ' An abort from PopulateBlockMultiThreat lands here. Checking gCancel as well keeps
            ' any exception raised after a cancel out of the error log, even if the message text
            ' differs.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                ' Exits without logging, so a cancelled or aborted load leaves no error entry from
                ' this thread.
                Exit Sub
            End If

            ' Any other failure is logged and recorded and the thread ends. Blocks already queued
            ' still reach the consumer, which then reports that not all records were read.
            glog.LogEntry(gError, "ErrorGetRecordsFromQb BuildAssembly  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Single-threaded block load: fetches one block, writes it, then fetches the next, until the
    ''' iterator's total has been read.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        ' Everything runs on the calling thread: fetch a block, write it, then fetch the next one.
        Try
            gRecordSent = 0
            ' Counts records fetched so far; it is compared against the iterator total to decide
            ' when the loop ends.
            mRecordCount = 0
            buildAssemblyList = New List(Of BuildAssembly)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'gets the first block of record from QB
            GetRecordAndDataStart(TableNameQB, qbTableName.qb_BuildAssembly, True, "")
            ' The iterator has been started at this point; its ID and the remaining count are read
            ' later from gIteratorID and gIteratorRemainingCount.
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' When this check fails, the method returns before the connection is opened or the
            ' table reset, so a bad first reply leaves existing rows in place.
            If Not FirstReplyIsGood(TableNameQB) Then Return False

            ' Parses gResponse, the reply to the request that started the iterator.
            WalkBuildAssemblyQueryRs(buildAssemblyList)

            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The connection is opened only after the first block has been fetched and parsed.
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating BuildAssembly Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The reset happens once, before the first block is written; every later block is
            ' added on top of it.
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                DeleteRecordFromDB(TableNameDB, True)
            End If


            ' Started once before the first block and ended after the last one.
            AppendStartQuery(TableNameDB)
            SendResponseToDatabase(buildAssemblyList)

            ' Recomputed from the iterator. Example: 1000 returned with 1500 remaining gives 2500.
            ' Until this line, the progress count for the first block still used the count parsed
            ' in Populate.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            ' Counts the first block. Example: 1000 here against a total of 2500 leaves two more
            ' requests if they return 1000 and then 500.
            mRecordCount += Integer.Parse(gRetCount)
            ' The trace argument is the running count as text, for example "1000" after the first
            ' block and "2000" after the second.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            ' Stops once the running count reaches the total reported with the first block. Each
            ' block is written before the next one is requested.
            Do While (mRecordCount < gtotalRecord)
                ' A new list each pass so the next block does not carry the records that were
                ' already written.
                buildAssemblyList = New List(Of BuildAssembly)

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                'gets more records from QB, after the first iterator
                GetRecordAndDataStart(TableNameQB, qbTableName.qb_BuildAssembly, False, gIteratorID)

                ' Raised after each iterator request returns, before the cancel check that follows
                ' it.
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Counted before parsing, from gRetCount of this reply. The loop test uses this
                ' sum, so the loop ends on the counts QuickBooks reports even if some records fail
                ' to parse.
                mRecordCount += Integer.Parse(gRetCount)

                ' Parses gResponse, which the request above has just replaced.
                WalkBuildAssemblyQueryRs(buildAssemblyList)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Each block is written before the next request, so only one block is held in
                ' memory at a time.
                SendResponseToDatabase(buildAssemblyList)
                ' Traces the running count after each block, the same way as after the first.
                TracePopulateSave(TableNameQB, mRecordCount.ToString)

            Loop

            If gCancel Then
                Return False
            End If
            ' Reached only when the loop ended on its count and no cancel was seen after the last
            ' write.
            AppendEndQuery(TableNameDB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block BuildAssembly  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating Block", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies QuickBooks deletions, then fetches and writes the records changed since the last
    ''' run. It does not reset the table.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing BuildAssembly Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing BuildAssembly Table.")

            ' The progress counter starts from zero for the refresh write.
            gRecordSent = 0
            buildAssemblyList = New List(Of BuildAssembly)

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

            ' Transactions deleted in QuickBooks are removed locally before the changed ones are
            ' fetched, so a refresh applies both.
            HandlesDeletedTxnFromQB()

            ' Runs after the deletions have been applied; its reply is what the checks and the
            ' parse below read.
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.qb_BuildAssembly)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' An empty reply means no answer arrived. Nothing is written, but deletions applied
            ' above stay applied.
            If gResponse = "" Then
                glog.LogEntry(gError, "BuildAssembly: " & gStatusMessage, gMyName, False)
                Return False
            End If

            ' Sets the gStatusCode and gStatusMessage read next.
            GetAttributes(TableNameQB)

            ' Unlike Populate, the table is neither reset nor wrapped in AppendStartQuery and
            ' AppendEndQuery; the changed records go straight through the populate routines.
            If gStatusCode = "0" Then

                ' Records a trace of the refresh reply before it is parsed.
                TraceRefreshSave(TableNameQB)
                WalkBuildAssemblyQueryRs(buildAssemblyList)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Progress for a refresh counts only the changed records in this response.
                gtotalRecord = buildAssemblyList.Count
                gRecordSent = 0
                ' Forces the TxnID lookup in the populate routines, so a changed record updates
                ' its existing row instead of adding a second one, whatever gAppendData holds.
                mRefreshing = True
                SendResponseToDatabase(buildAssemblyList)
                ' Cleared right after the write, so later writes such as the add and modify
                ' refresh in UpdateQB use the usual lookup rule.
                mRefreshing = False
                If gCancel Then
                    Return False
                End If
                ' True once the changed records have been handed to the database routine.
                Return True
            End If

            ' Both of these messages mean nothing changed since the last run. They are logged as
            ' info, yet the method returns False, so False alone does not signal an error.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "BuildAssembly table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            End If

            ' This message carries a table prefix and is logged exactly as received.
            If gStatusMessage = "BuildAssembly table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            End If

            ' Any other non-zero status is an error. Deletions already applied above are not
            ' undone.
            glog.LogEntry(gError, "Error Refreshing BuildAssembly table. " & gStatusMessage, gMyName, False)
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing BuildAssembly table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Refreshing", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes from the database every BuildAssembly that QuickBooks reports as deleted, together
    ''' with its component lines.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()

        Try

            ' Only the table name and enum are passed; which deleted transactions QuickBooks
            ' reports is decided inside the helper.
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.qb_BuildAssembly)

            ' Reads the status of the deleted-transaction reply into the globals tested next.
            GetAttributesTxnDeleted()

            ' A non-zero status skips every local delete, and nothing is logged here for it.
            If gStatusCode = "0" Then
                ' Fills gTxnDeletedRetList, which the loop below reads.
                WalkTxnDeletedRetQueryRs()

                ' Declared once before the loop and passed to every delete, so a value set for one
                ' TxnID is still there for the next unless the call writes it each time.
                Dim returnErrorMsg As Boolean = False
                For Each t As TxnDeletedRet In gTxnDeletedRetList
                    ' Child lines are removed before the parent row for every deleted TxnID.
                    DeleteChildRecordFromDB("componentitemlineret", t.TxnID)
                    ' Removes the parent row for the same TxnID once its lines are gone.
                    DeleteTxnRecordFromDB(TableNameDB, t.TxnID, returnErrorMsg)
                    ' When returnErrorMsg is True, the deleted transaction's details are logged
                    ' under "TxnDeleted".
                    If returnErrorMsg = True Then
                        ' PrintData's text goes to the log under the name TxnDeleted rather than
                        ' under gMyName.
                        glog.LogEntry(gInfo, t.PrintData, "TxnDeleted", False)
                    End If
                Next

            End If

        Catch ex As Exception
            ' Errors here are only logged, so RefreshFromQB goes on to fetch changed records even
            ' if deletions could not be applied.
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB BuildAssembly table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Sends every locally changed row to QuickBooks, one request per row. With gRefreshDatabase
    ''' set, each successful row is rewritten from the QuickBooks response.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. BuildAssembly table.", gMyName, False)
            RaiseEvent StatusEvent("Updating to QuickBooks. BuildAssembly table.")

            gRecordSent = 0
            ' Request IDs start at 1 on every run. Example: three rows are sent with IDs 1, 2 and
            ' 3, whether or not each one succeeds.
            Dim requestID As Integer = 1
            ' Both lists are rebuilt per run and receive (TxnID, text) pairs as rows are handled,
            ' so they line up with the order of buildAssemblyListToUpd.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            buildAssemblyListToUpd = New List(Of BuildAssembly)
            Dim buildRecord As BuildAssembly

            ' dataReaderObject is shared; each reader is read to the end and closed before the
            ' next query assigns it again.
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            ' A Nothing reader is skipped and the next query still runs.
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    buildRecord = New BuildAssembly
                    ' Copies the current row into a new object; the Operation, TxnID and UserData
                    ' read in the loop below come from here.
                    buildRecord.SetDataFromDB(dataReaderObject)
                    buildAssemblyListToUpd.Add(buildRecord)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    buildRecord = New BuildAssembly
                    buildRecord.SetDataFromDB(dataReaderObject)
                    buildAssemblyListToUpd.Add(buildRecord)
                Loop
                dataReaderObject.Close()
            End If


            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    buildRecord = New BuildAssembly
                    buildRecord.SetDataFromDB(dataReaderObject)
                    buildAssemblyListToUpd.Add(buildRecord)
                Loop
                dataReaderObject.Close()
            End If

            ' Checked once after every row has been read and before anything is sent to
            ' QuickBooks.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The totals come from the table entry for gCurrentTableNameDB and are used as the
            ' denominators for the add, update and delete progress events.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount

            ' The list holds update rows first, then add rows, then delete rows, and they are sent
            ' to QuickBooks in that order.
            For Each _tempBuildAssembly In buildAssemblyListToUpd
                Try
                    ' NewError and the add and modify refresh read these globals, so they must be
                    ' set before the operation runs.
                    gIDKEYUpdating = _tempBuildAssembly.TxnID
                    gUserData = _tempBuildAssembly.UserData

                    ' Operation values are compared exactly against "delete", "add" and "update".
                    ' A row with any other value sends nothing but still uses up a request ID.
                    If _tempBuildAssembly.Operation = "delete" Then
                        ' A delete sends no request ID; only adds and modifies put it into their
                        ' request.
                        DeleteRecords(_tempBuildAssembly)
                    End If

                    If _tempBuildAssembly.Operation = "add" Then
                        ' The ID passed here goes into the header of the add request built inside
                        ' AddRecords.
                        AddRecords(_tempBuildAssembly, requestID)
                    End If

                    If _tempBuildAssembly.Operation = "update" Then
                        ' A modify keeps this same ID across all of its EditSequence retries.
                        ModRecords(_tempBuildAssembly, requestID)
                    End If
                    ' The ID advances for every row, including rows that failed, so no two
                    ' requests in one run share an ID.
                    requestID += 1

                Catch ex As Exception
                    ' The ID is also advanced in the Catch, because the increment inside the Try
                    ' is skipped when an exception is raised.
                    requestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks BuildAssembly table. TxnID:" & _tempBuildAssembly.TxnID & ". " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating, Nothing)
                    ' Continue For skips the cancel test below for this row; the next row's
                    ' operation checks gCancel itself before doing anything.
                    Continue For
                End Try

                ' A cancel ends the loop after the current row. Rows already sent stay sent, and
                ' TraceUpdateSave is not called.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

            Next

            ' Runs once after the last row, whatever each row's outcome; failed rows are recorded
            ' one by one and do not change the True result.
            TraceUpdateSave(TableNameQB)
            Return True

        Catch ex As Exception
            ' A reader left open by an exception while rows were being read is closed here.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks BuildAssembly table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "UpdateQB", ex.Message, "", Nothing)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes one transaction in QuickBooks by TxnID. On success it also deletes it locally when
    ''' gRefreshDatabase is set.
    ''' </summary>
    Private Sub DeleteRecords(ByVal _tempBuildAssembly As BuildAssembly)

        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            ' Sends the delete for this TxnID; the status and reply land in the globals read
            ' below.
            DeleteTxnRecordFromQB(_tempBuildAssembly.TxnID, TableNameQB)

            ' Request and response XML are kept per TxnID. For a delete, the stored response also
            ' includes gResponseQBError.
            gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempBuildAssembly.TxnID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempBuildAssembly.TxnID, gResponse + gResponseQBError))

            ' A delete counts as successful only on status code "0", whereas adds and modifies
            ' accept any severity except Error.
            If gStatusCode = "0" Then
                ' Counts successes only; RecordEvent reports it against the delete total read in
                ' UpdateQB.
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempBuildAssembly.TxnID, gMyName, False)
                If gRefreshDatabase Then
                    ' On success the local copy is removed as well: the parent row first, then its
                    ' component lines.
                    DeleteTxnRecordFromDB(TableNameDB, _tempBuildAssembly.TxnID)
                    DeleteChildRecordFromDB("componentitemlineret", _tempBuildAssembly.TxnID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempBuildAssembly.TxnID, gMyName, False)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    ' Without gRefreshDatabase the local row stays in the table after QuickBooks
                    ' has deleted the transaction.
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                End If
            Else
                ' Failures are filed under the TxnID held in gIDKEYUpdating, which UpdateQB set
                ' before calling this method.
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                glog.LogEntry(gError, "Error deleting record. Table: BuildAssembly. Record: " & _tempBuildAssembly.TxnID & ". " & gStatusMessage, gMyName, False)
                ' On failure SetOperationFieldTxnID still runs, keyed by the local TxnID.
                SetOperationFieldTxnID(TableNameDB, _tempBuildAssembly.TxnID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            ' Only exceptions arrive here; a failed status is handled by the Else above and does
            ' not throw.
            glog.LogEntry(gError, "Error deleting record from QuickBooks. BuildAssembly table. TxnID:" & _tempBuildAssembly.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Validates, builds and sends an add request for one local row, then records the request and
    ''' response under its TxnID.
    ''' </summary>
    Private Sub AddRecords(ByVal _tempBuildAssembly As BuildAssembly, ByVal _requestID As Integer)

        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim ErrorMsg As String = ""


            ' An empty string means the record passed the checks. Any other text is the reason it
            ' cannot be sent.
            ErrorMsg = _tempBuildAssembly.CheckBeforeSend_AddRq

            If ErrorMsg = "" Then

                ' Starts the request with _requestID; the body and footer below complete the same
                ' request before it is sent.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                ' Appends the record's fields to the request being built; an empty return means
                ' the body was built.
                ErrorMsg = _tempBuildAssembly.BuildXml_AddRq

                ' A non-empty message from BuildXml_AddRq ends the add here. Nothing is sent,
                ' nothing is logged, and nothing is added to the request or response lists.
                If ErrorMsg <> "" Then
                    Exit Sub
                End If

                ' Closes the request; nothing has been sent to QuickBooks before this point.
                BuildXmlTableFooterAddRq(TableNameQB)

                ' Header, body and footer form a single request carrying _requestID, and this call
                ' sends it.
                gResponse = gXmlBuilder.NewSendRequest

                ' Sets the status globals that every test below depends on.
                GetAttributesFromAddRs(TableNameQB)

                ' gOperationResult holds the QuickBooks error text when there is one, otherwise
                ' the status severity.
                If Not gResponseQBError = "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                ' Stored for both outcomes, so the request and reply of a failed add are kept as
                ' well.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempBuildAssembly.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempBuildAssembly.TxnID, gResponse))

                ' Success means any severity other than "Error" together with a non-empty
                ' response, so warnings count as success.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    ' gRecordAdded counts successes only and is reported against gRecordAddCount
                    ' from UpdateQB.
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    If gRefreshDatabase Then
                        Dim returnErrorMsg As Boolean = False
                        ' The local row is removed and then rewritten from the AddRs, because
                        ' QuickBooks returns the stored transaction with its own TxnID, which can
                        ' differ from the local one.

                        ' This replaces the class-level buildAssemblyList.
                        buildAssemblyList = New List(Of BuildAssembly)

                        ' Parses the AddRs held in gResponse. The status test inside uses
                        ' gStatusCode as set by GetAttributesFromAddRs.
                        WalkBuildAssemblyQueryRs(buildAssemblyList, gResponse, True)
                        ' The build is in QuickBooks now; when the reply held no record, the row kept
                        ' under the local TxnID is marked so that it is not added again.
                        If buildAssemblyList.Count = 0 Then SetOperationFieldTxnID(TableNameDB, _tempBuildAssembly.TxnID)
                        ' QuickBooks does not return UserData, so the value captured from the
                        ' local row in UpdateQB is copied onto the refreshed record before it is
                        ' written. First throws when the AddRs held no BuildAssemblyRet, before
                        ' the local row is deleted.
                        buildAssemblyList.First.UserData = gUserData
                        ' Deletes the row under the local TxnID; the refreshed record is then
                        ' written under the TxnID that QuickBooks returned.
                        DeleteTxnRecordFromDB(TableNameDB, _tempBuildAssembly.TxnID, returnErrorMsg)
                        DeleteChildRecordFromDB("componentitemlineret", _tempBuildAssembly.TxnID)
                        RaiseEvent StatusEvent("Record deleted on the database...")
                        ' mRefreshing is False here, so whether the populate routine looks up the
                        ' TxnID depends on gSupportUserDataField and gAppendData. Either way, the
                        ' record is inserted unless a row with the returned TxnID already exists.
                        SendResponseToDatabase(buildAssemblyList)
                        ' Set before SetOperationFieldTxnID, overriding the severity stored above.
                        gOperationResult = "Added"
                        ' This is keyed by the TxnID from the response, because the row under the
                        ' local TxnID was deleted above.
                        SetOperationFieldTxnID(TableNameDB, buildAssemblyList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If
                Else
                    ' A failed add is filed under the TxnID in gIDKEYUpdating, with the reply's
                    ' status message as the error text.
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                    glog.LogEntry(gError, "Error adding record. Table: BuildAssembly. " & gStatusMessage, gMyName, False)
                    ' Marks the local row under its own TxnID, with gOperationResult holding the
                    ' QuickBooks error text or severity set above.
                    SetOperationFieldTxnID(TableNameDB, _tempBuildAssembly.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If

            Else
                ' The request slot is stored as empty because validation failed before any XML was
                ' built.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempBuildAssembly.TxnID, ""))
                ' The validation message is stored in place of a QuickBooks response for this
                ' TxnID.
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempBuildAssembly.TxnID, ErrorMsg))
                glog.LogEntry(gError, "BuildAssembly table. TxnID: " & _tempBuildAssembly.TxnID & ". Error . " & ErrorMsg, gMyName, False)
                NewError(TableNameQB, "AddRecords", ErrorMsg, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception

            ' An exception after the request was sent leaves QuickBooks changed; only the log and
            ' NewError record the failure here.
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. BuildAssembly table. TxnID:" & _tempBuildAssembly.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Validates, builds and sends a modify request for one local row, retrying while the
    ''' EditSequence is out of date.
    ''' </summary>
    Private Sub ModRecords(ByVal _tempBuildAssembly As BuildAssembly, ByVal _requestID As Integer)

        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            Dim ErrorMsg As String = ""
            ' Holds the validation message, kept apart from ErrorMsg so that the build result
            ' cannot overwrite it.
            Dim ErrorMsgNoUpdate As String = ""

            ' An empty string means the record may be sent as a modify request.
            ErrorMsgNoUpdate = _tempBuildAssembly.CheckBeforeSend_ModRq

            If ErrorMsgNoUpdate = "" Then
' Target of the GoTo below; each retry calls the header, body and footer builders again with the
' updated EditSequence.
Retry:


                ' On a retry the header is rebuilt with the same _requestID, so every attempt for
                ' one record carries the same request ID.
                BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                ' The body is built from the record's fields, including the EditSequence that a
                ' retry replaces.
                ErrorMsg = _tempBuildAssembly.BuildXml_ModRq

                ' A non-empty message from BuildXml_ModRq ends the modify without sending and
                ' without a log entry.
                If ErrorMsg <> "" Then
                    Exit Sub
                End If

                BuildXmlTableFooterModRq(TableNameQB)

                ' Sends the request and keeps the reply in gResponse for the status read and for
                ' any retry parse.
                gResponse = gXmlBuilder.NewSendRequest

                ' Sets gStatusCode, tested next for 3200, and the severity and error text used
                ' after it.
                GetAttributesFromModRs(TableNameQB)

                ' Status 3200 is the qbXML code for an out-of-date EditSequence. The current
                ' EditSequence is read from this ModRs and the request is rebuilt and sent again.
                ' This repeats as long as QuickBooks keeps answering 3200.
                If gStatusCode = "3200" Then
                    Dim retryList As New List(Of BuildAssembly)
                    ' The ModRs of a 3200 reply is parsed only to read the current EditSequence;
                    ' no other field of the record is changed before the request is sent again.
                    WalkBuildAssemblyQueryRs(retryList, gResponse, False, True)
                    ' First throws if the response holds no BuildAssemblyModRs with a
                    ' BuildAssemblyRet. The Catch at the end of this method then logs the record
                    ' as an error.
                    _tempBuildAssembly.EditSequence = retryList.First.EditSequence
                    ' Jumps back inside the If. The request ID, TxnID and every other field stay
                    ' as they were.
                    GoTo Retry
                End If

                If Not gResponseQBError = "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                ' Only the final attempt's request and reply are stored; earlier 3200 attempts are
                ' not kept.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempBuildAssembly.TxnID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempBuildAssembly.TxnID, gResponse))

                ' The same success rule as for adds: any severity except "Error", with a non-empty
                ' response.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' Overrides the severity or error text stored above.
                    gOperationResult = "Updated"
                    If gRefreshDatabase Then
                        ' Replaces the class field with the record parsed from the ModRs.
                        buildAssemblyList = New List(Of BuildAssembly)
                        ' The TxnID does not change on a modify, so no delete is needed first. The
                        ' populate routine updates the existing row when its lookup runs and
                        ' replaces the component lines.
                        WalkBuildAssemblyQueryRs(buildAssemblyList, gResponse, False, True)
                        ' First throws when the ModRs holds no BuildAssemblyRet. The Catch then
                        ' logs an error even though QuickBooks accepted the change.
                        buildAssemblyList.First.UserData = gUserData
                        ' mRefreshing is False here, so the TxnID lookup runs only when
                        ' gSupportUserDataField is set or gAppendData is empty; otherwise the
                        ' record goes down the insert path.
                        SendResponseToDatabase(buildAssemblyList)
                        ' Marks the row with gOperationResult, which was set to Updated above.
                        SetOperationFieldTxnID(TableNameDB, buildAssemblyList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
                    End If

                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating, Nothing)
                    glog.LogEntry(gError, "Error modifying record. Table: BuildAssembly. " & gStatusMessage, gMyName, False)
                    ' On failure the row is marked under its own TxnID with the error text or
                    ' severity from the reply.
                    SetOperationFieldTxnID(TableNameDB, _tempBuildAssembly.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If

            Else
                ' The request slot is empty because validation stopped the modify before any XML
                ' was built.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempBuildAssembly.TxnID, ""))
                ' The validation message is stored in place of a QuickBooks response for this
                ' TxnID.
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempBuildAssembly.TxnID, ErrorMsgNoUpdate))
                glog.LogEntry(gError, "BuildAssembly table. TxnID: " & _tempBuildAssembly.TxnID & ". Error . " & ErrorMsgNoUpdate, gMyName, False)
                NewError(TableNameQB, "ModRecords", ErrorMsgNoUpdate, gIDKEYUpdating, Nothing)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If

        Catch ex As Exception
            ' An exception after a successful send leaves QuickBooks changed; only the log and
            ' NewError record the failure.
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. BuildAssembly table. TxnID:" & _tempBuildAssembly.TxnID & ". " & ex.Message, gMyName, False)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a parsed list to whichever database type is configured.
    ''' </summary>
    Private Sub SendResponseToDatabase(ByVal _buildAssemblyList As List(Of BuildAssembly))
        ' Each populate routine catches errors per record, so this Catch sees only exceptions
        ' raised outside those loops.
        Try
            ' SQLServer and Azure share one routine. Any other database type writes
            ' nothing.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_buildAssemblyList)
                Case DatabaseType.SQLServer
                    SQLServerPopulate(_buildAssemblyList)
                Case DatabaseType.Azure
                    SQLServerPopulate(_buildAssemblyList)
                ' MySQL and Oracle have their own routines because their column names and
                ' parameter markers differ.
                Case DatabaseType.MySQL
                    MySQLServerPopulate(_buildAssemblyList)
                Case DatabaseType.Oracle
                    OraclePopulate(_buildAssemblyList)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending BuildAssembly Response to database. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Upserts each record into buildassembly through OleDb, then replaces the component lines of
    ''' every record that has any. A failure in one record is logged and the rest continue.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _buildAssemblyList As List(Of BuildAssembly))
        ' sql holds the lookup, sql1 the statement being built, sql2 the column list and sql3 the
        ' value list. sql1 is also copied into the log when a statement fails.
        Dim sql As String = ""
        Dim sql1 As String = ""
        Dim sql2 As String = ""
        Dim sql3 As String = ""

        ' Shared by every record in this call; it is reassigned per record only when the lookup
        ' runs.
        Dim ctr = 0

        ' The first pass writes the parent rows. The component lines are written in a second pass
        ' over the same list afterwards.
        For Each buildRecord In _buildAssemblyList
            Try
                RaiseEvent StatusEvent("Sending to database: BuildAssembly")
                ' Counted before the write, so the event reports the record now being sent.
                ' Example: the first of 250 reports 1 of 250.
                gRecordSent = gRecordSent + 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' The existence lookup runs only when UserData is supported, gAppendData is
                ' empty or a refresh is writing. Otherwise ctr stays 0 for the whole call, so every
                ' record is inserted without a lookup.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    sql = "SELECT COUNT(*) FROM buildassembly WHERE TxnID = @TxnID"
                    ' The command uses oConnAccess, which is already open; the connection is not
                    ' opened or closed here.
                    commandAccess = New OleDb.OleDbCommand(sql, oConnAccess)
                    ' A Nothing TxnID is sent as an empty string so the parameter always has a
                    ' value.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(buildRecord.TxnID, ""))
                    ' ctr is inferred as Integer, and the COUNT result is converted on assignment.
                    ctr = commandAccess.ExecuteScalar()
                    ' Disposed as soon as the scalar is read, since a new command is built for the
                    ' write.
                    commandAccess.Dispose()
                End If

                If ctr > 0 Then
                    sql1 = "UPDATE buildassembly Set "
                    ' A new command with no connection yet; Connection and CommandText are set
                    ' only after every parameter has been added.
                    commandAccess = New OleDb.OleDbCommand

                    ' OleDb ignores parameter names and binds by position. Parameters must be
                    ' added in the same order as their placeholders appear in sql1, which is why
                    ' the TxnID for the WHERE clause is added last.
                    With commandAccess
                        .Parameters.Clear()
                        ' TimeCreated carries no leading comma while every later fragment does, so
                        ' a well-formed SET clause needs TimeCreated to be present.
                        If buildRecord.TimeCreated <> "" Then
                            ' Fields that are empty are left out of the SET clause, so the column
                            ' keeps its previous value instead of being cleared.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(buildRecord.TimeCreated))
                            sql1 &= "TimeCreated=@TimeCreated"
                        End If
                        If buildRecord.TimeModified <> "" Then
                            ' Convert.ToDateTime parses with the current culture, unlike the
                            ' decimal fields, which use the invariant culture. Passing a DateTime
                            ' makes AddWithValue infer a date parameter rather than text.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(buildRecord.TimeModified))
                            sql1 &= ",TimeModified=@TimeModified"
                        End If
                        If buildRecord.EditSequence <> "" Then
                            ' EditSequence is stored as text; ModRecords sends it back and
                            ' replaces it on a 3200 reply.
                            .Parameters.AddWithValue("@EditSequence", buildRecord.EditSequence)
                            sql1 &= ",EditSequence=@EditSequence"
                        End If
                        If buildRecord.TxnNumber <> "" Then
                            ' Int32.Parse throws on non-numeric text. The Catch below then skips
                            ' only this record.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(buildRecord.TxnNumber))
                            sql1 &= ",TxnNumber=@TxnNumber"
                        End If
                        If buildRecord.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_ListID", buildRecord.ItemInvAssemblyRef_ListID)
                            sql1 &= ",ItemInvAssemblyRef_ListID=@ItemInvAssemblyRef_ListID"
                        End If
                        If buildRecord.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_FullName", buildRecord.ItemInvAssemblyRef_FullName)
                            sql1 &= ",ItemInvAssemblyRef_FullName=@ItemInvAssemblyRef_FullName"
                        End If
                        If buildRecord.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", buildRecord.InvSiteRef_ListID)
                            sql1 &= ",InvSiteRef_ListID=@InvSiteRef_ListID"
                        End If
                        If buildRecord.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", buildRecord.InvSiteRef_FullName)
                            sql1 &= ",InvSiteRef_FullName=@InvSiteRef_FullName"
                        End If
                        If buildRecord.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", buildRecord.InvSiteLocRef_ListID)
                            sql1 &= ",InvSiteLocRef_ListID=@InvSiteLocRef_ListID"
                        End If
                        If buildRecord.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", buildRecord.InvSiteLocRef_FullName)
                            sql1 &= ",InvSiteLocRef_FullName=@InvSiteLocRef_FullName"
                        End If
                        If buildRecord.SerialNumber <> "" Then
                            .Parameters.AddWithValue("@SerialNumber", buildRecord.SerialNumber)
                            sql1 &= ",SerialNumber=@SerialNumber"
                        End If
                        If buildRecord.LotNumber <> "" Then
                            .Parameters.AddWithValue("@LotNumber", buildRecord.LotNumber)
                            sql1 &= ",LotNumber=@LotNumber"
                        End If
                        If buildRecord.TxnDate <> "" Then
                            ' TxnDate goes through the same current-culture date parse as
                            ' TimeCreated.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(buildRecord.TxnDate))
                            sql1 &= ",TxnDate=@TxnDate"
                        End If
                        If buildRecord.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", buildRecord.RefNumber)
                            sql1 &= ",RefNumber=@RefNumber"
                        End If
                        If buildRecord.Memo <> "" Then
                            ' Memo is bracketed because it is a reserved word in Access SQL. The
                            ' parameter name differs from the column name, but OleDb binds by
                            ' position anyway.
                            .Parameters.AddWithValue("@FooMemo", buildRecord.Memo)
                            sql1 &= ",[Memo]=@FooMemo"
                        End If
                        If buildRecord.IsPending <> "" Then
                            ' Convert.ToBoolean accepts only "True" or "False" text, in any case.
                            ' Any other text throws and skips the record.
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(buildRecord.IsPending))
                            sql1 &= ",IsPending=@IsPending"
                        End If
                        If buildRecord.QuantityToBuild <> "" Then
                            ' Convert.ToDecimal parses with the invariant culture.
                            .Parameters.AddWithValue("@QuantityToBuild", Convert.ToDecimal(buildRecord.QuantityToBuild, Globalization.CultureInfo.InvariantCulture))
                            sql1 &= ",QuantityToBuild=@QuantityToBuild"
                        End If
                        If buildRecord.QuantityCanBuild <> "" Then
                            .Parameters.AddWithValue("@QuantityCanBuild", Convert.ToDecimal(buildRecord.QuantityCanBuild, Globalization.CultureInfo.InvariantCulture))
                            sql1 &= ",QuantityCanBuild=@QuantityCanBuild"
                        End If
                        If buildRecord.QuantityOnHand <> "" Then
                            .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(buildRecord.QuantityOnHand, Globalization.CultureInfo.InvariantCulture))
                            sql1 &= ",QuantityOnHand=@QuantityOnHand"
                        End If
                        If buildRecord.QuantityOnSalesOrder <> "" Then
                            .Parameters.AddWithValue("@QuantityOnSalesOrder", Convert.ToDecimal(buildRecord.QuantityOnSalesOrder, Globalization.CultureInfo.InvariantCulture))
                            sql1 &= ",QuantityOnSalesOrder=@QuantityOnSalesOrder"
                        End If
                        If buildRecord.ExternalGUID <> "" Then
                            ' ExternalGUID is copied as text, without any parsing.
                            .Parameters.AddWithValue("@ExternalGUID", buildRecord.ExternalGUID)
                            sql1 &= ",ExternalGUID=@ExternalGUID"
                        End If
                        ' LSData is cleared on every update but is not set on insert.
                        .Parameters.AddWithValue("@LSData", "")
                        ' LSData is always part of the SET clause, so every update writes it as
                        ' empty text.
                        sql1 &= ",LSData=@LSData"
                        ' UserData is written only when non-empty, so an existing value in the
                        ' database is kept otherwise.
                        If buildRecord.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", buildRecord.UserData)
                            sql1 &= ",UserData=@UserData"
                        End If
                        ' Added last so that it matches the WHERE placeholder at the end of the
                        ' statement, as positional binding requires.
                        .Parameters.AddWithValue("@TxnID", If(buildRecord.TxnID, ""))
                        ' The WHERE clause is appended after every SET fragment.
                        sql1 &= " WHERE TxnID=@TxnID"
                        ' When TimeCreated is empty, the first fragment is ",TimeModified=...",
                        ' giving "Set ,". This Replace removes that comma. Example: only
                        ' EditSequence set gives "UPDATE buildassembly Set
                        ' EditSequence=@EditSequence,LSData=@LSData WHERE TxnID=@TxnID".
                        sql1 = sql1.Replace("UPDATE buildassembly Set ,", "UPDATE buildassembly Set ")

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sql1
                    End With
                    ' Runs the update for one TxnID; an exception here skips only this record.
                    commandAccess.ExecuteNonQuery()
                    ' gRowsUpdated and gRowsAdded count statements that executed, not rows that
                    ' were affected.
                    gRowsUpdated += 1
                Else


                    ' The column and value lists are cleared per record because the variables are
                    ' shared across the loop.
                    sql2 = ""
                    sql3 = ""
                    sql1 = "INSERT INTO buildassembly ( "
                    commandAccess = New OleDb.OleDbCommand

                    With commandAccess
                        .Parameters.Clear()
                        ' TxnID opens both lists without a comma, and every later field starts
                        ' with one, so a valid INSERT needs a TxnID.
                        If buildRecord.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", buildRecord.TxnID)
                            sql2 &= "TxnID"
                            sql3 &= "@TxnID"
                        End If
                        If buildRecord.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(buildRecord.TimeCreated))
                            sql2 &= ",TimeCreated"
                            sql3 &= ",@TimeCreated"
                        End If
                        If buildRecord.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(buildRecord.TimeModified))
                            sql2 &= ",TimeModified"
                            sql3 &= ",@TimeModified"
                        End If
                        If buildRecord.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", buildRecord.EditSequence)
                            sql2 &= ",EditSequence"
                            sql3 &= ",@EditSequence"
                        End If
                        If buildRecord.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(buildRecord.TxnNumber))
                            sql2 &= ",TxnNumber"
                            sql3 &= ",@TxnNumber"
                        End If
                        If buildRecord.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_ListID", buildRecord.ItemInvAssemblyRef_ListID)
                            sql2 &= ",ItemInvAssemblyRef_ListID"
                            sql3 &= ",@ItemInvAssemblyRef_ListID"
                        End If
                        If buildRecord.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_FullName", buildRecord.ItemInvAssemblyRef_FullName)
                            sql2 &= ",ItemInvAssemblyRef_FullName"
                            sql3 &= ",@ItemInvAssemblyRef_FullName"
                        End If
                        If buildRecord.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", buildRecord.InvSiteRef_ListID)
                            sql2 &= ",InvSiteRef_ListID"
                            sql3 &= ",@InvSiteRef_ListID"
                        End If
                        If buildRecord.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", buildRecord.InvSiteRef_FullName)
                            sql2 &= ",InvSiteRef_FullName"
                            sql3 &= ",@InvSiteRef_FullName"
                        End If
                        If buildRecord.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", buildRecord.InvSiteLocRef_ListID)
                            sql2 &= ",InvSiteLocRef_ListID"
                            sql3 &= ",@InvSiteLocRef_ListID"
                        End If
                        If buildRecord.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", buildRecord.InvSiteLocRef_FullName)
                            sql2 &= ",InvSiteLocRef_FullName"
                            sql3 &= ",@InvSiteLocRef_FullName"
                        End If
                        If buildRecord.SerialNumber <> "" Then
                            .Parameters.AddWithValue("@SerialNumber", buildRecord.SerialNumber)
                            sql2 &= ",SerialNumber"
                            sql3 &= ",@SerialNumber"
                        End If
                        If buildRecord.LotNumber <> "" Then
                            .Parameters.AddWithValue("@LotNumber", buildRecord.LotNumber)
                            sql2 &= ",LotNumber"
                            sql3 &= ",@LotNumber"
                        End If
                        If buildRecord.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(buildRecord.TxnDate))
                            sql2 &= ",TxnDate"
                            sql3 &= ",@TxnDate"
                        End If
                        If buildRecord.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", buildRecord.RefNumber)
                            sql2 &= ",RefNumber"
                            sql3 &= ",@RefNumber"
                        End If
                        If buildRecord.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", buildRecord.Memo)
                            sql2 &= ",[Memo]"
                            sql3 &= ",@FooMemo"
                        End If
                        If buildRecord.IsPending <> "" Then
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(buildRecord.IsPending))
                            sql2 &= ",IsPending"
                            sql3 &= ",@IsPending"
                        End If
                        If buildRecord.QuantityToBuild <> "" Then
                            .Parameters.AddWithValue("@QuantityToBuild", Convert.ToDecimal(buildRecord.QuantityToBuild, Globalization.CultureInfo.InvariantCulture))
                            sql2 &= ",QuantityToBuild"
                            sql3 &= ",@QuantityToBuild"
                        End If
                        If buildRecord.QuantityCanBuild <> "" Then
                            .Parameters.AddWithValue("@QuantityCanBuild", Convert.ToDecimal(buildRecord.QuantityCanBuild, Globalization.CultureInfo.InvariantCulture))
                            sql2 &= ",QuantityCanBuild"
                            sql3 &= ",@QuantityCanBuild"
                        End If
                        If buildRecord.QuantityOnHand <> "" Then
                            .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(buildRecord.QuantityOnHand, Globalization.CultureInfo.InvariantCulture))
                            sql2 &= ",QuantityOnHand"
                            sql3 &= ",@QuantityOnHand"
                        End If
                        If buildRecord.QuantityOnSalesOrder <> "" Then
                            .Parameters.AddWithValue("@QuantityOnSalesOrder", Convert.ToDecimal(buildRecord.QuantityOnSalesOrder, Globalization.CultureInfo.InvariantCulture))
                            sql2 &= ",QuantityOnSalesOrder"
                            sql3 &= ",@QuantityOnSalesOrder"
                        End If
                        If buildRecord.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", buildRecord.ExternalGUID)
                            sql2 &= ",ExternalGUID"
                            sql3 &= ",@ExternalGUID"
                        End If
                        If buildRecord.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", buildRecord.UserData)
                            sql2 &= ",UserData"
                            sql3 &= ",@UserData"
                        End If
                        ' Example: with only TxnID and Memo set, this gives "INSERT INTO
                        ' buildassembly ( TxnID,[Memo] ) VALUES ( @TxnID,@FooMemo )".
                        sql1 &= sql2 & " ) VALUES ( " & sql3 & " )"

                        ' The connection is set only now, after the parameters and the text are
                        ' final.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sql1
                    End With
                    ' gRowsAdded below is raised only after this returns without an exception.
                    commandAccess.ExecuteNonQuery()

                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' The logged text includes the SQL that was built, so the statement that failed
                ' can be read from the log.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                ' The log entry uses buildRecord.TxnID, so a record with a Nothing TxnID is logged
                ' with an empty id.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & buildRecord.TxnID & ". " & sql1 & " " & ex.Message, gMyName, False)

                NewError(TableNameQB, "Populating Access", ex.Message, buildRecord.TxnID, Nothing)
            End Try

        Next

        'ComponentItemLineRet


        If gSupportSubTablesPopulate = True Then

            ' The second pass starts only after every parent row has been tried, so lines are also
            ' written for parents whose own write failed.
            For Each buildRecord In _buildAssemblyList
                ' A record without lines is skipped, so child rows it already has in the database
                ' are left as they are.
                If buildRecord.componentItemLineRetList.Count > 0 Then
                    ' Cancel is checked once per parent that has lines, not once per line.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    ' Lines are replaced rather than merged: all existing lines for this TxnID are
                    ' deleted and the current set is inserted.
                    DeleteChildRecordFromDB("componentitemlineret", buildRecord.TxnID)

                    RaiseEvent StatusEvent("Sending to database: ComponentItemLineRet")
                    Dim ctr2 As Long = 0
                    ' Line progress restarts for each parent, e.g. 1 of 3, 2 of 3, 3 of 3, and
                    ' then starts again for the next record.
                    Dim total As Long = buildRecord.componentItemLineRetList.Count
                    For Each lineRet In buildRecord.componentItemLineRetList
                        Try

                            ctr2 = ctr2 + 1
                            RaiseEvent RecordEvent(ctr2, total)

                            sql2 = ""
                            sql3 = ""
                            ' Each line becomes one INSERT built from the fields it carries.
                            sql1 = "INSERT INTO componentitemlineret ( "
                            commandAccess = New OleDb.OleDbCommand

                            With commandAccess
                                .Parameters.Clear()
                                ' ItemRef_ListID is the only fragment without a leading comma, so
                                ' a valid line INSERT needs it, just as TxnID opens the parent
                                ' INSERT.
                                If lineRet.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", lineRet.ItemRef_ListID)
                                    sql2 &= "ItemRef_ListID"
                                    sql3 &= "@ItemRef_ListID"
                                End If
                                If lineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", lineRet.ItemRef_FullName)
                                    sql2 &= ",ItemRef_FullName"
                                    sql3 &= ",@ItemRef_FullName"
                                End If
                                If lineRet.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", lineRet.InvSiteRef_ListID)
                                    sql2 &= ",InvSiteRef_ListID"
                                    sql3 &= ",@InvSiteRef_ListID"
                                End If
                                If lineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", lineRet.InvSiteRef_FullName)
                                    sql2 &= ",InvSiteRef_FullName"
                                    sql3 &= ",@InvSiteRef_FullName"
                                End If
                                If lineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", lineRet.InvSiteLocRef_ListID)
                                    sql2 &= ",InvSiteLocRef_ListID"
                                    sql3 &= ",@InvSiteLocRef_ListID"
                                End If
                                If lineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", lineRet.InvSiteLocRef_FullName)
                                    sql2 &= ",InvSiteLocRef_FullName"
                                    sql3 &= ",@InvSiteLocRef_FullName"
                                End If
                                If lineRet.Desc <> "" Then
                                    ' Desc is a SQL keyword, so the column is bracketed. MySQL and
                                    ' Oracle use a column named Description instead.
                                    .Parameters.AddWithValue("@FooDesc", lineRet.Desc)
                                    sql2 &= ",[Desc]"
                                    sql3 &= ",@FooDesc"
                                End If
                                If lineRet.QuantityOnHand <> "" Then
                                    ' Quantities are parsed with the invariant culture, so "2.5"
                                    ' becomes 2.5 whatever the machine's culture is.
                                    .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(lineRet.QuantityOnHand, Globalization.CultureInfo.InvariantCulture))
                                    sql2 &= ",QuantityOnHand"
                                    sql3 &= ",@QuantityOnHand"
                                End If
                                If lineRet.QuantityNeeded <> "" Then
                                    .Parameters.AddWithValue("@QuantityNeeded", Convert.ToDecimal(lineRet.QuantityNeeded, Globalization.CultureInfo.InvariantCulture))
                                    sql2 &= ",QuantityNeeded"
                                    sql3 &= ",@QuantityNeeded"
                                End If
                                If lineRet.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", lineRet.SerialNumber)
                                    sql2 &= ",SerialNumber"
                                    sql3 &= ",@SerialNumber"
                                End If
                                If lineRet.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", lineRet.LotNumber)
                                    sql2 &= ",LotNumber"
                                    sql3 &= ",@LotNumber"
                                End If
                                ' PARENT_IDKEY holds the parent's TxnID as it was parsed, and the
                                ' child rows are deleted by that same key.
                                If lineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", lineRet.PARENT_IDKEY)
                                    sql2 &= ",PARENT_IDKEY"
                                    sql3 &= ",@PARENT_IDKEY"
                                End If
                                ' SeqNum is set from the line's position during parsing, so this
                                ' condition holds for every parsed line.
                                If CStr(lineRet.SeqNum) <> "" Then
                                    ' Int32.Parse turns the position into the integer parameter
                                    ' for SeqNum; for example, the second line gives 2.
                                    .Parameters.AddWithValue("@SeqNum", Int32.Parse(lineRet.SeqNum))
                                    sql2 &= ",SeqNum"
                                    sql3 &= ",@SeqNum"
                                End If
                                sql1 &= sql2 & " ) VALUES ( " & sql3 & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sql1
                            End With
                            ' A failed line is logged under the parent's TxnID, and the loop moves
                            ' on to the next line.
                            commandAccess.ExecuteNonQuery()
                        Catch ex As Exception
                            If commandAccess IsNot Nothing Then commandAccess.Dispose()
                            glog.LogEntry(gError, "Error Populating Access db. TxnID:" & buildRecord.TxnID & ". " & sql1 & " " & ex.Message, gMyName, False)
                            ' Errors for lines are filed under ComponentItemLineRet, not under
                            ' TableNameQB.
                            NewError("ComponentItemLineRet", "Populating Access", ex.Message, buildRecord.TxnID, Nothing)
                        End Try
                    Next
                End If
            Next
        End If

    End Sub


    ''' <summary>
    ''' Same upsert and line replacement as AccessPopulate, using SqlClient with named parameters.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _buildAssemblyList As List(Of BuildAssembly))
        ' The structure matches AccessPopulate line for line; the differences are the SqlClient
        ' command, oConnSQL, named binding and the labels in the log.
        Dim sql As String = ""
        Dim sql1 As String = ""
        Dim sql2 As String = ""
        Dim sql3 As String = ""

        Dim ctr = 0

        ' Used for SQL Server and for Azure alike.
        For Each buildRecord In _buildAssemblyList
            Try
                RaiseEvent StatusEvent("Sending to database: BuildAssembly")
                gRecordSent = gRecordSent + 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' The same lookup rule as for Access: when the lookup is skipped, ctr stays 0 and
                ' every record is inserted.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    sql = "SELECT COUNT(*) FROM buildassembly WHERE TxnID = @TxnID"
                    ' Built on oConnSQL, which is already open.
                    commandSQL = New SqlClient.SqlCommand(sql, oConnSQL)
                    ' SqlClient binds by name, so parameter order does not matter here. A Nothing
                    ' TxnID is sent as an empty string.
                    commandSQL.Parameters.AddWithValue("@TxnID", If(buildRecord.TxnID, ""))
                    ' ExecuteScalar returns the COUNT as an Object, which is converted to Integer
                    ' on assignment.
                    ctr = commandSQL.ExecuteScalar()
                    commandSQL.Dispose()
                End If

                If ctr > 0 Then
                    sql1 = "UPDATE buildassembly Set "
                    commandSQL = New SqlClient.SqlCommand

                    With commandSQL
                        .Parameters.Clear()
                        ' TimeCreated carries no leading comma, so the SET clause needs
                        ' TimeCreated to be present.
                        If buildRecord.TimeCreated <> "" Then
                            ' A DateTime value makes AddWithValue send a date parameter rather
                            ' than text.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(buildRecord.TimeCreated))
                            sql1 &= "TimeCreated=@TimeCreated"
                        End If
                        If buildRecord.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(buildRecord.TimeModified))
                            sql1 &= ",TimeModified=@TimeModified"
                        End If
                        If buildRecord.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", buildRecord.EditSequence)
                            sql1 &= ",EditSequence=@EditSequence"
                        End If
                        If buildRecord.TxnNumber <> "" Then
                            ' Int32.Parse throws on text that is not a whole number; the Catch
                            ' then skips only this record.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(buildRecord.TxnNumber))
                            sql1 &= ",TxnNumber=@TxnNumber"
                        End If
                        If buildRecord.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_ListID", buildRecord.ItemInvAssemblyRef_ListID)
                            sql1 &= ",ItemInvAssemblyRef_ListID=@ItemInvAssemblyRef_ListID"
                        End If
                        If buildRecord.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_FullName", buildRecord.ItemInvAssemblyRef_FullName)
                            sql1 &= ",ItemInvAssemblyRef_FullName=@ItemInvAssemblyRef_FullName"
                        End If
                        If buildRecord.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", buildRecord.InvSiteRef_ListID)
                            sql1 &= ",InvSiteRef_ListID=@InvSiteRef_ListID"
                        End If
                        If buildRecord.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", buildRecord.InvSiteRef_FullName)
                            sql1 &= ",InvSiteRef_FullName=@InvSiteRef_FullName"
                        End If
                        If buildRecord.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", buildRecord.InvSiteLocRef_ListID)
                            sql1 &= ",InvSiteLocRef_ListID=@InvSiteLocRef_ListID"
                        End If
                        If buildRecord.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", buildRecord.InvSiteLocRef_FullName)
                            sql1 &= ",InvSiteLocRef_FullName=@InvSiteLocRef_FullName"
                        End If
                        If buildRecord.SerialNumber <> "" Then
                            .Parameters.AddWithValue("@SerialNumber", buildRecord.SerialNumber)
                            sql1 &= ",SerialNumber=@SerialNumber"
                        End If
                        If buildRecord.LotNumber <> "" Then
                            .Parameters.AddWithValue("@LotNumber", buildRecord.LotNumber)
                            sql1 &= ",LotNumber=@LotNumber"
                        End If
                        If buildRecord.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(buildRecord.TxnDate))
                            sql1 &= ",TxnDate=@TxnDate"
                        End If
                        If buildRecord.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", buildRecord.RefNumber)
                            sql1 &= ",RefNumber=@RefNumber"
                        End If
                        ' SQL Server uses the same bracketed [Memo] column as Access.
                        If buildRecord.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", buildRecord.Memo)
                            sql1 &= ",[Memo]=@FooMemo"
                        End If
                        If buildRecord.IsPending <> "" Then
                            ' IsPending becomes a Boolean, which AddWithValue sends as a bit
                            ' parameter.
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(buildRecord.IsPending))
                            sql1 &= ",IsPending=@IsPending"
                        End If
                        If buildRecord.QuantityToBuild <> "" Then
                            ' A Decimal maps to a decimal parameter, and the invariant culture
                            ' means "." is the decimal separator.
                            .Parameters.AddWithValue("@QuantityToBuild", Convert.ToDecimal(buildRecord.QuantityToBuild, Globalization.CultureInfo.InvariantCulture))
                            sql1 &= ",QuantityToBuild=@QuantityToBuild"
                        End If
                        If buildRecord.QuantityCanBuild <> "" Then
                            .Parameters.AddWithValue("@QuantityCanBuild", Convert.ToDecimal(buildRecord.QuantityCanBuild, Globalization.CultureInfo.InvariantCulture))
                            sql1 &= ",QuantityCanBuild=@QuantityCanBuild"
                        End If
                        If buildRecord.QuantityOnHand <> "" Then
                            .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(buildRecord.QuantityOnHand, Globalization.CultureInfo.InvariantCulture))
                            sql1 &= ",QuantityOnHand=@QuantityOnHand"
                        End If
                        If buildRecord.QuantityOnSalesOrder <> "" Then
                            .Parameters.AddWithValue("@QuantityOnSalesOrder", Convert.ToDecimal(buildRecord.QuantityOnSalesOrder, Globalization.CultureInfo.InvariantCulture))
                            sql1 &= ",QuantityOnSalesOrder=@QuantityOnSalesOrder"
                        End If
                        If buildRecord.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", buildRecord.ExternalGUID)
                            sql1 &= ",ExternalGUID=@ExternalGUID"
                        End If
                        ' LSData is cleared on every update but is not set on insert.
                        .Parameters.AddWithValue("@LSData", "")
                        sql1 &= ",LSData=@LSData"
                        If buildRecord.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", buildRecord.UserData)
                            sql1 &= ",UserData=@UserData"
                        End If
                        ' SqlClient binds by name, so adding TxnID last does not matter here,
                        ' though it keeps the same order as the other providers.
                        .Parameters.AddWithValue("@TxnID", If(buildRecord.TxnID, ""))
                        sql1 &= " WHERE TxnID=@TxnID"
                        ' Removes the comma left when TimeCreated is empty, as in AccessPopulate.
                        sql1 = sql1.Replace("UPDATE buildassembly Set ,", "UPDATE buildassembly Set ")

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sql1
                    End With
                    ' One update per existing TxnID; an exception skips only this record.
                    commandSQL.ExecuteNonQuery()
                    gRowsUpdated += 1
                Else


                    sql2 = ""
                    sql3 = ""
                    sql1 = "INSERT INTO buildassembly ( "
                    commandSQL = New SqlClient.SqlCommand

                    With commandSQL
                        .Parameters.Clear()
                        ' TxnID opens the column list without a comma, so a valid INSERT needs a
                        ' TxnID.
                        If buildRecord.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", buildRecord.TxnID)
                            sql2 &= "TxnID"
                            sql3 &= "@TxnID"
                        End If
                        If buildRecord.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(buildRecord.TimeCreated))
                            sql2 &= ",TimeCreated"
                            sql3 &= ",@TimeCreated"
                        End If
                        If buildRecord.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(buildRecord.TimeModified))
                            sql2 &= ",TimeModified"
                            sql3 &= ",@TimeModified"
                        End If
                        If buildRecord.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", buildRecord.EditSequence)
                            sql2 &= ",EditSequence"
                            sql3 &= ",@EditSequence"
                        End If
                        If buildRecord.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(buildRecord.TxnNumber))
                            sql2 &= ",TxnNumber"
                            sql3 &= ",@TxnNumber"
                        End If
                        If buildRecord.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_ListID", buildRecord.ItemInvAssemblyRef_ListID)
                            sql2 &= ",ItemInvAssemblyRef_ListID"
                            sql3 &= ",@ItemInvAssemblyRef_ListID"
                        End If
                        If buildRecord.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_FullName", buildRecord.ItemInvAssemblyRef_FullName)
                            sql2 &= ",ItemInvAssemblyRef_FullName"
                            sql3 &= ",@ItemInvAssemblyRef_FullName"
                        End If
                        If buildRecord.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", buildRecord.InvSiteRef_ListID)
                            sql2 &= ",InvSiteRef_ListID"
                            sql3 &= ",@InvSiteRef_ListID"
                        End If
                        If buildRecord.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", buildRecord.InvSiteRef_FullName)
                            sql2 &= ",InvSiteRef_FullName"
                            sql3 &= ",@InvSiteRef_FullName"
                        End If
                        If buildRecord.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", buildRecord.InvSiteLocRef_ListID)
                            sql2 &= ",InvSiteLocRef_ListID"
                            sql3 &= ",@InvSiteLocRef_ListID"
                        End If
                        If buildRecord.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", buildRecord.InvSiteLocRef_FullName)
                            sql2 &= ",InvSiteLocRef_FullName"
                            sql3 &= ",@InvSiteLocRef_FullName"
                        End If
                        If buildRecord.SerialNumber <> "" Then
                            .Parameters.AddWithValue("@SerialNumber", buildRecord.SerialNumber)
                            sql2 &= ",SerialNumber"
                            sql3 &= ",@SerialNumber"
                        End If
                        If buildRecord.LotNumber <> "" Then
                            .Parameters.AddWithValue("@LotNumber", buildRecord.LotNumber)
                            sql2 &= ",LotNumber"
                            sql3 &= ",@LotNumber"
                        End If
                        If buildRecord.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(buildRecord.TxnDate))
                            sql2 &= ",TxnDate"
                            sql3 &= ",@TxnDate"
                        End If
                        If buildRecord.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", buildRecord.RefNumber)
                            sql2 &= ",RefNumber"
                            sql3 &= ",@RefNumber"
                        End If
                        If buildRecord.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", buildRecord.Memo)
                            sql2 &= ",[Memo]"
                            sql3 &= ",@FooMemo"
                        End If
                        If buildRecord.IsPending <> "" Then
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(buildRecord.IsPending))
                            sql2 &= ",IsPending"
                            sql3 &= ",@IsPending"
                        End If
                        If buildRecord.QuantityToBuild <> "" Then
                            .Parameters.AddWithValue("@QuantityToBuild", Convert.ToDecimal(buildRecord.QuantityToBuild, Globalization.CultureInfo.InvariantCulture))
                            sql2 &= ",QuantityToBuild"
                            sql3 &= ",@QuantityToBuild"
                        End If
                        If buildRecord.QuantityCanBuild <> "" Then
                            .Parameters.AddWithValue("@QuantityCanBuild", Convert.ToDecimal(buildRecord.QuantityCanBuild, Globalization.CultureInfo.InvariantCulture))
                            sql2 &= ",QuantityCanBuild"
                            sql3 &= ",@QuantityCanBuild"
                        End If
                        If buildRecord.QuantityOnHand <> "" Then
                            .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(buildRecord.QuantityOnHand, Globalization.CultureInfo.InvariantCulture))
                            sql2 &= ",QuantityOnHand"
                            sql3 &= ",@QuantityOnHand"
                        End If
                        If buildRecord.QuantityOnSalesOrder <> "" Then
                            .Parameters.AddWithValue("@QuantityOnSalesOrder", Convert.ToDecimal(buildRecord.QuantityOnSalesOrder, Globalization.CultureInfo.InvariantCulture))
                            sql2 &= ",QuantityOnSalesOrder"
                            sql3 &= ",@QuantityOnSalesOrder"
                        End If
                        If buildRecord.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", buildRecord.ExternalGUID)
                            sql2 &= ",ExternalGUID"
                            sql3 &= ",@ExternalGUID"
                        End If
                        If buildRecord.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", buildRecord.UserData)
                            sql2 &= ",UserData"
                            sql3 &= ",@UserData"
                        End If
                        sql1 &= sql2 & " ) VALUES ( " & sql3 & " )"

                        ' Example of an insert with only TxnID and TxnDate set: "INSERT INTO
                        ' buildassembly ( TxnID,TxnDate ) VALUES ( @TxnID,@TxnDate )".
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sql1
                    End With
                    ' gRowsAdded below counts this statement only after it ran without an
                    ' exception.
                    commandSQL.ExecuteNonQuery()

                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & buildRecord.TxnID & ". " & sql1 & " " & ex.Message, gMyName, False)

                ' Errors carry the label Populating Sql server db for both SQL Server and Azure.
                NewError(TableNameQB, "Populating Sql server db", ex.Message, buildRecord.TxnID, Nothing)
            End Try

        Next

        'componentItemLineRetList


        If gSupportSubTablesPopulate = True Then

            ' The second pass over the same list, run only when gSupportSubTablesPopulate is True.
            For Each buildRecord In _buildAssemblyList
                If buildRecord.componentItemLineRetList.Count > 0 Then
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    ' The existing lines for this TxnID are deleted before the current set is
                    ' inserted.
                    DeleteChildRecordFromDB("componentitemlineret", buildRecord.TxnID)

                    RaiseEvent StatusEvent("Sending to database: ComponentItemLineRet")
                    Dim ctr2 As Long = 0
                    Dim total As Long = buildRecord.componentItemLineRetList.Count
                    For Each lineRet In buildRecord.componentItemLineRetList
                        Try

                            ctr2 = ctr2 + 1
                            RaiseEvent RecordEvent(ctr2, total)

                            sql2 = ""
                            sql3 = ""
                            sql1 = "INSERT INTO componentitemlineret ( "
                            ' A new command per line, each carrying only the parameters for the
                            ' fields that line has.
                            commandSQL = New SqlClient.SqlCommand

                            With commandSQL
                                .Parameters.Clear()
                                If lineRet.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", lineRet.ItemRef_ListID)
                                    sql2 &= "ItemRef_ListID"
                                    sql3 &= "@ItemRef_ListID"
                                End If
                                If lineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", lineRet.ItemRef_FullName)
                                    sql2 &= ",ItemRef_FullName"
                                    sql3 &= ",@ItemRef_FullName"
                                End If
                                If lineRet.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", lineRet.InvSiteRef_ListID)
                                    sql2 &= ",InvSiteRef_ListID"
                                    sql3 &= ",@InvSiteRef_ListID"
                                End If
                                If lineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", lineRet.InvSiteRef_FullName)
                                    sql2 &= ",InvSiteRef_FullName"
                                    sql3 &= ",@InvSiteRef_FullName"
                                End If
                                If lineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", lineRet.InvSiteLocRef_ListID)
                                    sql2 &= ",InvSiteLocRef_ListID"
                                    sql3 &= ",@InvSiteLocRef_ListID"
                                End If
                                If lineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", lineRet.InvSiteLocRef_FullName)
                                    sql2 &= ",InvSiteLocRef_FullName"
                                    sql3 &= ",@InvSiteLocRef_FullName"
                                End If
                                ' SQL Server keeps the bracketed [Desc] column name, as Access
                                ' does.
                                If lineRet.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", lineRet.Desc)
                                    sql2 &= ",[Desc]"
                                    sql3 &= ",@FooDesc"
                                End If
                                If lineRet.QuantityOnHand <> "" Then
                                    .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(lineRet.QuantityOnHand, Globalization.CultureInfo.InvariantCulture))
                                    sql2 &= ",QuantityOnHand"
                                    sql3 &= ",@QuantityOnHand"
                                End If
                                If lineRet.QuantityNeeded <> "" Then
                                    .Parameters.AddWithValue("@QuantityNeeded", Convert.ToDecimal(lineRet.QuantityNeeded, Globalization.CultureInfo.InvariantCulture))
                                    sql2 &= ",QuantityNeeded"
                                    sql3 &= ",@QuantityNeeded"
                                End If
                                If lineRet.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", lineRet.SerialNumber)
                                    sql2 &= ",SerialNumber"
                                    sql3 &= ",@SerialNumber"
                                End If
                                If lineRet.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", lineRet.LotNumber)
                                    sql2 &= ",LotNumber"
                                    sql3 &= ",@LotNumber"
                                End If
                                If lineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", lineRet.PARENT_IDKEY)
                                    sql2 &= ",PARENT_IDKEY"
                                    sql3 &= ",@PARENT_IDKEY"
                                End If
                                If CStr(lineRet.SeqNum) <> "" Then
                                    ' SeqNum becomes an int parameter through Int32.Parse.
                                    .Parameters.AddWithValue("@SeqNum", Int32.Parse(lineRet.SeqNum))
                                    sql2 &= ",SeqNum"
                                    sql3 &= ",@SeqNum"
                                End If
                                sql1 &= sql2 & " ) VALUES ( " & sql3 & " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sql1
                            End With
                            commandSQL.ExecuteNonQuery()
                        Catch ex As Exception
                            If commandSQL IsNot Nothing Then commandSQL.Dispose()
                            glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & buildRecord.TxnID & ". " & sql1 & " " & ex.Message, gMyName, False)
                            ' Line errors are filed under ComponentItemLineRet with the parent's
                            ' TxnID.
                            NewError("ComponentItemLineRet", "Populating Sql server db", ex.Message, buildRecord.TxnID, Nothing)
                        End Try
                    Next
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Same upsert and line replacement using MySqlClient. The Memo and Description column names
    ''' differ from Access.
    ''' </summary>
    Private Sub MySQLServerPopulate(ByVal _buildAssemblyList As List(Of BuildAssembly))
        ' The structure matches the other populate routines; the differences are MySqlCommand,
        ' oConnMySQL, the plain Memo column and the Description column for lines.
        Dim sql As String = ""
        Dim sql1 As String = ""
        Dim sql2 As String = ""
        Dim sql3 As String = ""

        Dim ctr = 0

        For Each buildRecord In _buildAssemblyList
            Try
                RaiseEvent StatusEvent("Sending to database: BuildAssembly")
                gRecordSent = gRecordSent + 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' The same lookup rule as for the other providers: when skipped, ctr stays 0 and
                ' every record is inserted.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    sql = "SELECT COUNT(*) FROM buildassembly WHERE TxnID = @TxnID"
                    ' Placeholders use @name, which the MySQL client binds by name.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sql, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@TxnID", If(buildRecord.TxnID, ""))
                    ' MySQL returns COUNT as a 64-bit value, which is narrowed to Integer on
                    ' assignment.
                    ctr = commandMySQL.ExecuteScalar()
                    commandMySQL.Dispose()
                End If

                If ctr > 0 Then
                    sql1 = "UPDATE buildassembly Set "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                    With commandMySQL
                        .Parameters.Clear()
                        ' TimeCreated carries no leading comma, so the SET clause needs
                        ' TimeCreated to be present.
                        If buildRecord.TimeCreated <> "" Then
                            ' The culture-dependent date parse runs first, and the parameter is
                            ' then sent as a date.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(buildRecord.TimeCreated))
                            sql1 &= "TimeCreated=@TimeCreated"
                        End If
                        If buildRecord.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(buildRecord.TimeModified))
                            sql1 &= ",TimeModified=@TimeModified"
                        End If
                        If buildRecord.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", buildRecord.EditSequence)
                            sql1 &= ",EditSequence=@EditSequence"
                        End If
                        If buildRecord.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(buildRecord.TxnNumber))
                            sql1 &= ",TxnNumber=@TxnNumber"
                        End If
                        If buildRecord.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_ListID", buildRecord.ItemInvAssemblyRef_ListID)
                            sql1 &= ",ItemInvAssemblyRef_ListID=@ItemInvAssemblyRef_ListID"
                        End If
                        If buildRecord.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_FullName", buildRecord.ItemInvAssemblyRef_FullName)
                            sql1 &= ",ItemInvAssemblyRef_FullName=@ItemInvAssemblyRef_FullName"
                        End If
                        If buildRecord.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", buildRecord.InvSiteRef_ListID)
                            sql1 &= ",InvSiteRef_ListID=@InvSiteRef_ListID"
                        End If
                        If buildRecord.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", buildRecord.InvSiteRef_FullName)
                            sql1 &= ",InvSiteRef_FullName=@InvSiteRef_FullName"
                        End If
                        If buildRecord.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", buildRecord.InvSiteLocRef_ListID)
                            sql1 &= ",InvSiteLocRef_ListID=@InvSiteLocRef_ListID"
                        End If
                        If buildRecord.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", buildRecord.InvSiteLocRef_FullName)
                            sql1 &= ",InvSiteLocRef_FullName=@InvSiteLocRef_FullName"
                        End If
                        If buildRecord.SerialNumber <> "" Then
                            .Parameters.AddWithValue("@SerialNumber", buildRecord.SerialNumber)
                            sql1 &= ",SerialNumber=@SerialNumber"
                        End If
                        If buildRecord.LotNumber <> "" Then
                            .Parameters.AddWithValue("@LotNumber", buildRecord.LotNumber)
                            sql1 &= ",LotNumber=@LotNumber"
                        End If
                        If buildRecord.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(buildRecord.TxnDate))
                            sql1 &= ",TxnDate=@TxnDate"
                        End If
                        If buildRecord.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", buildRecord.RefNumber)
                            sql1 &= ",RefNumber=@RefNumber"
                        End If
                        ' In the MySQL schema the column is plain Memo, with no brackets and its
                        ' own parameter name.
                        If buildRecord.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", buildRecord.Memo)
                            sql1 &= ",Memo=@Memo"
                        End If
                        If buildRecord.IsPending <> "" Then
                            ' IsPending is converted to a Boolean before it is sent.
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(buildRecord.IsPending))
                            sql1 &= ",IsPending=@IsPending"
                        End If
                        If buildRecord.QuantityToBuild <> "" Then
                            .Parameters.AddWithValue("@QuantityToBuild", Convert.ToDecimal(buildRecord.QuantityToBuild, Globalization.CultureInfo.InvariantCulture))
                            sql1 &= ",QuantityToBuild=@QuantityToBuild"
                        End If
                        If buildRecord.QuantityCanBuild <> "" Then
                            .Parameters.AddWithValue("@QuantityCanBuild", Convert.ToDecimal(buildRecord.QuantityCanBuild, Globalization.CultureInfo.InvariantCulture))
                            sql1 &= ",QuantityCanBuild=@QuantityCanBuild"
                        End If
                        If buildRecord.QuantityOnHand <> "" Then
                            .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(buildRecord.QuantityOnHand, Globalization.CultureInfo.InvariantCulture))
                            sql1 &= ",QuantityOnHand=@QuantityOnHand"
                        End If
                        If buildRecord.QuantityOnSalesOrder <> "" Then
                            .Parameters.AddWithValue("@QuantityOnSalesOrder", Convert.ToDecimal(buildRecord.QuantityOnSalesOrder, Globalization.CultureInfo.InvariantCulture))
                            sql1 &= ",QuantityOnSalesOrder=@QuantityOnSalesOrder"
                        End If
                        If buildRecord.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", buildRecord.ExternalGUID)
                            sql1 &= ",ExternalGUID=@ExternalGUID"
                        End If
                        ' LSData is cleared on every update but is not set on insert.
                        .Parameters.AddWithValue("@LSData", "")
                        sql1 &= ",LSData=@LSData"
                        If buildRecord.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", buildRecord.UserData)
                            sql1 &= ",UserData=@UserData"
                        End If
                        ' TxnID is added last here, as in the other providers.
                        .Parameters.AddWithValue("@TxnID", If(buildRecord.TxnID, ""))
                        sql1 &= " WHERE TxnID=@TxnID"
                        ' Strips the comma left when TimeCreated is empty.
                        sql1 = sql1.Replace("UPDATE buildassembly Set ,", "UPDATE buildassembly Set ")

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sql1
                    End With
                    ' One update per existing TxnID; an exception skips only this record.
                    commandMySQL.ExecuteNonQuery()
                    gRowsUpdated += 1
                Else


                    sql2 = ""
                    sql3 = ""
                    sql1 = "INSERT INTO buildassembly ( "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                    With commandMySQL
                        .Parameters.Clear()
                        ' TxnID opens the column list without a comma, so a valid INSERT needs a
                        ' TxnID.
                        If buildRecord.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", buildRecord.TxnID)
                            sql2 &= "TxnID"
                            sql3 &= "@TxnID"
                        End If
                        If buildRecord.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(buildRecord.TimeCreated))
                            sql2 &= ",TimeCreated"
                            sql3 &= ",@TimeCreated"
                        End If
                        If buildRecord.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(buildRecord.TimeModified))
                            sql2 &= ",TimeModified"
                            sql3 &= ",@TimeModified"
                        End If
                        If buildRecord.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", buildRecord.EditSequence)
                            sql2 &= ",EditSequence"
                            sql3 &= ",@EditSequence"
                        End If
                        If buildRecord.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(buildRecord.TxnNumber))
                            sql2 &= ",TxnNumber"
                            sql3 &= ",@TxnNumber"
                        End If
                        If buildRecord.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_ListID", buildRecord.ItemInvAssemblyRef_ListID)
                            sql2 &= ",ItemInvAssemblyRef_ListID"
                            sql3 &= ",@ItemInvAssemblyRef_ListID"
                        End If
                        If buildRecord.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemInvAssemblyRef_FullName", buildRecord.ItemInvAssemblyRef_FullName)
                            sql2 &= ",ItemInvAssemblyRef_FullName"
                            sql3 &= ",@ItemInvAssemblyRef_FullName"
                        End If
                        If buildRecord.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", buildRecord.InvSiteRef_ListID)
                            sql2 &= ",InvSiteRef_ListID"
                            sql3 &= ",@InvSiteRef_ListID"
                        End If
                        If buildRecord.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", buildRecord.InvSiteRef_FullName)
                            sql2 &= ",InvSiteRef_FullName"
                            sql3 &= ",@InvSiteRef_FullName"
                        End If
                        If buildRecord.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", buildRecord.InvSiteLocRef_ListID)
                            sql2 &= ",InvSiteLocRef_ListID"
                            sql3 &= ",@InvSiteLocRef_ListID"
                        End If
                        If buildRecord.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", buildRecord.InvSiteLocRef_FullName)
                            sql2 &= ",InvSiteLocRef_FullName"
                            sql3 &= ",@InvSiteLocRef_FullName"
                        End If
                        If buildRecord.SerialNumber <> "" Then
                            .Parameters.AddWithValue("@SerialNumber", buildRecord.SerialNumber)
                            sql2 &= ",SerialNumber"
                            sql3 &= ",@SerialNumber"
                        End If
                        If buildRecord.LotNumber <> "" Then
                            .Parameters.AddWithValue("@LotNumber", buildRecord.LotNumber)
                            sql2 &= ",LotNumber"
                            sql3 &= ",@LotNumber"
                        End If
                        If buildRecord.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(buildRecord.TxnDate))
                            sql2 &= ",TxnDate"
                            sql3 &= ",@TxnDate"
                        End If
                        If buildRecord.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", buildRecord.RefNumber)
                            sql2 &= ",RefNumber"
                            sql3 &= ",@RefNumber"
                        End If
                        If buildRecord.Memo <> "" Then
                            ' MySQL inserts use the plain Memo column with the @Memo parameter.
                            .Parameters.AddWithValue("@Memo", buildRecord.Memo)
                            sql2 &= ",Memo"
                            sql3 &= ",@Memo"
                        End If
                        If buildRecord.IsPending <> "" Then
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(buildRecord.IsPending))
                            sql2 &= ",IsPending"
                            sql3 &= ",@IsPending"
                        End If
                        If buildRecord.QuantityToBuild <> "" Then
                            .Parameters.AddWithValue("@QuantityToBuild", Convert.ToDecimal(buildRecord.QuantityToBuild, Globalization.CultureInfo.InvariantCulture))
                            sql2 &= ",QuantityToBuild"
                            sql3 &= ",@QuantityToBuild"
                        End If
                        If buildRecord.QuantityCanBuild <> "" Then
                            .Parameters.AddWithValue("@QuantityCanBuild", Convert.ToDecimal(buildRecord.QuantityCanBuild, Globalization.CultureInfo.InvariantCulture))
                            sql2 &= ",QuantityCanBuild"
                            sql3 &= ",@QuantityCanBuild"
                        End If
                        If buildRecord.QuantityOnHand <> "" Then
                            .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(buildRecord.QuantityOnHand, Globalization.CultureInfo.InvariantCulture))
                            sql2 &= ",QuantityOnHand"
                            sql3 &= ",@QuantityOnHand"
                        End If
                        If buildRecord.QuantityOnSalesOrder <> "" Then
                            .Parameters.AddWithValue("@QuantityOnSalesOrder", Convert.ToDecimal(buildRecord.QuantityOnSalesOrder, Globalization.CultureInfo.InvariantCulture))
                            sql2 &= ",QuantityOnSalesOrder"
                            sql3 &= ",@QuantityOnSalesOrder"
                        End If
                        If buildRecord.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", buildRecord.ExternalGUID)
                            sql2 &= ",ExternalGUID"
                            sql3 &= ",@ExternalGUID"
                        End If
                        If buildRecord.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", buildRecord.UserData)
                            sql2 &= ",UserData"
                            sql3 &= ",@UserData"
                        End If
                        ' Example with only TxnID and Memo set: "INSERT INTO buildassembly (
                        ' TxnID,Memo ) VALUES ( @TxnID,@Memo )".
                        sql1 &= sql2 & " ) VALUES ( " & sql3 & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sql1
                    End With
                    commandMySQL.ExecuteNonQuery()

                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' The failing SQL text is logged together with the TxnID.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & buildRecord.TxnID & ". " & sql1 & " " & ex.Message, gMyName, False)

                NewError(TableNameQB, "Populating MySQL server db", ex.Message, buildRecord.TxnID, Nothing)
            End Try

        Next

        'ComponentItemLineRet


        If gSupportSubTablesPopulate = True Then

            ' The lines pass runs after every parent row has been tried.
            For Each buildRecord In _buildAssemblyList
                If buildRecord.componentItemLineRetList.Count > 0 Then
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    ' The existing lines for this TxnID are deleted before the current set is
                    ' inserted.
                    DeleteChildRecordFromDB("componentitemlineret", buildRecord.TxnID)

                    RaiseEvent StatusEvent("Sending to database: ComponentItemLineRet")
                    Dim ctr2 As Long = 0
                    Dim total As Long = buildRecord.componentItemLineRetList.Count
                    For Each lineRet In buildRecord.componentItemLineRetList
                        Try

                            ctr2 = ctr2 + 1
                            RaiseEvent RecordEvent(ctr2, total)

                            sql2 = ""
                            sql3 = ""
                            sql1 = "INSERT INTO componentitemlineret ( "
                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                            With commandMySQL
                                .Parameters.Clear()
                                If lineRet.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", lineRet.ItemRef_ListID)
                                    sql2 &= "ItemRef_ListID"
                                    sql3 &= "@ItemRef_ListID"
                                End If
                                If lineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", lineRet.ItemRef_FullName)
                                    sql2 &= ",ItemRef_FullName"
                                    sql3 &= ",@ItemRef_FullName"
                                End If
                                If lineRet.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", lineRet.InvSiteRef_ListID)
                                    sql2 &= ",InvSiteRef_ListID"
                                    sql3 &= ",@InvSiteRef_ListID"
                                End If
                                If lineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", lineRet.InvSiteRef_FullName)
                                    sql2 &= ",InvSiteRef_FullName"
                                    sql3 &= ",@InvSiteRef_FullName"
                                End If
                                If lineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", lineRet.InvSiteLocRef_ListID)
                                    sql2 &= ",InvSiteLocRef_ListID"
                                    sql3 &= ",@InvSiteLocRef_ListID"
                                End If
                                If lineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", lineRet.InvSiteLocRef_FullName)
                                    sql2 &= ",InvSiteLocRef_FullName"
                                    sql3 &= ",@InvSiteLocRef_FullName"
                                End If
                                If lineRet.Desc <> "" Then
                                    ' In the MySQL schema the line description column is
                                    ' Description, not Desc.
                                    .Parameters.AddWithValue("@Description", lineRet.Desc)
                                    sql2 &= ",Description"
                                    sql3 &= ",@Description"
                                End If
                                If lineRet.QuantityOnHand <> "" Then
                                    .Parameters.AddWithValue("@QuantityOnHand", Convert.ToDecimal(lineRet.QuantityOnHand, Globalization.CultureInfo.InvariantCulture))
                                    sql2 &= ",QuantityOnHand"
                                    sql3 &= ",@QuantityOnHand"
                                End If
                                If lineRet.QuantityNeeded <> "" Then
                                    .Parameters.AddWithValue("@QuantityNeeded", Convert.ToDecimal(lineRet.QuantityNeeded, Globalization.CultureInfo.InvariantCulture))
                                    sql2 &= ",QuantityNeeded"
                                    sql3 &= ",@QuantityNeeded"
                                End If
                                If lineRet.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", lineRet.SerialNumber)
                                    sql2 &= ",SerialNumber"
                                    sql3 &= ",@SerialNumber"
                                End If
                                If lineRet.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", lineRet.LotNumber)
                                    sql2 &= ",LotNumber"
                                    sql3 &= ",@LotNumber"
                                End If
                                If lineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", lineRet.PARENT_IDKEY)
                                    sql2 &= ",PARENT_IDKEY"
                                    sql3 &= ",@PARENT_IDKEY"
                                End If
                                If CStr(lineRet.SeqNum) <> "" Then
                                    ' Int32.Parse is used here, as in the Access and SQL Server
                                    ' routines.
                                    .Parameters.AddWithValue("@SeqNum", Int32.Parse(lineRet.SeqNum))
                                    sql2 &= ",SeqNum"
                                    sql3 &= ",@SeqNum"
                                End If
                                sql1 &= sql2 & " ) VALUES ( " & sql3 & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sql1
                            End With
                            commandMySQL.ExecuteNonQuery()
                        Catch ex As Exception
                            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & buildRecord.TxnID & ". " & sql1 & " " & ex.Message, gMyName, False)
                            ' Line errors are filed under ComponentItemLineRet with the parent's
                            ' TxnID.
                            NewError("ComponentItemLineRet", "Populating MySQL server db", ex.Message, buildRecord.TxnID, Nothing)
                        End Try
                    Next
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Same upsert and line replacement using Oracle managed access with positional ":name"
    ''' parameters.
    ''' </summary>
    Private Sub OraclePopulate(ByVal _buildAssemblyList As List(Of BuildAssembly))
        ' The structure matches the other populate routines; parameters are OracleParameter
        ' objects named without the colon, and TxnNumber, IsPending and SeqNum are passed without
        ' conversion.
        Dim sql As String = ""
        Dim sql1 As String = ""
        Dim sql2 As String = ""
        Dim sql3 As String = ""

        Dim ctr = 0

        For Each buildRecord In _buildAssemblyList
            Try
                RaiseEvent StatusEvent("Sending to database: BuildAssembly")
                gRecordSent = gRecordSent + 1
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' Oracle placeholders use ":" and the parameter names leave it out. When the
                ' lookup is skipped, ctr stays 0 and every record is inserted.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    sql = "SELECT COUNT(*) FROM buildassembly WHERE TxnID = :TxnID"
                    ' The single parameter matches the single :TxnID placeholder, so positional
                    ' binding is enough.
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(sql, oConnOracle)
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", If(buildRecord.TxnID, "")))
                    ' The result of ExecuteScalar is converted to Integer on assignment.
                    ctr = commandOracle.ExecuteScalar()
                    commandOracle.Dispose()
                End If

                If ctr > 0 Then
                    sql1 = "UPDATE buildassembly Set "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand

                    ' OracleCommand binds by position unless BindByName is set, and it is not set
                    ' here. Each parameter must therefore be added in the order its ":name"
                    ' placeholder appears in sql1.
                    With commandOracle
                        .Parameters.Clear()
                        ' TimeCreated carries no leading comma, so the SET clause needs
                        ' TimeCreated to be present.
                        If buildRecord.TimeCreated <> "" Then
                            ' The DateTime is parsed first, so the parameter carries a date; a
                            ' parse failure skips this record.
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated",Convert.ToDateTime(buildRecord.TimeCreated)))
                            sql1 &= "TimeCreated=:TimeCreated"
                        End If
                        If buildRecord.TimeModified <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified",Convert.ToDateTime(buildRecord.TimeModified)))
                            sql1 &= ",TimeModified=:TimeModified"
                        End If
                        If buildRecord.EditSequence <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence",buildRecord.EditSequence))
                            sql1 &= ",EditSequence=:EditSequence"
                        End If
                        If buildRecord.TxnNumber <> "" Then
                            ' TxnNumber is passed here as the original string, where the other
                            ' providers parse it to Int32 first.
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("TxnNumber",buildRecord.TxnNumber))
                            sql1 &= ",TxnNumber=:TxnNumber"
                        End If
                        If buildRecord.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("ItemInvAssemblyRef_ListID",buildRecord.ItemInvAssemblyRef_ListID))
                            sql1 &= ",ItemInvAssemblyRef_ListID=:ItemInvAssemblyRef_ListID"
                        End If
                        If buildRecord.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("ItemInvAssemblyRef_FullName",buildRecord.ItemInvAssemblyRef_FullName))
                            sql1 &= ",ItemInvAssemblyRef_FullName=:ItemInvAssemblyRef_FullName"
                        End If
                        If buildRecord.InvSiteRef_ListID <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteRef_ListID",buildRecord.InvSiteRef_ListID))
                            sql1 &= ",InvSiteRef_ListID=:InvSiteRef_ListID"
                        End If
                        If buildRecord.InvSiteRef_FullName <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteRef_FullName",buildRecord.InvSiteRef_FullName))
                            sql1 &= ",InvSiteRef_FullName=:InvSiteRef_FullName"
                        End If
                        If buildRecord.InvSiteLocRef_ListID <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_ListID",buildRecord.InvSiteLocRef_ListID))
                            sql1 &= ",InvSiteLocRef_ListID=:InvSiteLocRef_ListID"
                        End If
                        If buildRecord.InvSiteLocRef_FullName <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_FullName",buildRecord.InvSiteLocRef_FullName))
                            sql1 &= ",InvSiteLocRef_FullName=:InvSiteLocRef_FullName"
                        End If
                        If buildRecord.SerialNumber <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("SerialNumber",buildRecord.SerialNumber))
                            sql1 &= ",SerialNumber=:SerialNumber"
                        End If
                        If buildRecord.LotNumber <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("LotNumber",buildRecord.LotNumber))
                            sql1 &= ",LotNumber=:LotNumber"
                        End If
                        If buildRecord.TxnDate <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate",Convert.ToDateTime(buildRecord.TxnDate)))
                            sql1 &= ",TxnDate=:TxnDate"
                        End If
                        If buildRecord.RefNumber <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber",buildRecord.RefNumber))
                            sql1 &= ",RefNumber=:RefNumber"
                        End If
                        If buildRecord.Memo <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("Memo",buildRecord.Memo))
                            ' Oracle uses plain Memo with a :Memo placeholder.
                            sql1 &= ",Memo=:Memo"
                        End If
                        If buildRecord.IsPending <> "" Then
                            ' IsPending is passed as the original string here, not converted with
                            ' Convert.ToBoolean as in the other providers.
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("IsPending",buildRecord.IsPending))
                            sql1 &= ",IsPending=:IsPending"
                        End If
                        If buildRecord.QuantityToBuild <> "" Then
                            ' Decimal quantities are converted as in the other providers.
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("QuantityToBuild",Convert.ToDecimal(buildRecord.QuantityToBuild, Globalization.CultureInfo.InvariantCulture)))
                            sql1 &= ",QuantityToBuild=:QuantityToBuild"
                        End If
                        If buildRecord.QuantityCanBuild <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("QuantityCanBuild",Convert.ToDecimal(buildRecord.QuantityCanBuild, Globalization.CultureInfo.InvariantCulture)))
                            sql1 &= ",QuantityCanBuild=:QuantityCanBuild"
                        End If
                        If buildRecord.QuantityOnHand <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("QuantityOnHand",Convert.ToDecimal(buildRecord.QuantityOnHand, Globalization.CultureInfo.InvariantCulture)))
                            sql1 &= ",QuantityOnHand=:QuantityOnHand"
                        End If
                        If buildRecord.QuantityOnSalesOrder <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("QuantityOnSalesOrder",Convert.ToDecimal(buildRecord.QuantityOnSalesOrder, Globalization.CultureInfo.InvariantCulture)))
                            sql1 &= ",QuantityOnSalesOrder=:QuantityOnSalesOrder"
                        End If
                        If buildRecord.ExternalGUID <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID",buildRecord.ExternalGUID))
                            sql1 &= ",ExternalGUID=:ExternalGUID"
                        End If
                            ' LSData is cleared on every update but is not set on insert.
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("LSData",""))
                            ' LSData always sits between ExternalGUID and UserData, both in the
                            ' text and in the parameter list.
                            sql1 &= ",LSData=:LSData"
                        If buildRecord.UserData <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("UserData",buildRecord.UserData))
                            sql1 &= ",UserData=:UserData"
                        End If
                        ' Added last so it matches the WHERE placeholder at the end of the
                        ' statement under positional binding.
                        .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("TxnID",If(buildRecord.TxnID, "")))
                        sql1 &= " WHERE TxnID=:TxnID"
                        ' Removes the comma left when TimeCreated is empty.
                        sql1 = sql1.Replace("UPDATE buildassembly Set ,", "UPDATE buildassembly Set ")

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sql1
                    End With
                    commandOracle.ExecuteNonQuery()
                    gRowsUpdated += 1
                Else


                    sql2 = ""
                    sql3 = ""
                    sql1 = "INSERT INTO buildassembly ( "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand

                    With commandOracle
                        .Parameters.Clear()
                        ' TxnID opens the column list without a comma, so a valid INSERT needs a
                        ' TxnID.
                        If buildRecord.TxnID <> "" Then
                            ' In the INSERT, each placeholder and its parameter are added in the
                            ' same step, so positional binding lines up for any subset of fields.
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("TxnID",buildRecord.TxnID))
                            sql2 &= "TxnID"
                            sql3 &= ":TxnID"
                        End If
                        If buildRecord.TimeCreated <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated",Convert.ToDateTime(buildRecord.TimeCreated)))
                            sql2 &= ",TimeCreated"
                            sql3 &= ",:TimeCreated"
                        End If
                        If buildRecord.TimeModified <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified",Convert.ToDateTime(buildRecord.TimeModified)))
                            sql2 &= ",TimeModified"
                            sql3 &= ",:TimeModified"
                        End If
                        If buildRecord.EditSequence <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence",buildRecord.EditSequence))
                            sql2 &= ",EditSequence"
                            sql3 &= ",:EditSequence"
                        End If
                        If buildRecord.TxnNumber <> "" Then
                            ' TxnNumber is sent as text, as in the update above.
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("TxnNumber",buildRecord.TxnNumber))
                            sql2 &= ",TxnNumber"
                            sql3 &= ",:TxnNumber"
                        End If
                        If buildRecord.ItemInvAssemblyRef_ListID <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("ItemInvAssemblyRef_ListID",buildRecord.ItemInvAssemblyRef_ListID))
                            sql2 &= ",ItemInvAssemblyRef_ListID"
                            sql3 &= ",:ItemInvAssemblyRef_ListID"
                        End If
                        If buildRecord.ItemInvAssemblyRef_FullName <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("ItemInvAssemblyRef_FullName",buildRecord.ItemInvAssemblyRef_FullName))
                            sql2 &= ",ItemInvAssemblyRef_FullName"
                            sql3 &= ",:ItemInvAssemblyRef_FullName"
                        End If
                        If buildRecord.InvSiteRef_ListID <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteRef_ListID",buildRecord.InvSiteRef_ListID))
                            sql2 &= ",InvSiteRef_ListID"
                            sql3 &= ",:InvSiteRef_ListID"
                        End If
                        If buildRecord.InvSiteRef_FullName <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteRef_FullName",buildRecord.InvSiteRef_FullName))
                            sql2 &= ",InvSiteRef_FullName"
                            sql3 &= ",:InvSiteRef_FullName"
                        End If
                        If buildRecord.InvSiteLocRef_ListID <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_ListID",buildRecord.InvSiteLocRef_ListID))
                            sql2 &= ",InvSiteLocRef_ListID"
                            sql3 &= ",:InvSiteLocRef_ListID"
                        End If
                        If buildRecord.InvSiteLocRef_FullName <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_FullName",buildRecord.InvSiteLocRef_FullName))
                            sql2 &= ",InvSiteLocRef_FullName"
                            sql3 &= ",:InvSiteLocRef_FullName"
                        End If
                        If buildRecord.SerialNumber <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("SerialNumber",buildRecord.SerialNumber))
                            sql2 &= ",SerialNumber"
                            sql3 &= ",:SerialNumber"
                        End If
                        If buildRecord.LotNumber <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("LotNumber",buildRecord.LotNumber))
                            sql2 &= ",LotNumber"
                            sql3 &= ",:LotNumber"
                        End If
                        If buildRecord.TxnDate <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate",Convert.ToDateTime(buildRecord.TxnDate)))
                            sql2 &= ",TxnDate"
                            sql3 &= ",:TxnDate"
                        End If
                        If buildRecord.RefNumber <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber",buildRecord.RefNumber))
                            sql2 &= ",RefNumber"
                            sql3 &= ",:RefNumber"
                        End If
                        If buildRecord.Memo <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("Memo",buildRecord.Memo))
                            sql2 &= ",Memo"
                            sql3 &= ",:Memo"
                        End If
                        If buildRecord.IsPending <> "" Then
                            ' The IsPending text is sent unconverted.
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("IsPending",buildRecord.IsPending))
                            sql2 &= ",IsPending"
                            sql3 &= ",:IsPending"
                        End If
                        If buildRecord.QuantityToBuild <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("QuantityToBuild",Convert.ToDecimal(buildRecord.QuantityToBuild, Globalization.CultureInfo.InvariantCulture)))
                            sql2 &= ",QuantityToBuild"
                            sql3 &= ",:QuantityToBuild"
                        End If
                        If buildRecord.QuantityCanBuild <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("QuantityCanBuild",Convert.ToDecimal(buildRecord.QuantityCanBuild, Globalization.CultureInfo.InvariantCulture)))
                            sql2 &= ",QuantityCanBuild"
                            sql3 &= ",:QuantityCanBuild"
                        End If
                        If buildRecord.QuantityOnHand <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("QuantityOnHand",Convert.ToDecimal(buildRecord.QuantityOnHand, Globalization.CultureInfo.InvariantCulture)))
                            sql2 &= ",QuantityOnHand"
                            sql3 &= ",:QuantityOnHand"
                        End If
                        If buildRecord.QuantityOnSalesOrder <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("QuantityOnSalesOrder",Convert.ToDecimal(buildRecord.QuantityOnSalesOrder, Globalization.CultureInfo.InvariantCulture)))
                            sql2 &= ",QuantityOnSalesOrder"
                            sql3 &= ",:QuantityOnSalesOrder"
                        End If
                        If buildRecord.ExternalGUID <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID",buildRecord.ExternalGUID))
                            sql2 &= ",ExternalGUID"
                            sql3 &= ",:ExternalGUID"
                        End If
                        If buildRecord.UserData <> "" Then
                            .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("UserData",buildRecord.UserData))
                            sql2 &= ",UserData"
                            sql3 &= ",:UserData"
                        End If
                        ' Example with only TxnID and Memo set: "INSERT INTO buildassembly (
                        ' TxnID,Memo ) VALUES ( :TxnID,:Memo )".
                        sql1 &= sql2 & " ) VALUES ( " & sql3 & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sql1
                    End With
                    commandOracle.ExecuteNonQuery()

                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                ' The failing SQL text is logged together with the TxnID.
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & buildRecord.TxnID & ". " & sql1 & " " & ex.Message, gMyName, False)

                NewError(TableNameQB, "Populating Oracle  db", ex.Message, buildRecord.TxnID, Nothing)
            End Try

        Next

        'componentItemLineRetList


        If gSupportSubTablesPopulate = True Then

            For Each buildRecord In _buildAssemblyList
                If buildRecord.componentItemLineRetList.Count > 0 Then
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    ' The existing lines for this TxnID are deleted before the current set is
                    ' inserted.
                    DeleteChildRecordFromDB("componentitemlineret", buildRecord.TxnID)

                    RaiseEvent StatusEvent("Sending to database: ComponentItemLineRet")
                    Dim ctr2 As Long = 0
                    Dim total As Long = buildRecord.componentItemLineRetList.Count
                    For Each lineRet In buildRecord.componentItemLineRetList
                        Try

                            ctr2 = ctr2 + 1
                            RaiseEvent RecordEvent(ctr2, total)

                            sql2 = ""
                            sql3 = ""
                            sql1 = "INSERT INTO componentitemlineret ( "
                            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand

                            With commandOracle
                                .Parameters.Clear()
                                If lineRet.ItemRef_ListID <> "" Then
                                    ' ItemRef_ListID opens the column list without a comma.
                                    .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("ItemRef_ListID",lineRet.ItemRef_ListID))
                                    sql2 &= "ItemRef_ListID"
                                    sql3 &= ":ItemRef_ListID"
                                End If
                                If lineRet.ItemRef_FullName <> "" Then
                                    .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("ItemRef_FullName",lineRet.ItemRef_FullName))
                                    sql2 &= ",ItemRef_FullName"
                                    sql3 &= ",:ItemRef_FullName"
                                End If
                                If lineRet.InvSiteRef_ListID <> "" Then
                                    .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteRef_ListID",lineRet.InvSiteRef_ListID))
                                    sql2 &= ",InvSiteRef_ListID"
                                    sql3 &= ",:InvSiteRef_ListID"
                                End If
                                If lineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteRef_FullName",lineRet.InvSiteRef_FullName))
                                    sql2 &= ",InvSiteRef_FullName"
                                    sql3 &= ",:InvSiteRef_FullName"
                                End If
                                If lineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_ListID",lineRet.InvSiteLocRef_ListID))
                                    sql2 &= ",InvSiteLocRef_ListID"
                                    sql3 &= ",:InvSiteLocRef_ListID"
                                End If
                                If lineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("InvSiteLocRef_FullName",lineRet.InvSiteLocRef_FullName))
                                    sql2 &= ",InvSiteLocRef_FullName"
                                    sql3 &= ",:InvSiteLocRef_FullName"
                                End If
                                If lineRet.Desc <> "" Then
                                    ' In the Oracle schema the line description column is
                                    ' Description, not Desc.
                                    .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("Description",lineRet.Desc))
                                    sql2 &= ",Description"
                                    sql3 &= ",:Description"
                                End If
                                If lineRet.QuantityOnHand <> "" Then
                                    .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("QuantityOnHand",Convert.ToDecimal(lineRet.QuantityOnHand, Globalization.CultureInfo.InvariantCulture)))
                                    sql2 &= ",QuantityOnHand"
                                    sql3 &= ",:QuantityOnHand"
                                End If
                                If lineRet.QuantityNeeded <> "" Then
                                    .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("QuantityNeeded",Convert.ToDecimal(lineRet.QuantityNeeded, Globalization.CultureInfo.InvariantCulture)))
                                    sql2 &= ",QuantityNeeded"
                                    sql3 &= ",:QuantityNeeded"
                                End If
                                If lineRet.SerialNumber <> "" Then
                                    .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("SerialNumber",lineRet.SerialNumber))
                                    sql2 &= ",SerialNumber"
                                    sql3 &= ",:SerialNumber"
                                End If
                                If lineRet.LotNumber <> "" Then
                                    .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("LotNumber",lineRet.LotNumber))
                                    sql2 &= ",LotNumber"
                                    sql3 &= ",:LotNumber"
                                End If
                                If lineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY",lineRet.PARENT_IDKEY))
                                    sql2 &= ",PARENT_IDKEY"
                                    sql3 &= ",:PARENT_IDKEY"
                                End If
                                If CStr(lineRet.SeqNum) <> "" Then
                                    ' SeqNum is passed as set during parsing, without the
                                    ' Int32.Parse used by the other providers.
                                    .Parameters.Add(new Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum",lineRet.SeqNum))
                                    sql2 &= ",SeqNum"
                                    sql3 &= ",:SeqNum"
                                End If
                                ' The line INSERT text is complete here, and its parameters were
                                ' added in the same order as its placeholders.
                                sql1 &= sql2 & " ) VALUES ( " & sql3 & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sql1
                            End With
                            commandOracle.ExecuteNonQuery()
                        Catch ex As Exception
                            If commandOracle IsNot Nothing Then commandOracle.Dispose()
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & buildRecord.TxnID & ". " & sql1 & " " & ex.Message, gMyName, False)
                            ' Line errors are filed under ComponentItemLineRet with the parent's
                            ' TxnID.
                            NewError("ComponentItemLineRet", "Populating Oracle  db", ex.Message, buildRecord.TxnID, Nothing)
                        End Try
                    Next
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Parses _Response, or gResponse when _Response is empty, and appends one BuildAssembly per
    ''' BuildAssemblyRet to _buildAssemblyList. The list is appended to, never cleared. The flags
    ''' choose between the AddRs, ModRs and QueryRs wrappers.
    ''' </summary>
    Private Sub WalkBuildAssemblyQueryRs(ByVal _buildAssemblyList As List(Of BuildAssembly), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        ' Declared outside the Try and assigned in every branch of the If below.
        Dim nodeList As XmlNodeList
        Try
            ' A cancel before parsing leaves the caller's list unchanged.
            If gCancel Then Exit Sub
            Dim xmlDoc As New XmlDocument
            ' An explicit response is used when given; an empty one falls back to gResponse, which
            ' is what Populate, PopulateBlock and RefreshFromQB rely on.
            If _Response <> "" Then
                ' LoadXml throws on text that is not well-formed XML; the Catch then logs it and
                ' the list stays as it was.
                xmlDoc.LoadXml(_Response)
            Else
                xmlDoc.LoadXml(gResponse)
            End If
            ' _AddRs takes precedence if both flags are set.
            If _AddRs = True Then
                ' AddRecords passes _AddRs; ModRecords passes _ModRs, both for the refresh and for
                ' the 3200 retry.
                nodeList = xmlDoc.GetElementsByTagName("BuildAssemblyAddRs")
            ElseIf _ModRs = True Then
                nodeList = xmlDoc.GetElementsByTagName("BuildAssemblyModRs")
            Else
                nodeList = xmlDoc.GetElementsByTagName("BuildAssemblyQueryRs")
            End If

            ' With no matching Rs element, nothing is parsed and no error is logged, so the caller
            ' sees an unchanged list.
            If nodeList.Count > 0 Then
                ' gResponseNode is set as a side effect, and only to the first matching Rs
                ' element.
                gResponseNode = nodeList.Item(0)

                ' gStatusCode comes from the most recent attribute read, not from this document. A
                ' negative code adds nothing, and an empty or non-numeric code throws and is
                ' logged below.
                If Convert.ToInt32(gStatusCode) < 0 Then Exit Sub

                ' An XPath that starts with "//" searches the whole document from the root, not
                ' just gResponseNode. Every BuildAssemblyRet in the response is therefore parsed,
                ' even those outside the first Rs element.
                Dim xList As XmlNodeList = gResponseNode.SelectNodes("//BuildAssemblyRet")
                Dim xNode As XmlNode
                Dim i As Integer
                ' Example: a reply with 3 BuildAssemblyRet elements calls WalkBuildAssemblyRet
                ' three times and appends up to 3 records.
                For i = 0 To xList.Count - 1
                    ' A cancel partway through leaves the list holding only the records parsed so
                    ' far.
                    If gCancel Then Exit Sub
                    xNode = xList.Item(i)
                    WalkBuildAssemblyRet(xNode, _buildAssemblyList)
                Next
            End If
        Catch ex As Exception
            ' Reached when the XML fails to load or the status code cannot be converted; records
            ' appended before the failure stay in the list.
            glog.LogEntry(gError, "Error Parsing BuildAssembly Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkItemServiceQueryRs", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one BuildAssembly from a BuildAssemblyRet node. Elements that are absent leave their
    ''' properties unset, and the populate routines then leave those columns out.
    ''' </summary>
    Private Sub WalkBuildAssemblyRet(BuildAssemblyRet As XmlNode, _buildAssemblyList As List(Of BuildAssembly))
        'Get value of each fields
        Try
            If gCancel Then Exit Sub

            ' A Nothing node adds no record.
            If BuildAssemblyRet Is Nothing Then Exit Sub

            ' A new object per node, so records never share fields or line lists.
            Dim objBuildAssembly As New BuildAssembly
            With objBuildAssembly
                ' TxnID must be read before the component lines, because each line copies it into
                ' PARENT_IDKEY.
                If BuildAssemblyRet.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = BuildAssemblyRet.SelectSingleNode("./TxnID").InnerText
                ' Each field is looked up twice, once to test and once to read. An element with no
                ' text gives "", which the populate routines treat the same as an absent field.
                If BuildAssemblyRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = BuildAssemblyRet.SelectSingleNode("./TimeCreated").InnerText
                If BuildAssemblyRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = BuildAssemblyRet.SelectSingleNode("./TimeModified").InnerText
                If BuildAssemblyRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = BuildAssemblyRet.SelectSingleNode("./EditSequence").InnerText
                ' TxnNumber is kept as text here; the populate routines parse it later.
                If BuildAssemblyRet.SelectSingleNode("./TxnNumber") IsNot Nothing Then .TxnNumber = BuildAssemblyRet.SelectSingleNode("./TxnNumber").InnerText
                ' ListID and FullName are read only when their enclosing Ref element exists.
                If BuildAssemblyRet.SelectSingleNode("./ItemInventoryAssemblyRef") IsNot Nothing Then
                    If BuildAssemblyRet.SelectSingleNode("./ItemInventoryAssemblyRef/ListID") IsNot Nothing Then .ItemInvAssemblyRef_ListID = BuildAssemblyRet.SelectSingleNode("./ItemInventoryAssemblyRef/ListID").InnerText
                    If BuildAssemblyRet.SelectSingleNode("./ItemInventoryAssemblyRef/FullName") IsNot Nothing Then .ItemInvAssemblyRef_FullName = BuildAssemblyRet.SelectSingleNode("./ItemInventoryAssemblyRef/FullName").InnerText
                End If
                If BuildAssemblyRet.SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                    If BuildAssemblyRet.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then .InvSiteRef_ListID = BuildAssemblyRet.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                    If BuildAssemblyRet.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then .InvSiteRef_FullName = BuildAssemblyRet.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                End If
                If BuildAssemblyRet.SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                    If BuildAssemblyRet.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then .InvSiteLocRef_ListID = BuildAssemblyRet.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                    If BuildAssemblyRet.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then .InvSiteLocRef_FullName = BuildAssemblyRet.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                End If
                If BuildAssemblyRet.SelectSingleNode("./SerialNumber") IsNot Nothing Then .SerialNumber = BuildAssemblyRet.SelectSingleNode("./SerialNumber").InnerText
                If BuildAssemblyRet.SelectSingleNode("./LotNumber") IsNot Nothing Then .LotNumber = BuildAssemblyRet.SelectSingleNode("./LotNumber").InnerText
                If BuildAssemblyRet.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = BuildAssemblyRet.SelectSingleNode("./TxnDate").InnerText
                If BuildAssemblyRet.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = BuildAssemblyRet.SelectSingleNode("./RefNumber").InnerText
                ' Memo is kept in one property for every database; the column name is chosen by
                ' the populate routine.
                If BuildAssemblyRet.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = BuildAssemblyRet.SelectSingleNode("./Memo").InnerText
                ' IsPending is kept as text and converted only when it is written.
                If BuildAssemblyRet.SelectSingleNode("./IsPending") IsNot Nothing Then .IsPending = BuildAssemblyRet.SelectSingleNode("./IsPending").InnerText
                If BuildAssemblyRet.SelectSingleNode("./QuantityToBuild") IsNot Nothing Then .QuantityToBuild = BuildAssemblyRet.SelectSingleNode("./QuantityToBuild").InnerText
                If BuildAssemblyRet.SelectSingleNode("./QuantityCanBuild") IsNot Nothing Then .QuantityCanBuild = BuildAssemblyRet.SelectSingleNode("./QuantityCanBuild").InnerText
                If BuildAssemblyRet.SelectSingleNode("./QuantityOnHand") IsNot Nothing Then .QuantityOnHand = BuildAssemblyRet.SelectSingleNode("./QuantityOnHand").InnerText
                If BuildAssemblyRet.SelectSingleNode("./QuantityOnSalesOrder") IsNot Nothing Then .QuantityOnSalesOrder = BuildAssemblyRet.SelectSingleNode("./QuantityOnSalesOrder").InnerText
                If BuildAssemblyRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = BuildAssemblyRet.SelectSingleNode("./ExternalGUID").InnerText
                ' Only direct ComponentItemLineRet children are read, in document order.
                Dim xList As XmlNodeList = BuildAssemblyRet.SelectNodes("./ComponentItemLineRet")
                ' SelectNodes returns an empty list when no line matches, so a record without
                ' lines gets an empty line list.
                If xList IsNot Nothing Then
                    Dim i As Integer = 0
                    ' This first instance is replaced at the top of each pass.
                    Dim lineRet As New ComponentItemLineRet
                    Dim xNode As XmlNode
                    For i = 0 To xList.Count - 1
                        ' A new line object per element, so each list entry is distinct.
                        lineRet = New ComponentItemLineRet
                        xNode = xList.Item(i)
                        With lineRet
                            If xNode.SelectSingleNode("./ItemRef") IsNot Nothing Then
                                If xNode.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then .ItemRef_ListID = xNode.SelectSingleNode("./ItemRef/ListID").InnerText
                                If xNode.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then .ItemRef_FullName = xNode.SelectSingleNode("./ItemRef/FullName").InnerText
                            End If
                            If xNode.SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                                If xNode.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then .InvSiteRef_ListID = xNode.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                If xNode.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then .InvSiteRef_FullName = xNode.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                            End If
                            If xNode.SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                                If xNode.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then .InvSiteLocRef_ListID = xNode.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                If xNode.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then .InvSiteLocRef_FullName = xNode.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                            End If
                            ' Desc is read from the Desc element; the MySQL and Oracle routines
                            ' write it to a Description column.
                            If xNode.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = xNode.SelectSingleNode("./Desc").InnerText
                            If xNode.SelectSingleNode("./QuantityOnHand") IsNot Nothing Then .QuantityOnHand = xNode.SelectSingleNode("./QuantityOnHand").InnerText
                            If xNode.SelectSingleNode("./QuantityNeeded") IsNot Nothing Then .QuantityNeeded = xNode.SelectSingleNode("./QuantityNeeded").InnerText
                            If xNode.SelectSingleNode("./SerialNumber") IsNot Nothing Then .SerialNumber = xNode.SelectSingleNode("./SerialNumber").InnerText
                            If xNode.SelectSingleNode("./LotNumber") IsNot Nothing Then .LotNumber = xNode.SelectSingleNode("./LotNumber").InnerText
                        End With
                        ' Lines with no parent TxnID get an empty PARENT_IDKEY, which the populate
                        ' routines then leave out.
                        lineRet.PARENT_IDKEY = objBuildAssembly.TxnID
                        ' SeqNum is 1-based by position: the third line in the XML gets 3.
                        lineRet.SeqNum = i + 1
                        ' Lines are added in XML order, which matches their SeqNum.
                        objBuildAssembly.componentItemLineRetList.Add(lineRet)
                    Next
                End If
            End With
            ' The record is appended only after all of its lines have been parsed. An exception
            ' earlier drops the whole record.
            _buildAssemblyList.Add(objBuildAssembly)
        Catch ex As Exception
            ' A failure drops only this record. WalkBuildAssemblyQueryRs goes on to the next
            ' BuildAssemblyRet.
            glog.LogEntry(gError, ex.Message, gAppName, False)
            ' The record's error is filed under TableNameQB; its TxnID is not passed.
            NewError(TableNameQB, "WalkItemServiceRet", ex.Message, "", Nothing)
        End Try
    End Sub

End Class
