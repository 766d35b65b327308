' Copies QuickBooks credit card charge records into a database table, either as a full load
' (Populate) or as a load of changed records only (RefreshFromQB). Populate first asks QuickBooks
' for a record count. It then either makes one request, or pages through the records in blocks,
' either one block at a time or with a background fetch thread feeding a writer loop. Every path
' turns QuickBooks replies into CreditCardCharge lists with WalkCreditCardChargeQueryRs and writes
' them with SendResponseToDatabase. Between steps the code reads shared globals such as gResponse,
' gRetCount, gIteratorRemainingCount, gtotalRecord and gCancel, so each value is read after the
' call that produced it. In "del" mode the table is recreated or emptied after the connection
' opens and before the first write.
Partial Public Class CreditCardCharges

    ''' <summary>
    ''' QuickBooks object name, used in requests, traces and error records; TableNameDB names the
    ''' database table that receives the rows.
    ''' </summary>
    Public Const TableNameQB As String = "CreditCardCharge"
    Public Const TableNameDB As String = "creditcardcharge"
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.CreditCardCharge
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True

    ''' <summary>
    ''' The batch being parsed or written right now; every path replaces it with a new list before
    ''' filling it.
    ''' </summary>
    Public creditCardChargeList As New List(Of CreditCardCharge)
    Public creditCardChargeListToUpd As New List(Of CreditCardCharge)

    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler

    ''' <summary>
    ''' Raw reply strings on the fetch thread; each reply is enqueued, traced through Peek, then
    ''' dequeued for parsing in the same pass.
    ''' </summary>
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Running count of records fetched so far; the paging loops compare it with gtotalRecord to
    ''' decide when to stop.
    ''' </summary>
    Private mRecordCount As Integer = 0
    ''' <summary>
    ''' Parsed blocks handed from the fetch thread to the writer loop; both Enqueue and Dequeue take
    ''' a SyncLock on this queue object.
    ''' </summary>
    Private mCreditCardChargeParsedQueue As New Queue(Of List(Of CreditCardCharge))
    ' Set while RefreshFromQB writes rows, so the TxnID lookup runs even in an append mode.
    Private mRefreshing As Boolean = False

    ''' <summary>
    ''' Returns True only when parsed rows were sent and AppendEndQuery ran; an empty table, a
    ''' failed reply, a cancel or an exception all return False.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating CreditCardCharge Table.", gMyName)
            RaiseEvent StatusEvent("Populating CreditCardCharge Table.")
            ' Progress counter for the rows written, reset so this run starts counting from zero.
            gRecordSent = 0
            creditCardChargeList = New List(Of CreditCardCharge)()
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return (False)
            End If
            GetRecordCount(TableNameQB, Enumerations.qbTableName.CreditCardCharge)

            ' A count of "0" skips the whole load and falls to the status-message checks below,
            ' which log and return False.
            If gRetCount = "0" Then
                ' Do Nothing
            Else
                ' A count that won't parse, or one no larger than AmountRecordsPerQuery, falls
                ' through to a single request; e.g. 2500 records at 1000 per query takes a block
                ' path, while 800 takes the single request.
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
                    Return (False)
                End If
                SendRequestToQB(TableNameQB, Enumerations.qbTableName.CreditCardCharge)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return (False)
                End If
                ' An empty reply means the request failed; gStatusMessage holds the reason that is
                ' logged.
                If gResponse = "" Then
                    glog.LogEntry(gError, "CreditCardCharge: " + gStatusMessage, gMyName)
                    Return (False)
                End If
                ' gStatusCode and gStatusMessage, checked below, are read after this call on the
                ' same reply.
                GetAttributes(TableNameQB)

                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB)
                    WalkCreditCardChargeQueryRs(creditCardChargeList, "")
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return (False)
                    End If

                    AppendStartQuery(TableNameDB)

                    ' With "del", the table is recreated or emptied once the connection is
                    ' open and before rows are sent. Otherwise the rows are appended to existing data.
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating CreditCardCharge Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return (False)
                    End If
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                        DeleteRecordFromDB(TableNameDB)
                    End If
                    ' Resets the total to the number of rows actually parsed, so progress
                    ' reporting during the write matches what is sent.
                    gtotalRecord = creditCardChargeList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(creditCardChargeList)

                    If gCancel Then
                        Return (False)
                    End If
                    ' Reached only when the write was not cancelled.
                    AppendEndQuery(TableNameDB)
                    Return (True)
                End If
            End If

            ' This not-found status is logged as a warning rather than an error, but it still
            ' returns False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "CreditCardCharge is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                Return (False)
            End If

            glog.LogEntry(gError, "Error Populating  CreditCardCharge   Table. " & gStatusMessage, gMyName)
            Return (False)
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating CreditCardCharge  Table. " + ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating ", ex.Message, "")
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Full load on two threads: a background thread fetches and parses blocks from QuickBooks
    ''' while this loop writes each parsed block to the database. The fetch thread starts before the
    ''' connection is opened, so fetching overlaps the database preparation; the table is dropped or
    ''' emptied only once the first block has been parsed.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        Dim response As String = ""
        ' A local countdown by block size, kept separate because the fetch thread rewrites
        ' gtotalRecord; e.g. 2500 records at 1000 per query gives 1500, 500, then -500, so the
        ' loop exits after the third block.
        Dim totalRecord As Integer = gtotalRecord
        Dim getRecordsThread As Threading.Thread = Nothing
        Try
            ' Shared state is reset before the fetch thread starts, because that thread reads and
            ' writes these fields at once.
            mResponseQueue = New Queue(Of String)()
            mCreditCardChargeParsedQueue = New Queue(Of List(Of CreditCardCharge))
            mRecordCount = 0
            creditCardChargeList = New List(Of CreditCardCharge)()

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return (False)
            End If
            ' Create thread to query records
            getRecordsThread = New Threading.Thread(AddressOf GetRecordsFromQb)
            getRecordsThread.Start()

            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating CreditCardCharge Table. NO database connection.", gMyName)
                ' Stops the fetch thread so it does not keep querying QuickBooks for a load that
                ' has already failed.
                getRecordsThread.Abort()
                RaiseEvent CancelEvent()
                Return (False)
            End If
            ' The table is cleared only once the first block has been read from QuickBooks.
            If Not FirstBlockParsed(getRecordsThread, Function() mCreditCardChargeParsedQueue.Count, TableNameQB) Then
                ' Raises CancelEvent only if the failure came from a cancel; otherwise it just
                ' returns False, and the table is left as it was.
                If gCancel Then RaiseEvent CancelEvent()
                Return (False)
            End If
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                DeleteRecordFromDB(TableNameDB)
            End If

            AppendStartQuery(TableNameDB)

            ' Polls, with a short wait, until the fetch thread has queued a parsed block. It stops
            ' when cancelled, once the expected number of blocks has been written, or once the
            ' fetch thread has ended with nothing left to write; a fetch thread that failed before
            ' reading every record ends the load without the end query.
            While True
                If gCancel Then
                    getRecordsThread.Abort()
                    RaiseEvent CancelEvent()
                    Return (False)
                End If

                ' Don't send query if the queue is empty

                If mCreditCardChargeParsedQueue.Count = 0 Then
                    ' With the fetch thread finished and nothing queued, the load succeeds only if
                    ' every expected record was counted.
                    If Not getRecordsThread.IsAlive AndAlso mCreditCardChargeParsedQueue.Count = 0 Then
                        If mRecordCount >= gtotalRecord Then Exit While
                        glog.LogEntry(gError, "Populate Block MultiThreat CreditCardCharge  Table. Reader stopped before all records were read.", gMyName)
                        Return (False)
                    End If
                    ' A short wait keeps the polling loop from spinning while the fetch thread is
                    ' still querying.
                    Threading.Thread.Sleep(10)
                    Continue While
                End If

                ' Query ready to be sent
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    getRecordsThread.Abort()
                    RaiseEvent CancelEvent()
                    Return (False)
                End If
                totalRecord -= gTask.AmountRecordsPerQuery
                ' Pop Delta from queue
                SyncLock mCreditCardChargeParsedQueue
                    creditCardChargeList = mCreditCardChargeParsedQueue.Dequeue
                End SyncLock
                SendResponseToDatabase(creditCardChargeList)
                ' A new list is used so that the block just written is not reused for the next
                ' dequeue.
                creditCardChargeList = New List(Of CreditCardCharge)()

                ' Ends once the countdown shows every expected block has been written, even if the
                ' fetch thread is still running.
                If totalRecord <= 0 Then Exit While
            End While

            If gCancel Then
                Return (False)
            End If
            AppendEndQuery(TableNameDB)
            Return (True)
        Catch ex As Exception
            ' Aborts the fetch thread on any exception so it stops filling the parsed queue.
            If getRecordsThread IsNot Nothing Then
                getRecordsThread.Abort()
            End If
            glog.LogEntry(gError, "Populate Block MultiThreat CreditCardCharge  Table. " + ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "")
            TraceErrorSave(TableNameQB)
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Body of the fetch thread. The first call (True) starts a QuickBooks iterator, and each later
    ''' call continues it through gIteratorID. The total is the first reply's count plus the
    ''' remaining count; e.g. 1000 returned and 1500 remaining gives 2500, so two more requests
    ''' follow.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim response As String = ""
        Dim cnt As Integer = 0
        Dim creditCardChargeParsedList As New List(Of CreditCardCharge)
        Try
            GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.CreditCardCharge, True)
            ' An empty first reply ends the thread with nothing queued, so the writer sees a dead
            ' thread and an empty queue.
            If gResponse = "" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb CreditCardCharge  Table. " & gStatusMessage, gMyName)
                Exit Sub
            End If
            mResponseQueue.Enqueue(gResponse)
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)
            ' Parse delta
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkCreditCardChargeQueryRs(creditCardChargeParsedList, mResponseQueue.Dequeue)
            ' Push delta on queue
            SyncLock mCreditCardChargeParsedQueue
                mCreditCardChargeParsedQueue.Enqueue(creditCardChargeParsedList)
            End SyncLock
            ' Reset delta object
            creditCardChargeParsedList = New List(Of CreditCardCharge)

            RaiseEvent StatusEvent("QuickBooks Queried")
            ' A cancel after the first block stops further requests; the writer loop handles its
            ' own cancel check.
            If gCancel Then Exit Sub

            While mRecordCount < gtotalRecord
                If gCancel Then Exit Sub
                ' If there are more than ten parsed blocks waiting to be written don't query more
                While mCreditCardChargeParsedQueue.Count > 10
                    Threading.Thread.Sleep(100)
                End While
                cnt = cnt + 1

                GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.CreditCardCharge, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)

                ' Create an empty delta object
                creditCardChargeParsedList = New List(Of CreditCardCharge)
                ' Parse delta
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkCreditCardChargeQueryRs(creditCardChargeParsedList, mResponseQueue.Dequeue)
                ' Push delta on queue
                SyncLock mCreditCardChargeParsedQueue
                    mCreditCardChargeParsedQueue.Enqueue(creditCardChargeParsedList)
                End SyncLock

                ' Counted after parsing, so the outer loop's test sees this block's records before
                ' deciding on another request.
                mRecordCount += Integer.Parse(gRetCount)
            End While
        Catch ex As Exception
            ' An abort from the writer, or a cancel, ends the thread quietly without logging an
            ' error.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then Return
            glog.LogEntry(gError, "ErrorGetRecordsFromQb CreditCardCharge  Table. " + ex.Message, gMyName)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "")
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Sequential paging: each block is fetched, parsed and written before the next request, so
    ''' only one block is held in memory at a time.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Try
            gRecordSent = 0
            mRecordCount = 0
            creditCardChargeList = New List(Of CreditCardCharge)()
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return (False)
            End If
            ' True starts a new QuickBooks iterator; the later requests pass False with
            ' gIteratorID to continue it.
            GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.CreditCardCharge, True)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return (False)
            End If
            ' A bad first reply ends the load before the database is opened or the table is
            ' changed.
            If Not FirstReplyIsGood(TableNameQB) Then Return (False)
            WalkCreditCardChargeQueryRs(creditCardChargeList, "")
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return (False)
            End If

            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating CreditCardCharge Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return (False)
            End If
            ' The table is recreated or emptied only after the first block has arrived, so a
            ' failed first request leaves existing data in place.
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                DeleteRecordFromDB(TableNameDB)
            End If
            AppendStartQuery(TableNameDB)

            ' Send First Request
            SendResponseToDatabase(creditCardChargeList)
            ' The expected total comes from the first reply; e.g. 1000 returned with 1500
            ' remaining gives 2500, and the loop runs until 2500 have been counted.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)
            ' Traces the running record count after each block is written.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)
            While mRecordCount < gtotalRecord

                creditCardChargeList = New List(Of CreditCardCharge)()
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return (False)
                End If
                GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.CreditCardCharge, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return (False)
                End If
                ' Added before parsing, so the loop condition already includes this block when the
                ' next pass is checked.
                mRecordCount += Integer.Parse(gRetCount)
                WalkCreditCardChargeQueryRs(creditCardChargeList, "")
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return (False)
                End If

                SendResponseToDatabase(creditCardChargeList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            End While

            If gCancel Then
                Return (False)
            End If
            ' Closes the append started before the first write; it is skipped on cancel.
            AppendEndQuery(TableNameDB)
            Return (True)
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block CreditCardCharge  Table. " + ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating Block ", ex.Message, "")
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Loads only records changed since the last populate or refresh. Unlike Populate, it opens no
    ''' connection, does not clear the table and does not call the append start or end queries. It
    ''' returns False both on errors and when nothing has changed.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing CreditCardCharge Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing CreditCardCharge Table.")
            gRecordSent = 0
            creditCardChargeList = New List(Of CreditCardCharge)()

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return (False)
            End If

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return (False)
            End If
            ' Deleted transactions are handled first, before the changed records are requested.
            HandlesDeletedTxnFromQB()
            SendRequestToQB_RefreshOperation(TableNameQB, Enumerations.qbTableName.CreditCardCharge)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return (False)
            End If
            If gResponse = "" Then
                glog.LogEntry(gError, "CreditCardCharge: " + gStatusMessage, gMyName)
                Return (False)
            End If
            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                ' do the dirty work
                TraceRefreshSave(TableNameQB)
                WalkCreditCardChargeQueryRs(creditCardChargeList, "")
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return (False)
                End If
                ' The progress total is the number of changed rows parsed from this reply.
                gtotalRecord = creditCardChargeList.Count
                gRecordSent = 0
                mRefreshing = True
                SendResponseToDatabase(creditCardChargeList)
                mRefreshing = False

                If gCancel Then
                    Return (False)
                End If
                Return (True)
            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "CreditCardCharge table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                Return (False)
            ElseIf gStatusMessage = "CreditCardCharge table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
                Return (False)
            Else
                glog.LogEntry(gError, "Error Refreshing CreditCardCharge table. " + gStatusMessage, gMyName)
                Return (False)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing CreditCardCharge table. " + ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "")
            Return (False)
        End Try
    End Function

End Class
