Imports System.Threading
Imports Enumerations
Imports SDKDatabase

Partial Public Class ReceivePayments

    ''' <summary>
    ''' List of ReceivePayment records filled by the ReceivePayments class in an automated operation.
    ''' </summary>
    Public receivePaymentList As New List(Of ReceivePayment)
    Public receivePaymentListToUpd As New List(Of ReceivePayment)

    ''' <summary>
    ''' QuickBooks object name used for requests, tracing and error records; TableNameDB is the
    ''' database table it is copied into.
    ''' </summary>
    Public Const TableNameQB As String = "ReceivePayment"
    ' Set while RefreshFromQB writes rows, so the existence lookup runs whatever gAppendData holds.
    Private mRefreshing As Boolean = False
    Public Const TableNameDB As String = "receivepayment"
    Public Const EnumTableName As qbTableName = qbTableName.ReceivePayment
    Public Const InsertAllows As Boolean = True ' Do we allow inserts
    Public Const UpdateAllows As Boolean = True ' When False it leaves the selected records out of updates
    Public Const DeleteAllows As Boolean = True ' when false it leaves the selected records out of updates
    Public Const FullPopulate As Boolean = True  ' If true we do a full populate of the record to the database.

    ''' <summary>
    ''' Running count of records QuickBooks has returned across iterator blocks. It is compared with
    ''' gtotalRecord to decide when the last block has been read.
    ''' </summary>
    Private mRecordCount As Integer = 0

    ''' <summary>
    ''' Event raised for status updates
    ''' </summary>
    Public Event StatusEvent As StatusEventEventHandler
    ''' <summary>
    ''' Event raised when a record is processed
    ''' </summary>
    Public Event RecordEvent As RecordEventEventHandler
    ''' <summary>
    ''' Event raised when user cancels operation
    ''' </summary>
    Public Event CancelEvent As CancelEventEventHandler

    ''' <summary>
    ''' Hand-off between GetRecordsFromQb on the background thread and the writing loop in
    ''' PopulateBlockMultiThreat. Each queued list is one parsed block.
    ''' </summary>
    Private mResponseQueue As New Queue(Of String)
    Private mReceivePaymentParsedQueue As New Queue(Of List(Of ReceivePayment))

    ''' <summary>
    ''' Running a full populate of the ReceivePayment table in QuickBooks
    ''' </summary>
    Public Function Populate() As Boolean

        Try

            'log the call
            glog.LogEntry(gInfo, "Populating ReceivePayment Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating ReceivePayment Table.")
            gRecordSent = 0
            receivePaymentList = New List(Of ReceivePayment)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            ''Check for Cancel
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Do a ReceivePayment record count to check for records.
            GetRecordCount(TableNameQB, EnumTableName)

            ' A count of "0" skips every query and falls through to the status message check
            ' below, which logs the empty-table warning.
            If gRetCount = "0" Then
            Else
                ' If the count does not parse, or fits in one block, a single request fetches
                ' everything. Only larger counts use the block loaders, and their result is
                ' returned directly.
                If Integer.TryParse(gRetCount, gtotalRecord) Then

                    'gtotalRecord = Either 10 or Number returned from RecordCount
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then


                        If gPopulateMultiThreading Then
                            Return PopulateBlockMultiThreat()

                        Else
                            'gtotalRecord = Either 10 or Number returned from RecordCount
                            Return PopulateBlock()
                        End If

                    End If
                End If
                RaiseEvent StatusEvent("Querying QuickBooks")

                ''Check for Cancel
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' Send the request
                SendRequestToQB(TableNameQB, EnumTableName)

                RaiseEvent StatusEvent("QuickBooks Queried")
                ''Check for Cancel
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty response means the request itself failed; gStatusMessage holds the
                ' reason.
                If gResponse = "" Then
                    glog.LogEntry(gError, "ReceivePayment: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                GetAttributes(TableNameQB)
                ' A non-zero status code skips writing and falls through to the message checks
                ' below.
                If gStatusCode = "0" Then

                    'We want to trace so the raw data can be analyzed later.
                    TracePopulateSave(TableNameQB, "")

                    ' Parse the response.
                    WalkReceivePaymentQueryRs(receivePaymentList, "", False, False)
                    RaiseEvent StatusEvent("Sending records to database")
                    ''Check for Cancel
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' Open database connection
                    If Not OpenDatabaseConnection() Then

                        glog.LogEntry(gError, "Error Populating ReceivePayment Table. NO database connection.",
                                  gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    'Check the Delete and Create table status
                    AppendStartQuery(TableNameDB)
                    ' In "del" mode the existing rows are removed before writing, either by
                    ' dropping and recreating the table or by deleting only its records. Any other
                    ' mode appends.
                    If gAppendData = "del" And gCreateTablesFromScratch = True Then
                        'Drop and then Create the ReceivePayment table.
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True,
                                        ReceivePayments.TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                        'Just drop the records
                        DeleteRecordFromDB(ReceivePayments.TableNameDB, True)
                    End If

                    ' The progress total is reset to the parsed count, so record events are
                    ' measured against what will actually be written.
                    gtotalRecord = receivePaymentList.Count
                    gRecordSent = 0
                    ' Send parsed response to  the database
                    SendResponseToDatabase(receivePaymentList)
                    If gCancel Then
                        Return False
                    End If
                    AppendEndQuery(TableNameDB)
                    Return True

                End If
            End If
            'Not populated because nothing in Quickbooks
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                ' No matching object means QuickBooks has nothing to load, so this is logged as a
                ' warning rather than an error.
                glog.LogEntry(gWarning, "ReceivePayment is empty or not supported for your version of QuickBooks. " & gStatusMessage,
                    gMyName, False)
                Return False
            End If
            'Put out an error
            glog.LogEntry(gError, "Error Populating  ReceivePayment   Table. " & gStatusMessage, gMyName, False)
            Return False


        Catch ex As Exception

            glog.LogEntry(gError, "Error Populating ReceivePayment  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating ", ex.Message, "", Nothing)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Full load with two threads: a background thread fetches and parses blocks from QuickBooks
    ''' while this thread writes them to the database. Returns True once the expected number of
    ''' blocks, or every record read, has been written, and False on cancel, on a missing database
    ''' connection, on an exception or when the fetch stops before every record was read.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()

        Dim totalCount As Integer = gtotalRecord
        Dim QbQueryingThread As System.Threading.Thread = Nothing

        Try

            mResponseQueue = New Queue(Of String)
            mReceivePaymentParsedQueue = New Queue(Of List(Of ReceivePayment))
            mRecordCount = 0
            receivePaymentList = New List(Of ReceivePayment)


            RaiseEvent StatusEvent("Querying QuickBooks")

            ' Check for Cancel
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The fetch starts before the connection is opened, so the first QuickBooks request
            ' overlaps the database preparation. The table is dropped or recreated only once the
            ' first block has been parsed.
            QbQueryingThread = New System.Threading.Thread(AddressOf GetRecordsFromQb)

            QbQueryingThread.Start()
            If Not FirstBlockParsed(QbQueryingThread, Function() mReceivePaymentParsedQueue.Count, TableNameQB) Then
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If

            ' Open database connection
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating ReceivePayment Table. NO database connection.",
                              gMyName, False)
                QbQueryingThread.Abort()
                RaiseEvent CancelEvent()
                Return False
            End If

            If gAppendData = "del" And gCreateTablesFromScratch = True Then
                'Drop and then Create the ReceivePayment table.
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True,
                                         TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                'Just drop the records
                DeleteRecordFromDB(TableNameDB, True)
            End If

            'not on the loop, add the line only once
            AppendStartQuery(TableNameDB)

            ' This polls the parsed queue with a short pause while no block is ready. Cancellation
            ' is checked on every pass, so an abort is noticed even while no block is ready. Once
            ' the fetch thread has ended with nothing left to write, the loop ends; a fetch that
            ' failed before reading every record ends the load without the end query.
            Do
                'Check for Abort by the user.
                If gCancel Then
                    QbQueryingThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                If mReceivePaymentParsedQueue.Count = 0 Then
                    If Not QbQueryingThread.IsAlive AndAlso mReceivePaymentParsedQueue.Count = 0 Then
                        If mRecordCount >= gtotalRecord Then Exit Do
                        glog.LogEntry(gError, "Populate Block MultiThreat ReceivePayment  Table. Fetch stopped before all records were read.", gMyName, False)
                        Return False
                    End If
                    Thread.Sleep(10)
                    Continue Do
                End If
                RaiseEvent StatusEvent("Sending records to database")

                ''Check for Cancel
                If gCancel Then
                    QbQueryingThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If


                'Don't use gtotal record because it has a running total.
                totalCount = totalCount - gTask.AmountRecordsPerQuery

                SyncLock mReceivePaymentParsedQueue
                    receivePaymentList = mReceivePaymentParsedQueue.Dequeue
                End SyncLock
                ' Send parsed response to  the database
                SendResponseToDatabase(receivePaymentList)
                receivePaymentList = New List(Of ReceivePayment)

                If totalCount <= 0 Then Exit Do

            Loop

            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)

            Return True

        Catch ex As Exception

            If QbQueryingThread IsNot Nothing Then QbQueryingThread.Abort()
            glog.LogEntry(gError, "Populate Block MultiThreat ReceivePayment  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "", Nothing)
            TraceErrorSave(TableNameQB, "")
            Return False

        End Try


    End Function

    ''' <summary>
    ''' Background side of PopulateBlockMultiThreat. The expected total is the first response's
    ''' returned count plus the iterator's remaining count. For example, 1000 returned and 1500
    ''' remaining gives 2500. Each later block adds its returned count until the running count
    ''' reaches 2500.
    ''' </summary>
    Private Sub GetRecordsFromQb()

        Dim listRequest As New List(Of ReceivePayment)

        Try

            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")
            If gResponse = "" OrElse gStatusCode <> "0" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb ReceivePayment  Table. " & gStatusMessage, gMyName, False)
                Exit Sub
            End If

            'We did get a response from QB. But our application layer will decide whether we accept it.
            'Queue.Enqueue(response read from QB).
            mResponseQueue.Enqueue(gResponse)

            'PAL 1421
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)

            'Counters used to verify we got all expected records.
            mRecordCount = Integer.Parse(gRetCount)

            'We want to trace so the raw data can be analyzed later.
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)

            'send the XML through the walker. That will parse the real data. 
            WalkReceivePaymentQueryRs(listRequest, mResponseQueue.Dequeue, False, False)

            'Track how many objects we got only so far.
            SyncLock mReceivePaymentParsedQueue
                mReceivePaymentParsedQueue.Enqueue(listRequest)
            End SyncLock

            ' Each block gets a fresh list because the previous one now belongs to the parsed
            ' queue and is written by the other thread.
            listRequest = New List(Of ReceivePayment)

            RaiseEvent StatusEvent("QuickBooks Queried")

            ' This exits on cancel without raising CancelEvent; the writing loop sees gCancel and
            ' raises it there.
            If gCancel Then Exit Sub

            'Since this is running in the background we need to verify that we already read all blocks, AND if we got the total records expected. 
            Do While mRecordCount < gtotalRecord

                If gCancel Then Exit Sub

                'Wait while more than 10 parsed blocks are waiting in the queue.
                Do While mReceivePaymentParsedQueue.Count > 10
                    Thread.Sleep(100)
                Loop

                'Get the next block.
                'Send request to QuickBooks
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)


                'We did get a response from QB. But our application layer will decide whether we accept it.
                mResponseQueue.Enqueue(gResponse)

                ' A new list for every block, so a list already queued for the database is never
                ' refilled.
                listRequest = New List(Of ReceivePayment)

                'Trace the Raw data.
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)

                'Send it to Parsing.
                WalkReceivePaymentQueryRs(listRequest, mResponseQueue.Dequeue, False, False)

                'Track the records got so far.
                SyncLock mReceivePaymentParsedQueue
                    mReceivePaymentParsedQueue.Enqueue(listRequest)
                End SyncLock

                'Prepare the counter to validate we read every block of records.
                mRecordCount += Integer.Parse(gRetCount)

            Loop

        Catch ex As Exception

            ' A thread abort from the writing loop or a user cancel ends this thread quietly. Only
            ' other failures are logged and recorded as errors.
            If ex.Message.Contains("Thread was being aborted") Or gCancel = True Then
                Exit Sub
            End If

            glog.LogEntry(gError, "ErrorGetRecordsFromQb ReceivePayment  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "", Nothing)

        End Try

    End Sub

    ''' <summary>
    ''' Single-threaded full load in blocks. The first block is fetched, the table is prepared and
    ''' the block is written. Then the iterator is followed one block at a time until the running
    ''' count matches the first response's returned plus remaining count. Each block is written
    ''' before the next one is requested.
    ''' </summary>
    Private Function PopulateBlock() As Boolean

        Try


            gRecordSent = 0
            mRecordCount = 0
            'Clear the ReceivePayment list
            receivePaymentList = New List(Of ReceivePayment)
            'Check for Cancel
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If


            'Send request to QuickBooks
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")

            RaiseEvent StatusEvent("QuickBooks Queried")
            'Check for Cancel
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If Not FirstReplyIsGood(TableNameQB) Then Return False

            ' Parse the response, filling in receivePaymentList 
            WalkReceivePaymentQueryRs(receivePaymentList, "", False, False)
            RaiseEvent StatusEvent("Sending records to database")
            ''Check for Cancel
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Open database connection
            If Not OpenDatabaseConnection() Then

                glog.LogEntry(gError, "Error Populating ReceivePayment Table. NO database connection.",
                          gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            'Check the Delete and Create table status
            If gAppendData = "del" And gCreateTablesFromScratch = True Then
                'Drop and then Create the ReceivePayment table.
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True,
                                ReceivePayments.TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                'Just drop the records
                DeleteRecordFromDB(ReceivePayments.TableNameDB, True)
            End If
            ' Added once, after the connection opens; AppendEndQuery closes it after the last
            ' block.
            AppendStartQuery(TableNameDB)
            ' Send parsed response to  the database
            SendResponseToDatabase(receivePaymentList)

            '**********************************************************
            'Populate blocks  after the first one with an iterator
            '**********************************************************

            'Set the total records to get after the next query.
            'PAL 1421
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            'Set the counter to see that we got all the records
            mRecordCount += Integer.Parse(gRetCount)

            'We want to trace so the raw data can be analyzed later.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)


            ' Query QuickBooks for more data using an iterator
            Do While mRecordCount < gtotalRecord

                'Clear the ReceivePayment list
                receivePaymentList = New List(Of ReceivePayment)
                'Check for Cancel
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If


                'Get the next block.
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)

                RaiseEvent StatusEvent("QuickBooks Queried")

                'Check for Cancel
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                'Verify we got all the records
                mRecordCount += Integer.Parse(gRetCount)


                ' Parse the response, filling in receivePaymentList 
                WalkReceivePaymentQueryRs(receivePaymentList, "", False, False)
                RaiseEvent StatusEvent("Sending records to database")

                ''Check for Cancel
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Send parsed response to  the DB
                SendResponseToDatabase(receivePaymentList)

                'We want to trace so the raw data can be analyzed later.
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Loop

            If gCancel Then
                Return False
            End If
            AppendEndQuery(TableNameDB)
            Return True

        Catch ex As Exception

            glog.LogEntry(gError, "Error Populating Block ReceivePayment  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating Block ", ex.Message, "", Nothing)
            Return False
        End Try


    End Function
    ''' <summary>
    ''' Running a refreshFromQB of the ReceivePayment table in QuickBooks
    ''' </summary>
    Public Function RefreshFromQB() As Boolean

        ' Incremental refresh: deletions first, then changed records. It also returns False when
        ' nothing changed, so False alone does not mean an error occurred.
        Try

            'log the call
            glog.LogEntry(gInfo, "Refreshing ReceivePayment Table.", gMyName, False)
            RaiseEvent StatusEvent("Refreshing ReceivePayment Table.")
            gRecordSent = 0
            receivePaymentList = New List(Of ReceivePayment)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            ''Check for Cancel
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If


            RaiseEvent StatusEvent("Querying QuickBooks")

            ''Check for Cancel
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If


            ' Deletions are applied before changed records are fetched. No table is dropped or
            ' recreated here; changes are written onto the existing table.
            HandlesDeletedTxnFromQB()

            ' Send the request
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)

            RaiseEvent StatusEvent("QuickBooks Queried")
            ''Check for Cancel
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            If gResponse = "" Then
                glog.LogEntry(gError, "ReceivePayment: " & gStatusMessage, gMyName, False)
                Return False
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then

                'We want to trace so the raw data can be analyzed later.
                TraceRefreshSave(TableNameQB)

                ' Parse the response.
                WalkReceivePaymentQueryRs(receivePaymentList, "", False, False)
                RaiseEvent StatusEvent("Sending records to database")
                ''Check for Cancel
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The progress total is reset to the number of changed records about to be sent.
                gtotalRecord = receivePaymentList.Count
                gRecordSent = 0
                ' Send parsed response to  the database
                mRefreshing = True
                SendResponseToDatabase(receivePaymentList)
                mRefreshing = False
                If gCancel Then
                    Return False
                End If

                Return True

            End If

            'Nothing new to bring from QB.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "ReceivePayment table records haven't changed since the last populate or refresh ran to the database.",
                              gMyName, False)
                Return False
            End If

            ' The no-match message can arrive with or without the table prefix. Both mean there is
            ' nothing to refresh and are logged as info.
            If gStatusMessage = "ReceivePayment table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            End If
            'Put out an error
            glog.LogEntry(gError, "Error Refreshing ReceivePayment table. " & gStatusMessage, gMyName, False)
            Return False


        Catch ex As Exception

            glog.LogEntry(gError, "Error Refreshing ReceivePayment table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "", Nothing)

            Return False
        End Try
    End Function

End Class
