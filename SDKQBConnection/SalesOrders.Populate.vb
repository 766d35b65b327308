' Copies QuickBooks SalesOrder records into the sales order database table and its two line
' tables, or hands them to a caller block by block. Populate asks QuickBooks for a count first,
' then loads small sets in one request and larger ones through an iterator, either in turn in
' PopulateBlock or with GetRecordsFromQb reading on a second thread while PopulateBlockMultiThreat
' writes. Those two threads share mSalesOrderParsedQueue, locked on each enqueue and dequeue, plus
' mRecordCount and gtotalRecord. Each step reads what the previous QuickBooks call left in shared
' globals such as gResponse, gRetCount, gStatusCode and gIteratorRemainingCount, and gCancel is
' checked between steps. RefreshFromQB sends only what the refresh request returns and records
' each line's item reference.
Imports Enumerations
Imports System.Data.SqlClient
Imports SDKDatabase
Imports System.Threading
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Partial Public Class SalesOrders

    ''' <summary>
    ''' Contnues to return the next block of records and the Data Block at the same time. It keeps going until no records remain
    ''' </summary>
    Public Function ContinueRecordAndDataBlock(Optional ByRef errorMsg As String = "", Optional ByRef TotalRecordNumber As Integer = 0, Optional ByRef ReturnedRecordNumber As Integer = 0, Optional ByRef RemainingRecordNumber As Integer = 0) As Queue(Of SalesOrder)
        ' Continues the iterator named by gIteratorID. Failures never escape as exceptions: every
        ' exit returns a queue, empty on error, cancel or completion, with errorMsg saying which.
        Try

            Dim salesOrderFullList As List(Of SalesOrder)
            Dim salesOrderBlockToReturn As Queue(Of SalesOrder)


            ' Without a connection nothing is queried and the caller gets an empty queue plus the
            ' message.
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("SalesOrder table: Error: No QuickBooks connection was found")
                Return New Queue(Of SalesOrder)
            End If



            ' gIteratorRemainingCount is held as a string and parsed here. Zero or less ends the
            ' run with errorMsg "Completed", which is how a caller tells the end of data from an
            ' error, since both return empty queues. A non-numeric value throws and is reported by
            ' the Catch.
            If Not Integer.Parse(gIteratorRemainingCount) > 0 Then

                errorMsg = "Completed"
                RaiseEvent StatusEvent("Completed")

                Return New Queue(Of SalesOrder)
            End If

            salesOrderFullList = New List(Of SalesOrder)
            salesOrderBlockToReturn = New Queue(Of SalesOrder)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of SalesOrder)
            End If


            ' Passing False with gIteratorID continues the existing iterator instead of starting a
            ' new one. The reply lands in gResponse, gRetCount and gIteratorRemainingCount.
            GetRecordAndDataStart(TableNameQB, qbTableName.SalesOrder, False, gIteratorID)
            TotalRecordNumber = gtotalRecord
            RemainingRecordNumber = Integer.Parse(gIteratorRemainingCount)
            ' mRecordCount is not reset here, so ReturnedRecordNumber is a running total rather
            ' than this block's size. Example: blocks of 100 and 100 report 100, then 200.
            mRecordCount += Integer.Parse(gRetCount)

            ReturnedRecordNumber = mRecordCount

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of SalesOrder)
            End If


            ' Parses the reply into a list, then copies it into the queue in the same order.
            WalkSalesOrderQueryRs(salesOrderFullList, gResponse, False, False)

            For Each entry In salesOrderFullList
                salesOrderBlockToReturn.Enqueue(entry)
            Next

            Return salesOrderBlockToReturn

        Catch ex As Exception
            errorMsg = "SalesOrder table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("SalesOrder table. ErrorExceptionMessage: " & ex.Message)
            Return New Queue(Of SalesOrder)
        End Try
    End Function


    Public Function Populate() As Boolean
        ' Chooses the load path from the record count. Only a set no larger than one query's size
        ' is loaded here in a single request.
        Try
            glog.LogEntry(gInfo, "Populating SalesOrder Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating SalesOrder Table.")


            gRecordSent = 0
            salesOrderList = New List(Of SalesOrder)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")



            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The count comes back as a string in gRetCount.
            GetRecordCount(TableNameQB, qbTableName.SalesOrder)

            ' A count of "0" skips loading and falls through to the status-message checks at the
            ' end, so it returns False.
            If gRetCount <> "0" Then

                ' If the count doesn't parse, control falls through to the single-request path
                ' below.
                If Integer.TryParse(gRetCount, gtotalRecord) Then
                    ' Example: with AmountRecordsPerQuery 100, a count of 250 goes to a block path
                    ' and a count of 80 stays here.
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

                SendRequestToQB(TableNameQB, qbTableName.SalesOrder)
                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' An empty reply means the request failed; gStatusMessage carries the reason.
                If gResponse = String.Empty Then
                    glog.LogEntry(gError, "SalesOrder: " & gStatusMessage, gMyName, False)
                    Return False
                End If


                ' Fills gStatusCode and gStatusMessage from the reply; only "0" goes on to load.
                GetAttributes(TableNameQB)

                If gStatusCode = "0" Then

                    TracePopulateSave(TableNameQB, "")


                    WalkSalesOrderQueryRs(salesOrderList, "", False, False)

                    RaiseEvent StatusEvent("Sending records to database")

                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' The database is opened only after the records are parsed, so a failed
                    ' QuickBooks read leaves the tables as they were.
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating SalesOrder Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    AppendStartQuery(TableNameDB)

                    ' In "del" mode all three tables are either recreated or emptied, so header
                    ' and line rows stay consistent. Any other gAppendData value appends to the
                    ' existing rows.
                    If gAppendData = "del" And gCreateTablesFromScratch = True Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "salesorderlineret", gConnectionString)
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "salesorderlinegroupret", gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                        DeleteRecordFromDB("salesorderlineret", True)
                        DeleteRecordFromDB("salesorderlinegroupret", True)
                    End If

                    ' Replaces the count from GetRecordCount with the number actually parsed.
                    gtotalRecord = salesOrderList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(salesOrderList)
                    ' A cancel during the send returns False without running AppendEndQuery.
                    If gCancel Then
                        Return False
                    End If
                    AppendEndQuery(TableNameDB)
                    Return True

                End If

            End If

            ' This exact status text is logged as a warning, not an error, but still returns
            ' False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "SalesOrder is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return False
            End If

            glog.LogEntry(gError, "Error Populating  SalesOrder   Table. " & gStatusMessage, gMyName, False)
            Return False

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating SalesOrder  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populating", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    Private Function PopulateBlockMultiThreat()
        Dim statusCode As String = ""
        ' grecordSentServer starts at the count Populate read and drops by one query's size per
        ' block written; it decides when the writer stops.
        Dim grecordSentServer As Integer = gtotalRecord
        Dim NewThread As Thread = Nothing
        Try
            ' The shared queues and counter are reset before the reader starts, because the reader
            ' fills them at once.
            mResponseQueue = New Queue(Of String)
            mSalesOrderParsedQueue = New Queue(Of List(Of SalesOrder))
            mRecordCount = 0
            salesOrderList = New List(Of SalesOrder)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The reader starts before the database opens, so QuickBooks reads overlap the
            ' connection setup.
            NewThread = New Thread(AddressOf GetRecordsFromQb)
            NewThread.Start()

            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating SalesOrder Table. NO database connection.", gMyName, False)
                ' The reader is aborted so it stops filling a queue nobody will drain.
                NewThread.Abort()
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The tables are cleared only once the first block has been read from QuickBooks.
            If Not FirstBlockParsed(NewThread, Function() mSalesOrderParsedQueue.Count, TableNameQB) Then
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If

            ' This runs only after the first block has been parsed, so a failed first read leaves
            ' the tables as they were.
            If gAppendData = "del" And gCreateTablesFromScratch = True Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "salesorderlineret", gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "salesorderlinegroupret", gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                DeleteRecordFromDB(TableNameDB, True)
                DeleteRecordFromDB("salesorderlineret", True)
                DeleteRecordFromDB("salesorderlinegroupret", True)
            End If

            AppendStartQuery(TableNameDB)


            Do While (True)

                If gCancel Then
                    NewThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' This polls until the reader thread has parsed at least one block. Once the reader
                ' has ended with nothing left to write, the loop ends; a reader that failed before
                ' reading every record ends the load without the end query.
                If mSalesOrderParsedQueue.Count = 0 Then
                    ' An empty queue with a live reader just waits 10 ms and polls again.
                    If Not NewThread.IsAlive AndAlso mSalesOrderParsedQueue.Count = 0 Then
                        ' Example: a reader that finished with mRecordCount 250 of 250 ends the
                        ' loop normally. If its first request failed, mRecordCount stays 0 below
                        ' the total and the load fails.
                        If mRecordCount >= gtotalRecord Then Exit Do
                        glog.LogEntry(gError, "Populate Block MultiThreat SalesOrder  Table. Reader stopped before all records were read.", gMyName, False)
                        Return False
                    End If
                    Thread.Sleep(10)
                    Continue Do
                End If

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    NewThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Example: 250 records at 100 per query go 250, 150, 50, -50, so the loop exits
                ' after the third block.
                grecordSentServer -= gTask.AmountRecordsPerQuery

                ' Locks the same object the reader locks when it enqueues.
                SyncLock mSalesOrderParsedQueue
                    salesOrderList = mSalesOrderParsedQueue.Dequeue
                End SyncLock
                SendResponseToDatabase(salesOrderList)
                ' A fresh list is used so the block just written is not reused.
                salesOrderList = New List(Of SalesOrder)

                If grecordSentServer <= 0 Then Exit Do

            Loop

            ' A cancel during the last send skips AppendEndQuery.
            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)

            Return True

        Catch ex As Exception
            ' Any failure aborts the reader so it does not keep querying QuickBooks.
            If NewThread IsNot Nothing Then
                NewThread.Abort()
            End If
            glog.LogEntry(gError, "Populate Block MultiThreat SalesOrder  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "", Nothing)
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs on the second thread: reads every block through one iterator and queues each parsed
    ''' list for PopulateBlockMultiThreat.
    ''' </summary>
    Private Sub GetRecordsFromQb()


        Dim salesOrderBlockToSend As New List(Of SalesOrder)
        Try

            ' True starts a new iterator; gIteratorID then identifies it for the later calls.
            GetRecordAndDataStart(TableNameQB, qbTableName.SalesOrder, True)
            ' Exits with nothing queued, so the writer finds a dead thread with mRecordCount 0 and
            ' reports the failure.
            If gResponse = "" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb SalesOrder  Table. " & gStatusMessage, gMyName)
                Exit Sub
            End If
            ' Each raw reply passes through mResponseQueue: it is peeked for the trace, then
            ' dequeued for parsing.
            mResponseQueue.Enqueue(gresponse)
            ' Total is this block plus what remains. Example: 100 returned and 150 remaining give
            ' 250, which replaces the count Populate read.
            gtotalRecord = CInt(gRetCount) + gIteratorRemainingCount
            mRecordCount = CInt(gRetCount)

            TracePopulateSave(TableNameQB, mResponseQueue.Peek())
            WalkSalesOrderQueryRs(salesOrderBlockToSend, mResponseQueue.Dequeue())
            SyncLock mSalesOrderParsedQueue
                mSalesOrderParsedQueue.Enqueue(salesOrderBlockToSend)
            End SyncLock

            ' A new list is needed because the enqueued one now belongs to the writer.
            salesOrderBlockToSend = New List(Of SalesOrder)
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                Exit Sub
            End If

            ' Reads blocks until the counted records reach the total.
            Do While (mRecordCount < gtotalRecord)

                If gCancel Then
                    Exit Sub
                End If
                ' This throttles the reader while more than 10 parsed blocks are waiting.
                Do While (mSalesOrderParsedQueue.Count > 10)
                    Thread.Sleep(100)
                Loop

                ' gIteratorID continues the iterator started above.
                GetRecordAndDataStart(TableNameQB, qbTableName.SalesOrder, False, gIteratorID)

                mResponseQueue.Enqueue(gresponse)

                ' Each block again gets its own list, since the previous one may still be waiting
                ' in the queue.
                salesOrderBlockToSend = New List(Of SalesOrder)
                TracePopulateSave(TableNameQB, mResponseQueue.Peek())
                WalkSalesOrderQueryRs(salesOrderBlockToSend, mResponseQueue.Dequeue())
                SyncLock mSalesOrderParsedQueue
                    mSalesOrderParsedQueue.Enqueue(salesOrderBlockToSend)
                End SyncLock
                ' Counted after enqueuing. Example: with a total of 250, the loop adds 100, then
                ' 50, reaches 250 and stops.
                mRecordCount += CInt(gRetCount)


            Loop

        Catch ex As Exception
            ' An abort from the writer or a cancel ends the thread without logging an error.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then Exit Sub
            glog.LogEntry(gError, "ErrorGetRecordsFromQb SalesOrder  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Reads and writes blocks in turn on one thread, each reply written before the next is
    ''' requested.
    ''' </summary>
    Private Function PopulateBlock() As Boolean

        Try
            gRecordSent = 0
            mRecordCount = 0
            salesOrderList = New List(Of SalesOrder)
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If


            ' True starts a new iterator; later calls continue it through gIteratorID.
            GetRecordAndDataStart(TableNameQB, qbTableName.SalesOrder, True)
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If


            ' A rejected first reply returns before the database is opened, so no table is
            ' cleared.
            If Not FirstReplyIsGood(TableNameQB) Then Return False

            WalkSalesOrderQueryRs(salesOrderList)

            RaiseEvent StatusEvent("Sending records to database")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating SalesOrder Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Tables are reset only after the first block has been read and parsed.
            If gAppendData = "del" And gCreateTablesFromScratch = True Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "salesorderlineret", gConnectionString)
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, "salesorderlinegroupret", gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                DeleteRecordFromDB(TableNameDB, True)
                DeleteRecordFromDB("salesorderlineret", True)
                DeleteRecordFromDB("salesorderlinegroupret", True)
            End If

            AppendStartQuery(TableNameDB)

            SendResponseToDatabase(salesOrderList)

            ' Example: 100 returned and 150 remaining give a total of 250, with mRecordCount at
            ' 100.
            gtotalRecord = CInt(gRetCount) + gIteratorRemainingCount
            mRecordCount += CInt(gRetCount)

            ' Traces the running count of records read so far.
            TracePopulateSave(TableNameQB, mRecordCount.ToString())

            Do While (mRecordCount < gtotalRecord)

                salesOrderList = New List(Of SalesOrder)

                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                GetRecordAndDataStart(TableNameQB, qbTableName.SalesOrder, False, gIteratorID)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Counted before parsing, so the loop condition uses records read rather than
                ' records written.
                mRecordCount += CInt(gRetCount)

                WalkSalesOrderQueryRs(salesOrderList)

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendResponseToDatabase(salesOrderList)

                TracePopulateSave(TableNameQB, mRecordCount.ToString())

            Loop

            ' A cancel during the final send skips AppendEndQuery.
            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)

            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block SalesOrder  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Populating Block", ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends only what the refresh request returns. Unlike Populate, it never clears tables and
    ''' does not call AppendStartQuery or AppendEndQuery.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing SalesOrder Table.", gMyName, False)

            RaiseEvent StatusEvent("Refreshing SalesOrder Table.")


            gRecordSent = 0
            salesOrderList = New List(Of SalesOrder)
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

            HandlesDeletedTxnFromQB() ''' MUST run before the SendRequest to QB
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.SalesOrder)
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' An empty reply means the request failed; gStatusMessage carries the reason.
            If gResponse = String.Empty Then
                glog.LogEntry(gError, "SalesOrder: " & gStatusMessage, gMyName, False)
                Return False
            End If

            ' Fills gStatusCode and gStatusMessage from the reply; only "0" is written to the
            ' database.
            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then

                TraceRefreshSave(TableNameQB)

                WalkSalesOrderQueryRs(salesOrderList, "", False, False)

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                gtotalRecord = salesOrderList.Count
                gRecordSent = 0

                ''' Adding the new list item ID to the global TxnLineItemID.
                ''' We need to check if the LineItemID of other transactions is on this Txn, cause if true, the other transaction type, needs to be updated on the DB
                For Each order As SalesOrder In salesOrderList
                    For Each salesOrderLine As SalesOrderLineRet In order.salesOrderLineRetList
                        ' The value added is each line's ItemRef_ListID, once for every line of
                        ' every returned order.
                        gTxnLineItemIDKEY.Add(salesOrderLine.ItemRef_ListID)
                    Next
                Next

                ' mRefreshing is True only for the duration of this send.
                mRefreshing = True
                SendResponseToDatabase(salesOrderList)
                mRefreshing = False
                If gCancel Then
                    Return False
                End If
                Return True

            Else

                ' Both "no matching object" texts are logged as information, meaning nothing
                ' changed; False here means nothing was written, not necessarily that a failure
                ' occurred.
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, "SalesOrder table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                    Return False
                End If


                If gStatusMessage = "SalesOrder table. A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                    Return False
                End If

                glog.LogEntry(gError, "Error Refreshing SalesOrder table. " & gStatusMessage, gMyName, False)
                Return False

            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing SalesOrder table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Refreshing", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

End Class
