' Loads QuickBooks bill payment checks into a database table in one of three ways: a single
' request, iterator blocks fetched and written in turn on one thread, or a background thread that
' fetches and parses blocks while the calling thread writes them. Populate first asks QuickBooks
' for a record count and picks the path from it. The two threads share the parsed-batch queue, the
' record counter and the global totals. In delete mode the table is cleared or recreated only
' after the first reply succeeds. RefreshFromQB writes changed records without clearing the table.
Imports System.Threading

Partial Public Class BillPaymentChecks
    ''' <summary>
    ''' Holds the batch being written; each path replaces it with a new list instead of clearing it,
    ''' and the multithreaded path swaps in each dequeued batch.
    ''' </summary>
    Public billPaymentCheckList As New List(Of BillPaymentCheck)
    Public billPaymentCheckListToUpd As New List(Of BillPaymentCheck)
    ''' <summary>
    ''' QuickBooks entity name used in requests, traces and error records; TableNameDB below names
    ''' the database table.
    ''' </summary>
    Public Const TableNameQB As String = "BillPaymentCheck"
    Public Const TableNameDB As String = "billpaymentcheck"
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.BillPaymentCheck

    Public Const InsertAllows = True
    Public Const UpdateAllows = True
    Public Const DeleteAllows = True
    Public Const FullPopulate = True
    ''' <summary>
    ''' CancelEvent is raised on most cancel returns, but a cancel seen right after a write returns
    ''' False without raising it.
    ''' </summary>
    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler

    ''' <summary>
    ''' In GetRecordsFromQb each raw response is enqueued, traced through Peek and dequeued for
    ''' parsing in the same pass.
    ''' </summary>
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Records read from QuickBooks in the current block load; the fetch thread writes it and the
    ''' writer loop reads it to tell a finished fetch from one that stopped early.
    ''' </summary>
    Private mRecordCount As Integer = 0
    ''' <summary>
    ''' Hands parsed batches from the fetch thread to the writer; Enqueue and Dequeue lock on it,
    ''' Count is read without a lock, and the fetch thread pauses while more than ten batches wait.
    ''' </summary>
    Private mBillPaymentCheckParsedQueue As New Queue(Of List(Of BillPaymentCheck))
    ' Set while RefreshFromQB writes rows, so the TxnID lookup runs even in an append mode.
    Private mRefreshing As Boolean = False

    ''' <summary>
    ''' Returns True only when the records were written and the end query sent; a zero count, a
    ''' cancel, a failed reply or an exception return False.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating BillPaymentCheck Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating BillPaymentCheck Table.")
            gRecordSent = 0
            billPaymentCheckList = New List(Of BillPaymentCheck)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            GetRecordCount(TableNameQB, EnumTableName)

            ' A count of "0" does nothing here and drops to the status-message checks after this
            ' block.
            If gRetCount = "0" Then
            Else
                ' A count that is not a number also takes the single-request path below. Example:
                ' with 1000 records per query, 2500 records go to a block path, while 800 use one
                ' request.
                If Integer.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        'if multi-threading open - activate the new function.
                        If gPopulateMultiThreading Then
                            Return PopulateBlockMultiThreat()
                        End If
                        Return PopulateBlock()
                    End If
                End If
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendRequestToQB(TableNameQB, EnumTableName)
                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' An empty reply means the request failed, and the status message is logged as the
                ' cause.
                If gResponse = "" Then
                    glog.LogEntry(gError, "BillPaymentCheck: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                ' gStatusCode is tested next, so the reply's attributes must be read first.
                GetAttributes(TableNameQB)

                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")
                    WalkBillPaymentCheckQueryRs(billPaymentCheckList, "", False, False)
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    AppendStartQuery(TableNameDB)
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating BillPaymentCheck Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' The table is rebuilt or emptied only after a good reply, so a failed query
                    ' leaves existing rows in place.
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If
                    ' The total is reset to the parsed count, so the write is measured against the
                    ' records actually received rather than the earlier count.
                    gtotalRecord = billPaymentCheckList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(billPaymentCheckList)
                    If gCancel Then
                        Return False
                    End If
                    AppendEndQuery(TableNameDB)
                    Return True
                End If
            End If
            ' Reached when the count was zero or the reply status was not "0"; a no-match message
            ' is logged as a warning instead of an error.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "BillPaymentCheck is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return False
            End If
            glog.LogEntry(gError, "Error Populating  BillPaymentCheck   Table. " & gStatusMessage, gMyName, False)
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating BillPaymentCheck  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The fetch thread produces parsed batches and this method writes them on the calling thread;
    ''' it has no declared return type, so its Boolean results come back as Object and Populate
    ''' returns them.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        Dim objectInError As String = ""
        ' Copied before the fetch thread starts, so it counts down from the count Populate
        ' obtained, not from the total the thread later recomputes.
        Dim intTotalRecordCount As Integer = gtotalRecord
        Dim t As Threading.Thread = Nothing
        Try
            ' Fresh queues and counters keep batches and counts from an earlier run out of this
            ' one.
            mResponseQueue = New Queue(Of String)
            mBillPaymentCheckParsedQueue = New Queue(Of List(Of BillPaymentCheck))
            mRecordCount = 0
            billPaymentCheckList = New List(Of BillPaymentCheck)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Starts fetching before the connection opens, so that setup overlaps with the first
            ' request. The table is cleared or recreated only once the first batch is parsed.
            t = New Threading.Thread(AddressOf GetRecordsFromQb)
            t.Start()

            If Not OpenDatabaseConnection() Then
                ' Aborting the fetch thread sends it to its catch block, which exits quietly on
                ' the abort message.
                t.Abort()
                glog.LogEntry(gError, "Error Populating BillPaymentCheck Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is cleared only once the first block has been read from QuickBooks.
            If Not FirstBlockParsed(t, Function() mBillPaymentCheckParsedQueue.Count, TableNameQB) Then
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If
            AppendStartQuery(TableNameDB)

            While True
                If gCancel Then
                    t.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Waits briefly until the fetch thread has queued a parsed batch. Once the fetch
                ' thread has ended with nothing left to write, the loop ends; a fetch that failed
                ' before reading every record ends the load without the end query.
                If mBillPaymentCheckParsedQueue.Count = 0 Then
                    If Not t.IsAlive AndAlso mBillPaymentCheckParsedQueue.Count = 0 Then
                        If mRecordCount >= gtotalRecord Then Exit While
                        glog.LogEntry(gError, "Populate Block MultiThreat BillPaymentCheck  Table. Fetch stopped before all records were read.", gMyName, False)
                        Return False
                    End If
                    Threading.Thread.Sleep(10)
                    Continue While
                End If
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    t.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Each batch counts as a full query's worth. Example: 2500 records at 1000 per
                ' query leave 1500, 500, then -500, so the loop ends after the third batch even if
                ' the thread is still alive.
                intTotalRecordCount = intTotalRecordCount - gTask.AmountRecordsPerQuery
                ' The fetch thread enqueues under the same lock, so a dequeue never overlaps an
                ' enqueue.
                SyncLock mBillPaymentCheckParsedQueue
                    billPaymentCheckList = mBillPaymentCheckParsedQueue.Dequeue
                End SyncLock
                SendResponseToDatabase(billPaymentCheckList)
                billPaymentCheckList = New List(Of BillPaymentCheck)
                If intTotalRecordCount <= 0 Then
                    Exit While
                End If
            End While
            If gCancel Then
                Return False
            End If
            ' Reached after the count-down exit, or after the thread ended with every record read.
            AppendEndQuery(TableNameDB)
            Return True
        Catch ex As Exception
            ' The thread may not exist yet if the exception came before it was created.
            If t IsNot Nothing Then
                t.Abort()
            End If
            glog.LogEntry(gError, "Populate Block MultiThreat BillPaymentCheck  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "", Nothing)
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Runs on the fetch thread. The first call starts a QuickBooks iterator, and later calls
    ''' continue it by gIteratorID; each reply is parsed and queued as one batch. It stops when the
    ''' records read reach the total or on cancel. On an error it logs and returns, and the writer
    ''' then sees the thread end early.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim newBillPaymentCheckList As New List(Of BillPaymentCheck)
        Try
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")
            If gResponse = "" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb BillPaymentCheck  Table. " & gStatusMessage, gMyName, False)
                Exit Sub
            End If
            mResponseQueue.Enqueue(gResponse)
            ' The total is this reply's count plus what the iterator says remains, e.g. 1000 +
            ' 1500 = 2500; it replaces the count Populate used.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            ' Set rather than added, since this is the first block of the iterator.
            mRecordCount = Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkBillPaymentCheckQueryRs(newBillPaymentCheckList, mResponseQueue.Dequeue, False, False)
            SyncLock mBillPaymentCheckParsedQueue
                mBillPaymentCheckParsedQueue.Enqueue(newBillPaymentCheckList)
            End SyncLock
            newBillPaymentCheckList = New List(Of BillPaymentCheck)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then Exit Sub
            While mRecordCount < gtotalRecord
                If gCancel Then Exit Sub
                ' Backpressure: while more than ten parsed batches wait, the fetch sleeps in 100
                ' ms steps until the writer catches up.
                While mBillPaymentCheckParsedQueue.Count > 10
                    System.Threading.Thread.Sleep(100)
                End While
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                newBillPaymentCheckList = New List(Of BillPaymentCheck)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkBillPaymentCheckQueryRs(newBillPaymentCheckList, mResponseQueue.Dequeue, False, False)
                SyncLock mBillPaymentCheckParsedQueue
                    mBillPaymentCheckParsedQueue.Enqueue(newBillPaymentCheckList)
                End SyncLock
                ' Counted after the batch is queued, so once the writer sees the thread end, the
                ' counter covers every queued batch.
                mRecordCount += Integer.Parse(gRetCount)
            End While
        Catch ex As Exception
            ' An abort from the writer, or a cancel, ends the thread without logging an error.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Exit Sub
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb BillPaymentCheck  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "", Nothing)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Fetches one iterator block and writes it, then fetches the next on the same thread, until
    ''' the records counted reach the iterator total.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Try
            gRecordSent = 0
            mRecordCount = 0
            billPaymentCheckList = New List(Of BillPaymentCheck)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' True starts a new iterator; the loop below continues it by passing False and
            ' gIteratorID.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' A bad first reply returns before the database is opened, so delete mode never
            ' empties the table after a failed fetch.
            If Not FirstReplyIsGood(TableNameQB) Then Return False
            WalkBillPaymentCheckQueryRs(billPaymentCheckList, "", False, False)
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating BillPaymentCheck Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If
            AppendStartQuery(TableNameDB)
            SendResponseToDatabase(billPaymentCheckList)
            ' The total is computed after the first write. Example: 1000 returned and 1500
            ' remaining give 2500, so passes of 1000 and 500 follow if each reply is full.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            While mRecordCount < gtotalRecord
                billPaymentCheckList = New List(Of BillPaymentCheck)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Counted before parsing, so the loop condition always advances by what QuickBooks
                ' returned, whatever the write does.
                mRecordCount += Integer.Parse(gRetCount)
                WalkBillPaymentCheckQueryRs(billPaymentCheckList, "", False, False)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendResponseToDatabase(billPaymentCheckList)
                ' The trace records the running count after each written block.
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            End While
            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block BillPaymentCheck  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating Block", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes only the records that the refresh request returns; it does not clear the table or
    ''' send the start and end queries the populate paths use.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing BillPaymentCheck Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing BillPaymentCheck Table.")
            gRecordSent = 0
            billPaymentCheckList = New List(Of BillPaymentCheck)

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
            ' Runs before the changed-records query, so deleted transactions are handled even when
            ' that query later finds nothing.
            HandlesDeletedTxnFromQB()
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gResponse = "" Then
                glog.LogEntry(gError, "BillPaymentCheck: " & gStatusMessage, gMyName, False)
                Return False
            End If

            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkBillPaymentCheckQueryRs(billPaymentCheckList, "", False, False)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                gtotalRecord = billPaymentCheckList.Count
                gRecordSent = 0
                ' The flag is set only around the write, so the append-mode TxnID lookup is
                ' limited to refresh rows.
                mRefreshing = True
                SendResponseToDatabase(billPaymentCheckList)
                mRefreshing = False
                If gCancel Then
                    Return False
                End If
                Return True
            End If
            ' A no-match reply means nothing changed since the last run; it is logged as
            ' information but still returns False, as is the table-prefixed form of the message
            ' below.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "BillPaymentCheck table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            End If
            If gStatusMessage = "BillPaymentCheck table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            End If
            glog.LogEntry(gError, "Error Refreshing BillPaymentCheck table. " & gStatusMessage, gMyName, False)
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing BillPaymentCheck table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Refreshing", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

End Class
