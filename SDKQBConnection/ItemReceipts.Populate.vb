' Loads QuickBooks ItemReceipt transactions into a database table and keeps that table current
' with later changes and deletions. Populate asks for a record count first. It then either sends
' one request or hands off to one of two block loaders: PopulateBlock, which pages through an
' iterator in sequence, or PopulateBlockMultiThreat, which runs GetRecordsFromQb on a background
' thread and receives parsed lists through a locked queue. Every request and parse goes through
' shared globals such as gResponse, gRetCount, gIteratorRemainingCount, gStatusCode and gCancel,
' so each step reads whatever the call before it left there, and the call order cannot be
' rearranged. RefreshFromQB removes deleted transactions first, then writes the changed ones with
' mRefreshing set.
Imports System.Threading
Imports SDKQBConnection.Core
Imports Enumerations

Partial Public Class ItemReceipts

#Region "Class Specific Code"

    'Constants

    'For Processing

    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating ItemReceipt Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating ItemReceipt Table.")

            ' The sent-record counter and the result list are reset so that a previous run's
            ' progress and rows do not carry into this one.
            gRecordSent = 0
            itemReceiptList = New List(Of ItemReceipt)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The count comes back as text in gRetCount, which the checks below read.
            GetRecordCount(TableNameQB, qbTableName.ItemReceipt)

            ' A count of "0" skips every request and drops to the status-message check at the end,
            ' which returns False.
            If gRetCount <> "0" Then

                ' A count above the per-query limit goes to a block loader. For example, 2,500
                ' records with 1,000 per query is loaded in blocks, while 800 falls through to a
                ' single request. A count that fails to parse leaves gtotalRecord at 0 and also
                ' takes the single request.
                If Int32.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        If gPopulateMultiThreading Then Return PopulateBlockMultiThreat()
                        Return PopulateBlock()
                    End If
                End If

                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendRequestToQB(TableNameQB, qbTableName.ItemReceipt)
                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' An empty response means the request itself failed, and gStatusMessage carries
                ' the reason that is logged.
                If gResponse = "" Then
                    glog.LogEntry(gError, "ItemReceipt: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                'Get attributes
                GetAttributes(TableNameQB)
                ' Only status code "0" loads data; any other code falls out of these blocks to the
                ' status-message check below.
                If gStatusCode = "0" Then

                    'Walk the response and load the objects
                    TracePopulateSave(TableNameQB, "")
                    ' No response text is passed here, unlike the threaded reader, so this walk
                    ' works from the state left by the SendRequestToQB call above.
                    WalkItemReceiptQueryRs(itemReceiptList, "", False, False)

                    'Send the response to the database
                    RaiseEvent StatusEvent("Sending records to database")

                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating ItemReceipt Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' On this single-request path the start query runs before the table is rebuilt
                    ' or cleared, whereas both block loaders clear the table first.
                    AppendStartQuery(TableNameDB)

                    'Create a table in the database if needed
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        ' With gAppendData "del", the table is either recreated from scratch or
                        ' emptied of its rows; any other mode appends to the existing rows.
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If


                    'Send the response to the database
                    gtotalRecord = itemReceiptList.Count
                    ' gtotalRecord is reset to the number of parsed objects so that progress
                    ' counts the rows actually being written.
                    gRecordSent = 0
                    SendResponseToDatabase(itemReceiptList)

                    ' A cancel during the write returns before AppendEndQuery, so the end query is
                    ' skipped.
                    If gCancel Then Return False
                    AppendEndQuery(TableNameDB)
                    Return True
                End If

            End If

            ' A no-match reply is logged only as a warning, since the table may be empty or
            ' unsupported, while any other message is an error; both return False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "ItemReceipt is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Populating  ItemReceipt   Table. " & gStatusMessage, gMyName, False)
                Return False
            End If

        Catch ex As Exception
            ' Exceptions are logged and recorded with NewError, and the caller gets False instead
            ' of the exception.
            glog.LogEntry(gError, "Error Populating ItemReceipt  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populate", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes blocks to the database while GetRecordsFromQb fetches and parses them on another
    ''' thread. The table is touched only after the first parsed block arrives, and each block is
    ''' dequeued under the same lock the reader uses to enqueue it.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        Dim Response As String = ""
        ' This local copy is the loop's budget. It drops by AmountRecordsPerQuery for every block
        ' written. For example, 2,500 records at 1,000 per query go to 1,500, then 500, then -500,
        ' so the loop ends after the third block.
        Dim totalRecord As Integer = gtotalRecord
        Dim t As Thread = Nothing

        Try
            ' Fresh queues and a zero count give the reader thread an empty state on every run.
            mResponseQueue = New Queue(Of String)
            mItemReceiptParsedQueue = New Queue(Of List(Of ItemReceipt))
            mRecordCount = 0
            itemReceiptList = New List(Of ItemReceipt)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Start thread to populate responses
            t = New Thread(AddressOf GetRecordsFromQb)
            t.Start()
            ' The table is cleared only once the reader has parsed its first block.
            If Not FirstBlockParsed(t, Function() mItemReceiptParsedQueue.Count, TableNameQB) Then
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If

            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating ItemReceipt Table. NO database connection.", gMyName, False)
                ' The reader is aborted so it stops querying QuickBooks once the load has been
                ' abandoned.
                t.Abort()
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Create a table in the database if needed
            If (gAppendData = "del") And (gCreateTablesFromScratch = True) Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf (gAppendData = "del") And (gCreateTablesFromScratch = False) Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            AppendStartQuery(TableNameDB)
            ' while 1 - process what is in the queue, remove what was processed from the total's to go.
            ' If totalRecord reaches 0 then stop.
            While 1
                ' cancel button was pressed - stops the thread and close the function.
                If gCancel Then
                    t.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                ElseIf mItemReceiptParsedQueue.Count = 0 Then
                    ' No parsed batch is ready yet, so wait briefly and loop again until the
                    ' fetching thread enqueues one. Once that thread has ended with nothing left
                    ' to write, the loop ends; a thread that failed before reading every record
                    ' ends the load without the end query.
                    If Not t.IsAlive AndAlso mItemReceiptParsedQueue.Count = 0 Then
                        ' The reader overwrote gtotalRecord with the first reply's count plus the
                        ' iterator's remaining count, so this check uses the reader's figure, not
                        ' the count Populate obtained.
                        If mRecordCount >= gtotalRecord Then Exit While
                        glog.LogEntry(gError, "Populate Block MultiThreat ItemReceipt  Table. Reader stopped before all records were read.", gMyName, False)
                        Return False
                    End If
                    ' Polls every 10 ms while waiting for the next parsed block.
                    Thread.Sleep(10)
                    Continue While
                End If

                RaiseEvent StatusEvent("Sending records to database")

                ' cancel button was pressed - stops the thread and close the function.
                If gCancel Then
                    t.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Subtract the total record that we gct 
                totalRecord -= gTask.AmountRecordsPerQuery
                ' The dequeue takes the same lock as the reader's enqueue, because Queue(Of T) is
                ' not synchronised on its own.
                SyncLock mItemReceiptParsedQueue
                    itemReceiptList = mItemReceiptParsedQueue.Dequeue()
                End SyncLock
                SendResponseToDatabase(itemReceiptList)
                ' A new list is started after each write so the block just written is not reused.
                itemReceiptList = New List(Of ItemReceipt)
                ' Once totalRecord is at or below zero, every expected block has been written.
                If totalRecord <= 0 Then
                    Exit While
                End If
            End While
            If gCancel Then Return False
            AppendEndQuery(TableNameDB)
            Return True

        Catch ex As Exception
            ' The reader is aborted on any failure here so it does not keep filling a queue that
            ' nothing drains.
            If t IsNot Nothing Then t.Abort()
            glog.LogEntry(gError, "Populate Block MultiThreat ItemReceipt  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "", Nothing)
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs on the background thread. It fetches the first page, sets gtotalRecord and mRecordCount
    ''' from that reply, then follows the iterator page by page. Each page is parsed into a new list
    ''' and enqueued under the queue's lock for PopulateBlockMultiThreat to write.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim itemReceiptResponseList As List(Of ItemReceipt) = New List(Of ItemReceipt)
        Try
            'Bring back the first record
            GetRecordAndDataStart(TableNameQB, qbTableName.ItemReceipt, True, "")
            ' If the first reply is empty, the thread ends without enqueuing anything, and the
            ' consumer then finds a dead thread with an empty queue.
            If gResponse = "" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb ItemReceipt  Table. " & gStatusMessage, gMyName, False)
                Exit Sub
            End If
            mResponseQueue.Enqueue(gResponse)
            ' The expected total is the records returned plus those still remaining. For example,
            ' 1,000 returned and 1,500 remaining gives 2,500.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)
            ' Peek lets the trace save the response text before Dequeue removes it for parsing.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek())
            WalkItemReceiptQueryRs(itemReceiptResponseList, mResponseQueue.Dequeue(), False, False)
            SyncLock mItemReceiptParsedQueue
                mItemReceiptParsedQueue.Enqueue(itemReceiptResponseList)
            End SyncLock
            ' A new list is started so the list already queued is never changed after the writer
            ' can see it.
            itemReceiptResponseList = New List(Of ItemReceipt)
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then Exit Sub
            'Bring back iterator the rest of the records
            While mRecordCount < gtotalRecord
                If gCancel Then Exit Sub
                ' This is back-pressure. While more than 10 parsed blocks are waiting, the reader
                ' sleeps in 100 ms steps until the writer catches up, which keeps memory use
                ' bounded.
                While mItemReceiptParsedQueue.Count > 10
                    Thread.Sleep(100)
                End While
                ' Passing False with gIteratorID continues the iterator that the first call
                ' opened, rather than starting a new query.
                GetRecordAndDataStart(TableNameQB, qbTableName.ItemReceipt, False, gIteratorID)

                mResponseQueue.Enqueue(gResponse)

                itemReceiptResponseList = New List(Of ItemReceipt)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek())
                WalkItemReceiptQueryRs(itemReceiptResponseList, mResponseQueue.Dequeue(), False, False)
                SyncLock mItemReceiptParsedQueue
                    mItemReceiptParsedQueue.Enqueue(itemReceiptResponseList)
                End SyncLock
                ' Each page's returned count is added, and the loop stops once the running total
                ' reaches gtotalRecord.
                mRecordCount += Integer.Parse(gRetCount)
            End While

        Catch ex As Exception
            ' An abort from the consumer thread or a user cancel ends the thread quietly, without
            ' an error entry.
            If ex.Message().Contains("Thread was being aborted") Or gCancel Then
                Exit Try
            End If

            glog.LogEntry(gError, "ErrorGetRecordsFromQb ItemReceipt  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Sequential block load. It reads one iterator page, writes it, and repeats until the running
    ''' count reaches the total reported by the first reply.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Try
            gRecordSent = 0
            mRecordCount = 0
            itemReceiptList = New List(Of ItemReceipt)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Bring back the first record
            GetRecordAndDataStart(TableNameQB, qbTableName.ItemReceipt, True, "")
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The first page is parsed before any table change, so a bad first reply leaves the
            ' table untouched.
            WalkItemReceiptQueryRs(itemReceiptList, "", False, False)
            RaiseEvent StatusEvent("Sending records to database")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The table is cleared only once the first reply is known good.
            If Not FirstReplyIsGood(TableNameQB) Then Return False
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating ItemReceipt Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Create a table in the database if needed
            If (gAppendData = "del") And (gCreateTablesFromScratch = True) Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf (gAppendData = "del") And (gCreateTablesFromScratch = False) Then
                DeleteRecordFromDB(TableNameDB, True)
            End If


            AppendStartQuery(TableNameDB)

            SendResponseToDatabase(itemReceiptList)
            ' These globals still hold the first reply's values because no request has run since,
            ' so the total is first-page count plus remaining count.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)
            ' The trace records the running count of records read so far.
            TracePopulateSave(TableNameQB, mRecordCount.ToString())
            While mRecordCount < gtotalRecord
                itemReceiptList = New List(Of ItemReceipt)

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                'Bring back iterator the rest of the records
                GetRecordAndDataStart(TableNameQB, qbTableName.ItemReceipt, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The page's count is added before its records are written, so the loop condition
                ' already reflects this page on the next pass.
                mRecordCount += Integer.Parse(gRetCount)
                WalkItemReceiptQueryRs(itemReceiptList, "", False, False)

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendResponseToDatabase(itemReceiptList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString())
            End While
            If gCancel Then Return False
            AppendEndQuery(TableNameDB)
            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block ItemReceipt  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlock", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

#End Region

#Region "Refresh Methods"

    ''' <summary>
    ''' Refresh of changed records. Returns True only when a changed batch was written; every other
    ''' outcome, cancels included, falls through to Return False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean

        Try
            glog.LogEntry(gInfo, "Refreshing ItemReceipt Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing ItemReceipt Table.")

            gRecordSent = 0
            itemReceiptList = New List(Of ItemReceipt)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                ' Exit Try leads to the final Return False, so a cancel here reports failure.
                Exit Try
            End If

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Try
            End If

            ' Deleted transactions are removed before the changed records are requested and
            ' written.
            HandlesDeletedTxnFromQB()
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.ItemReceipt)
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Try
            End If

            If gResponse = "" Then
                glog.LogEntry(gError, "ItemReceipt: " & gStatusMessage, gMyName, False)
                Exit Try
            End If

            'Get attributes
            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then

                'Walk the response and load the objects
                TraceRefreshSave(TableNameQB)
                WalkItemReceiptQueryRs(itemReceiptList, "", False, False)

                'Send the response to the database
                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Try
                End If

                'Send the response to the database
                gtotalRecord = itemReceiptList.Count
                gRecordSent = 0

                ' The item ListID of every line of every receipt is added to the shared
                ' gTxnLineItemIDKEY list before the write.
                For Each Item As ItemReceipt In itemReceiptList
                    For Each line As ItemLineRet In Item.itemLineRetList
                        gTxnLineItemIDKEY.Add(line.ItemRef_ListID)
                    Next
                Next

                ' The flag is set only for the duration of this write, marking it as a refresh
                ' rather than a populate.
                mRefreshing = True
                SendResponseToDatabase(itemReceiptList)
                mRefreshing = False
                If gCancel Then Return False
                Return True

            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "ItemReceipt table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
            ElseIf gStatusMessage = "ItemReceipt table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
            Else
                glog.LogEntry(gError, "Error Refreshing ItemReceipt table. " & gStatusMessage, gMyName, False)
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing ItemReceipt table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "RefreshFromQB", ex.Message, "", Nothing)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Removes database rows for ItemReceipt transactions that QuickBooks reports as deleted. For
    ''' each TxnID, the child tables and the item list entry are removed before the parent row.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Dim deleted As Boolean
        Try

            'Gets all the records deleted from QB
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.ItemReceipt)

            'Gets the error if it occurs
            GetAttributesTxnDeleted()
            If gStatusCode = "0" Then

                'First Load the Data
                WalkTxnDeletedRetQueryRs()
                ' deleted is reset once before the loop and read after each parent delete, so each
                ' log entry depends on what DeleteTxnRecordFromDB reports back through it.
                deleted = False
                For Each txn As TxnDeletedRet In gTxnDeletedRetList

                    'Handles the child records
                    DeleteChildRecordFromDB("linkedtxnret", txn.TxnID)
                    DeleteChildRecordFromDB("expenselineret", txn.TxnID)
                    DeleteChildRecordFromDB("itemlineret", txn.TxnID)
                    DeleteChildRecordFromDB("itemgrouplineret", txn.TxnID)
                    DeleteListRecordFromDB("items", txn.TxnID, False)

                    'Finally handles the parent Record
                    DeleteTxnRecordFromDB(TableNameDB, txn.TxnID, deleted)
                    If deleted Then
                        glog.LogEntry(gInfo, txn.PrintData(), "TxnDeleted", False)
                    End If

                Next

            End If

            'Error handler
        Catch ex As Exception
            ' A failure here is logged and recorded, and RefreshFromQB still goes on to query the
            ' changed records.
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB ItemReceipt table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "", Nothing)
        End Try
    End Sub

#End Region

End Class
