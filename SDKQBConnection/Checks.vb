' Copies QuickBooks check records into the database table and later refreshes them. Populate first
' asks QuickBooks for a record count. A count at or below gTask.AmountRecordsPerQuery is fetched
' in one request. Larger counts go to PopulateBlock, which fetches and writes each iterator block
' in turn, or to PopulateBlockMultiThreat, where a GetRecordsFromQb thread parses blocks into
' mCheckParsedQueue while the calling thread writes them. Every path parses replies into lists of
' Check with WalkCheckQueryRs, writes them with SendResponseToDatabase and checks gCancel between
' steps. State passes through globals such as gResponse, gRetCount, gStatusCode and gtotalRecord,
' so each reply must be read before the next QuickBooks call overwrites them.
Imports Enumerations

Partial Public Class Checks

    ''' <summary>
    ''' Holds the rows parsed from the current reply or block. Each populate and refresh path
    ''' replaces it with a new list before filling it.
    ''' </summary>
    Public checkList As New List(Of Check)
    Public checkListToUpd As New List(Of Check)
    ''' <summary>
    ''' The QuickBooks name is used for requests, logging and traces; the lower-case name is used
    ''' for every database table call.
    ''' </summary>
    Public Const TableNameQB As String = "Check"
    Public Const TableNameDB As String = "check"

    Public Const EnumTableName As qbTableName = qbTableName.Check
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True

    ''' <summary>
    ''' These events let the caller show progress. CancelEvent is raised when gCancel is seen or no
    ''' database connection can be opened.
    ''' </summary>
    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler

    ''' <summary>
    ''' Used only by the reader thread. Each reply is enqueued, traced through Peek and then
    ''' dequeued for parsing, so it holds at most one item at a time.
    ''' </summary>
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Sum of gRetCount over the blocks fetched so far. It is compared with gtotalRecord to tell
    ''' when the iterator has returned every record.
    ''' </summary>
    Private mRecordCount As Integer = 0
    ''' <summary>
    ''' Hands parsed blocks from the reader thread to the writing thread. Enqueue and Dequeue run
    ''' under SyncLock on the queue itself.
    ''' </summary>
    Private mCheckParsedQueue As New Queue(Of List(Of Check))
    ' Set while RefreshFromQB writes rows, so the TxnID lookup runs even in an append mode.
    Private mRefreshing As Boolean = False

    ''' <summary>
    ''' This routine will first query the check table from QuickBooks.
    ''' It will copy the data received from QuickBooks to the database.
    ''' If the query returns no data from QuickBooks then no records are copied to the database.
    ''' </summary>
    Public Function Populate() As Boolean

        Try

            glog.LogEntry(gInfo, "Populating Check Table.", gMyName, False)
            ' send message to the calling program advising what table
            ' is being populating
            RaiseEvent StatusEvent("Populating Check Table.")

            ' Restarts the sent counter for this table before any request.
            gRecordSent = 0

            checkList = New List(Of Check)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            'open the request spec for check table.
            GetRecordCount(TableNameQB, qbTableName.Check)
            ' The count is compared as text. A count of "0" skips straight to the status-message
            ' check at the end, so the database is not touched and the result is False.
            If gRetCount <> "0" Then
                ' A count that does not parse, or is not above the per-query amount, falls through
                ' to the single request below. For example, 2500 records at 1000 per query take a
                ' block path, while 800 stay here.
                If Integer.TryParse(gRetCount, gtotalRecord) Then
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
                SendRequestToQB(TableNameQB, qbTableName.Check)
                RaiseEvent StatusEvent("QuickBooks Queried")


                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty reply means the request failed, and gStatusMessage holds the reason.
                If gResponse = "" Then
                    glog.LogEntry(gError, "Check: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                GetAttributes(TableNameQB)

                ' Status code "0" is success. Any other code falls out of both Ifs to the
                ' status-message check below.
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")
                    WalkCheckQueryRs(checkList, "", False, False)

                    RaiseEvent StatusEvent("Sending records to database")

                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    AppendStartQuery(TableNameDB)
                    ' With "del", the table is either rebuilt or emptied before writing. Any other
                    ' append mode keeps the existing rows.
                    'open database connection and keep the connection open.
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating Check Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False

                    End If
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If
                    ' Replaces the count from GetRecordCount with the number of rows actually
                    ' parsed, and restarts gRecordSent, before writing.
                    gtotalRecord = checkList.Count
                    gRecordSent = 0

                    SendResponseToDatabase(checkList)
                    ' A cancel during writing returns False without running AppendEndQuery.
                    If gCancel Then
                        Return False
                    End If
                    AppendEndQuery(TableNameDB)
                    Return True
                End If
            End If

            'There is records in the DB but nothing in QB.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Check is empty or not supported for your version of QuickBooks. " _
                              & gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Populating  Check   Table. " & gStatusMessage, gMyName, False)
                Return False
            End If
        Catch ex As Exception
            ' Any exception is logged, recorded through NewError for reporting, and the result is
            ' False.
            glog.LogEntry(gError, "Error Populating Check  Table. " & ex.Message, gMyName, False)
            'save the error detail in the database so a report can be generated.
            NewError(TableNameQB, "Error Populating ", ex.Message, "", Nothing)
            Return False
        End Try

    End Function

    Private Function PopulateBlockMultiThreat()
        Dim iteratorStr As String = ""

        ' Copies the count from GetRecordCount before the reader thread overwrites gtotalRecord.
        ' The loop below lowers it by AmountRecordsPerQuery for each block written.
        Dim tmpTotalRecord As Integer = gtotalRecord
        Dim getRecords As Threading.Thread = Nothing
        Try
            ' Fresh queues and a zeroed counter keep blocks from an earlier run out of this one.
            mResponseQueue = New Queue(Of String)
            mCheckParsedQueue = New Queue(Of List(Of Check))
            mRecordCount = 0

            checkList = New List(Of Check)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The reader starts before the connection is opened, so fetching overlaps that setup.
            ' The table is prepared only once the reader has parsed its first block.
            getRecords = New Threading.Thread(AddressOf GetRecordsFromQb)
            getRecords.Start()

            'open database connection and keep the connection open.
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating Check Table. NO database connection.", gMyName, False)
                ' Stops the reader thread, because its blocks could not be written anyway.
                getRecords.Abort()
                RaiseEvent CancelEvent()
                Return False

            End If
            ' The table is cleared only once the first block has been read from QuickBooks.
            If Not FirstBlockParsed(getRecords, Function() mCheckParsedQueue.Count, TableNameQB) Then
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            AppendStartQuery(TableNameDB)

            ' With 2500 records at 1000 per query, the countdown goes 2500, 1500, 500, -500, so
            ' three blocks are written.
            While tmpTotalRecord > 0
                If gCancel Then
                    getRecords.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Waits until the reader thread has parsed at least one block. Once the reader has
                ' ended with nothing left to write, the loop ends; a reader that failed before
                ' reading every record ends the load without the end query.
                If mCheckParsedQueue.Count = 0 Then
                    If Not getRecords.IsAlive AndAlso mCheckParsedQueue.Count = 0 Then
                        ' When the reader has already counted every record, an empty queue means
                        ' all blocks have been written.
                        If mRecordCount >= gtotalRecord Then Exit While
                        glog.LogEntry(gError, "Populate Block MultiThreat Check  Table. Reader stopped before all records were read.", gMyName, False)
                        Return False
                    End If
                    Threading.Thread.Sleep(10)
                    Continue While
                End If
                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    getRecords.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The countdown is lowered before the dequeue, once for each block taken.
                tmpTotalRecord -= gTask.AmountRecordsPerQuery
                ' Locked because the reader thread may be enqueueing at the same moment.
                SyncLock mCheckParsedQueue
                    checkList = mCheckParsedQueue.Dequeue()
                End SyncLock

                SendResponseToDatabase(checkList)

                ' A new list is taken so the dequeued block is not reused for the next one.
                checkList = New List(Of Check)

            End While

            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)

            Return True
        Catch ex As Exception
            ' Stops the reader so it does not keep fetching after the writer has failed.
            If getRecords IsNot Nothing Then getRecords.Abort()
            glog.LogEntry(gError, "Populate Block MultiThreat Check  Table. " & ex.Message, gMyName, False)
            'save the error detail in the database so a report can be generated.
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "", Nothing)

            TraceErrorSave(TableNameQB, "")
            Return False
        End Try

    End Function

    Private Sub GetRecordsFromQb()
        Dim listAccts = New List(Of Check)
        Try


            ' True starts a new iterator with no ID. Later calls pass gIteratorID to continue the
            ' same iterator.
            GetRecordAndDataStart(TableNameQB, qbTableName.Check, True, "")
            If gResponse = "" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb Check  Table. " & gStatusMessage, gMyName, False)
                Exit Sub
            End If
            mResponseQueue.Enqueue(gResponse)
            ' Total is the records returned plus those still waiting, for example 1000 + 1500 =
            ' 2500. This overwrites the global that the writer compares mRecordCount against.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)

            mRecordCount = Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)

            ' Parses the dequeued reply into its own list and then queues that list. A new list is
            ' made for every block, so the writer owns each list it dequeues.
            WalkCheckQueryRs(listAccts, mResponseQueue.Dequeue(), False, False)
            SyncLock mCheckParsedQueue
                mCheckParsedQueue.Enqueue(listAccts)
            End SyncLock
            listAccts = New List(Of Check)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then Exit Sub

            ' Fetches until the summed block counts reach the total computed from the first reply.
            While mRecordCount < gtotalRecord

                If gCancel Then Exit Sub

                ' The reader pauses in 100 ms steps while more than 10 parsed blocks are waiting.
                While mCheckParsedQueue.Count > 10
                    Threading.Thread.Sleep(100)
                End While

                GetRecordAndDataStart(TableNameQB, qbTableName.Check, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)

                listAccts = New List(Of Check)

                TracePopulateSave(TableNameQB, mResponseQueue.Peek)

                WalkCheckQueryRs(listAccts, mResponseQueue.Dequeue, False, False)
                SyncLock mCheckParsedQueue
                    mCheckParsedQueue.Enqueue(listAccts)
                End SyncLock

                ' Updated only after the block is queued, so the writer's check of mRecordCount
                ' against gtotalRecord counts queued blocks alone.
                mRecordCount += Integer.Parse(gRetCount)

            End While

        Catch ex As Exception
            'Error "Thread was being aborted". Happens when an user cancels the populate. 
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
            Else
                glog.LogEntry(gError, "ErrorGetRecordsFromQb Check  Table. " & ex.Message, gMyName, False)

                NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "", Nothing)  'save the error detail in the database so a report can be generated.
            End If
        End Try
    End Sub

    Private Function PopulateBlock() As Boolean
        Try

            ' Both counters restart because this path can run after another table's load.
            gRecordSent = 0
            mRecordCount = 0

            checkList = New List(Of Check)
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Starts the QuickBooks iterator and fetches the first block.
            GetRecordAndDataStart(TableNameQB, qbTableName.Check, True, "")
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' A failed first reply ends the load before the database is opened or cleared.
            If Not FirstReplyIsGood(TableNameQB) Then Return False
            WalkCheckQueryRs(checkList, "", False, False)

            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'open database connection and keep the connection open.
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating Check Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False

            End If
            ' The table is rebuilt or emptied only after the first block has parsed, so an early
            ' failure leaves existing rows in place.
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If
            AppendStartQuery(TableNameDB)
            SendResponseToDatabase(checkList)

            ' The total is the first block plus what the iterator reports as remaining, for
            ' example 1000 + 1500 = 2500.
            gtotalRecord = (Integer.Parse(gRetCount)) + Integer.Parse(gIteratorRemainingCount)


            mRecordCount += Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mRecordCount.ToString())

            ' Each pass fetches, counts, parses and writes one block and traces the running count.
            ' With 2500 records and 1000 per block, the passes end at counts 2000 and 2500.
            While mRecordCount < gtotalRecord

                checkList = New List(Of Check)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                GetRecordAndDataStart(TableNameQB, qbTableName.Check, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The block is counted from gRetCount before parsing, so a block that fails to
                ' parse has still been counted.
                mRecordCount += Integer.Parse(gRetCount)

                WalkCheckQueryRs(checkList, "", False, False)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendResponseToDatabase(checkList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString())
            End While

            ' A cancel here skips AppendEndQuery.
            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)

            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Check  Table. " & ex.Message, gMyName, False)
            'save the error detail in the database so a report can be generated.
            NewError(TableNameQB, "Error Populating Block ", ex.Message, "", Nothing)
            Return False
        End Try

    End Function

    Public Function RefreshFromQB() As Boolean

        Try

            glog.LogEntry(gInfo, "Refreshing Check Table.", gMyName, False)
            ' send message to the calling program advising what table
            ' is being populating
            RaiseEvent StatusEvent("Refreshing Check Table.")
            gRecordSent = 0

            checkList = New List(Of Check)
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

            ' Deleted transactions are handled before the changed records are requested.
            HandlesDeletedTxnFromQB()
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.Check)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gResponse = "" Then
                glog.LogEntry(gError, "Check: " & gStatusMessage, gMyName, False)
                Return False
            End If

            GetAttributes(TableNameQB)

            ' Unlike Populate, this path neither empties the table nor calls AppendStartQuery or
            ' AppendEndQuery; the rows are written into the existing table.
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkCheckQueryRs(checkList, "", False, False)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The total becomes the number of parsed rows, and the sent counter restarts,
                ' before writing.
                gtotalRecord = checkList.Count
                gRecordSent = 0

                ' The flag is set only for this write and cleared right after it.
                mRefreshing = True
                SendResponseToDatabase(checkList)
                mRefreshing = False

                If gCancel Then
                    Return False
                End If
                Return True
            Else
                ' These two "no matching object" messages mean nothing changed and are logged as
                ' information. Every non-success status still returns False.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, "Check table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                    Return False
                ElseIf gStatusMessage = "Check table. A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                    Return False
                Else
                    glog.LogEntry(gError, "Error Refreshing Check table. " & gStatusMessage, gMyName, False)
                    Return False
                End If
            End If

        Catch ex As Exception
            ' Exceptions are logged and saved through NewError for reporting, and the result is
            ' False.
            glog.LogEntry(gError, "Error Refreshing Check table. " & ex.Message, gMyName, False)
            'save the error detail in the database so a report can be generated.
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "", Nothing)
            Return False
        End Try

    End Function

End Class
