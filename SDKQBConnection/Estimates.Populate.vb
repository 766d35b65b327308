' Loads Estimate records from the accounting source into a database table, either from one request
' or block by block through a source-side iterator, and refreshes that table with changed and
' deleted transactions. Populate asks for the record count and, when it exceeds the per-query
' amount, hands off to PopulateBlock, which reads, parses and writes each block in turn, or to
' PopulateBlockMultiThreat, where a reader thread fills mEstimateParsedQueue while the calling
' thread writes. Every request helper leaves its results in shared module-level values (gResponse,
' gRetCount, gIteratorRemainingCount, gIteratorID, gStatusCode), so each must be read before the
' next request overwrites it. gCancel is polled between steps, and ContinueRecordAndDataBlock lets
' a caller pull one further block from an iterator that is already open.
Option Strict Off
Option Explicit On

Imports System.Threading
Imports Enumerations


Partial Public Class Estimates

    ''' <summary>
    ''' Pulls the next block from an iterator that is already open, so gIteratorID and
    ''' gIteratorRemainingCount must come from an earlier start request. It returns an empty queue
    ''' on no connection, nothing remaining, cancel or exception, and errorMsg tells these apart
    ''' ("Completed" for the finished case). ReturnedRecordNumber is the running mRecordCount, not
    ''' the block size: with 100 already read and a 50-record block, it comes back as 150.
    ''' </summary>
    Public Function ContinueRecordAndDataBlock(Optional ByRef errorMsg As String = "", Optional ByRef TotalRecordNumber As Integer = 0, Optional ByRef ReturnedRecordNumber As Integer = 0, Optional ByRef RemainingRecordNumber As Integer = 0) As Queue(Of Estimate)

        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Estimate table: Error: No QuickBooks connection was found")
                Return New Queue(Of Estimate)
            End If
            ' Integer.Parse throws on an empty or non-numeric count; the Catch below turns that
            ' into an empty queue and an error message.
            If Not Integer.Parse(gIteratorRemainingCount) > 0 Then
                errorMsg = "Completed"
                RaiseEvent StatusEvent("Completed")
                Return New Queue(Of Estimate)
            End If

            Dim tmpList As New List(Of Estimate)
            ' Assigning to the function name sets the return value, so the normal path ends by
            ' returning this queue once the parsed items are copied in.
            ContinueRecordAndDataBlock = New Queue(Of Estimate)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of Estimate)
            End If

            ' False with gIteratorID continues the existing iterator rather than starting a new
            ' one; the lines after it read the totals and counts this request leaves in the shared
            ' values.
            GetRecordAndDataStart(TableNameQB, qbTableName.Estimate, False, gIteratorID)
            TotalRecordNumber = gtotalRecord
            RemainingRecordNumber = Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)
            ReturnedRecordNumber = mRecordCount
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of Estimate)
            End If
            ' The reply just received is passed in explicitly; the parsed estimates are then
            ' copied in order into the returned queue.
            WalkEstimateQueryRs(tmpList, gResponse, False, False)
            For Each item In tmpList
                ContinueRecordAndDataBlock.Enqueue(item)
            Next

        Catch ex As Exception
            errorMsg = "Estimate table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("Estimate table. ErrorExceptionMessage: " + ex.Message)
            Return New Queue(Of Estimate)
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when records were parsed, written and closed with AppendEndQuery. A count
    ''' above gTask.AmountRecordsPerQuery picks a block path: 250 records at 100 per query go to
    ''' PopulateBlock or PopulateBlockMultiThreat, while 80 records are fetched with the single
    ''' request below.
    ''' </summary>
    Public Function Populate() As Boolean
        Try

            '-----------------------------------
            '---- NON-BLOCK Approach ---- 
            '   - Query QuickBooks for the record (s) 
            '   - Parse the returned Record(s) data into object(s).
            '-----------------------------------

            glog.LogEntry(gInfo, "Populating Estimate Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating Estimate Table.")
            gRecordSent = 0
            estimateList = New List(Of Estimate)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            GetRecordCount(TableNameQB, qbTableName.Estimate)
            ' A count of "0" skips straight to the status-message checks at the end, so an empty
            ' table returns False with a warning or an error logged.
            If gRetCount = "0" Then
            Else
                ' If the count isn't numeric, TryParse sets gtotalRecord to 0 and the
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

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendRequestToQB(TableNameQB, qbTableName.Estimate)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty reply means the request produced nothing usable; the status message is
                ' logged as the reason.
                If gResponse = "" Then
                    glog.LogEntry(gError, "Estimate" + ": " + gStatusMessage, gMyName, False)
                    Return False
                End If
                GetAttributes(TableNameQB)
                ' Only status code "0" parses and writes; any other code falls through to the
                ' message checks after this block.
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")
                    WalkEstimateQueryRs(estimateList, "", False, False)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' The database is opened only after the reply has been parsed, so a failed
                    ' query leaves the table untouched.
                    If Not (OpenDatabaseConnection()) Then
                        glog.LogEntry(gError, "Error Populating Estimate Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    AppendStartQuery(TableNameDB)
                    ' In "del" mode the table is either recreated or emptied before writing; any
                    ' other gAppendData value keeps existing rows and appends to them.
                    If gAppendData = "del" And gCreateTablesFromScratch = True Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If
                    ' Both counters are reset here so that the totals for this write match the
                    ' list about to be sent.
                    gtotalRecord = estimateList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(estimateList)
                    ' A cancel during the write returns False without AppendEndQuery.
                    If gCancel Then Return False
                    AppendEndQuery(TableNameDB)
                    Return True
                End If
            End If

            ' An exact match on the not-found message is treated as an empty or unsupported table
            ' and logged as a warning rather than an error.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Estimate is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName, False)
                Return False
            End If
            glog.LogEntry(gError, "Error Populating  Estimate   Table. " + gStatusMessage, gMyName, False)
            Return False

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Estimate  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating", ex.Message, "", Nothing)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' A reader thread (GetRecordsFromQb) parses blocks into mEstimateParsedQueue while this thread
    ''' dequeues and writes them. The loop counts down from gtotalRecord by the per-query amount:
    ''' 250 records at 100 per query go 250, 150, 50, -50, so three blocks are written before it
    ''' exits.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        Dim lRecordReturnedInDatabase As String = ""
        Dim totalRecordsReadFromQB As Integer = gtotalRecord
        Dim recordsReaFromQbThread As Thread = Nothing
        Try
            'release memory from quickbook record queue 
            mResponseQueue = New Queue(Of String)
            ' Fresh queues ensure that no block left over from an earlier run is written to this
            ' table.
            mEstimateParsedQueue = New Queue(Of List(Of Estimate))
            ' The reader sets and advances mRecordCount; resetting it first keeps the end test in
            ' the loop from using a stale count.
            mRecordCount = 0
            estimateList = New List(Of Estimate)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The reader starts before the database is opened, so querying and parsing overlap
            ' with the writes below.
            recordsReaFromQbThread = New Thread(AddressOf GetRecordsFromQb)
            recordsReaFromQbThread.Start()
            ' The table is cleared only once the reader has parsed its first block.
            If Not FirstBlockParsed(recordsReaFromQbThread, Function() mEstimateParsedQueue.Count, TableNameQB) Then
                ' CancelEvent is raised only when the failure came from a cancel; otherwise the
                ' method just returns False.
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If
            If Not (OpenDatabaseConnection()) Then
                ' The reader is aborted before returning so it stops issuing requests; its Catch
                ' recognises the abort message and exits without logging.
                recordsReaFromQbThread.Abort()
                glog.LogEntry(gError, "Error Populating Estimate Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch = True Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If
            AppendStartQuery(TableNameDB)
            Do
                If gCancel Then
                    recordsReaFromQbThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' While no block is ready the loop waits briefly and returns to the cancel check,
                ' so cancellation is still seen. Once the reader has ended with nothing left to
                ' write, the loop ends; a reader that failed before reading every record ends the
                ' load without the end query.
                If mEstimateParsedQueue.Count = 0 Then
                    ' Count is checked again after IsAlive because the reader may enqueue its last
                    ' block between the two tests; without the recheck that block would be lost.
                    If Not recordsReaFromQbThread.IsAlive AndAlso mEstimateParsedQueue.Count = 0 Then
                        ' Reaching the total set by the reader means every record was read and
                        ' written, so the load closes normally.
                        If mRecordCount >= gtotalRecord Then Exit Do
                        glog.LogEntry(gError, "Populate Block MultiThreat Estimate  Table. Reader stopped before all records were read.", gMyName, False)
                        Return False
                    End If
                    Thread.Sleep(10)
                    Continue Do
                End If
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    recordsReaFromQbThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The countdown uses the nominal block size, not the number of records actually in
                ' the block.
                totalRecordsReadFromQB -= gTask.AmountRecordsPerQuery
                ' This is the same lock the reader takes when enqueuing, so Dequeue and Enqueue
                ' never run at the same time.
                SyncLock mEstimateParsedQueue
                    estimateList = mEstimateParsedQueue.Dequeue
                End SyncLock
                SendResponseToDatabase(estimateList)

                ' A new list is made so the one just written is not reused for later records.
                estimateList = New List(Of Estimate)
                If totalRecordsReadFromQB <= 0 Then
                    Exit Do
                End If
            Loop
            ' A cancel seen after the loop skips AppendEndQuery, so the load is left without its
            ' end query.
            If gCancel Then Return False
            AppendEndQuery(TableNameDB)
            Return True
        Catch ex As Exception
            ' The thread is Nothing if the exception came before it was created.
            If recordsReaFromQbThread IsNot Nothing Then
                recordsReaFromQbThread.Abort()
            End If
            glog.LogEntry(gError, "Populate Block MultiThreat Estimate  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "", Nothing)
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reader thread body. It starts a new iterator, sets gtotalRecord from the first reply, then
    ''' continues the iterator until mRecordCount reaches that total. Each reply passes through
    ''' mResponseQueue: it is enqueued, traced from the head, then dequeued for parsing. An empty
    ''' first reply ends the thread, which the writer loop detects as a reader that stopped before
    ''' reading every record.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim tmpList As New List(Of Estimate)
        Try
            GetRecordAndDataStart(TableNameQB, qbTableName.Estimate, True, "")
            If gResponse = "" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb Estimate  Table. " & gStatusMessage, gMyName, False)
                Return
            End If
            mResponseQueue.Enqueue(gResponse)
            ' The exact total comes from the first reply, which replaces the count Populate
            ' obtained: 100 returned plus 150 remaining sets it to 250, and the writer's end test
            ' compares against this value.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkEstimateQueryRs(tmpList, mResponseQueue.Dequeue, False, False)
            SyncLock mEstimateParsedQueue
                mEstimateParsedQueue.Enqueue(tmpList)
            End SyncLock
            ' A new list is made so the block already handed to the writer is never modified.
            tmpList = New List(Of Estimate)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                Return
            End If
            While mRecordCount < gtotalRecord
                If gCancel Then
                    Return
                End If

                ' Reading pauses while more than 10 parsed blocks are waiting to be written.
                While mEstimateParsedQueue.Count > 10
                    Thread.Sleep(100)
                End While

                ' Continues the iterator opened by the first request; the back-pressure wait above
                ' has already run.
                GetRecordAndDataStart(TableNameQB, qbTableName.Estimate, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                tmpList = New List(Of Estimate)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkEstimateQueryRs(tmpList, mResponseQueue.Dequeue, False, False)
                SyncLock mEstimateParsedQueue
                    mEstimateParsedQueue.Enqueue(tmpList)
                End SyncLock
                ' The count advances after the block is queued, using the number of records this
                ' reply returned.
                mRecordCount += Integer.Parse(gRetCount)
            End While
        Catch ex As Exception
            ' A thread abort or a cancel is a normal way to stop, so neither is logged as an
            ' error.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Return
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb Estimate  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Sequential block load in which each reply is parsed and written before the next request is
    ''' made. With 100 returned and 150 remaining in the first reply, the total becomes 250, and the
    ''' loop then reads further blocks until mRecordCount reaches it, e.g. 100 then 50.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Try
            '-----------------------------------
            '---- Block Approach ---- 
            '   - Query QuickBooks for N Record(s).  
            '     ( if more record(s) remain to be read on the QuickBooks side --> QueryRecords.IteratorRemainingCount != 0 ),
            '         then, send a continue query to QuickBooks (QueryRecords.IteratorID) for reading those remaining records.
            '   - At each continue query response, the response is processed according the task specification.
            '   
            '   - Parse the returned Record(s) data into object(s).
            '-----------------------------------

            gRecordSent = 0
            mRecordCount = 0
            estimateList = New List(Of Estimate)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' True with an empty ID starts a new iterator; the parse below reads that reply.
            GetRecordAndDataStart(TableNameQB, qbTableName.Estimate, True, "")
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            WalkEstimateQueryRs(estimateList, "", False, False)

            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The table is cleared only once the first reply is known good.
            If Not FirstReplyIsGood(TableNameQB) Then Return False
            ' As in the other paths, the table is cleared or recreated only after the database
            ' opens.
            If Not (OpenDatabaseConnection()) Then
                glog.LogEntry(gError, "Error Populating Estimate Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch = True Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            AppendStartQuery(TableNameDB)
            SendResponseToDatabase(estimateList)
            ' The first reply's counts are still in the shared values because no other request has
            ' been made since, which is why the total can be computed after the first write.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)
            ' The trace records the running count of records read so far.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)
            While mRecordCount < gtotalRecord
                estimateList = New List(Of Estimate)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                GetRecordAndDataStart(TableNameQB, qbTableName.Estimate, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The count advances before parsing, from the reply just received.
                mRecordCount += Integer.Parse(gRetCount)
                WalkEstimateQueryRs(estimateList, "", False, False)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendResponseToDatabase(estimateList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            End While

            If gCancel Then Return False
            AppendEndQuery(TableNameDB)
            Return True


        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Estimate  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating Block", ex.Message, "", Nothing)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Refresh does not clear the table or call AppendStartQuery/AppendEndQuery. It first removes
    ''' transactions deleted at the source, then requests changed records and writes them with
    ''' mRefreshing set. It returns True only when records were written; a not-found reply means
    ''' nothing changed and returns False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            '----------------------------------------------
            '---- Refresh table using QuickBooks Method ---
            '----------------------------------------------

            glog.LogEntry(gInfo, "Refreshing Estimate Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing Estimate Table.")

            'assumed that data will not being sent while refreshing
            gRecordSent = 0
            estimateList = New List(Of Estimate)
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

            ' Deletions are handled before the refresh query; their errors are logged inside and
            ' do not stop the refresh.
            HandlesDeletedTxnFromQB()
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.Estimate)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gResponse = "" Then
                glog.LogEntry(gError, "Estimate" + ": " + gStatusMessage, gMyName, False)
                Return False
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkEstimateQueryRs(estimateList, "", False, False)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                gtotalRecord = estimateList.Count
                gRecordSent = 0
                ' mRefreshing is True only while SendResponseToDatabase runs, which marks this
                ' write as a refresh.
                mRefreshing = True
                SendResponseToDatabase(estimateList)
                mRefreshing = False
                If gCancel Then Return False
                Return True
            End If


            ' Two different not-found messages are accepted, and both are logged as information
            ' rather than errors.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "Estimate table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = "Estimate table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            End If
            glog.LogEntry(gError, "Error Refreshing Estimate table. " + gStatusMessage, gMyName, False)
            Return False

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing Estimate table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "Refreshing", ex.Message, "", Nothing)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Queries the transactions deleted at the source and, for each TxnID, deletes the rows in the
    ''' three child tables before the estimate row itself. An entry is logged only when
    ''' DeleteTxnRecordFromDB sets tmpflag.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.Estimate)
            GetAttributesTxnDeleted()
            If gStatusCode = "0" Then
                WalkTxnDeletedRetQueryRs()
                ' Declared once before the loop and read after each call to DeleteTxnRecordFromDB;
                ' only True produces the TxnDeleted log entry.
                Dim tmpflag As Boolean = False
                For Each item In gTxnDeletedRetList
                    DeleteChildRecordFromDB("linkedtxnret", item.TxnID)
                    DeleteChildRecordFromDB("estimatelineret", item.TxnID)
                    DeleteChildRecordFromDB("estimatelinegroupret", item.TxnID)
                    DeleteTxnRecordFromDB(TableNameDB, item.TxnID, tmpflag)
                    If tmpflag Then
                        glog.LogEntry(gInfo, CStr(item.PrintData()), "TxnDeleted", False)
                    End If
                Next
            End If
        Catch ex As Exception
            ' Errors are logged and not rethrown, so RefreshFromQB continues with its query.
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB Estimate table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "", Nothing)
        End Try
    End Sub

End Class
