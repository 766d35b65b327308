' Copies sales tax payment checks and their lines from QuickBooks into a relational database, and
' sends rows changed locally back to QuickBooks. Populate and RefreshFromQB query QuickBooks. The
' Walk methods parse each XML reply into SalesTaxPaymentCheck objects, and SendResponseToDatabase
' hands the list to the Access, SQL Server, MySQL or Oracle writer. Large tables are read in
' blocks, either on one thread or with a worker thread that parses replies into a queue while the
' calling thread writes them to the database. UpdateQB reads pending rows and passes each one to
' DeleteRecords, AddRecords or ModRecords. State is shared through globals such as gResponse,
' gStatusCode, gCancel and gRecordSent.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Xml
Imports Enumerations
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
''' <summary>
''' Progress reaches callers only through the three events declared below. StatusEvent carries a
''' text for the current step and RecordEvent a running count against a total. CancelEvent marks a
''' stop caused by gCancel or, in the loaders, by a database connection that could not be opened.
''' Each method here catches its own exceptions. The three public functions report their outcome as
''' a Boolean and leave the details in the log and in NewError entries.
''' </summary>
Public Class SalesTaxPaymentChecks

    ''' <summary>
    ''' The QuickBooks-side name goes to GetRecordCount, the request builders, the trace savers and
    ''' every NewError call. Error rows and traces from this class are therefore grouped under this
    ''' name, which differs in case from the database name below.
    ''' </summary>
    Public Const TableNameQB As String = "SalesTaxPaymentCheck"
    ' Set while RefreshFromQB writes rows, so the existence lookup runs whatever gAppendData holds.
    Private mRefreshing As Boolean = False
    ''' <summary>
    ''' This name is used for the database helpers, such as AppendStartQuery, CreateTable and the
    ''' row delete calls. The SQL text in the four writers and the child table name
    ''' "salestaxpaymentchecklineret" are written out as literals. Renaming the table therefore
    ''' means changing those strings as well as this constant.
    ''' </summary>
    Public Const TableNameDB As String = "salestaxpaymentcheck"
    ''' <summary>
    ''' Passed beside TableNameQB to every QuickBooks request made here: the count query, the full
    ''' query, the iterator requests, the refresh query and the deleted-transaction query.
    ''' </summary>
    Public Const EnumTableName As qbTableName = qbTableName.qbSalesTaxPaymentCheck
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True
    ''' <summary>
    ''' Working list shared by several paths. Populate, both block loaders, RefreshFromQB,
    ''' AddRecords and ModRecords each replace it with a new list before filling it. After any of
    ''' these calls it holds whatever the last step parsed or dequeued, not the whole table.
    ''' </summary>
    Public salesTaxPaymentCheckList As New List(Of SalesTaxPaymentCheck)
    ''' <summary>
    ''' Filled by UpdateQB from three database readers in turn: rows to update, then rows to add,
    ''' then rows to delete. Each item's Operation value decides which QuickBooks call it gets, and
    ''' its lines are loaded into it before any call is made.
    ''' </summary>
    Public salesTaxPaymentCheckListToUpd As New List(Of SalesTaxPaymentCheck)
    ''' <summary>
    ''' Count of records already read from QuickBooks by the block loaders. It is compared with
    ''' gtotalRecord to decide when to stop sending iterator requests. In the threaded path the
    ''' consumer also reads it to tell a worker that finished from one that stopped early.
    ''' </summary>
    Dim mRecordCount As Integer = 0
    Public Event StatusEvent(_Status As String)
    ''' <summary>
    ''' _CountSent runs against _CountTotal. The writers pass gRecordSent against gtotalRecord for
    ''' checks, and a per-check counter against that check's line count for lines. The QuickBooks
    ''' operations pass the add, update or delete counters against the totals UpdateQB took from the
    ''' table list.
    ''' </summary>
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    Public Event CancelEvent()

    'private variables for memory management - multiThreading
    Dim mResponseQueue As New Queue(Of String)
    ''' <summary>
    ''' Hand-off between the worker and PopulateBlockMultiThreat, one parsed block per entry. Both
    ''' sides lock the queue object for Enqueue and Dequeue. The worker pauses while more than 10
    ''' blocks are waiting, which bounds the memory held by parsed but unwritten records.
    ''' </summary>
    Dim mSalesTaxPaymentCheckParsedQueue As New Queue(Of List(Of SalesTaxPaymentCheck))


#Region "Populate"
    ''' <summary>
    ''' Loads the whole table from QuickBooks. It returns True only when the reply was parsed and
    ''' sent without a cancel. It returns False on cancel, on an empty or failed reply, on a missing
    ''' connection or on an exception. When the record count is larger than
    ''' gTask.AmountRecordsPerQuery, the work goes to a block loader and that loader's result is
    ''' returned unchanged.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            'Update status
            glog.LogEntry(gInfo, "Populating SalesTaxPaymentCheck Table.", gMyName)
            RaiseEvent StatusEvent("Populating SalesTaxPaymentCheck Table.")
            ' Progress starts at zero for this run. The writers add one per check and report it
            ' through RecordEvent against gtotalRecord.
            gRecordSent = 0
            salesTaxPaymentCheckList = New List(Of SalesTaxPaymentCheck)

            'Update status
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' gCancel is checked between every long step. Each check raises CancelEvent and
            ' returns False before the next QuickBooks request or database write starts, so a
            ' cancel here leaves the table untouched.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Get QuickBooks records count
            GetRecordCount(TableNameQB, EnumTableName)
            ' GetRecordCount leaves the count as text in gRetCount. A count of "0" skips all
            ' querying and goes straight to the status message checks at the end of the method.
            ' There the no-match message becomes a warning and any other message an error, both
            ' returning False.
            If gRetCount <> "0" Then

                ' A count that does not parse as an integer stays on the single-request path.
                ' Example: a count of 250 with 100 records per query goes to a block loader, while
                ' a count of 80 is read here in one request.
                If Int32.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        ' gPopulateMultiThreading picks between two loaders. The threaded one
                        ' reads the next block while the current block is written. PopulateBlock
                        ' alternates reading and writing on this thread.
                        If gPopulateMultiThreading Then
                            Return PopulateBlockMultiThreat()
                        Else
                            Return PopulateBlock()
                        End If

                    End If
                End If

                'Update status
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' One request fetches every record of the table. The reply is left in gResponse,
                ' and gStatusMessage holds the reason when no reply comes back.
                SendRequestToQB(TableNameQB, EnumTableName)

                'Update status
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty reply means the request itself failed. The message already explains
                ' why, so only the log entry is written and no NewError row is added.
                If gResponse = "" Then
                    glog.LogEntry(gError, "SalesTaxPaymentCheck: " & gStatusMessage, gMyName)
                    Return False
                End If

                'Read Query Response
                GetAttributes(TableNameQB)
                ' After GetAttributes, gStatusCode decides the path. "0" parses and writes. Any
                ' other code falls through to the message checks below the block.
                If gStatusCode = "0" Then

                    'Load XML to file
                    TracePopulateSave(TableNameQB)

                    'Walk each record to the response
                    WalkSalesTaxPaymentCheckQueryRs(salesTaxPaymentCheckList)

                    'Update status
                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    'Open database connection
                    If OpenDatabaseConnection() = False Then
                        glog.LogEntry(gError, "Error Populating SalesTaxPaymentCheck Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' Here the start query runs before the table is recreated or cleared.
                    ' AppendEndQuery runs only after every record was handed to the writer without
                    ' a cancel.
                    AppendStartQuery(TableNameDB)
                    ' With gAppendData "del" the table is emptied before writing: it is recreated
                    ' when gCreateTablesFromScratch is set, otherwise its rows are deleted. Any
                    ' other value keeps existing rows. The writers then look up each TxnID only
                    ' when gAppendData is empty, user data is kept or a refresh is running, and
                    ' otherwise insert every record.
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If

                    ' The progress total is the number of parsed checks, not the count from the
                    ' count query, because the parsed list is what gets written.
                    gtotalRecord = salesTaxPaymentCheckList.Count
                    gRecordSent = 0
                    'Send records to database
                    SendResponseToDatabase(salesTaxPaymentCheckList)
                    ' A cancel during writing returns False without AppendEndQuery. The writer
                    ' loop has already raised CancelEvent when it saw gCancel.
                    If gCancel Then
                        Return False
                    End If
                    AppendEndQuery(TableNameDB)
                    Return True
                End If
            End If
            ' The exact QuickBooks text for an empty result is matched so it is logged as a
            ' warning instead of an error. Both branches return False, so a caller cannot tell an
            ' empty table from a failure by the result alone.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "SalesTaxPaymentCheck is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                Return False
            Else
                glog.LogEntry(gError, "Error Populating  SalesTaxPaymentCheck   Table. " & gStatusMessage, gMyName)
                Return False
            End If
        Catch ex As Exception
            ' Exceptions become a log entry plus a NewError row tagged with this table. Nothing is
            ' rethrown, so the caller only sees False.
            glog.LogEntry(gError, "Error Populating SalesTaxPaymentCheck  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating ", ex.Message)
            Return False
        End Try
    End Function
#End Region

#Region "Populate Block MultiThread"

    'Function populate with multiThreading , used to break queries into blocks
    Private Function PopulateBlockMultiThreat()

        Dim mIteratorID As String = ""
        ' The remaining count starts at the count from GetRecordCount and drops by
        ' AmountRecordsPerQuery for each block written. Example: 250 records at 100 per query go
        ' 250, 150, 50 and then -50, so three blocks are written before the loop condition fails.
        Dim mRemainningCount As Integer = gtotalRecord
        Dim workerThread As System.Threading.Thread = Nothing
        Try
            ' Fresh queues and a zeroed counter for each run, so no block left over from an
            ' earlier, cancelled run is written into this one.
            mResponseQueue = New Queue(Of String)
            mSalesTaxPaymentCheckParsedQueue = New Queue(Of List(Of SalesTaxPaymentCheck))
            mRecordCount = 0

            salesTaxPaymentCheckList = New List(Of SalesTaxPaymentCheck)
            'Update status
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Database and QBQuery at the same time
            workerThread = New System.Threading.Thread(AddressOf GetRecordsFromQb)
            ' The worker starts before the database is opened, so QuickBooks is already being read
            ' while the connection is made. It shares both queues, mRecordCount, gtotalRecord and
            ' the response globals with this thread.
            workerThread.Start()


            'Open database connection
            If OpenDatabaseConnection() = False Then
                ' Thread.Abort raises ThreadAbortException inside the worker. Its catch recognises
                ' that message and returns without logging, so only this connection failure is
                ' reported.
                workerThread.Abort()
                glog.LogEntry(gError, "Error Populating SalesTaxPaymentCheck Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The table is cleared only once the worker has parsed its first block.
            If Not FirstBlockParsed(workerThread, Function() mSalesTaxPaymentCheckParsedQueue.Count, TableNameQB) Then
                ' FirstBlockParsed gets the worker and a function that reads the queue length. A
                ' False result ends the load before the table is cleared, and CancelEvent is
                ' raised only when that stop came from a cancel.
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If

            ' Clearing waits until the first block is parsed, so a first QuickBooks query that
            ' fails leaves the existing rows in place.
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If

            ' In this loader the start query follows the clear, whereas Populate runs it before
            ' clearing.
            AppendStartQuery(TableNameDB)

            ' Each pass writes one block. The loop ends when the remaining count reaches zero or
            ' below, or when the worker has ended and everything it read has been written.
            While mRemainningCount > 0
                If gCancel Then
                    workerThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' While no block is ready the loop waits briefly. Once the worker has ended with
                ' nothing left to write, the loop ends; a worker that failed before reading every
                ' record ends the load without the end query.
                If mSalesTaxPaymentCheckParsedQueue.Count = 0 Then
                    ' The queue length is checked again together with IsAlive. The worker may
                    ' enqueue its last block between the outer check and here, and only an ended
                    ' worker with an empty queue should end the wait.
                    If Not workerThread.IsAlive AndAlso mSalesTaxPaymentCheckParsedQueue.Count = 0 Then
                        ' mRecordCount and gtotalRecord are the worker's own tallies from the
                        ' QuickBooks replies. This compares what QuickBooks reported with what the
                        ' worker read, not with what was written. When they match, every block has
                        ' already been dequeued and written.
                        If mRecordCount >= gtotalRecord Then Exit While
                        glog.LogEntry(gError, "Populate Block MultiThreat SalesTaxPaymentCheck  Table. Worker stopped before all records were read.", gMyName)
                        Return False
                    End If
                    ' The 10 ms pause keeps the wait from spinning at full speed while the worker
                    ' waits for QuickBooks.
                    System.Threading.Thread.Sleep(10)
                    Continue While
                End If

                'Update status
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    workerThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The remaining count drops by the configured block size, not by the size of the
                ' block just dequeued. A last, shorter block therefore still takes it to zero or
                ' below.
                mRemainningCount = mRemainningCount - gTask.AmountRecordsPerQuery
                ' This loop is the only consumer of the queue, so a block counted above is still
                ' there at the Dequeue. The lock keeps the Dequeue apart from the worker's Enqueue
                ' on the same queue object.
                SyncLock mSalesTaxPaymentCheckParsedQueue
                    salesTaxPaymentCheckList = mSalesTaxPaymentCheckParsedQueue.Dequeue
                End SyncLock
                'Send records to database
                SendResponseToDatabase(salesTaxPaymentCheckList)
                ' A new list per block drops the reference to the block just written, so memory
                ' holds only the blocks still queued.
                salesTaxPaymentCheckList = New List(Of SalesTaxPaymentCheck)
            End While
            If gCancel Then
                Return False
            End If
            ' The end query runs only on the normal exit, either after the last expected block or
            ' once the worker finished with all records read.
            AppendEndQuery(TableNameDB)
            Return True



        Catch ex As Exception
            ' The worker is stopped on any failure here, so it does not keep querying QuickBooks
            ' and filling the queue after the load has ended.
            If workerThread IsNot Nothing Then
                workerThread.Abort()
            End If
            glog.LogEntry(gError, "Populate Block MultiThreat SalesTaxPaymentCheck  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message)
            TraceErrorSave(TableNameQB)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Runs on the worker thread. It sends the first iterator request, then follow-up requests with
    ''' gIteratorID until the records read reach the total. Each reply is parsed into its own list
    ''' and queued for the consumer. Failures surface only in the log and NewError, and the consumer
    ''' sees them as a worker that ended before all records were read.
    ''' </summary>
    Private Sub GetRecordsFromQb()

        Dim mIteratorID As String
        Dim salesTaxPaymentCheckListTmp As List(Of SalesTaxPaymentCheck) = New List(Of SalesTaxPaymentCheck)
        Try
            ' initial Query

            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")
            ' An empty first reply ends the worker with nothing queued. The consumer then finds
            ' the worker gone without a first block.
            If gResponse = "" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb SalesTaxPaymentCheck  Table. " & gStatusMessage, gMyName)
                Exit Sub
            End If

            'Update status
            mResponseQueue.Enqueue(gResponse)
            ' The first reply carries both the records returned and the records still left on the
            ' iterator, so their sum replaces the total from the count query. Example: gRetCount
            ' "100" and gIteratorRemainingCount "150" give gtotalRecord 250 and mRecordCount 100.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)

            'Load XML to file
            TracePopulateSave(TableNameQB, mResponseQueue.Peek)
            ' The reply is traced through Peek, and then Dequeue hands the same text to the
            ' parser, so the trace and the parsed records come from one reply.
            WalkSalesTaxPaymentCheckQueryRs(salesTaxPaymentCheckListTmp, mResponseQueue.Dequeue)

            ' The enqueue is locked because the consumer dequeues from the same queue on the other
            ' thread.
            SyncLock mSalesTaxPaymentCheckParsedQueue
                mSalesTaxPaymentCheckParsedQueue.Enqueue(salesTaxPaymentCheckListTmp)
            End SyncLock
            ' A new list is made at once, so the block just queued is never added to while the
            ' consumer may be writing it.
            salesTaxPaymentCheckListTmp = New List(Of SalesTaxPaymentCheck)

            'Update status
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then Return

            ' Loop to next Query
            While mRecordCount < gtotalRecord
                ' Each pass asks for the next block from the same iterator. The loop stops once
                ' the counts returned add up to the total set from the first reply.
                If gCancel Then Return

                'To limit memory comsumption
                While (mSalesTaxPaymentCheckParsedQueue.Count > 10)
                    System.Threading.Thread.Sleep(100)
                End While

                ' False continues an existing iterator, and gIteratorID is the ID left by the
                ' previous reply.
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)

                'Update status
                mResponseQueue.Enqueue(gResponse)
                salesTaxPaymentCheckListTmp = New List(Of SalesTaxPaymentCheck)


                'Load XML to file
                TracePopulateSave(TableNameQB, mResponseQueue.Peek)
                WalkSalesTaxPaymentCheckQueryRs(salesTaxPaymentCheckListTmp, mResponseQueue.Dequeue)
                SyncLock mSalesTaxPaymentCheckParsedQueue
                    mSalesTaxPaymentCheckParsedQueue.Enqueue(salesTaxPaymentCheckListTmp)
                End SyncLock
                ' The count grows only after the block is queued. When the consumer sees
                ' mRecordCount reach gtotalRecord, every block read is therefore already in the
                ' queue.
                mRecordCount += Integer.Parse(gRetCount)

            End While

        Catch ex As Exception
            ' An abort from the consumer or a cancel is an expected stop and is not logged. The
            ' message text tested is the one ThreadAbortException carries on .NET Framework.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then
                Return
            End If
            glog.LogEntry(gError, "ErrorGetRecordsFromQb SalesTaxPaymentCheck  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message)
        End Try
    End Sub

#End Region

#Region "Populate Block"


    'Function populate , used to break queries into blocks
    Private Function PopulateBlock() As Boolean

        Dim mIteratorID As String = ""
        Dim mRemainningCount As Integer

        Try
            ' Reads QuickBooks in blocks on this thread: one block is queried, parsed and written
            ' before the next is asked for. The first block decides whether anything happens.
            ' Later blocks only add to what is already written.
            gRecordSent = 0
            mRecordCount = 0

            salesTaxPaymentCheckList = New List(Of SalesTaxPaymentCheck)
            'Update status
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' True starts a new iterator with no ID. Later calls pass False with the gIteratorID
            ' left by the previous reply.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' FirstReplyIsGood judges the first reply for this table. A False result returns
            ' before the database is opened or the table cleared.
            If Not FirstReplyIsGood(TableNameQB) Then Return False

            ' With no reply text passed, the parser reads gResponse from the first block.
            WalkSalesTaxPaymentCheckQueryRs(salesTaxPaymentCheckList)

            'Update status
            RaiseEvent StatusEvent("Sending records to database")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Open database connection
            If OpenDatabaseConnection() = False Then
                glog.LogEntry(gError, "Error Populating SalesTaxPaymentCheck Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Here the table is cleared only after the first block has come back with status 0
            ' and been parsed. Later blocks are written into it without clearing.
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                DeleteRecordFromDB(TableNameDB, True)
            End If
            AppendStartQuery(TableNameDB)
            ' The first block is written before the loop, using the same start query that covers
            ' the later blocks.
            SendResponseToDatabase(salesTaxPaymentCheckList)

            ' The totals come from the first reply's counters. Example: gRetCount "100" and
            ' gIteratorRemainingCount "150" make gtotalRecord 250. The loop then asks for two more
            ' blocks, taking mRecordCount to 200 and then 250.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)
            ' The trace call gets the running count of records read as its second argument, once
            ' after each block.
            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            Do While mRecordCount < gtotalRecord
                salesTaxPaymentCheckList = New List(Of SalesTaxPaymentCheck)
                'Update status
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Each later request continues the iterator from gIteratorID, which every reply
                ' replaces.
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)

                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The count is raised before parsing and writing. A block whose writes fail still
                ' counts as read, and the loop does not ask for it again.
                mRecordCount += Integer.Parse(gRetCount)
                WalkSalesTaxPaymentCheckQueryRs(salesTaxPaymentCheckList)

                'Update status
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                'Send records to database
                SendResponseToDatabase(salesTaxPaymentCheckList)
                TracePopulateSave(TableNameQB, mRecordCount.ToString)
            Loop
            If gCancel Then
                Return False
            End If
            ' The end query runs only when the last block was written without a cancel.
            AppendEndQuery(TableNameDB)

            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block SalesTaxPaymentCheck  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating Block ", ex.Message)
            Return False
        End Try
    End Function

#End Region

#Region "RefreshFromQB"
    ''' <summary>
    ''' Brings the table up to date with changes in QuickBooks. It first removes rows for
    ''' transactions that QuickBooks reports as deleted, then queries changed records and writes
    ''' them so that each TxnID already stored is updated instead of inserted. Unlike Populate, it
    ''' never clears the table and never splits the query into blocks.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            'Update status
            glog.LogEntry(gInfo, "Refreshing SalesTaxPaymentCheck Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing SalesTaxPaymentCheck Table.")
            gRecordSent = 0
            salesTaxPaymentCheckList = New List(Of SalesTaxPaymentCheck)

            'Update status
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Update status
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Selects the deleted records since the last DateTime used and handles each one
            HandlesDeletedTxnFromQB()

            ' SendRequestToQB_RefreshOperation sends the changed-records query, and the reply
            ' lands in gResponse like the full query.
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)

            'Update status
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gResponse = "" Then
                glog.LogEntry(gError, "SalesTaxPaymentCheck: " & gStatusMessage, gMyName)
                Return False
            End If

            'Read Query Response
            GetAttributes(TableNameQB)
            ' Status "0" means changed records came back. Any other code goes to the message
            ' checks below, where "no match" means nothing changed.
            If gStatusCode = "0" Then

                'Load XML to file
                TraceRefreshSave(TableNameQB)

                'Walk each record to the response
                WalkSalesTaxPaymentCheckQueryRs(salesTaxPaymentCheckList)

                'Update status
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                'SetTotalRecordCount
                gtotalRecord = salesTaxPaymentCheckList.Count
                gRecordSent = 0
                'Send records to database
                mRefreshing = True
                SendResponseToDatabase(salesTaxPaymentCheckList)
                mRefreshing = False
                If gCancel Then
                    Return False
                End If
                Return True
            End If
            ' Two forms of the no-match message are logged as information, meaning nothing changed
            ' since the last run. Both still return False, the same as a real error.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "SalesTaxPaymentCheck table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                Return False
            ElseIf gStatusMessage = "SalesTaxPaymentCheck table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing SalesTaxPaymentCheck table. " & gStatusMessage, gMyName)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing SalesTaxPaymentCheck table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try
    End Function

#End Region

#Region "HandlesDeletedTxnFromQB"
    ''' <summary>
    ''' Asks QuickBooks for deleted transactions of this type. For each TxnID returned, it removes
    ''' that check's lines and then its row from the database. Errors are logged and swallowed, so
    ''' RefreshFromQB goes on to its changed-records query either way.
    ''' </summary>
    Private Sub HandlesDeletedTxnFromQB()
        Try
            SendRequestToQB_TxnDeletedQuery(TableNameQB, EnumTableName)
            GetAttributesTxnDeleted()
            ' Only status "0" walks the deleted list. Any other status leaves the database
            ' unchanged and is not logged here.
            If gStatusCode = "0" Then

                WalkTxnDeletedRetQueryRs()
                Dim rowsAffected As Boolean = False
                For Each txndeleteRet In gTxnDeletedRetList
                    ' The lines go first and then the check row, both keyed by the deleted TxnID.
                    DeleteChildRecordFromDB("salestaxpaymentchecklineret", txndeleteRet.TxnID)
                    DeleteTxnRecordFromDB(TableNameDB, txndeleteRet.TxnID, rowsAffected)
                    ' The TxnDeleted log entry is written only when rowsAffected comes back True
                    ' from the row delete.
                    If rowsAffected Then
                        glog.LogEntry(gInfo, txndeleteRet.PrintData, "TxnDeleted")
                    End If
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedTxnFromQB SalesTaxPaymentCheck table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedTxnFromQB", ex.Message)
        End Try


    End Sub
#End Region

#Region "UpdateToQB"
    ''' <summary>
    ''' Sends pending database changes to QuickBooks. Rows marked for update, add and delete are
    ''' read into one list in that order. Each row gets its lines loaded and is then dispatched by
    ''' its Operation value. A failure on one record is logged and the loop moves on, so only a
    ''' cancel or an error outside the per-record block returns False.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            'Update status
            glog.LogEntry(gInfo, "Updating to QuickBooks. SalesTaxPaymentCheck table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. SalesTaxPaymentCheck table.")
            gRecordSent = 0
            ' Each record uses the next request ID, whether it succeeds or fails. Example: two
            ' updates and one add are sent as requests 1, 2 and 3.
            Dim mRequestID As Integer = 1
            ' Request and reply XML per TxnID are collected here for TraceUpdateSave at the end.
            ' The three operation methods append to both lists.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))
            salesTaxPaymentCheckListToUpd = New List(Of SalesTaxPaymentCheck)

            ' The three readers run one after another and fill the same list. Each reader is
            ' closed before the next query runs.
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim salesTaxPaymentCheckTemp As New SalesTaxPaymentCheck
                    salesTaxPaymentCheckTemp.SetDataFromDB(dataReaderObject)
                    salesTaxPaymentCheckListToUpd.Add(salesTaxPaymentCheckTemp)
                End While
                dataReaderObject.Close()
            End If

            'Add records to update
            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim salesTaxPaymentCheckTemp As New SalesTaxPaymentCheck
                    salesTaxPaymentCheckTemp.SetDataFromDB(dataReaderObject)
                    salesTaxPaymentCheckListToUpd.Add(salesTaxPaymentCheckTemp)
                End While
                dataReaderObject.Close()
            End If

            'Delete records in QB
            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim salesTaxPaymentCheckTemp As New SalesTaxPaymentCheck
                    salesTaxPaymentCheckTemp.SetDataFromDB(dataReaderObject)
                    salesTaxPaymentCheckListToUpd.Add(salesTaxPaymentCheckTemp)
                End While
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            For Each salesTaxPaymentCheck As SalesTaxPaymentCheck In salesTaxPaymentCheckListToUpd
                'Verify if there is any child record
                dataReaderObject = GetDataRecordsByTableChildName("salestaxpaymentchecklineret", salesTaxPaymentCheck.TxnID)
                While dataReaderObject.Read
                    Dim salesTaxPaymentCheckLineTmp As New SalesTaxPaymentCheckLineRet
                    salesTaxPaymentCheckLineTmp.SetDataFromDB(dataReaderObject)
                    salesTaxPaymentCheck.salesTaxPaymentCheckLineRetList.Add(salesTaxPaymentCheckLineTmp)
                End While
                dataReaderObject.Close()

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next
            ' The progress totals for deletes, adds and updates come from the table entry for
            ' gCurrentTableNameDB, not from the counts of rows just read.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
            For Each salesTaxPaymentCheck As SalesTaxPaymentCheck In salesTaxPaymentCheckListToUpd
                Try
                    ' Both are globals read by the operation methods. gIDKEYUpdating tags their
                    ' NewError rows. gUserData is copied into the record written back after an add
                    ' or update.
                    gIDKEYUpdating = salesTaxPaymentCheck.TxnID
                    gUserData = salesTaxPaymentCheck.UserData
                    ' Operation is compared with exact lowercase text. A value other than delete,
                    ' add or update still uses up a request ID but sends nothing.
                    If salesTaxPaymentCheck.Operation = "delete" Then
                        DeleteRecords(salesTaxPaymentCheck)
                    End If
                    If salesTaxPaymentCheck.Operation = "add" Then
                        AddRecords(salesTaxPaymentCheck, mRequestID)
                    End If
                    If salesTaxPaymentCheck.Operation = "update" Then
                        ModRecords(salesTaxPaymentCheck, mRequestID)
                    End If
                    mRequestID += 1
                Catch ex As Exception
                    ' The ID is advanced in the catch as well, so there is one ID per record even
                    ' after a failure.
                    mRequestID += 1
                    glog.LogEntry(gError, "Error Updating QuickBooks SalesTaxPaymentCheck table. TxnID:" & salesTaxPaymentCheck.TxnID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

            Next
            ' The trace is saved only when the loop finishes, because a cancel returns before it.
            TraceUpdateSave(TableNameQB)
            Return True
        Catch ex As Exception
            glog.LogEntry(gError, "Error Updating QuickBooks SalesTaxPaymentCheck table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try
    End Function
#End Region

#Region "Delete Records"
    ''' <summary>
    ''' Deletes one transaction in QuickBooks by TxnID and records the request and reply for the
    ''' trace. On success it counts the deletion and, when gRefreshDatabase is set, removes the row
    ''' and its lines locally. On failure it logs and calls SetOperationFieldTxnID for the row.
    ''' </summary>
    Private Sub DeleteRecords(_tempSalesTaxPaymentCheck As SalesTaxPaymentCheck)
        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            DeleteTxnRecordFromQB(_tempSalesTaxPaymentCheck.TxnID, TableNameQB)

            ' The request XML is taken from gXmlBuilder right after the call, so it is the delete
            ' request just sent.
            gRequestXmlList.Add(Tuple.Create(_tempSalesTaxPaymentCheck.TxnID, gXmlBuilder.GetXmlRequest()))

            ' gResponseQBError is appended to the reply text, so the trace shows the QuickBooks
            ' error beside the raw reply.
            gResponseXmlList.Add(Tuple.Create(_tempSalesTaxPaymentCheck.TxnID, gResponse & gResponseQBError))

            ' Only status "0" counts as deleted. Any other code keeps the local row and its lines.
            If gStatusCode = "0" Then
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempSalesTaxPaymentCheck.TxnID, gMyName)

                If gRefreshDatabase Then
                    DeleteTxnRecordFromDB(TableNameDB, _tempSalesTaxPaymentCheck.TxnID, False)
                    ' Lines are stored with PARENT_IDKEY = the check's TxnID.
                    DeleteChildRecordFromDB("salestaxpaymentchecklineret", _tempSalesTaxPaymentCheck.TxnID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempSalesTaxPaymentCheck.TxnID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If

            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: SalesTaxPaymentCheck. Record: " & _tempSalesTaxPaymentCheck.TxnID & ". " & gStatusMessage, gMyName)
                SetOperationFieldTxnID(TableNameDB, _tempSalesTaxPaymentCheck.TxnID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. SalesTaxPaymentCheck table. TxnID:" & _tempSalesTaxPaymentCheck.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
#End Region

#Region "Add Records"
    ''' <summary>
    ''' Creates one record in QuickBooks from a database row. CheckBeforeSend_AddRq validates it
    ''' first, and a non-empty result is logged as the error with nothing sent. After a successful
    ''' add, the row held under the local TxnID can be replaced by the record QuickBooks returned.
    ''' </summary>
    Private Sub AddRecords(_tempSalesTaxPaymentCheck As SalesTaxPaymentCheck, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            Dim mErrorString As String = ""


            mErrorString = _tempSalesTaxPaymentCheck.CheckBeforeSend_AddRq
            If mErrorString = "" Then

                'Build header depend on the query type
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)


                ' BuildXml_AddRq returns an error text when the body cannot be built. The method
                ' then leaves without sending, logging or adding to the trace lists.
                If _tempSalesTaxPaymentCheck.BuildXml_AddRq <> "" Then
                    Exit Sub
                End If

                'Build footer depend on the query type
                BuildXmlTableFooterAddRq(TableNameQB)

                'Send xml requestcreated to QB
                gResponse = gXmlBuilder.NewSendRequest()


                'Read Query Response
                GetAttributesFromAddRs(TableNameQB)
                ' gOperationResult keeps the QuickBooks error text when there is one, otherwise
                ' the reply's severity. It is replaced by "Added" below when the row is refreshed.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(_tempSalesTaxPaymentCheck.TxnID, gXmlBuilder.GetXmlRequest()))

                gResponseXmlList.Add(Tuple.Create(_tempSalesTaxPaymentCheck.TxnID, gResponse))


                ' Any severity other than Error counts as added, so a reply with a non-error
                ' status still succeeds. An empty reply counts as failure.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    If gRefreshDatabase Then


                        RaiseEvent StatusEvent("Record deleted on the database...")

                        'Create List of entries to populate
                        salesTaxPaymentCheckList = New List(Of SalesTaxPaymentCheck)
                        ' True selects the AddRs element of the reply. The parsed record carries
                        ' the TxnID and EditSequence that QuickBooks returned.
                        WalkSalesTaxPaymentCheckQueryRs(salesTaxPaymentCheckList, gResponse, True)
                        ' UserData is not part of the QuickBooks response, so it is taken from
                        ' the database row that was sent.
                        ' The record is in QuickBooks now; when the reply held no record, the row kept
                        ' under the local ID is marked so that it is not added again.
                        If salesTaxPaymentCheckList.Count = 0 Then SetOperationFieldTxnID(TableNameDB, _tempSalesTaxPaymentCheck.TxnID)
                        salesTaxPaymentCheckList.First.UserData = gUserData
                        ' The row and lines stored under the local TxnID are deleted before the
                        ' returned record is written, so the row is replaced rather than kept
                        ' beside the new one.
                        DeleteTxnRecordFromDB(TableNameDB, _tempSalesTaxPaymentCheck.TxnID, False)
                        DeleteChildRecordFromDB("salestaxpaymentchecklineret", _tempSalesTaxPaymentCheck.TxnID)

                        SendResponseToDatabase(salesTaxPaymentCheckList)
                        gOperationResult = "Added"

                        ' The mark is set on the returned TxnID, which is the row just written,
                        ' not the local ID removed above.
                        SetOperationFieldTxnID(TableNameDB, salesTaxPaymentCheckList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If
                Else

                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)

                    glog.LogEntry(gError, "Error adding record. Table: SalesTaxPaymentCheck. " & gStatusMessage, gMyName)
                    SetOperationFieldTxnID(TableNameDB, _tempSalesTaxPaymentCheck.TxnID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' A record that fails validation still gets an entry in both trace lists: an empty
                ' request and the validation text as its reply.
                gRequestXmlList.Add(Tuple.Create(_tempSalesTaxPaymentCheck.TxnID, ""))

                gResponseXmlList.Add(Tuple.Create(_tempSalesTaxPaymentCheck.TxnID, mErrorString))

                glog.LogEntry(gError, "SalesTaxPaymentCheck table. TxnID: " & _tempSalesTaxPaymentCheck.TxnID & ". Error . " & mErrorString, gMyName)

                NewError(TableNameQB, "AddRecords", mErrorString, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. SalesTaxPaymentCheck table. TxnID:" & _tempSalesTaxPaymentCheck.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try


    End Sub

#End Region

#Region "Modify Records"
    ''' <summary>
    ''' Sends one changed record to QuickBooks. When the reply has status 3200, it takes the
    ''' EditSequence from the reply and sends again. On success the returned record is written back
    ''' over the stored row. On failure the error is logged and the row is passed to
    ''' SetOperationFieldTxnID.
    ''' </summary>
    Private Sub ModRecords(_tempSalesTaxPaymentCheck As SalesTaxPaymentCheck, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return
            End If

            Dim mErrorString As String = ""
            Dim mResponseString As String = ""

            ' The validation text is empty when the record can be sent. Otherwise it is logged and
            ' traced as the reply in the Else branch at the end.
            mResponseString = _tempSalesTaxPaymentCheck.CheckBeforeSend_ModRq
            If mResponseString = "" Then

                'Build header depend on the query type
                While True


                    ' The header, body and footer are rebuilt on every pass. A resend therefore
                    ' carries the EditSequence copied at the end of the previous pass.
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    If _tempSalesTaxPaymentCheck.BuildXml_ModRq <> "" Then
                        Exit Sub
                    End If
                    'Build footer depend on the query type
                    BuildXmlTableFooterModRq(TableNameQB)

                    'Send xml requestcreated to QB
                    gResponse = gXmlBuilder.NewSendRequest()


                    'Read Query Response
                    GetAttributesFromModRs(TableNameQB)
                    ' Only code 3200 repeats the request. Any other code, success included, leaves
                    ' the loop with that reply in gResponse.
                    If gStatusCode <> "3200" Then
                        Exit While
                    End If
                    'Update EditSequence after Modify
                    Dim salesTaxPaymentChecksTmp As List(Of SalesTaxPaymentCheck) = New List(Of SalesTaxPaymentCheck)
                    ' The skipped optional argument leaves _AddRs False, and True selects the
                    ' ModRs element of the reply.
                    WalkSalesTaxPaymentCheckQueryRs(salesTaxPaymentChecksTmp, gResponse, , True)
                    _tempSalesTaxPaymentCheck.EditSequence = salesTaxPaymentChecksTmp.First.EditSequence
                End While

                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If

                gRequestXmlList.Add(Tuple.Create(_tempSalesTaxPaymentCheck.TxnID, gXmlBuilder.GetXmlRequest))

                gResponseXmlList.Add(Tuple.Create(_tempSalesTaxPaymentCheck.TxnID, gResponse))

                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' Set before the refresh, so the result reads Updated even when
                    ' gRefreshDatabase is off.
                    gOperationResult = "Updated"

                    If gRefreshDatabase Then

                        salesTaxPaymentCheckList = New List(Of SalesTaxPaymentCheck)
                        WalkSalesTaxPaymentCheckQueryRs(salesTaxPaymentCheckList, gResponse, , True)
                        ' The first parsed record is the one just modified. It gets the UserData
                        ' read from the database row before being written back.
                        salesTaxPaymentCheckList.First.UserData = gUserData

                        ' The row exists already, so the writers must look it up and update it.
                        mRefreshing = True
                        SendResponseToDatabase(salesTaxPaymentCheckList)
                        mRefreshing = False
                        ' The mark uses the TxnID from the reply, which is the same check that was
                        ' modified.
                        SetOperationFieldTxnID(TableNameDB, salesTaxPaymentCheckList.First.TxnID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")

                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)

                    glog.LogEntry(gError, "Error modifying record. Table: SalesTaxPaymentCheck. " & gStatusMessage, gMyName)
                    SetOperationFieldTxnID(TableNameDB, _tempSalesTaxPaymentCheck.TxnID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If
            Else
                ' Validation failures still leave an empty request and the validation text as
                ' reply in the trace lists, one entry each for this TxnID.
                gRequestXmlList.Add(Tuple.Create(_tempSalesTaxPaymentCheck.TxnID, ""))

                gResponseXmlList.Add(Tuple.Create(_tempSalesTaxPaymentCheck.TxnID, mResponseString))
                glog.LogEntry(gError, "SalesTaxPaymentCheck table. TxnID: " & _tempSalesTaxPaymentCheck.TxnID & ". Error . " & mResponseString, gMyName)
                NewError(TableNameQB, "ModRecords", mResponseString, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. SalesTaxPaymentCheck table. TxnID:" & _tempSalesTaxPaymentCheck.TxnID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

#End Region

#Region "SendResponseToDatabase"
    ''' <summary>
    ''' Routes the list to the writer for the configured database. SQLOLE and SQLNCli share the
    ''' SqlClient writer, and any other type writes nothing. Errors are logged and added to the
    ''' error list.
    ''' </summary>
    Private Sub SendResponseToDatabase(_salesTaxPaymentCheckList As List(Of SalesTaxPaymentCheck))
        Try
            ' The writer is chosen again on every call from gDatabaseSchema.DbType, so the block
            ' loaders keep the same writer for all their blocks as long as the schema does not
            ' change.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_salesTaxPaymentCheckList)
                Case DatabaseType.SQLServer
                    SQLServerPopulate(_salesTaxPaymentCheckList)
                ' Azure uses the SQL Server writer and its SqlClient connection.
                Case DatabaseType.Azure
                    SQLServerPopulate(_salesTaxPaymentCheckList)
                Case DatabaseType.MySQL
                    MySQLServerPopulate(_salesTaxPaymentCheckList)
                Case DatabaseType.Oracle
                    OraclePopulate(_salesTaxPaymentCheckList)
            End Select

        Catch ex As Exception
            ' The writers catch errors per record, so this catch sees only failures outside their
            ' loops.
            glog.LogEntry(gError, "Error Sending SalesTaxPaymentCheck Response to database. " & ex.Message, gMyName)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "")
        End Try
    End Sub
#End Region

#Region "Store on Database"
    ''' <summary>
    ''' Writes checks to Access through OleDb in two passes. First each check gets one INSERT or
    ''' UPDATE built from its non-empty fields, then the lines of all checks are written. Each check
    ''' has its own Try, so one bad row is logged and the rest are still written.
    ''' </summary>
    Private Sub AccessPopulate(_salesTaxPaymentCheckList As List(Of SalesTaxPaymentCheck))

        Dim strSql As String = ""
        Dim strSql2 As String = ""
        Dim strSqlFields As String = ""
        Dim strSqlValues As String = ""
        ' Declared outside the loop and set only when the existence lookup runs. When
        ' gSupportUserDataField is False, gAppendData is not empty and no refresh is writing, it stays 0 and every
        ' record is inserted without a lookup.
        Dim mExist As Object = 0

        For Each salesTaxPaymentCheck As SalesTaxPaymentCheck In _salesTaxPaymentCheckList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                ' gRecordSent rises before the write, so progress counts attempts, including rows
                ' that then fail.
                gRecordSent += 1
                strSql2 = ""
                RaiseEvent StatusEvent("Sending to database: SalesTaxPaymentCheck")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The lookup runs when user data is kept, when gAppendData is empty or during a refresh. In
                ' those cases an existing TxnID leads to an UPDATE instead of a second row.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    strSql = "SELECT COUNT(*) FROM salestaxpaymentcheck WHERE TxnID = @TxnID"
                    commandAccess = New OleDbCommand(strSql, oConnAccess)
                    commandAccess.Parameters.AddWithValue("@TxnID", If(salesTaxPaymentCheck.TxnID, ""))
                    ' ExecuteScalar returns the COUNT as an Object. The comparison below is
                    ' late-bound, so whatever numeric type the provider returns compares with
                    ' zero.
                    mExist = commandAccess.ExecuteScalar
                    commandAccess.Dispose()
                End If
                If mExist > 0 Then
                    ' Only non-empty fields join the SET list, so an empty value in the record
                    ' leaves that column as stored. LSData is always set to an empty string, which
                    ' also ensures at least one assignment before the WHERE clause.
                    strSql2 = "UPDATE salestaxpaymentcheck Set "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        ' OleDb binds parameters by position, not by name. Each AddWithValue must
                        ' therefore come in the same order as its placeholder in the text, and
                        ' @TxnID is added last because the WHERE clause comes last.
                        .Parameters.Clear()
                        ' TimeCreated is the only field without a leading comma. When it is
                        ' missing, the text begins "Set ," and the Replace below removes that
                        ' comma.
                        If salesTaxPaymentCheck.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(salesTaxPaymentCheck.TimeCreated))
                            strSql2 += "TimeCreated=@TimeCreated"
                        End If
                        If salesTaxPaymentCheck.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(salesTaxPaymentCheck.TimeModified))
                            strSql2 += ",TimeModified=@TimeModified"
                        End If
                        If salesTaxPaymentCheck.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", salesTaxPaymentCheck.EditSequence)
                            strSql2 += ",EditSequence=@EditSequence"
                        End If
                        If salesTaxPaymentCheck.TxnNumber <> "" Then
                            ' TxnNumber is parsed as Int32. Text that is not a whole number throws
                            ' and sends the record to the catch, so its row is not written.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(salesTaxPaymentCheck.TxnNumber))
                            strSql2 += ",TxnNumber=@TxnNumber"
                        End If
                        If salesTaxPaymentCheck.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", salesTaxPaymentCheck.PayeeEntityRef_ListID)
                            strSql2 += ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
                        End If

                        If salesTaxPaymentCheck.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", salesTaxPaymentCheck.PayeeEntityRef_FullName)
                            strSql2 += ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
                        End If

                        If salesTaxPaymentCheck.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(salesTaxPaymentCheck.TxnDate))
                            strSql2 += ",TxnDate=@TxnDate"
                        End If

                        If salesTaxPaymentCheck.BankAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_ListID", salesTaxPaymentCheck.BankAccountRef_ListID)
                            strSql2 += ",BankAccountRef_ListID=@BankAccountRef_ListID"
                        End If

                        If salesTaxPaymentCheck.BankAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_FullName", salesTaxPaymentCheck.BankAccountRef_FullName)
                            strSql2 += ",BankAccountRef_FullName=@BankAccountRef_FullName"
                        End If

                        If salesTaxPaymentCheck.Amount <> "" Then
                            ' Amounts are read in the invariant culture, so a dot is always the
                            ' decimal separator: "1234.50" becomes 1234.50 whatever the machine's
                            ' locale.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(salesTaxPaymentCheck.Amount, Globalization.CultureInfo.InvariantCulture))
                            strSql2 += ",Amount=@Amount"
                        End If

                        If salesTaxPaymentCheck.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", salesTaxPaymentCheck.RefNumber)
                            strSql2 += ",RefNumber=@RefNumber"
                        End If

                        If salesTaxPaymentCheck.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", salesTaxPaymentCheck.Memo)
                            ' Memo is written in brackets so Access reads it as a column name. The
                            ' parameter name only has to match between the text and AddWithValue.
                            strSql2 += ",[Memo]=@FooMemo"
                        End If
                        If salesTaxPaymentCheck.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", salesTaxPaymentCheck.Address_Addr1)
                            strSql2 += ",Address_Addr1=@Address_Addr1"
                        End If

                        If salesTaxPaymentCheck.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", salesTaxPaymentCheck.Address_Addr2)
                            strSql2 += ",Address_Addr2=@Address_Addr2"
                        End If

                        If salesTaxPaymentCheck.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", salesTaxPaymentCheck.Address_Addr3)
                            strSql2 += ",Address_Addr3=@Address_Addr3"
                        End If

                        If salesTaxPaymentCheck.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", salesTaxPaymentCheck.Address_Addr4)
                            strSql2 += ",Address_Addr4=@Address_Addr4"
                        End If

                        If salesTaxPaymentCheck.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", salesTaxPaymentCheck.Address_Addr5)
                            strSql2 += ",Address_Addr5=@Address_Addr5"
                        End If

                        If salesTaxPaymentCheck.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", salesTaxPaymentCheck.Address_City)
                            strSql2 += ",Address_City=@Address_City"
                        End If

                        If salesTaxPaymentCheck.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", salesTaxPaymentCheck.Address_State)
                            strSql2 += ",Address_State=@Address_State"
                        End If

                        If salesTaxPaymentCheck.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", salesTaxPaymentCheck.Address_PostalCode)
                            strSql2 += ",Address_PostalCode=@Address_PostalCode"
                        End If

                        If salesTaxPaymentCheck.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", salesTaxPaymentCheck.Address_Country)
                            strSql2 += ",Address_Country=@Address_Country"
                        End If

                        If salesTaxPaymentCheck.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", salesTaxPaymentCheck.Address_Note)
                            strSql2 += ",Address_Note=@Address_Note"
                        End If


                        If salesTaxPaymentCheck.IsToBePrinted <> "" Then
                            ' Convert.ToBoolean accepts "true" or "false" in any letter case. Any
                            ' other text throws, and the record goes to the catch.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(salesTaxPaymentCheck.IsToBePrinted))
                            strSql2 += ",IsToBePrinted=@IsToBePrinted"
                        End If

                        If salesTaxPaymentCheck.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", salesTaxPaymentCheck.ExternalGUID)
                            strSql2 += ",ExternalGUID=@ExternalGUID"
                        End If
                        .Parameters.AddWithValue("@LSData", "")
                        strSql2 += ",LSData=@LSData"
                        ' An empty UserData is left out, so the UserData already stored stays when
                        ' the record arrives without one.
                        If salesTaxPaymentCheck.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", salesTaxPaymentCheck.UserData)
                            strSql2 += ",UserData=@UserData"
                        End If


                        .Parameters.AddWithValue("@TxnID", If(salesTaxPaymentCheck.TxnID, ""))
                        strSql2 += " WHERE TxnID=@TxnID"
                        ' Example: with TimeCreated empty and TimeModified set, the text starts
                        ' "UPDATE salestaxpaymentcheck Set ,TimeModified=" and becomes "Set
                        ' TimeModified=". The match depends on the exact opening text and spacing
                        ' above.
                        strSql2 = strSql2.Replace("UPDATE salestaxpaymentcheck Set ,", "UPDATE salestaxpaymentcheck Set ")
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strSql2
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' The counter rises once per statement that ran without throwing. The row
                    ' count from ExecuteNonQuery is not checked.
                    gRowsUpdated += 1
                Else
                    strSqlFields = ""
                    strSqlValues = ""
                    strSql2 = "INSERT INTO salestaxpaymentcheck ( "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        ' TxnID opens the column list without a comma, and every later field adds
                        ' its own leading comma.
                        If salesTaxPaymentCheck.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", salesTaxPaymentCheck.TxnID)
                            strSqlFields += "TxnID"
                            strSqlValues += "@TxnID"
                        End If

                        If salesTaxPaymentCheck.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(salesTaxPaymentCheck.TimeCreated))
                            strSqlFields += ",TimeCreated"
                            strSqlValues += ",@TimeCreated"
                        End If

                        If salesTaxPaymentCheck.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(salesTaxPaymentCheck.TimeModified))
                            strSqlFields += ",TimeModified"
                            strSqlValues += ",@TimeModified"
                        End If

                        If salesTaxPaymentCheck.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", salesTaxPaymentCheck.EditSequence)
                            strSqlFields += ",EditSequence"
                            strSqlValues += ",@EditSequence"
                        End If

                        If salesTaxPaymentCheck.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(salesTaxPaymentCheck.TxnNumber))
                            strSqlFields += ",TxnNumber"
                            strSqlValues += ",@TxnNumber"
                        End If

                        If salesTaxPaymentCheck.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", salesTaxPaymentCheck.PayeeEntityRef_ListID)
                            strSqlFields += ",PayeeEntityRef_ListID"
                            strSqlValues += ",@PayeeEntityRef_ListID"
                        End If

                        If salesTaxPaymentCheck.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", salesTaxPaymentCheck.PayeeEntityRef_FullName)
                            strSqlFields += ",PayeeEntityRef_FullName"
                            strSqlValues += ",@PayeeEntityRef_FullName"
                        End If

                        If salesTaxPaymentCheck.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(salesTaxPaymentCheck.TxnDate))
                            strSqlFields += ",TxnDate"
                            strSqlValues += ",@TxnDate"
                        End If

                        If salesTaxPaymentCheck.BankAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_ListID", salesTaxPaymentCheck.BankAccountRef_ListID)
                            strSqlFields += ",BankAccountRef_ListID"
                            strSqlValues += ",@BankAccountRef_ListID"
                        End If

                        If salesTaxPaymentCheck.BankAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_FullName", salesTaxPaymentCheck.BankAccountRef_FullName)
                            strSqlFields += ",BankAccountRef_FullName"
                            strSqlValues += ",@BankAccountRef_FullName"
                        End If

                        If salesTaxPaymentCheck.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(salesTaxPaymentCheck.Amount, Globalization.CultureInfo.InvariantCulture))
                            strSqlFields += ",Amount"
                            strSqlValues += ",@Amount"
                        End If

                        If salesTaxPaymentCheck.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", salesTaxPaymentCheck.RefNumber)
                            strSqlFields += ",RefNumber"
                            strSqlValues += ",@RefNumber"
                        End If

                        If salesTaxPaymentCheck.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", salesTaxPaymentCheck.Memo)
                            strSqlFields += ",[Memo]"
                            strSqlValues += ",@FooMemo"
                        End If
                        If salesTaxPaymentCheck.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", salesTaxPaymentCheck.Address_Addr1)
                            strSqlFields += ",Address_Addr1"
                            strSqlValues += ",@Address_Addr1"
                        End If

                        If salesTaxPaymentCheck.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", salesTaxPaymentCheck.Address_Addr2)
                            strSqlFields += ",Address_Addr2"
                            strSqlValues += ",@Address_Addr2"
                        End If

                        If salesTaxPaymentCheck.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", salesTaxPaymentCheck.Address_Addr3)
                            strSqlFields += ",Address_Addr3"
                            strSqlValues += ",@Address_Addr3"
                        End If

                        If salesTaxPaymentCheck.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", salesTaxPaymentCheck.Address_Addr4)
                            strSqlFields += ",Address_Addr4"
                            strSqlValues += ",@Address_Addr4"
                        End If

                        If salesTaxPaymentCheck.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", salesTaxPaymentCheck.Address_Addr5)
                            strSqlFields += ",Address_Addr5"
                            strSqlValues += ",@Address_Addr5"
                        End If

                        If salesTaxPaymentCheck.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", salesTaxPaymentCheck.Address_City)
                            strSqlFields += ",Address_City"
                            strSqlValues += ",@Address_City"
                        End If

                        If salesTaxPaymentCheck.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", salesTaxPaymentCheck.Address_State)
                            strSqlFields += ",Address_State"
                            strSqlValues += ",@Address_State"
                        End If

                        If salesTaxPaymentCheck.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", salesTaxPaymentCheck.Address_PostalCode)
                            strSqlFields += ",Address_PostalCode"
                            strSqlValues += ",@Address_PostalCode"
                        End If

                        If salesTaxPaymentCheck.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", salesTaxPaymentCheck.Address_Country)
                            strSqlFields += ",Address_Country"
                            strSqlValues += ",@Address_Country"
                        End If

                        If salesTaxPaymentCheck.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", salesTaxPaymentCheck.Address_Note)
                            strSqlFields += ",Address_Note"
                            strSqlValues += ",@Address_Note"
                        End If


                        If salesTaxPaymentCheck.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(salesTaxPaymentCheck.IsToBePrinted))
                            strSqlFields += ",IsToBePrinted"
                            strSqlValues += ",@IsToBePrinted"
                        End If

                        If salesTaxPaymentCheck.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", salesTaxPaymentCheck.ExternalGUID)
                            strSqlFields += ",ExternalGUID"
                            strSqlValues += ",@ExternalGUID"
                        End If
                        If salesTaxPaymentCheck.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", salesTaxPaymentCheck.UserData)
                            strSqlFields += ",UserData"
                            strSqlValues += ",@UserData"
                        End If
                        ' The field and value lists follow the same order as the parameters, which
                        ' positional binding needs. Example: with TxnID, TxnDate and Amount set
                        ' the text is "INSERT INTO salestaxpaymentcheck ( TxnID,TxnDate,Amount )
                        ' VALUES ( @TxnID,@TxnDate,@Amount )".
                        strSql2 += strSqlFields & " ) VALUES ( " & strSqlValues & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strSql2
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' commandAccess is a shared command variable. It is disposed here in case the
                ' failure came before the Dispose inside the Try.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & salesTaxPaymentCheck.TxnID & ". " & strSql2 & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Access", ex.Message, salesTaxPaymentCheck.TxnID)
            End Try
        Next

        ' Lines are written in a second pass after every check in the list, and only when sub
        ' tables are populated. A check whose response carries no lines only has the lines
        ' already stored for it deleted.
        If gSupportSubTablesPopulate Then
            For Each salesTaxPaymentCheck As SalesTaxPaymentCheck In _salesTaxPaymentCheckList
                If salesTaxPaymentCheck.salesTaxPaymentCheckLineRetList.Count > 0 Then
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        End If
                        'Delete subtable records
                        DeleteChildRecordFromDB("salestaxpaymentchecklineret", salesTaxPaymentCheck.TxnID)
                        RaiseEvent StatusEvent("Sending to database: SalesTaxPaymentCheckLineRet")
                        ' mCount restarts for each check, so RecordEvent here reports the lines of
                        ' this check against that check's own line count.
                        Dim mCount As Long = 0
                        Dim mcountTotal As Long = salesTaxPaymentCheck.salesTaxPaymentCheckLineRetList.Count
                        For Each salesTaxPaymentCheckLine As SalesTaxPaymentCheckLineRet In salesTaxPaymentCheck.salesTaxPaymentCheckLineRetList
                            mCount += 1
                            RaiseEvent RecordEvent(mCount, mcountTotal)
                            strSqlFields = ""
                            strSqlValues = ""
                            strSql2 = "INSERT INTO salestaxpaymentchecklineret ( "
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()

                                If salesTaxPaymentCheckLine.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", salesTaxPaymentCheckLine.TxnLineID)
                                    strSqlFields += "TxnLineID"
                                    strSqlValues += "@TxnLineID"
                                End If

                                If salesTaxPaymentCheckLine.ItemSalesTaxRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", salesTaxPaymentCheckLine.ItemSalesTaxRef_ListID)
                                    strSqlFields += ",ItemSalesTaxRef_ListID"
                                    strSqlValues += ",@ItemSalesTaxRef_ListID"
                                End If

                                If salesTaxPaymentCheckLine.ItemSalesTaxRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", salesTaxPaymentCheckLine.ItemSalesTaxRef_FullName)
                                    strSqlFields += ",ItemSalesTaxRef_FullName"
                                    strSqlValues += ",@ItemSalesTaxRef_FullName"
                                End If

                                If salesTaxPaymentCheckLine.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(salesTaxPaymentCheckLine.Amount, Globalization.CultureInfo.InvariantCulture))
                                    strSqlFields += ",Amount"
                                    strSqlValues += ",@Amount"
                                End If

                                If salesTaxPaymentCheckLine.TaxAmount <> "" Then
                                    .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(salesTaxPaymentCheckLine.TaxAmount, Globalization.CultureInfo.InvariantCulture))
                                    strSqlFields += ",TaxAmount"
                                    strSqlValues += ",@TaxAmount"
                                End If

                                If salesTaxPaymentCheckLine.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", salesTaxPaymentCheckLine.PARENT_IDKEY)
                                    strSqlFields += ",PARENT_IDKEY"
                                    strSqlValues += ",@PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 leaves the column out. Lines built by
                                ' WalkSalesTaxPaymentCheckRet are numbered from 1 and always
                                ' include it, and the value is passed as text.
                                If salesTaxPaymentCheckLine.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", salesTaxPaymentCheckLine.SeqNum.ToString)
                                    strSqlFields += ",SeqNum"
                                    strSqlValues += ",@SeqNum"
                                End If
                                strSql2 += strSqlFields & " ) VALUES ( " & strSqlValues & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = strSql2
                            End With
                            ' A failing line ends this check's line pass in the catch. Lines
                            ' inserted for it before the failure stay, and the next check is
                            ' handled as usual.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next
                    Catch ex As Exception
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & salesTaxPaymentCheck.TxnID & ". " & strSql2 & " " & ex.Message, gMyName)
                        NewError(TableNameQB, "Populating Access", ex.Message, salesTaxPaymentCheck.TxnID)
                    End Try
                Else
                    DeleteChildRecordFromDB("salestaxpaymentchecklineret", salesTaxPaymentCheck.TxnID)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same two passes as the Access writer, through SqlClient on oConnSQL. SqlClient binds @
    ''' parameters by name, so here the order of the AddWithValue calls does not have to follow the
    ''' text.
    ''' </summary>
    Private Sub SQLServerPopulate(_salesTaxPaymentCheckList As List(Of SalesTaxPaymentCheck))

        Dim strSql As String = ""
        Dim strSql2 As String = ""
        Dim strSqlFields As String = ""
        Dim strSqlValues As String = ""
        Dim mExist As Object = 0

        For Each salesTaxPaymentCheck As SalesTaxPaymentCheck In _salesTaxPaymentCheckList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent += 1
                strSql2 = ""
                RaiseEvent StatusEvent("Sending to database: SalesTaxPaymentCheck")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The lookup runs once per record when its condition holds, adding one round trip
                ' for each check in the list.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    strSql = "SELECT COUNT(*) FROM salestaxpaymentcheck WHERE TxnID = @TxnID"
                    commandSQL = New SqlCommand(strSql, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@TxnID", If(salesTaxPaymentCheck.TxnID, ""))
                    mExist = commandSQL.ExecuteScalar
                    commandSQL.Dispose()
                End If
                ' SQL Server returns COUNT(*) as an Int32 in the Object, and it is compared
                ' late-bound.
                If mExist > 0 Then
                    strSql2 = "UPDATE salestaxpaymentcheck Set "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If salesTaxPaymentCheck.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(salesTaxPaymentCheck.TimeCreated))
                            strSql2 += "TimeCreated=@TimeCreated"
                        End If
                        If salesTaxPaymentCheck.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(salesTaxPaymentCheck.TimeModified))
                            strSql2 += ",TimeModified=@TimeModified"
                        End If
                        If salesTaxPaymentCheck.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", salesTaxPaymentCheck.EditSequence)
                            strSql2 += ",EditSequence=@EditSequence"
                        End If
                        If salesTaxPaymentCheck.TxnNumber <> "" Then
                            ' TxnNumber is sent as an Int32 here, as in the Access and MySQL
                            ' writers. The Oracle writer passes the text instead.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(salesTaxPaymentCheck.TxnNumber))
                            strSql2 += ",TxnNumber=@TxnNumber"
                        End If
                        If salesTaxPaymentCheck.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", salesTaxPaymentCheck.PayeeEntityRef_ListID)
                            strSql2 += ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
                        End If

                        If salesTaxPaymentCheck.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", salesTaxPaymentCheck.PayeeEntityRef_FullName)
                            strSql2 += ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
                        End If

                        If salesTaxPaymentCheck.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(salesTaxPaymentCheck.TxnDate))
                            strSql2 += ",TxnDate=@TxnDate"
                        End If

                        If salesTaxPaymentCheck.BankAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_ListID", salesTaxPaymentCheck.BankAccountRef_ListID)
                            strSql2 += ",BankAccountRef_ListID=@BankAccountRef_ListID"
                        End If

                        If salesTaxPaymentCheck.BankAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_FullName", salesTaxPaymentCheck.BankAccountRef_FullName)
                            strSql2 += ",BankAccountRef_FullName=@BankAccountRef_FullName"
                        End If

                        If salesTaxPaymentCheck.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(salesTaxPaymentCheck.Amount, Globalization.CultureInfo.InvariantCulture))
                            strSql2 += ",Amount=@Amount"
                        End If

                        If salesTaxPaymentCheck.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", salesTaxPaymentCheck.RefNumber)
                            strSql2 += ",RefNumber=@RefNumber"
                        End If

                        If salesTaxPaymentCheck.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", salesTaxPaymentCheck.Memo)
                            ' Memo is in brackets here as in the Access writer. The MySQL and
                            ' Oracle writers use the bare name.
                            strSql2 += ",[Memo]=@FooMemo"
                        End If
                        If salesTaxPaymentCheck.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", salesTaxPaymentCheck.Address_Addr1)
                            strSql2 += ",Address_Addr1=@Address_Addr1"
                        End If

                        If salesTaxPaymentCheck.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", salesTaxPaymentCheck.Address_Addr2)
                            strSql2 += ",Address_Addr2=@Address_Addr2"
                        End If

                        If salesTaxPaymentCheck.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", salesTaxPaymentCheck.Address_Addr3)
                            strSql2 += ",Address_Addr3=@Address_Addr3"
                        End If

                        If salesTaxPaymentCheck.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", salesTaxPaymentCheck.Address_Addr4)
                            strSql2 += ",Address_Addr4=@Address_Addr4"
                        End If

                        If salesTaxPaymentCheck.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", salesTaxPaymentCheck.Address_Addr5)
                            strSql2 += ",Address_Addr5=@Address_Addr5"
                        End If

                        If salesTaxPaymentCheck.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", salesTaxPaymentCheck.Address_City)
                            strSql2 += ",Address_City=@Address_City"
                        End If

                        If salesTaxPaymentCheck.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", salesTaxPaymentCheck.Address_State)
                            strSql2 += ",Address_State=@Address_State"
                        End If

                        If salesTaxPaymentCheck.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", salesTaxPaymentCheck.Address_PostalCode)
                            strSql2 += ",Address_PostalCode=@Address_PostalCode"
                        End If

                        If salesTaxPaymentCheck.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", salesTaxPaymentCheck.Address_Country)
                            strSql2 += ",Address_Country=@Address_Country"
                        End If

                        If salesTaxPaymentCheck.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", salesTaxPaymentCheck.Address_Note)
                            strSql2 += ",Address_Note=@Address_Note"
                        End If


                        If salesTaxPaymentCheck.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(salesTaxPaymentCheck.IsToBePrinted))
                            strSql2 += ",IsToBePrinted=@IsToBePrinted"
                        End If

                        If salesTaxPaymentCheck.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", salesTaxPaymentCheck.ExternalGUID)
                            strSql2 += ",ExternalGUID=@ExternalGUID"
                        End If
                        .Parameters.AddWithValue("@LSData", "")
                        strSql2 += ",LSData=@LSData"
                        If salesTaxPaymentCheck.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", salesTaxPaymentCheck.UserData)
                            strSql2 += ",UserData=@UserData"
                        End If


                        .Parameters.AddWithValue("@TxnID", If(salesTaxPaymentCheck.TxnID, ""))
                        strSql2 += " WHERE TxnID=@TxnID"
                        ' The leading comma is removed as in the Access writer, which depends on
                        ' the opening text staying exactly "UPDATE salestaxpaymentcheck Set ".
                        strSql2 = strSql2.Replace("UPDATE salestaxpaymentcheck Set ,", "UPDATE salestaxpaymentcheck Set ")
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strSql2
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated += 1
                Else
                    strSqlFields = ""
                    strSqlValues = ""
                    strSql2 = "INSERT INTO salestaxpaymentcheck ( "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        If salesTaxPaymentCheck.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", salesTaxPaymentCheck.TxnID)
                            strSqlFields += "TxnID"
                            strSqlValues += "@TxnID"
                        End If

                        If salesTaxPaymentCheck.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(salesTaxPaymentCheck.TimeCreated))
                            strSqlFields += ",TimeCreated"
                            strSqlValues += ",@TimeCreated"
                        End If

                        If salesTaxPaymentCheck.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(salesTaxPaymentCheck.TimeModified))
                            strSqlFields += ",TimeModified"
                            strSqlValues += ",@TimeModified"
                        End If

                        If salesTaxPaymentCheck.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", salesTaxPaymentCheck.EditSequence)
                            strSqlFields += ",EditSequence"
                            strSqlValues += ",@EditSequence"
                        End If

                        If salesTaxPaymentCheck.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(salesTaxPaymentCheck.TxnNumber))
                            strSqlFields += ",TxnNumber"
                            strSqlValues += ",@TxnNumber"
                        End If

                        If salesTaxPaymentCheck.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", salesTaxPaymentCheck.PayeeEntityRef_ListID)
                            strSqlFields += ",PayeeEntityRef_ListID"
                            strSqlValues += ",@PayeeEntityRef_ListID"
                        End If

                        If salesTaxPaymentCheck.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", salesTaxPaymentCheck.PayeeEntityRef_FullName)
                            strSqlFields += ",PayeeEntityRef_FullName"
                            strSqlValues += ",@PayeeEntityRef_FullName"
                        End If

                        If salesTaxPaymentCheck.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(salesTaxPaymentCheck.TxnDate))
                            strSqlFields += ",TxnDate"
                            strSqlValues += ",@TxnDate"
                        End If

                        If salesTaxPaymentCheck.BankAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_ListID", salesTaxPaymentCheck.BankAccountRef_ListID)
                            strSqlFields += ",BankAccountRef_ListID"
                            strSqlValues += ",@BankAccountRef_ListID"
                        End If

                        If salesTaxPaymentCheck.BankAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_FullName", salesTaxPaymentCheck.BankAccountRef_FullName)
                            strSqlFields += ",BankAccountRef_FullName"
                            strSqlValues += ",@BankAccountRef_FullName"
                        End If

                        If salesTaxPaymentCheck.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(salesTaxPaymentCheck.Amount, Globalization.CultureInfo.InvariantCulture))
                            strSqlFields += ",Amount"
                            strSqlValues += ",@Amount"
                        End If

                        If salesTaxPaymentCheck.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", salesTaxPaymentCheck.RefNumber)
                            strSqlFields += ",RefNumber"
                            strSqlValues += ",@RefNumber"
                        End If

                        If salesTaxPaymentCheck.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", salesTaxPaymentCheck.Memo)
                            strSqlFields += ",[Memo]"
                            strSqlValues += ",@FooMemo"
                        End If
                        If salesTaxPaymentCheck.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", salesTaxPaymentCheck.Address_Addr1)
                            strSqlFields += ",Address_Addr1"
                            strSqlValues += ",@Address_Addr1"
                        End If

                        If salesTaxPaymentCheck.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", salesTaxPaymentCheck.Address_Addr2)
                            strSqlFields += ",Address_Addr2"
                            strSqlValues += ",@Address_Addr2"
                        End If

                        If salesTaxPaymentCheck.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", salesTaxPaymentCheck.Address_Addr3)
                            strSqlFields += ",Address_Addr3"
                            strSqlValues += ",@Address_Addr3"
                        End If

                        If salesTaxPaymentCheck.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", salesTaxPaymentCheck.Address_Addr4)
                            strSqlFields += ",Address_Addr4"
                            strSqlValues += ",@Address_Addr4"
                        End If

                        If salesTaxPaymentCheck.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", salesTaxPaymentCheck.Address_Addr5)
                            strSqlFields += ",Address_Addr5"
                            strSqlValues += ",@Address_Addr5"
                        End If

                        If salesTaxPaymentCheck.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", salesTaxPaymentCheck.Address_City)
                            strSqlFields += ",Address_City"
                            strSqlValues += ",@Address_City"
                        End If

                        If salesTaxPaymentCheck.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", salesTaxPaymentCheck.Address_State)
                            strSqlFields += ",Address_State"
                            strSqlValues += ",@Address_State"
                        End If

                        If salesTaxPaymentCheck.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", salesTaxPaymentCheck.Address_PostalCode)
                            strSqlFields += ",Address_PostalCode"
                            strSqlValues += ",@Address_PostalCode"
                        End If

                        If salesTaxPaymentCheck.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", salesTaxPaymentCheck.Address_Country)
                            strSqlFields += ",Address_Country"
                            strSqlValues += ",@Address_Country"
                        End If

                        If salesTaxPaymentCheck.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", salesTaxPaymentCheck.Address_Note)
                            strSqlFields += ",Address_Note"
                            strSqlValues += ",@Address_Note"
                        End If


                        If salesTaxPaymentCheck.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(salesTaxPaymentCheck.IsToBePrinted))
                            strSqlFields += ",IsToBePrinted"
                            strSqlValues += ",@IsToBePrinted"
                        End If

                        If salesTaxPaymentCheck.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", salesTaxPaymentCheck.ExternalGUID)
                            strSqlFields += ",ExternalGUID"
                            strSqlValues += ",@ExternalGUID"
                        End If
                        If salesTaxPaymentCheck.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", salesTaxPaymentCheck.UserData)
                            strSqlFields += ",UserData"
                            strSqlValues += ",@UserData"
                        End If
                        strSql2 += strSqlFields & " ) VALUES ( " & strSqlValues & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strSql2
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    ' gRowsAdded and gRowsUpdated count statements that ran without throwing, not
                    ' rows the database reports as changed.
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & salesTaxPaymentCheck.TxnID & ". " & strSql2 & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, salesTaxPaymentCheck.TxnID)
            End Try
        Next

        If gSupportSubTablesPopulate Then
            For Each salesTaxPaymentCheck As SalesTaxPaymentCheck In _salesTaxPaymentCheckList
                If salesTaxPaymentCheck.salesTaxPaymentCheckLineRetList.Count > 0 Then
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        End If
                        'Delete subtable records
                        ' Unlike the Access writer, the delete and the inserts of one check run in
                        ' one transaction, so a failing line leaves the stored lines as they were.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        DeleteChildRecordFromDB("salestaxpaymentchecklineret", salesTaxPaymentCheck.TxnID)
                        RaiseEvent StatusEvent("Sending to database: SalesTaxPaymentCheckLineRet")
                        Dim mCount As Long = 0
                        ' The line total is per check, so progress restarts at 1 for each check
                        ' that has lines.
                        Dim mcountTotal As Long = salesTaxPaymentCheck.salesTaxPaymentCheckLineRetList.Count
                        For Each salesTaxPaymentCheckLine As SalesTaxPaymentCheckLineRet In salesTaxPaymentCheck.salesTaxPaymentCheckLineRetList
                            mCount += 1
                            RaiseEvent RecordEvent(mCount, mcountTotal)
                            strSqlFields = ""
                            strSqlValues = ""
                            strSql2 = "INSERT INTO salestaxpaymentchecklineret ( "
                            commandSQL = New SqlCommand
                            With commandSQL
                                .Parameters.Clear()

                                If salesTaxPaymentCheckLine.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", salesTaxPaymentCheckLine.TxnLineID)
                                    strSqlFields += "TxnLineID"
                                    strSqlValues += "@TxnLineID"
                                End If

                                If salesTaxPaymentCheckLine.ItemSalesTaxRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", salesTaxPaymentCheckLine.ItemSalesTaxRef_ListID)
                                    strSqlFields += ",ItemSalesTaxRef_ListID"
                                    strSqlValues += ",@ItemSalesTaxRef_ListID"
                                End If

                                If salesTaxPaymentCheckLine.ItemSalesTaxRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", salesTaxPaymentCheckLine.ItemSalesTaxRef_FullName)
                                    strSqlFields += ",ItemSalesTaxRef_FullName"
                                    strSqlValues += ",@ItemSalesTaxRef_FullName"
                                End If

                                If salesTaxPaymentCheckLine.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(salesTaxPaymentCheckLine.Amount, Globalization.CultureInfo.InvariantCulture))
                                    strSqlFields += ",Amount"
                                    strSqlValues += ",@Amount"
                                End If

                                If salesTaxPaymentCheckLine.TaxAmount <> "" Then
                                    .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(salesTaxPaymentCheckLine.TaxAmount, Globalization.CultureInfo.InvariantCulture))
                                    strSqlFields += ",TaxAmount"
                                    strSqlValues += ",@TaxAmount"
                                End If

                                If salesTaxPaymentCheckLine.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", salesTaxPaymentCheckLine.PARENT_IDKEY)
                                    strSqlFields += ",PARENT_IDKEY"
                                    strSqlValues += ",@PARENT_IDKEY"
                                End If
                                If salesTaxPaymentCheckLine.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", salesTaxPaymentCheckLine.SeqNum.ToString)
                                    strSqlFields += ",SeqNum"
                                    strSqlValues += ",@SeqNum"
                                End If
                                strSql2 += strSqlFields & " ) VALUES ( " & strSqlValues & " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = strSql2
                            End With
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()
                        Next
                        ' COMMIT is reached only after every line of this check was inserted. An
                        ' exception skips it and goes to the rollback in the catch.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")
                    Catch ex As Exception
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        RollbackSQLServerTxn()
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & salesTaxPaymentCheck.TxnID & ". " & strSql2 & " " & ex.Message, gMyName)
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, salesTaxPaymentCheck.TxnID)
                    End Try
                Else
                    ' A check without lines gets only this delete, outside any transaction.
                    DeleteChildRecordFromDB("salestaxpaymentchecklineret", salesTaxPaymentCheck.TxnID)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same two passes through MySqlClient on oConnMySQL. It differs from the SQL Server writer in
    ''' the bare Memo column, the START TRANSACTION and COMMIT pair, and COUNT(*) arriving as a
    ''' 64-bit integer, which the late-bound comparison with zero accepts.
    ''' </summary>
    Private Sub MySQLServerPopulate(_salesTaxPaymentCheckList As List(Of SalesTaxPaymentCheck))

        Dim strSql As String = ""
        Dim strSql2 As String = ""
        Dim strSqlFields As String = ""
        Dim strSqlValues As String = ""
        Dim mExist As Object = 0

        For Each salesTaxPaymentCheck As SalesTaxPaymentCheck In _salesTaxPaymentCheckList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent += 1
                strSql2 = ""
                RaiseEvent StatusEvent("Sending to database: SalesTaxPaymentCheck")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' Each lookup uses a new command on the open connection and disposes it before the
                ' INSERT or UPDATE is built.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    strSql = "SELECT COUNT(*) FROM salestaxpaymentcheck WHERE TxnID = @TxnID"
                    commandMySQL = New MySqlCommand(strSql, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@TxnID", If(salesTaxPaymentCheck.TxnID, ""))
                    mExist = commandMySQL.ExecuteScalar
                    commandMySQL.Dispose()
                End If
                If mExist > 0 Then
                    strSql2 = "UPDATE salestaxpaymentcheck Set "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If salesTaxPaymentCheck.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(salesTaxPaymentCheck.TimeCreated))
                            strSql2 += "TimeCreated=@TimeCreated"
                        End If
                        If salesTaxPaymentCheck.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(salesTaxPaymentCheck.TimeModified))
                            strSql2 += ",TimeModified=@TimeModified"
                        End If
                        If salesTaxPaymentCheck.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", salesTaxPaymentCheck.EditSequence)
                            strSql2 += ",EditSequence=@EditSequence"
                        End If
                        If salesTaxPaymentCheck.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(salesTaxPaymentCheck.TxnNumber))
                            strSql2 += ",TxnNumber=@TxnNumber"
                        End If
                        If salesTaxPaymentCheck.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", salesTaxPaymentCheck.PayeeEntityRef_ListID)
                            strSql2 += ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
                        End If

                        If salesTaxPaymentCheck.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", salesTaxPaymentCheck.PayeeEntityRef_FullName)
                            strSql2 += ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
                        End If

                        If salesTaxPaymentCheck.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(salesTaxPaymentCheck.TxnDate))
                            strSql2 += ",TxnDate=@TxnDate"
                        End If

                        If salesTaxPaymentCheck.BankAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_ListID", salesTaxPaymentCheck.BankAccountRef_ListID)
                            strSql2 += ",BankAccountRef_ListID=@BankAccountRef_ListID"
                        End If

                        If salesTaxPaymentCheck.BankAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_FullName", salesTaxPaymentCheck.BankAccountRef_FullName)
                            strSql2 += ",BankAccountRef_FullName=@BankAccountRef_FullName"
                        End If

                        If salesTaxPaymentCheck.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(salesTaxPaymentCheck.Amount, Globalization.CultureInfo.InvariantCulture))
                            strSql2 += ",Amount=@Amount"
                        End If

                        If salesTaxPaymentCheck.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", salesTaxPaymentCheck.RefNumber)
                            strSql2 += ",RefNumber=@RefNumber"
                        End If

                        If salesTaxPaymentCheck.Memo <> "" Then
                            ' Here the parameter is named @Memo, while the Access and SQL Server
                            ' writers use @FooMemo. Only the name in the text and the name in
                            ' AddWithValue have to match.
                            .Parameters.AddWithValue("@Memo", salesTaxPaymentCheck.Memo)
                            strSql2 += ",Memo=@Memo"
                        End If
                        If salesTaxPaymentCheck.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", salesTaxPaymentCheck.Address_Addr1)
                            strSql2 += ",Address_Addr1=@Address_Addr1"
                        End If

                        If salesTaxPaymentCheck.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", salesTaxPaymentCheck.Address_Addr2)
                            strSql2 += ",Address_Addr2=@Address_Addr2"
                        End If

                        If salesTaxPaymentCheck.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", salesTaxPaymentCheck.Address_Addr3)
                            strSql2 += ",Address_Addr3=@Address_Addr3"
                        End If

                        If salesTaxPaymentCheck.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", salesTaxPaymentCheck.Address_Addr4)
                            strSql2 += ",Address_Addr4=@Address_Addr4"
                        End If

                        If salesTaxPaymentCheck.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", salesTaxPaymentCheck.Address_Addr5)
                            strSql2 += ",Address_Addr5=@Address_Addr5"
                        End If

                        If salesTaxPaymentCheck.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", salesTaxPaymentCheck.Address_City)
                            strSql2 += ",Address_City=@Address_City"
                        End If

                        If salesTaxPaymentCheck.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", salesTaxPaymentCheck.Address_State)
                            strSql2 += ",Address_State=@Address_State"
                        End If

                        If salesTaxPaymentCheck.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", salesTaxPaymentCheck.Address_PostalCode)
                            strSql2 += ",Address_PostalCode=@Address_PostalCode"
                        End If

                        If salesTaxPaymentCheck.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", salesTaxPaymentCheck.Address_Country)
                            strSql2 += ",Address_Country=@Address_Country"
                        End If

                        If salesTaxPaymentCheck.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", salesTaxPaymentCheck.Address_Note)
                            strSql2 += ",Address_Note=@Address_Note"
                        End If


                        If salesTaxPaymentCheck.IsToBePrinted <> "" Then
                            ' Convert.ToBoolean throws on text other than true or false, as in the
                            ' Access and SQL Server writers. The Oracle writer sends the text
                            ' unconverted.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(salesTaxPaymentCheck.IsToBePrinted))
                            strSql2 += ",IsToBePrinted=@IsToBePrinted"
                        End If

                        If salesTaxPaymentCheck.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", salesTaxPaymentCheck.ExternalGUID)
                            strSql2 += ",ExternalGUID=@ExternalGUID"
                        End If
                        .Parameters.AddWithValue("@LSData", "")
                        strSql2 += ",LSData=@LSData"
                        If salesTaxPaymentCheck.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", salesTaxPaymentCheck.UserData)
                            strSql2 += ",UserData=@UserData"
                        End If


                        ' TxnID goes last and fills the WHERE clause. A Nothing TxnID is sent as
                        ' an empty string, which matches no stored row.
                        .Parameters.AddWithValue("@TxnID", If(salesTaxPaymentCheck.TxnID, ""))
                        strSql2 += " WHERE TxnID=@TxnID"
                        strSql2 = strSql2.Replace("UPDATE salestaxpaymentcheck Set ,", "UPDATE salestaxpaymentcheck Set ")
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = strSql2
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated += 1
                Else
                    strSqlFields = ""
                    strSqlValues = ""
                    strSql2 = "INSERT INTO salestaxpaymentcheck ( "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        If salesTaxPaymentCheck.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", salesTaxPaymentCheck.TxnID)
                            strSqlFields += "TxnID"
                            strSqlValues += "@TxnID"
                        End If

                        If salesTaxPaymentCheck.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(salesTaxPaymentCheck.TimeCreated))
                            strSqlFields += ",TimeCreated"
                            strSqlValues += ",@TimeCreated"
                        End If

                        If salesTaxPaymentCheck.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(salesTaxPaymentCheck.TimeModified))
                            strSqlFields += ",TimeModified"
                            strSqlValues += ",@TimeModified"
                        End If

                        If salesTaxPaymentCheck.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", salesTaxPaymentCheck.EditSequence)
                            strSqlFields += ",EditSequence"
                            strSqlValues += ",@EditSequence"
                        End If

                        If salesTaxPaymentCheck.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(salesTaxPaymentCheck.TxnNumber))
                            strSqlFields += ",TxnNumber"
                            strSqlValues += ",@TxnNumber"
                        End If

                        If salesTaxPaymentCheck.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", salesTaxPaymentCheck.PayeeEntityRef_ListID)
                            strSqlFields += ",PayeeEntityRef_ListID"
                            strSqlValues += ",@PayeeEntityRef_ListID"
                        End If

                        If salesTaxPaymentCheck.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", salesTaxPaymentCheck.PayeeEntityRef_FullName)
                            strSqlFields += ",PayeeEntityRef_FullName"
                            strSqlValues += ",@PayeeEntityRef_FullName"
                        End If

                        If salesTaxPaymentCheck.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(salesTaxPaymentCheck.TxnDate))
                            strSqlFields += ",TxnDate"
                            strSqlValues += ",@TxnDate"
                        End If

                        If salesTaxPaymentCheck.BankAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_ListID", salesTaxPaymentCheck.BankAccountRef_ListID)
                            strSqlFields += ",BankAccountRef_ListID"
                            strSqlValues += ",@BankAccountRef_ListID"
                        End If

                        If salesTaxPaymentCheck.BankAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BankAccountRef_FullName", salesTaxPaymentCheck.BankAccountRef_FullName)
                            strSqlFields += ",BankAccountRef_FullName"
                            strSqlValues += ",@BankAccountRef_FullName"
                        End If

                        If salesTaxPaymentCheck.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(salesTaxPaymentCheck.Amount, Globalization.CultureInfo.InvariantCulture))
                            strSqlFields += ",Amount"
                            strSqlValues += ",@Amount"
                        End If

                        If salesTaxPaymentCheck.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", salesTaxPaymentCheck.RefNumber)
                            strSqlFields += ",RefNumber"
                            strSqlValues += ",@RefNumber"
                        End If

                        If salesTaxPaymentCheck.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", salesTaxPaymentCheck.Memo)
                            strSqlFields += ",Memo"
                            strSqlValues += ",@Memo"
                        End If
                        If salesTaxPaymentCheck.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", salesTaxPaymentCheck.Address_Addr1)
                            strSqlFields += ",Address_Addr1"
                            strSqlValues += ",@Address_Addr1"
                        End If

                        If salesTaxPaymentCheck.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", salesTaxPaymentCheck.Address_Addr2)
                            strSqlFields += ",Address_Addr2"
                            strSqlValues += ",@Address_Addr2"
                        End If

                        If salesTaxPaymentCheck.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", salesTaxPaymentCheck.Address_Addr3)
                            strSqlFields += ",Address_Addr3"
                            strSqlValues += ",@Address_Addr3"
                        End If

                        If salesTaxPaymentCheck.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", salesTaxPaymentCheck.Address_Addr4)
                            strSqlFields += ",Address_Addr4"
                            strSqlValues += ",@Address_Addr4"
                        End If

                        If salesTaxPaymentCheck.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", salesTaxPaymentCheck.Address_Addr5)
                            strSqlFields += ",Address_Addr5"
                            strSqlValues += ",@Address_Addr5"
                        End If

                        If salesTaxPaymentCheck.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", salesTaxPaymentCheck.Address_City)
                            strSqlFields += ",Address_City"
                            strSqlValues += ",@Address_City"
                        End If

                        If salesTaxPaymentCheck.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", salesTaxPaymentCheck.Address_State)
                            strSqlFields += ",Address_State"
                            strSqlValues += ",@Address_State"
                        End If

                        If salesTaxPaymentCheck.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", salesTaxPaymentCheck.Address_PostalCode)
                            strSqlFields += ",Address_PostalCode"
                            strSqlValues += ",@Address_PostalCode"
                        End If

                        If salesTaxPaymentCheck.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", salesTaxPaymentCheck.Address_Country)
                            strSqlFields += ",Address_Country"
                            strSqlValues += ",@Address_Country"
                        End If

                        If salesTaxPaymentCheck.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", salesTaxPaymentCheck.Address_Note)
                            strSqlFields += ",Address_Note"
                            strSqlValues += ",@Address_Note"
                        End If


                        If salesTaxPaymentCheck.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(salesTaxPaymentCheck.IsToBePrinted))
                            strSqlFields += ",IsToBePrinted"
                            strSqlValues += ",@IsToBePrinted"
                        End If

                        If salesTaxPaymentCheck.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", salesTaxPaymentCheck.ExternalGUID)
                            strSqlFields += ",ExternalGUID"
                            strSqlValues += ",@ExternalGUID"
                        End If
                        If salesTaxPaymentCheck.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", salesTaxPaymentCheck.UserData)
                            strSqlFields += ",UserData"
                            strSqlValues += ",@UserData"
                        End If
                        ' Only set fields appear. A check with no address leaves all ten Address
                        ' columns to their defaults on insert.
                        strSql2 += strSqlFields & " ) VALUES ( " & strSqlValues & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = strSql2
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & salesTaxPaymentCheck.TxnID & ". " & strSql2 & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, salesTaxPaymentCheck.TxnID)
            End Try
        Next

        If gSupportSubTablesPopulate Then
            For Each salesTaxPaymentCheck As SalesTaxPaymentCheck In _salesTaxPaymentCheckList
                ' A check with lines runs its delete and inserts in one MySQL transaction. A check
                ' without lines gets only the delete in the Else branch.
                If salesTaxPaymentCheck.salesTaxPaymentCheckLineRetList.Count > 0 Then
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        End If
                        'Delete subtable records
                        ' Unlike the Access writer, the delete and the inserts of one check run in
                        ' one transaction, so a failing line leaves the stored lines as they were.
                        ExecMySQLTxnText("START TRANSACTION")
                        DeleteChildRecordFromDB("salestaxpaymentchecklineret", salesTaxPaymentCheck.TxnID)
                        RaiseEvent StatusEvent("Sending to database: SalesTaxPaymentCheckLineRet")
                        Dim mCount As Long = 0
                        Dim mcountTotal As Long = salesTaxPaymentCheck.salesTaxPaymentCheckLineRetList.Count
                        For Each salesTaxPaymentCheckLine As SalesTaxPaymentCheckLineRet In salesTaxPaymentCheck.salesTaxPaymentCheckLineRetList
                            mCount += 1
                            RaiseEvent RecordEvent(mCount, mcountTotal)
                            strSqlFields = ""
                            strSqlValues = ""
                            strSql2 = "INSERT INTO salestaxpaymentchecklineret ( "
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()

                                If salesTaxPaymentCheckLine.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", salesTaxPaymentCheckLine.TxnLineID)
                                    strSqlFields += "TxnLineID"
                                    strSqlValues += "@TxnLineID"
                                End If

                                If salesTaxPaymentCheckLine.ItemSalesTaxRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", salesTaxPaymentCheckLine.ItemSalesTaxRef_ListID)
                                    strSqlFields += ",ItemSalesTaxRef_ListID"
                                    strSqlValues += ",@ItemSalesTaxRef_ListID"
                                End If

                                If salesTaxPaymentCheckLine.ItemSalesTaxRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", salesTaxPaymentCheckLine.ItemSalesTaxRef_FullName)
                                    strSqlFields += ",ItemSalesTaxRef_FullName"
                                    strSqlValues += ",@ItemSalesTaxRef_FullName"
                                End If

                                If salesTaxPaymentCheckLine.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(salesTaxPaymentCheckLine.Amount, Globalization.CultureInfo.InvariantCulture))
                                    strSqlFields += ",Amount"
                                    strSqlValues += ",@Amount"
                                End If

                                If salesTaxPaymentCheckLine.TaxAmount <> "" Then
                                    .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(salesTaxPaymentCheckLine.TaxAmount, Globalization.CultureInfo.InvariantCulture))
                                    strSqlFields += ",TaxAmount"
                                    strSqlValues += ",@TaxAmount"
                                End If

                                If salesTaxPaymentCheckLine.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", salesTaxPaymentCheckLine.PARENT_IDKEY)
                                    strSqlFields += ",PARENT_IDKEY"
                                    strSqlValues += ",@PARENT_IDKEY"
                                End If
                                If salesTaxPaymentCheckLine.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", salesTaxPaymentCheckLine.SeqNum.ToString)
                                    strSqlFields += ",SeqNum"
                                    strSqlValues += ",@SeqNum"
                                End If
                                strSql2 += strSqlFields & " ) VALUES ( " & strSqlValues & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = strSql2
                            End With
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Next
                        ' COMMIT ends the transaction for this check only, and the next check
                        ' starts its own.
                        ExecMySQLTxnText("COMMIT")
                    Catch ex As Exception
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        RollbackMySQLTxn()
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & salesTaxPaymentCheck.TxnID & ". " & strSql2 & " " & ex.Message, gMyName)
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, salesTaxPaymentCheck.TxnID)
                    End Try
                Else
                    DeleteChildRecordFromDB("salestaxpaymentchecklineret", salesTaxPaymentCheck.TxnID)
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Same two passes through the Oracle managed provider on oConnOracle, with :name placeholders.
    ''' OracleCommand binds by position unless BindByName is set, and these commands do not set it.
    ''' Parameters must therefore be added in the order their placeholders appear, and the names
    ''' given to OracleParameter are then only labels.
    ''' </summary>
    Private Sub OraclePopulate(_salesTaxPaymentCheckList As List(Of SalesTaxPaymentCheck))
        Dim strSql As String = ""
        Dim strSql2 As String = ""
        Dim strSqlFields As String = ""
        Dim strSqlValues As String = ""
        Dim mExist As Object = 0

        For Each salesTaxPaymentCheck As SalesTaxPaymentCheck In _salesTaxPaymentCheckList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent += 1
                strSql2 = ""
                RaiseEvent StatusEvent("Sending to database: SalesTaxPaymentCheck")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' The placeholder carries the colon, while the OracleParameter name below is
                    ' given without one.
                    strSql = "SELECT COUNT(*) FROM salestaxpaymentcheck WHERE TxnID = :TxnID"
                    commandOracle = New OracleCommand(strSql, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("TxnID", If(salesTaxPaymentCheck.TxnID, "")))
                    ' Oracle returns COUNT(*) as a Decimal, which the late-bound comparison with
                    ' zero accepts.
                    mExist = commandOracle.ExecuteScalar
                    commandOracle.Dispose()
                End If
                If mExist > 0 Then
                    strSql2 = "UPDATE salestaxpaymentcheck Set "
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If salesTaxPaymentCheck.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(salesTaxPaymentCheck.TimeCreated)))
                            strSql2 += "TimeCreated=:TimeCreated"
                        End If
                        If salesTaxPaymentCheck.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(salesTaxPaymentCheck.TimeModified)))
                            strSql2 += ",TimeModified=:TimeModified"
                        End If
                        If salesTaxPaymentCheck.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", salesTaxPaymentCheck.EditSequence))
                            strSql2 += ",EditSequence=:EditSequence"
                        End If
                        If salesTaxPaymentCheck.TxnNumber <> "" Then
                            ' TxnNumber goes as text here, unlike the other writers, and Oracle
                            ' converts it to the column type.
                            .Parameters.Add(New OracleParameter("TxnNumber", salesTaxPaymentCheck.TxnNumber))
                            strSql2 += ",TxnNumber=:TxnNumber"
                        End If
                        If salesTaxPaymentCheck.PayeeEntityRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_ListID", salesTaxPaymentCheck.PayeeEntityRef_ListID))
                            strSql2 += ",PayeeEntityRef_ListID=:PayeeEntityRef_ListID"
                        End If

                        If salesTaxPaymentCheck.PayeeEntityRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_FullName", salesTaxPaymentCheck.PayeeEntityRef_FullName))
                            strSql2 += ",PayeeEntityRef_FullName=:PayeeEntityRef_FullName"
                        End If

                        If salesTaxPaymentCheck.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(salesTaxPaymentCheck.TxnDate)))
                            strSql2 += ",TxnDate=:TxnDate"
                        End If

                        If salesTaxPaymentCheck.BankAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("BankAccountRef_ListID", salesTaxPaymentCheck.BankAccountRef_ListID))
                            strSql2 += ",BankAccountRef_ListID=:BankAccountRef_ListID"
                        End If

                        If salesTaxPaymentCheck.BankAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("BankAccountRef_FullName", salesTaxPaymentCheck.BankAccountRef_FullName))
                            strSql2 += ",BankAccountRef_FullName=:BankAccountRef_FullName"
                        End If

                        If salesTaxPaymentCheck.Amount <> "" Then
                            .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(salesTaxPaymentCheck.Amount, Globalization.CultureInfo.InvariantCulture)))
                            strSql2 += ",Amount=:Amount"
                        End If

                        If salesTaxPaymentCheck.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", salesTaxPaymentCheck.RefNumber))
                            strSql2 += ",RefNumber=:RefNumber"
                        End If

                        If salesTaxPaymentCheck.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", salesTaxPaymentCheck.Memo))
                            strSql2 += ",Memo=:Memo"
                        End If
                        If salesTaxPaymentCheck.Address_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr1", salesTaxPaymentCheck.Address_Addr1))
                            strSql2 += ",Address_Addr1=:Address_Addr1"
                        End If

                        If salesTaxPaymentCheck.Address_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr2", salesTaxPaymentCheck.Address_Addr2))
                            strSql2 += ",Address_Addr2=:Address_Addr2"
                        End If

                        If salesTaxPaymentCheck.Address_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr3", salesTaxPaymentCheck.Address_Addr3))
                            strSql2 += ",Address_Addr3=:Address_Addr3"
                        End If

                        If salesTaxPaymentCheck.Address_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr4", salesTaxPaymentCheck.Address_Addr4))
                            strSql2 += ",Address_Addr4=:Address_Addr4"
                        End If

                        If salesTaxPaymentCheck.Address_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr5", salesTaxPaymentCheck.Address_Addr5))
                            strSql2 += ",Address_Addr5=:Address_Addr5"
                        End If

                        If salesTaxPaymentCheck.Address_City <> "" Then
                            .Parameters.Add(New OracleParameter("Address_City", salesTaxPaymentCheck.Address_City))
                            strSql2 += ",Address_City=:Address_City"
                        End If

                        If salesTaxPaymentCheck.Address_State <> "" Then
                            .Parameters.Add(New OracleParameter("Address_State", salesTaxPaymentCheck.Address_State))
                            strSql2 += ",Address_State=:Address_State"
                        End If

                        If salesTaxPaymentCheck.Address_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("Address_PostalCode", salesTaxPaymentCheck.Address_PostalCode))
                            strSql2 += ",Address_PostalCode=:Address_PostalCode"
                        End If

                        If salesTaxPaymentCheck.Address_Country <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Country", salesTaxPaymentCheck.Address_Country))
                            strSql2 += ",Address_Country=:Address_Country"
                        End If

                        If salesTaxPaymentCheck.Address_Note <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Note", salesTaxPaymentCheck.Address_Note))
                            strSql2 += ",Address_Note=:Address_Note"
                        End If


                        If salesTaxPaymentCheck.IsToBePrinted <> "" Then
                            ' IsToBePrinted text from the reply is sent unconverted, so how it is
                            ' stored depends on the column type.
                            .Parameters.Add(New OracleParameter("IsToBePrinted", salesTaxPaymentCheck.IsToBePrinted))
                            strSql2 += ",IsToBePrinted=:IsToBePrinted"
                        End If

                        If salesTaxPaymentCheck.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", salesTaxPaymentCheck.ExternalGUID))
                            strSql2 += ",ExternalGUID=:ExternalGUID"
                        End If
                        ' LSData is still set to an empty string, which Oracle stores as NULL.
                        .Parameters.Add(New OracleParameter("LSData", ""))
                        strSql2 += ",LSData=:LSData"
                        If salesTaxPaymentCheck.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", salesTaxPaymentCheck.UserData))
                            strSql2 += ",UserData=:UserData"
                        End If


                        ' TxnID is added last, matching the WHERE clause that comes last, as
                        ' positional binding requires.
                        .Parameters.Add(New OracleParameter("TxnID", If(salesTaxPaymentCheck.TxnID, "")))
                        strSql2 += " WHERE TxnID=:TxnID"
                        strSql2 = strSql2.Replace("UPDATE salestaxpaymentcheck Set ,", "UPDATE salestaxpaymentcheck Set ")
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strSql2
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated += 1
                Else
                    strSqlFields = ""
                    strSqlValues = ""
                    strSql2 = "INSERT INTO salestaxpaymentcheck ( "
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        If salesTaxPaymentCheck.TxnID <> "" Then
                            .Parameters.Add(New OracleParameter("TxnID", salesTaxPaymentCheck.TxnID))
                            strSqlFields += "TxnID"
                            strSqlValues += ":TxnID"
                        End If

                        If salesTaxPaymentCheck.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(salesTaxPaymentCheck.TimeCreated)))
                            strSqlFields += ",TimeCreated"
                            strSqlValues += ",:TimeCreated"
                        End If

                        If salesTaxPaymentCheck.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(salesTaxPaymentCheck.TimeModified)))
                            strSqlFields += ",TimeModified"
                            strSqlValues += ",:TimeModified"
                        End If

                        If salesTaxPaymentCheck.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", salesTaxPaymentCheck.EditSequence))
                            strSqlFields += ",EditSequence"
                            strSqlValues += ",:EditSequence"
                        End If

                        If salesTaxPaymentCheck.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", salesTaxPaymentCheck.TxnNumber))
                            strSqlFields += ",TxnNumber"
                            strSqlValues += ",:TxnNumber"
                        End If

                        If salesTaxPaymentCheck.PayeeEntityRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_ListID", salesTaxPaymentCheck.PayeeEntityRef_ListID))
                            strSqlFields += ",PayeeEntityRef_ListID"
                            strSqlValues += ",:PayeeEntityRef_ListID"
                        End If

                        If salesTaxPaymentCheck.PayeeEntityRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("PayeeEntityRef_FullName", salesTaxPaymentCheck.PayeeEntityRef_FullName))
                            strSqlFields += ",PayeeEntityRef_FullName"
                            strSqlValues += ",:PayeeEntityRef_FullName"
                        End If

                        If salesTaxPaymentCheck.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(salesTaxPaymentCheck.TxnDate)))
                            strSqlFields += ",TxnDate"
                            strSqlValues += ",:TxnDate"
                        End If

                        If salesTaxPaymentCheck.BankAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("BankAccountRef_ListID", salesTaxPaymentCheck.BankAccountRef_ListID))
                            strSqlFields += ",BankAccountRef_ListID"
                            strSqlValues += ",:BankAccountRef_ListID"
                        End If

                        If salesTaxPaymentCheck.BankAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("BankAccountRef_FullName", salesTaxPaymentCheck.BankAccountRef_FullName))
                            strSqlFields += ",BankAccountRef_FullName"
                            strSqlValues += ",:BankAccountRef_FullName"
                        End If

                        If salesTaxPaymentCheck.Amount <> "" Then
                            .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(salesTaxPaymentCheck.Amount, Globalization.CultureInfo.InvariantCulture)))
                            strSqlFields += ",Amount"
                            strSqlValues += ",:Amount"
                        End If

                        If salesTaxPaymentCheck.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", salesTaxPaymentCheck.RefNumber))
                            strSqlFields += ",RefNumber"
                            strSqlValues += ",:RefNumber"
                        End If

                        If salesTaxPaymentCheck.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", salesTaxPaymentCheck.Memo))
                            strSqlFields += ",Memo"
                            strSqlValues += ",:Memo"
                        End If
                        If salesTaxPaymentCheck.Address_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr1", salesTaxPaymentCheck.Address_Addr1))
                            strSqlFields += ",Address_Addr1"
                            strSqlValues += ",:Address_Addr1"
                        End If

                        If salesTaxPaymentCheck.Address_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr2", salesTaxPaymentCheck.Address_Addr2))
                            strSqlFields += ",Address_Addr2"
                            strSqlValues += ",:Address_Addr2"
                        End If

                        If salesTaxPaymentCheck.Address_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr3", salesTaxPaymentCheck.Address_Addr3))
                            strSqlFields += ",Address_Addr3"
                            strSqlValues += ",:Address_Addr3"
                        End If

                        If salesTaxPaymentCheck.Address_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr4", salesTaxPaymentCheck.Address_Addr4))
                            strSqlFields += ",Address_Addr4"
                            strSqlValues += ",:Address_Addr4"
                        End If

                        If salesTaxPaymentCheck.Address_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Addr5", salesTaxPaymentCheck.Address_Addr5))
                            strSqlFields += ",Address_Addr5"
                            strSqlValues += ",:Address_Addr5"
                        End If

                        If salesTaxPaymentCheck.Address_City <> "" Then
                            .Parameters.Add(New OracleParameter("Address_City", salesTaxPaymentCheck.Address_City))
                            strSqlFields += ",Address_City"
                            strSqlValues += ",:Address_City"
                        End If

                        If salesTaxPaymentCheck.Address_State <> "" Then
                            .Parameters.Add(New OracleParameter("Address_State", salesTaxPaymentCheck.Address_State))
                            strSqlFields += ",Address_State"
                            strSqlValues += ",:Address_State"
                        End If

                        If salesTaxPaymentCheck.Address_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("Address_PostalCode", salesTaxPaymentCheck.Address_PostalCode))
                            strSqlFields += ",Address_PostalCode"
                            strSqlValues += ",:Address_PostalCode"
                        End If

                        If salesTaxPaymentCheck.Address_Country <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Country", salesTaxPaymentCheck.Address_Country))
                            strSqlFields += ",Address_Country"
                            strSqlValues += ",:Address_Country"
                        End If

                        If salesTaxPaymentCheck.Address_Note <> "" Then
                            .Parameters.Add(New OracleParameter("Address_Note", salesTaxPaymentCheck.Address_Note))
                            strSqlFields += ",Address_Note"
                            strSqlValues += ",:Address_Note"
                        End If


                        If salesTaxPaymentCheck.IsToBePrinted <> "" Then
                            .Parameters.Add(New OracleParameter("IsToBePrinted", salesTaxPaymentCheck.IsToBePrinted))
                            strSqlFields += ",IsToBePrinted"
                            strSqlValues += ",:IsToBePrinted"
                        End If

                        If salesTaxPaymentCheck.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", salesTaxPaymentCheck.ExternalGUID))
                            strSqlFields += ",ExternalGUID"
                            strSqlValues += ",:ExternalGUID"
                        End If
                        If salesTaxPaymentCheck.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", salesTaxPaymentCheck.UserData))
                            strSqlFields += ",UserData"
                            strSqlValues += ",:UserData"
                        End If
                        ' Example: with TxnID and Memo set the text is "INSERT INTO
                        ' salestaxpaymentcheck ( TxnID,Memo ) VALUES ( :TxnID,:Memo )", with no
                        ' statement terminator.
                        strSql2 += strSqlFields & " ) VALUES ( " & strSqlValues & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strSql2
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & salesTaxPaymentCheck.TxnID & ". " & strSql2 & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, salesTaxPaymentCheck.TxnID)
            End Try
        Next

        If gSupportSubTablesPopulate Then
            For Each salesTaxPaymentCheck As SalesTaxPaymentCheck In _salesTaxPaymentCheckList
                If salesTaxPaymentCheck.salesTaxPaymentCheckLineRetList.Count > 0 Then
                    ' Here the delete and the line inserts of one check run without a transaction
                    ' around them, as in the Access writer. A failed line leaves the earlier lines
                    ' of that check in place.
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        End If
                        'Delete subtable records
                        DeleteChildRecordFromDB("salestaxpaymentchecklineret", salesTaxPaymentCheck.TxnID)
                        RaiseEvent StatusEvent("Sending to database: SalesTaxPaymentCheckLineRet")
                        Dim mCount As Long = 0
                        Dim mcountTotal As Long = salesTaxPaymentCheck.salesTaxPaymentCheckLineRetList.Count
                        For Each salesTaxPaymentCheckLine As SalesTaxPaymentCheckLineRet In salesTaxPaymentCheck.salesTaxPaymentCheckLineRetList
                            mCount += 1
                            RaiseEvent RecordEvent(mCount, mcountTotal)
                            strSqlFields = ""
                            strSqlValues = ""
                            strSql2 = "INSERT INTO salestaxpaymentchecklineret ( "
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()

                                If salesTaxPaymentCheckLine.TxnLineID <> "" Then
                                    .Parameters.Add(New OracleParameter("TxnLineID", salesTaxPaymentCheckLine.TxnLineID))
                                    strSqlFields += "TxnLineID"
                                    strSqlValues += ":TxnLineID"
                                End If

                                If salesTaxPaymentCheckLine.ItemSalesTaxRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemSalesTaxRef_ListID", salesTaxPaymentCheckLine.ItemSalesTaxRef_ListID))
                                    strSqlFields += ",ItemSalesTaxRef_ListID"
                                    strSqlValues += ",:ItemSalesTaxRef_ListID"
                                End If

                                If salesTaxPaymentCheckLine.ItemSalesTaxRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemSalesTaxRef_FullName", salesTaxPaymentCheckLine.ItemSalesTaxRef_FullName))
                                    strSqlFields += ",ItemSalesTaxRef_FullName"
                                    strSqlValues += ",:ItemSalesTaxRef_FullName"
                                End If

                                If salesTaxPaymentCheckLine.Amount <> "" Then
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(salesTaxPaymentCheckLine.Amount, Globalization.CultureInfo.InvariantCulture)))
                                    strSqlFields += ",Amount"
                                    strSqlValues += ",:Amount"
                                End If

                                If salesTaxPaymentCheckLine.TaxAmount <> "" Then
                                    .Parameters.Add(New OracleParameter("TaxAmount", Convert.ToDecimal(salesTaxPaymentCheckLine.TaxAmount, Globalization.CultureInfo.InvariantCulture)))
                                    strSqlFields += ",TaxAmount"
                                    strSqlValues += ",:TaxAmount"
                                End If

                                If salesTaxPaymentCheckLine.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", salesTaxPaymentCheckLine.PARENT_IDKEY))
                                    strSqlFields += ",PARENT_IDKEY"
                                    strSqlValues += ",:PARENT_IDKEY"
                                End If
                                If salesTaxPaymentCheckLine.SeqNum <> -1 Then
                                    ' SeqNum goes as its text form, as in the other writers.
                                    .Parameters.Add(New OracleParameter("SeqNum", salesTaxPaymentCheckLine.SeqNum.ToString))
                                    strSqlFields += ",SeqNum"
                                    strSqlValues += ",:SeqNum"
                                End If

                                strSql2 += strSqlFields & " ) VALUES ( " & strSqlValues & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = strSql2
                            End With
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Next
                    Catch ex As Exception
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & salesTaxPaymentCheck.TxnID & ". " & strSql2 & " " & ex.Message, gMyName)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, salesTaxPaymentCheck.TxnID)
                    End Try
                Else
                    DeleteChildRecordFromDB("salestaxpaymentchecklineret", salesTaxPaymentCheck.TxnID)
                End If
            Next
        End If
    End Sub
#End Region


#Region "WalkOutput"
    ''' <summary>
    ''' Parses a reply into SalesTaxPaymentCheck objects appended to the given list. The reply is
    ''' _Response when one is given, otherwise gResponse. The flags choose the response element:
    ''' AddRs, ModRs, or QueryRs by default. Errors are logged and swallowed, so the list may hold
    ''' only the records parsed before a failure.
    ''' </summary>
    Private Sub WalkSalesTaxPaymentCheckQueryRs(_salesTaxPaymentCheckList As List(Of SalesTaxPaymentCheck), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        Try
            If gCancel Then
                Return
            End If

            'Initialize message response
            Dim mResponseXML As XmlDocument = New XmlDocument
            ' With no resolver, XmlDocument fetches no external DTDs or entities while loading the
            ' reply.
            mResponseXML.XmlResolver = Nothing
            If _Response <> "" Then
                mResponseXML.LoadXml(_Response)
            Else
                mResponseXML.LoadXml(gResponse)
            End If

            'Fill up List with field values 
            Dim mResponseNodeList As XmlNodeList
            If _AddRs Then
                mResponseNodeList = mResponseXML.GetElementsByTagName("SalesTaxPaymentCheckAddRs")
            ElseIf _ModRs Then
                mResponseNodeList = mResponseXML.GetElementsByTagName("SalesTaxPaymentCheckModRs")
            Else
                mResponseNodeList = mResponseXML.GetElementsByTagName("SalesTaxPaymentCheckQueryRs")
            End If

            ' Only the first matching response element is used, and it is kept in the global
            ' gResponseNode.
            If mResponseNodeList.Count > 0 Then
                gResponseNode = mResponseNodeList.Item(0)
                ' gStatusCode comes from the caller's earlier status read, not from this reply. A
                ' negative code skips parsing, while zero and positive codes parse whatever
                ' records are present.
                If Convert.ToInt32(gStatusCode) >= 0 Then

                    Dim nodeList As XmlNodeList

                    ' A path that starts with // searches from the document root, not only below
                    ' gResponseNode, so every SalesTaxPaymentCheckRet in the reply is collected.
                    Dim strPath As String = "//SalesTaxPaymentCheckRet"


                    nodeList = gResponseNode.SelectNodes(strPath)

                    For n As Integer = 0 To nodeList.Count - 1
                        ' A cancel stops partway, leaving the records parsed so far in the list.
                        If gCancel Then
                            Return
                        End If
                        Dim node As XmlNode = nodeList.Item(n)
                        WalkSalesTaxPaymentCheckRet(node, _salesTaxPaymentCheckList)

                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing SalesTaxPaymentCheck Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkSalesTaxPaymentCheckQueryRs", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one SalesTaxPaymentCheck from a Ret node and appends it at the end. A failure partway
    ''' drops the whole record while the caller goes on with the next node. Absent elements leave
    ''' their properties unset.
    ''' </summary>
    Private Sub WalkSalesTaxPaymentCheckRet(SalesTaxPaymentCheckRet As XmlNode, _salesTaxPaymentCheckList As List(Of SalesTaxPaymentCheck))
        Try
            If gCancel Then
                Return
            End If
            If SalesTaxPaymentCheckRet Is Nothing Then
                Exit Sub
            End If

            Dim salesTaxPaymentCheck As New SalesTaxPaymentCheck
            With salesTaxPaymentCheck

                If SalesTaxPaymentCheckRet.SelectSingleNode("./TxnID") IsNot Nothing Then
                    ' TxnID is read before the lines because each line copies it into PARENT_IDKEY
                    ' below.
                    .TxnID = SalesTaxPaymentCheckRet.SelectSingleNode("./TxnID").InnerText
                End If
                If SalesTaxPaymentCheckRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then
                    .TimeCreated = SalesTaxPaymentCheckRet.SelectSingleNode("./TimeCreated").InnerText
                End If
                If SalesTaxPaymentCheckRet.SelectSingleNode("./TimeModified") IsNot Nothing Then
                    .TimeModified = SalesTaxPaymentCheckRet.SelectSingleNode("./TimeModified").InnerText
                End If
                If SalesTaxPaymentCheckRet.SelectSingleNode("./EditSequence") IsNot Nothing Then
                    .EditSequence = SalesTaxPaymentCheckRet.SelectSingleNode("./EditSequence").InnerText
                End If
                If SalesTaxPaymentCheckRet.SelectSingleNode("./TxnNumber") IsNot Nothing Then
                    .TxnNumber = SalesTaxPaymentCheckRet.SelectSingleNode("./TxnNumber").InnerText
                End If

                ' Reference fields are flattened to one property per child: PayeeEntityRef/ListID
                ' becomes PayeeEntityRef_ListID. BankAccountRef, Address and ItemSalesTaxRef
                ' follow the same pattern.
                If SalesTaxPaymentCheckRet.SelectSingleNode("./PayeeEntityRef") IsNot Nothing Then
                    If SalesTaxPaymentCheckRet.SelectSingleNode("./PayeeEntityRef/ListID") IsNot Nothing Then
                        .PayeeEntityRef_ListID = SalesTaxPaymentCheckRet.SelectSingleNode("./PayeeEntityRef/ListID").InnerText
                    End If
                    If SalesTaxPaymentCheckRet.SelectSingleNode("./PayeeEntityRef/FullName") IsNot Nothing Then
                        .PayeeEntityRef_FullName = SalesTaxPaymentCheckRet.SelectSingleNode("./PayeeEntityRef/FullName").InnerText
                    End If
                End If

                If SalesTaxPaymentCheckRet.SelectSingleNode("./TxnDate") IsNot Nothing Then
                    .TxnDate = SalesTaxPaymentCheckRet.SelectSingleNode("./TxnDate").InnerText
                End If

                If SalesTaxPaymentCheckRet.SelectSingleNode("./BankAccountRef") IsNot Nothing Then
                    If SalesTaxPaymentCheckRet.SelectSingleNode("./BankAccountRef/ListID") IsNot Nothing Then
                        .BankAccountRef_ListID = SalesTaxPaymentCheckRet.SelectSingleNode("./BankAccountRef/ListID").InnerText
                    End If
                    If SalesTaxPaymentCheckRet.SelectSingleNode("./BankAccountRef/FullName") IsNot Nothing Then
                        .BankAccountRef_FullName = SalesTaxPaymentCheckRet.SelectSingleNode("./BankAccountRef/FullName").InnerText
                    End If
                End If

                If SalesTaxPaymentCheckRet.SelectSingleNode("./Amount") IsNot Nothing Then
                    .Amount = SalesTaxPaymentCheckRet.SelectSingleNode("./Amount").InnerText
                End If

                If SalesTaxPaymentCheckRet.SelectSingleNode("./RefNumber") IsNot Nothing Then
                    .RefNumber = SalesTaxPaymentCheckRet.SelectSingleNode("./RefNumber").InnerText
                End If

                If SalesTaxPaymentCheckRet.SelectSingleNode("./Memo") IsNot Nothing Then
                    .Memo = SalesTaxPaymentCheckRet.SelectSingleNode("./Memo").InnerText
                End If

                If SalesTaxPaymentCheckRet.SelectSingleNode("./Address") IsNot Nothing Then
                    If SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Addr1") IsNot Nothing Then
                        .Address_Addr1 = SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Addr1").InnerText
                    End If
                    If SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Addr2") IsNot Nothing Then
                        .Address_Addr2 = SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Addr2").InnerText
                    End If
                    If SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Addr3") IsNot Nothing Then
                        .Address_Addr3 = SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Addr3").InnerText
                    End If
                    If SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Addr4") IsNot Nothing Then
                        .Address_Addr4 = SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Addr4").InnerText
                    End If
                    If SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Addr5") IsNot Nothing Then
                        .Address_Addr5 = SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Addr5").InnerText
                    End If
                    If SalesTaxPaymentCheckRet.SelectSingleNode("./Address/City") IsNot Nothing Then
                        .Address_City = SalesTaxPaymentCheckRet.SelectSingleNode("./Address/City").InnerText
                    End If
                    If SalesTaxPaymentCheckRet.SelectSingleNode("./Address/State") IsNot Nothing Then
                        .Address_State = SalesTaxPaymentCheckRet.SelectSingleNode("./Address/State").InnerText
                    End If
                    If SalesTaxPaymentCheckRet.SelectSingleNode("./Address/PostalCode") IsNot Nothing Then
                        .Address_PostalCode = SalesTaxPaymentCheckRet.SelectSingleNode("./Address/PostalCode").InnerText
                    End If
                    If SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Country") IsNot Nothing Then
                        .Address_Country = SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Country").InnerText
                    End If
                    If SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Note") IsNot Nothing Then
                        .Address_Note = SalesTaxPaymentCheckRet.SelectSingleNode("./Address/Note").InnerText
                    End If
                End If

                If SalesTaxPaymentCheckRet.SelectSingleNode("./IsToBePrinted") IsNot Nothing Then
                    ' IsToBePrinted stays as text here, and the writers convert it or pass it on.
                    .IsToBePrinted = SalesTaxPaymentCheckRet.SelectSingleNode("./IsToBePrinted").InnerText
                End If

                If SalesTaxPaymentCheckRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then
                    .ExternalGUID = SalesTaxPaymentCheckRet.SelectSingleNode("./ExternalGUID").InnerText
                End If

                ' Only direct children named SalesTaxPaymentCheckLineRet are taken, in document
                ' order.
                Dim nodeLinkList As XmlNodeList = SalesTaxPaymentCheckRet.SelectNodes("./SalesTaxPaymentCheckLineRet")

                If nodeLinkList IsNot Nothing Then
                    Dim i As Integer = 0
                    Dim salesTaxPaymentCheckLine As New SalesTaxPaymentCheckLineRet

                    For i = 0 To nodeLinkList.Count - 1
                        salesTaxPaymentCheckLine = New SalesTaxPaymentCheckLineRet
                        Dim node As XmlNode = nodeLinkList.Item(i)
                        With salesTaxPaymentCheckLine
                            If node.SelectSingleNode("./TxnLineID") IsNot Nothing Then
                                .TxnLineID = node.SelectSingleNode("./TxnLineID").InnerText
                            End If

                            If node.SelectSingleNode("./ItemSalesTaxRef") IsNot Nothing Then
                                If node.SelectSingleNode("./ItemSalesTaxRef/ListID") IsNot Nothing Then
                                    .ItemSalesTaxRef_ListID = node.SelectSingleNode("./ItemSalesTaxRef/ListID").InnerText
                                End If
                                If node.SelectSingleNode("./ItemSalesTaxRef/FullName") IsNot Nothing Then
                                    .ItemSalesTaxRef_FullName = node.SelectSingleNode("./ItemSalesTaxRef/FullName").InnerText
                                End If
                            End If

                            If node.SelectSingleNode("./Amount") IsNot Nothing Then
                                .Amount = node.SelectSingleNode("./Amount").InnerText
                            End If

                            If node.SelectSingleNode("./TaxAmount") IsNot Nothing Then
                                .TaxAmount = node.SelectSingleNode("./TaxAmount").InnerText
                            End If
                        End With
                        salesTaxPaymentCheckLine.PARENT_IDKEY = salesTaxPaymentCheck.TxnID
                        ' SeqNum keeps the line's position in the reply, counting from 1. Example:
                        ' three lines get 1, 2 and 3, so the writers store them with their order.
                        salesTaxPaymentCheckLine.SeqNum = i + 1
                        salesTaxPaymentCheck.salesTaxPaymentCheckLineRetList.Add(salesTaxPaymentCheckLine)
                    Next
                End If

            End With


            ' The record is added only after every field and line is set.
            _salesTaxPaymentCheckList.Add(salesTaxPaymentCheck)

        Catch ex As Exception
            ' This method logs under gAppName, while the other methods use gMyName.
            glog.LogEntry(gError, ex.Message, gAppName)
            NewError(TableNameQB, "WalkSalesTaxPaymentCheckRet", ex.Message)
        End Try
    End Sub

#End Region

End Class
