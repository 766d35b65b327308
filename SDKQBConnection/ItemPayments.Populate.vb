' Copies ItemPayment records from QuickBooks into a database table, either with one request for
' the whole table or in blocks through a QuickBooks iterator. Populate asks for the record count
' and, when it exceeds the task's records per query, hands off to PopulateBlock, which fetches and
' writes each block in turn, or to PopulateBlockMultiThreat, where a background GetRecordsFromQb
' thread parses blocks into a shared queue that the calling thread drains to the database.
' ContinueRecordAndDataBlock returns one iterator block per call for callers that page themselves,
' and GetItemPaymentsNameFromQB fetches only the Name element. The methods read their results from
' globals such as gResponse, gRetCount, gIteratorRemainingCount, gIteratorID and gStatusCode after
' each QuickBooks call, and they check gCancel between steps.
Imports Enumerations
Imports System.Threading

Partial Public Class ItemPayments

#Region "Events"

#Region "Multithreading"

#End Region
#End Region

    ''' <summary>
    ''' Populates the Item Payment Table with all Item Payment fields in the database (including all Custom Fields).
    ''' Returns a queue with Data.
    ''' The first time this function is called a connection will be open with QuickBooks and the option selected (or the default option) will create an iterator on QuickBooks. 
    ''' This first time the response collection will not be empty, some records (indicated by the AmountRecordsPerQuery property in the task) will be returned.
    ''' For the remaining calls the data block will be empty until all records are returned, so the RemainingRecords (in the task object) will be the criteria to know when the process is completed.
    ''' To exit the infinite loop if the task is completed the Queue (default Response) will have zero Object, so you need to check this,before trying to empty the collection.
    ''' The iterator is automatically closed in Quickbooks when all records are returned.
    ''' The iterator might be busy if it is being used by another application.
    ''' If the process encounters an error, an empty Queue will be returned, you need to check the response object for something in it to ensure correct processing.
    ''' If the connection with QuickBooks was closed by the program during the process (unexpected error that stop the program from executing), and you open a new connection and iterate on the same table, the iterator will be expire in Quickbooks and is treated as a new process.
    ''' </summary>
    ''' <example>DataBaseProcedure.ContinueRecordAndDataBlock()</example>
    Public Function ContinueRecordAndDataBlock(
                     Optional ByRef errorMsg As String = "",
                     Optional ByRef TotalRecordNumber As Integer = 0,
                     Optional ByRef ReturnedRecordNumber As Integer = 0,
                     Optional ByRef RemainingRecordNumber As Integer = 0) As Queue(Of ItemPayment)

        Try

            ' Every early exit returns a new empty queue, so completion, cancellation and errors
            ' look alike in the queue; only errorMsg and the raised event tell them apart.
            If Not gConnected Then
                errorMsg = ("No QuickBooks connection was found")
                RaiseEvent ErrorEvent("ItemPayment table: Error: No QuickBooks connection was found")
                Return New Queue(Of ItemPayment)
            End If

            ' The remaining count is held as text; a non-numeric value makes Integer.Parse throw,
            ' which ends in the Catch with an empty queue. A value of 0 means the iterator has
            ' already delivered every record, so no further request is sent.
            If Integer.Parse(gIteratorRemainingCount) <= 0 Then
                errorMsg = ("Completed")
                RaiseEvent StatusEvent("Completed")
                Return New Queue(Of ItemPayment)
            End If

            Dim db As New List(Of ItemPayment)
            Dim myList As New Queue(Of ItemPayment)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of ItemPayment)
            End If

            ' False with gIteratorID continues the existing iterator, so this call gets the next
            ' block instead of starting over.
            GetRecordAndDataStart(TableNameQB, qbTableName.ItemPayment, False, gIteratorID)

            TotalRecordNumber = gtotalRecord
            RemainingRecordNumber = Integer.Parse(gIteratorRemainingCount)
            ' mRecordCount accumulates across calls, so ReturnedRecordNumber is cumulative: blocks
            ' of 500, 500 and 200 report 500, 1000 and 1200.
            mRecordCount += Integer.Parse(gRetCount)
            ReturnedRecordNumber = mRecordCount

            If (gCancel) Then
                RaiseEvent CancelEvent()
                Return New Queue(Of ItemPayment)

            End If

            ' The parsed records are copied into the queue in the order they were parsed.
            WalkItemPaymentQueryRs(db, gResponse, False, False)

            For Each itemPayment In db
                myList.Enqueue(itemPayment)
            Next

            Return myList

        Catch ex As Exception
            errorMsg = "ItemPayment table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemPayment table. ErrorExceptionMessage: " & ex.Message)
            Return New Queue(Of ItemPayment)
        End Try
    End Function

    ''' <summary>
    ''' Returns ItemPayment records holding only the Name element. It resets the shared
    ''' itemPaymentList and returns it on every path, so a cancel, empty response, non-zero status
    ''' code or exception gives back an empty or partly filled list rather than Nothing; errors are
    ''' reported only through the log and NewError.
    ''' </summary>
    Public Function GetItemPaymentsNameFromQB() As List(Of ItemPayment)

        Dim otherFields As New List(Of String)

        Try

            itemPaymentList = New List(Of ItemPayment)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return itemPaymentList
            End If

            ' A count of "0" skips the request entirely and goes straight to the status-message
            ' checks below.
            GetRecordCountFullPopulateTables(TableNameQB, qbTableName.ItemPayment)

            If gRetCount <> "0" Then

                RaiseEvent StatusEvent("Querying QuickBooks: Retrieving Item Payments name...")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return itemPaymentList
                End If

                otherFields.Add("Name")

                ' The IncludeRetElement tag limits the qbXML reply to the listed elements, here
                ' only Name.
                SendRequestToQB_WithTag(TableNameQB, "IncludeRetElement", otherFields)

                RaiseEvent StatusEvent("QuickBooks Queried: Item Payments name retrieved")


                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return itemPaymentList
                End If

                ' An empty gResponse is treated as a failure whose reason is only in
                ' gStatusMessage, so that message is logged.
                If gResponse = "" Then
                    glog.LogEntry(gError, "ItemPayment: " & gStatusMessage, gMyName, False)
                    Return itemPaymentList
                End If

                GetAttributes(TableNameQB)

                ' Only status code 0 leads to parsing; any other code falls through to the
                ' status-message checks.
                If gStatusCode = "0" Then
                    WalkItemPaymentQueryRs(itemPaymentList, "", False, False)
                    Return itemPaymentList
                End If

            End If

            ' The "no matching object" status is logged as a warning, not an error, matching the
            ' empty-or-unsupported case, and the empty list is returned.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then

                glog.LogEntry(gWarning, "ItemPayment is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return itemPaymentList
            End If

            glog.LogEntry(gError, "Error GetItemPaymentsNameFromQB  ItemPayment   Table. " & gStatusMessage, gMyName, False)

            Return itemPaymentList


        Catch ex As Exception
            glog.LogEntry(gError, "Error GetItemPaymentsNameFromQB ItemPayment  Table. " & ex.Message, gMyName, False)

            NewError(TableNameQB, "Error GetItemPaymentsNameFromQB ", ex.Message, "", Nothing)
            Return itemPaymentList
        End Try
    End Function

    ''' <summary>
    ''' Populates the Item Payment Table with all Item Payment records in the database (including all Custom Fields)
    ''' </summary>
    ''' <example>DataBaseProcedure.Populate()</example>
    Public Function Populate() As Boolean

        Try

            glog.LogEntry(gInfo, "Populating ItemPayment Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating ItemPayment Table.")

            gRecordSent = 0

            itemPaymentList = New List(Of ItemPayment)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The count is read back from gRetCount as text; "0" skips straight to the
            ' status-message checks at the end.
            GetRecordCount(TableNameQB, qbTableName.ItemPayment)

            If gRetCount <> "0" Then

                If Integer.TryParse(gRetCount, gtotalRecord) Then

                    ' Block mode is chosen only when the count parses and exceeds
                    ' AmountRecordsPerQuery: with 1200 records at 500 per query a block method
                    ' takes over, while 300 records, or a count that fails to parse, fall through
                    ' to one request for the whole table.
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then

                        If gPopulateMultiThreading Then
                            ' PopulateBlockMultiThreat has no declared return type, so its result
                            ' is converted with CBool.
                            Return CBool(PopulateBlockMultiThreat())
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

                SendRequestToQB(TableNameQB, qbTableName.ItemPayment)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If


                ' An empty gResponse is logged using gStatusMessage and ends the populate before
                ' the database is touched.
                If gResponse = "" Then
                    glog.LogEntry(gError, "ItemPayment: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                GetAttributes(TableNameQB)

                If gStatusCode = "0" Then

                    TracePopulateSave(TableNameQB, "")
                    WalkItemPaymentQueryRs(itemPaymentList, "", False, False)

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' The database connection is opened only after QuickBooks has returned status
                    ' 0, so a failed query leaves the existing table as it was.
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating ItemPayment Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' AppendStartQuery and AppendEndQuery bracket each write of this table;
                    ' AppendEndQuery runs only when every record was sent without a cancel.
                    AppendStartQuery(TableNameDB)

                    ' With append mode "del" the table is emptied before writing: recreated when
                    ' tables are built from scratch, otherwise passed to DeleteRecordFromDB. Any
                    ' other mode adds to the existing rows.
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If


                    ' The total is reset to the parsed count so progress is measured against what
                    ' was actually received.
                    gtotalRecord = itemPaymentList.Count
                    gRecordSent = 0

                    SendResponseToDatabase(itemPaymentList)

                    If gCancel Then Return False
                    AppendEndQuery(TableNameDB)

                    Return True

                End If

            End If

            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then

                glog.LogEntry(gWarning, "ItemPayment is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return False
            End If

            glog.LogEntry(gError, "Error Populating  ItemPayment   Table. " & gStatusMessage, gMyName, False)
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating ItemPayment  Table. " & ex.Message, gMyName, False)

            NewError(TableNameQB, "Error Populating ", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Producer-consumer block copy: GetRecordsFromQb runs on a second thread and parses each
    ''' iterator block into mItemPaymentParsedQueue, while this method dequeues blocks under a
    ''' SyncLock on that queue and writes them to the database. It polls every 100 ms when the queue
    ''' is empty and stops when its record countdown reaches zero or when the reader has ended with
    ''' the queue drained. The reader thread is aborted on cancel, on a missing database connection
    ''' and on an exception.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()

        Dim lastIteratorId As String = ""
        Dim firstQueue As Thread = Nothing
        ' A countdown copy of the count found by Populate, lowered by AmountRecordsPerQuery per
        ' block written: 1200 records at 500 per query reach -300 after the third block and end
        ' the loop.
        Dim originalTotalRecord As Integer = gtotalRecord

        Try

            ' The queues and mRecordCount are reset before the reader starts, because the reader
            ' thread and this loop both use them.
            mResponseQueue = New Queue(Of String)
            mItemPaymentParsedQueue = New Queue(Of List(Of ItemPayment))
            mRecordCount = 0
            itemPaymentList = New List(Of ItemPayment)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            firstQueue = New Thread(AddressOf GetRecordsFromQb)

            firstQueue.Start()
            ' The table is cleared only once the reader has parsed its first block.
            If Not FirstBlockParsed(firstQueue, Function() mItemPaymentParsedQueue.Count, TableNameQB) Then
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If

            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating ItemPayment Table. NO database connection.", gMyName, False)
                firstQueue.Abort()
                RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                DeleteRecordFromDB(TableNameDB, True)
            End If


            AppendStartQuery(TableNameDB)

            While True

                If gCancel Then

                    firstQueue.Abort()

                    RaiseEvent CancelEvent()

                    Return False

                End If

                If mItemPaymentParsedQueue.Count = 0 Then
                    ' With the queue empty and the reader stopped, the copy succeeds only if
                    ' mRecordCount reached gtotalRecord; otherwise the reader ended early, for
                    ' example after an error, and False is returned. While the reader is alive the
                    ' loop sleeps and checks again.
                    If Not firstQueue.IsAlive AndAlso mItemPaymentParsedQueue.Count = 0 Then
                        If mRecordCount >= gtotalRecord Then Exit While
                        glog.LogEntry(gError, "Populate Block MultiThreat ItemPayment  Table. QuickBooks fetch ended before all blocks were received.", gMyName, False)
                        Return False
                    End If
                    Threading.Thread.Sleep(100)
                    Continue While
                End If

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    firstQueue.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                originalTotalRecord -= gTask.AmountRecordsPerQuery

                ' The lock is needed because the reader thread enqueues into the same queue.
                SyncLock mItemPaymentParsedQueue
                    itemPaymentList = mItemPaymentParsedQueue.Dequeue
                End SyncLock

                SendResponseToDatabase(itemPaymentList)

                ' A fresh list is assigned so the block just written is not reused for the next
                ' one.
                itemPaymentList = New List(Of ItemPayment)

                If originalTotalRecord <= 0 Then
                    Exit While
                End If
            End While

            If gCancel Then Return False
            AppendEndQuery(TableNameDB)

            Return True

        Catch ex As Exception
            If firstQueue IsNot Nothing AndAlso firstQueue.IsAlive Then
                firstQueue.Abort()
            End If
            glog.LogEntry(gError, "Populate Block MultiThreat ItemPayment  Table. " & ex.Message, gMyName, False)

            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message, "", Nothing)
            TraceErrorSave(TableNameQB, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reader side of PopulateBlockMultiThreat: starts a new iterator, then fetches continuation
    ''' blocks with gIteratorID until mRecordCount reaches gtotalRecord, parsing each reply into its
    ''' own list and enqueuing it under a lock. It returns quietly on cancel or thread abort; other
    ''' exceptions are logged, and the consumer then sees the thread end early.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim myList As New List(Of ItemPayment)

        Try

            GetRecordAndDataStart(TableNameQB, qbTableName.ItemPayment, True, "")
            If gResponse = "" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb ItemPayment  Table. " & gStatusMessage, gMyName, False)
                Exit Sub
            End If
            ' Each reply passes through mResponseQueue, traced with Peek and then removed with
            ' Dequeue for parsing, so the queue holds one reply at a time.
            mResponseQueue.Enqueue(gResponse)

            ' The total comes from the iterator's first reply: 500 returned plus 700 remaining
            ' gives 1200.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)

            TracePopulateSave(TableNameQB, mResponseQueue.Peek)

            WalkItemPaymentQueryRs(myList, mResponseQueue.Dequeue, False, False)

            SyncLock mItemPaymentParsedQueue
                mItemPaymentParsedQueue.Enqueue(myList)
            End SyncLock
            myList = New List(Of ItemPayment)

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                Exit Sub
            End If

            While mRecordCount < gtotalRecord

                If gCancel Then
                    Exit Sub
                End If

                ' Fetching pauses while more than 10 parsed blocks are waiting, which bounds
                ' memory when database writes fall behind QuickBooks.
                While mItemPaymentParsedQueue.Count > 10
                    Threading.Thread.Sleep(100)
                End While

                GetRecordAndDataStart(TableNameQB, qbTableName.ItemPayment, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)

                ' A new list per block is required because the previous list now sits in the
                ' consumer's queue.
                myList = New List(Of ItemPayment)

                TracePopulateSave(TableNameQB, mResponseQueue.Peek)

                WalkItemPaymentQueryRs(myList, mResponseQueue.Dequeue, False, False)

                SyncLock mItemPaymentParsedQueue
                    mItemPaymentParsedQueue.Enqueue(myList)
                End SyncLock

                ' The counter advances only after the block is enqueued, and the loop test
                ' compares it with the total found by the first reply.
                mRecordCount += Integer.Parse(gRetCount)
            End While

        Catch ex As Exception

            ' An abort from the consumer or a cancel ends the thread without logging; the abort is
            ' recognised by the exception's message text.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Exit Sub
            End If

            glog.LogEntry(gError, "ErrorGetRecordsFromQb ItemPayment  Table. " & ex.Message, gMyName, False)

            NewError(TableNameQB, "GetRecordsFromQb", ex.Message, "", Nothing)

        End Try
    End Sub

    ''' <summary>
    ''' Sequential block copy on the calling thread: starts the iterator, writes the first block,
    ''' then loops fetching continuation blocks with gIteratorID and writing each until mRecordCount
    ''' reaches gtotalRecord. Each block is parsed into a fresh itemPaymentList and sent before the
    ''' next is requested, so only one block is held at a time.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Try
            gRecordSent = 0

            mRecordCount = 0
            itemPaymentList = New List(Of ItemPayment)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' True with no iterator ID starts a new iterator; later calls pass False and
            ' gIteratorID to continue it.
            GetRecordAndDataStart(TableNameQB, qbTableName.ItemPayment, True, "")

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            WalkItemPaymentQueryRs(itemPaymentList, "", False, False)

            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The table is cleared only once the first reply is known good.
            If Not FirstReplyIsGood(TableNameQB) Then Return False
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating ItemPayment Table. NO database connection.", gMyName, False)
                RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                DeleteRecordFromDB(TableNameDB, True)
            End If


            AppendStartQuery(TableNameDB)

            SendResponseToDatabase(itemPaymentList)

            ' The total is taken from the first reply as returned plus remaining: 500 + 700 gives
            ' 1200, so the loop runs twice more if the next blocks hold 500 and 200.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)

            ' The running record count is traced after each block is written.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            While mRecordCount < gtotalRecord

                itemPaymentList = New List(Of ItemPayment)

                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                GetRecordAndDataStart(TableNameQB, qbTableName.ItemPayment, False, gIteratorID)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The count is advanced from this reply's gRetCount before parsing, and the loop
                ' ends once it reaches the total.
                mRecordCount += Integer.Parse(gRetCount)

                WalkItemPaymentQueryRs(itemPaymentList, "", False, False)

                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If


                SendResponseToDatabase(itemPaymentList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)

            End While

            If gCancel Then Return False
            AppendEndQuery(TableNameDB)

            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block ItemPayment  Table. " & ex.Message, gMyName, False)

            NewError(TableNameQB, "Error Populating Block ", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

End Class
