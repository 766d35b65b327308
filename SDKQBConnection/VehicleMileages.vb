' Copies QuickBooks vehicle mileage transactions into a relational database and sends
' database-side additions and deletions back to QuickBooks. Populate fetches every record, either
' in one request or in blocks through an iterator. PopulateBlock reads the blocks in sequence,
' while PopulateBlockMultiThreat has a worker thread fill a queue that the main thread drains.
' RefreshFromQB first removes rows that QuickBooks reports as deleted, then writes the changed
' records. Every reply is parsed by WalkVehicleMileageQueryRs into a list of VehicleMileage
' objects, and SendResponseToDatabase passes each list to the writer for the configured engine,
' which updates the row found by TxnID or inserts a new one. UpdateQB goes the other way, and all
' of these methods share state through globals such as gResponse, gStatusCode, gRetCount,
' gtotalRecord, gRecordSent and gCancel, read right after the calls that precede them.
Imports System.Xml
Imports System.Data.OleDb
Imports Enumerations
Imports MySql.Data.MySqlClient
Imports System.Data.SqlClient
Imports Oracle.ManagedDataAccess.Client
Imports System.Threading

''' <summary>
''' Each public entry point (Populate, RefreshFromQB, UpdateQB) catches and logs its own errors
''' through glog and NewError instead of throwing, so callers learn of a failure only from the
''' Boolean result and from the events below.
''' </summary>
Public Class VehicleMileages

#Region "Public Declarations"

    ''' <summary>
    ''' Carries a readable phase text. It is raised many times per run, including once for every
    ''' record inside the database writers, so a handler runs as often as records are written.
    ''' </summary>
    Public Event StatusEvent(ByVal _Status As String)
    ''' <summary>
    ''' Progress pair whose meaning depends on the phase that raised it. The database writers pass
    ''' gRecordSent and gtotalRecord, DeleteRecords passes gRecordDeleted and gRecordDeleteCount,
    ''' and AddRecords passes gRecordAdded and gRecordAddCount.
    ''' </summary>
    Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Raised when gCancel is seen at a checkpoint and when no database connection can be opened.
    ''' Some cancel exits, such as the check right after a write batch, return False without raising
    ''' it.
    ''' </summary>
    Public Event CancelEvent()

    ''' <summary>
    ''' Name used for QuickBooks requests, trace saves and NewError records.
    ''' </summary>
    Public Const TableNameQB As String = "VehicleMileage"
    ''' <summary>
    ''' Name passed to the database helpers. The SQL text in the four writers spells vehiclemileage
    ''' out literally instead of using this constant, so renaming the table means changing both.
    ''' </summary>
    Public Const TableNameDB As String = "vehiclemileage"

    ''' <summary>
    ''' The request helpers in this class are passed qbTableName.VehicleMileages directly rather
    ''' than this constant, so the two must name the same enum member.
    ''' </summary>
    Public Const EnumTableName As Enumerations.qbTableName = qbTableName.VehicleMileages

    ''' <summary>
    ''' Public capability flags that nothing in this class reads. They agree with UpdateQB, which
    ''' acts only on rows whose Operation is add or delete and never sends a modify.
    ''' </summary>
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True

    ''' <summary>
    ''' Scratch list for the block being parsed or written. It is replaced at the start of every
    ''' populate and refresh, once per block in the block loops, and in AddRecords, where it holds
    ''' the record parsed from an AddRs reply. Because it is public, outside code can see only the
    ''' last such block.
    ''' </summary>
    Public vehicleMileageList As List(Of VehicleMileage) = New List(Of VehicleMileage)
    ''' <summary>
    ''' Filled by UpdateQB in reader order: rows from the add query first, then rows from the delete
    ''' query. Each row's Operation value then decides what is sent.
    ''' </summary>
    Public vehicleMileageListToUpd As List(Of VehicleMileage) = New List(Of VehicleMileage)

    ''' <summary>
    ''' Running count of QuickBooks records received in the block modes, compared with gtotalRecord
    ''' to decide whether another block is needed. In the threaded mode the worker writes it and the
    ''' main thread reads it in its end test.
    ''' </summary>
    Private mRecordCount As Integer = 0
    ' Set while RefreshFromQB writes rows, so the TxnID lookup runs whatever gAppendData holds.
    Private mRefreshing As Boolean = False

#End Region

#Region "Private Declarations"

    ''' <summary>
    ''' Raw XML replies inside the worker. Each reply is enqueued, peeked for tracing and dequeued
    ''' for parsing in the same pass, so it holds at most one string at a time, and only the worker
    ''' thread touches it.
    ''' </summary>
    Private mResponseQueue As Queue(Of String) = New Queue(Of String)
    ''' <summary>
    ''' Hand-off between the worker, which enqueues one parsed list per QuickBooks block, and
    ''' PopulateBlockMultiThreat, which dequeues and writes them. Enqueue and Dequeue run under
    ''' SyncLock on this object, while Count is read without the lock for polling and throttling.
    ''' </summary>
    Private mVehicleMileageParsedQueue As Queue(Of List(Of VehicleMileage)) = New Queue(Of List(Of VehicleMileage))

#End Region

#Region "Public Functions and Subs"

    ''' <summary>
    ''' Full load of the table. It asks QuickBooks for the record count first and hands off to a
    ''' block reader when the count exceeds gTask.AmountRecordsPerQuery. Otherwise it fetches
    ''' everything in one request, optionally empties the table, and writes the records. It returns
    ''' True only when the write reaches AppendEndQuery.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating VehicleMileage Table.", gMyName)
            RaiseEvent StatusEvent("Populating VehicleMileage Table.")

            ' Counters are reset because the writers add one to gRecordSent per record and report
            ' it against gtotalRecord.
            gRecordSent = 0
            ' A fresh list, so records from an earlier run are not written again.
            vehicleMileageList = New List(Of VehicleMileage)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            ' First cancel checkpoint, reached before any QuickBooks request is sent.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            '-----------------------------------------------
            'Populate using blocks if the record count is greater than the max setting on the configg.xml
            GetRecordCount(TableNameQB, qbTableName.VehicleMileages)
            'If no records exist on QB then let's get out
            If gRetCount <> "0" Then

                ' gRetCount is a string. With AmountRecordsPerQuery at 500, a count of "1200" sets
                ' gtotalRecord to 1200 and goes to a block reader. A count of "300", or text that
                ' fails to parse (gtotalRecord then becomes 0), falls through to the
                ' single-request path below.
                If Int32.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        ' gPopulateMultiThreading chooses between the threaded and the sequential
                        ' block reader, and its result is returned unchanged as the result of
                        ' Populate.
                        If gPopulateMultiThreading Then
                            Return PopulateBlockMultiThreat()
                        Else
                            Return PopulateBlock()
                        End If
                    End If

                End If

                ' Single-request path: the whole table fits within one query.
                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Results are read back from globals: gResponse right after this call, then
                ' gStatusCode and gStatusMessage after GetAttributes.
                SendRequestToQB(TableNameQB, qbTableName.VehicleMileages)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' An empty gResponse means no reply came back. gStatusMessage holds whatever text
                ' the request step left, and it is only logged.
                If gResponse = "" Then
                    glog.LogEntry(gError, "VehicleMileage: " & gStatusMessage, gMyName)
                    Return False
                End If

                ' Fills the status globals that the next test and the message checks further down
                ' depend on.
                GetAttributes(TableNameQB)

                ' Status "0" is the only value that leads to a write. Any other code leaves this
                ' block and falls through to the message checks below.
                If gStatusCode = "0" Then

                    ' Called before parsing, so it receives the raw reply even when the parse
                    ' below fails.
                    TracePopulateSave(TableNameQB)

                    ' No response argument is passed, so the parser reads the global gResponse.
                    WalkVehicleMileageQueryRs(vehicleMileageList)

                    RaiseEvent StatusEvent("Sending records to database")

                    ' Last cancel check before the database is opened and possibly cleared.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' The connection is checked before the table is cleared, so a failed connection leaves it as it was.
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating VehicleMileage Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' In this path AppendStartQuery runs before the table is cleared, whereas both
                    ' block readers call it after clearing. Each successful path pairs it with
                    ' AppendEndQuery.
                    AppendStartQuery(TableNameDB)

                    ' *** If this code gets executed, it deletes ALL records from the database!
                    ' *** Only available if running as administrator!!
                    If (gAppendData = "del") And (gCreateTablesFromScratch) Then
                        ' Recreates the table when building from scratch, otherwise deletes every
                        ' row. Both branches need gAppendData to be "del"; any other value leaves
                        ' the existing rows in place for the writers.
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf (gAppendData = "del") And (Not gCreateTablesFromScratch) Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If


                    ' gtotalRecord is reset from the parsed list, so the RecordEvent totals match
                    ' what is actually written, even if the earlier count differed.
                    gtotalRecord = vehicleMileageList.Count
                    gRecordSent = 0

                    ' Per-record failures are handled inside the writers, so this call returns
                    ' after trying every record unless cancelled.
                    SendResponseToDatabase(vehicleMileageList)

                    ' A cancel during writing returns False and skips AppendEndQuery, but the rows
                    ' already written stay in the table.
                    If gCancel Then
                        Return False
                    End If
                    ' Closes the append that AppendStartQuery opened for this table.
                    AppendEndQuery(TableNameDB)

                    Return True

                End If

            End If

            ' Reached when the count was "0" or when the reply status was not "0". The text is
            ' compared exactly, and only this message is logged as a warning; any other message is
            ' logged as an error below.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "VehicleMileage is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                Return False
            End If

            ' *** Log the status message
            glog.LogEntry(gError, "Error Populating  VehicleMileage   Table. " & gStatusMessage, gMyName)
            Return False

        Catch ex As Exception
            ' Exceptions are logged and recorded, never rethrown. AppendEndQuery is not reached on
            ' this path.
            glog.LogEntry(gError, "Error Populating VehicleMileage  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating ", ex.Message, "")
            Return False
        End Try
    End Function

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Threaded block load. GetRecordsFromQb runs on a worker thread and parses QuickBooks blocks
    ''' into mVehicleMileageParsedQueue, while this method opens the database, clears the table if
    ''' asked, and writes each dequeued block. tRecordFetch counts down the expected records by the
    ''' block size, so for 1200 records at 500 per query it goes 1200, 700, 200, -300 and the loop
    ''' stops after three blocks.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        Dim temp = ""
        ' Taken from the count that Populate obtained. The worker later recomputes gtotalRecord
        ' from its first reply, but this countdown keeps the earlier figure.
        Dim tRecordFetch As Integer = gtotalRecord
        Dim myThread As Thread = Nothing
        Try
            ' Fresh queues and counters for each run, so nothing left over from an earlier or
            ' aborted run gets written.
            mResponseQueue = New Queue(Of String)
            mVehicleMileageParsedQueue = New Queue(Of List(Of VehicleMileage))
            mRecordCount = 0
            vehicleMileageList = New List(Of VehicleMileage)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The worker starts before the database connection is opened, so QuickBooks reading
            ' overlaps the connection setup.
            myThread = New Thread(AddressOf GetRecordsFromQb)
            myThread.Start()

            ' try to open database connection
            If Not OpenDatabaseConnection() Then
                ' The worker is aborted so it stops fetching blocks that would never be written.
                myThread.Abort()
                glog.LogEntry(gError, "Error Populating VehicleMileage Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is cleared only once the worker has parsed its first block.
            If Not FirstBlockParsed(myThread, Function() mVehicleMileageParsedQueue.Count, TableNameQB) Then
                ' CancelEvent is raised only when the False result came with gCancel set. Any
                ' other False result returns quietly and leaves the table untouched.
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If
            ' make decision to create new table
            If (gAppendData = "del") And (gCreateTablesFromScratch) Then
                ' Same choice as in Populate: recreate the table when building from scratch,
                ' otherwise delete all rows, and in both cases only when gAppendData is "del".
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf (gAppendData = "del") And (Not gCreateTablesFromScratch) Then
                DeleteRecordFromDB(TableNameDB, True)
            End If


            ' Started after the clear, the reverse of the single-request order in Populate.
            AppendStartQuery(TableNameDB)

            'keep processing until we have got every record
            Do

                'did we cancel the task?
                If gCancel Then
                    ' Aborting stops the worker. Its handler recognises the abort message and
                    ' returns without recording an error.
                    myThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' In a Do...Loop While, Continue Do jumps to the While test. tRecordFetch is
                ' unchanged, so this polls with a short pause until the worker enqueues a block or
                ' gCancel is set. Once the worker has ended with nothing left to write, the loop
                ' ends; a worker that failed before reading every record ends the load without the
                ' end query.
                If mVehicleMileageParsedQueue.Count = 0 Then
                    If Not myThread.IsAlive AndAlso mVehicleMileageParsedQueue.Count = 0 Then
                        If mRecordCount >= gtotalRecord Then Exit Do
                        glog.LogEntry(gError, "Populate Block MultiThreat VehicleMileage  Table. Worker stopped before all records were read.", gMyName)
                        Return False
                    End If
                    Thread.Sleep(10)
                    Continue Do
                End If

                RaiseEvent StatusEvent("Sending records to database")
                ' wan cancel the task abort the background process and exit the processes
                If gCancel Then
                    ' Second cancel checkpoint, placed after the status event and before the
                    ' dequeue, so a cancelled run never writes the next block.
                    myThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The countdown moves by the configured block size, not by the number of records
                ' actually in the dequeued list.
                tRecordFetch = tRecordFetch - gTask.AmountRecordsPerQuery
                ' Locked on the same object that the worker locks when enqueueing.
                SyncLock mVehicleMileageParsedQueue
                    vehicleMileageList = mVehicleMileageParsedQueue.Dequeue()
                End SyncLock
                ' send to database
                SendResponseToDatabase(vehicleMileageList)
                ' Cleared after the write so the field no longer refers to the block just sent.
                vehicleMileageList = New List(Of VehicleMileage)

            Loop While tRecordFetch > 0

            ' A cancel seen inside the writers ends here without AppendEndQuery.
            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)
            ' Reached only after the countdown ran out or the worker finished with every record
            ' counted.
            Return True
        Catch ex As Exception
            ' Any unexpected error stops the worker, so it does not keep reading QuickBooks after
            ' this method has given up.
            If myThread IsNot Nothing Then
                myThread.Abort()
            End If
            glog.LogEntry(gError, "Populate Block MultiThreat VehicleMileage  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "")
            ' The trace is saved on the error path as well, after the error has been recorded.
            TraceErrorSave(TableNameQB)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Worker body for PopulateBlockMultiThreat. The first request (True) opens a QuickBooks
    ''' iterator, and each later one passes gIteratorID to continue it. After every reply it parses
    ''' the XML into a new list and enqueues that list. It sets gtotalRecord and mRecordCount from
    ''' the first reply and keeps requesting while mRecordCount is below gtotalRecord.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim mVehicleMileagelist = New List(Of VehicleMileage)

        Try
            GetRecordAndDataStart(TableNameQB, qbTableName.VehicleMileages, True)
            ' An empty first reply ends the worker without enqueuing anything, so the main thread
            ' finds a stopped worker and an empty queue.
            If gResponse = "" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb VehicleMileage  Table. " & gStatusMessage, gMyName)
                Return
            End If
            mResponseQueue.Enqueue(gResponse)
            ' Example: a first block of 500 with 700 remaining sets gtotalRecord to 1200 and
            ' mRecordCount to 500. Two more requests follow if they return 500 and 200.
            ' Integer.Parse throws on an empty or non-numeric count, and the handler below logs
            ' that.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)

            ' The queued reply is traced before it is removed for parsing.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek())
            ' The reply is passed in explicitly, so this parse does not depend on gResponse
            ' keeping its value.
            WalkVehicleMileageQueryRs(mVehicleMileagelist, mResponseQueue.Dequeue())
            SyncLock mVehicleMileageParsedQueue
                mVehicleMileageParsedQueue.Enqueue(mVehicleMileagelist)
            End SyncLock

            ' A new list is needed because the enqueued one now belongs to the consumer. Reusing
            ' it would add the next block's records into a block still waiting to be written.
            mVehicleMileagelist = New List(Of VehicleMileage)
            ' raise event that we have finished querying qb
            RaiseEvent StatusEvent("QuickBooks Queried")

            'did we cancel the task?
            If gCancel Then
                ' A cancel after the first block stops the worker; the main thread sees gCancel
                ' and raises CancelEvent.
                Return
            End If

            ' Runs until the summed block sizes reach the total that QuickBooks reported in the
            ' first reply.
            While (mRecordCount < gtotalRecord)

                'did we cancel the task?
                If gCancel Then
                    ' Checked once per block, so a cancel takes effect before the next QuickBooks
                    ' request.
                    Return
                End If

                ' pause while loop if more than 10 parsed blocks in queue
                While mVehicleMileageParsedQueue.Count > gTask.NumberQBQueryWait
                    ' The limit comes from gTask.NumberQBQueryWait. The thread waits here in
                    ' 100 ms steps until the count drops to that limit.
                    Thread.Sleep(100)
                End While

                ' get the next block from query
                GetRecordAndDataStart(TableNameQB, qbTableName.VehicleMileages, False, gIteratorID)
                ' Same handling as the first block: queue, trace, parse and hand off.
                mResponseQueue.Enqueue(gResponse)

                ' A fresh list for this block, for the same reason as after the first block.
                mVehicleMileagelist = New List(Of VehicleMileage)
                '' save response to file if check bos is check
                TracePopulateSave(TableNameQB, mResponseQueue.Peek())
                WalkVehicleMileageQueryRs(mVehicleMileagelist, mResponseQueue.Dequeue())
                SyncLock mVehicleMileageParsedQueue
                    mVehicleMileageParsedQueue.Enqueue(mVehicleMileagelist)
                End SyncLock
                ' The count rises only after the block is enqueued, so the consumer may write a
                ' block before its records are counted. The consumer's end test runs only once
                ' this thread has finished.
                mRecordCount += Integer.Parse(gRetCount)
            End While
        Catch ex As Exception
            ' An abort from the main thread, or any failure while gCancel is set, ends the worker
            ' without an error record. Other exceptions are logged and recorded, and the main
            ' thread then sees a stopped worker.
            If (ex.Message.Contains("Thread was being aborted")) Or (gCancel) Then
                Return
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb VehicleMileage  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Sequential block load used when threading is off: request a block, parse it, write it, and
    ''' repeat with the iterator until mRecordCount reaches gtotalRecord. Unlike the threaded
    ''' reader, QuickBooks sits idle while each block is written.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Try
            'Populate using blocks if the record count is greater than the max setting on the configg.xml
            gRecordSent = 0
            ' mRecordCount starts again at zero because the threaded reader uses it too.
            mRecordCount = 0
            vehicleMileageList = New List(Of VehicleMileage)

            RaiseEvent StatusEvent("Querying QuickBooks")

            ' Cancel before the first QuickBooks request of the block sequence.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' *** Get the new or updated records from QuickBooks.
            GetRecordAndDataStart(TableNameQB, qbTableName.VehicleMileages, True)

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' A False result from the first-reply check ends the load before the database is
            ' touched.
            If Not FirstReplyIsGood(TableNameQB) Then Return False

            ' Parses the first block from gResponse, which still holds the first reply.
            WalkVehicleMileageQueryRs(vehicleMileageList)

            RaiseEvent StatusEvent("Sending records to database")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The connection is checked before the table is cleared, so a failed connection leaves it as it was.
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating VehicleMileage Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' *** If this code gets executed, it deletes ALL records from the database!
            ' *** Only available if running as administrator!!
            If (gAppendData = "del") And (gCreateTablesFromScratch) Then
                ' The table is cleared only after the first block has arrived with status 0.
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)

            ElseIf (gAppendData = "del") And (Not gCreateTablesFromScratch) Then
                DeleteRecordFromDB(TableNameDB, True)
            End If


            ' *** Start appending records to a temp file for import
            AppendStartQuery(TableNameDB)

            ' The first block is written before the totals are computed, so progress events during
            ' this write use whatever gtotalRecord Populate left.
            SendResponseToDatabase(vehicleMileageList)
            'Get Total record count
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            ' Example: the first reply returns 500 with 700 remaining, so gtotalRecord becomes
            ' 1200 and mRecordCount becomes 500. The loop below then runs until the running sum
            ' reaches 1200.
            mRecordCount += Integer.Parse(gRetCount)

            ' Passes the running count as the trace text for this block.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            ' Each pass requests the next block with gIteratorID. gRetCount is read after each
            ' reply, so the loop ends once the block sizes add up to gtotalRecord.
            While mRecordCount < gtotalRecord

                'qb records
                vehicleMileageList = New List(Of VehicleMileage)
                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' *** Get the new or updated records from QuickBooks.
                GetRecordAndDataStart(TableNameQB, qbTableName.VehicleMileages, False, gIteratorID)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Counted before parsing, so a block that fails to parse still counts toward the
                ' total and the loop moves on.
                mRecordCount += Integer.Parse(gRetCount)

                WalkVehicleMileageQueryRs(vehicleMileageList)

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Written one block at a time, so memory holds only the current block.
                SendResponseToDatabase(vehicleMileageList)
                ' Traces the running count after each block is written.
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            End While

            ' A cancel inside the last write ends without AppendEndQuery, as in the other paths.
            If gCancel Then
                Return False
            End If
            ' *** Log that we are done
            AppendEndQuery(TableNameDB)

            Return True

        Catch ex As Exception
            ' Exceptions leave earlier blocks written and the append unfinished.
            glog.LogEntry(gError, "Error Populating Block VehicleMileage  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating Block ", ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Incremental load. Rows for transactions deleted in QuickBooks are removed first, then the
    ''' changed records are fetched with the refresh request and written with mRefreshing set. That
    ''' flag forces the TxnID lookup, so existing rows are updated instead of duplicated. This
    ''' method never clears the table.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean

        Try
            glog.LogEntry(gInfo, "Refreshing VehicleMileage Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing VehicleMileage Table.")

            ' Counters reset as in Populate; gtotalRecord is set from the parsed list further
            ' down.
            gRecordSent = 0
            vehicleMileageList = New List(Of VehicleMileage)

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

            ' Runs before the changed-record query and whatever its outcome. Its own errors are
            ' caught inside it, so the refresh goes on after a failed deletion pass.
            Call HandlesDeletedTxnFromQB()

            ' Results arrive through gResponse and, after GetAttributes, through gStatusCode and
            ' gStatusMessage.
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.VehicleMileages)

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' An empty reply ends the refresh; any deletions already made stay.
            If gResponse = "" Then
                glog.LogEntry(gError, "VehicleMileage: " & gStatusMessage, gMyName)
                Return False
            End If

            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then

                ' The trace is saved before parsing, as in Populate.
                TraceRefreshSave(TableNameQB)

                WalkVehicleMileageQueryRs(vehicleMileageList)

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The total comes from the parsed list, so progress events match the records
                ' written.
                gtotalRecord = vehicleMileageList.Count
                gRecordSent = 0

                ' SendResponseToDatabase handles its own exceptions, so the flag is cleared again
                ' as soon as the call returns.
                mRefreshing = True
                SendResponseToDatabase(vehicleMileageList)
                mRefreshing = False

                ' A cancel inside the writers returns False even though some records were already
                ' written.
                If gCancel Then
                    Return False
                End If
                Return True

            Else

                ' Both messages mean nothing changed since the last run. They are logged as
                ' information but still return False, so callers cannot tell an empty refresh from
                ' a failure by the result alone.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, "VehicleMileage table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                    Return False
                ElseIf gStatusMessage = "VehicleMileage table. A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, gStatusMessage, gMyName)
                    Return False
                End If

            End If

            ' Any other non-zero status ends here as an error.
            glog.LogEntry(gError, "Error Refreshing VehicleMileage table. " & gStatusMessage, gMyName)
            Return False

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing VehicleMileage table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Removes database rows whose transactions QuickBooks reports as deleted. Every failure is
    ''' caught and logged inside, so RefreshFromQB never receives an exception from here.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        'Handles the record deleted to the database.
        Dim _blnReturnValue As Boolean

        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.VehicleMileages)
            GetAttributesTxnDeleted()

            ' Only a "0" status walks the deleted list. Otherwise nothing is removed and no error
            ' is recorded.
            If gStatusCode = "0" Then

                WalkTxnDeletedRetQueryRs()

                _blnReturnValue = False
                ' Iterates the global gTxnDeletedRetList after the walk. _blnReturnValue is passed
                ' to each delete and read afterward, and the deleted item is logged only when it
                ' comes back True.
                For Each TxnDeleted_item In gTxnDeletedRetList
                    DeleteTxnRecordFromDB(TableNameDB, TxnDeleted_item.TxnID, _blnReturnValue)
                    If _blnReturnValue Then
                        glog.LogEntry(gInfo, TxnDeleted_item.PrintData, "TxnDeleted")
                    End If
                Next

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB VehicleMileage table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Pushes database changes to QuickBooks. Rows from the add query are read first, then rows
    ''' from the delete query, and each is sent in that order through AddRecords or DeleteRecords.
    ''' Per-row failures are logged and skipped, and the method returns True once every row has been
    ''' tried, even if some failed.
    ''' </summary>
    Public Function UpdateQB() As Boolean

        Try

            glog.LogEntry(gInfo, "Updating to QuickBooks. VehicleMileage table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. VehicleMileage table.")

            gRecordSent = 0
            ' Request IDs start at 1 and advance once per row, including delete rows and rows that
            ' throw. Each row therefore keeps a position-based ID: three rows get 1, 2 and 3
            ' whatever their outcome.
            Dim _intRequestID As Integer = 1
            ' Request and response pairs keyed by TxnID are collected for the whole run and reset
            ' here, so they describe this run only.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            Dim _tempVehicleMileage As VehicleMileage
            vehicleMileageListToUpd = New System.Collections.Generic.List(Of VehicleMileage)

            'From the database, it gets all the records flagged as "update" or "add"
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            ' dataReaderObject is a shared field. It is closed after each loop so the delete query
            ' can reuse it.
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    _tempVehicleMileage = New VehicleMileage
                    ' Each row is copied into its own VehicleMileage, so the reader can be closed
                    ' before anything is sent.
                    _tempVehicleMileage.SetDataFromDB(dataReaderObject)
                    vehicleMileageListToUpd.Add(_tempVehicleMileage)
                End While
                dataReaderObject.Close()
            End If

            'From the database, it gets all the records flagged as "delete"
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            ' Delete rows are appended after add rows, so every add is sent before any delete.
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    _tempVehicleMileage = New VehicleMileage
                    _tempVehicleMileage.SetDataFromDB(dataReaderObject)
                    vehicleMileageListToUpd.Add(_tempVehicleMileage)
                End While
                dataReaderObject.Close()
            End If

            ' A cancel here returns before anything has been sent to QuickBooks.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The RecordEvent totals come from the table entry for gCurrentTableNameDB, not from
            ' the number of rows just read.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount

            For Each _tempVehicleMileage In vehicleMileageListToUpd

                Try
                    ' Set per row for error records and, for adds, so that AddRecords can put the
                    ' stored UserData back onto the refreshed row.
                    gIDKEYUpdating = _tempVehicleMileage.TxnID
                    gUserData = _tempVehicleMileage.UserData

                    ' An Operation value other than delete or add is skipped, though it still uses
                    ' up a request ID.
                    If _tempVehicleMileage.Operation = "delete" Then
                        DeleteRecords(_tempVehicleMileage)
                    End If

                    If _tempVehicleMileage.Operation = "add" Then
                        AddRecords(_tempVehicleMileage, _intRequestID)
                    End If

                    _intRequestID += 1

                Catch ex As Exception
                    ' The ID still advances after an exception, keeping later IDs aligned with
                    ' list positions.
                    _intRequestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks VehicleMileage table. TxnID:" & _tempVehicleMileage.TxnID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try

                ' Cancel is checked after each row; rows already sent stay sent.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

            Next

            ' Trace of the collected requests and responses, saved once after the loop.
            TraceUpdateSave(TableNameQB)

            Return True

        Catch ex As Exception
            ' Closes the shared reader if the failure happened while it was open.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks VehicleMileage table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Sends one delete to QuickBooks and records the request and reply. On success the database
    ''' row is removed too when gRefreshDatabase is True. On failure an error is recorded and
    ''' SetOperationFieldTxnID is called on the row, as AddRecords does after a failed add.
    ''' </summary>
    Private Sub DeleteRecords(_tempVehicleMileage As VehicleMileage)

        Try

            RaiseEvent StatusEvent("Deleting records from QuickBooks")

            ' A cancel between rows skips this delete entirely, and nothing is recorded for it.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            'Let's delete this record on QuickBooks
            DeleteTxnRecordFromQB(_tempVehicleMileage.TxnID, TableNameQB)

            ' The pair is recorded whatever the status. The response text has gResponseQBError
            ' appended, so the stored reply also shows the QuickBooks error text when there is
            ' one.
            gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempVehicleMileage.TxnID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempVehicleMileage.TxnID, gResponse & gResponseQBError))

            ' Status "0" counts as success: gRecordDeleted rises by one and is reported against
            ' gRecordDeleteCount.
            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempVehicleMileage.TxnID, gMyName)

                ' gRefreshDatabase decides whether the database is kept in step. When it is False,
                ' the row stays and only a warning is logged, even though QuickBooks has removed
                ' the transaction.
                If gRefreshDatabase = True Then
                    'Let's delete the record from the database.
                    DeleteTxnRecordFromDB(TableNameDB, _tempVehicleMileage.TxnID, False)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempVehicleMileage.TxnID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else
                ' On failure the database row stays, the error is recorded against gIDKEYUpdating,
                ' and the row's TxnID is passed to SetOperationFieldTxnID.
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: VehicleMileage. Record: " & _tempVehicleMileage.TxnID & ". " & gStatusMessage, gMyName)
                SetOperationFieldTxnID(TableNameDB, _tempVehicleMileage.TxnID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")

            End If

        Catch ex As Exception
            ' An exception ends this row only; UpdateQB moves on to the next.
            glog.LogEntry(gError, "Error deleting record from QuickBooks. VehicleMileage table. TxnID:" & _tempVehicleMileage.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' Sends one new mileage entry to QuickBooks. CheckBeforeSend_AddRq returns "" when the row can
    ''' be sent or a message otherwise, and BuildXml_AddRq returns "" once it has written the body
    ''' between header and footer. The request is sent only when both are empty. After a successful
    ''' add with gRefreshDatabase on, the local row is replaced with the one QuickBooks returned.
    ''' </summary>
    Private Sub AddRecords(_tempVehicleMileage As VehicleMileage, _requestID As Integer)

        Dim _result As String

        Try

            RaiseEvent StatusEvent("Adding records to QuickBooks")

            ' A cancel here returns before any XML is built, and nothing is recorded for the row.
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            _result = ""

            'Prepare the xml for insert into QuickBooks.
            _result = _tempVehicleMileage.CheckBeforeSend_AddRq

            ' A non-empty check result skips the send. The else branch records an empty request
            ' with the message as the reply.
            If _result = "" Then

                ' _requestID goes into the header, so each add carries the ID that UpdateQB
                ' assigned to it.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                'Copy the data into the xml.
                If _tempVehicleMileage.BuildXml_AddRq = "" Then
                    ' The footer is written only after the body was built without error.
                    BuildXmlTableFooterAddRq(TableNameQB)

                    'Send request to QuickBooks
                    gResponse = gXmlBuilder.NewSendRequest

                    'Gets the result from the xml response.
                    GetAttributesFromAddRs(TableNameQB)

                    ' gOperationResult prefers the QuickBooks error text and falls back to the
                    ' status severity, so callers see the error message when there is one.
                    If gResponseQBError <> "" Then
                        gOperationResult = gResponseQBError
                    Else
                        gOperationResult = gStatusSeverity
                    End If

                    'For view changes purposes
                    gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempVehicleMileage.TxnID, gXmlBuilder.GetXmlRequest))
                    ' Unlike DeleteRecords, the stored reply here is gResponse alone, without
                    ' gResponseQBError appended.
                    gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempVehicleMileage.TxnID, gResponse))

                    ' Success means any severity other than "Error" together with a non-empty
                    ' reply, so a warning still counts as added.
                    If gStatusSeverity <> "Error" And gResponse <> "" Then

                        ' The added count rises even when the database is not refreshed
                        ' afterwards.
                        gRecordAdded += 1
                        RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                        ' The row stored under the local TxnID is deleted once the AddRs reply has
                        ' been parsed. It is then re-inserted from that reply, which carries the
                        ' TxnID QuickBooks assigned, and the operation flag is set on that new ID.
                        If gRefreshDatabase = True Then
                            ' Reused as a one-record scratch list for the reply.
                            vehicleMileageList = New List(Of VehicleMileage)
                            ' Passing _AddRs as True makes the parser look for VehicleMileageAddRs
                            ' instead of the query tag. The record it yields carries the TxnID
                            ' that QuickBooks assigned.
                            WalkVehicleMileageQueryRs(vehicleMileageList, gResponse, True)
                            ' The mileage entry is in QuickBooks now; when the reply held no record, the
                            ' row kept under the local TxnID is marked so that it is not added again.
                            If vehicleMileageList.Count = 0 Then SetOperationFieldTxnID(TableNameDB, _tempVehicleMileage.TxnID)
                            ' The parser does not read UserData from the reply, so the value saved
                            ' from the database row before sending is copied onto the new record.
                            vehicleMileageList.First.UserData = gUserData
                            'Delete the record from the database.
                            DeleteTxnRecordFromDB(TableNameDB, _tempVehicleMileage.TxnID, False)
                            RaiseEvent StatusEvent("Record deleted on the database...")

                            ' Written through the normal writers, which insert the record or
                            ' update it by TxnID depending on the lookup settings.
                            SendResponseToDatabase(vehicleMileageList)
                            ' Overrides the severity text set earlier, so a refreshed add reports
                            ' "Added".
                            gOperationResult = "Added"

                            ' Called with the new TxnID, so the flag handling applies to the
                            ' re-inserted row, not to the deleted one.
                            SetOperationFieldTxnID(TableNameDB, vehicleMileageList.First.TxnID)
                            RaiseEvent StatusEvent("Record refreshed on the database...")


                        Else
                            ' With refresh off, the row keeps its local TxnID and its add flag,
                            ' and only a warning is logged.
                            glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                        End If

                    Else
                        ' On a failed add the row stays under its local TxnID. The error is
                        ' recorded and SetOperationFieldTxnID is called on that ID.
                        NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                        glog.LogEntry(gError, "Error adding record. Table: VehicleMileage. " & gStatusMessage, gMyName)
                        SetOperationFieldTxnID(TableNameDB, _tempVehicleMileage.TxnID)
                        RaiseEvent StatusEvent("Error adding record from QuickBooks...")

                    End If


                End If

            Else
                ' No request was built, so an empty request is stored next to the check message
                ' for viewing.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempVehicleMileage.TxnID, ""))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempVehicleMileage.TxnID, _result))
                glog.LogEntry(gError, "VehicleMileage table. TxnID: " & _tempVehicleMileage.TxnID & ". Error . " & _result, gMyName)
                ' The check message becomes the error text recorded against the row's key.
                NewError(TableNameQB, "AddRecords", _result, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")

            End If

        Catch ex As Exception
            ' An exception stops this row only; UpdateQB moves on to the next.
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. VehicleMileage table. TxnID:" & _tempVehicleMileage.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

#End Region

#Region "Insert/Update code based on Database"

    'Populate of VehicleMileage in specific database
    Private Sub SendResponseToDatabase(_vehicleMileageList As List(Of VehicleMileage))

        ' SQLServer and MSSQLServer share one writer. Any other DbType writes nothing and logs
        ' nothing. Exceptions are logged here and recorded with NewError.
        Try
            'Populate of VehicleMileage in specific database
            Select Case gDatabaseSchema.DbType
                ' Access goes through OleDb.
                Case Enumerations.DatabaseType.Access
                    AccessPopulate(_vehicleMileageList)
                Case Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate(_vehicleMileageList)
                ' Azure uses the SQL Server writer as well.
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate(_vehicleMileageList)
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate(_vehicleMileageList)
                Case Enumerations.DatabaseType.Oracle
                    ' A DbType not listed here falls out of the Select without writing.
                    OraclePopulate(_vehicleMileageList)
            End Select

        Catch ex As Exception
            ' Failures that escape a writer's per-record handler are caught here, so callers such
            ' as RefreshFromQB always get control back.
            glog.LogEntry(gError, "Error Sending VehicleMileage Response to database. " & ex.Message, gMyName)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "")
        End Try

    End Sub

    ''' <summary>
    ''' Writes each record to Access over oConnAccess. It looks up the TxnID when the settings call
    ''' for it, then updates the existing row or inserts a new one. Each statement is built from the
    ''' non-empty fields only and run one record at a time, and a failing record is logged with its
    ''' SQL text before the loop goes on to the next.
    ''' </summary>
    Private Sub AccessPopulate(_vehicleMileageList As List(Of VehicleMileage))
        Dim strSelect As String = ""
        Dim strSQL As String = ""
        Dim strSQLInsFields As String = ""
        Dim strSQLInsValues As String = ""
        ' exist is declared once outside the loop and typed Object because ExecuteScalar returns
        ' one. The > 0 test below relies on late binding, and when no lookup runs it stays 0 for
        ' every record.
        Dim exist As Object = 0

        For Each _vehicleMileage As VehicleMileage In _vehicleMileageList

            Try
                ' A cancel ends the batch between records; records before it are already written.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' Counted before the write, so failed records still advance the progress count.
                gRecordSent += 1
                strSQL = ""

                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence check runs only when UserData is supported, gAppendData is "" or a
                ' refresh is writing. These stay fixed during the loop, so either every record is
                ' looked up or none is. With "del", no UserData support and no refresh, exist stays 0 and
                ' every record is inserted into the emptied table.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then

                    strSelect = "SELECT COUNT(*) FROM vehiclemileage WHERE TxnID = @TxnID"
                    commandAccess = New OleDbCommand(strSelect, oConnAccess)
                    ' A Nothing TxnID is sent as an empty string, which the lookup matches like
                    ' any other value.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(_vehicleMileage.TxnID, ""))
                    exist = commandAccess.ExecuteScalar()
                    commandAccess.Dispose()

                End If

                ' Any count above zero takes the update branch.
                If exist > 0 Then

                    ' Only non-empty fields are set, so empty values leave the stored column
                    ' unchanged. Example: with only TimeModified and Notes filled, the text grows
                    ' to UPDATE vehiclemileage Set
                    ' ,TimeModified=@TimeModified,Notes=@Notes,LSData=@LSData WHERE TxnID=@TxnID,
                    ' and the Replace below removes the comma after Set.
                    strSQL = "UPDATE vehiclemileage Set "

                    commandAccess = New OleDbCommand
                    With commandAccess

                        ' OleDb binds parameters by position, not by name. Each Add must therefore
                        ' happen in the same order as its placeholder appears in the text, which
                        ' is why TxnID is added last to match the WHERE clause.
                        .Parameters.Clear()

                        ' Dates are converted with the current culture. The numeric fields below
                        ' use the invariant culture, so "12.50" reads as twelve and a half
                        ' whatever the machine's locale.
                        If _vehicleMileage.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_vehicleMileage.TimeCreated))
                            strSQL = strSQL & "TimeCreated=@TimeCreated"
                        End If

                        If _vehicleMileage.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_vehicleMileage.TimeModified))
                            strSQL = strSQL & ",TimeModified=@TimeModified"
                        End If

                        If _vehicleMileage.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _vehicleMileage.EditSequence)
                            strSQL = strSQL & ",EditSequence=@EditSequence"
                        End If

                        If _vehicleMileage.VehicleRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VehicleRef_ListID", _vehicleMileage.VehicleRef_ListID)
                            strSQL = strSQL & ",VehicleRef_ListID=@VehicleRef_ListID"
                        End If

                        If _vehicleMileage.VehicleRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VehicleRef_FullName", _vehicleMileage.VehicleRef_FullName)
                            strSQL = strSQL & ",VehicleRef_FullName=@VehicleRef_FullName"
                        End If

                        If _vehicleMileage.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", _vehicleMileage.CustomerRef_ListID)
                            strSQL = strSQL & ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If

                        If _vehicleMileage.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", _vehicleMileage.CustomerRef_FullName)
                            strSQL = strSQL & ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If

                        If _vehicleMileage.ItemRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemRef_ListID", _vehicleMileage.ItemRef_ListID)
                            strSQL = strSQL & ",ItemRef_ListID=@ItemRef_ListID"
                        End If

                        If _vehicleMileage.ItemRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemRef_FullName", _vehicleMileage.ItemRef_FullName)
                            strSQL = strSQL & ",ItemRef_FullName=@ItemRef_FullName"
                        End If

                        If _vehicleMileage.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _vehicleMileage.ClassRef_ListID)
                            strSQL = strSQL & ",ClassRef_ListID=@ClassRef_ListID"
                        End If

                        If _vehicleMileage.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _vehicleMileage.ClassRef_FullName)
                            strSQL = strSQL & ",ClassRef_FullName=@ClassRef_FullName"
                        End If

                        If _vehicleMileage.TripStartDate <> "" Then
                            .Parameters.AddWithValue("@TripStartDate", Convert.ToDateTime(_vehicleMileage.TripStartDate))
                            strSQL = strSQL & ",TripStartDate=@TripStartDate"
                        End If

                        If _vehicleMileage.TripEndDate <> "" Then
                            .Parameters.AddWithValue("@TripEndDate", Convert.ToDateTime(_vehicleMileage.TripEndDate))
                            strSQL = strSQL & ",TripEndDate=@TripEndDate"
                        End If

                        ' Odometer, mileage and amount fields are stored as decimals. A value that
                        ' does not parse throws, and the handler then skips the whole record.
                        If _vehicleMileage.OdometerStart <> "" Then
                            .Parameters.AddWithValue("@OdometerStart", Convert.ToDecimal(_vehicleMileage.OdometerStart, Globalization.CultureInfo.InvariantCulture))
                            strSQL = strSQL & ",OdometerStart=@OdometerStart"
                        End If

                        If _vehicleMileage.OdometerEnd <> "" Then
                            .Parameters.AddWithValue("@OdometerEnd", Convert.ToDecimal(_vehicleMileage.OdometerEnd, Globalization.CultureInfo.InvariantCulture))
                            strSQL = strSQL & ",OdometerEnd=@OdometerEnd"
                        End If

                        If _vehicleMileage.TotalMiles <> "" Then
                            .Parameters.AddWithValue("@TotalMiles", Convert.ToDecimal(_vehicleMileage.TotalMiles, Globalization.CultureInfo.InvariantCulture))
                            strSQL = strSQL & ",TotalMiles=@TotalMiles"
                        End If

                        If _vehicleMileage.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", _vehicleMileage.Notes)
                            strSQL = strSQL & ",Notes=@Notes"
                        End If

                        If _vehicleMileage.BillableStatus <> "" Then
                            .Parameters.AddWithValue("@BillableStatus", _vehicleMileage.BillableStatus)
                            strSQL = strSQL & ",BillableStatus=@BillableStatus"
                        End If

                        If _vehicleMileage.StandardMileageRate <> "" Then
                            .Parameters.AddWithValue("@StandardMileageRate", Convert.ToDecimal(_vehicleMileage.StandardMileageRate, Globalization.CultureInfo.InvariantCulture))
                            strSQL = strSQL & ",StandardMileageRate=@StandardMileageRate"
                        End If

                        If _vehicleMileage.StandardMileageTotalAmount <> "" Then
                            .Parameters.AddWithValue("@StandardMileageTotalAmount", Convert.ToDecimal(_vehicleMileage.StandardMileageTotalAmount, Globalization.CultureInfo.InvariantCulture))
                            strSQL = strSQL & ",StandardMileageTotalAmount=@StandardMileageTotalAmount"
                        End If

                        If _vehicleMileage.BillableRate <> "" Then
                            .Parameters.AddWithValue("@BillableRate", Convert.ToDecimal(_vehicleMileage.BillableRate, Globalization.CultureInfo.InvariantCulture))
                            strSQL = strSQL & ",BillableRate=@BillableRate"
                        End If

                        If _vehicleMileage.BillableAmount <> "" Then
                            .Parameters.AddWithValue("@BillableAmount", Convert.ToDecimal(_vehicleMileage.BillableAmount, Globalization.CultureInfo.InvariantCulture))
                            strSQL = strSQL & ",BillableAmount=@BillableAmount"
                        End If

                        ' LSData is always reset to an empty string on update; the insert branch
                        ' never writes it.
                        .Parameters.AddWithValue("@LSData", "")
                        strSQL = strSQL & ",LSData=@LSData"

                        ' UserData is written only when non-empty. Records parsed from QuickBooks
                        ' carry no UserData, so a refresh keeps what is stored, while AddRecords
                        ' fills it in before writing.
                        If _vehicleMileage.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _vehicleMileage.UserData)
                            strSQL = strSQL & ",UserData=@UserData"
                        End If

                        ' The WHERE clause is always appended, after every SET fragment.
                        .Parameters.AddWithValue("@TxnID", If(_vehicleMileage.TxnID, ""))
                        strSQL = strSQL & " WHERE TxnID=@TxnID"
                        ' Removes the stray comma left when TimeCreated is empty. When TimeCreated
                        ' is filled, the list already starts without a comma and nothing is
                        ' replaced.
                        strSQL = strSQL.Replace("UPDATE vehiclemileage Set ,", "UPDATE vehiclemileage Set ")

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    ' Counts statements run, not rows changed: an UPDATE that matches no row still
                    ' adds one.
                    gRowsUpdated += 1
                Else

                    ' Insert branch: the field and value lists are built in step, so the Nth
                    ' column always pairs with the Nth value.
                    strSQLInsFields = ""
                    strSQLInsValues = ""

                    strSQL = "INSERT INTO vehiclemileage ( "

                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' TxnID comes first with no leading comma, and every later field carries
                        ' its own. Example: with only TxnID and Notes filled the statement is
                        ' INSERT INTO vehiclemileage ( TxnID,Notes ) VALUES ( @TxnID,@Notes ).
                        If _vehicleMileage.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _vehicleMileage.TxnID)
                            strSQLInsFields += "TxnID"
                            strSQLInsValues += "@TxnID"
                        End If

                        ' Same date conversion as the update branch. The parameter order again
                        ' follows the value list, as positional binding needs.
                        If _vehicleMileage.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_vehicleMileage.TimeCreated))
                            strSQLInsFields += ",TimeCreated"
                            strSQLInsValues += ",@TimeCreated"
                        End If

                        If _vehicleMileage.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_vehicleMileage.TimeModified))
                            strSQLInsFields += ",TimeModified"
                            strSQLInsValues += ",@TimeModified"
                        End If

                        If _vehicleMileage.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _vehicleMileage.EditSequence)
                            strSQLInsFields += ",EditSequence"
                            strSQLInsValues += ",@EditSequence"
                        End If

                        If _vehicleMileage.VehicleRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VehicleRef_ListID", _vehicleMileage.VehicleRef_ListID)
                            strSQLInsFields += ",VehicleRef_ListID"
                            strSQLInsValues += ",@VehicleRef_ListID"
                        End If

                        If _vehicleMileage.VehicleRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VehicleRef_FullName", _vehicleMileage.VehicleRef_FullName)
                            strSQLInsFields += ",VehicleRef_FullName"
                            strSQLInsValues += ",@VehicleRef_FullName"
                        End If

                        If _vehicleMileage.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", _vehicleMileage.CustomerRef_ListID)
                            strSQLInsFields += ",CustomerRef_ListID"
                            strSQLInsValues += ",@CustomerRef_ListID"
                        End If

                        If _vehicleMileage.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", _vehicleMileage.CustomerRef_FullName)
                            strSQLInsFields += ",CustomerRef_FullName"
                            strSQLInsValues += ",@CustomerRef_FullName"
                        End If

                        If _vehicleMileage.ItemRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemRef_ListID", _vehicleMileage.ItemRef_ListID)
                            strSQLInsFields += ",ItemRef_ListID"
                            strSQLInsValues += ",@ItemRef_ListID"
                        End If

                        If _vehicleMileage.ItemRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemRef_FullName", _vehicleMileage.ItemRef_FullName)
                            strSQLInsFields += ",ItemRef_FullName"
                            strSQLInsValues += ",@ItemRef_FullName"
                        End If

                        If _vehicleMileage.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _vehicleMileage.ClassRef_ListID)
                            strSQLInsFields += ",ClassRef_ListID"
                            strSQLInsValues += ",@ClassRef_ListID"
                        End If

                        If _vehicleMileage.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _vehicleMileage.ClassRef_FullName)
                            strSQLInsFields += ",ClassRef_FullName"
                            strSQLInsValues += ",@ClassRef_FullName"
                        End If

                        If _vehicleMileage.TripStartDate <> "" Then
                            .Parameters.AddWithValue("@TripStartDate", Convert.ToDateTime(_vehicleMileage.TripStartDate))
                            strSQLInsFields += ",TripStartDate"
                            strSQLInsValues += ",@TripStartDate"
                        End If

                        If _vehicleMileage.TripEndDate <> "" Then
                            .Parameters.AddWithValue("@TripEndDate", Convert.ToDateTime(_vehicleMileage.TripEndDate))
                            strSQLInsFields += ",TripEndDate"
                            strSQLInsValues += ",@TripEndDate"
                        End If

                        ' Decimal fields use the invariant culture here too, so inserted and
                        ' updated values parse alike.
                        If _vehicleMileage.OdometerStart <> "" Then
                            .Parameters.AddWithValue("@OdometerStart", Convert.ToDecimal(_vehicleMileage.OdometerStart, Globalization.CultureInfo.InvariantCulture))
                            strSQLInsFields += ",OdometerStart"
                            strSQLInsValues += ",@OdometerStart"
                        End If

                        If _vehicleMileage.OdometerEnd <> "" Then
                            .Parameters.AddWithValue("@OdometerEnd", Convert.ToDecimal(_vehicleMileage.OdometerEnd, Globalization.CultureInfo.InvariantCulture))
                            strSQLInsFields += ",OdometerEnd"
                            strSQLInsValues += ",@OdometerEnd"
                        End If

                        If _vehicleMileage.TotalMiles <> "" Then
                            .Parameters.AddWithValue("@TotalMiles", Convert.ToDecimal(_vehicleMileage.TotalMiles, Globalization.CultureInfo.InvariantCulture))
                            strSQLInsFields += ",TotalMiles"
                            strSQLInsValues += ",@TotalMiles"
                        End If

                        If _vehicleMileage.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", _vehicleMileage.Notes)
                            strSQLInsFields += ",Notes"
                            strSQLInsValues += ",@Notes"
                        End If

                        If _vehicleMileage.BillableStatus <> "" Then
                            .Parameters.AddWithValue("@BillableStatus", _vehicleMileage.BillableStatus)
                            strSQLInsFields += ",BillableStatus"
                            strSQLInsValues += ",@BillableStatus"
                        End If

                        If _vehicleMileage.StandardMileageRate <> "" Then
                            .Parameters.AddWithValue("@StandardMileageRate", Convert.ToDecimal(_vehicleMileage.StandardMileageRate, Globalization.CultureInfo.InvariantCulture))
                            strSQLInsFields += ",StandardMileageRate"
                            strSQLInsValues += ",@StandardMileageRate"
                        End If

                        If _vehicleMileage.StandardMileageTotalAmount <> "" Then
                            .Parameters.AddWithValue("@StandardMileageTotalAmount", Convert.ToDecimal(_vehicleMileage.StandardMileageTotalAmount, Globalization.CultureInfo.InvariantCulture))
                            strSQLInsFields += ",StandardMileageTotalAmount"
                            strSQLInsValues += ",@StandardMileageTotalAmount"
                        End If

                        If _vehicleMileage.BillableRate <> "" Then
                            .Parameters.AddWithValue("@BillableRate", Convert.ToDecimal(_vehicleMileage.BillableRate, Globalization.CultureInfo.InvariantCulture))
                            strSQLInsFields += ",BillableRate"
                            strSQLInsValues += ",@BillableRate"
                        End If

                        If _vehicleMileage.BillableAmount <> "" Then
                            .Parameters.AddWithValue("@BillableAmount", Convert.ToDecimal(_vehicleMileage.BillableAmount, Globalization.CultureInfo.InvariantCulture))
                            strSQLInsFields += ",BillableAmount"
                            strSQLInsValues += ",@BillableAmount"
                        End If

                        ' UserData is inserted only when non-empty, and LSData is not part of the
                        ' insert.
                        If _vehicleMileage.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _vehicleMileage.UserData)
                            strSQLInsFields += ",UserData"
                            strSQLInsValues += ",@UserData"
                        End If

                        ' Joins the field and value lists into one statement.
                        strSQL = strSQL & strSQLInsFields & " ) VALUES ( " & strSQLInsValues & " )"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    ' Counts insert statements that ran.
                    gRowsAdded += 1

                End If

            Catch ex As Exception
                ' The command is disposed and the record skipped. The log line includes the SQL
                ' text built so far for this record.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _vehicleMileage.TxnID & ". " & strSQL & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Access", ex.Message, _vehicleMileage.TxnID)
            End Try

        Next

    End Sub

    ''' <summary>
    ''' Same logic as AccessPopulate, run against oConnSQL through SqlCommand. SQL Server binds
    ''' parameters by name, so the order of the Add calls does not matter here, but the text and
    ''' parameters are built exactly as in the other writers.
    ''' </summary>
    Private Sub SQLServerPopulate(_vehicleMileageList As List(Of VehicleMileage))
        Dim strSelect As String = ""
        Dim strSQL As String = ""
        Dim strSQLInsFields As String = ""
        Dim strSQLInsValues As String = ""
        Dim exist As Object = 0

        For Each _vehicleMileage As VehicleMileage In _vehicleMileageList

            Try

                ' A cancel ends the batch between records, as in the Access writer.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' Progress is counted before the write, so failed records still advance
                ' gRecordSent.
                gRecordSent += 1
                strSQL = ""

                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The lookup runs for every record or for none, depending on the same settings as
                ' the Access version.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then

                    strSelect = "SELECT COUNT(*) FROM vehiclemileage WHERE TxnID = @TxnID"
                    ' The count query uses the shared commandSQL field, which the update or insert
                    ' command replaces right after.
                    commandSQL = New SqlCommand(strSelect, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@TxnID", If(_vehicleMileage.TxnID, ""))
                    exist = commandSQL.ExecuteScalar()
                    commandSQL.Dispose()

                End If

                ' exist holds the Object from ExecuteScalar, and COUNT gives an integer, compared
                ' here through late binding.
                If exist > 0 Then

                    ' Same SET-list construction as the Access writer, including the unconditional
                    ' LSData and the final WHERE on TxnID.
                    strSQL = "UPDATE vehiclemileage Set "

                    commandSQL = New SqlCommand
                    With commandSQL

                        .Parameters.Clear()

                        ' TimeCreated, when present, opens the list without a comma.
                        If _vehicleMileage.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_vehicleMileage.TimeCreated))
                            strSQL = strSQL & "TimeCreated=@TimeCreated"
                        End If

                        If _vehicleMileage.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_vehicleMileage.TimeModified))
                            strSQL = strSQL & ",TimeModified=@TimeModified"
                        End If

                        If _vehicleMileage.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _vehicleMileage.EditSequence)
                            strSQL = strSQL & ",EditSequence=@EditSequence"
                        End If

                        If _vehicleMileage.VehicleRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VehicleRef_ListID", _vehicleMileage.VehicleRef_ListID)
                            strSQL = strSQL & ",VehicleRef_ListID=@VehicleRef_ListID"
                        End If

                        If _vehicleMileage.VehicleRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VehicleRef_FullName", _vehicleMileage.VehicleRef_FullName)
                            strSQL = strSQL & ",VehicleRef_FullName=@VehicleRef_FullName"
                        End If

                        If _vehicleMileage.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", _vehicleMileage.CustomerRef_ListID)
                            strSQL = strSQL & ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If

                        If _vehicleMileage.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", _vehicleMileage.CustomerRef_FullName)
                            strSQL = strSQL & ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If

                        If _vehicleMileage.ItemRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemRef_ListID", _vehicleMileage.ItemRef_ListID)
                            strSQL = strSQL & ",ItemRef_ListID=@ItemRef_ListID"
                        End If

                        If _vehicleMileage.ItemRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemRef_FullName", _vehicleMileage.ItemRef_FullName)
                            strSQL = strSQL & ",ItemRef_FullName=@ItemRef_FullName"
                        End If

                        If _vehicleMileage.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _vehicleMileage.ClassRef_ListID)
                            strSQL = strSQL & ",ClassRef_ListID=@ClassRef_ListID"
                        End If

                        If _vehicleMileage.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _vehicleMileage.ClassRef_FullName)
                            strSQL = strSQL & ",ClassRef_FullName=@ClassRef_FullName"
                        End If

                        ' Trip dates go through Convert.ToDateTime with the current culture, like
                        ' the time stamps.
                        If _vehicleMileage.TripStartDate <> "" Then
                            .Parameters.AddWithValue("@TripStartDate", Convert.ToDateTime(_vehicleMileage.TripStartDate))
                            strSQL = strSQL & ",TripStartDate=@TripStartDate"
                        End If

                        If _vehicleMileage.TripEndDate <> "" Then
                            .Parameters.AddWithValue("@TripEndDate", Convert.ToDateTime(_vehicleMileage.TripEndDate))
                            strSQL = strSQL & ",TripEndDate=@TripEndDate"
                        End If

                        If _vehicleMileage.OdometerStart <> "" Then
                            .Parameters.AddWithValue("@OdometerStart", Convert.ToDecimal(_vehicleMileage.OdometerStart, Globalization.CultureInfo.InvariantCulture))
                            strSQL = strSQL & ",OdometerStart=@OdometerStart"
                        End If

                        If _vehicleMileage.OdometerEnd <> "" Then
                            .Parameters.AddWithValue("@OdometerEnd", Convert.ToDecimal(_vehicleMileage.OdometerEnd, Globalization.CultureInfo.InvariantCulture))
                            strSQL = strSQL & ",OdometerEnd=@OdometerEnd"
                        End If

                        If _vehicleMileage.TotalMiles <> "" Then
                            .Parameters.AddWithValue("@TotalMiles", Convert.ToDecimal(_vehicleMileage.TotalMiles, Globalization.CultureInfo.InvariantCulture))
                            strSQL = strSQL & ",TotalMiles=@TotalMiles"
                        End If

                        If _vehicleMileage.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", _vehicleMileage.Notes)
                            strSQL = strSQL & ",Notes=@Notes"
                        End If

                        If _vehicleMileage.BillableStatus <> "" Then
                            .Parameters.AddWithValue("@BillableStatus", _vehicleMileage.BillableStatus)
                            strSQL = strSQL & ",BillableStatus=@BillableStatus"
                        End If

                        If _vehicleMileage.StandardMileageRate <> "" Then
                            .Parameters.AddWithValue("@StandardMileageRate", Convert.ToDecimal(_vehicleMileage.StandardMileageRate, Globalization.CultureInfo.InvariantCulture))
                            strSQL = strSQL & ",StandardMileageRate=@StandardMileageRate"
                        End If

                        If _vehicleMileage.StandardMileageTotalAmount <> "" Then
                            .Parameters.AddWithValue("@StandardMileageTotalAmount", Convert.ToDecimal(_vehicleMileage.StandardMileageTotalAmount, Globalization.CultureInfo.InvariantCulture))
                            strSQL = strSQL & ",StandardMileageTotalAmount=@StandardMileageTotalAmount"
                        End If

                        If _vehicleMileage.BillableRate <> "" Then
                            .Parameters.AddWithValue("@BillableRate", Convert.ToDecimal(_vehicleMileage.BillableRate, Globalization.CultureInfo.InvariantCulture))
                            strSQL = strSQL & ",BillableRate=@BillableRate"
                        End If

                        If _vehicleMileage.BillableAmount <> "" Then
                            .Parameters.AddWithValue("@BillableAmount", Convert.ToDecimal(_vehicleMileage.BillableAmount, Globalization.CultureInfo.InvariantCulture))
                            strSQL = strSQL & ",BillableAmount=@BillableAmount"
                        End If

                        ' LSData is cleared on every update here as well.
                        .Parameters.AddWithValue("@LSData", "")
                        strSQL = strSQL & ",LSData=@LSData"

                        If _vehicleMileage.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _vehicleMileage.UserData)
                            strSQL = strSQL & ",UserData=@UserData"
                        End If

                        ' A Nothing TxnID becomes an empty string for the WHERE parameter.
                        .Parameters.AddWithValue("@TxnID", If(_vehicleMileage.TxnID, ""))
                        strSQL = strSQL & " WHERE TxnID=@TxnID"
                        ' Removes the leading comma when TimeCreated was empty.
                        strSQL = strSQL.Replace("UPDATE vehiclemileage Set ,", "UPDATE vehiclemileage Set ")

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL

                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    ' Counts update statements run, whether or not a row changed.
                    gRowsUpdated += 1

                Else

                    strSQLInsFields = ""
                    strSQLInsValues = ""

                    ' Insert with only the non-empty fields, TxnID first and without a comma.
                    strSQL = "INSERT INTO vehiclemileage ( "

                    commandSQL = New SqlCommand
                    With commandSQL

                        .Parameters.Clear()

                        If _vehicleMileage.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _vehicleMileage.TxnID)
                            strSQLInsFields += "TxnID"
                            strSQLInsValues += "@TxnID"
                        End If

                        If _vehicleMileage.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_vehicleMileage.TimeCreated))
                            strSQLInsFields += ",TimeCreated"
                            strSQLInsValues += ",@TimeCreated"
                        End If

                        If _vehicleMileage.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_vehicleMileage.TimeModified))
                            strSQLInsFields += ",TimeModified"
                            strSQLInsValues += ",@TimeModified"
                        End If

                        If _vehicleMileage.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _vehicleMileage.EditSequence)
                            strSQLInsFields += ",EditSequence"
                            strSQLInsValues += ",@EditSequence"
                        End If

                        If _vehicleMileage.VehicleRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VehicleRef_ListID", _vehicleMileage.VehicleRef_ListID)
                            strSQLInsFields += ",VehicleRef_ListID"
                            strSQLInsValues += ",@VehicleRef_ListID"
                        End If

                        If _vehicleMileage.VehicleRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VehicleRef_FullName", _vehicleMileage.VehicleRef_FullName)
                            strSQLInsFields += ",VehicleRef_FullName"
                            strSQLInsValues += ",@VehicleRef_FullName"
                        End If

                        If _vehicleMileage.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", _vehicleMileage.CustomerRef_ListID)
                            strSQLInsFields += ",CustomerRef_ListID"
                            strSQLInsValues += ",@CustomerRef_ListID"
                        End If

                        If _vehicleMileage.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", _vehicleMileage.CustomerRef_FullName)
                            strSQLInsFields += ",CustomerRef_FullName"
                            strSQLInsValues += ",@CustomerRef_FullName"
                        End If

                        If _vehicleMileage.ItemRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemRef_ListID", _vehicleMileage.ItemRef_ListID)
                            strSQLInsFields += ",ItemRef_ListID"
                            strSQLInsValues += ",@ItemRef_ListID"
                        End If

                        If _vehicleMileage.ItemRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemRef_FullName", _vehicleMileage.ItemRef_FullName)
                            strSQLInsFields += ",ItemRef_FullName"
                            strSQLInsValues += ",@ItemRef_FullName"
                        End If

                        If _vehicleMileage.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _vehicleMileage.ClassRef_ListID)
                            strSQLInsFields += ",ClassRef_ListID"
                            strSQLInsValues += ",@ClassRef_ListID"
                        End If

                        If _vehicleMileage.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _vehicleMileage.ClassRef_FullName)
                            strSQLInsFields += ",ClassRef_FullName"
                            strSQLInsValues += ",@ClassRef_FullName"
                        End If

                        If _vehicleMileage.TripStartDate <> "" Then
                            .Parameters.AddWithValue("@TripStartDate", Convert.ToDateTime(_vehicleMileage.TripStartDate))
                            strSQLInsFields += ",TripStartDate"
                            strSQLInsValues += ",@TripStartDate"
                        End If

                        If _vehicleMileage.TripEndDate <> "" Then
                            .Parameters.AddWithValue("@TripEndDate", Convert.ToDateTime(_vehicleMileage.TripEndDate))
                            strSQLInsFields += ",TripEndDate"
                            strSQLInsValues += ",@TripEndDate"
                        End If

                        If _vehicleMileage.OdometerStart <> "" Then
                            .Parameters.AddWithValue("@OdometerStart", Convert.ToDecimal(_vehicleMileage.OdometerStart, Globalization.CultureInfo.InvariantCulture))
                            strSQLInsFields += ",OdometerStart"
                            strSQLInsValues += ",@OdometerStart"
                        End If

                        If _vehicleMileage.OdometerEnd <> "" Then
                            .Parameters.AddWithValue("@OdometerEnd", Convert.ToDecimal(_vehicleMileage.OdometerEnd, Globalization.CultureInfo.InvariantCulture))
                            strSQLInsFields += ",OdometerEnd"
                            strSQLInsValues += ",@OdometerEnd"
                        End If

                        If _vehicleMileage.TotalMiles <> "" Then
                            .Parameters.AddWithValue("@TotalMiles", Convert.ToDecimal(_vehicleMileage.TotalMiles, Globalization.CultureInfo.InvariantCulture))
                            strSQLInsFields += ",TotalMiles"
                            strSQLInsValues += ",@TotalMiles"
                        End If

                        If _vehicleMileage.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", _vehicleMileage.Notes)
                            strSQLInsFields += ",Notes"
                            strSQLInsValues += ",@Notes"
                        End If

                        If _vehicleMileage.BillableStatus <> "" Then
                            .Parameters.AddWithValue("@BillableStatus", _vehicleMileage.BillableStatus)
                            strSQLInsFields += ",BillableStatus"
                            strSQLInsValues += ",@BillableStatus"
                        End If

                        If _vehicleMileage.StandardMileageRate <> "" Then
                            .Parameters.AddWithValue("@StandardMileageRate", Convert.ToDecimal(_vehicleMileage.StandardMileageRate, Globalization.CultureInfo.InvariantCulture))
                            strSQLInsFields += ",StandardMileageRate"
                            strSQLInsValues += ",@StandardMileageRate"
                        End If

                        If _vehicleMileage.StandardMileageTotalAmount <> "" Then
                            .Parameters.AddWithValue("@StandardMileageTotalAmount", Convert.ToDecimal(_vehicleMileage.StandardMileageTotalAmount, Globalization.CultureInfo.InvariantCulture))
                            strSQLInsFields += ",StandardMileageTotalAmount"
                            strSQLInsValues += ",@StandardMileageTotalAmount"
                        End If

                        If _vehicleMileage.BillableRate <> "" Then
                            .Parameters.AddWithValue("@BillableRate", Convert.ToDecimal(_vehicleMileage.BillableRate, Globalization.CultureInfo.InvariantCulture))
                            strSQLInsFields += ",BillableRate"
                            strSQLInsValues += ",@BillableRate"
                        End If

                        If _vehicleMileage.BillableAmount <> "" Then
                            .Parameters.AddWithValue("@BillableAmount", Convert.ToDecimal(_vehicleMileage.BillableAmount, Globalization.CultureInfo.InvariantCulture))
                            strSQLInsFields += ",BillableAmount"
                            strSQLInsValues += ",@BillableAmount"
                        End If

                        ' UserData is inserted only when present; LSData is left out of inserts.
                        If _vehicleMileage.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _vehicleMileage.UserData)
                            strSQLInsFields += ",UserData"
                            strSQLInsValues += ",@UserData"
                        End If

                        ' Joins the field and value lists into one statement.
                        strSQL = strSQL & strSQLInsFields & " ) VALUES ( " & strSQLInsValues & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL

                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    ' Counts insert statements that ran.
                    gRowsAdded += 1

                End If

            Catch ex As Exception
                ' The record is skipped after logging its SQL text, and the loop continues.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & _vehicleMileage.TxnID & ". " & strSQL & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, _vehicleMileage.TxnID)
            End Try

        Next

    End Sub

    ''' <summary>
    ''' Same logic, run against oConnMySQL through MySqlCommand. The placeholders keep the @ prefix,
    ''' and the parameters are matched by name.
    ''' </summary>
    Private Sub MySQLServerPopulate(_vehicleMileageList As List(Of VehicleMileage))
        Dim strSelect As String = ""
        Dim strSQL As String = ""
        Dim strSQLInsFields As String = ""
        Dim strSQLInsValues As String = ""
        Dim exist As Object = 0

        For Each _vehicleMileage As VehicleMileage In _vehicleMileageList

            Try

                ' A cancel ends the batch between records.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent += 1
                strSQL = ""

                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The lookup runs for every record or for none, depending on the same settings as
                ' the Access version.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then

                    strSelect = "SELECT COUNT(*) FROM vehiclemileage WHERE TxnID = @TxnID"
                    ' The lookup runs on its own command, disposed before the write command is
                    ' built.
                    commandMySQL = New MySqlCommand(strSelect, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@TxnID", If(_vehicleMileage.TxnID, ""))
                    exist = commandMySQL.ExecuteScalar()
                    commandMySQL.Dispose()

                End If

                ' Any positive count, compared through late binding, selects the update.
                If exist > 0 Then

                    ' SET list built from non-empty fields, then LSData, UserData when present,
                    ' and the WHERE on TxnID.
                    strSQL = "UPDATE vehiclemileage Set "

                    commandMySQL = New MySqlCommand
                    With commandMySQL

                        .Parameters.Clear()

                        If _vehicleMileage.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_vehicleMileage.TimeCreated))
                            strSQL = strSQL & "TimeCreated=@TimeCreated"
                        End If

                        If _vehicleMileage.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_vehicleMileage.TimeModified))
                            strSQL = strSQL & ",TimeModified=@TimeModified"
                        End If

                        If _vehicleMileage.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _vehicleMileage.EditSequence)
                            strSQL = strSQL & ",EditSequence=@EditSequence"
                        End If

                        If _vehicleMileage.VehicleRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VehicleRef_ListID", _vehicleMileage.VehicleRef_ListID)
                            strSQL = strSQL & ",VehicleRef_ListID=@VehicleRef_ListID"
                        End If

                        If _vehicleMileage.VehicleRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VehicleRef_FullName", _vehicleMileage.VehicleRef_FullName)
                            strSQL = strSQL & ",VehicleRef_FullName=@VehicleRef_FullName"
                        End If

                        If _vehicleMileage.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", _vehicleMileage.CustomerRef_ListID)
                            strSQL = strSQL & ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If

                        If _vehicleMileage.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", _vehicleMileage.CustomerRef_FullName)
                            strSQL = strSQL & ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If

                        If _vehicleMileage.ItemRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemRef_ListID", _vehicleMileage.ItemRef_ListID)
                            strSQL = strSQL & ",ItemRef_ListID=@ItemRef_ListID"
                        End If

                        If _vehicleMileage.ItemRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemRef_FullName", _vehicleMileage.ItemRef_FullName)
                            strSQL = strSQL & ",ItemRef_FullName=@ItemRef_FullName"
                        End If

                        If _vehicleMileage.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _vehicleMileage.ClassRef_ListID)
                            strSQL = strSQL & ",ClassRef_ListID=@ClassRef_ListID"
                        End If

                        If _vehicleMileage.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _vehicleMileage.ClassRef_FullName)
                            strSQL = strSQL & ",ClassRef_FullName=@ClassRef_FullName"
                        End If

                        If _vehicleMileage.TripStartDate <> "" Then
                            .Parameters.AddWithValue("@TripStartDate", Convert.ToDateTime(_vehicleMileage.TripStartDate))
                            strSQL = strSQL & ",TripStartDate=@TripStartDate"
                        End If

                        If _vehicleMileage.TripEndDate <> "" Then
                            .Parameters.AddWithValue("@TripEndDate", Convert.ToDateTime(_vehicleMileage.TripEndDate))
                            strSQL = strSQL & ",TripEndDate=@TripEndDate"
                        End If

                        If _vehicleMileage.OdometerStart <> "" Then
                            .Parameters.AddWithValue("@OdometerStart", Convert.ToDecimal(_vehicleMileage.OdometerStart, Globalization.CultureInfo.InvariantCulture))
                            strSQL = strSQL & ",OdometerStart=@OdometerStart"
                        End If

                        If _vehicleMileage.OdometerEnd <> "" Then
                            .Parameters.AddWithValue("@OdometerEnd", Convert.ToDecimal(_vehicleMileage.OdometerEnd, Globalization.CultureInfo.InvariantCulture))
                            strSQL = strSQL & ",OdometerEnd=@OdometerEnd"
                        End If

                        If _vehicleMileage.TotalMiles <> "" Then
                            .Parameters.AddWithValue("@TotalMiles", Convert.ToDecimal(_vehicleMileage.TotalMiles, Globalization.CultureInfo.InvariantCulture))
                            strSQL = strSQL & ",TotalMiles=@TotalMiles"
                        End If

                        If _vehicleMileage.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", _vehicleMileage.Notes)
                            strSQL = strSQL & ",Notes=@Notes"
                        End If

                        If _vehicleMileage.BillableStatus <> "" Then
                            .Parameters.AddWithValue("@BillableStatus", _vehicleMileage.BillableStatus)
                            strSQL = strSQL & ",BillableStatus=@BillableStatus"
                        End If

                        If _vehicleMileage.StandardMileageRate <> "" Then
                            .Parameters.AddWithValue("@StandardMileageRate", Convert.ToDecimal(_vehicleMileage.StandardMileageRate, Globalization.CultureInfo.InvariantCulture))
                            strSQL = strSQL & ",StandardMileageRate=@StandardMileageRate"
                        End If

                        If _vehicleMileage.StandardMileageTotalAmount <> "" Then
                            .Parameters.AddWithValue("@StandardMileageTotalAmount", Convert.ToDecimal(_vehicleMileage.StandardMileageTotalAmount, Globalization.CultureInfo.InvariantCulture))
                            strSQL = strSQL & ",StandardMileageTotalAmount=@StandardMileageTotalAmount"
                        End If

                        If _vehicleMileage.BillableRate <> "" Then
                            .Parameters.AddWithValue("@BillableRate", Convert.ToDecimal(_vehicleMileage.BillableRate, Globalization.CultureInfo.InvariantCulture))
                            strSQL = strSQL & ",BillableRate=@BillableRate"
                        End If

                        If _vehicleMileage.BillableAmount <> "" Then
                            .Parameters.AddWithValue("@BillableAmount", Convert.ToDecimal(_vehicleMileage.BillableAmount, Globalization.CultureInfo.InvariantCulture))
                            strSQL = strSQL & ",BillableAmount=@BillableAmount"
                        End If

                        ' LSData is reset to empty on each update.
                        .Parameters.AddWithValue("@LSData", "")
                        strSQL = strSQL & ",LSData=@LSData"

                        If _vehicleMileage.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _vehicleMileage.UserData)
                            strSQL = strSQL & ",UserData=@UserData"
                        End If

                        .Parameters.AddWithValue("@TxnID", If(_vehicleMileage.TxnID, ""))
                        strSQL = strSQL & " WHERE TxnID=@TxnID"
                        ' Removes the comma after Set when TimeCreated was empty.
                        strSQL = strSQL.Replace("UPDATE vehiclemileage Set ,", "UPDATE vehiclemileage Set ")

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL

                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    gRowsUpdated += 1

                Else

                    strSQLInsFields = ""
                    strSQLInsValues = ""

                    ' Insert built from the non-empty fields, TxnID first.
                    strSQL = "INSERT INTO vehiclemileage ( "

                    commandMySQL = New MySqlCommand
                    With commandMySQL

                        .Parameters.Clear()

                        If _vehicleMileage.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _vehicleMileage.TxnID)
                            strSQLInsFields += "TxnID"
                            strSQLInsValues += "@TxnID"
                        End If

                        If _vehicleMileage.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_vehicleMileage.TimeCreated))
                            strSQLInsFields += ",TimeCreated"
                            strSQLInsValues += ",@TimeCreated"
                        End If

                        If _vehicleMileage.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_vehicleMileage.TimeModified))
                            strSQLInsFields += ",TimeModified"
                            strSQLInsValues += ",@TimeModified"
                        End If

                        If _vehicleMileage.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _vehicleMileage.EditSequence)
                            strSQLInsFields += ",EditSequence"
                            strSQLInsValues += ",@EditSequence"
                        End If

                        If _vehicleMileage.VehicleRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VehicleRef_ListID", _vehicleMileage.VehicleRef_ListID)
                            strSQLInsFields += ",VehicleRef_ListID"
                            strSQLInsValues += ",@VehicleRef_ListID"
                        End If

                        If _vehicleMileage.VehicleRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VehicleRef_FullName", _vehicleMileage.VehicleRef_FullName)
                            strSQLInsFields += ",VehicleRef_FullName"
                            strSQLInsValues += ",@VehicleRef_FullName"
                        End If

                        If _vehicleMileage.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", _vehicleMileage.CustomerRef_ListID)
                            strSQLInsFields += ",CustomerRef_ListID"
                            strSQLInsValues += ",@CustomerRef_ListID"
                        End If

                        If _vehicleMileage.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", _vehicleMileage.CustomerRef_FullName)
                            strSQLInsFields += ",CustomerRef_FullName"
                            strSQLInsValues += ",@CustomerRef_FullName"
                        End If

                        If _vehicleMileage.ItemRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemRef_ListID", _vehicleMileage.ItemRef_ListID)
                            strSQLInsFields += ",ItemRef_ListID"
                            strSQLInsValues += ",@ItemRef_ListID"
                        End If

                        If _vehicleMileage.ItemRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemRef_FullName", _vehicleMileage.ItemRef_FullName)
                            strSQLInsFields += ",ItemRef_FullName"
                            strSQLInsValues += ",@ItemRef_FullName"
                        End If

                        If _vehicleMileage.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _vehicleMileage.ClassRef_ListID)
                            strSQLInsFields += ",ClassRef_ListID"
                            strSQLInsValues += ",@ClassRef_ListID"
                        End If

                        If _vehicleMileage.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _vehicleMileage.ClassRef_FullName)
                            strSQLInsFields += ",ClassRef_FullName"
                            strSQLInsValues += ",@ClassRef_FullName"
                        End If

                        If _vehicleMileage.TripStartDate <> "" Then
                            .Parameters.AddWithValue("@TripStartDate", Convert.ToDateTime(_vehicleMileage.TripStartDate))
                            strSQLInsFields += ",TripStartDate"
                            strSQLInsValues += ",@TripStartDate"
                        End If

                        If _vehicleMileage.TripEndDate <> "" Then
                            .Parameters.AddWithValue("@TripEndDate", Convert.ToDateTime(_vehicleMileage.TripEndDate))
                            strSQLInsFields += ",TripEndDate"
                            strSQLInsValues += ",@TripEndDate"
                        End If

                        If _vehicleMileage.OdometerStart <> "" Then
                            .Parameters.AddWithValue("@OdometerStart", Convert.ToDecimal(_vehicleMileage.OdometerStart, Globalization.CultureInfo.InvariantCulture))
                            strSQLInsFields += ",OdometerStart"
                            strSQLInsValues += ",@OdometerStart"
                        End If

                        If _vehicleMileage.OdometerEnd <> "" Then
                            .Parameters.AddWithValue("@OdometerEnd", Convert.ToDecimal(_vehicleMileage.OdometerEnd, Globalization.CultureInfo.InvariantCulture))
                            strSQLInsFields += ",OdometerEnd"
                            strSQLInsValues += ",@OdometerEnd"
                        End If

                        If _vehicleMileage.TotalMiles <> "" Then
                            .Parameters.AddWithValue("@TotalMiles", Convert.ToDecimal(_vehicleMileage.TotalMiles, Globalization.CultureInfo.InvariantCulture))
                            strSQLInsFields += ",TotalMiles"
                            strSQLInsValues += ",@TotalMiles"
                        End If

                        If _vehicleMileage.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", _vehicleMileage.Notes)
                            strSQLInsFields += ",Notes"
                            strSQLInsValues += ",@Notes"
                        End If

                        If _vehicleMileage.BillableStatus <> "" Then
                            .Parameters.AddWithValue("@BillableStatus", _vehicleMileage.BillableStatus)
                            strSQLInsFields += ",BillableStatus"
                            strSQLInsValues += ",@BillableStatus"
                        End If

                        If _vehicleMileage.StandardMileageRate <> "" Then
                            .Parameters.AddWithValue("@StandardMileageRate", Convert.ToDecimal(_vehicleMileage.StandardMileageRate, Globalization.CultureInfo.InvariantCulture))
                            strSQLInsFields += ",StandardMileageRate"
                            strSQLInsValues += ",@StandardMileageRate"
                        End If

                        If _vehicleMileage.StandardMileageTotalAmount <> "" Then
                            .Parameters.AddWithValue("@StandardMileageTotalAmount", Convert.ToDecimal(_vehicleMileage.StandardMileageTotalAmount, Globalization.CultureInfo.InvariantCulture))
                            strSQLInsFields += ",StandardMileageTotalAmount"
                            strSQLInsValues += ",@StandardMileageTotalAmount"
                        End If

                        If _vehicleMileage.BillableRate <> "" Then
                            .Parameters.AddWithValue("@BillableRate", Convert.ToDecimal(_vehicleMileage.BillableRate, Globalization.CultureInfo.InvariantCulture))
                            strSQLInsFields += ",BillableRate"
                            strSQLInsValues += ",@BillableRate"
                        End If

                        If _vehicleMileage.BillableAmount <> "" Then
                            .Parameters.AddWithValue("@BillableAmount", Convert.ToDecimal(_vehicleMileage.BillableAmount, Globalization.CultureInfo.InvariantCulture))
                            strSQLInsFields += ",BillableAmount"
                            strSQLInsValues += ",@BillableAmount"
                        End If

                        If _vehicleMileage.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _vehicleMileage.UserData)
                            strSQLInsFields += ",UserData"
                            strSQLInsValues += ",@UserData"
                        End If

                        ' Joins the field and value lists.
                        strSQL = strSQL & strSQLInsFields & " ) VALUES ( " & strSQLInsValues & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL

                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()

                    gRowsAdded += 1

                End If

            Catch ex As Exception
                ' A failed record is logged with its SQL text and recorded under its TxnID; the
                ' loop goes on.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & _vehicleMileage.TxnID & ". " & strSQL & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, _vehicleMileage.TxnID)
            End Try

        Next

    End Sub

    ''' <summary>
    ''' Oracle version. Placeholders use a colon, and OracleParameter names are given without it.
    ''' ODP.NET binds by position unless BindByName is set, and it is not set here, so each Add must
    ''' follow the order of its placeholder in the text.
    ''' </summary>
    Private Sub OraclePopulate(_vehicleMileageList As List(Of VehicleMileage))
        Dim strSelect As String = ""
        Dim strSQL As String = ""
        Dim strSQLInsFields As String = ""
        Dim strSQLInsValues As String = ""
        Dim exist As Object = 0

        For Each _vehicleMileage As VehicleMileage In _vehicleMileageList

            Try

                ' A cancel ends the batch between records.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent += 1
                strSQL = ""

                RaiseEvent StatusEvent("Sending to database: " & TableNameQB)
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The lookup runs for every record or for none, depending on the same settings as
                ' the Access version.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then

                    ' The colon placeholder and the unprefixed parameter name pair up under
                    ' Oracle's syntax.
                    strSelect = "SELECT COUNT(*) FROM vehiclemileage WHERE TxnID = :TxnID"
                    commandOracle = New OracleCommand(strSelect, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("TxnID", If(_vehicleMileage.TxnID, "")))
                    exist = commandOracle.ExecuteScalar()
                    commandOracle.Dispose()

                End If

                ' exist holds whatever numeric type the provider returns for COUNT, and the
                ' comparison is late bound.
                If exist > 0 Then

                    ' Same SET-list construction as the other writers, with colon placeholders.
                    strSQL = "UPDATE vehiclemileage Set "

                    commandOracle = New OracleCommand
                    With commandOracle

                        .Parameters.Clear()

                        If _vehicleMileage.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_vehicleMileage.TimeCreated)))
                            ' The first fragment has no comma; the Replace below covers the case
                            ' where it is absent.
                            strSQL = strSQL & "TimeCreated=:TimeCreated"
                        End If

                        If _vehicleMileage.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(_vehicleMileage.TimeModified)))
                            strSQL = strSQL & ",TimeModified=:TimeModified"
                        End If

                        If _vehicleMileage.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", _vehicleMileage.EditSequence))
                            strSQL = strSQL & ",EditSequence=:EditSequence"
                        End If

                        If _vehicleMileage.VehicleRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("VehicleRef_ListID", _vehicleMileage.VehicleRef_ListID))
                            strSQL = strSQL & ",VehicleRef_ListID=:VehicleRef_ListID"
                        End If

                        If _vehicleMileage.VehicleRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("VehicleRef_FullName", _vehicleMileage.VehicleRef_FullName))
                            strSQL = strSQL & ",VehicleRef_FullName=:VehicleRef_FullName"
                        End If

                        If _vehicleMileage.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_ListID", _vehicleMileage.CustomerRef_ListID))
                            strSQL = strSQL & ",CustomerRef_ListID=:CustomerRef_ListID"
                        End If

                        If _vehicleMileage.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_FullName", _vehicleMileage.CustomerRef_FullName))
                            strSQL = strSQL & ",CustomerRef_FullName=:CustomerRef_FullName"
                        End If

                        If _vehicleMileage.ItemRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemRef_ListID", _vehicleMileage.ItemRef_ListID))
                            strSQL = strSQL & ",ItemRef_ListID=:ItemRef_ListID"
                        End If

                        If _vehicleMileage.ItemRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemRef_FullName", _vehicleMileage.ItemRef_FullName))
                            strSQL = strSQL & ",ItemRef_FullName=:ItemRef_FullName"
                        End If

                        If _vehicleMileage.ClassRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", _vehicleMileage.ClassRef_ListID))
                            strSQL = strSQL & ",ClassRef_ListID=:ClassRef_ListID"
                        End If

                        If _vehicleMileage.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", _vehicleMileage.ClassRef_FullName))
                            strSQL = strSQL & ",ClassRef_FullName=:ClassRef_FullName"
                        End If

                        If _vehicleMileage.TripStartDate <> "" Then
                            .Parameters.Add(New OracleParameter("TripStartDate", Convert.ToDateTime(_vehicleMileage.TripStartDate)))
                            strSQL = strSQL & ",TripStartDate=:TripStartDate"
                        End If

                        If _vehicleMileage.TripEndDate <> "" Then
                            .Parameters.Add(New OracleParameter("TripEndDate", Convert.ToDateTime(_vehicleMileage.TripEndDate)))
                            strSQL = strSQL & ",TripEndDate=:TripEndDate"
                        End If

                        If _vehicleMileage.OdometerStart <> "" Then
                            .Parameters.Add(New OracleParameter("OdometerStart", Convert.ToDecimal(_vehicleMileage.OdometerStart, Globalization.CultureInfo.InvariantCulture)))
                            strSQL = strSQL & ",OdometerStart=:OdometerStart"
                        End If

                        If _vehicleMileage.OdometerEnd <> "" Then
                            .Parameters.Add(New OracleParameter("OdometerEnd", Convert.ToDecimal(_vehicleMileage.OdometerEnd, Globalization.CultureInfo.InvariantCulture)))
                            strSQL = strSQL & ",OdometerEnd=:OdometerEnd"
                        End If

                        If _vehicleMileage.TotalMiles <> "" Then
                            .Parameters.Add(New OracleParameter("TotalMiles", Convert.ToDecimal(_vehicleMileage.TotalMiles, Globalization.CultureInfo.InvariantCulture)))
                            strSQL = strSQL & ",TotalMiles=:TotalMiles"
                        End If

                        If _vehicleMileage.Notes <> "" Then
                            .Parameters.Add(New OracleParameter("Notes", _vehicleMileage.Notes))
                            strSQL = strSQL & ",Notes=:Notes"
                        End If

                        If _vehicleMileage.BillableStatus <> "" Then
                            .Parameters.Add(New OracleParameter("BillableStatus", _vehicleMileage.BillableStatus))
                            strSQL = strSQL & ",BillableStatus=:BillableStatus"
                        End If

                        If _vehicleMileage.StandardMileageRate <> "" Then
                            .Parameters.Add(New OracleParameter("StandardMileageRate", Convert.ToDecimal(_vehicleMileage.StandardMileageRate, Globalization.CultureInfo.InvariantCulture)))
                            strSQL = strSQL & ",StandardMileageRate=:StandardMileageRate"
                        End If

                        If _vehicleMileage.StandardMileageTotalAmount <> "" Then
                            .Parameters.Add(New OracleParameter("StandardMileageTotalAmount", Convert.ToDecimal(_vehicleMileage.StandardMileageTotalAmount, Globalization.CultureInfo.InvariantCulture)))
                            strSQL = strSQL & ",StandardMileageTotalAmount=:StandardMileageTotalAmount"
                        End If

                        If _vehicleMileage.BillableRate <> "" Then
                            .Parameters.Add(New OracleParameter("BillableRate", Convert.ToDecimal(_vehicleMileage.BillableRate, Globalization.CultureInfo.InvariantCulture)))
                            strSQL = strSQL & ",BillableRate=:BillableRate"
                        End If

                        If _vehicleMileage.BillableAmount <> "" Then
                            .Parameters.Add(New OracleParameter("BillableAmount", Convert.ToDecimal(_vehicleMileage.BillableAmount, Globalization.CultureInfo.InvariantCulture)))
                            strSQL = strSQL & ",BillableAmount=:BillableAmount"
                        End If

                        ' LSData is reset to empty on each update, and its position in the text
                        ' matches the order it is added.
                        .Parameters.Add(New OracleParameter("LSData", ""))
                        strSQL = strSQL & ",LSData=:LSData"

                        If _vehicleMileage.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", _vehicleMileage.UserData))
                            strSQL = strSQL & ",UserData=:UserData"
                        End If

                        ' TxnID is added last to match the WHERE placeholder at the end, as
                        ' positional binding requires.
                        .Parameters.Add(New OracleParameter("TxnID", If(_vehicleMileage.TxnID, "")))
                        strSQL = strSQL & " WHERE TxnID=:TxnID"
                        ' Removes the comma after Set when TimeCreated was empty.
                        strSQL = strSQL.Replace("UPDATE vehiclemileage Set ,", "UPDATE vehiclemileage Set ")

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strSQL

                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    ' Counts update statements run.
                    gRowsUpdated += 1

                Else

                    strSQLInsFields = ""
                    strSQLInsValues = ""

                    strSQL = "INSERT INTO vehiclemileage ( "

                    commandOracle = New OracleCommand
                    With commandOracle

                        .Parameters.Clear()

                        ' In the insert, each field adds its parameter and its placeholder
                        ' together, so the parameter order matches the VALUES list.
                        If _vehicleMileage.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", _vehicleMileage.TxnID))
                            strSQLInsFields += "TxnID"
                            strSQLInsValues += ":TxnID"
                        End If

                        If _vehicleMileage.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(_vehicleMileage.TimeCreated)))
                            strSQLInsFields += ",TimeCreated"
                            strSQLInsValues += ",:TimeCreated"
                        End If

                        If _vehicleMileage.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(_vehicleMileage.TimeModified)))
                            strSQLInsFields += ",TimeModified"
                            strSQLInsValues += ",:TimeModified"
                        End If

                        If _vehicleMileage.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", _vehicleMileage.EditSequence))
                            strSQLInsFields += ",EditSequence"
                            strSQLInsValues += ",:EditSequence"
                        End If

                        If _vehicleMileage.VehicleRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("VehicleRef_ListID", _vehicleMileage.VehicleRef_ListID))
                            strSQLInsFields += ",VehicleRef_ListID"
                            strSQLInsValues += ",:VehicleRef_ListID"
                        End If

                        If _vehicleMileage.VehicleRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("VehicleRef_FullName", _vehicleMileage.VehicleRef_FullName))
                            strSQLInsFields += ",VehicleRef_FullName"
                            strSQLInsValues += ",:VehicleRef_FullName"
                        End If

                        If _vehicleMileage.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_ListID", _vehicleMileage.CustomerRef_ListID))
                            strSQLInsFields += ",CustomerRef_ListID"
                            strSQLInsValues += ",:CustomerRef_ListID"
                        End If

                        If _vehicleMileage.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_FullName", _vehicleMileage.CustomerRef_FullName))
                            strSQLInsFields += ",CustomerRef_FullName"
                            strSQLInsValues += ",:CustomerRef_FullName"
                        End If

                        If _vehicleMileage.ItemRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemRef_ListID", _vehicleMileage.ItemRef_ListID))
                            strSQLInsFields += ",ItemRef_ListID"
                            strSQLInsValues += ",:ItemRef_ListID"
                        End If

                        If _vehicleMileage.ItemRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemRef_FullName", _vehicleMileage.ItemRef_FullName))
                            strSQLInsFields += ",ItemRef_FullName"
                            strSQLInsValues += ",:ItemRef_FullName"
                        End If

                        If _vehicleMileage.ClassRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", _vehicleMileage.ClassRef_ListID))
                            strSQLInsFields += ",ClassRef_ListID"
                            strSQLInsValues += ",:ClassRef_ListID"
                        End If

                        If _vehicleMileage.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", _vehicleMileage.ClassRef_FullName))
                            strSQLInsFields += ",ClassRef_FullName"
                            strSQLInsValues += ",:ClassRef_FullName"
                        End If

                        If _vehicleMileage.TripStartDate <> "" Then
                            .Parameters.Add(New OracleParameter("TripStartDate", Convert.ToDateTime(_vehicleMileage.TripStartDate)))
                            strSQLInsFields += ",TripStartDate"
                            strSQLInsValues += ",:TripStartDate"
                        End If

                        If _vehicleMileage.TripEndDate <> "" Then
                            .Parameters.Add(New OracleParameter("TripEndDate", Convert.ToDateTime(_vehicleMileage.TripEndDate)))
                            strSQLInsFields += ",TripEndDate"
                            strSQLInsValues += ",:TripEndDate"
                        End If

                        If _vehicleMileage.OdometerStart <> "" Then
                            .Parameters.Add(New OracleParameter("OdometerStart", Convert.ToDecimal(_vehicleMileage.OdometerStart, Globalization.CultureInfo.InvariantCulture)))
                            strSQLInsFields += ",OdometerStart"
                            strSQLInsValues += ",:OdometerStart"
                        End If

                        If _vehicleMileage.OdometerEnd <> "" Then
                            .Parameters.Add(New OracleParameter("OdometerEnd", Convert.ToDecimal(_vehicleMileage.OdometerEnd, Globalization.CultureInfo.InvariantCulture)))
                            strSQLInsFields += ",OdometerEnd"
                            strSQLInsValues += ",:OdometerEnd"
                        End If

                        If _vehicleMileage.TotalMiles <> "" Then
                            .Parameters.Add(New OracleParameter("TotalMiles", Convert.ToDecimal(_vehicleMileage.TotalMiles, Globalization.CultureInfo.InvariantCulture)))
                            strSQLInsFields += ",TotalMiles"
                            strSQLInsValues += ",:TotalMiles"
                        End If

                        If _vehicleMileage.Notes <> "" Then
                            .Parameters.Add(New OracleParameter("Notes", _vehicleMileage.Notes))
                            strSQLInsFields += ",Notes"
                            strSQLInsValues += ",:Notes"
                        End If

                        If _vehicleMileage.BillableStatus <> "" Then
                            .Parameters.Add(New OracleParameter("BillableStatus", _vehicleMileage.BillableStatus))
                            strSQLInsFields += ",BillableStatus"
                            strSQLInsValues += ",:BillableStatus"
                        End If

                        If _vehicleMileage.StandardMileageRate <> "" Then
                            .Parameters.Add(New OracleParameter("StandardMileageRate", Convert.ToDecimal(_vehicleMileage.StandardMileageRate, Globalization.CultureInfo.InvariantCulture)))
                            strSQLInsFields += ",StandardMileageRate"
                            strSQLInsValues += ",:StandardMileageRate"
                        End If

                        If _vehicleMileage.StandardMileageTotalAmount <> "" Then
                            .Parameters.Add(New OracleParameter("StandardMileageTotalAmount", Convert.ToDecimal(_vehicleMileage.StandardMileageTotalAmount, Globalization.CultureInfo.InvariantCulture)))
                            strSQLInsFields += ",StandardMileageTotalAmount"
                            strSQLInsValues += ",:StandardMileageTotalAmount"
                        End If

                        If _vehicleMileage.BillableRate <> "" Then
                            .Parameters.Add(New OracleParameter("BillableRate", Convert.ToDecimal(_vehicleMileage.BillableRate, Globalization.CultureInfo.InvariantCulture)))
                            strSQLInsFields += ",BillableRate"
                            strSQLInsValues += ",:BillableRate"
                        End If

                        If _vehicleMileage.BillableAmount <> "" Then
                            .Parameters.Add(New OracleParameter("BillableAmount", Convert.ToDecimal(_vehicleMileage.BillableAmount, Globalization.CultureInfo.InvariantCulture)))
                            strSQLInsFields += ",BillableAmount"
                            strSQLInsValues += ",:BillableAmount"
                        End If

                        If _vehicleMileage.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", _vehicleMileage.UserData))
                            strSQLInsFields += ",UserData"
                            strSQLInsValues += ",:UserData"
                        End If

                        ' Joins the field and value lists into one statement.
                        strSQL = strSQL & strSQLInsFields & " ) VALUES ( " & strSQLInsValues & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strSQL

                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()

                    ' Counts insert statements that ran.
                    gRowsAdded += 1

                End If

            Catch ex As Exception
                ' A failed record is logged with its SQL text and skipped.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & _vehicleMileage.TxnID & ". " & strSQL & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, _vehicleMileage.TxnID)
            End Try

        Next

    End Sub
#End Region

#Region "Parse Response from QuickBooks"

    'Handles the response from QuickBooks by walking throuht the Xml node given.
    Private Sub WalkVehicleMileageQueryRs(_vehicleMileageList As List(Of VehicleMileage), Optional _Response As String = "", Optional _AddRs As Boolean = False)

        ' Parses a reply into _vehicleMileageList, appending one record per VehicleMileageRet
        ' node. _Response overrides gResponse when given, and _AddRs switches the container tag
        ' from the query reply to the add reply. A parse failure is logged and leaves in the list
        ' the records added so far.
        Try

            ' A cancel before parsing leaves the list unchanged.
            If gCancel Then
                Exit Sub
            End If

            Dim _myDOMDocument = New XmlDocument

            ' An empty _Response means the global gResponse is parsed. The worker thread always
            ' passes its reply explicitly.
            If _Response <> "" Then
                _myDOMDocument.LoadXml(_Response)
            Else
                _myDOMDocument.LoadXml(gResponse)
            End If

            'Creates the oXmlNodelist to get the QueryRq
            Dim oXMLNodeList As XmlNodeList
            ' AddRecords passes True so that the add reply is read; every other caller uses the
            ' query tag.
            If _AddRs Then
                oXMLNodeList = _myDOMDocument.GetElementsByTagName("VehicleMileageAddRs")
            Else
                oXMLNodeList = _myDOMDocument.GetElementsByTagName("VehicleMileageQueryRs")
            End If

            ' With no container element, nothing is added and the list stays unchanged.
            If oXMLNodeList.Count > 0 Then

                ' The first container is kept in the global gResponseNode.
                gResponseNode = oXMLNodeList.Item(0)

                ' gStatusCode is converted to a number. Negative values skip the records, and text
                ' that is not a number throws into the handler below.
                If Convert.ToInt32(gStatusCode) >= 0 Then

                    'Creates the oXmlNodelist to get the RetList
                    Dim _myNodeList As XmlNodeList = gResponseNode.SelectNodes("//VehicleMileageRet")

                    'Walks through the list and gets the information for each VehicleMileage
                    For i As Integer = 0 To _myNodeList.Count - 1

                        ' A cancel in mid-list leaves the records parsed so far in the list.
                        If gCancel Then
                            Exit Sub
                        End If

                        Dim _myNode As XmlNode = _myNodeList.Item(i)
                        WalkVehicleMileageRet(_myNode, _vehicleMileageList)
                    Next

                End If

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing VehicleMileage Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkVehicleMileageQueryRs", ex.Message)
        End Try

    End Sub

    'Walks through the response from QuickBooks.
    Private Sub WalkVehicleMileageRet(VehicleMileageRet As XmlNode, _vehicleMileageList As List(Of VehicleMileage))

        ' Builds one VehicleMileage from a VehicleMileageRet node. Each child element is optional:
        ' a missing one leaves the property at its default, and the writers later skip fields that
        ' are empty. UserData and Operation are never set here.
        Try

            If gCancel Then
                Exit Sub
            End If

            ' A Nothing node adds nothing.
            If VehicleMileageRet Is Nothing Then
                Exit Sub
            End If

            Dim _tempVehicleMileage As VehicleMileage
            _tempVehicleMileage = New VehicleMileage()

            With _tempVehicleMileage

                ' TxnID is the key that the writers look up and update by.
                If Not VehicleMileageRet.SelectSingleNode("./TxnID") Is Nothing Then
                    .TxnID = VehicleMileageRet.SelectSingleNode("./TxnID").InnerText
                End If
                If Not VehicleMileageRet.SelectSingleNode("./TimeCreated") Is Nothing Then
                    .TimeCreated = VehicleMileageRet.SelectSingleNode("./TimeCreated").InnerText
                End If
                If Not VehicleMileageRet.SelectSingleNode("./TimeModified") Is Nothing Then
                    .TimeModified = VehicleMileageRet.SelectSingleNode("./TimeModified").InnerText
                End If
                If Not VehicleMileageRet.SelectSingleNode("./EditSequence") Is Nothing Then
                    .EditSequence = VehicleMileageRet.SelectSingleNode("./EditSequence").InnerText
                End If
                ' Reference elements are read in two steps: the container first, then its ListID
                ' and FullName children, each optional.
                If Not VehicleMileageRet.SelectSingleNode("./VehicleRef") Is Nothing Then
                    If Not VehicleMileageRet.SelectSingleNode("./VehicleRef/ListID") Is Nothing Then
                        .VehicleRef_ListID = VehicleMileageRet.SelectSingleNode("./VehicleRef/ListID").InnerText
                    End If
                    If Not VehicleMileageRet.SelectSingleNode("./VehicleRef/FullName") Is Nothing Then
                        .VehicleRef_FullName = VehicleMileageRet.SelectSingleNode("./VehicleRef/FullName").InnerText
                    End If
                End If
                If Not VehicleMileageRet.SelectSingleNode("./CustomerRef") Is Nothing Then
                    If Not VehicleMileageRet.SelectSingleNode("./CustomerRef/ListID") Is Nothing Then
                        .CustomerRef_ListID = VehicleMileageRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                    End If
                    If Not VehicleMileageRet.SelectSingleNode("./CustomerRef/FullName") Is Nothing Then
                        .CustomerRef_FullName = VehicleMileageRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                    End If
                End If
                If Not VehicleMileageRet.SelectSingleNode("./ItemRef") Is Nothing Then
                    If Not VehicleMileageRet.SelectSingleNode("./ItemRef/ListID") Is Nothing Then
                        .ItemRef_ListID = VehicleMileageRet.SelectSingleNode("./ItemRef/ListID").InnerText
                    End If
                    If Not VehicleMileageRet.SelectSingleNode("./ItemRef/FullName") Is Nothing Then
                        .ItemRef_FullName = VehicleMileageRet.SelectSingleNode("./ItemRef/FullName").InnerText
                    End If
                End If
                If Not VehicleMileageRet.SelectSingleNode("./ClassRef") Is Nothing Then
                    If Not VehicleMileageRet.SelectSingleNode("./ClassRef/ListID") Is Nothing Then
                        .ClassRef_ListID = VehicleMileageRet.SelectSingleNode("./ClassRef/ListID").InnerText
                    End If
                    If Not VehicleMileageRet.SelectSingleNode("./ClassRef/FullName") Is Nothing Then
                        .ClassRef_FullName = VehicleMileageRet.SelectSingleNode("./ClassRef/FullName").InnerText
                    End If
                End If
                ' Dates and amounts are kept as text here; the writers convert them to DateTime
                ' and Decimal.
                If Not VehicleMileageRet.SelectSingleNode("./TripStartDate") Is Nothing Then
                    .TripStartDate = VehicleMileageRet.SelectSingleNode("./TripStartDate").InnerText
                End If
                If Not VehicleMileageRet.SelectSingleNode("./TripEndDate") Is Nothing Then
                    .TripEndDate = VehicleMileageRet.SelectSingleNode("./TripEndDate").InnerText
                End If
                If Not VehicleMileageRet.SelectSingleNode("./OdometerStart") Is Nothing Then
                    .OdometerStart = VehicleMileageRet.SelectSingleNode("./OdometerStart").InnerText
                End If
                If Not VehicleMileageRet.SelectSingleNode("./OdometerEnd") Is Nothing Then
                    .OdometerEnd = VehicleMileageRet.SelectSingleNode("./OdometerEnd").InnerText
                End If
                If Not VehicleMileageRet.SelectSingleNode("./TotalMiles") Is Nothing Then
                    .TotalMiles = VehicleMileageRet.SelectSingleNode("./TotalMiles").InnerText
                End If
                If Not VehicleMileageRet.SelectSingleNode("./Notes") Is Nothing Then
                    .Notes = VehicleMileageRet.SelectSingleNode("./Notes").InnerText
                End If
                If Not VehicleMileageRet.SelectSingleNode("./BillableStatus") Is Nothing Then
                    .BillableStatus = VehicleMileageRet.SelectSingleNode("./BillableStatus").InnerText
                End If
                If Not VehicleMileageRet.SelectSingleNode("./StandardMileageRate") Is Nothing Then
                    .StandardMileageRate = VehicleMileageRet.SelectSingleNode("./StandardMileageRate").InnerText
                End If
                If Not VehicleMileageRet.SelectSingleNode("./StandardMileageTotalAmount") Is Nothing Then
                    .StandardMileageTotalAmount = VehicleMileageRet.SelectSingleNode("./StandardMileageTotalAmount").InnerText
                End If
                If Not VehicleMileageRet.SelectSingleNode("./BillableRate") Is Nothing Then
                    .BillableRate = VehicleMileageRet.SelectSingleNode("./BillableRate").InnerText
                End If
                If Not VehicleMileageRet.SelectSingleNode("./BillableAmount") Is Nothing Then
                    .BillableAmount = VehicleMileageRet.SelectSingleNode("./BillableAmount").InnerText
                End If
            End With

            ' Added only after every field is read, so a node that throws adds nothing.
            _vehicleMileageList.Add(_tempVehicleMileage)

        Catch ex As Exception
            ' One bad node is logged and skipped, and the caller goes on with the next node.
            glog.LogEntry(gError, ex.Message, gAppName)
            NewError(TableNameQB, "WalkVehicleMileageRet", ex.Message)
        End Try

    End Sub

#End Region

End Class
