' Copies QuickBooks transaction records into a database table, either as a full load (threaded or
' single-threaded, block by block) or as a refresh of deleted and changed records. In the threaded
' load, GetRecordsFromQb runs on its own thread, fetching replies, parsing each into a List(Of
' Transaction) and queueing it on mTransactionParsedQueue, while PopulateBlockMultiThreat dequeues
' those lists and writes them through SendResponseToDatabase. The two threads share
' mTransactionParsedQueue, mRecordCount and gtotalRecord, and both check gCancel to stop early.
' Each full load clears or recreates the table when gAppendData is "del", then brackets its writes
' between AppendStartQuery and AppendEndQuery, skipping the end query on cancel or failure.
Imports System.Threading
Imports Enumerations

Partial Public Class Transactions


#Region "Member Variables"


#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns True only after the blocks have been written and AppendEndQuery has run; a cancel, a
    ''' failed connection, a producer that stops short or an exception returns False.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        Dim Response As String = ""
        ' loopValue starts from gtotalRecord as it stands on entry and drops by
        ' gTask.AmountRecordsPerQuery per written block; with 2500 and 1000 it goes 1500, 500,
        ' then -500, so three blocks are written before the loop ends.
        Dim loopValue As Integer = gtotalRecord
        Dim t As Thread = Nothing
        Try
            ' Fresh queues and a zero count for each run, so blocks left from an earlier run are
            ' never written again.
            mResponseQueue = New Queue(Of String)
            mTransactionParsedQueue = New Queue(Of List(Of Transaction))
            mRecordCount = 0
            transactionList = New List(Of Transaction)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is cleared or recreated only once the first block has been parsed and the
            ' connection is open, so a failed query or connection leaves the existing rows in place.
            t = New Thread(AddressOf GetRecordsFromQb)
            'start the thread which get the data from quickbook.
            t.Start()
            ' Nothing has been cleared or written when this returns False, so the run ends with
            ' the table as it was.
            If Not FirstBlockParsed(t, Function() mTransactionParsedQueue.Count, TableNameQB) Then
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If

            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating Transaction Table. NO database connection.", gMyName, False)
                ' The producer is aborted because its blocks can no longer be written anywhere.
                t.Abort()
                RaiseEvent CancelEvent()
                Return False
            End If

            ' With "del" the old rows go before the first block is written: the table is recreated
            ' when gCreateTablesFromScratch is set, otherwise its rows are deleted; any other
            ' gAppendData value keeps the existing rows and appends.
            If gAppendData = "del" And gCreateTablesFromScratch = True Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If
            Call AppendStartQuery(TableNameDB)

            Do
                'waiting for the event raised from the qb populate response
                Do
                    If gCancel Then
                        ' Aborting stops further QuickBooks requests; GetRecordsFromQb treats the
                        ' abort message as a quiet exit rather than an error.
                        t.Abort()
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' The wait polls in 10 ms steps and ends early only once the producer thread
                    ' has ended, since a dead thread will queue nothing more.
                    If mTransactionParsedQueue.Count = 0 Then
                        If Not t.IsAlive AndAlso mTransactionParsedQueue.Count = 0 Then Exit Do
                        Thread.Sleep(10)
                    End If
                Loop While mTransactionParsedQueue.Count = 0
                ' The producer has ended with nothing left to write: the load ends, without the
                ' end query when the producer failed before reading every record.
                If mTransactionParsedQueue.Count = 0 Then
                    ' mRecordCount reaching gtotalRecord tells a producer that finished from one
                    ' that returned early, such as after a bad reply or a logged exception.
                    If mRecordCount >= gtotalRecord Then Exit Do
                    glog.LogEntry(gError, "Populate Block MultiThreat Transaction  Table. Producer stopped before all records were read.", gMyName, False)
                    Return False
                End If


                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    t.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                '  increment the record process
                loopValue -= gTask.AmountRecordsPerQuery

                ' Dequeue is locked on the same queue object the producer locks around Enqueue.
                SyncLock mTransactionParsedQueue
                    transactionList = mTransactionParsedQueue.Dequeue()
                End SyncLock

                'send the message to send to db.
                Call SendResponseToDatabase(transactionList)
                ' A new list is made so the one just handed to SendResponseToDatabase is not
                ' reused for the next block.
                transactionList = New List(Of Transaction)
            Loop While loopValue > 0
            ' A cancel raised during the last write still skips the end query.
            If gCancel Then
                Return False
            End If
            Call AppendEndQuery(TableNameDB)
            Return True

        Catch ex As Exception
            ' Stops the producer so it does not keep querying QuickBooks for blocks that will
            ' never be written.
            If t IsNot Nothing Then t.Abort()
            glog.LogEntry(gError, "Populate Block MultiThreat Transaction  Table. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "", Nothing)
            Call TraceErrorSave(TableNameQB, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Producer for PopulateBlockMultiThreat: it never writes to the database, only fills
    ''' mTransactionParsedQueue, and any return (bad reply, cancel, end of records) is seen by the
    ''' consumer as the thread no longer being alive.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim transactionList As New List(Of Transaction)

        Try
            Call GetRecordAndDataStart(TableNameQB, qbTableName.TRANSACTION, True, "")
            If gResponse <> "" Then Call GetAttributes(TableNameQB)
            ' An empty reply or a status code other than "0" ends the thread before anything is
            ' queued.
            If gResponse = "" OrElse gStatusCode <> "0" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb Transaction  Table. " & gStatusMessage, gMyName, False)
                Return
            End If

            'add to the response queue.
            mResponseQueue.Enqueue(gResponse)
            ' The total is the count in this reply plus the count the reply reports as remaining:
            ' 1000 returned and 4000 remaining give 5000, and the loop below runs until
            ' mRecordCount reaches it.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)
            ' Peek hands the raw reply to the trace before Dequeue takes it off for parsing, so
            ' mResponseQueue holds at most this one reply at a time.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            Call WalkTransactionQueryRs(transactionList, mResponseQueue.Dequeue)  ' Store response in object list

            SyncLock mTransactionParsedQueue
                mTransactionParsedQueue.Enqueue(transactionList)
            End SyncLock
            transactionList = New List(Of Transaction)

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then Return
            ' Before each further request the producer sleeps in 100 ms steps while more than 10
            ' parsed blocks wait, which bounds how far it runs ahead of the database writes.
            While mRecordCount < gtotalRecord
                If gCancel Then Return
                'wait until parsed blocks are no more than 10 then query the quickbook again
                While mTransactionParsedQueue.Count > 10
                    'sleep
                    Thread.Sleep(100)
                End While
                'query qb
                Call GetRecordAndDataStart(TableNameQB, qbTableName.TRANSACTION, False, gIteratorID)
                ' gResponse comes from the request just above, which passes False and the
                ' gIteratorID left by the previous reply, where the first request passed True and
                ' an empty string.
                mResponseQueue.Enqueue(gResponse)

                transactionList = New List(Of Transaction)
                'parse the message 
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                Call WalkTransactionQueryRs(transactionList, mResponseQueue.Dequeue)  ' Store response in object list
                'add to the parse queue
                SyncLock mTransactionParsedQueue
                    mTransactionParsedQueue.Enqueue(transactionList)
                End SyncLock
                ' The count grows only after the block is queued, so the consumer may see a block
                ' whose records are not yet counted; it reads mRecordCount only after this thread
                ' has ended.
                mRecordCount += Integer.Parse(gRetCount)
            End While

        Catch ex As Exception
            ' An abort from PopulateBlockMultiThreat, or a cancel, ends the thread without
            ' logging; any other exception is logged and recorded with NewError.
            If ex.Message.Contains("Thread was being aborted") Or gCancel = True Then
                Return
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb Transaction  Table. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Single-threaded form of the same load: each block is fetched, parsed and written before the
    ''' next request, so no queue or second thread is involved.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Try
            gRecordSent = 0
            mRecordCount = 0
            transactionList = New List(Of Transaction)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            Call GetRecordAndDataStart(TableNameQB, qbTableName.TRANSACTION, True, "")
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The first reply is checked, and the connection opened, before the table is cleared.
            If Not FirstReplyIsGood(TableNameQB) Then Return False

            ' gResponse from the first request is parsed only after FirstReplyIsGood has accepted
            ' it.
            Call WalkTransactionQueryRs(transactionList, gResponse)  ' Store response in object list
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating Transaction Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If

            If gAppendData = "del" And gCreateTablesFromScratch = True Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If
            AppendStartQuery(TableNameDB)
            ' The first block is written before gtotalRecord is computed; gRetCount and
            ' gIteratorRemainingCount still hold the first reply's values here because no other
            ' request has run.
            Call SendResponseToDatabase(transactionList)

            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)
            ' Unlike the threaded load, the trace here receives the running record count rather
            ' than the raw reply.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            While mRecordCount < gtotalRecord
                transactionList = New List(Of Transaction)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                Call GetRecordAndDataStart(TableNameQB, qbTableName.TRANSACTION, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' SendResponseToDatabase logs its own errors, so a failed block write does not
                ' stop this loop; the next request still follows gIteratorID.
                mRecordCount += Integer.Parse(gRetCount)
                Call WalkTransactionQueryRs(transactionList, gResponse)  ' Store response in object list
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                Call SendResponseToDatabase(transactionList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            End While

            If gCancel Then
                Return False
            End If
            Call AppendEndQuery(TableNameDB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block Transaction  Table. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "Error Populating Block ", ex.Message, "", Nothing)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Applies changes since the last run instead of reloading: deleted transactions are removed
    ''' first, then changed ones are fetched in one request and written with mRefreshing set.
    ''' Returns True only when the changed records were written without a cancel; no changes, an
    ''' empty reply or an error all return False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing Transaction Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing Transaction Table.")
            gRecordSent = 0
            transactionList = New List(Of Transaction)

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

            ' Get the list of records deleted from QuickBooks since the previous populate run.
            Call HandlesDeletedTxnFromQB()

            Call SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.TRANSACTION)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Optimization. Don't call the quickbooks if there is no value to refresh.
            If gResponse = "" Then
                glog.LogEntry(gError, "Transaction: " & gStatusMessage, gMyName, False)
                Return False
            End If

            Call GetAttributes(TableNameQB)
            ' Status "0" means changed records were found; the two "did not find a matching
            ' object" messages mean nothing changed and are logged as information, though the
            ' method still returns False.
            If gStatusCode = "0" Then
                Call TraceRefreshSave(TableNameQB)
                Call WalkTransactionQueryRs(transactionList, "")  ' Store response in object list
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                gtotalRecord = transactionList.Count
                gRecordSent = 0
                ' mRefreshing is True only for the duration of this write.
                mRefreshing = True
                Call SendResponseToDatabase(transactionList)
                mRefreshing = False
                If gCancel Then
                    Return False
                End If
                Return True
            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "Transaction table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = "Transaction table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing Transaction table. " & gStatusMessage, gMyName, False)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing Transaction table. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "Error Refreshing ", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Errors here are logged and not rethrown, so RefreshFromQB goes on to fetch changed records
    ''' even when deletions could not be applied.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Dim blnTxnHandled As Boolean
        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, qbTableName.TRANSACTION)
            GetAttributesTxnDeleted()

            If gStatusCode = "0" Then
                WalkTxnDeletedRetQueryRs()

                ' The flag is reset once before the loop, not per record, and a deleted TxnID is
                ' logged with its PrintData only when the flag is True after
                ' DeleteTxnRecordFromDB.
                blnTxnHandled = False
                Dim oTxnDeletedRet As TxnDeletedRet
                For Each oTxnDeletedRet In gTxnDeletedRetList
                    DeleteTxnRecordFromDB(TableNameDB, oTxnDeletedRet.TxnID, blnTxnHandled)
                    If blnTxnHandled Then
                        glog.LogEntry(gInfo, CStr(oTxnDeletedRet.PrintData()), "TxnDeleted", False)
                    End If
                Next oTxnDeletedRet
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB Transaction table. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the writer by gDatabaseSchema.DbType, with Azure sharing the SQL Server path; a type
    ''' with no Case writes nothing, and exceptions are logged without being rethrown, so callers
    ''' carry on with the next block.
    ''' </summary>
    Private Sub SendResponseToDatabase(ByVal _transactionList As List(Of Transaction))
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.ACCESS
                    AccessPopulate(_transactionList)
                Case DatabaseType.SQLSERVER
                    SQLServerPopulate(_transactionList)
                Case DatabaseType.Azure
                    SQLServerPopulate(_transactionList)
                Case DatabaseType.MYSQL
                    MySQLServerPopulate(_transactionList)
                Case DatabaseType.ORACLE
                    OraclePopulate(_transactionList)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending Transaction Response to database. " & ex.Message, gMyName, False)
            Call NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub


#End Region

End Class
