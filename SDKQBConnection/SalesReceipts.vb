' Copies SalesReceipt transactions from QuickBooks into the "salesreceipt" table and its "lineret"
' line-item companion. Populate first asks QuickBooks for a record count. Counts up to
' AmountRecordsPerQuery are fetched in a single request; larger ones go through PopulateBlock, an
' iterator loop on one thread, or through PopulateBlockMultiThreat, where GetRecordsFromQb fetches
' and parses batches on a worker thread and passes them back through a locked queue. All paths
' communicate through globals such as gResponse, gRetCount, gStatusCode, gtotalRecord and gCancel,
' which each helper call leaves behind and the code reads immediately afterwards. RefreshFromQB
' handles deleted transactions, then fetches through the refresh request and writes without
' clearing any table.
Imports Enumerations
Imports SDKDatabase
Imports System.Threading
Imports SDKDatabase.DatabaseFactory

Partial Public Class SalesReceipts
    ''' <summary>
    ''' Working batch of parsed receipts. The block paths replace it with a new list before each
    ''' parse, so SendResponseToDatabase only receives the rows of the current reply.
    ''' </summary>
    Public salesReceiptList As New List(Of SalesReceipt)
    Public salesReceiptListToUpd As New List(Of SalesReceipt)

    Public Const TableNameQB As String = "SalesReceipt"
    ''' <summary>
    ''' Line-item rows go to this name with "lineret" appended, and every populate path recreates or
    ''' empties both tables together.
    ''' </summary>
    Public Const TableNameDB As String = "salesreceipt"
    Public Const EnumTableName As qbTableName = qbTableName.SalesReceipt
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True

#Region "Events"
    '**************************************************************************
    '                           Status event
    '**************************************************************************
    Public Event StatusEvent As StatusEventEventHandler

    '**************************************************************************
    '                           Record event
    '**************************************************************************
    Public Event RecordEvent As RecordEventEventHandler

    '**************************************************************************
    '                           Cancel event
    '**************************************************************************
    Public Event CancelEvent As CancelEventEventHandler 'Triggers when the operation is canceled

#End Region
    ''' <summary>
    ''' Running total of records reported by QuickBooks replies. In the threaded path the reader
    ''' thread writes it and the main loop reads it to decide whether a stopped reader had finished.
    ''' </summary>
    Private mRecordCount As Integer = 0
    ''' <summary>
    ''' Holds each raw reply only long enough to trace and parse it; only the reader thread touches
    ''' it.
    ''' </summary>
    Private mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Parsed batches handed from the reader thread to the writing thread. Enqueue and Dequeue both
    ''' lock on this queue itself, while the Count checks read it without the lock.
    ''' </summary>
    Private mSalesReceiptParsedQueue As New Queue(Of List(Of SalesReceipt))
    ' Set while RefreshFromQB writes rows, so the TxnID lookup runs even in an append mode.
    Private mRefreshing As Boolean = False

#Region "Populate"
    ''' <summary>
    ''' Returns True only when records were written and AppendEndQuery ran. An empty count, a failed
    ''' query, cancellation or an exception all return False, after logging or raising CancelEvent.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, $"Populating SalesReceipt Table.", gMyName)
            RaiseEvent StatusEvent("Populating SalesReceipt Table.")
            gRecordSent = 0
            salesReceiptList = New List(Of SalesReceipt)

            '*******************************************************************
            '                   Get count
            '
            '*******************************************************************
            'Need a count before trace
            RaiseEvent StatusEvent($"Querying Record count from QuickBooks.")
            ' gCancel is polled between each slow step. Almost every check raises CancelEvent
            ' before returning False; the check after the database write returns without it.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The count arrives as a string in gRetCount. A value of "0" skips the whole fetch and
            ' drops to the final gStatusMessage check, which chooses between a warning and an
            ' error.
            GetRecordCount(TableNameQB, qbTableName.SalesReceipt)
            If gRetCount <> "0" Then
                ' The block paths are used only when the count parses and exceeds the batch size.
                ' For example, "1200" with AmountRecordsPerQuery 500 goes to a block path, while
                ' "300" or an unparsable value continues to the single request below.
                If Integer.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        'if gPopulateMultiThreading is enabled, runs methode to populate with multiple threads.
                        If gPopulateMultiThreading Then
                            Return PopulateBlockMultiThreat()
                        Else
                            Return PopulateBlock()
                        End If

                    End If
                End If
                '*******************************************************************
                '                   Send request to QB
                '
                '*******************************************************************
                RaiseEvent StatusEvent($"Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Single request for the whole table; its reply is left in gResponse and checked
                ' for blank next.
                SendRequestToQB(TableNameQB, qbTableName.SalesReceipt)
                RaiseEvent StatusEvent($"QuickBooks Queried")

                '*******************************************************************
                '                   Check the status of query
                '
                '*******************************************************************
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                'Was the response blank? If yes then an error occured.
                If gResponse = "" Then
                    'An error has occured when the data was requested.
                    glog.LogEntry(gError, $"SalesReceipt: " & gStatusMessage, gMyName)
                    ' A blank reply means the request itself failed, so gStatusMessage from the
                    ' request is logged instead of parsing anything.
                    Return False
                End If

                '*******************************************************************
                '                   Parse data from response
                '
                '*******************************************************************
                GetAttributes(TableNameQB)
                ' GetAttributes fills gStatusCode from the reply. Any code other than "0" falls
                ' through to the final message check rather than returning here.
                If gStatusCode = "0" Then
                    '*******************************************************************
                    '                   Parse data from response
                    '
                    '*******************************************************************
                    TracePopulateSave(TableNameQB)
                    ' Parses the reply into salesReceiptList. The response argument is empty here,
                    ' whereas the threaded reader passes each dequeued reply explicitly.
                    WalkSalesReceiptQueryRs(salesReceiptList, "", False)

                    '*******************************************************************
                    '                   Save data to database
                    '
                    '*******************************************************************
                    RaiseEvent StatusEvent($"Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' The connection is opened only after QuickBooks has answered, so a failed
                    ' query never touches the database.
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, $"Error Populating SalesReceipt Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' In this path AppendStartQuery runs before the "del" table reset, whereas
                    ' both block paths reset the tables first and call it afterwards.
                    Call AppendStartQuery(TableNameDB)

                    ' In "del" mode both tables are either recreated or emptied, depending on
                    ' gCreateTablesFromScratch; any other gAppendData value keeps the existing
                    ' rows.
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB & "lineret", gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                        DeleteRecordFromDB(TableNameDB)
                        DeleteRecordFromDB(TableNameDB & "lineret")
                    End If

                    ' Progress totals are reset to the receipts actually parsed, not the count
                    ' query's figure, so reported progress matches what is sent.
                    gtotalRecord = salesReceiptList.Count
                    gRecordSent = 0
                    ''Send data to storage on local database
                    SendResponseToDatabase(salesReceiptList)
                    ' A cancel during the write returns without AppendEndQuery, so the closing
                    ' step of the append never runs for a partial load.
                    If gCancel Then
                        Return False
                    End If
                    AppendEndQuery(TableNameDB)

                    Return True
                End If
            End If

            '*******************************************************************
            '                   Done
            '
            '*******************************************************************
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                ' Exact string match on QuickBooks' not-found text. Only that case is logged as a
                ' warning; every other failure is logged as an error. Both return False.
                glog.LogEntry(gWarning, $"SalesReceipt is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                Return False
            Else
                glog.LogEntry(gError, $"Error Populating  SalesReceipt   Table. " & gStatusMessage, gMyName)
                Return False
            End If
        Catch ex As Exception
            ' NewError records the table and method name alongside the message, so failures from
            ' each path can be told apart.
            glog.LogEntry(gError, $"Error Populating SalesReceipt  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Populate", ex.Message)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Runs the QuickBooks reader on a second thread and writes batches as they arrive on this one.
    ''' It has no declared return type, but it always returns a Boolean value.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        Dim TransType As String = ""
        ' Snapshot of the count from GetRecordCount, taken before the reader overwrites
        ' gtotalRecord. It is reduced by the nominal batch size per dequeued batch, not by each
        ' batch's real size. With 1200 and a batch size of 500 it goes 700, 200, -300, so the loop
        ' stops after the third batch.
        Dim recordsLeft = gtotalRecord
        Dim thrdGetRec As Threading.Thread = Nothing

        Try
            ' New queues and a zero counter for each run, so no batch left over from an earlier
            ' run is written again.
            mResponseQueue = New Queue(Of String)
            mSalesReceiptParsedQueue = New Queue(Of List(Of SalesReceipt))
            mRecordCount = 0

            salesReceiptList = New List(Of SalesReceipt)

            '*******************************************************************
            '                   Send request to QB
            '
            '*******************************************************************
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The reader starts before the database connection is opened, so fetching overlaps
            ' connection setup. The thread is aborted if the connection fails.
            thrdGetRec = New Threading.Thread(AddressOf GetRecordsFromQb)
            thrdGetRec.Start()
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, $"Error Populating SalesReceipt Table. NO database connection.", gMyName)
                thrdGetRec.Abort()
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The tables are cleared only once the first batch has been read from QuickBooks.
            If Not FirstBlockParsed(thrdGetRec, Function() mSalesReceiptParsedQueue.Count, TableNameQB) Then
                ' If no first batch arrives, the method returns before either table is deleted or
                ' recreated. CancelEvent is raised only when cancellation caused it.
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch Then
                'Delete table from database then create
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB & "lineret", gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                'Just wipes the table so it is empty.
                DeleteRecordFromDB(TableNameDB)
                DeleteRecordFromDB(TableNameDB & "lineret")
            End If
            ' Table reset happens before the append starts, the reverse of the order used in
            ' Populate.
            Call AppendStartQuery(TableNameDB)
            While True
                '************************************************************************
                ' IF they cancel then kill the thread and get out.
                '************************************************************************
                If gCancel Then
                    ' The reader is aborted so it stops calling QuickBooks once the user cancels.
                    thrdGetRec.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                'Wait until there is something in the QB Parsed Queue
                If mSalesReceiptParsedQueue.Count = 0 Then
                    ' With the queue empty and the reader finished, success depends on whether the
                    ' reader counted every record: for example, 1200 counted of 1200 exits
                    ' normally, while 900 of 1200 logs an error and returns False. Otherwise the
                    ' loop waits 10 ms and polls again.
                    If Not thrdGetRec.IsAlive AndAlso mSalesReceiptParsedQueue.Count = 0 Then
                        If mRecordCount >= gtotalRecord Then Exit While
                        glog.LogEntry(gError, $"Populate Block MultiThreat SalesReceipt  Table. Reader stopped before all records were read.", gMyName)
                        Return False
                    End If
                    Thread.Sleep(10)
                    Continue While
                End If
                RaiseEvent StatusEvent("Sending records to database")
                'Send data to storage on local database
                If gCancel Then
                    thrdGetRec.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Decremented before the batch is written, so the exit test below uses the count
                ' after this batch.
                recordsLeft -= gTask.AmountRecordsPerQuery
                ' Same lock object as the reader's Enqueue, so a dequeue never overlaps a
                ' concurrent enqueue.
                SyncLock mSalesReceiptParsedQueue
                    salesReceiptList = mSalesReceiptParsedQueue.Dequeue()
                End SyncLock
                SendResponseToDatabase(salesReceiptList)
                ' Dropping the reference lets the written batch be collected while the next one is
                ' awaited.
                salesReceiptList = New List(Of SalesReceipt)
                ' The loop may also end through the empty-queue branch above once the reader has
                ' stopped with all records counted.
                If recordsLeft <= 0 Then
                    Exit While
                End If
            End While

            If gCancel Then
                Return False
            End If
            ' Reached only when the loop ended without cancellation, closing the append opened
            ' before the loop.
            Call AppendEndQuery(TableNameDB)

            Return True

        Catch ex As Exception
            ' The reader is stopped on any failure so it does not keep filling the queue after
            ' this method has returned.
            If thrdGetRec IsNot Nothing Then thrdGetRec.Abort()
            glog.LogEntry(gError, $"Populate Block MultiThreat SalesReceipt  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message)
            TraceErrorSave(TableNameQB)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reader thread body. It starts the QuickBooks iterator, then keeps requesting continuation
    ''' batches, parsing each into a new list and enqueuing it. It returns on a blank first reply,
    ''' on cancellation or on error, and the main loop detects that through IsAlive.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim salesReceiptListTemp As New List(Of SalesReceipt)

        Try
            ' True starts a new iterator; later calls pass False and gIteratorID to continue it.
            GetRecordAndDataStart(TableNameQB, qbTableName.SalesReceipt, True)
            ' On a blank first reply the thread ends without enqueuing anything, so the waiting
            ' side sees a dead reader and an empty queue.
            If gResponse = "" Then
                glog.LogEntry(gError, $"ErrorGetRecordsFromQb SalesReceipt  Table. " & gStatusMessage, gMyName)
                Exit Sub
            End If
            mResponseQueue.Enqueue(gResponse)
            ' The total is taken from the first reply. For example, 500 returned with 700
            ' remaining gives 1200, and mRecordCount starts at 500.
            gtotalRecord = Integer.Parse(gRetCount) + (Integer.Parse(gIteratorRemainingCount))
            mRecordCount = Integer.Parse(gRetCount)
            ' Peek then Dequeue means the trace and the parser see the same reply.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkSalesReceiptQueryRs(salesReceiptListTemp, mResponseQueue.Dequeue, False)
            SyncLock mSalesReceiptParsedQueue
                mSalesReceiptParsedQueue.Enqueue(salesReceiptListTemp)
            End SyncLock
            ' A new list is used after enqueuing so the batch now owned by the writer is never
            ' modified by this thread.
            salesReceiptListTemp = New List(Of SalesReceipt)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then Exit Sub
            'Check to see if it needs more records
            While (mRecordCount < gtotalRecord)
                If gCancel Then Exit Sub
                ' Back-pressure: the reader pauses while more than ten parsed batches are waiting,
                ' which bounds memory when the database is slower than QuickBooks.
                While mSalesReceiptParsedQueue.Count > 10
                    Thread.Sleep(100)
                End While
                ' Continues the iterator started above; gRetCount and gIteratorID are refreshed by
                ' this call.
                GetRecordAndDataStart(TableNameQB, qbTableName.SalesReceipt, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                salesReceiptListTemp = New List(Of SalesReceipt)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkSalesReceiptQueryRs(salesReceiptListTemp, mResponseQueue.Dequeue, False)
                SyncLock mSalesReceiptParsedQueue
                    mSalesReceiptParsedQueue.Enqueue(salesReceiptListTemp)
                End SyncLock
                ' The count is advanced after the batch is queued. The main loop's completion test
                ' therefore never sees a count that covers a batch not yet in the queue.
                mRecordCount += Integer.Parse(gRetCount)
            End While
        Catch ex As Exception
            ' Aborts caused by the writing thread, and exceptions raised after cancellation, end
            ' the thread silently rather than being logged as errors.
            If ex.Message.Contains("Thread was being aborted") Or gCancel = True Then
                Exit Sub
            End If
            glog.LogEntry(gError, $"ErrorGetRecordsFromQb SalesReceipt  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Single-threaded iterator load. It writes the first batch, then repeatedly requests, parses
    ''' and writes continuation batches until the running count reaches the total from the first
    ''' reply.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Try
            gRecordSent = 0
            mRecordCount = 0

            salesReceiptList = New List(Of SalesReceipt)

            '*******************************************************************
            '                   Get the a response from QB
            '
            '*******************************************************************
            RaiseEvent StatusEvent($"Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            GetRecordAndDataStart(TableNameQB, qbTableName.SalesReceipt, True)
            RaiseEvent StatusEvent($"QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' FirstReplyIsGood checks the first iterator reply before anything is parsed or any
            ' table is reset.
            If Not FirstReplyIsGood(TableNameQB) Then Return False
            '*******************************************************************
            '                   Parse data from response
            '
            '*******************************************************************
            WalkSalesReceiptQueryRs(salesReceiptList, "", False)

            '*******************************************************************
            '                    Send data to storage on local database
            '
            '*******************************************************************
            RaiseEvent StatusEvent($"Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, $"Error Populating SalesReceipt Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Tables are reset only after the first batch has been fetched and parsed, so a failed
            ' first query leaves existing data in place.
            If gAppendData = "del" And gCreateTablesFromScratch Then
                'Delete table from database then create
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB & "lineret", gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                'Just wipes the table so it is empty.
                DeleteRecordFromDB(TableNameDB)
                DeleteRecordFromDB(TableNameDB & "lineret")
            End If

            Call AppendStartQuery(TableNameDB)

            'Send data to storage on local database
            SendResponseToDatabase(salesReceiptList)

            '*******************************************************************
            '                   Get additional records in query.
            '*******************************************************************
            'Find out how many more records are left then what exists to keep looping
            gtotalRecord = Integer.Parse(gRetCount) + (Integer.Parse(gIteratorRemainingCount))
            ' gtotalRecord, set on the line above, is the first reply's count plus the remainder.
            ' For example, 500 plus 700 gives 1200; replies of 500 and 200 then bring mRecordCount
            ' to 1000 and 1200, and the loop ends.
            mRecordCount += Integer.Parse(gRetCount)
            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            ' A reply returning fewer records than expected only slows progress; the loop runs
            ' until the count reaches the total.
            While mRecordCount < gtotalRecord

                '*******************************************************************
                '                   get records from QB
                '
                '*******************************************************************
                'Clearing out the list When we get a new section of entities.
                salesReceiptList = New List(Of SalesReceipt)
                ' Cancellation inside the loop returns before AppendEndQuery, leaving the append
                ' unfinished after earlier batches were written.
                RaiseEvent StatusEvent($"Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                GetRecordAndDataStart(TableNameQB, qbTableName.SalesReceipt, False, gIteratorID)
                RaiseEvent StatusEvent($"QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Counted as soon as the reply arrives, before parsing, so the trace below records
                ' records fetched rather than records written.
                mRecordCount += Integer.Parse(gRetCount)

                '*******************************************************************
                '                   Parse data from response
                '
                '*******************************************************************
                WalkSalesReceiptQueryRs(salesReceiptList, "", False)

                '*******************************************************************
                '                    Send data to storage on local database
                '
                '*******************************************************************
                RaiseEvent StatusEvent($"Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendResponseToDatabase(salesReceiptList)
                ' The trace stores the running count after each batch, so the last trace shows how
                ' far a failed run got.
                TracePopulateSave(TableNameQB, mRecordCount.ToString)

            End While
            If gCancel Then
                Return False
            End If
            Call AppendEndQuery(TableNameDB)

            Return True
        Catch ex As Exception
            glog.LogEntry(gError, $"Error Populating Block SalesReceipt  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlock", ex.Message)
            Return False
        End Try

    End Function

#End Region

#Region "Refresh"
    ''' <summary>
    ''' Applies QuickBooks changes without clearing tables. It returns True only when changed
    ''' receipts were written; a not-found reply is logged as info and still returns False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, $"Refreshing SalesReceipt Table.", gMyName)
            RaiseEvent StatusEvent($"Refreshing SalesReceipt Table.")
            gRecordSent = 0
            salesReceiptList = New List(Of SalesReceipt)

            RaiseEvent StatusEvent($"Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            '*******************************************************************
            '                   Send request to QB
            '
            '*******************************************************************
            RaiseEvent StatusEvent($"Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Deleted transactions are handled before the changed records are fetched.
            HandlesDeletedTxnFromQB()

            ' Unlike Populate there is no count or block path; all refreshed records come back in
            ' one reply and are parsed together.
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.SalesReceipt)
            RaiseEvent StatusEvent($"QuickBooks Queried")

            '*******************************************************************
            '                   Check the status of query
            '
            '*******************************************************************
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Was the response blank?  If yes then an error occured.
            If gResponse = "" Then
                'An error has occured when the data was requested.
                glog.LogEntry(gError, $"SalesReceipt: " & gStatusMessage, gMyName)
                Return False
            End If

            '*******************************************************************
            '                   Parse data from response
            '
            '*******************************************************************
            GetAttributes(TableNameQB)
            ' Any nonzero status falls to the message checks below, where both not-found texts
            ' count as "nothing to refresh" rather than as errors.
            If gStatusCode = "0" Then
                '*******************************************************************
                '                   Parse data from response
                '
                '*******************************************************************
                TraceRefreshSave(TableNameQB)
                WalkSalesReceiptQueryRs(salesReceiptList, "", False)

                '*******************************************************************
                '                   Save data to database
                '
                '*******************************************************************
                RaiseEvent StatusEvent($"Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Progress totals come from the parsed receipts, as in the single-request
                ' populate.
                gtotalRecord = salesReceiptList.Count
                gRecordSent = 0
                ''Stores the item ListID of every line in gTxnLineItemIDKEY.
                For Each t As SalesReceipt In salesReceiptList
                    For Each aSalesReceiptLineRet In t.salesReceiptLineRetList
                        ' Collects the item ListID of every line across all refreshed receipts,
                        ' once per line, before any row is written.
                        gTxnLineItemIDKEY.Add(aSalesReceiptLineRet.ItemRef_ListID)
                    Next
                Next
                ' The flag is set only around this write, so the TxnID lookup described at the
                ' field applies to refreshed rows but not to populate writes.
                mRefreshing = True
                SendResponseToDatabase(salesReceiptList)
                mRefreshing = False

                If gCancel Then
                    Return False
                End If
                Return True

            Else
                '*******************************************************************
                '                   Done
                '
                '*******************************************************************
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    ' gStatusMessage is matched exactly, so any other wording falls through to the
                    ' error branch.
                    glog.LogEntry(gInfo, $"SalesReceipt table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                    Return False
                ElseIf gStatusMessage = "SalesReceipt table. A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, gStatusMessage, gMyName)
                    Return False
                Else
                    glog.LogEntry(gError, $"Error Refreshing SalesReceipt table. " & gStatusMessage, gMyName)
                    Return False
                End If
            End If

        Catch ex As Exception
            glog.LogEntry(gError, $"Error Refreshing SalesReceipt table. " & ex.Message, gMyName)
            NewError(TableNameQB, "RefreshFromQB", ex.Message)
            Return False
        End Try
    End Function
#End Region
End Class
