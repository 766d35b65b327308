' Loads QuickBooks credit card credit transactions into a database table, either as a full
' populate or as a refresh of changed records. Populate asks QuickBooks for a record count. A set
' that fits in one query is read, parsed into creditCardCreditList and bulk-sent to the database.
' Larger sets go to PopulateBlock, which fetches and writes one iterator batch at a time, or to
' PopulateBlockMultiThreat, where a worker thread fetches and parses batches into a locked queue
' while the calling thread writes them. State passes through globals such as gResponse, gRetCount,
' gStatusCode, gStatusMessage and gCancel, which each helper sets and the next line reads, so the
' call order matters.
Option Strict Off
Option Explicit On

Imports System.Threading

Partial Public Class CreditCardCredits
    ''' <summary>
    ''' Holds the records parsed from the current response and is what SendResponseToDatabase
    ''' receives. It is replaced with a fresh list at the start of each load and after each batch is
    ''' written.
    ''' </summary>
    Public creditCardCreditList As Generic.List(Of CreditCardCredit) = New Generic.List(Of CreditCardCredit)
    Public creditCardCreditListToUpd As Generic.List(Of CreditCardCredit) = New Generic.List(Of CreditCardCredit)
    ''' <summary>
    ''' The QuickBooks-side name, used for requests, logging, tracing and NewError, while
    ''' TableNameDB below is the lowercase name passed to every database call.
    ''' </summary>
    Public Const TableNameQB As String = "CreditCardCredit"
    ' Set while RefreshFromQB writes rows, so the TxnID lookup runs even in an append mode.
    Private mRefreshing As Boolean = False
    Public Const TableNameDB As String = "creditcardcredit"
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.CreditCardCredit
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
#Region "Events"
    ''' <summary>
    ''' StatusEvent carries progress text, and CancelEvent is raised when gCancel is seen or the
    ''' database connection cannot be opened.
    ''' </summary>
    Public Event StatusEvent As StatusEventEventHandler
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Returns True only when records were written to the database and no cancel was seen. A count
    ''' of "0", a non-zero status code, a cancel or an exception all return False.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            'here is done whatever is done at the start of populate all records
            glog.LogEntry(gInfo, "Populating CreditCardCredit Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating CreditCardCredit Table.")
            gRecordSent = 0
            creditCardCreditList = New Generic.List(Of CreditCardCredit)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' GetRecordCount leaves the count text in gRetCount, read on the next line.
            GetRecordCount(TableNameQB, Enumerations.qbTableName.CreditCardCredit)
            If gRetCount = "0" Then
            Else
                ' A count above AmountRecordsPerQuery moves to a block method, so with 1,000 per
                ' query a count of 2,500 takes the block path and 800 stays here. A count that
                ' does not parse as an integer also falls through to the single query below.
                If Integer.TryParse(gRetCount, gtotalRecord) = True Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        If gPopulateMultiThreading = True Then
                            Return PopulateBlockMultiThreat()
                        Else
                            Return PopulateBlock()
                        End If
                    End If
                End If
                'a single read query fetches all records
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Fills gResponse and gStatusMessage, which are checked next.
                SendRequestToQB(TableNameQB, Enumerations.qbTableName.CreditCardCredit)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ''here If we have response
                If gResponse = "" Then
                    glog.LogEntry(gError, "CreditCardCredit: " + gStatusMessage, gMyName, False)
                    Return False
                End If
                ' Reads the status from the response into gStatusCode, and "0" means success. Any
                ' other code skips to the message checks after this block.
                GetAttributes(TableNameQB)
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")
                    ' Receives an empty string here, while the worker thread passes each dequeued
                    ' response text.
                    WalkCreditCardCreditQueryRs(creditCardCreditList, "", False, False)

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' All records are accumulated in RecordList, so send bulk data to database
                    AppendStartQuery(TableNameDB)
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating CreditCardCredit Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' In "del" mode the table is either recreated or emptied, depending on
                    ' gCreateTablesFromScratch. Any other gAppendData value keeps existing rows
                    ' and appends to them.
                    If (gAppendData = "del" And gCreateTablesFromScratch) Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                        '""call delete first
                    ElseIf (gAppendData = "del" And gCreateTablesFromScratch = False) Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If
                    gtotalRecord = creditCardCreditList.Count
                    gRecordSent = 0
                    SendResponseToDatabase(creditCardCreditList)
                    ' A cancel during sending returns False without AppendEndQuery and without
                    ' raising CancelEvent.
                    If gCancel Then
                        Return False
                    End If
                    AppendEndQuery(TableNameDB)
                    Return True
                End If
            End If

            ' Reached when the count was "0" or the status code was not "0". The no-match message
            ' is logged as a warning, and every other message is logged as an error.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "CreditCardCredit is empty or not supported for your version of QuickBooks. " + gStatusMessage, gMyName, False)
                Return False
            End If

            glog.LogEntry(gError, "Error Populating  CreditCardCredit   Table. " + gStatusMessage, gMyName, False)
            Return False

        Catch ex As Exception
            ' Any exception is logged and recorded through NewError, and the load reports failure.
            glog.LogEntry(gError, "Error Populating CreditCardCredit  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating ", ex.Message, "", Nothing)
            Return False
        End Try
    End Function
#End Region
#Region "MultiThreat_Implementation"
    ''' <summary>
    ''' Raw response text travels from fetch to parse on the worker thread only, and each response
    ''' is dequeued straight after it is enqueued.
    ''' </summary>
    Dim mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Counts records fetched from QuickBooks. The worker thread writes it, and the writer checks
    ''' it once that thread has ended.
    ''' </summary>
    Dim mRecordCount As Integer = 0
    ''' <summary>
    ''' Shared by both threads. Enqueue and Dequeue run under a SyncLock on the queue itself, since
    ''' Queue(Of T) is not thread-safe, while Count is polled without the lock.
    ''' </summary>
    Dim mCreditCardCreditParsedQueue As Generic.Queue(Of Generic.List(Of CreditCardCredit)) = New Generic.Queue(Of Generic.List(Of CreditCardCredit))

    ''' <summary>
    ''' The calling thread writes batches while GetRecordsFromQb fetches and parses them. At most
    ''' about eleven parsed lists wait in memory at once.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        Dim connector As String = ""
        ' Counts down by AmountRecordsPerQuery per dequeued batch, not by the batch's real size.
        ' For example, 2,500 records at 1,000 per query gives three batches: 2500 to 1500 to 500
        ' to -500, and the loop ends. While the queue is empty the loop waits briefly, and it
        ' ends once the fetch thread has stopped with nothing left to write.
        Dim recordCountDecreasing As Integer = gtotalRecord
        ' Declared outside the Try so the Catch can stop the fetch thread.
        Dim populateThread As Thread = Nothing

        Try
            ' The shared fields are reset on each call so that batches or counts left from an
            ' earlier run are not written again.
            mResponseQueue = New Queue(Of String)
            mCreditCardCreditParsedQueue = New Generic.Queue(Of Generic.List(Of CreditCardCredit))
            mRecordCount = 0
            creditCardCreditList = New Generic.List(Of CreditCardCredit)

            'here I start a thread that will parse all queues of responses and fetch the needed node for all records
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The fetch thread starts before the connection is opened, so querying overlaps the
            ' database setup. The table is recreated or cleared only once the first batch is parsed.
            populateThread = New Thread(AddressOf GetRecordsFromQb)
            populateThread.Start()

            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating CreditCardCredit Table. NO database connection.", gMyName, False)
                ' The fetch thread is stopped before returning so it does not keep querying
                ' QuickBooks after the load has ended.
                populateThread.Abort()
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The table is cleared only once the first block has been read from QuickBooks.
            If Not FirstBlockParsed(populateThread, Function() mCreditCardCreditParsedQueue.Count, TableNameQB) Then
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If
            If (gAppendData = "del" And gCreateTablesFromScratch) Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                ''call delete first
            ElseIf (gAppendData = "del" And gCreateTablesFromScratch = False) Then
                DeleteRecordFromDB(TableNameDB, True)
            End If
            ' Here the start query follows the connection and table reset, whereas Populate calls
            ' it before opening the connection.
            AppendStartQuery(TableNameDB)

            While recordCountDecreasing > 0
                If gCancel Then
                    populateThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                If (mCreditCardCreditParsedQueue.Count <> 0) Then
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        populateThread.Abort()
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    recordCountDecreasing = recordCountDecreasing - gTask.AmountRecordsPerQuery
                    SyncLock mCreditCardCreditParsedQueue
                        ' The fetch thread may be enqueuing at the same moment, so the dequeue
                        ' takes the same lock.
                        creditCardCreditList = mCreditCardCreditParsedQueue.Dequeue()
                    End SyncLock
                    SendResponseToDatabase(creditCardCreditList)
                    ' A new list is assigned so the list just sent is not reused for the next
                    ' batch.
                    creditCardCreditList = New Generic.List(Of CreditCardCredit)
                ElseIf Not populateThread.IsAlive AndAlso mCreditCardCreditParsedQueue.Count = 0 Then
                    ' The fetch thread has ended with nothing left to write. A fetch that failed
                    ' before reading every record ends the load without the end query.
                    If mRecordCount >= gtotalRecord Then Exit While
                    glog.LogEntry(gError, "Populate Block MultiThreat CreditCardCredit  Table. Reader stopped before all records were read.", gMyName, False)
                    Return False
                Else
                    ' The queue is empty but the fetch thread is still running, so the writer
                    ' polls again after a short pause.
                    Thread.Sleep(10)
                End If
            End While


            ' A cancel seen after the loop returns False without the end query.
            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)

            Return True
        Catch ex As Exception
            ' Any exception stops the fetch thread before logging and tracing the error.
            If populateThread IsNot Nothing Then populateThread.Abort()
            glog.LogEntry(gError, "Populate Block MultiThreat CreditCardCredit  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "", Nothing)
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs on the worker thread. The first call with True starts a QuickBooks iterator, and later
    ''' calls with False and gIteratorID continue it. Each response is traced, parsed into its own
    ''' list, and handed to the writer through the locked queue. The thread ends when mRecordCount
    ''' reaches gtotalRecord, on cancel, on an empty first response, or on an exception.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim list As List(Of CreditCardCredit) = New Generic.List(Of CreditCardCredit)
        Try


            GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.CreditCardCredit, True, "")
            If gResponse = "" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb CreditCardCredit  Table. " & gStatusMessage, gMyName, False)
                Exit Sub
            End If
            mResponseQueue.Enqueue(gResponse)
            ' The true total comes from the first reply. For example, gRetCount 1000 and
            ' gIteratorRemainingCount 1500 give 2,500, replacing the count Populate read earlier.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)

            ' Peek comes before Dequeue so the traced text is exactly the response that gets
            ' parsed.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            WalkCreditCardCreditQueryRs(list, mResponseQueue.Dequeue, False, False)
            SyncLock mCreditCardCreditParsedQueue
                mCreditCardCreditParsedQueue.Enqueue(list)
            End SyncLock
            ' After enqueueing, the writer owns the list, so the next batch gets a new one.
            list = New Generic.List(Of CreditCardCredit)
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel = True Then Exit Sub

            Do While (mRecordCount < gtotalRecord)


                If gCancel = True Then Exit Sub

                ' Fetching pauses while more than 10 parsed lists are queued, which caps the
                ' batches held at once.
                Do While (mCreditCardCreditParsedQueue.Count > 10)
                    Thread.Sleep(100)
                Loop
                ' Continues the iterator with the gIteratorID left by the previous call, and
                ' updates gResponse and gRetCount for this batch.
                GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.CreditCardCredit, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                list = New Generic.List(Of CreditCardCredit)

                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkCreditCardCreditQueryRs(list, mResponseQueue.Dequeue, False, False)
                SyncLock mCreditCardCreditParsedQueue
                    mCreditCardCreditParsedQueue.Enqueue(list)
                End SyncLock
                ' The count advances only after the list is enqueued, so when the thread ends the
                ' count matches what the writer can dequeue.
                mRecordCount += Integer.Parse(gRetCount)
            Loop

        Catch ex As Exception
            ' Aborting the thread raises an exception with this message, and it is treated as a
            ' normal stop, like a cancel. Every other error is logged and recorded.
            If ex.Message.Contains("Thread was being aborted") Or gCancel = True Then
                Exit Sub
            Else
                glog.LogEntry(gError, "ErrorGetRecordsFromQb CreditCardCredit  Table. " + ex.Message, gMyName, False)
                NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "", Nothing)
            End If
        End Try
    End Sub

#End Region
#Region "SingleDirectPopulate"
    ''' <summary>
    ''' Fetches, parses and writes each iterator batch before sending the next query, so only one
    ''' batch is held in memory. The table reset and AppendStartQuery happen once, after the first
    ''' batch has been read.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Try

            gRecordSent = 0
            mRecordCount = 0
            creditCardCreditList = New Generic.List(Of CreditCardCredit)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.CreditCardCredit, True, "")

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' If the first reply fails this check, the method returns before the database
            ' connection is opened.
            If Not FirstReplyIsGood(TableNameQB) Then Return False
            WalkCreditCardCreditQueryRs(creditCardCreditList, "", False, False)
            ' All records are accumulated in RecordList, so send bulk data to database
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating CreditCardCredit Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            If (gAppendData = "del" And gCreateTablesFromScratch) Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                ''call delete first
            ElseIf (gAppendData = "del" And gCreateTablesFromScratch = False) Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            AppendStartQuery(TableNameDB)

            SendResponseToDatabase(creditCardCreditList)
            ' As in the worker thread, the first reply's count plus its remaining count gives the
            ' total. For example, 1,000 plus 1,500 gives 2,500, and the loop below then runs until
            ' 2,500 records have been counted.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)

            mRecordCount += Integer.Parse(gRetCount)

            ' Records the running count after each written batch.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Do While (mRecordCount < gtotalRecord)

                creditCardCreditList = New Generic.List(Of CreditCardCredit)
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Continues the iterator started above using the gIteratorID from the previous
                ' reply.
                GetRecordAndDataStart(TableNameQB, Enumerations.qbTableName.CreditCardCredit, False, gIteratorID)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The count advances before parsing, and the loop's exit test depends on it.
                mRecordCount += Integer.Parse(gRetCount)
                WalkCreditCardCreditQueryRs(creditCardCreditList, "", False, False)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                SendResponseToDatabase(creditCardCreditList)

                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Loop

            ' A cancel during the last write returns False without the end query.
            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)

            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block CreditCardCredit  Table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating Block ", ex.Message, "", Nothing)
            Return False
        End Try
    End Function
#End Region

#Region "Refresh Methods"
    ''' <summary>
    ''' Sends only the records QuickBooks reports for the refresh query, with no table reset and no
    ''' start or end query. The no-match messages mean nothing changed, and they return False after
    ''' an info log.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing CreditCardCredit Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing CreditCardCredit Table.")
            gRecordSent = 0
            creditCardCreditList = New Generic.List(Of CreditCardCredit)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Deleted transactions are handled before the refresh query is sent.
            HandlesDeletedTxnFromQB()
            ' Fills gResponse and gStatusMessage for the refresh.
            SendRequestToQB_RefreshOperation(TableNameQB, Enumerations.qbTableName.CreditCardCredit)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ''here If we have response
            If gResponse = "" Then
                glog.LogEntry(gError, "CreditCardCredit: " + gStatusMessage, gMyName, False)
                Return False
            End If
            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkCreditCardCreditQueryRs(creditCardCreditList, "", False, False)
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' All records are accumulated in RecordList, so send bulk data to database
                gtotalRecord = creditCardCreditList.Count
                gRecordSent = 0
                ' The flag is set only for the duration of this send.
                mRefreshing = True
                SendResponseToDatabase(creditCardCreditList)
                mRefreshing = False
                If gCancel Then
                    Return False
                End If
                Return True

            Else
                'not success 
                If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, "CreditCardCredit table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                    Return False
                End If
                If gStatusMessage = "CreditCardCredit table. A query request did not find a matching object in QuickBooks" Then
                    glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                    Return False
                End If
                glog.LogEntry(gError, "Error Refreshing CreditCardCredit table. " + gStatusMessage, gMyName, False)
                Return False
            End If

        Catch ex As Exception
            ' Any exception is logged and recorded through NewError, and the refresh reports
            ' failure.
            glog.LogEntry(gError, "Error Refreshing CreditCardCredit table. " + ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "", Nothing)
            Return False
        End Try
    End Function
#End Region
End Class
